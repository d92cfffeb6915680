''' <summary>
''' Shared helpers for the admin pages. InitAdmin binds the current request objects and can require
''' a logged-in session. It then reads a config page whose settings are comment lines of the form
''' 'Key = "value"', pulls out the style and toolbar lists and the credentials with regular
''' expressions, and calls CheckAndUpdateConfig. That call can pad older style records and save them
''' through WriteConfig. WriteConfig rebuilds the file from aStyle and aToolbar, renumbering styles
''' and ordering each style's toolbars with Sort. The remaining members build HTML, escape text and
''' measure string width, and they rely on fields that only InitAdmin sets, so it must run first on
''' each request.
''' </summary>
Module mPublic

    ' A request runs on one worker thread and others run beside it, so each thread keeps its own
    ' request objects and settings; InitAdmin sets them all again at the start of every request.
    <ThreadStatic> Dim Server,Session,Application,Request,Response
    <ThreadStatic> Public sAction,sPosition,aStyle,aToolbar,sUsername,sPassword

    ''' <summary>
    ''' Returns False when b_Logined is set and the session holds no user; the page is told to
    ''' reload the login page at top level and the response is ended. Otherwise it returns True once
    ''' the settings are loaded.
    ''' </summary>
    Public Function InitAdmin(ByVal b_Logined As Boolean)

        Server = System.Web.HttpContext.Current.Server
        Session = System.Web.HttpContext.Current.Session
        Application = System.Web.HttpContext.Current.Application
        Request = System.Web.HttpContext.Current.Request
        Response = System.Web.HttpContext.Current.Response
     
        Dim s_Config As String

        If b_Logined Then
            If Session("eWebEditor_User") = "" Then
                Response.Write("<script language=javascript>top.location.href='login.aspx';</script>")
                Response.End()
                Return False
            End If
        End If

        ' Trimmed and upper-cased so pages can compare actions without regard to case; an absent
        ' parameter gives an empty string.
        sAction = UCase(Trim(Request.QueryString("action")))
        sPosition = "当前位置："

        ' The path is relative to the requesting page, so callers must sit one folder beside the
        ' aspx folder.
        s_Config = ReadFile("../aspx/config.aspx")

        ' Both arrays are 1-based, and field 0 of each toolbar record holds the position of its
        ' style in aStyle.
        aStyle = getConfigArray("Style", s_Config)
        aToolbar = getConfigArray("Toolbar", s_Config)
        sUsername = getConfigString("Username", s_Config)
        sPassword = getConfigString("Password", s_Config)

        ' Must come after all four settings are loaded, because a rewrite writes the username,
        ' password, styles and toolbars back from these fields.
        CheckAndUpdateConfig()
        
        Return True

    End Function

    ''' <summary>
    ''' Opens the document and body; pages pair it with Footer, which closes them.
    ''' </summary>
    Public Sub Header()
        Response.Write("<html><head><meta http-equiv='X-UA-Compatible' content='IE=EmulateIE7'>")
        Response.Write("<meta http-equiv='Content-Type' content='text/html; charset=utf-8'><title>eWebEditor在线编辑器 - 后台管理</title><link rel='stylesheet' type='text/css' href='private.css'><script language='javascript' src='private.js'></script>")
        Response.Write("</head>")
        Response.Write("<body>")
        Response.Write("<a name=top></a>")
    End Sub

    Public Sub Footer()
        Response.Write("<table border=0 cellpadding=0 cellspacing=0 align=center width='100%'><tr><td height=40></td></tr><tr><td><hr size=1 color=#000000 width='60%' align=center></td></tr><tr><td align=center>Copyright  &copy;  2003-2012  <b>eWebEditor<font color=#CC0000>.example</font></b> <b>belmeNia<font color=#CC0000>.example</font></b>, All Rights Reserved .</td></tr><tr><td align=center><a href='mailto:service@belmenia.example'>service@belmenia.example</a></td></tr></table>")
        Response.Write("</body></html>")
    End Sub

    ''' <summary>
    ''' Returns False as soon as str contains any one listed character, including the full-width
    ''' space, double quote and tab. For example, "abc_1" gives True and "a b" gives False. An empty
    ''' string gives True.
    ''' </summary>
    Public Function IsSafeStr(ByVal str)
        Dim i, iLen, UnSafeStr
        UnSafeStr = "' 　&<>?%,;:()`~!@#$^*{}[]|+-=" & Chr(34) & Chr(9) & Chr(32)
        iLen = Len(UnSafeStr)
        IsSafeStr = True
        For i = 1 To iLen
            If InStr(str, Mid(UnSafeStr, i, 1)) > 0 Then
                IsSafeStr = False
                Exit For
            End If
        Next
    End Function

    Public Function outHTML(ByVal str)
        Dim temp_str
        temp_str = str
        outHTML = ""
        If IsDBNull(temp_str) Then Exit Function
        ' Ampersands are replaced first so the entities added below are not escaped a second time.
        ' For example, "a<b" becomes "a&lt;b", while a literal "&lt;" becomes "&amp;lt;".
        temp_str = Replace(temp_str, "&", "&amp;")
        temp_str = Replace(temp_str, "<", "&lt;")
        temp_str = Replace(temp_str, ">", "&gt;")
        temp_str = Replace(temp_str, """", "&quot;")
        ' Only line feeds become <br>, so in CR-LF text each carriage return stays in front of the
        ' tag.
        temp_str = Replace(temp_str, Chr(10), "<br>")
        outHTML = temp_str
    End Function

    ''' <summary>
    ''' Same escaping as outHTML but newlines are kept, which suits attribute values such as the
    ''' option values in InitSelect. A database null gives "".
    ''' </summary>
    Public Function inHTML(ByVal str)
        Dim temp_str
        temp_str = str
        inHTML = ""
        If IsDBNull(temp_str) Then Exit Function
        temp_str = Replace(temp_str, "&", "&amp;")
        temp_str = Replace(temp_str, "<", "&lt;")
        temp_str = Replace(temp_str, ">", "&gt;")
        temp_str = Replace(temp_str, """", "&quot;")
        inHTML = temp_str
    End Function

    Public Sub GoError(ByVal str)
        ' Shows the message, sends the browser back one page and ends the response, so nothing
        ' after the call runs for this request.
        Response.Write("<script language=javascript>alert('" & str & "\n\n系统将自动返回前一页面...');history.back();</s" & "cript>")
        Response.End()
    End Sub

    ''' <summary>
    ''' Counts every character once, then adds one for each character whose code, after the wrap
    ''' below, is above 255. For example, "ab" plus one such character gives 3 + 1 = 4.
    ''' </summary>
    Public Function GetTrueLen(ByVal str)
        Dim tmpCode, tmpLen, i
        tmpLen = Len(str)
        GetTrueLen = tmpLen
        For i = 1 To tmpLen
            tmpCode = Asc(Mid(str, i, 1))
            If tmpCode < 0 Then
                ' Asc can return a negative code; adding 65536 maps it into 0 to 65535 before the
                ' comparison.
                tmpCode = tmpCode + 65536
            End If
            If tmpCode > 255 Then
                GetTrueLen = GetTrueLen + 1
            End If
        Next
    End Function

    ''' <summary>
    ''' Settings are written as comment lines inside a server block, so the file runs as an inert
    ''' page while getConfigString and getConfigArray can read them back. A style whose record or
    ''' name field is empty is dropped, and the styles kept are renumbered by k from 1. For example,
    ''' with styles 1 to 3 where style 2 has no name, old style 3 is written as style 2.
    ''' </summary>
    Public Sub WriteConfig()
        Dim s_Toolbar, s_Config, a_ToolbarIDs, a_ToolbarOrders, a_Style, a_Toolbar, s_Styles, s_ToolbarOrders, s_ToolbarIDs, s_Toolbars, i, j, k
        s_Config = ""

        s_Config = s_Config & "<" & "%@ Page Language=""vb""%" & ">" & vbCrLf
        s_Config = s_Config & "<" & "%" & vbCrLf
        s_Config = s_Config & "'Username = """ & sUsername & """" & vbCrLf
        s_Config = s_Config & "'Password = """ & sPassword & """" & vbCrLf
        s_Config = s_Config & vbCrLf

        k = 0
        s_Styles = ""
        s_Toolbars = ""
        For i = 1 To UBound(aStyle)
            If aStyle(i) <> "" Then
                a_Style = Split(aStyle(i), "|||")
                If Not a_Style(0) = "" Then
                    k = k + 1
                    s_Styles = s_Styles & "'Style = """ & aStyle(i) & """" & vbCrLf
                    s_ToolbarOrders = ""
                    s_ToolbarIDs = ""
                    For j = 1 To UBound(aToolbar)
                        If Not aToolbar(j) = "" Then
                            a_Toolbar = Split(aToolbar(j), "|||")
                            ' Matches against the old position i, before renumbering; toolbars of
                            ' dropped styles are never written.
                            If a_Toolbar(0) = CStr(i) Then
                                If Not s_ToolbarIDs = "" Then
                                    s_ToolbarIDs = s_ToolbarIDs & "|"
                                    s_ToolbarOrders = s_ToolbarOrders & "|"
                                End If
                                s_ToolbarIDs = s_ToolbarIDs & CStr(j)
                                ' IDs and orders are built as two parallel "|" lists, one entry
                                ' per matching toolbar.
                                s_ToolbarOrders = s_ToolbarOrders & a_Toolbar(3)
                            End If
                        End If
                    Next
                    If Not s_ToolbarIDs = "" Then
                        a_ToolbarIDs = Split(s_ToolbarIDs, "|")
                        a_ToolbarOrders = Split(s_ToolbarOrders, "|")
                        For j = 0 To UBound(a_ToolbarOrders)
                            ' Converted to numbers so Sort compares numerically; as strings, "10"
                            ' would sort before "9". A non-numeric order field raises an error
                            ' here.
                            a_ToolbarOrders(j) = CLng(a_ToolbarOrders(j))
                            a_ToolbarIDs(j) = CLng(a_ToolbarIDs(j))
                        Next
                        a_ToolbarIDs = Sort(a_ToolbarIDs, a_ToolbarOrders)

                        For j = 0 To UBound(a_ToolbarIDs)
                            a_Toolbar = Split(aToolbar(a_ToolbarIDs(j)), "|||")
                            ' Field 0 is replaced by the new style number k, and only fields 1 to
                            ' 3 are kept.
                            s_Toolbar = k & "|||" & a_Toolbar(1) & "|||" & a_Toolbar(2) & "|||" & a_Toolbar(3)
                            s_Toolbars = s_Toolbars & "'Toolbar = """ & s_Toolbar & """" & vbCrLf
                        Next
                    End If
                End If
            End If
        Next

        ' All style lines come before all toolbar lines, followed by the closing server tag.
        s_Config = s_Config & s_Styles & vbCrLf & s_Toolbars & "%" & ">"

        ' Overwrites the whole config file with the rebuilt text.
        WriteFile("../aspx/config.aspx", s_Config)
    End Sub

    ''' <summary>
    ''' Bubble sort by aryOrder ascending that swaps aryValue in step. Both arguments are arrays, so
    ''' the caller's arrays are reordered too, and the returned aryValue reflects every swap. Equal
    ''' orders are never swapped, so ties keep their original order. Example: orders [3,1,2] with
    ''' values [7,8,9] end as orders [1,2,3] and values [8,9,7] after one pass with swaps and one
    ''' clean pass.
    ''' </summary>
    Public Function Sort(ByVal aryValue, ByVal aryOrder)
        Dim x, Tmp, bChanged
        Sort = aryValue
        bChanged = True
        Do While bChanged
            bChanged = False
            For x = 0 To UBound(aryOrder)
                ' Stops at the last index so x + 1 stays in range; with a single element nothing
                ' is compared.
                If x = UBound(aryOrder) Then Exit For
                If aryOrder(x) > aryOrder(x + 1) Then
                    Tmp = aryOrder(x)
                    aryOrder(x) = aryOrder(x + 1)
                    aryOrder(x + 1) = Tmp
                    Tmp = aryValue(x)
                    aryValue(x) = aryValue(x + 1)
                    aryValue(x + 1) = Tmp
                    bChanged = True
                End If
            Next
        Loop
    End Function

    ''' <summary>
    ''' a_Name and a_Value are parallel and the loop follows UBound(a_Name), so a_Value must be at
    ''' least as long. When s_AllName is not empty, a leading option with an empty value is added.
    ''' </summary>
    Public Function InitSelect(ByVal s_FieldName, ByVal a_Name, ByVal a_Value, ByVal v_InitValue, ByVal s_AllName, ByVal s_Attribute)
        Dim i
        InitSelect = "<select name='" & s_FieldName & "' size=1 " & s_Attribute & ">"
        If Not s_AllName = "" Then
            InitSelect = InitSelect & "<option value=''>" & s_AllName & "</option>"
        End If
        For i = 0 To UBound(a_Name)
            InitSelect = InitSelect & "<option value=""" & inHTML(a_Value(i)) & """"
            ' Marks every option whose value equals v_InitValue.
            If a_Value(i) = v_InitValue Then InitSelect = InitSelect & " selected"
            InitSelect = InitSelect & ">" & outHTML(a_Name(i)) & "</option>"
        Next
        InitSelect = InitSelect & "</select>"
    End Function

    ''' <summary>
    ''' The box is checked only when s_Value equals s_InitValue.
    ''' </summary>
    Public Function InitCheckBox(ByVal s_FieldName, ByVal s_Value, ByVal s_InitValue)
        If s_Value = s_InitValue Then
            InitCheckBox = "<input type=checkbox name='" & s_FieldName & "' value='" & s_Value & "' checked>"
        Else
            InitCheckBox = "<input type=checkbox name='" & s_FieldName & "' value='" & s_Value & "'>"
        End If
    End Function

    Public Function getConfigString(ByVal s_Key As String, ByVal s_Config As String) As String
        ' Matches a line like 'Username = "x"' regardless of case. The greedy group runs to the
        ' last quote on that line, since "." does not cross a line feed.
        Dim Regex_Expression As String = "'" & s_Key & " = ""(.*)"""
        Dim Regex_Result As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(s_Config, Regex_Expression, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        Dim Regex_Match As System.Text.RegularExpressions.Match
        getConfigString = ""
        ' Every match overwrites the result, so the last occurrence wins; with no match the result
        ' stays "".
        For Each Regex_Match In Regex_Result
            getConfigString = Regex_Match.Groups(1).Value
        Next

    End Function

    Public Function getConfigArray(ByVal s_Key As String, ByVal s_Config As String)
        Dim Regex_Expression As String = "'" & s_Key & " = ""(.*)"""
        Dim Regex_Result As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(s_Config, Regex_Expression, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        ' Results start at index 1 and slot 0 stays empty, which keeps positions equal to the
        ' style numbers used by toolbar entries; with no match the array holds slot 0 alone.
        Dim a_Value(0), i
        Dim Regex_Match As System.Text.RegularExpressions.Match
        i = 0
        ' Matches come in file order, so array positions follow the order of the lines in the
        ' file.
        For Each Regex_Match In Regex_Result
            i = i + 1
            ReDim Preserve a_Value(i)
            a_Value(i) = Regex_Match.Groups(1).Value
        Next

        getConfigArray = a_Value
    End Function

    Public Function ReadFile(ByVal s_FileName) As String
        ' File.OpenText reads the file as UTF-8. A missing file raises an error, which reaches the
        ' caller.
        Dim objReader As System.IO.StreamReader = System.IO.File.OpenText(Server.MapPath(s_FileName))
        Dim s_Text As String

        s_Text = objReader.ReadToEnd
        objReader.Close()
        objReader = Nothing

        Return s_Text
    End Function

    ' A file that can't be written raises its error, so the page stops before it reports success.
    Public Sub WriteFile(ByVal s_FileName, ByVal s_Text)
        Using objWriter As System.IO.StreamWriter = System.IO.File.CreateText(Server.MapPath(s_FileName))
            objWriter.Write(s_Text)
        End Using
    End Sub

    Public Sub CheckAndUpdateConfig()

        Dim a_Style, i, j, v_MaxIndex, v_LastIndex, v_Temp

        ' The field count is taken from the first style only, and every style is padded from that
        ' count. With no style left there is nothing to pad.
        If UBound(aStyle) < 1 Then Exit Sub
        ' Field count is the upper bound after splitting on "|||"; for example, a record with 71
        ' fields gives 70.
        v_LastIndex = UBound(Split(aStyle(1), "|||"))
        v_MaxIndex = 120

        ' Padding only runs when the first style's last index is 66 to 119. After padding it is
        ' 120, so a later call leaves the file alone. Example: last index 70 appends fields 71 to
        ' 120, 50 in all; a style padded to 104 earlier gets 105 to 120.
        If v_LastIndex < 66 OR v_LastIndex >= v_MaxIndex Then Exit Sub 
        For i = 1 To UBound(aStyle)
            v_Temp = ""
            For j = v_LastIndex + 1 To v_MaxIndex
                ' Each new field is preceded by a separator, so each style gains 120 minus
                ' v_LastIndex fields.
                v_Temp = v_Temp & "|||"
                Select Case j
                Case 67, 68, 69
                    v_Temp = v_Temp & "0"
                Case 70
                    v_Temp = v_Temp & ""
                Case 71
                    ' Field 71 is derived from the style's field 21. A value of "1", "2" or "3"
                    ' gives a year, year-month or year-month-day path pattern, and any other value
                    ' gives an empty field. For example, "2" gives "{yyyy}{mm}/".
                    a_Style = Split(aStyle(i), "|||")
                    Select Case a_Style(21)
                    Case "1"
                        v_Temp = v_Temp & "{yyyy}/"
                    Case "2"
                        v_Temp = v_Temp & "{yyyy}{mm}/"
                    Case "3"
                        v_Temp = v_Temp & "{yyyy}{mm}{dd}/"
                    Case Else
                        v_Temp = v_Temp & ""
                    End Select
                Case 72
                    v_Temp = v_Temp & "1"
                Case 73
                    v_Temp = v_Temp & "{page}"
                Case 74
                    v_Temp = v_Temp & "0"
                Case 75
                    v_Temp = v_Temp & "2000"
                Case 76
                    v_Temp = v_Temp & "1"
                Case 77
                    v_Temp = v_Temp & "0"
                Case 78
                    v_Temp = v_Temp & ""
                Case 79
                    v_Temp = v_Temp & "0"
                Case 80
                    v_Temp = v_Temp & "200"
                Case 81
                    v_Temp = v_Temp & "1"
                Case 82
                    v_Temp = v_Temp & "2"
                Case 83
                    v_Temp = v_Temp & "1"
                Case 84
                    v_Temp = v_Temp & "1"
                Case 85
                    v_Temp = v_Temp & "1"
                Case 86
                    v_Temp = v_Temp & "0"
                Case 87
                    v_Temp = v_Temp & ""
                Case 88
                    v_Temp = v_Temp & "0"
                Case 89, 90, 91, 92, 93, 94
                    v_Temp = v_Temp & ""
                Case 95
                    v_Temp = v_Temp & "1"
                Case 96, 97
                    v_Temp = v_Temp & ""
                Case 98
                    v_Temp = v_Temp & "300"
                Case 99
                    v_Temp = v_Temp & "1"
                Case 100, 101, 102, 103, 104
                    v_Temp = v_Temp & ""
                Case 105 To 119
                    v_Temp = v_Temp & ""
                Case 120
                    v_Temp = v_Temp & "0"
                End Select
            Next
            aStyle(i) = aStyle(i) & v_Temp
        Next

        ' Saves the padded styles; the save also drops unnamed styles and renumbers the rest, as
        ' WriteConfig does.
        WriteConfig()
    End Sub

End Module
