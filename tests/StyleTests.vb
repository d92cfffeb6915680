''' <summary>
''' Exercises style.aspx's list, add, edit, copy, delete, preview and code actions with plain HTTP
''' calls from the logged-in Client. Each step is checked against both the returned HTML and the
''' Style and Toolbar records that Site.Stored reads back. Adds and edits post the fields
''' Site.FormFields scrapes from the server's own form, so a round trip compares what was posted
''' with what the form shows later. A style's id is its 1-based position in the file, so deleting
''' one renumbers those after it.
''' </summary>
<Collection("site")>
Public Class StyleTests
    Inherits SiteTest

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
    End Sub

    Private Function Refused(ByVal answer As String, ByVal message As String) As Boolean
        ' Both the alert with the expected message and history.back() must appear, so a page that
        ' merely mentions the message doesn't count as a refusal.
        Return answer.Contains("alert('" & message) AndAlso answer.Contains("history.back()")
    End Function

    <Fact>
    Public Sub TheListShowsEachStyleWithItsSizeMemoAndActionsAlsoBesideOtherAdminsPages()
        Dim page = Site.GetPage(Client, "style.aspx")
        ' One row of the list for id 1: name, width, height, an empty memo, then a link for each
        ' action.
        Assert.Contains("<tr align=center><td>standard</td><td>550</td><td>350</td><td align=left></td><td><a href='?action=stylepreview&id=1' target='_blank'>预览</a>|<a href='?action=code&id=1'>代码</a>|<a href='?action=styleset&id=1'>设置</a>|<a href='?action=toolbar&id=1'>工具栏</a>|<a href='?action=copy&id=1'>拷贝</a>|<a href='?action=styledel&id=1'", page)

        ' Admins, each in a session of their own, load the list and the password page at the same
        ' time, and each gets the whole page they asked for.
        Dim password = Site.GetPage(Client, "modipwd.aspx")
        ' Eight tasks each log in on their own. Even-numbered tasks fetch the list 25 times and
        ' odd-numbered ones the password page, and every body must equal the one fetched alone
        ' above, so no response may be cut short or mixed with another session's page.
        Dim work = Enumerable.Range(0, 8).Select(
            Async Function(n)
                Dim admin = Site.LoggedIn()
                For i = 1 To 25
                    If n Mod 2 = 0 Then
                        Assert.Equal(page, Await admin.GetStringAsync("style.aspx"))
                    Else
                        Assert.Equal(password, Await admin.GetStringAsync("modipwd.aspx"))
                    End If
                Next
            End Function).ToArray()
        ' WaitAll rethrows a failed assertion from any task inside an AggregateException, which
        ' fails the test.
        Task.WaitAll(work)
    End Sub

    <Fact>
    Public Sub AnAddedStyleListsAndReadsBackAsPostedAndADuplicateNameIsRefused()
        ' Starting from the add form's own defaults makes the post carry every field the form
        ' offers.
        Dim fields = Site.FormFields(Site.GetPage(Client, "style.aspx?action=styleadd"))
        Assert.Equal("550", fields("d_width"))
        Assert.Equal("0", fields("d_uploadtofileservice"))
        fields("d_name") = "mine"
        fields("d_width") = "640"
        ' The memo holds & and quotes, so it must be shown encoded in the list and read back
        ' unchanged through the form.
        fields("d_memo") = "a & ""memo"""
        fields("d_autodir") = "{yyyy}/"
        ' With d_sbsize left out of the post, the form read back below must leave it out too,
        ' because the whole dictionary is compared there.
        fields.Remove("d_sbsize")
        Assert.Contains("样式增加成功", Site.Post(Client, "style.aspx?action=StyleAddSave&id=", fields))

        Assert.Equal(2, Site.Stored("Style").Count)
        ' The stored style has 121 fields separated by |||, however many the post carried.
        Assert.Equal(121, Split(Site.Stored("Style")(1), "|||").Length)
        Assert.Contains("<td>mine</td><td>640</td><td>350</td><td align=left>a &amp; &quot;memo&quot;</td>", Site.GetPage(Client, "style.aspx"))
        ' The edit form for id 2 must show exactly the posted fields, so each field is stored and
        ' read at the same position.
        Assert.Equal(fields, Site.FormFields(Site.GetPage(Client, "style.aspx?action=styleset&id=2")))

        ' Names are compared without regard to case: MINE is refused beside mine, and nothing is
        ' appended.
        fields("d_name") = "MINE"
        Assert.True(Refused(Site.Post(Client, "style.aspx?action=StyleAddSave&id=", fields), "此样式名已经存在"))
        Assert.Equal(2, Site.Stored("Style").Count)
    End Sub

    <Fact>
    Public Sub AnEditIsStoredButAnotherStylesNameOrAMissingIdIsRefused()
        Dim fields = Site.FormFields(Site.GetPage(Client, "style.aspx?action=styleset&id=1"))
        Assert.Equal("standard", fields("d_name"))
        fields("d_height") = "420"
        fields("d_memo") = "changed"
        Assert.Contains("样式修改成功", Site.Post(Client, "style.aspx?action=StyleSetSave&id=1", fields))
        Assert.Equal(fields, Site.FormFields(Site.GetPage(Client, "style.aspx?action=styleset&id=1")))

        ' Copying style 1 creates standard1 as id 2. Renaming id 1 to standard1 must therefore be
        ' refused, and id 3 does not exist.
        Site.GetPage(Client, "style.aspx?action=copy&id=1")
        fields("d_name") = "standard1"
        Assert.True(Refused(Site.Post(Client, "style.aspx?action=StyleSetSave&id=1", fields), "此样式名已经存在"))
        fields("d_name") = "other"
        Assert.True(Refused(Site.Post(Client, "style.aspx?action=StyleSetSave&id=3", fields), "无效的样式ID号"))
        Assert.Equal("standard", Split(Site.Stored("Style")(0), "|||")(0))
        ' Ids that are past the end, negative or not numeric are refused by every action that
        ' takes a style id.
        For Each url In {"styleset&id=3", "styleset&id=-1", "styleset&id=x", "code&id=3", "toolbar&id=x", "stylepreview&id=3"}
            Assert.True(Refused(Site.GetPage(Client, "style.aspx?action=" & url), "无效的样式ID号"), url)
        Next
    End Sub

    <Fact>
    Public Sub ACopyTakesTheNextFreeNumberWithTheSameFieldsAndCopiesOfTheToolbars()
        Dim original = Site.Stored("Style")(0)
        ' A copy answers with a script that reloads the list.
        Assert.Contains("location.href=""?""", Site.GetPage(Client, "style.aspx?action=copy&id=1"))
        Site.GetPage(Client, "style.aspx?action=copy&id=1")
        Dim styles = Site.Stored("Style")
        ' The first copy of standard is named standard1 and the next standard2. Substring(8) drops
        ' the eight letters of "standard", so every other field must match the original.
        Assert.Equal({original, "standard1" & original.Substring(8), "standard2" & original.Substring(8)}, styles)
        Dim toolbars = Site.Stored("Toolbar")
        ' Each copy appends its own copies of style 1's two toolbars with the style id changed.
        ' Entry 0 reappears as entry 2 under style 2, and entry 1 reappears as entry 5 under style
        ' 3.
        Assert.Equal(6, toolbars.Count)
        Assert.Equal("2" & toolbars(0).Substring(1), toolbars(2))
        Assert.Equal("3" & toolbars(1).Substring(1), toolbars(5))
    End Sub

    <Fact>
    Public Sub ADeletedStyleGoesWithItsToolbarsAndTheLaterStylesMoveUp()
        Site.GetPage(Client, "style.aspx?action=copy&id=1")
        Site.GetPage(Client, "style.aspx?action=copy&id=1")
        ' Style 3 gets a third toolbar so the renumbering of its toolbars can be seen.
        Site.Post(Client, "style.aspx?id=3&action=toolbaradd", New Dictionary(Of String, String) From {{"d_name", "third"}, {"d_order", "3"}})

        Assert.Contains("location.href=""?""", Site.GetPage(Client, "style.aspx?action=styledel&id=2"))
        Assert.Equal({"standard", "standard2"}, Site.Stored("Style").Select(Function(s) Split(s, "|||")(0)))
        ' Deleting style 2 drops its two toolbars and moves style 3's three toolbars to style 2;
        ' the toolbar added last stays last.
        Assert.Equal({"1", "1", "2", "2", "2"}, Site.Stored("Toolbar").Select(Function(s) Split(s, "|||")(0)))
        Assert.EndsWith("|||third|||3", Site.Stored("Toolbar")(4))

        ' With every style deleted, the pages still open and a style can be added again.
        Site.GetPage(Client, "style.aspx?action=styledel&id=2")
        Site.GetPage(Client, "style.aspx?action=styledel&id=1")
        Assert.Empty(Site.Stored("Style"))
        Assert.Contains("以下为当前所有样式列表", Site.GetPage(Client, "style.aspx"))
        ' With no style left, the add form still fills its defaults, and the new style becomes id
        ' 1.
        Dim fields = Site.FormFields(Site.GetPage(Client, "style.aspx?action=styleadd"))
        fields("d_name") = "again"
        Assert.Contains("样式增加成功", Site.Post(Client, "style.aspx?action=StyleAddSave&id=", fields))
        Assert.Equal("again", Split(Site.Stored("Style")(0), "|||")(0))
    End Sub

    <Fact>
    Public Sub PreviewAndCodeHoldTheEditorAtTheStylesSize()
        ' The snippet embeds editor.htm from the parent folder with the style's name, at the
        ' style's width and height.
        Dim snippet = "<iframe id=eWebEditor1 src=""../editor.htm?id=content1&style=standard"" frameborder=0 scrolling=no width=""550"" height=""350""></iframe>"
        Dim preview = Site.GetPage(Client, "style.aspx?action=stylepreview&id=1")
        Assert.Contains("<input type=hidden name=content1 value="""">", preview)
        Assert.Contains(snippet, preview)
        ' The preview page goes without private.css, while the code page uses it and shows the
        ' snippet HTML-encoded in a read-only textarea.
        Assert.DoesNotContain("private.css", preview)
        Dim code = Site.GetPage(Client, "style.aspx?action=code&id=1")
        Assert.Contains("<textarea rows=6 cols=100 readonly>", code)
        Assert.Contains(WebUtility.HtmlEncode(snippet), code)
        Assert.Contains("private.css", code)
    End Sub
End Class
