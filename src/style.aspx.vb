Partial Class style_aspx
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '如果使用代码隐藏，则不要删除下面一行代码；
        '不要使用设计器修改它。
        InitializeComponent()
    End Sub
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

        sPosition &= "样式管理"
        ' A preview writes only the styled editor and ends the response, so no header, navigation
        ' or footer is added.
        If sACtion = "STYLEPREVIEW" Then
            If Not InitStyle() Then Exit Sub
            ShowStylePreview()
            Response.End()
        Else
            Call Header()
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
                ' The form is checked before saving, and the save routines stop the page when they
                ' report failure.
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
                ' Button actions need both the style and the toolbar loaded first.
                If Not InitToolBar() Then Exit Sub
                ShowButtonList()

            Case "BUTTONSAVE"
                If Not InitStyle() Then Exit Sub
                If Not InitToolBar() Then Exit Sub
                DoButtonSave()

            Case Else
                ShowStyleList()
        End Select
    End Sub

    Private Sub ShowPosition()
        Response.Write("<table border=0 cellspacing=1 align=center class=navi><tr><th>" & sPosition & "</th></tr>" _
                & "<tr><td align=center>[<a href='?'>所有样式列表</a>]&nbsp;&nbsp;&nbsp;&nbsp;[<a href='?action=styleadd'>新建一样式</a>]&nbsp;&nbsp;&nbsp;&nbsp;[<a href='#' onclick='history.back()'>返回前一页</a>]</td></tr>" _
                & "</table><br>")
    End Sub

    Private Sub ShowMessage(ByVal str)
        Response.Write("<table border=0 cellspacing=1 align=center class=list><tr><td>" & str & "</td></tr></table><br>")
    End Sub

    Private Sub ShowStyleList()
        ShowMessage("<b class=blue>以下为当前所有样式列表：</b>")
        Response.Write("<table border=0 cellpadding=0 cellspacing=1 class=list align=center><form action='?action=del' method=post name=myform>" _
                & "<tr align=center><th width='10%'>样式名</th><th width='10%'>最佳宽度</th><th width='10%'>最佳高度</th><th width='45%'>说明</th><th width='25%'>管理</th></tr>")

        Dim a, i, s
        ' Styles are listed from index 1, and that index is the id used in every action link.
        For i = 1 To UBound(aStyle)
            a = Split(aStyle(i), "|||")
            s = "<a href='?action=stylepreview&id=" & i & "' target='_blank'>预览</a>" _
                & "|<a href='?action=code&id=" & i & "'>代码</a>" _
                & "|<a href='?action=styleset&id=" & i & "'>设置</a>" _
                & "|<a href='?action=toolbar&id=" & i & "'>工具栏</a>" _
                & "|<a href='?action=copy&id=" & i & "'>拷贝</a>" _
                & "|<a href='?action=styledel&id=" & i & "' onclick=""return confirm('提示：您确定要删除此样式吗？')"">删除</a>"
            ' Fields are read by position: 0 is the name, 4 the width, 5 the height and 26 the
            ' memo.
            Response.Write("<tr align=center><td>" & outHTML(a(0)) & "</td>" & "<td>" & a(4) & "</td>" & "<td>" & a(5) & "</td>" & "<td align=left>" & outHTML(a(26)) & "</td>" & "<td>" & s & "</td>" & "</tr>")
        Next
        Response.Write("</table><br>")

        ShowMessage("<b class=blue>提示：</b>你可以通过""拷贝""一样式以达到快速新建样式的目的。")
    End Sub

    Private Sub DoCopy()
        Dim sNewStyleName, sTmpStyleName, a, b, i, nMaxToolBarID
        sTmpStyleName = False
        b = 0
        ' Append 1, 2, 3 and so on to the source name until StyleName2ID finds no match. If
        ' "standard1" exists, the copy becomes "standard2".
        Do While sTmpStyleName = False
            b = b + 1
            sNewStyleName = sStyleName & b
            If StyleName2ID(sNewStyleName) = -1 Then sTmpStyleName = True
        Loop
        a = UBound(aStyle) + 1
        ReDim Preserve aStyle(a)
        ' The stored record starts with the style name, so only the name is swapped and the rest,
        ' from the first "|||" on, is kept. For example, "standard|||..." becomes
        ' "standard1|||...".
        aStyle(a) = sNewStyleName & Mid(aStyle(nStyleID), Len(sStyleName) + 1)

        Dim aTool
        ' The bound is read before any rows are appended, so toolbars added for the copy are not
        ' scanned and copied again.
        nMaxToolBarID = UBound(aToolbar)
        For b = 1 To nMaxToolBarID
            aTool = Split(aToolbar(b), "|||")

            ' A toolbar belongs to a style when its first field equals the style id taken from the
            ' request.
            If aTool(0) = sStyleID Then
                i = UBound(aToolbar) + 1
                ReDim Preserve aToolbar(i)
                ' The copied toolbar rows point at the new style through its index a. Name, order
                ' and buttons are taken over unchanged.
                aToolbar(i) = a & "|||" & aTool(1) & "|||" & aTool(2) & "|||" & aTool(3)
            End If
        Next

        Call WriteConfig()
        GoUrl("?")
    End Sub

    Private Function StyleName2ID(ByVal str)
        Dim i
        StyleName2ID = -1
        For i = 1 To UBound(aStyle)
            ' Names are compared without regard to case, so "Standard" and "standard" count as the
            ' same style. The result is -1 when no style matches.
            If LCase(Split(aStyle(i), "|||")(0)) = LCase(str) Then
                StyleName2ID = i
                Exit For
            End If
        Next
    End Function

End Class
