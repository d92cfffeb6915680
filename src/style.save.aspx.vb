Option Strict Off
Option Explicit On

Partial Class style_aspx
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Copies every posted style field into the page's style variables, trimmed, so the save
    ''' methods below can build the stored entry from them. These are the same variables InitStyle
    ''' fills from a stored record, so a new field needs a line in both places. Request.Item
    ''' searches the query string, form, cookies and server variables. A field found in none of them
    ''' comes back as Nothing, which Trim turns into an empty string, so a missing field becomes
    ''' empty rather than failing. No value is checked here.
    ''' </summary>
    Private Sub CheckStyleForm()
        sStyleName = Trim(Request.Item("d_name"))
        sFixWidth = Trim(Request.Item("d_fixwidth"))
        sSkin = Trim(Request.Item("d_skin"))

        sStyleUploadDir = Trim(Request.Item("d_uploaddir"))
        sStyleWidth = Trim(Request.Item("d_width"))
        sStyleHeight = Trim(Request.Item("d_height"))

        sStyleFileExt = Trim(Request.Item("d_fileext"))
        sStyleFlashExt = Trim(Request.Item("d_flashext"))
        sStyleImageExt = Trim(Request.Item("d_imageext"))
        sStyleMediaExt = Trim(Request.Item("d_mediaext"))
        sStyleRemoteExt = Trim(Request.Item("d_remoteext"))

        sStyleFileSize = Trim(Request.Item("d_filesize"))
        sStyleFlashSize = Trim(Request.Item("d_flashsize"))
        sStyleImageSize = Trim(Request.Item("d_imagesize"))
        sStyleMediaSize = Trim(Request.Item("d_mediasize"))
        sStyleRemoteSize = Trim(Request.Item("d_remotesize"))

        sStyleStateFlag = Trim(Request.Item("d_stateflag"))
        sStyleDetectFromWord = Trim(Request.Item("d_detectfromword"))
        sStyleInitMode = Trim(Request.Item("d_initmode"))

        sStyleBaseUrl = Trim(Request.Item("d_baseurl"))
        sStyleUploadObject = Trim(Request.Item("d_uploadobject"))

        sStyleBaseHref = Trim(Request.Item("d_basehref"))
        sStyleContentPath = Trim(Request.Item("d_contentpath"))
        sStyleAutoRemote = Trim(Request.Item("d_autoremote"))

        sStyleShowBorder = Trim(Request.Item("d_showborder"))
        sStyleMemo = Trim(Request.Item("d_memo"))

        sAutoDetectLanguage = Trim(Request.Item("d_autodetectlanguage"))
        sDefaultLanguage = Trim(Request.Item("d_defaultlanguage"))

        sSLTFlag = Trim(Request.Item("d_sltflag"))
        sSLTMinSize = Trim(Request.Item("d_sltminsize"))
        sSLTOkSize = Trim(Request.Item("d_sltoksize"))

        sSYWZFlag = Trim(Request.Item("d_sywzflag"))
        sSYText = Trim(Request.Item("d_sytext"))
        sSYFontColor = Trim(Request.Item("d_syfontcolor"))
        sSYFontSize = Trim(Request.Item("d_syfontsize"))
        sSYFontName = Trim(Request.Item("d_syfontname"))
        sSYPicPath = Trim(Request.Item("d_sypicpath"))
        sSLTSYObject = Trim(Request.Item("d_sltsyobject"))
        sSLTSYExt = Trim(Request.Item("d_sltsyext"))
        sSYWZMinWidth = Trim(Request.Item("d_sywzminwidth"))
        sSYShadowColor = Trim(Request.Item("d_syshadowcolor"))
        sSYShadowOffset = Trim(Request.Item("d_syshadowoffset"))

        sStyleAllowBrowse = Trim(Request.Item("d_allowbrowse"))

        sStyleLocalExt = Trim(Request.Item("d_localext"))
        sStyleLocalSize = Trim(Request.Item("d_localsize"))
        sSYWZMinHeight = Trim(Request.Item("d_sywzminheight"))
        sSYWZPosition = Trim(Request.Item("d_sywzposition"))
        sSYWZTextWidth = Trim(Request.Item("d_sywztextwidth"))
        sSYWZTextHeight = Trim(Request.Item("d_sywztextheight"))
        sSYWZPaddingH = Trim(Request.Item("d_sywzpaddingh"))
        sSYWZPaddingV = Trim(Request.Item("d_sywzpaddingv"))

        sSYTPFlag = Trim(Request.Item("d_sytpflag"))
        sSYTPMinWidth = Trim(Request.Item("d_sytpminwidth"))
        sSYTPMinHeight = Trim(Request.Item("d_sytpminheight"))
        sSYTPPosition = Trim(Request.Item("d_sytpposition"))
        sSYTPPaddingH = Trim(Request.Item("d_sytppaddingh"))
        sSYTPPaddingV = Trim(Request.Item("d_sytppaddingv"))
        sSYTPImageWidth = Trim(Request.Item("d_sytpimagewidth"))
        sSYTPImageHeight = Trim(Request.Item("d_sytpimageheight"))
        sSYTPOpacity = Trim(Request.Item("d_sytpopacity"))


        sAdvApiFlag = Trim(Request.Item("d_advapiflag"))

        sSBCode = Trim(Request.Item("d_sbcode"))
        sSBEdit = Trim(Request.Item("d_sbedit"))
        sSBText = Trim(Request.Item("d_sbtext"))
        sSBView = Trim(Request.Item("d_sbview"))

        sEnterMode = Trim(Request.Item("d_entermode"))
        sAreaCssMode = Trim(Request.Item("d_areacssmode"))
        sFileNameMode = Trim(Request.Item("d_filenamemode"))
        sSLTMode = Trim(Request.Item("d_sltmode"))

        sEncryptKey = Trim(Request.Item("d_encryptkey"))

        sStyleAutoDir = Trim(Request.Item("d_autodir"))

        sPaginationMode = Trim(Request.Item("d_paginationmode"))
        sPaginationKey = Trim(Request.Item("d_paginationkey"))

        sPaginationAutoFlag = Trim(Request.Item("d_paginationautoflag"))
        sPaginationAutoNum = Trim(Request.Item("d_paginationautonum"))

        sSBSize = Trim(Request.Item("d_sbsize"))

        sSLTCheckFlag = Trim(Request.Item("d_sltcheckflag"))

        sSpaceSize = Trim(Request.Item("d_spacesize"))

        sMFUMode = Trim(Request.Item("d_mfumode"))
        sMFUBlockSize = Trim(Request.Item("d_mfublocksize"))
        sMFUEnable = Trim(Request.Item("d_mfuenable"))

        sCodeFormat = Trim(Request.Item("d_codeformat"))

        sTB2Flag = Trim(Request.Item("d_tb2flag"))
        sTB2Mode = Trim(Request.Item("d_tb2mode"))
        sTB2Max = Trim(Request.Item("d_tb2max"))
        sShowBlock = Trim(Request.Item("d_showblock"))
        sFileNameSameFix = Trim(Request.Item("d_filenamesamefix"))

        sAutoDirOrderFlag = Trim(Request.Item("d_autodirorderflag"))
        sAutoTypeDirImage = Trim(Request.Item("d_autotypedirimage"))
        sAutoTypeDirFlash = Trim(Request.Item("d_autotypedirflash"))
        sAutoTypeDirMedia = Trim(Request.Item("d_autotypedirmedia"))
        sAutoTypeDirAttach = Trim(Request.Item("d_autotypedirattach"))
        sAutoTypeDirRemote = Trim(Request.Item("d_autotypedirremote"))
        sAutoTypeDirLocal = Trim(Request.Item("d_autotypedirlocal"))

        sWordImportInitMode = Trim(Request.Item("d_wordimportinitmode"))
        sQuickFormatInitFontName = Trim(Request.Item("d_quickformatinitfontname"))
        sQuickFormatInitFontSize = Trim(Request.Item("d_quickformatinitfontsize"))

        sUIMinHeight = Trim(Request.Item("d_uiminheight"))

        sSYValidNormal = Trim(Request.Item("d_syvalidnormal"))
        sSYValidLocal = Trim(Request.Item("d_syvalidlocal"))
        sSYValidRemote = Trim(Request.Item("d_syvalidremote"))

        sAutoDoneWordPaste = Trim(Request.Item("d_autodonewordpaste"))
        sAutoDoneExcelPaste = Trim(Request.Item("d_autodoneexcelpaste"))
        sAutoDoneQuickFormat = Trim(Request.Item("d_autodonequickformat"))

        ' InitStyle reads this field from index 120 of the stored record, not from the next index
        ' after the auto-done fields at 104.
        sFSUploadToFileService = Trim(Request.Item("d_uploadtofileservice"))
    End Sub

    ''' <summary>
    ''' Appends the posted style as a new entry and writes the configuration. If the name is already
    ''' used, it reports through GoError and leaves by Exit Function, so the result is the default
    ''' False and nothing is written.
    ''' </summary>
    Private Function DoStyleAddSave() As Boolean
        Dim flag As Boolean : flag = False

        ' The code treats -1 from StyleName2ID as no style having this name, and any other value
        ' as the name being taken. The check runs before the array grows, so a rejected name
        ' leaves aStyle unchanged.
        If StyleName2ID(sStyleName) <> -1 Then
            GoError("此样式名已经存在，请用另一个样式名！")
            Exit Function
        End If

        Dim sNewID
        ' The new id is one past the current upper bound: with styles at 1 to 5 it is 6. ReDim
        ' Preserve keeps the existing entries. The id is the array index, which matches the 1 to
        ' UBound range that InitStyle accepts.
        sNewID = UBound(aStyle) + 1
        ReDim Preserve aStyle(sNewID)
        aStyle(sNewID) = GetStyleDataString()

        ' The configuration is written only once the array holds the new entry.
        Call WriteConfig()

        ' The link carries the new id, so the user can go straight to this style's toolbar page.
        ShowMessage("<b><span class=red>样式增加成功！</span></b>" & "<li><a href='?action=toolbar&id=" & sNewID & "'>设置此样式下的工具栏</a>")
        flag = True

        DoStyleAddSave = flag
    End Function

    ''' <summary>
    ''' Replaces the existing style chosen by the request's id with the posted fields, then writes
    ''' the configuration. It returns True only when the entry was replaced. Each rejected case
    ''' calls GoError and exits with the default False before anything is written.
    ''' </summary>
    Private Function DoStyleSetSave() As Boolean
        Dim flag As Boolean : flag = False

        sStyleID = Trim(Request.Item("id"))
        If IsNumeric(sStyleID) Then
            Dim sTmpID

            sTmpID = StyleName2ID(sStyleName)
            ' The edited style may keep its own name but may not take another style's name. With
            ' id "3": if the name belongs to style 3, sTmpID is 3 and the check passes. If it
            ' belongs to style 5, the save is refused. If no style has it, sTmpID is -1 and the
            ' save goes on.
            If CStr(sTmpID) <> sStyleID And sTmpID <> -1 Then '现在的名字换成了别的名字
                GoError("此样式名已经存在，请用另一个样式名！")
                Exit Function
            End If
            ' The range is checked after the name, so an out-of-range id whose name clashes gets
            ' the name message. Both bounds match InitStyle, so index 0 is never treated as a
            ' style.
            If CLng(sStyleID) < 1 Or CLng(sStyleID) > UBound(aStyle) Then
                GoError("无效的样式ID号，请通过页面上的链接进行操作！")
                Exit Function
            End If

            ' The entry is overwritten in place, so no other style's id changes. Toolbars, which
            ' store their style's id as text, stay attached.
            aStyle(CLng(sStyleID)) = GetStyleDataString()
        Else
            GoError("无效的样式ID号，请通过页面上的链接进行操作！")
            Exit Function
        End If

        ' Only the valid path reaches this write, because every error branch above leaves the
        ' function first.
        Call WriteConfig()

        ' The links reuse the id as given in the request, to preview the style, manage its
        ' toolbars or edit it again.
        ShowMessage("<b><span class=red>样式修改成功！</span></b>" & "<li><a href='?action=stylepreview&id=" & sStyleID & "' target='_blank'>预览此样式</a>" & "<li><a href='?action=toolbar&id=" & sStyleID & "'>设置此样式下的工具栏</a>" & "<li><a href='?action=styleset&id=" & sStyleID & "'>重新设置此样式</a>")
        flag = True

        DoStyleSetSave = flag
    End Function

End Class
