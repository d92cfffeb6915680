' Reads a style id from the request, picks the matching record from the aStyle array and unpacks
' its delimited fields into the style settings. Those settings are variables declared outside this
' method, so InitStyle must run before any code that reads them. A missing, non-numeric or
' out-of-range id leads to GoError with a message and a False result. A valid id leads to True.
Partial Class style_aspx
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True only after a record was found and unpacked. When the caller gets False, GoError
    ''' has already been called.
    ''' </summary>
    Private Function InitStyle() As Boolean
        Dim bInit As Boolean
        Dim bFound
        Dim aTemp
        bInit = False
        bFound = False
        ' Request("id") looks the key up across the query string, form, cookies and server
        ' variables. An absent key trims to an empty string, which fails IsNumeric below.
        sStyleID = Trim(Request("id"))
        If IsNumeric(sStyleID) = True Then
            ' IsNumeric accepts decimals and exponents, so CLng rounds to the nearest even value:
            ' "2.5" becomes 2 and "3.5" becomes 4. A value beyond the Long range, such as "1e30",
            ' throws OverflowException instead of reaching the error message.
            nStyleID = CLng(sStyleID)
            ' An id below 1 or above the last stored style goes to the error message.
            If nStyleID >= 1 And nStyleID <= UBound(aStyle) Then
                ' Each stored record is one string whose fields are separated by "|||". Slot 0 of
                ' aStyle is never selected, because ids start at 1.
                aTemp = Split(aStyle(nStyleID), "|||")
                ' Fields map by fixed position. Reordering or inserting fields in the stored
                ' record shifts every later setting.
                sStyleName = aTemp(0)
                sFixWidth = aTemp(1)
                sSkin = aTemp(2)
                sStyleUploadDir = aTemp(3)
                sStyleWidth = aTemp(4)
                sStyleHeight = aTemp(5)
                sStyleFileExt = aTemp(6)
                sStyleFlashExt = aTemp(7)
                sStyleImageExt = aTemp(8)
                sStyleMediaExt = aTemp(9)
                sStyleRemoteExt = aTemp(10)
                sStyleFileSize = aTemp(11)
                sStyleFlashSize = aTemp(12)
                sStyleImageSize = aTemp(13)
                sStyleMediaSize = aTemp(14)
                sStyleRemoteSize = aTemp(15)
                sStyleStateFlag = aTemp(16)
                sStyleDetectFromWord = aTemp(17)
                sStyleInitMode = aTemp(18)
                sStyleBaseUrl = aTemp(19)
                sStyleUploadObject = aTemp(20)
                ' Position 21 is not read, so the base href comes from field 22.
                sStyleBaseHref = aTemp(22)
                sStyleContentPath = aTemp(23)
                sStyleAutoRemote = aTemp(24)
                sStyleShowBorder = aTemp(25)
                sStyleMemo = aTemp(26)
                sAutoDetectLanguage = aTemp(27)
                sDefaultLanguage = aTemp(28)
                sSLTFlag = aTemp(29)
                sSLTMinSize = aTemp(30)
                sSLTOkSize = aTemp(31)
                sSYWZFlag = aTemp(32)
                sSYText = aTemp(33)
                sSYFontColor = aTemp(34)
                sSYFontSize = aTemp(35)
                sSYFontName = aTemp(36)
                sSYPicPath = aTemp(37)
                sSLTSYObject = aTemp(38)
                sSLTSYExt = aTemp(39)
                sSYWZMinWidth = aTemp(40)
                sSYShadowColor = aTemp(41)
                sSYShadowOffset = aTemp(42)
                sStyleAllowBrowse = aTemp(43)
                sStyleLocalExt = aTemp(44)
                sStyleLocalSize = aTemp(45)
                sSYWZMinHeight = aTemp(46)
                sSYWZPosition = aTemp(47)
                sSYWZTextWidth = aTemp(48)
                sSYWZTextHeight = aTemp(49)
                sSYWZPaddingH = aTemp(50)
                sSYWZPaddingV = aTemp(51)
                sSYTPFlag = aTemp(52)
                sSYTPMinWidth = aTemp(53)
                sSYTPMinHeight = aTemp(54)
                sSYTPPosition = aTemp(55)
                sSYTPPaddingH = aTemp(56)
                sSYTPPaddingV = aTemp(57)
                sSYTPImageWidth = aTemp(58)
                sSYTPImageHeight = aTemp(59)
                sSYTPOpacity = aTemp(60)
                sAdvApiFlag = aTemp(61)
                sSBCode = aTemp(62)
                sSBEdit = aTemp(63)
                sSBText = aTemp(64)
                sSBView = aTemp(65)
                sEnterMode = aTemp(66)
                sAreaCssMode = aTemp(67)
                sFileNameMode = aTemp(68)
                sSLTMode = aTemp(69)
                sEncryptKey = aTemp(70)
                sStyleAutoDir = aTemp(71)
                sPaginationMode = aTemp(72)
                sPaginationKey = aTemp(73)
                sPaginationAutoFlag = aTemp(74)
                sPaginationAutoNum = aTemp(75)
                sSBSize = aTemp(76)
                sSLTCheckFlag = aTemp(77)
                sSpaceSize = aTemp(78)
                sMFUMode = aTemp(79)
                sMFUBlockSize = aTemp(80)
                sMFUEnable = aTemp(81)
                sCodeFormat = aTemp(82)
                sTB2Flag = aTemp(83)
                sTB2Mode = aTemp(84)
                sTB2Max = aTemp(85)
                sShowBlock = aTemp(86)
                sFileNameSameFix = aTemp(87)
                sAutoDirOrderFlag = aTemp(88)
                sAutoTypeDirImage = aTemp(89)
                sAutoTypeDirFlash = aTemp(90)
                sAutoTypeDirMedia = aTemp(91)
                sAutoTypeDirAttach = aTemp(92)
                sAutoTypeDirRemote = aTemp(93)
                sAutoTypeDirLocal = aTemp(94)
                sWordImportInitMode = aTemp(95)
                sQuickFormatInitFontName = aTemp(96)
                sQuickFormatInitFontSize = aTemp(97)
                sUIMinHeight = aTemp(98)
                sSYValidNormal = aTemp(99)
                sSYValidLocal = aTemp(100)
                sSYValidRemote = aTemp(101)
                sAutoDoneWordPaste = aTemp(102)
                sAutoDoneExcelPaste = aTemp(103)
                sAutoDoneQuickFormat = aTemp(104)

                '20180802增加文件服务器集成
                sFSUploadToFileService = aTemp(120)

                ' bFound is set only after every field has been assigned. The highest index read
                ' is 120, so a record that splits into 121 or fewer parts throws
                ' IndexOutOfRangeException on one of these reads and never gets here.
                bFound = True
            End If
        End If
        ' Both the non-numeric branch and the out-of-range branch leave bFound False. Both
        ' therefore end in the same error call.
        If bFound = False Then
            GoError("无效的样式ID号，请通过页面上的链接进行操作！")
        Else
            bInit = True
        End If
        ' The result is assigned through the function name rather than with Return, which VB
        ' allows.
        InitStyle = bInit
    End Function

End Class
