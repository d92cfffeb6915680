''' <summary>
''' Covers the toolbars of style 1 through style.aspx: adding, renaming, reordering and deleting
''' them, and setting their buttons. Each step is checked against the Toolbar records in
''' config.aspx, whose ||| fields are style id, buttons, name and order. Names reads fields 2 and 3
''' as name:order, which shows both which toolbars exist and their sequence in the file.
''' </summary>
<Collection("site")>
Public Class ToolbarTests
    Inherits SiteTest

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
    End Sub

    Private Function Names() As String()
        Return Site.Stored("Toolbar").Select(Function(s) Split(s, "|||")(2) & ":" & Split(s, "|||")(3)).ToArray()
    End Function

    Private Function Add(ByVal name As String, ByVal order As String) As String
        Return Site.Post(Client, "style.aspx?id=1&action=toolbaradd", New Dictionary(Of String, String) From {{"d_name", name}, {"d_order", order}})
    End Function

    <Fact>
    Public Sub AToolbarIsAddedInItsOrderButNotWithoutANameOrANumericOrder()
        Dim page = Site.GetPage(Client, "style.aspx?action=toolbar&id=1")
        Assert.True(page.IndexOf("value=""工具栏1""") < page.IndexOf("value=""工具栏2"""))
        ' The add form proposes the next order number, 3, after the two shipped toolbars.
        Assert.Contains("name=d_order size=5 value='3'", page)

        ' Order 0 puts the new toolbar ahead of the shipped ones at 1 and 2, and it is stored with
        ' an empty button list.
        Assert.Contains("location.href=""?action=toolbar&id=1""", Add("first", "0"))
        Assert.Equal({"first:0", "工具栏1:1", "工具栏2:2"}, Names())
        Assert.StartsWith("1||||||first", Site.Stored("Toolbar")(0))
        Assert.Contains("工具栏名不能为空", Add(" ", "4"))
        Assert.Contains("排序号必须为数字", Add("fourth", "x"))
        Assert.Equal(3, Names().Length)

        ' A config file that can't be written, not even by root, fails the add instead of
        ' reporting it done.
        Process.Start("chattr", {"+i", Site.ConfigPath}).WaitForExit()
        Try
            Dim answer = Client.PostAsync("style.aspx?id=1&action=toolbaradd", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"d_name", "fifth"}, {"d_order", "5"}})).Result
            ' The failed write must come back as a 500, not as the success message.
            Assert.Equal(HttpStatusCode.InternalServerError, answer.StatusCode)
            Assert.DoesNotContain("增加操作成功", answer.Content.ReadAsStringAsync().Result)
        Finally
            Process.Start("chattr", {"-i", Site.ConfigPath}).WaitForExit()
        End Try
        Assert.Equal(3, Names().Length)
    End Sub

    <Fact>
    Public Sub ToolbarsAreRenamedReorderedKeptWhenInvalidAndDeleted()
        ' toolbarmodi takes d_nameN and d_orderN for the Nth toolbar. Giving toolbar 2 order 1 and
        ' toolbar 1 order 5 puts B before A, and each toolbar's buttons move with its record.
        Site.Post(Client, "style.aspx?id=1&action=toolbarmodi", New Dictionary(Of String, String) From {{"d_name1", "A"}, {"d_order1", "5"}, {"d_name2", "B"}, {"d_order2", "1"}})
        Assert.Equal({"B:1", "A:5"}, Names())
        Assert.StartsWith("1|||Undo|", Site.Stored("Toolbar")(0))

        Dim before = Site.Stored("Toolbar")
        ' An empty name on one toolbar and a non-numeric order on the other leave every record as
        ' it was.
        Site.Post(Client, "style.aspx?id=1&action=toolbarmodi", New Dictionary(Of String, String) From {{"d_name1", ""}, {"d_order1", "1"}, {"d_name2", "C"}, {"d_order2", "x"}})
        Assert.Equal(before, Site.Stored("Toolbar"))

        Assert.Contains("删除操作成功", Site.GetPage(Client, "style.aspx?id=1&action=toolbardel&delid=1"))
        Assert.Equal({"A:5"}, Names())
        ' delid is a toolbar's 1-based position, so -1, or 2 once only one toolbar is left,
        ' deletes nothing.
        For Each id In {"-1", "2"}
            Assert.DoesNotContain("删除操作成功", Site.GetPage(Client, "style.aspx?id=1&action=toolbardel&delid=" & id))
        Next
        Site.GetPage(Client, "style.aspx?id=1&action=toolbardel&delid=1")
        Assert.Empty(Names())
        ' With no toolbar left, the page still offers the add form.
        Assert.Contains("value='新增工具栏'", Site.GetPage(Client, "style.aspx?action=toolbar&id=1"))
    End Sub

    <Fact>
    Public Sub AToolbarsButtonsAreShownAndSavedButNotForAToolbarThatIsNone()
        Dim page = Site.GetPage(Client, "style.aspx?action=buttonset&id=1&toolbarid=2")
        ' The toolbar's buttons appear in d_button joined by |, and the page calls
        ' initButtonOptions with a value taken from the style.
        Assert.Equal("Undo|Redo|Link|Image|Table|Code", Site.FormFields(page)("d_button"))
        Assert.Contains("initButtonOptions('office2003');", page)

        Assert.Contains("工具栏按钮设置保存成功", Site.Post(Client, "style.aspx?action=buttonsave&id=1&toolbarid=2", New Dictionary(Of String, String) From {{"d_button", "Bold|Undo"}}))
        Assert.Equal("1|||Bold|Undo|||工具栏2|||2", Site.Stored("Toolbar")(1))
        ' A toolbarid past the style's two toolbars, zero or non-numeric is refused.
        For Each id In {"3", "0", "x"}
            Assert.Contains("无效的工具栏ID号", Site.GetPage(Client, "style.aspx?action=buttonset&id=1&toolbarid=" & id))
        Next
    End Sub
End Class
