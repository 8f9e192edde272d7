Public Class NotFoundPageTests
    Implements IClassFixture(Of Site)

    Private Const NotFound As String = "/Error/permalinknotfound.aspx"
    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    <Fact>
    Public Sub MissingPathShowsNotFoundPanelWithStyling()
        Dim Html As String = Site.Page("no-such-page")
        Assert.Contains("Page Not Found Error", Html)
        Assert.DoesNotContain("Permalink Loading", Html)
        Dim Head As String = Html.Substring(0, Html.IndexOf("</head>"))
        Assert.Contains(".BaseColor {", Head)
        Assert.Contains(".PageBackground {", Head)
    End Sub

End Class
