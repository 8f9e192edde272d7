' Handles requests that land on the not-found page and turns permalink URLs into redirects.
' Page_Load looks in the raw URL for one of five markers, cuts out the id after it, and passes the
' id to the matching Redirect method. Each Redirect method opens its own OleDb connection and
' checks that the record exists. It then stores the key in Session and registers a startup script
' that calls the client RedirectURL function with either the target view of Default.aspx or the
' permalink-not-found page. A folder permalink that is not numeric is first mapped to a list id by
' GetFolderPasswordListID.
Imports System.Web
Imports System.Data.OleDb

Partial Public Class error_404
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Does all of its work on the first request only, so a postback from this page never re-parses
    ''' the URL or redirects again.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then
            ' Puts the shared CSS returned by ReturnCSSStyling into the page head, with a leading
            ' newline so the styling starts on its own line.
            litHead.Text = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            ' The appended slash gives every branch a known last character to drop. For example, a
            ' raw URL of "/app/pid=42" becomes "/app/pid=42/".
            Dim OriginalRawURL As String = Request.RawUrl & "/"
            Dim FID As String = ""
            Dim PLID As String = ""
            Dim HFID As String = ""
            Dim HID As String = ""
            Dim PID As String = ""
            Dim NumberPos As Integer = 0


            ' The permalink panel is chosen only by which marker is present, before the id is
            ' checked. An id that is not numeric, or an unknown custom fid, switches back to the
            ' not-found panel.
            If InStr(OriginalRawURL, "/pid=") Then
                PageNotFoundDiv.Visible = False
                PermalinkDiv.Visible = True

            ElseIf InStr(OriginalRawURL, "/plid=") Then
                PageNotFoundDiv.Visible = False
                PermalinkDiv.Visible = True

            ElseIf InStr(OriginalRawURL, "/fid=") Then
                PageNotFoundDiv.Visible = False
                PermalinkDiv.Visible = True

            ElseIf InStr(OriginalRawURL, "/hfid=") Then
                PageNotFoundDiv.Visible = False
                PermalinkDiv.Visible = True

            ElseIf InStr(OriginalRawURL, "/hid=") Then
                PageNotFoundDiv.Visible = False
                PermalinkDiv.Visible = True
            End If

            ' NumberPos holds InStr's 1-based position, and 0 means not found.
            ' Markers are tried in the order pid, plid, fid, hfid, hid, and the first one found
            ' wins. The leading slash keeps "/plid=" from matching "/pid=" and "/hfid=" from
            ' matching "/fid=".
            NumberPos = InStr(OriginalRawURL, "/pid=")
            ' VB treats any non-zero Integer in an If as True, so any found position enters the
            ' branch.
            If NumberPos Then
                ' This cuts the URL from the marker to the end. For "/app/pid=42/", NumberPos is
                ' 5, so Substring(4, 12 - 5 + 1) gives "/pid=42/". The next line then takes
                ' Substring(5, 8 - 6), which is "42".
                OriginalRawURL = OriginalRawURL.Substring(NumberPos - 1, OriginalRawURL.Length - NumberPos + 1)
                ' This skips the 5-character "/pid=" and drops the added slash. Anything after the
                ' id, such as "?x=1", stays in PID, so IsNumeric fails and the not-found panel
                ' shows instead.
                PID = OriginalRawURL.Substring(5, OriginalRawURL.Length - 6)

                ' IsNumeric also accepts forms such as "-5" or "1.5". These pass the check and
                ' reach the query unchanged as strings.
                If IsNumeric(PID) Then
                    RedirectPermalink(PID)
                Else
                    PageNotFoundDiv.Visible = True
                    PermalinkDiv.Visible = False
                End If
            Else
                ' This is reached only when no "/pid=" marker exists. Here the marker is 6
                ' characters long, so the cut is Substring(6, length - 7). For example, "/plid=7/"
                ' has length 8 and yields "7".
                NumberPos = InStr(OriginalRawURL, "/plid=")
                If NumberPos Then
                    OriginalRawURL = OriginalRawURL.Substring(NumberPos - 1, OriginalRawURL.Length - NumberPos + 1)
                    PLID = OriginalRawURL.Substring(6, OriginalRawURL.Length - 7)

                    If IsNumeric(PLID) Then
                        RedirectPasswordListPermalink(PLID)
                    Else
                        PageNotFoundDiv.Visible = True
                        PermalinkDiv.Visible = False
                    End If
                Else
                    ' "/fid=" is 5 characters long like "/pid=", so the same 5 and 6 offsets
                    ' apply. The leading slash means this never matches inside "/hfid=".
                    NumberPos = InStr(OriginalRawURL, "/fid=")
                    If NumberPos Then
                        OriginalRawURL = OriginalRawURL.Substring(NumberPos - 1, OriginalRawURL.Length - NumberPos + 1)
                        FID = OriginalRawURL.Substring(5, OriginalRawURL.Length - 6)

                        If IsNumeric(FID) Then
                            RedirectFolderPermalink(FID)

                        Else
                            ' We may have a custom permalink to a folder, in which case there is no numeric value, e.g. fid=mc325l%201p
                            ' So, need to find the PasswordListId for this PasswordList Checkbox has been ticked

                            Dim FolderPasswordListID As String = GetFolderPasswordListID(FID)

                            ' An empty result means no list has this custom permalink text.
                            ' Because RawUrl is not decoded, the text is compared still
                            ' URL-encoded, with anything after it in the URL included.
                            If FolderPasswordListID = "" Then
                                PageNotFoundDiv.Visible = True
                                PermalinkDiv.Visible = False
                            Else
                                ' The id found for the custom permalink goes through the same
                                ' existence check as a numeric fid, so a list deleted in between
                                ' still ends on the not-found page.
                                RedirectFolderPermalink(FolderPasswordListID)
                            End If

                        End If
                    Else
                        ' This uses the 6-character offsets, the same as "/plid=". For example,
                        ' "/hfid=12/" yields "12".
                        NumberPos = InStr(OriginalRawURL, "/hfid=")
                        If NumberPos Then
                            OriginalRawURL = OriginalRawURL.Substring(NumberPos - 1, OriginalRawURL.Length - NumberPos + 1)
                            HFID = OriginalRawURL.Substring(6, OriginalRawURL.Length - 7)

                            If IsNumeric(HFID) Then
                                RedirectHostFolderPermalink(HFID)
                            Else
                                PageNotFoundDiv.Visible = True
                                PermalinkDiv.Visible = False
                            End If
                        Else
                            ' This is the last marker tried. When it is also absent, neither
                            ' panel's visibility is changed here.
                            NumberPos = InStr(OriginalRawURL, "/hid=")
                            If NumberPos Then
                                OriginalRawURL = OriginalRawURL.Substring(NumberPos - 1, OriginalRawURL.Length - NumberPos + 1)
                                HID = OriginalRawURL.Substring(5, OriginalRawURL.Length - 6)

                                If IsNumeric(HID) Then
                                    RedirectHostPermalink(HID)
                                Else
                                    PageNotFoundDiv.Visible = True
                                    PermalinkDiv.Visible = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Looks up the list that owns the given password, matching only passwords whose Deleted flag
    ''' is 0. If a row is found, it stores the list id and the password id in Session and targets
    ''' the password view. If no row is found, it targets the permalink-not-found page.
    ''' </summary>
    Sub RedirectPermalink(ByVal PID As String)

        Dim RedirectURL As String = ""
        Dim SQL As String = ""
        Dim Output As String = ""

        Try

            ' The provider name is put in front of the configured connection string, so the
            ' configured value must not name a provider of its own.
            Using PasswordConnection As New System.Data.OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                PasswordConnection.Open()

                SQL = "Select Passwords.Title, PasswordLists.PasswordListID, PasswordLists.PasswordList "
                SQL = SQL & "FROM [PasswordLists]  "
                SQL = SQL & "INNER JOIN [Passwords] On PasswordLists.PasswordListID = Passwords.PasswordListID "
                ' OleDb binds "?" placeholders by position. The name given to AddWithValue is
                ' ignored, and only the order in which parameters are added matters.
                SQL = SQL & "WHERE (Passwords.PasswordID = ?) And (Passwords.Deleted = 0)"
                Using myAccessCommand4 As New OleDbCommand(SQL, PasswordConnection)
                    myAccessCommand4.Parameters.AddWithValue("@PasswordID", PID)
                    Using accessDR4 As OleDbDataReader = myAccessCommand4.ExecuteReader
                        ' HasRows separates found from not found. If several rows came back, the
                        ' loop would leave the values from the last row in Session.
                        If accessDR4.HasRows Then
                            Do While accessDR4.Read()
                                ' The list id is taken from the database row. The password id is
                                ' stored as the text parsed from the URL.
                                Session("PasswordListID") = accessDR4.Item("PasswordListID")
                                Session("PasswordID") = PID
                                RedirectURL = "/Default.aspx?viewpassword=true&GridVisible=False"
                            Loop
                        Else
                            RedirectURL = "/Error/permalinknotfound.aspx"
                        End If
                    End Using
                End Using
            End Using

            ' Go Direct to Password, where request logged in URL
            Dim RedirectScript As String = "RedirectURL('" & RedirectURL & "');"
            ' The redirect runs in the browser after this page renders. Every Redirect method
            ' registers with the same type and key, and Page_Load calls at most one of them per
            ' request.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JavaScript", RedirectScript, True)

        Catch ex As Exception
            ' The check compares the exception's message text exactly. Only a message of exactly
            ' "RedirectException" leads to the server-side Response.Redirect, which ends the
            ' response.
            If ex.Message = "RedirectException" Then ' Catch error when Response.End is called
                System.Web.HttpContext.Current.Response.Redirect(Output, True)
            Else
                ' Any other failure is recorded in Session under ErrorCode and stacktrace and
                ' written to the debug log as a General Error. No script is registered, so the
                ' browser stays on this page with the panel Page_Load chose.
                System.Web.HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                System.Web.HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                Passwordstate.Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
            End If
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Only checks that a PasswordLists row with this id exists. It then stores the id text from
    ''' the URL in Session and targets the password-list view, or the not-found page when no row
    ''' exists.
    ''' </summary>
    Sub RedirectPasswordListPermalink(ByVal PLID As String)

        Dim RedirectURL As String = ""
        Dim Output As String = ""
        Dim SQL As String = ""

        Try

            Using PasswordConnection As New System.Data.OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                PasswordConnection.Open()

                SQL = "SELECT PasswordListID "
                SQL = SQL & "FROM [PasswordLists] "
                SQL = SQL & "WHERE (PasswordListID = ?)"
                Using myAccessCommand2 As New OleDbCommand(SQL, PasswordConnection)
                    myAccessCommand2.Parameters.AddWithValue("@PasswordListID", PLID)
                    Using accessDR2 As OleDbDataReader = myAccessCommand2.ExecuteReader
                        If accessDR2.HasRows Then
                            Do While accessDR2.Read()
                                ' The value stored is the string from the URL, not the column
                                ' value, so Session holds text here but the database value in
                                ' RedirectPermalink.
                                Session("PasswordListID") = PLID
                                RedirectURL = "/default.aspx?viewpasswordlist=true"
                            Loop
                        Else
                            RedirectURL = "/error/permalinknotfound.aspx"
                        End If
                    End Using
                End Using
            End Using

            ' Go Direct to Password List, where request logged in URL
            Dim RedirectScript As String = "RedirectURL('" & RedirectURL & "');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JavaScript", RedirectScript, True)

        Catch ex As Exception
            If ex.Message = "RedirectException" Then ' Catch error when Response.End is called
                System.Web.HttpContext.Current.Response.Redirect(Output, True)
            Else
                System.Web.HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                System.Web.HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                Passwordstate.Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
            End If
        Finally

        End Try


    End Sub


    ''' <summary>
    ''' Runs the same existence query against PasswordLists as the password-list method, and stores
    ''' the id under the same Session key. The only difference is the viewfolder target. It is
    ''' called with either a numeric fid or the id mapped from a custom permalink.
    ''' </summary>
    Sub RedirectFolderPermalink(ByVal FID As String)

        Dim RedirectURL As String = ""
        Dim Output As String = ""
        Dim SQL As String = ""

        Try

            Using PasswordConnection As New System.Data.OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                PasswordConnection.Open()

                SQL = "SELECT PasswordListID "
                SQL = SQL & "FROM [PasswordLists] "
                SQL = SQL & "WHERE (PasswordListID = ?)"
                Using myAccessCommand2 As New OleDbCommand(SQL, PasswordConnection)
                    myAccessCommand2.Parameters.AddWithValue("@PasswordListID", FID)
                    Using accessDR2 As OleDbDataReader = myAccessCommand2.ExecuteReader
                        If accessDR2.HasRows Then
                            Do While accessDR2.Read()
                                Session("PasswordListID") = FID
                                RedirectURL = "/default.aspx?viewfolder=true"
                            Loop
                        Else
                            RedirectURL = "/error/permalinknotfound.aspx"
                        End If
                    End Using
                End Using
            End Using

            ' Go Direct to Folder, where request logged in URL
            Dim RedirectScript As String = "RedirectURL('" & RedirectURL & "');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JavaScript", RedirectScript, True)

        Catch ex As Exception
            If ex.Message = "RedirectException" Then ' Catch error when Response.End is called
                System.Web.HttpContext.Current.Response.Redirect(Output, True)
            Else
                System.Web.HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                System.Web.HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                Passwordstate.Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
            End If
        Finally

        End Try


    End Sub


    ''' <summary>
    ''' Maps custom permalink text to a list id, returning an empty string when nothing matches. It
    ''' has no Try block, so a database error reaches the caller.
    ''' </summary>
    Function GetFolderPasswordListID(ByVal CustomPermalink As String) As String

        Dim SQL As String = ""
        Dim PasswordListID As String = ""

        Using PasswordConnection As New System.Data.OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            PasswordConnection.Open()

            SQL = "SELECT PasswordListID "
            SQL = SQL & "FROM [PasswordLists] "
            SQL = SQL & "WHERE (CustomPermalink = ?)"
            Using myAccessCommand As New OleDbCommand(SQL, PasswordConnection)
                myAccessCommand.Parameters.AddWithValue("@CustomPermalink", CustomPermalink)
                Using accessDR As OleDbDataReader = myAccessCommand.ExecuteReader
                    If accessDR.HasRows Then
                        Do While accessDR.Read()
                            ' If several lists shared the same custom permalink, the id from the
                            ' last row read would be returned. ToString makes the id reusable as a
                            ' text parameter.
                            PasswordListID = accessDR.Item("PasswordListID").ToString()
                        Loop
                    End If
                End Using
            End Using
        End Using

        Return PasswordListID

    End Function


    ''' <summary>
    ''' Accepts only Hosts rows with Folder = 1. A plain host id given as hfid therefore goes to the
    ''' not-found page.
    ''' </summary>
    Sub RedirectHostFolderPermalink(ByVal hfid As String)

        Dim RedirectURL As String = ""
        Dim Output As String = ""
        Dim SQL As String = ""

        Try

            Using PasswordConnection As New System.Data.OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                PasswordConnection.Open()

                SQL = "SELECT HostID "
                SQL = SQL & "FROM [Hosts] "
                SQL = SQL & "WHERE (HostID = ?) AND (Folder = 1)"
                Using myAccessCommand2 As New OleDbCommand(SQL, PasswordConnection)
                    myAccessCommand2.Parameters.AddWithValue("@HostID", hfid)
                    Using accessDR2 As OleDbDataReader = myAccessCommand2.ExecuteReader
                        If accessDR2.HasRows Then
                            Do While accessDR2.Read()
                                ' Host folders and hosts share the PermalinkHostID Session key.
                                ' The query string flag tells the destination which kind was
                                ' stored.
                                Session("PermalinkHostID") = hfid
                                RedirectURL = "/default.aspx?viewhostfolder=true"
                            Loop
                        Else
                            RedirectURL = "/error/permalinknotfound.aspx"
                        End If
                    End Using
                End Using
            End Using

            ' Go Direct to Host Folder, where request logged in URL
            Dim RedirectScript As String = "RedirectURL('" & RedirectURL & "');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JavaScript", RedirectScript, True)

        Catch ex As Exception
            If ex.Message = "RedirectException" Then ' Catch error when Response.End is called
                System.Web.HttpContext.Current.Response.Redirect(Output, True)
            Else
                System.Web.HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                System.Web.HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                Passwordstate.Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
            End If
        Finally

        End Try


    End Sub


    ''' <summary>
    ''' This is the mirror of the host-folder method with Folder = 0, so a host folder's id given as
    ''' hid goes to the not-found page.
    ''' </summary>
    Sub RedirectHostPermalink(ByVal hid As String)

        Dim RedirectURL As String = ""
        Dim Output As String = ""
        Dim SQL As String = ""

        Try

            Using PasswordConnection As New System.Data.OleDb.OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                PasswordConnection.Open()

                SQL = "SELECT HostID "
                SQL = SQL & "FROM [Hosts] "
                SQL = SQL & "WHERE (HostID = ?) AND (Folder = 0)"
                Using myAccessCommand2 As New OleDbCommand(SQL, PasswordConnection)
                    myAccessCommand2.Parameters.AddWithValue("@HostID", hid)
                    Using accessDR2 As OleDbDataReader = myAccessCommand2.ExecuteReader
                        If accessDR2.HasRows Then
                            Do While accessDR2.Read()
                                ' The value stored is the hid text from the URL, as in the other
                                ' Redirect methods, and it replaces any host folder id left under
                                ' this Session key.
                                Session("PermalinkHostID") = hid
                                RedirectURL = "/default.aspx?viewhost=true"
                            Loop
                        Else
                            RedirectURL = "/error/permalinknotfound.aspx"
                        End If
                    End Using
                End Using
            End Using

            ' Go Direct to Host, where request logged in URL
            Dim RedirectScript As String = "RedirectURL('" & RedirectURL & "');"
            ' As in every Redirect method, a script is registered whether the record was found or
            ' not. The browser therefore always moves on unless an exception occurred.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JavaScript", RedirectScript, True)

        Catch ex As Exception
            If ex.Message = "RedirectException" Then ' Catch error when Response.End is called
                System.Web.HttpContext.Current.Response.Redirect(Output, True)
            Else
                System.Web.HttpContext.Current.Session("ErrorCode") = ex.Message.ToString()
                System.Web.HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString()
                Passwordstate.Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString() & ", StackTrace = " & ex.StackTrace.ToString(), "Error")
            End If
        Finally

        End Try


    End Sub

End Class
