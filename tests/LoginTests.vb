''' <summary>
''' Checks the login gate over plain HTTP. A client with no session is answered with a script that
''' sends the top window to login.aspx instead of the page it asked for. A post to
''' login.aspx?action=login either opens the admin pages for that client's cookies, or answers with
''' an alert and leaves the client logged out.
''' </summary>
<Collection("site")>
Public Class LoginTests
    Inherits SiteTest

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
    End Sub

    <Fact>
    Public Sub APageOpenedWithoutLoggingInSendsTheBrowserToLogin()
        Dim visitor = Site.NewClient()
        ' The whole body is compared, so any output before the redirect script would fail this
        ' check.
        Assert.Equal("<script language=javascript>top.location.href='login.aspx';</script>", Site.GetPage(visitor, "style.aspx?action=styleset&id=1"))
        Assert.Contains("top.location.href='login.aspx'", Site.GetPage(visitor, "modipwd.aspx"))
    End Sub

    <Fact>
    Public Sub LoggingInTakesTheRightPasswordAndRefusesAWrongOne()
        Dim visitor = Site.NewClient()
        Dim welcome = Site.Post(visitor, "login.aspx?action=login", New Dictionary(Of String, String) From {{"usr", "admin"}, {"pwd", "admin"}})
        Assert.Contains("<a href='style.aspx'>", welcome)
        Assert.Contains("<a href='modipwd.aspx'>", welcome)
        Assert.Contains("standard", Site.GetPage(visitor, "style.aspx"))

        ' The second client has its own cookie container, so the first client's session can't make
        ' the wrong-password case pass.
        Dim stranger = Site.NewClient()
        Dim answer = Site.Post(stranger, "login.aspx?action=login", New Dictionary(Of String, String) From {{"usr", "admin"}, {"pwd", "wrong"}})
        Assert.Contains("alert('用户名或密码错误！", answer)
        Assert.Contains("top.location.href='login.aspx'", Site.GetPage(stranger, "style.aspx"))
    End Sub
End Class
