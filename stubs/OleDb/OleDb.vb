' Stand-in for the OLE DB provider and SQL Server: only the members that 404.aspx.vb calls,
' handing on to Mono.Data.Sqlite over a SQLite file. The page's SQL runs unchanged.
Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Connection As SqliteConnection

        ' SQLite takes no Provider entry, so it is dropped and the rest is passed on.
        Public Sub New(ByVal ConnectionString As String)
            Dim Builder As New Global.System.Data.Common.DbConnectionStringBuilder()
            Builder.ConnectionString = ConnectionString
            Builder.Remove("Provider")
            Connection = New SqliteConnection(Builder.ConnectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly Command As SqliteCommand
        Public ReadOnly Property Parameters As OleDbParameterCollection

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            Command = New SqliteCommand(CommandText, Connection.Connection)
            Parameters = New OleDbParameterCollection(Command.Parameters)
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Command.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Command.Dispose()
        End Sub
    End Class

    Public Class OleDbParameterCollection

        Private ReadOnly Parameters As SqliteParameterCollection

        Friend Sub New(ByVal Parameters As SqliteParameterCollection)
            Me.Parameters = Parameters
        End Sub

        ' As in OLE DB, the name is ignored: the parameter goes in unnamed and binds to the next "?".
        Public Sub AddWithValue(ByVal ParameterName As String, ByVal Value As Object)
            Parameters.Add(New SqliteParameter() With {.Value = Value})
        End Sub
    End Class

    Public Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly Reader As SqliteDataReader

        Friend Sub New(ByVal Reader As SqliteDataReader)
            Me.Reader = Reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Reader.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return Reader(Name)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Reader.Dispose()
        End Sub
    End Class

End Namespace
