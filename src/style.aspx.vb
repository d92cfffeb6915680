' Runs the admin screens for editor styles: each style is one "|||"-separated record in aStyle,
' and each toolbar is a record in aToolbar whose first field is the id of its style. Page_Load
' checks admin rights first. It then either writes a standalone preview page or wraps Content in
' the shared header and footer. Content picks a handler from sAction; most actions call InitStyle
' first, and the handlers then work on the fields it fills, such as nStyleID and sStyleName.
' Changes are saved through WriteConfig followed by a redirect; GetStyleDataString builds a record
' from the fields, and GetStyleCode builds the embed snippet used by both the code view and the
' preview.
Partial Class style_aspx
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Only calls the designer's InitializeComponent, which does nothing here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '如果使用代码隐藏，则不要删除下面一行代码；
        '不要使用设计器修改它。
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Untyped fields that hold the settings of one style for the current request; most of them are
    ''' packed into a record by GetStyleDataString, but the sToolBar* values, nStyleIsSys, sStyleID
    ''' and nStyleID are not among them.
    ''' </summary>
    Dim sStyleID, nStyleID, sStyleName, sFixWidth, sSkin, sStyleUploadDir, sStyleWidth, sStyleHeight, sStyleMemo
    Dim nStyleIsSys, sStyleStateFlag, sStyleDetectFromWord, sStyleInitMode, sStyleBaseUrl, sStyleUploadObject
    Dim sStyleAutoDir, sStyleBaseHref, sStyleContentPath, sStyleAutoRemote, sStyleShowBorder, sAutoDetectLanguage, sDefaultLanguage
    Dim sStyleAllowBrowse, sSLTFlag, sSLTMode, sSLTCheckFlag, sSLTMinSize, sSLTOkSize, sSYWZFlag, sSYText, sSYFontColor, sSYFontSize
    Dim sSYFontName, sSYPicPath, sSLTSYObject, sSLTSYExt, sSYWZMinWidth, sSYShadowColor, sSYShadowOffset, sSYWZMinHeight
    Dim sSYWZPosition, sSYWZTextWidth, sSYWZTextHeight, sSYWZPaddingH, sSYWZPaddingV, sSYTPFlag, sSYTPMinWidth, sSYTPMinHeight
    Dim sSYTPPosition, sSYTPPaddingH, sSYTPPaddingV, sSYTPImageWidth, sSYTPImageHeight, sSYTPOpacity, sAdvApiFlag
    Dim sStyleFileExt, sStyleFlashExt, sStyleImageExt, sStyleMediaExt, sStyleRemoteExt, sStyleLocalExt, sStyleFileSize, sStyleFlashSize, sStyleImageSize, sStyleMediaSize, sStyleRemoteSize, sStyleLocalSize
    Dim sToolBarID, sToolBarName, sToolBarOrder, sToolBarButton, sSBCode, sSBEdit, sSBText, sSBView, sSBSize, sEnterMode, sAreaCssMode, sFileNameMode, sEncryptKey, sPaginationMode, sPaginationKey, sPaginationAutoFlag, sPaginationAutoNum, sSpaceSize, sMFUMode, sMFUBlockSize, sMFUEnable, sCodeFormat, sTB2Flag, sTB2Mode, sTB2Max, sShowBlock, sFileNameSameFix, sAutoDirOrderFlag, sAutoTypeDirImage, sAutoTypeDirFlash, sAutoTypeDirMedia, sAutoTypeDirAttach, sAutoTypeDirRemote, sAutoTypeDirLocal, sWordImportInitMode, sQuickFormatInitFontName, sQuickFormatInitFontSize, sUIMinHeight
    Dim sSYValidNormal, sSYValidLocal, sSYValidRemote, sAutoDoneWordPaste, sAutoDoneExcelPaste, sAutoDoneQuickFormat, sFSUploadToFileService
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用于初始化页面的用户代码

        If InitAdmin(True) = False Then Exit Sub

        ' sPosition is the breadcrumb text that ShowPosition later prints as the heading.
        sPosition &= "样式管理"
        ' The preview is handled before Header because it writes a complete HTML document of its
        ' own.
        If sAction = "STYLEPREVIEW" Then
            If Not InitStyle() Then Exit Sub
            ShowStylePreview()
            ' Ends the response so the admin header and footer are not added to the preview page.
            Response.End()
        Else
            Call mPublic.Header()
            ShowPosition()
            Content()
            Call Footer()
        End If
    End Sub

    Private Sub Content()
        Select Case sAction
            Case "COPY"
                If Not InitStyle() Then Exit Sub
                DoCopy()
                ShowStyleList()

            Case "STYLEADD"
                ShowStyleForm("ADD")

            Case "STYLESET"
                If Not InitStyle() Then Exit Sub
                ShowStyleForm("SET")

            Case "STYLEADDSAVE"
                CheckStyleForm()
                If Not DoStyleAddSave() Then Exit Sub

            Case "STYLESETSAVE"
                CheckStyleForm()
                If Not DoStyleSetSave() Then Exit Sub

            Case "STYLEDEL"
                If Not InitStyle() Then Exit Sub
                DoStyleDel()
                Call ShowStyleList()

            Case "CODE"
                If Not InitStyle() Then Exit Sub
                ShowStyleCode()

            Case "TOOLBAR" '配置工具栏
                If Not InitStyle() Then Exit Sub
                ShowToolBarList()

            Case "TOOLBARADD" '执行添加工具栏
                If Not InitStyle() Then Exit Sub
                If Not DoToolBarAdd() Then Exit Sub
                ShowToolBarList()

            Case "TOOLBARMODI" '执行修改工具栏
                If Not InitStyle() Then Exit Sub
                DoToolBarModi()
                ShowToolBarList()

            Case "TOOLBARDEL" '执行删除工具栏
                If Not InitStyle() Then Exit Sub
                DoToolBarDel()
                ShowToolBarList()

            Case "BUTTONSET" '配置工具栏内的按纽
                If Not InitStyle() Then Exit Sub
                If Not InitToolBar() Then Exit Sub
                ShowButtonList()

            Case "BUTTONSAVE"
                If Not InitStyle() Then Exit Sub
                If Not InitToolBar() Then Exit Sub
                DoButtonSave()

            ' An unknown or missing action falls back to the style list.
            Case Else
                ShowStyleList()
        End Select
    End Sub

    Private Sub ShowPosition()
        Response.Write("<table border=0 cellspacing=1 align=center class=navi><tr><th>" & sPosition & "</th></tr>" _
                & "<tr><td align=center>[<a href='?'>所有样式列表</a>]&nbsp;&nbsp;&nbsp;&nbsp;[<a href='?action=styleadd'>新建一样式</a>]&nbsp;&nbsp;&nbsp;&nbsp;[<a href='#' onclick='history.back()'>返回前一页</a>]</td></tr>" _
                & "</table><br>")
    End Sub

    ''' <summary>
    ''' The argument is written as raw HTML, so callers must escape any user text themselves, as
    ''' ShowStyleCode does with outHTML.
    ''' </summary>
    Private Sub ShowMessage(ByVal str)
        Response.Write("<table border=0 cellspacing=1 align=center class=list><tr><td>" & str & "</td></tr></table><br>")
    End Sub

    Private Sub ShowStyleList()
        ShowMessage("<b class=blue>以下为当前所有样式列表：</b>")
        Response.Write("<table border=0 cellpadding=0 cellspacing=1 class=list align=center><form action='?action=del' method=post name=myform>" _
                & "<tr align=center><th width='10%'>样式名</th><th width='10%'>最佳宽度</th><th width='10%'>最佳高度</th><th width='45%'>说明</th><th width='25%'>管理</th></tr>")

        Dim a, i, s
        ' Starts at 1 because slot 0 of aStyle holds no style; the same base is used by
        ' StyleName2ID and by DoCopy.
        For i = 1 To UBound(aStyle)
            a = Split(aStyle(i), "|||")
            ' Each link passes the style's array position as id, so ids change when an earlier
            ' style is deleted and the list is renumbered.
            s = "<a href='?action=stylepreview&id=" & i & "' target='_blank'>预览</a>" _
                & "|<a href='?action=code&id=" & i & "'>代码</a>" _
                & "|<a href='?action=styleset&id=" & i & "'>设置</a>" _
                & "|<a href='?action=toolbar&id=" & i & "'>工具栏</a>" _
                & "|<a href='?action=copy&id=" & i & "'>拷贝</a>" _
                & "|<a href='?action=styledel&id=" & i & "' onclick=""return confirm('提示：您确定要删除此样式吗？')"">删除</a>"
            ' Fields 0, 4, 5 and 26 are the name, best width, best height and memo, matching the
            ' positions written by GetStyleDataString; the name and memo are escaped, while the
            ' sizes are written as they are.
            Response.Write("<tr align=center><td>" & outHTML(a(0)) & "</td>" & "<td>" & a(4) & "</td>" & "<td>" & a(5) & "</td>" & "<td align=left>" & outHTML(a(26)) & "</td>" & "<td>" & s & "</td>" & "</tr>")
        Next
        Response.Write("</table><br>")

        ShowMessage("<b class=blue>提示：</b>你可以通过""拷贝""一样式以达到快速新建样式的目的。")
    End Sub

    Private Sub DoCopy()
        Dim sNewStyleName, bNameFree, a, b, i, nMaxToolBarID
        bNameFree = False
        b = 0
        ' Tries suffixes 1, 2, 3 and so on until StyleName2ID reports the name as unused; for
        ' example, if "std1" exists but "std2" does not, the copy is named "std2".
        Do While bNameFree = False
            b = b + 1
            sNewStyleName = sStyleName & b
            If StyleName2ID(sNewStyleName) = -1 Then bNameFree = True
        Loop
        ' a is the index the copy will take, and it also serves as the style id of the copied
        ' toolbars.
        a = UBound(aStyle) + 1
        ReDim Preserve aStyle(a)
        ' Swaps only the name at the front of the record: with the name "std" and the record
        ' "std|||550|||...", Mid from position 4 keeps "|||550|||...", giving "std2|||550|||...".
        ' This requires the record to begin with sStyleName.
        aStyle(a) = sNewStyleName & Mid(aStyle(nStyleID), Len(sStyleName) + 1)

        Dim aTool
        ' The bound is taken before any toolbars are appended, so copies added inside the loop are
        ' never scanned and copied again.
        nMaxToolBarID = UBound(aToolbar)
        For b = 1 To nMaxToolBarID
            aTool = Split(aToolbar(b), "|||")

            ' Field 0 links a toolbar to its style; fields 1 to 3 are copied unchanged.
            If aTool(0) = sStyleID Then
                i = UBound(aToolbar) + 1
                ReDim Preserve aToolbar(i)
                aToolbar(i) = a & "|||" & aTool(1) & "|||" & aTool(2) & "|||" & aTool(3)
            End If
        Next

        Call WriteConfig()
        GoUrl("?")
    End Sub

    ''' <summary>
    ''' Returns the first index whose name matches, ignoring case, or -1 if none does; DoCopy relies
    ''' on -1 to recognise a free name.
    ''' </summary>
    Private Function StyleName2ID(ByVal str)
        Dim i
        StyleName2ID = -1
        For i = 1 To UBound(aStyle)
            If LCase(Split(aStyle(i), "|||")(0)) = LCase(str) Then
                StyleName2ID = i
                Exit For
            End If
        Next
    End Function

    ' The stored record of the style held in the fields: each value at the position InitStyle
    ' reads it from, joined by "|||"; positions 21 and 105 to 119 stay empty.
    Private Function GetStyleDataString()
        ' Bounds 0 to 120 make 121 slots, so Join always produces 121 fields, even where a slot
        ' was never set.
        Dim a(120) As String
        a(0) = sStyleName
        a(1) = sFixWidth
        a(2) = sSkin
        a(3) = sStyleUploadDir
        a(4) = sStyleWidth
        a(5) = sStyleHeight
        a(6) = sStyleFileExt
        a(7) = sStyleFlashExt
        a(8) = sStyleImageExt
        a(9) = sStyleMediaExt
        a(10) = sStyleRemoteExt
        a(11) = sStyleFileSize
        a(12) = sStyleFlashSize
        a(13) = sStyleImageSize
        a(14) = sStyleMediaSize
        a(15) = sStyleRemoteSize
        a(16) = sStyleStateFlag
        a(17) = sStyleDetectFromWord
        a(18) = sStyleInitMode
        a(19) = sStyleBaseUrl
        a(20) = sStyleUploadObject
        a(22) = sStyleBaseHref
        a(23) = sStyleContentPath
        a(24) = sStyleAutoRemote
        a(25) = sStyleShowBorder
        a(26) = sStyleMemo
        a(27) = sAutoDetectLanguage
        a(28) = sDefaultLanguage
        a(29) = sSLTFlag
        a(30) = sSLTMinSize
        a(31) = sSLTOkSize
        a(32) = sSYWZFlag
        a(33) = sSYText
        a(34) = sSYFontColor
        a(35) = sSYFontSize
        a(36) = sSYFontName
        a(37) = sSYPicPath
        a(38) = sSLTSYObject
        a(39) = sSLTSYExt
        a(40) = sSYWZMinWidth
        a(41) = sSYShadowColor
        a(42) = sSYShadowOffset
        a(43) = sStyleAllowBrowse
        a(44) = sStyleLocalExt
        a(45) = sStyleLocalSize
        a(46) = sSYWZMinHeight
        a(47) = sSYWZPosition
        a(48) = sSYWZTextWidth
        a(49) = sSYWZTextHeight
        a(50) = sSYWZPaddingH
        a(51) = sSYWZPaddingV
        a(52) = sSYTPFlag
        a(53) = sSYTPMinWidth
        a(54) = sSYTPMinHeight
        a(55) = sSYTPPosition
        a(56) = sSYTPPaddingH
        a(57) = sSYTPPaddingV
        a(58) = sSYTPImageWidth
        a(59) = sSYTPImageHeight
        a(60) = sSYTPOpacity
        a(61) = sAdvApiFlag
        a(62) = sSBCode
        a(63) = sSBEdit
        a(64) = sSBText
        a(65) = sSBView
        a(66) = sEnterMode
        a(67) = sAreaCssMode
        a(68) = sFileNameMode
        a(69) = sSLTMode
        a(70) = sEncryptKey
        a(71) = sStyleAutoDir
        a(72) = sPaginationMode
        a(73) = sPaginationKey
        a(74) = sPaginationAutoFlag
        a(75) = sPaginationAutoNum
        a(76) = sSBSize
        a(77) = sSLTCheckFlag
        a(78) = sSpaceSize
        a(79) = sMFUMode
        a(80) = sMFUBlockSize
        a(81) = sMFUEnable
        a(82) = sCodeFormat
        a(83) = sTB2Flag
        a(84) = sTB2Mode
        a(85) = sTB2Max
        a(86) = sShowBlock
        a(87) = sFileNameSameFix
        a(88) = sAutoDirOrderFlag
        a(89) = sAutoTypeDirImage
        a(90) = sAutoTypeDirFlash
        a(91) = sAutoTypeDirMedia
        a(92) = sAutoTypeDirAttach
        a(93) = sAutoTypeDirRemote
        a(94) = sAutoTypeDirLocal
        a(95) = sWordImportInitMode
        a(96) = sQuickFormatInitFontName
        a(97) = sQuickFormatInitFontSize
        a(98) = sUIMinHeight
        a(99) = sSYValidNormal
        a(100) = sSYValidLocal
        a(101) = sSYValidRemote
        a(102) = sAutoDoneWordPaste
        a(103) = sAutoDoneExcelPaste
        a(104) = sAutoDoneQuickFormat
        a(120) = sFSUploadToFileService
        ' Unset slots hold Nothing, which Join writes as empty text, so the field positions stay
        ' fixed.
        GetStyleDataString = Join(a, "|||")
    End Function

    ' An emptied entry is dropped by WriteConfig together with its toolbars, and the styles after
    ' it are renumbered; the list is then reloaded, since aStyle still holds the emptied entry.
    Private Sub DoStyleDel()
        ' nStyleID is the position chosen by InitStyle from the request's id.
        aStyle(nStyleID) = ""
        Call WriteConfig()
        GoUrl("?")
    End Sub

    ' The snippet a user's page pastes in to use this style: a hidden field for the content and
    ' the editor page at the style's best width and height.
    Private Function GetStyleCode()
        ' The name goes into the URL query as it stands, and the editor loads the style by that
        ' name.
        GetStyleCode = "<input type=hidden name=content1 value="""">" & vbCrLf _
            & "<iframe id=eWebEditor1 src=""../editor.htm?id=content1&style=" & sStyleName & """ frameborder=0 scrolling=no width=""" & sStyleWidth & """ height=""" & sStyleHeight & """></iframe>"
    End Function

    ' The snippet, shown escaped.
    Private Sub ShowStyleCode()
        ShowMessage("<b class=blue>样式（" & outHTML(sStyleName) & "）的调用代码：</b>")
        ' Escaping keeps the iframe and closing tags in the snippet from being read as markup,
        ' which would close the textarea early.
        Response.Write("<table border=0 cellspacing=1 align=center class=form><tr><td><textarea rows=6 cols=100 readonly>" & inHTML(GetStyleCode()) & "</textarea></td></tr></table><br>")
    End Sub

    ' The same snippet live, on a bare page, so the browser shows the editor at the style's size.
    Private Sub ShowStylePreview()
        ' Only the title is escaped; the snippet below it must stay live markup so the editor
        ' actually loads.
        Response.Write("<html><head><meta http-equiv='Content-Type' content='text/html; charset=utf-8'><title>" & outHTML(sStyleName) & "</title></head><body>")
        Response.Write(GetStyleCode())
        Response.Write("</body></html>")
    End Sub

End Class
