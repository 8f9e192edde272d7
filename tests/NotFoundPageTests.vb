''' <summary>
''' Runs the not-found page against a live site and checks the redirect URL that each permalink kind
''' registers through RedirectURL, or the not-found panel when none is registered. Each test seeds
''' the site's SQLite database with sqlite3 and reads back the rendered HTML. xUnit shares one Site
''' across all tests, so rows inserted by one test remain for the next; each test therefore keeps to
''' its own id range. The database-error test renames a table and has to restore it before later
''' tests run.
''' </summary>
Public Class NotFoundPageTests
    Implements IClassFixture(Of Site)

    Private Const NotFound As String = "/Error/permalinknotfound.aspx"
    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    Private Shared Sub AssertNotFoundPanel(ByVal Html As String)
        Assert.Contains("Page Not Found Error", Html)
        Assert.DoesNotContain("Permalink Loading", Html)
    End Sub

    <Fact>
    Public Sub MissingPathShowsNotFoundPanelWithStyling()
        Dim Html As String = Site.Page("no-such-page")
        AssertNotFoundPanel(Html)
        ' The styling must sit inside the head, so the check cuts the HTML at "</head>"; if that
        ' tag is missing, IndexOf gives -1 and Substring throws.
        Dim Head As String = Html.Substring(0, Html.IndexOf("</head>"))
        Assert.Contains(".BaseColor {", Head)
        Assert.Contains(".PageBackground {", Head)
    End Sub

    <Fact>
    Public Sub PasswordPermalinkRedirectsOnlyToLivePasswords()
        ' The fourth Passwords column is 0 for 100 and 1 for 101. Only 100 redirects; 101 and the
        ' absent 102 give the not-found URL.
        Site.Sql("INSERT INTO PasswordLists VALUES (10, 'Web', NULL); INSERT INTO Passwords VALUES (100, 10, 'Router', 0), (101, 10, 'Old', 1);")
        Assert.Equal("/Default.aspx?viewpassword=true&GridVisible=False", Site.Redirect("pid=100"))
        Assert.Equal(NotFound, Site.Redirect("pid=101"))
        Assert.Equal(NotFound, Site.Redirect("pid=102"))
        ' A non-numeric id brings back the not-found panel, with no redirect.
        Dim Html As String = Site.Page("pid=abc")
        AssertNotFoundPanel(Html)
        Assert.Null(Site.RedirectIn(Html))
    End Sub

    <Fact>
    Public Sub PasswordListPermalinkRedirectsWhenTheListExists()
        Site.Sql("INSERT INTO PasswordLists VALUES (20, 'Servers', NULL);")
        Assert.Equal("/default.aspx?viewpasswordlist=true", Site.Redirect("plid=20"))
        ' The list, folder and host branches register the not-found URL in lower case, unlike the
        ' password branch.
        Assert.Equal(NotFound.ToLower(), Site.Redirect("plid=21"))
    End Sub

    <Fact>
    Public Sub FolderPermalinkTakesAnIdOrACustomPermalink()
        Site.Sql("INSERT INTO PasswordLists VALUES (30, 'Team', 'team30');")
        Assert.Equal("/default.aspx?viewfolder=true", Site.Redirect("fid=30"))
        ' Folder 30 can be reached by its numeric id or by the custom permalink stored in the
        ' third PasswordLists column.
        Assert.Equal("/default.aspx?viewfolder=true", Site.Redirect("fid=team30"))
        Dim Html As String = Site.Page("fid=nobody")
        AssertNotFoundPanel(Html)
        Assert.Null(Site.RedirectIn(Html))
    End Sub

    <Fact>
    Public Sub HostFolderAndHostPermalinksEachMatchTheirOwnKind()
        ' The Hosts second column is 1 for 40 and 0 for 41, so hfid matches only 40 and hid
        ' matches only 41.
        Site.Sql("INSERT INTO Hosts VALUES (40, 1), (41, 0);")
        Assert.Equal("/default.aspx?viewhostfolder=true", Site.Redirect("hfid=40"))
        Assert.Equal("/default.aspx?viewhost=true", Site.Redirect("hid=41"))
        Assert.Equal(NotFound.ToLower(), Site.Redirect("hfid=41"))
        Assert.Equal(NotFound.ToLower(), Site.Redirect("hid=40"))
    End Sub

    <Fact>
    Public Sub DatabaseErrorRendersWithoutRedirectAndIsLogged()
        Site.Sql("INSERT INTO PasswordLists VALUES (50, 'Lost', NULL); INSERT INTO Passwords VALUES (500, 50, 'Lost', 0); ALTER TABLE Passwords RENAME TO Away;")
        ' Finally renames the table back even when an assertion fails, so the shared database
        ' stays usable for other tests.
        Try
            Dim Html As String = Site.Page("pid=500")
            Assert.Contains("Permalink Loading", Html)
            Assert.DoesNotMatch("RedirectURL\('", Html)
            ' Site deletes the log file at startup, so exactly one line means this failure was the
            ' only one logged.
            Dim Entry As String = Assert.Single(File.ReadAllLines(Site.DebugLogFile))
            Assert.Contains("no such table: Passwords", Entry)
        Finally
            Site.Sql("ALTER TABLE Away RENAME TO Passwords;")
        End Try
    End Sub

End Class
