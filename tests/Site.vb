''' <summary>
''' The site started as the start command does, from its own copy of src/ with its own database, on
''' a free port of 127.0.0.1.
''' </summary>
Public Class Site
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Server As Process
    Private ReadOnly Client As New HttpClient()

    Public Sub New()
        Dim Repo As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
        Process.Start("cp", {"-r", Path.Combine(Repo, "src"), Folder}).WaitForExit()
        File.Delete(Database)
        File.Delete(DebugLogFile)
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
        Client.BaseAddress = New Uri("http://127.0.0.1:" & Port & "/")
        Dim Start As New ProcessStartInfo("bash", Path.Combine(Repo, "start"))
        Start.Environment("SITE") = Folder
        Start.Environment("PORT") = Port.ToString()
        Server = Process.Start(Start)
        For Attempt As Integer = 1 To 240
            Try
                If Client.GetAsync("404.aspx").Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException("The site did not start.")
    End Sub

    Public ReadOnly Property Database As String
        Get
            Return Path.Combine(Folder, "App_Data", "Security.db")
        End Get
    End Property

    Public ReadOnly Property DebugLogFile As String
        Get
            Return Path.Combine(Folder, "App_Data", "DebugLog.txt")
        End Get
    End Property

    Public Sub Sql(ByVal Statements As String)
        Process.Start("sqlite3", {Database, Statements}).WaitForExit()
    End Sub

    Public Function Page(ByVal Url As String) As String
        Return Client.GetStringAsync(Url).Result
    End Function

    ''' <summary>The URL of the redirect that the page registers, or Nothing when it registers none.</summary>
    Public Function Redirect(ByVal Url As String) As String
        Return RedirectIn(Page(Url))
    End Function

    ''' <summary>The URL of the redirect that a page already fetched registers, or Nothing.</summary>
    Public Shared Function RedirectIn(ByVal Html As String) As String
        Dim Found As Match = Regex.Match(Html, "RedirectURL\('([^']*)'\);")
        Return If(Found.Success, Found.Groups(1).Value, Nothing)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", Server.Id.ToString()).WaitForExit()
        If Not Server.WaitForExit(30000) Then Server.Kill(True)
        Client.Dispose()
        Directory.Delete(Folder, True)
    End Sub

End Class
