<Collection("site")>
Public Class PasswordTests
    Inherits SiteTest

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
    End Sub

    Private Function Change(ByVal client As HttpClient, ByVal user As String, ByVal pwd1 As String, ByVal pwd2 As String) As String
        Return Site.Post(client, "modipwd.aspx?action=modi", New Dictionary(Of String, String) From {{"newusr", user}, {"newpwd1", pwd1}, {"newpwd2", pwd2}})
    End Function

    <Fact>
    Public Sub TheNewPairLogsInAndTheOldIsRefused()
        Dim client = Site.LoggedIn()
        Assert.Contains("name=newusr value=""admin""", Site.GetPage(client, "modipwd.aspx"))
        Assert.Contains("登录用户名及密码修改成功", Change(client, "boss", "secret", "secret"))
        Site.LoggedIn("boss", "secret")
        Assert.Contains("用户名或密码错误", Site.Post(Site.NewClient(), "login.aspx?action=login", New Dictionary(Of String, String) From {{"usr", "admin"}, {"pwd", "admin"}}))
    End Sub

    <Fact>
    Public Sub AnEmptyNameAnEmptyPasswordAndTwoThatDifferAreRefused()
        Dim client = Site.LoggedIn()
        Dim before = File.ReadAllText(Site.ConfigPath)
        Assert.Contains("新用户名不能为空", Change(client, " ", "a", "a"))
        Assert.Contains("新密码不能为空", Change(client, "boss", "", ""))
        Assert.Contains("新密码和确认密码不相同", Change(client, "boss", "a", "b"))
        Assert.Equal(before, File.ReadAllText(Site.ConfigPath))
    End Sub
End Class
