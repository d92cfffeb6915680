' Renders the HTML form for creating or editing one style configuration and writes it straight
' into the response. ShowStyleForm works on a large set of style fields held by the page class. In
' add mode it first fills them with defaults. Otherwise it expects them to already hold the stored
' style and markup-encodes the free-text ones. It then turns the flag-like fields into checkbox
' and drop-down markup through InitCheckBox and InitSelect, and writes table rows that mix those
' with text inputs. The form posts back to the same page with an action chosen by the mode, and a
' help paragraph on path modes is passed to ShowMessage last.
Partial Public Class style_aspx
    Inherits System.Web.UI.Page

#Region "  Sub ShowStyleForm(sFlag) -- 显示样式表单"
    ''' <summary>
    ''' sFlag selects the mode. "ADD" takes the defaults branch, and any other value takes the edit
    ''' branch, which reads the style fields as they already stand. The parameter has no declared
    ''' type, so it arrives as Object and is compared as a string.
    ''' </summary>
    Private Sub ShowStyleForm(ByVal sFlag)
        ' sTitle fills the header row and sAction becomes the action query value of the post URL.
        ' Both branches assign both, so neither is empty when the form is written.
        Dim sTitle, sAction
        ' Only the ADD branch assigns every field, including sStyleID. In the edit branch nothing
        ' here assigns a value, so the fields must be loaded before this call.
        If sFlag = "ADD" Then
            '初始化变量赋值
            sStyleID = ""
            sStyleName = ""
            sFixWidth = ""
            ' The default skin name is one of the names offered by the skin drop-down written
            ' below.
            sSkin = "office2003"
            ' The upload directory is relative, with a trailing slash. The input's title describes
            ' it as relative to the editor's root.
            sStyleUploadDir = "uploadfile/"
            sStyleBaseHref = ""
            sStyleContentPath = ""
            ' Numeric defaults are kept as strings because they are only concatenated into markup.
            ' 550 by 350 is the suggested width and height.
            sStyleWidth = "550"
            sStyleHeight = "350"
            sStyleMemo = ""
            nStyleIsSys = 0
            sTitle = "新增样式"
            sAction = "StyleAddSave"
            ' Extension lists are pipe-delimited and have no leading dots. Each list pairs with a
            ' size field below and fills the matching "ext" input.
            sStyleFileExt = "rar|zip|exe|doc|xls|chm|hlp"
            sStyleFlashExt = "swf"
            sStyleImageExt = "gif|jpg|jpeg|bmp"
            sStyleMediaExt = "rm|mp3|wav|mid|midi|ra|avi|mpg|mpeg|asf|asx|wma|mov"
            sStyleRemoteExt = "gif|jpg|bmp"
            ' Sizes are in KB, per the section heading written later, where 0 means the type is
            ' not allowed. Attachments default to 500 KB and the other types to 100 KB.
            sStyleFileSize = "500"
            sStyleFlashSize = "100"
            sStyleImageSize = "100"
            sStyleMediaSize = "100"
            sStyleRemoteSize = "100"
            ' For the checkbox-backed fields, "1" is the value passed to InitCheckBox alongside
            ' the field's current value.
            sStyleStateFlag = "1"
            sSBCode = "1"
            sSBEdit = "1"
            sSBText = "1"
            sSBView = "1"
            sSBSize = "1"
            ' "1" selects the first enter-mode option: Enter inserts a paragraph and Shift+Enter
            ' inserts a line break.
            sEnterMode = "1"
            sAreaCssMode = "0"
            sFileNameMode = "0"
            sStyleAutoRemote = "1"
            sStyleShowBorder = "0"
            sAutoDetectLanguage = "1"
            ' The default language must be one of the codes in the language list given to
            ' InitSelect, such as zh-cn.
            sDefaultLanguage = "zh-cn"
            sStyleAllowBrowse = "0"
            sStyleUploadObject = "0"
            ' An empty auto directory turns off date-based subfolders, matching the "不启用" option
            ' of its drop-down.
            sStyleAutoDir = ""
            sStyleDetectFromWord = "1"
            ' The initial mode must be one of CODE, EDIT, TEXT or VIEW, the values given to the
            ' init-mode select.
            sStyleInitMode = "EDIT"
            ' "1" is the second path-mode option, absolute root path, which the closing help text
            ' explains.
            sStyleBaseUrl = "1"
            ' Thumbnails are off by default ("0"). When enabled, an image whose checked dimension
            ' exceeds 300 px gets a thumbnail 120 px long.
            sSLTFlag = "0"
            sSLTMode = "0"
            sSLTCheckFlag = "0"
            sSLTMinSize = "300"
            sSLTOkSize = "120"
            ' Text watermarking is off ("0"), so the watermark text, color and font defaults below
            ' only prefill the inputs.
            sSYWZFlag = "0"
            sSYText = "版权所有..."
            sSYFontColor = "000000"
            sSYFontSize = "12"
            sSYFontName = "宋体"
            sSYPicPath = ""
            sSLTSYObject = "0"
            sSLTSYExt = "bmp|jpg|jpeg|gif"
            ' With text watermarking on, images smaller than 100 by 100 px are skipped. The 66 by
            ' 17 px text box is placed at position 1 (top-left) with 5 px padding each way.
            sSYWZMinWidth = "100"
            sSYShadowColor = "FFFFFF"
            sSYShadowOffset = "1"
            sStyleLocalExt = "gif|jpg|bmp|wmz"
            sStyleLocalSize = "100"
            sSYWZMinHeight = "100"
            sSYWZPosition = "1"
            sSYWZTextWidth = "66"
            sSYWZTextHeight = "17"
            sSYWZPaddingH = "5"
            sSYWZPaddingV = "5"
            ' Image watermarking is off by default. Its 88 by 31 px image uses the same minimum
            ' size, position and padding scheme as the text watermark.
            sSYTPFlag = "0"
            sSYTPMinWidth = "100"
            sSYTPMinHeight = "100"
            sSYTPPosition = "1"
            sSYTPPaddingH = "5"
            sSYTPPaddingV = "5"
            sSYTPImageWidth = "88"
            sSYTPImageHeight = "31"
            ' Opacity "1" means fully opaque, given the input title's range of 0 to 1, where 0.5
            ' is half transparent.
            sSYTPOpacity = "1"
            sAdvApiFlag = "0"
            ' The key starts empty. Per its input title, it is needed only for the session-based
            ' interface option and holds letters and digits only.
            sEncryptKey = ""
            ' Mode "1" uses the standard page break. The {page} key applies only to mode "2", the
            ' custom break keyword.
            sPaginationMode = "1"
            sPaginationKey = "{page}"
            sPaginationAutoFlag = "0"
            ' 2000 is the character count used to split content, and it applies only when
            ' sPaginationAutoFlag is nonzero.
            sPaginationAutoNum = "2000"
            ' An empty space size means no total upload limit. Per its input title, the unit is
            ' MB.
            sSpaceSize = ""
            sMFUMode = "0"
            ' The batch-upload block size is 200 KB.
            sMFUBlockSize = "200"
            sMFUEnable = "1"
            ' "2" selects the code-format option that indents by two spaces. The value n means n
            ' spaces, and 0 means off.
            sCodeFormat = "2"
            sTB2Flag = "1"
            sTB2Mode = "1"
            sTB2Max = "1"
            sShowBlock = "0"
            sFileNameSameFix = ""
            sAutoDirOrderFlag = "0"
            sAutoTypeDirImage = ""
            sAutoTypeDirFlash = ""
            sAutoTypeDirMedia = ""
            sAutoTypeDirAttach = ""
            sAutoTypeDirRemote = ""
            sAutoTypeDirLocal = ""
            sWordImportInitMode = "1"
            sQuickFormatInitFontName = ""
            sQuickFormatInitFontSize = ""
            sUIMinHeight = "300"
            ' The normal-upload watermark box starts at "1", while the local and remote ones and
            ' the auto-done flags start as empty strings rather than "0".
            sSYValidNormal = "1"
            sSYValidLocal = ""
            sSYValidRemote = ""
            sAutoDoneWordPaste = ""
            sAutoDoneExcelPaste = ""
            sAutoDoneQuickFormat = ""
            ' Uploading to the document server is off ("0").
            sFSUploadToFileService = "0"
        Else
            ' The fields written into double-quoted values are encoded, and the encoded text is
            ' stored back into the same fields. After this call they hold markup-escaped values,
            ' not the raw ones.
            sStyleName = inHTML(sStyleName)
            sFixWidth = inHTML(sFixWidth)
            sSkin = inHTML(sSkin)
            sStyleUploadDir = inHTML(sStyleUploadDir)
            sStyleBaseHref = inHTML(sStyleBaseHref)
            sStyleContentPath = inHTML(sStyleContentPath)
            sStyleMemo = inHTML(sStyleMemo)
            sSYText = inHTML(sSYText)
            sSYFontColor = inHTML(sSYFontColor)
            sSYFontSize = inHTML(sSYFontSize)
            sSYFontName = inHTML(sSYFontName)
            sSYPicPath = inHTML(sSYPicPath)
            sSLTSYExt = inHTML(sSLTSYExt)
            sSYShadowColor = inHTML(sSYShadowColor)
            sSYShadowOffset = inHTML(sSYShadowOffset)
            sSYTPOpacity = inHTML(sSYTPOpacity)
            ' The encrypt key is also encoded, because it is written into a double-quoted value in
            ' the interface row.
            sEncryptKey = inHTML(sEncryptKey)
            sStyleAutoDir = inHTML(sStyleAutoDir)
            sFileNameSameFix = inHTML(sFileNameSameFix)
            ' Number-like fields such as the block size and the pagination count are encoded too,
            ' because they are written inside double-quoted values.
            sMFUBlockSize = inHTML(sMFUBlockSize)
            sPaginationKey = inHTML(sPaginationKey)
            sPaginationAutoNum = inHTML(sPaginationAutoNum)
            sQuickFormatInitFontName = inHTML(sQuickFormatInitFontName)
            sQuickFormatInitFontSize = inHTML(sQuickFormatInitFontSize)
            sAutoTypeDirImage = inHTML(sAutoTypeDirImage)
            sAutoTypeDirFlash = inHTML(sAutoTypeDirFlash)
            sAutoTypeDirMedia = inHTML(sAutoTypeDirMedia)
            sAutoTypeDirAttach = inHTML(sAutoTypeDirAttach)
            sAutoTypeDirRemote = inHTML(sAutoTypeDirRemote)
            sAutoTypeDirLocal = inHTML(sAutoTypeDirLocal)
            ' In edit mode the post goes to StyleSetSave, and the id query value carries sStyleID.
            sTitle = "设置样式"
            sAction = "StyleSetSave"
        End If

        Dim d_stateflag
        ' Every control is built into a local string before any output, because its markup is
        ' spliced into the middle of a row. The first argument is the posted field name.
        d_stateflag = InitCheckBox("d_stateflag", "1", sStyleStateFlag)
        Dim d_sbcode
        d_sbcode = InitCheckBox("d_sbcode", "1", sSBCode)
        Dim d_sbedit
        d_sbedit = InitCheckBox("d_sbedit", "1", sSBEdit)
        Dim d_sbtext
        d_sbtext = InitCheckBox("d_sbtext", "1", sSBText)
        Dim d_sbview
        d_sbview = InitCheckBox("d_sbview", "1", sSBView)
        Dim d_sbsize
        d_sbsize = InitCheckBox("d_sbsize", "1", sSBSize)
        Dim d_tb2flag
        d_tb2flag = InitCheckBox("d_tb2flag", "1", sTB2Flag)
        Dim d_tb2mode
        d_tb2mode = InitCheckBox("d_tb2mode", "1", sTB2Mode)
        Dim d_tb2max
        d_tb2max = InitCheckBox("d_tb2max", "1", sTB2Max)
        Dim d_syvalidnormal
        d_syvalidnormal = InitCheckBox("d_syvalidnormal", "1", sSYValidNormal)
        Dim d_syvalidlocal
        d_syvalidlocal = InitCheckBox("d_syvalidlocal", "1", sSYValidLocal)
        Dim d_syvalidremote
        d_syvalidremote = InitCheckBox("d_syvalidremote", "1", sSYValidRemote)
        Dim d_autodoneWordPaste
        ' The posted name is the lowercase string literal, not the mixed-case variable name, and
        ' the save handler sees only the string.
        d_autodoneWordPaste = InitCheckBox("d_autodonewordpaste", "1", sAutoDoneWordPaste)
        Dim d_autodoneExcelPaste
        d_autodoneExcelPaste = InitCheckBox("d_autodoneexcelpaste", "1", sAutoDoneExcelPaste)
        Dim d_autodoneQuickFormat
        d_autodoneQuickFormat = InitCheckBox("d_autodonequickformat", "1", sAutoDoneQuickFormat)
        Dim d_entermode
        ' Split turns each pipe string into an array. The label list and the value list here have
        ' equal counts (two labels, values 1 and 2), so adding an option means extending both
        ' strings in the same order.
        d_entermode = InitSelect("d_entermode", Split("Enter输入<P>，Shift+Enter输入<BR>|Enter输入<BR>，Shift+Enter输入<P>", "|"), Split("1|2", "|"), sEnterMode, "", "")
        Dim d_areacssmode
        d_areacssmode = InitSelect("d_areacssmode", Split("常规模式|Word导入模式", "|"), Split("0|1", "|"), sAreaCssMode, "", "")
        Dim d_filenamemode
        ' The file-name modes are: 0 renames every file, 1 keeps every original name, and 2 keeps
        ' original names for attachments only.
        d_filenamemode = InitSelect("d_filenamemode", Split("所有：自动重命名|所有：原文件名|附件按原名，其它自动重命名", "|"), Split("0|1|2", "|"), sFileNameMode, "", "")
        Dim d_autoremote
        ' The values run "1|0", so the enabled option is listed first. Several selects below reuse
        ' this order with their own labels.
        d_autoremote = InitSelect("d_autoremote", Split("自动上传|不自动上传", "|"), Split("1|0", "|"), sStyleAutoRemote, "", "")
        Dim d_showborder
        d_showborder = InitSelect("d_showborder", Split("默认显示|默认不显示", "|"), Split("1|0", "|"), sStyleShowBorder, "", "")
        Dim d_showblock
        d_showblock = InitSelect("d_showblock", Split("默认显示|默认不显示", "|"), Split("1|0", "|"), sShowBlock, "", "")
        Dim d_autodetectlanguage
        d_autodetectlanguage = InitSelect("d_autodetectlanguage", Split("自动检测|不自动检测", "|"), Split("1|0", "|"), sAutoDetectLanguage, "", "")
        Dim d_defaultlanguage
        ' There are 14 language labels and 14 codes, matched by position: zh-cn for the first
        ' label, zh-tw for the second, and so on to da.
        d_defaultlanguage = InitSelect("d_defaultlanguage", Split("简体中文|繁体中文|英文|日语|西班牙语|俄语|德语|法语|意大利语|荷兰语|瑞典语|葡萄牙语|挪威语|丹麦语", "|"), Split("zh-cn|zh-tw|en|ja|es|ru|de|fr|it|nl|sv|pt|no|da", "|"), sDefaultLanguage, "", "")
        Dim d_allowbrowse
        d_allowbrowse = InitSelect("d_allowbrowse", Split("是,开启|否,关闭", "|"), Split("1|0", "|"), sStyleAllowBrowse, "", "")
        Dim d_mfumode
        d_mfumode = InitSelect("d_mfumode", Split("ASP.net自带环境|eWebEditorMFUServer COM组件", "|"), Split("0|1", "|"), sMFUMode, "", "")
        Dim d_mfuenable
        d_mfuenable = InitSelect("d_mfuenable", Split("是,开启|否,关闭", "|"), Split("1|0", "|"), sMFUEnable, "", "")
        Dim d_codeformat
        ' There are nine entries, 0 through 8. For example, the default "2" matches the third
        ' label, indent by 2 spaces.
        d_codeformat = InitSelect("d_codeformat", Split("关闭|启用:缩进1空格|启用:缩进2空格|启用:缩进3空格|启用:缩进4空格|启用:缩进5空格|启用:缩进6空格|启用:缩进7空格|启用:缩进8空格", "|"), Split("0|1|2|3|4|5|6|7|8", "|"), sCodeFormat, "", "")
        Dim d_uploadobject
        d_uploadobject = InitSelect("d_uploadobject", Split("ASP.net上传|ASPUpload上传组件|SA-FileUp上传组件|LyfUpload上传组件", "|"), Split("0|1|2|3", "|"), sStyleUploadObject, "", "")
        Dim d_detectfromword
        ' The values descend "2|1|0", so the default "1" matches the middle label, advanced paste,
        ' not the first one.
        d_detectfromword = InitSelect("d_detectfromword", Split("启用强制纯文本粘贴|启用高级粘贴|不启用", "|"), Split("2|1|0", "|"), sStyleDetectFromWord, "", "")
        Dim d_initmode
        d_initmode = InitSelect("d_initmode", Split("代码模式|编辑模式|文本模式|预览模式", "|"), Split("CODE|EDIT|TEXT|VIEW", "|"), sStyleInitMode, "", "")
        Dim d_baseurl
        ' The four path modes, 0 to 3, are relative, absolute root, absolute full and off-site
        ' absolute full. They are described in the help text written at the end.
        d_baseurl = InitSelect("d_baseurl", Split("相对路径|绝对根路径|绝对全路径|站外绝对全路径", "|"), Split("0|1|2|3", "|"), sStyleBaseUrl, "", "")
        Dim d_sltflag
        ' Mode "2" simulates thumbnails: no small image is created and the large image's display
        ' width and height are changed instead.
        d_sltflag = InitSelect("d_sltflag", Split("不使用|使用|模拟使用,不生成小图,改大图显示宽高", "|"), Split("0|1|2", "|"), sSLTFlag, "", "")
        Dim d_sltmode
        d_sltmode = InitSelect("d_sltmode", Split("大小图:显示小图,链到大图|大小图:显示大图|只生成小图", "|"), Split("0|1|2", "|"), sSLTMode, "", "")
        Dim d_sltcheckflag
        ' This chooses which dimension is compared with sSLTMinSize: 0 is width, 1 is height, 2 is
        ' either.
        d_sltcheckflag = InitSelect("d_sltcheckflag", Split("宽|高|宽或高", "|"), Split("0|1|2", "|"), sSLTCheckFlag, "", "")
        Dim d_sywzflag
        d_sywzflag = InitSelect("d_sywzflag", Split("不使用|使用|前台用户控制", "|"), Split("0|1|2", "|"), sSYWZFlag, "", "")
        Dim d_sltsyobject
        d_sltsyobject = InitSelect("d_sltsyobject", Split(".NET自带图形处理|AspJpeg V1.3+|AspJpeg V1.8+", "|"), Split("0|1|2", "|"), sSLTSYObject, "", "")
        Dim d_sytpflag
        d_sytpflag = InitSelect("d_sytpflag", Split("不使用|使用|前台用户控制", "|"), Split("0|1|2", "|"), sSYTPFlag, "", "")
        Dim d_sywzposition
        ' Positions 1 to 9 run down each column in turn: 1 to 3 are left top, middle and bottom, 4
        ' to 6 are the centre column, and 7 to 9 are the right column. So 5 is the dead centre.
        d_sywzposition = InitSelect("d_sywzposition", Split("左上|左中|左下|中上|中中|中下|右上|右中|右下", "|"), Split("1|2|3|4|5|6|7|8|9", "|"), sSYWZPosition, "", "")
        Dim d_sytpposition
        d_sytpposition = InitSelect("d_sytpposition", Split("左上|左中|左下|中上|中中|中下|右上|右中|右下", "|"), Split("1|2|3|4|5|6|7|8|9", "|"), sSYTPPosition, "", "")
        Dim d_advapiflag
        ' 0 disables the interface, 1 is the general interface with a plain-text directory, and 2
        ' is the session-based one that uses the encrypt key.
        d_advapiflag = InitSelect("d_advapiflag", Split("禁用|启用一般接口(明文cusdir)|启用高级接口(Session安全)", "|"), Split("0|1|2", "|"), sAdvApiFlag, "", "")
        Dim d_paginationmode
        d_paginationmode = InitSelect("d_paginationmode", Split("不启用|启用：标准分页符|启用：自定义分页符", "|"), Split("0|1|2", "|"), sPaginationMode, "", "")
        Dim d_paginationautoflag
        ' 1 splits only content that has no page breaks yet, and 2 also replaces breaks that are
        ' already there.
        d_paginationautoflag = InitSelect("d_paginationautoflag", Split("不启用|部分启用,内容中已有分页时不启用|完全启用,内容中已有的分页会被替换", "|"), Split("0|1|2", "|"), sPaginationAutoFlag, "", "")
        Dim d_autodirorderflag
        ' 0 nests the type directory above the date directory, as in image/{yyyy}/; 1 reverses
        ' that order.
        d_autodirorderflag = InitSelect("d_autodirorderflag", Split("文件类型目录/年月日目录/|年月日目录/文件类型目录/", "|"), Split("0|1", "|"), sAutoDirOrderFlag, "", "")
        Dim d_wordimportinitmode
        d_wordimportinitmode = InitSelect("d_wordimportinitmode", Split("选择优化模式|全部清除模式", "|"), Split("1|2", "|"), sWordImportInitMode, "", "")
        Dim d_uploadtofileservice
        d_uploadtofileservice = InitSelect("d_uploadtofileservice", Split("是,开启|否,关闭", "|"), Split("1|0", "|"), sFSUploadToFileService, "", "")

        ' Each Response.Write appends directly to the output, so the call order below is the order
        ' of rows on the page.
        Response.Write("<table border=0 cellpadding=0 cellspacing=1 align=center class=form>")
        Response.Write("<form action='?action=" & sAction & "&id=" & sStyleID & "' method=post name=myform onsubmit='return checkStyleSetForm(this)'>")
        Response.Write("<tr><th colspan=4>&nbsp;&nbsp;" & sTitle & "（鼠标移到输入框可看说明，带*号为必填项）</th></tr>")

        ' d_name is empty in add mode. In edit mode it holds the encoded name, so quotes in a
        ' stored name do not end the value attribute.
        Response.Write("<tr><td width='15%'>样式名称：</td><td width='35%'><input type=text class=input size=20 name=d_name title='引用此样式的名字，不要加特殊符号' value=""" & sStyleName & """> <span class=red>*</span></td><td width='15%'>初始模式：</td><td width='35%'>" & d_initmode & " <span class=red>*</span></td></tr>")

        '限宽模式宽度 界面皮肤目录
        Response.Write("<tr><td>限宽模式宽度：</td><td><input type=text class=input size=20 name=d_fixwidth title='留空表示不启用，可以填入如：500px' value=""" & sFixWidth & """></td><td>界面皮肤目录：</td>")
        ' The skin drop-down has an id but no name, so it is never posted. Its onchange only
        ' copies the chosen value into the d_skin text box, and that box is what gets submitted.
        Response.Write("<td><input type=text class=input size=15 name=d_skin title='存放界面皮肤文件的目录名，必须在skin下' value=""" & sSkin & """> <select size=1 id=d_skin_drop onchange='this.form.d_skin.value=this.value'><option>-系统自带-</option><option value='blue1'>blue1</option><option value='blue2'>blue2</option><option value='green1'>green1</option><option value='light1'>light1</option><option value='office2000'>office2000</option><option value='office2003'>office2003</option><option value='officexp'>officexp</option><option value='red1'>red1</option><option value='vista1'>vista1</option><option value='yellow1'>yellow1</option></select> <span class=red>*</span></td></tr>")

        '最佳宽高 显示状态栏
        Response.Write("<tr><td>最佳宽度：</td><td><input type=text class=input name=d_width size=20 title='最佳引用效果的宽度，数字型' value='" & sStyleWidth & "'> <span class=red>*</span></td><td>最佳高度：</td><td><input type=text class=input name=d_height size=20 title='最佳引用效果的高度，数字型' value='" & sStyleHeight & "'> <span class=red>*</span></td></tr>")
        ' The six checkbox strings are placed inline, each followed by its own caption text.
        Response.Write("<tr><td>显示状态栏及按钮：</td><td>" & d_stateflag & "状态栏 " & d_sbcode & "代码 " & d_sbedit & "编辑 " & d_sbtext & "文本 " & d_sbview & "预览 " & d_sbsize & "缩放<span class=red>*</span></td><td>高级粘贴自动检测：</td><td>" & d_detectfromword & " <span class=red>*</span></td></tr>")
        Response.Write("<tr><td>非编辑模式工具栏：</td><td>" & d_tb2flag & "工具栏 " & d_tb2mode & "编辑模式转换按钮组 " & d_tb2max & "最大化<span class=red>*</span></td><td>代码格式化：</td><td>" & d_codeformat & " <span class=red>*</span></td></tr>")
        Response.Write("<tr><td>远程文件：</td><td>" & d_autoremote & " <span class=red>*</span></td><td>显示表格虚框：</td><td>" & d_showborder & " <span class=red>*</span></td></tr>")
        Response.Write("<tr><td>显示区块：</td><td>" & d_showblock & " <span class=red>*</span></td><td>Word导入初始模式：</td><td>" & d_wordimportinitmode & " <span class=red>*</span></td></tr>")
        ' The two quick-format inputs are among the encoded fields. The minimum height uses a
        ' single-quoted value like the other numeric inputs.
        Response.Write("<tr><td>一键排版初始值：</td><td>字体：<input type=text class=input name=d_quickformatinitfontname size=10 title='字体名称' value=""" & sQuickFormatInitFontName & """> 字号：<input type=text class=input name=d_quickformatinitfontsize size=10 title='字体大小' value=""" & sQuickFormatInitFontSize & """></td><td>界面最小高度：</td><td><input type=text class=input name=d_uiminheight size=20 title='数字型' value='" & sUIMinHeight & "'> <span class=red>*</span></td></tr>")

        '语言设置 回车换行模式
        Response.Write("<tr><td>自动语言检测：</td><td>" & d_autodetectlanguage & " <span class=red>*</span></td><td>默认语言：</td><td>" & d_defaultlanguage & " <span class=red>*</span></td></tr>")
        Response.Write("<tr><td>回车换行模式：</td><td>" & d_entermode & " <span class=red>*</span></td><td>编辑区CSS模式：</td><td>" & d_areacssmode & " <span class=red>*</span></td></tr>")
        ' The button is type=button, so it submits nothing. It calls the client-side function
        ' CreateRndEncryptKey, and only the d_encryptkey box is posted.
        Response.Write("<tr><td>高级接口状态：</td><td>" & d_advapiflag & " <span class=red>*</span></td><td>安全接口加密串：</td><td><input type=text class=input size=20 name=d_encryptkey title='启用高级Session安全接口时，需要加密串，只能是字母和数字，不能有特殊字符' value=""" & sEncryptKey & """><input type=button value='随机' onclick='CreateRndEncryptKey()'></td></tr>")

        ' Two empty cells pad the row out to the table's four columns, the same as other rows with
        ' a single setting.
        Response.Write("<tr><td>一键处理模块：</td><td>" & d_autodoneWordPaste & "Word粘贴 " & d_autodoneExcelPaste & "Excel粘贴 " & d_autodoneQuickFormat & "一键排版</td><td></td><td></td></tr>")

        '备注说明
        Response.Write("<tr><td>备注说明：</td><td colspan=3><input type=text name=d_memo size=90 title='此样式的说明，更有利于调用' value=""" & sStyleMemo & """></td></tr>")

        ' Section headings span all four columns and carry no input.
        Response.Write("<tr><td colspan=4><span class=red>&nbsp;&nbsp;&nbsp;上传相关设置（相关设置说明详见用户手册）：</span></td></tr>")
        Response.Write("<tr><td>上传组件：</td><td>" & d_uploadobject & " <span class=red>*</span></td><td></td><td></td></tr>")

        ' The drop-down is unnamed and only fills d_autodir. Its value '' clears the box, which
        ' turns the feature off, and the others insert {yyyy}, {mm} and {dd} patterns.
        Response.Write("<tr><td>自动目录顺序：</td><td>" & d_autodirorderflag & " <span class=red>*</span></td><td>年月日自动目录：</td><td><input type=text class=input size=18 name=d_autodir title='留空则不启用此功能，可用关键字：{yyyy}、{mm}、{dd}' value=""" & sStyleAutoDir & """> <select size=1 id=d_autodir_drop onchange='this.form.d_autodir.value=this.value'><option>-常用格式选择-</option><option value=''>不启用</option><option value='{yyyy}/'>{yyyy}/</option><option value='{yyyy}/{mm}/'>{yyyy}/{mm}/</option><option value='{yyyy}/{mm}/{dd}/'>{yyyy}/{mm}/{dd}/</option><option value='{yyyy}/{mm}{dd}/'>{yyyy}/{mm}{dd}/</option><option value='{yyyy}{mm}/'>{yyyy}{mm}/</option><option value='{yyyy}{mm}/{dd}/'>{yyyy}{mm}/{dd}/</option><option value='{yyyy}{mm}{dd}/'>{yyyy}{mm}{dd}/</option></select></td></tr>")
        ' Filling d_filenamesamefix with '' means existing files are replaced. The other two
        ' options give {name}-{sn} or {name}-{time} patterns.
        Response.Write("<tr><td>文件名保存模式：</td><td>" & d_filenamemode & " <span class=red>*</span></td><td>文件名同名处理：</td><td><input type=text class=input size=18 name=d_filenamesamefix title='留空则为替换已存在文件，可用关键字：{name}、{sn}、{time}' value=""" & sFileNameSameFix & """> <select size=1 id=d_filenamesamefix_drop onchange='this.form.d_filenamesamefix.value=this.value'><option>-常用格式选择-</option><option value=''>替换已存在文件</option><option value='{name}-{sn}'>自动重命名：原名+序号</option><option value='{name}-{time}'>自动重命名：原名+自动时间</option></select></td></tr>")
        Response.Write("<tr><td>上传文件浏览：</td><td>" & d_allowbrowse & " <span class=red>*</span></td><td>批量上传功能启用：</td><td>" & d_mfuenable & " <span class=red>*</span></td></tr>")
        ' The block size is posted in KB, the same unit as its default.
        Response.Write("<tr><td>批量上传接口组件：</td><td>" & d_mfumode & " <span class=red>*</span></td><td>批量上传分块大小：</td><td><input type=text class=input size=20 name=d_mfublocksize title='数字型，单位KB' value=""" & sMFUBlockSize & """>KB <span class=red>*</span></td></tr>")

        '路径模式
        Response.Write("<tr><td>路径模式：</td><td>" & d_baseurl & " <span class=red>*</span> <a href='#baseurl'>说明</a></td><td>上传路径：</td><td><input type=text class=input size=20 name=d_uploaddir title='上传文件所存放路径，相对eWebEditor根目录文件的路径' value=""" & sStyleUploadDir & """> <span class=red>*</span></td></tr>")
        ' The titles use &quot; to show the slash rules: the display path starts with "/" and the
        ' content path must not.
        Response.Write("<tr><td>显示路径：</td><td><input type=text class=input size=20 name=d_basehref title='显示内容页所存放路径，必须以&quot;/&quot;开头' value=""" & sStyleBaseHref & """></td><td>内容路径：</td><td><input type=text class=input size=20 name=d_contentpath title='实际保存在内容中的路径，相对显示路径的路径，不能以&quot;/&quot;开头' value=""" & sStyleContentPath & """></td></tr>")

        '允许上传文件类型
        Response.Write("<tr><td colspan=4><span class=red>&nbsp;&nbsp;&nbsp;允许上传文件类型及文件大小设置（文件大小单位为KB，0表示不允许）：</span></td></tr>")
        ' The total space limit is in MB, while the per-type limits below are in KB.
        Response.Write("<tr><td>总上传空间限制：</td><td><input type=text class=input name=d_spacesize size=20 title='数字型，单位MB，不限制请留空' value='" & sSpaceSize & "'>MB</td><td></td><td></td></tr>")
        ' Each file-type row has three inputs: the extension list, the size limit in KB, and an
        ' optional per-type directory such as image/. The same layout repeats for Flash, media,
        ' attachment, remote and local files.
        Response.Write("<tr><td>图片类型：</td><td colspan=3>文件扩展名：<input type=text class=input name=d_imageext size=30 title='用于图片相关的上传' value='" & sStyleImageExt & "'>&nbsp;&nbsp; 文件大小限制：<input type=text class=input name=d_imagesize size=10 title='数字型，单位KB' value='" & sStyleImageSize & "'>KB&nbsp;&nbsp; 自动类型目录：<input type=text class=input name=d_autotypedirimage size=20 title='空表示不启用，格式如：image/' value=""" & sAutoTypeDirImage & """></td></tr>")
        Response.Write("<tr><td>Flash类型：</td><td colspan=3>文件扩展名：<input type=text class=input name=d_flashext size=30 title='用于插入Flash动画' value='" & sStyleFlashExt & "'>&nbsp;&nbsp; 文件大小限制：<input type=text class=input name=d_flashsize size=10 title='数字型，单位KB' value='" & sStyleFlashSize & "'>KB&nbsp;&nbsp; 自动类型目录：<input type=text class=input name=d_autotypedirflash size=20 title='空表示不启用，格式如：flash/' value=""" & sAutoTypeDirFlash & """></td></tr>")
        Response.Write("<tr><td>媒体类型：</td><td colspan=3>文件扩展名：<input type=text class=input name=d_mediaext size=30 title='用于插入媒体文件' value='" & sStyleMediaExt & "'>&nbsp;&nbsp; 文件大小限制：<input type=text class=input name=d_mediasize size=10 title='数字型，单位KB' value='" & sStyleMediaSize & "'>KB&nbsp;&nbsp; 自动类型目录：<input type=text class=input name=d_autotypedirmedia size=20 title='空表示不启用，格式如：media/' value=""" & sAutoTypeDirMedia & """></td></tr>")
        Response.Write("<tr><td>附件类型：</td><td colspan=3>文件扩展名：<input type=text class=input name=d_fileext size=30 title='用于插入附件' value='" & sStyleFileExt & "'>&nbsp;&nbsp; 文件大小限制：<input type=text class=input name=d_filesize size=10 title='数字型，单位KB' value='" & sStyleFileSize & "'>KB&nbsp;&nbsp; 自动类型目录：<input type=text class=input name=d_autotypedirattach size=20 title='空表示不启用，格式如：attach/' value=""" & sAutoTypeDirAttach & """></td></tr>")
        Response.Write("<tr><td>远程类型：</td><td colspan=3>文件扩展名：<input type=text class=input name=d_remoteext size=30 title='用于自动上传远程文件' value='" & sStyleRemoteExt & "'>&nbsp;&nbsp; 文件大小限制：<input type=text class=input name=d_remotesize size=10 title='数字型，单位KB' value='" & sStyleRemoteSize & "'>KB&nbsp;&nbsp; 自动类型目录：<input type=text class=input name=d_autotypedirremote size=20 title='空表示不启用，格式如：remote/' value=""" & sAutoTypeDirRemote & """></td></tr>")
        Response.Write("<tr><td>本地类型：</td><td colspan=3>文件扩展名：<input type=text class=input name=d_localext size=30 title='用于自动上传本地文件' value='" & sStyleLocalExt & "'>&nbsp;&nbsp; 文件大小限制：<input type=text class=input name=d_localsize size=10 title='数字型，单位KB' value='" & sStyleLocalSize & "'>KB&nbsp;&nbsp; 自动类型目录：<input type=text class=input name=d_autotypedirlocal size=20 title='空表示不启用，格式如：local/' value=""" & sAutoTypeDirLocal & """></td></tr>")

        '分页相关设置
        Response.Write("<tr><td colspan=4><span class=red>&nbsp;&nbsp;&nbsp;分页相关设置（前台显示页应作相应处理以识别分页符）：</span></td></tr>")
        ' The custom keyword input applies to pagination mode 2 only. Its title is intentionally
        ' empty.
        Response.Write("<tr><td>分页符模式：</td><td>" & d_paginationmode & " <span class=red>*</span></td><td>自定义分页符关键字：</td><td><input type=text class=input size=20 name=d_paginationkey title='' value=""" & sPaginationKey & """></td></tr>")
        Response.Write("<tr><td>提交内容自动分页：</td><td>" & d_paginationautoflag & " <span class=red>*</span></td><td>自动分页字数：</td><td><input type=text class=input size=20 name=d_paginationautonum title='当启用自动分页时，将依此值进行自动分页' value=""" & sPaginationAutoNum & """></td></tr>")

        '缩略图及水印相关

        Response.Write("<tr><td colspan=4><span class=red>&nbsp;&nbsp;&nbsp;缩略图及水印相关设置：</span></td></tr>")
        Response.Write("<tr><td>图形处理组件：</td><td>" & d_sltsyobject & "</td><td>处理图形扩展名：</td><td><input type=text name=d_sltsyext size=20 class=input value=""" & sSLTSYExt & """></td></tr>")
        Response.Write("<tr><td>缩略图使用状态：</td><td>" & d_sltflag & "</td><td>缩略图生成模式：</td><td>" & d_sltmode & "</td></tr>")
        ' The checked-dimension select sits inline before the minimum size, so the row reads as
        ' "dimension greater than N px".
        Response.Write("<tr><td>缩略图长度条件：</td><td>" & d_sltcheckflag & "大于<input type=text name=d_sltminsize size=10 class=input title='图形的长度只有达到此最小长度要求时才会生成缩略图，数字型' value='" & sSLTMinSize & "'>px</td><td>缩略图生成长度：</td><td><input type=text name=d_sltoksize size=20 class=input title='生成的缩略图长度值，数字型' value='" & sSLTOkSize & "'>px</td></tr>")
        ' Three checkboxes choose which upload paths apply the watermark: normal, local and
        ' remote.
        Response.Write("<tr><td>水印有效模块：</td><td>" & d_syvalidnormal & "普通上传 " & d_syvalidlocal & "本地上传 " & d_syvalidremote & "远程上传</td><td></td><td></td></tr>")
        Response.Write("<tr><td>文字水印使用状态：</td><td>" & d_sywzflag & "</td><td>文字水印启用条件：</td><td>宽:<input type=text name=d_sywzminwidth size=4 class=input title='图形的宽度只有达到此最小宽度要求时才会生成水印，数字型' value='" & sSYWZMinWidth & "'>px&nbsp; 高:<input type=text name=d_sywzminheight size=4 class=input title='图形的高度只有达到此最小高度要求时才会生成水印，数字型' value='" & sSYWZMinHeight & "'>px</td></tr>")
        Response.Write("<tr><td>文字水印内容：</td><td><input type=text name=d_sytext size=20 class=input title='当使用文字水印时的文字内容' value=""" & sSYText & """></td><td>文字水印字体颜色：</td><td><input type=text name=d_syfontcolor size=20 class=input title='当使用文字水印时文字的颜色' value=""" & sSYFontColor & """></td></tr>")
        Response.Write("<tr><td>文字水印阴影颜色：</td><td><input type=text name=d_syshadowcolor size=20 class=input title='当使用文字水印时的文字阴影颜色' value=""" & sSYShadowColor & """></td><td>文字水印阴影大小：</td><td><input type=text name=d_syshadowoffset size=20 class=input title='当使用文字水印时文字的阴影大小' value=""" & sSYShadowOffset & """>px</td></tr>")
        Response.Write("<tr><td>文字水印字体大小：</td><td><input type=text name=d_syfontsize size=20 class=input title='当使用文字水印时文字的字体大小' value=""" & sSYFontSize & """>px</td><td>文字水印字体名称：</td><td><input type=text name=d_syfontname size=20 class=input title='当使用文字水印时文字的字体名' value=""" & sSYFontName & """></td></tr>")
        Response.Write("<tr><td>文字水印位置：</td><td>" & d_sywzposition & "</td><td>文字水印边距：</td><td>左右:<input type=text name=d_sywzpaddingh size=4 class=input title='居左时作用为左边距，居右时作用为右边距，数字型' value='" & sSYWZPaddingH & "'>px&nbsp; 上下:<input type=text name=d_sywzpaddingv size=4 class=input title='居上时作用为上边距，居下时作用为下边柜，数字型' value='" & sSYWZPaddingV & "'>px</td></tr>")
        ' doCheckWH(1) is the text-watermark variant of the size check.
        Response.Write("<tr><td>文字水印文字占位：</td><td>宽:<input type=text name=d_sywztextwidth size=4 class=input title='水印文字的占位宽度，由字数、字体大小等设置的效果确定，数字型' value='" & sSYWZTextWidth & "'>px&nbsp; 高:<input type=text name=d_sywztextheight size=4 class=input title='水印文字的占位高度，由字数、字体大小等设置的效果确定，数字型' value='" & sSYWZTextHeight & "'>px&nbsp; <input type=button value='检测宽高' onclick='doCheckWH(1)'></td><td></td><td></td></tr>")
        Response.Write("<tr><td>图片水印使用状态：</td><td>" & d_sytpflag & "</td><td>图片水印启用条件：</td><td>宽:<input type=text name=d_sytpminwidth size=4 class=input title='图形的宽度只有达到此最小宽度要求时才会生成水印，数字型' value='" & sSYTPMinWidth & "'>px&nbsp; 高:<input type=text name=d_sytpminheight size=4 class=input title='图形的高度只有达到此最小高度要求时才会生成水印，数字型' value='" & sSYTPMinHeight & "'>px</td></tr>")
        Response.Write("<tr><td>图片水印位置：</td><td>" & d_sytpposition & "</td><td>图片水印边距：</td><td>左右:<input type=text name=d_sytppaddingh size=4 class=input title='居左时作用为左边距，居右时作用为右边距，数字型' value='" & sSYTPPaddingH & "'>px&nbsp; 上下:<input type=text name=d_sytppaddingv size=4 class=input title='居上时作用为上边距，居下时作用为下边柜，数字型' value='" & sSYTPPaddingV & "'>px</td></tr>")
        ' sSYPicPath and sSYTPOpacity are HTML-encoded in edit mode.
        Response.Write("<tr><td>图片水印图片路径：</td><td><input type=text name=d_sypicpath size=20 class=input title='当使用图片水印时图片的路径' value=""" & sSYPicPath & """></td><td>图片水印透明度：</td><td><input type=text name=d_sytpopacity size=20 class=input title='0至1间的数字，如0.5表示半透明' value=""" & sSYTPOpacity & """></td></tr>")
        ' doCheckWH(2) is the image-watermark variant, and it shares the preview span on the next
        ' row.
        Response.Write("<tr><td>图片水印图片占位：</td><td>宽:<input type=text name=d_sytpimagewidth size=4 class=input title='水印图片的宽度，数字型' value='" & sSYTPImageWidth & "'>px&nbsp; 高:<input type=text name=d_sytpimageheight size=4 class=input title='水印图片的高度，数字型' value='" & sSYTPImageHeight & "'>px&nbsp; <input type=button value='检测宽高' onclick='doCheckWH(2)'></td><td></td><td></td></tr>")
        ' The server writes nothing into tdPreview. The empty span, identified by its id, is left
        ' for client script to fill.
        Response.Write("<tr><td>水印宽高检测区：</td><td colspan=3><span id=tdPreview></span></td></tr>")

        '文档服务器设置
        Response.Write("<tr><td colspan=4><span class=red>&nbsp;&nbsp;&nbsp;文档服务器设置：</span></td></tr>")
        Response.Write("<tr><td>上传文件到文档服务器：</td><td>" & d_uploadtofileservice & " <span class=red>*</span></td><td></td><td></td></tr>")

        ' Reset restores the values written into this markup, that is, the defaults in add mode or
        ' the stored values in edit mode, not blank fields.
        Response.Write("<tr><td align=center colspan=4><input type=submit value='  提交  ' align=absmiddle>&nbsp;<input type=reset name=btnReset value='  重填  '></td></tr>")
        Response.Write("</form>")
        ' The form closes inside the table that it opened in, and the help paragraph follows after
        ' the line break.
        Response.Write("</table><br>")

        Dim sIntro '说明
        ' In the VB string each doubled quote yields one literal quote, so the examples appear
        ' quoted on the page.
        sIntro = "<a name=baseurl></a><p><span class=blue><b>路径模式设置说明：</b></span><br><b>相对路径：</b>指所有的相关上传或自动插入文件路径，编辑后都以""UploadFile/...""或""../UploadFile/...""形式呈现，当使用此模式时，显示路径和内容路径必填，显示路径必须以""/""开头和结尾，内容路径设置中不能以""/""开头。<br><b>绝对根路径：</b>指所有的相关上传或自动插入文件路径，编辑后都以""/eWebEditor/UploadFile/...""这种形式呈现，当使用此模式时，显示路径和内容路径不必填。<br><b>绝对全路径：</b>指所有的相关上传或自动插入文件路径，编辑后都以""http://xxx.xxx.xxx/eWebEditor/UploadFile/...""这种形式呈现，当使用此模式时，显示路径和内容路径不必填。<br><b>站外绝对全路径：</b>当使用此模式时，上传路径必须是实际物理路径，如：""c:\xxx\""；显示路径为空；内容路径必须以""http""开头。</p>"
        ' The help markup is handed to ShowMessage after the form has been fully written, so it
        ' follows the form in the output.
        ShowMessage(sIntro)
    End Sub
#End Region
End Class
