''' <summary>
''' Drives modipwd.aspx?action=modi directly with form posts from the logged-in Client. A valid
''' change rewrites the user name and password in the config, so only the new pair logs in
''' afterwards. An empty name, an empty password or two differing passwords are each answered with a
''' message, and the config file stays exactly as it was.
''' </summary>
<Collection("site")>
Public Class PasswordTests
    Inherits SiteTest

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
    End Sub

    Private Function Change(ByVal user As String, ByVal pwd1 As String, ByVal pwd2 As String) As String
        Return Site.Post(Client, "modipwd.aspx?action=modi", New Dictionary(Of String, String) From {{"newusr", user}, {"newpwd1", pwd1}, {"newpwd2", pwd2}})
    End Function

    <Fact>
    Public Sub TheNewPairLogsInAndTheOldIsRefused()
        Assert.Contains("name=newusr value=""admin""", Site.GetPage(Client, "modipwd.aspx"))
        Assert.Contains("登录用户名及密码修改成功", Change("boss", "secret", "secret"))
        Site.LoggedIn("boss", "secret")
        Assert.Contains("用户名或密码错误", Site.Post(Site.NewClient(), "login.aspx?action=login", New Dictionary(Of String, String) From {{"usr", "admin"}, {"pwd", "admin"}}))
    End Sub

    <Fact>
    Public Sub AnEmptyNameAnEmptyPasswordAndTwoThatDifferAreRefused()
        ' The file text is kept whole so the last assertion can prove that none of the refused
        ' posts wrote anything.
        Dim before = File.ReadAllText(Site.ConfigPath)
        Assert.Contains("新用户名不能为空", Change(" ", "a", "a"))
        Assert.Contains("新密码不能为空", Change("boss", "", ""))
        Assert.Contains("新密码和确认密码不相同", Change("boss", "a", "b"))
        Assert.Equal(before, File.ReadAllText(Site.ConfigPath))
    End Sub
End Class
