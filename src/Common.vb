Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' The style element for the theme classes that the pages use: BaseColor on the header and
        ''' PageBackground on the body.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & Environment.NewLine &
                ".BaseColor { background-color: #1f4e79; color: #ffffff; }" & Environment.NewLine &
                ".PageBackground { background-color: #ffffff; }" & Environment.NewLine &
                "</style>"
        End Function

        ''' <summary>
        ''' Appends one line to App_Data/DebugLog.txt. It writes to a file, not the database, as it is
        ''' called when the database has just failed.
        ''' </summary>
        Public Shared Sub AddDebugInfoData(ByVal Title As String, ByVal Details As String, ByVal Type As String)
            Dim Line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & Type & vbTab & Title & vbTab & Details.Replace(vbCr, "").Replace(vbLf, " ")
            System.IO.File.AppendAllText(System.IO.Path.Combine(System.Web.HttpRuntime.AppDomainAppPath, "App_Data", "DebugLog.txt"), Line & Environment.NewLine)
        End Sub

    End Class

End Namespace
