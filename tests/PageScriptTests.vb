' The jobs that run through the pages' scripts (private.js and the editor stand-in), in Chromium.
<Collection("site")>
Public Class PageScriptTests
    Inherits SiteTest
    Implements IDisposable

    ''' <summary>
    ''' Each fact gets its own instance of this class, so every test gets a fresh Browser and a
    ''' fresh login, and Dispose releases it afterwards.
    ''' </summary>
    Private ReadOnly Browser As New Browser()

    Public Sub New(ByVal site As Site)
        MyBase.New(site)
        Browser.Open(site.BaseUrl & "src/login.aspx")
        ' Logging in through the real form gives the browser its own session cookie, which every
        ' later Open relies on. It is separate from the HttpClient sessions the base class
        ' creates.
        Browser.Run("document.myform.usr.value = 'admin'; document.myform.pwd.value = 'admin'")
        Browser.Submit()
    End Sub

    Private Sub Open(ByVal page As String)
        Browser.Open(Site.BaseUrl & "src/" & page)
        ' Fails the test if any resource the page loaded came back with a status other than 200. A
        ' missing favicon is the one miss allowed.
        Assert.Equal("true", Browser.Run("performance.getEntriesByType('resource').every(e => e.responseStatus == 200 || e.name.endsWith('/favicon.ico'))"))
        ' Defines pick(id, values) on the page. It selects exactly those options of the list whose
        ' value is in values and clears the rest, as a user's multi-selection would.
        Browser.Run("window.pick = (id, values) => { for (const o of document.getElementById(id).options) o.selected = values.includes(o.value); }")
    End Sub

    ' Runs the script, then the check, and returns what the check gave and the alerts it showed.
    Private Function Check(ByVal script As String, ByVal test As String) As String
        ' Resetting the form first keeps each check free of the previous one's field values. The
        ' result is the check's values followed by the alert texts, joined by spaces, so a
        ' validation that returns false after one alert reads "false <message>".
        Return Browser.Run("document.myform.reset(); alerts = []; " & script & "; [" & test & "].concat(alerts).join(' ')")
    End Function

    <Fact>
    Public Sub TheButtonPageMovesButtonsBetweenTheListsAndSavesTheChosenSet()
        Open("style.aspx?action=buttonset&id=1&toolbarid=1")
        Assert.Equal("16", Browser.Run("document.getElementById('sel1').options.length"))
        Assert.Equal("加粗 (Bold)", Browser.Run("document.getElementById('sel2').options[0].text"))
        ' Runs the page's own Add, Down, Up and Del functions on the two lists; the order in
        ' chosen below is what they must leave behind.
        Browser.Run("pick('sel1', ['Undo', 'Code']); Add(); pick('sel2', ['Bold', 'Underline']); Down(); pick('sel2', ['Code']); Up(); pick('sel2', ['StrikeThrough']); Del()")
        ' A double-click on the left list adds the picked button too, which puts Link last.
        Browser.Run("pick('sel1', ['Link']); document.getElementById('sel1').dispatchEvent(new MouseEvent('dblclick'))")
        Dim chosen = "Italic|Bold|Underline|JustifyLeft|JustifyCenter|JustifyRight|Code|Undo|Link"
        ' d_button is the field the page keeps in step with the right-hand list, holding the
        ' button values joined by |.
        Assert.Equal(chosen, Browser.Run("document.myform.d_button.value"))
        Browser.Submit()
        Assert.Contains("工具栏按钮设置保存成功", Browser.Run("document.body.innerHTML"))
        ' A toolbar record is stored as style id, buttons, name and order joined by |||, so the
        ' saved set lands in the second field of toolbar 1.
        Assert.Equal("1|||" & chosen & "|||工具栏1|||1", Site.Stored("Toolbar")(0))
    End Sub

    <Fact>
    Public Sub TheStyleFormIsCheckedBeforeItPosts()
        Open("style.aspx?action=styleadd")
        Dim f = "document.myform."
        ' A name of one space is refused like an empty one.
        Assert.Equal("false 样式名称不能为空！", Check(f & "d_name.value = ' '", "checkStyleSetForm(document.myform)"))
        Assert.Equal("false 最佳宽度必须为数字！", Check(f & "d_name.value = 'web'; " & f & "d_width.value = 'wide'", "checkStyleSetForm(document.myform)"))
        ' d_baseurl 0 selects relative path mode. The next three checks show that d_basehref must
        ' then end in / and the content path must not start with /.
        Dim relative = f & "d_name.value = 'web'; " & f & "d_baseurl.value = '0'; "
        Assert.Contains("false 相对路径模式下，显示路径", Check(relative & f & "d_basehref.value = '/a'", "checkStyleSetForm(document.myform)"))
        Assert.Contains("false 相对路径模式下，内容路径", Check(relative & f & "d_basehref.value = '/a/'; " & f & "d_contentpath.value = '/b'", "checkStyleSetForm(document.myform)"))
        Assert.Equal("true", Check(relative & f & "d_basehref.value = '/a/'; " & f & "d_contentpath.value = 'b'", "checkStyleSetForm(document.myform)"))
        ' d_advapiflag 2 requires an encryption key. 'a-b' is refused, while the key
        ' CreateRndEncryptKey fills in must be at least 8 letters or digits and pass the whole
        ' form check.
        Dim session = f & "d_name.value = 'web'; " & f & "d_advapiflag.value = '2'; "
        Assert.Contains("false 启用高级接口时", Check(session & f & "d_encryptkey.value = 'a-b'", "checkStyleSetForm(document.myform)"))
        Assert.Equal("true true", Check(session & "CreateRndEncryptKey()", "checkStyleSetForm(document.myform), /^[A-Za-z0-9]{8,}$/.test(" & f & "d_encryptkey.value)"))

        ' doCheckWH(1) measures the watermark text at the chosen font size and writes its width
        ' and height into the form. Three words at size 40 must come out wider than 200 and taller
        ' than 30.
        Assert.Equal("true true", Check(f & "d_sytext.value = 'mark mark mark'; " & f & "d_syfontsize.value = '40'; doCheckWH(1)", f & "d_sywztextwidth.value > 200, " & f & "d_sywztextheight.value > 30"))
        ' doCheckWH(2) writes the picture's size only once it has loaded, so the run waits 300 ms
        ' before reading it. The inline image is expected to measure 3x2.
        Browser.Run(f & "d_sypicpath.value = 'data:image/gif;base64,R0lGODlhAwACAIAAAP///wAAACwAAAAAAwACAAACAoRRADs='; doCheckWH(2); new Promise(r => setTimeout(r, 300))")
        Assert.Equal("3x2", Browser.Run(f & "d_sytpimagewidth.value + 'x' + " & f & "d_sytpimageheight.value"))

        ' Reset clears the values the checks above left behind, so the submitted form carries the
        ' defaults plus a name only.
        Browser.Run("document.myform.reset(); " & f & "d_name.value = 'web'")
        Browser.Submit()
        Assert.Contains("样式增加成功", Browser.Run("document.body.innerHTML"))
        ' The added style is appended after the shipped one, and its name is its first ||| field.
        Assert.Equal("web", Split(Site.Stored("Style")(1), "|||")(0))
    End Sub

    <Fact>
    Public Sub ThePasswordFormRefusesTwoPasswordsThatDiffer()
        Open("modipwd.aspx")
        Dim f = "document.myform."
        ' Both boxes filled but different gives the mismatch message; both empty gives the
        ' empty-password message instead.
        Assert.Equal("false 新密码和确认密码不相同！", Check(f & "newpwd1.value = 'a'; " & f & "newpwd2.value = 'b'", "checkModipwdForm()"))
        Assert.Equal("false 新密码不能为空！", Check("", "checkModipwdForm()"))
        Browser.Run(f & "newpwd1.value = 'a'; " & f & "newpwd2.value = 'a'")
        Browser.Submit()
        ' Settings live in config.aspx as lines of the form 'Key = "value"', the same shape
        ' Site.Stored reads.
        Assert.Matches("'Password = ""a""", File.ReadAllText(Site.ConfigPath))
    End Sub

    <Fact>
    Public Sub ThePreviewShowsTheEditorStandInAtTheStylesSize()
        Open("style.aspx?action=stylepreview&id=1")
        Dim frame = "document.getElementById('eWebEditor1')"
        ' Waits for the frame's document to finish loading, whether it already has or fires onload
        ' later, before its size and content are read.
        Browser.Run("new Promise(r => " & frame & ".contentDocument.readyState == 'complete' ? r() : " & frame & ".onload = r)")
        ' 550x350 is the width and height of style 1, and styleName is the element in the framed
        ' page that shows the style's name.
        Assert.Equal("550x350 style: standard", Browser.Run(frame & ".offsetWidth + 'x' + " & frame & ".offsetHeight + ' ' + " & frame & ".contentDocument.getElementById('styleName').textContent"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the browser is closed here; the site belongs to the collection fixture and outlives
        ' this test.
        Browser.Dispose()
    End Sub
End Class
