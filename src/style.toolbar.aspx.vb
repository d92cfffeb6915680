Partial Class style_aspx
    Inherits System.Web.UI.Page

    '显示工具栏列表
    Private Sub ShowToolBarList()
        ' Lists the current style's toolbars in one edit form and, unless the style is built in,
        ' adds a form for a new toolbar. Toolbar records are "styleid|||buttons|||name|||order"
        ' strings in aToolbar from index 1. Only records whose first field equals sStyleID are
        ' shown.
        ShowMessage("<b class=blue>样式（" & outHTML(sStyleName) & "）下的工具栏管理：</b>")

        Dim a, i, sAddForm

        '如果是内置风格，将禁止修改其工具栏属性
        If nStyleIsSys = 1 Then
            ' A built-in style gets no add form, but its list and the edit form below are still
            ' written.
            sAddForm = ""
        Else

            '生成增加工具栏表单
            Dim nOrder
            ' The suggested order for a new toolbar is the largest order among this style's
            ' toolbars plus one: orders 1 and 3 give 4, and no toolbars give 1. A deleted record
            ' is an empty string, which splits into a single element and so never matches the
            ' style id.
            nOrder = 0
            For i = 1 To UBound(aToolbar)
                a = Split(aToolbar(i), "|||")
                If a(0) = sStyleID Then
                    If CLng(a(3)) > nOrder Then nOrder = CLng(a(3))
                End If
            Next
            nOrder = nOrder + 1
            sAddForm = "<hr width='80%' align=center size=1>" & _
                "<table border=0 cellpadding=4 cellspacing=0 align=center>" & _
                "<form action='?id=" & sStyleID & "&action=toolbaradd' name='addform' method=post>" & _
                "<tr><td>工具栏名：<input type=text name=d_name size=20 class=input value='工具栏" & nOrder & "'> " & _
                "排序号：<input type=text name=d_order size=5 value='" & nOrder & "' class=input> " & _
                "<input type=submit name=b1 value='新增工具栏'></td></tr>" & _
                "</form></table><hr width='80%' align=center size=1>"
        End If

        '生成表单
        Dim sModiForm, sButton
        ' Each row's inputs are named d_name and d_order with the toolbar's aToolbar index
        ' appended, for example d_name7, which is how DoToolBarModi reads them back.
        sModiForm = "<form action='?id=" & sStyleID & "&action=toolbarmodi' name=modiform method=post>" & _
            "<table border=0 cellpadding=0 cellspacing=1 align=center class=form>" & _
            "<tr align=center><th>ID</th><th>工具栏名</th><th>排序号</th><th>操作</th></tr>"
        '在这里列出所有的可用工具栏
        For i = 1 To UBound(aToolbar)
            a = Split(aToolbar(i), "|||")
            If a(0) = sStyleID Then
                ' The links carry the aToolbar index, which InitToolBar reads as toolbarid and
                ' DoToolBarDel reads as delid.
                sButton = "<a href='?id=" & sStyleID & "&action=buttonset&toolbarid=" & i & "'>按钮设置</a>"
                sButton = sButton & "|<a href='?id=" & sStyleID & "&action=toolbardel&delid=" & i & "'>删除</a>"
                sModiForm = sModiForm & "<tr align=center>" & _
                    "<td>" & i & "</td>" & _
                    "<td><input type=text name='d_name" & i & "' value=""" & inHTML(a(2)) & """ size=30 class=input></td>" & _
                    "<td><input type=text name='d_order" & i & "' value='" & a(3) & "' size=5 class=input></td>" & _
                    "<td>" & sButton & "</td>" & _
                    "</tr>"
            End If
        Next
        Dim sSave
        sSave = "<tr><td colspan=4 align=center><input type=submit name=b1 value='  修改  '></td></tr>"
        sModiForm = sModiForm & sSave & "</table></form>"
        Response.Write(sAddForm & sModiForm)
    End Sub

    '增加一个工具栏
    Private Function DoToolBarAdd() As Boolean
        ' Adds a toolbar for the current style from the posted name and order. An empty name or a
        ' non-numeric order is reported through GoError, and the function returns False with
        ' nothing written.
        DoToolBarAdd = False

        Dim nToolBarID ' 新工具栏ID号
        Dim sToolBarName, sToolBarOrder

        sToolBarName = Trim(Request("d_name"))
        sToolBarOrder = Trim(Request("d_order"))

        '过滤工具栏名
        If sToolBarName = "" Then
            GoError("工具栏名不能为空！")
            Exit Function
        End If

        '过滤工具栏排序号
        If Not IsNumeric(sToolBarOrder) Then
            GoError("无效的工具栏排序号，排序号必须为数字！")
            Exit Function
        End If

        '根据最后一个工具栏确定最新工具栏的ID号
        nToolBarID = UBound(aToolbar) + 1
        ' ReDim Preserve keeps every earlier record, so existing toolbar indexes do not move.
        ReDim Preserve aToolbar(nToolBarID)

        '将新工具栏记录存入aToolbar数组
        aToolbar(nToolBarID) = sStyleID & "||||||" & sToolBarName & "|||" & sToolBarOrder
        ' The record is built with an empty button list. For style 2, name "Bar" and order 4 it is
        ' "2||||||Bar|||4", which splits into "2", "", "Bar" and "4".
        WriteConfig()
        Response.Write("<script language=javascript>alert(""工具栏（" & outHTML(sToolBarName) & "）增加操作成功！"");</s" & "cript>")
        ' GoUrl writes a script redirect back to the toolbar list and ends the response, so the
        ' alert written above runs before the page changes.
        GoUrl("?action=toolbar&id=" & sStyleID)
        DoToolBarAdd = True
    End Function

    '修改工具栏
    Private Sub DoToolBarModi()
        ' Rewrites the name and order of every toolbar in the current style from the posted d_name
        ' and d_order fields, keeping each record's style id and buttons.
        Dim a, i, sToolBarName, sToolBarOrder

        For i = 1 To UBound(aToolbar)
            a = Split(aToolbar(i), "|||")
            If a(0) = sStyleID Then
                sToolBarName = Trim(Request("d_name" & i))
                sToolBarOrder = Trim(Request("d_order" & i))
                ' If either value in a row is bad, both revert to the stored ones: name "New" with
                ' order "x" keeps the old name and the old order.
                If sToolBarName = "" Or Not IsNumeric(sToolBarOrder) Then ' 过滤无效的更新值
                    sToolBarName = a(2)
                    sToolBarOrder = a(3)
                End If
                aToolbar(i) = a(0) & "|||" & a(1) & "|||" & sToolBarName & "|||" & sToolBarOrder
            End If
        Next
        WriteConfig()
        Response.Write("<script language=javascript>alert('工具栏修改操作成功！');</s" & "cript>")
        GoUrl("?action=toolbar&id=" & sStyleID)
    End Sub

    '删除一个工具栏
    Private Sub DoToolBarDel()
        ' Deletes by blanking the record rather than removing it, so later toolbars keep their
        ' indexes and the links and field names built from them still match. A missing,
        ' non-numeric or out-of-range delid does nothing and writes no message. AndAlso stops CLng
        ' from running on a non-numeric value.
        Dim sToolBarID
        sToolBarID = Trim(Request("delid"))
        If IsNumeric(sToolBarID) AndAlso CLng(sToolBarID) >= 1 AndAlso CLng(sToolBarID) <= UBound(aToolbar) Then
            aToolbar(CLng(sToolBarID)) = ""
            WriteConfig()
            Response.Write("<script language=javascript>alert('工具栏（ID：" & sToolBarID & "）删除操作成功！');</s" & "cript>")
            GoUrl("?action=toolbar&id=" & sStyleID)
        End If
    End Sub

    ''' <summary>
    ''' Loads the toolbar named by toolbarid into sToolBarName, sToolBarOrder and sToolBarButton,
    ''' which ShowButtonList and DoButtonSave then use. It calls GoError and returns False when the
    ''' id is non-numeric or outside 1 to UBound(aToolbar).
    ''' </summary>
    Private Function InitToolBar() As Boolean
        InitToolBar = False

        Dim aToolBarData
        Dim bIsValidID ' 工具栏ID是否有效

        bIsValidID = False

        sToolBarID = Trim(Request("toolbarid"))
        '验证ID号是否有效
        If IsNumeric(sToolBarID) Then
            If CLng(sToolBarID) <= UBound(aToolbar) And CLng(sToolBarID) > 0 Then
                aToolBarData = Split(aToolbar(CLng(sToolBarID)), "|||")
                sToolBarName = aToolBarData(2) '取得工具栏名
                sToolBarOrder = aToolBarData(3) '取得工具栏排序数
                sToolBarButton = aToolBarData(1) '取得工具栏按钮设置
                bIsValidID = True
            End If
        End If
        If bIsValidID = False Then
            GoError("无效的工具栏ID号，请通过页面上的链接进行操作！")
            Exit Function
        End If
        InitToolBar = True
    End Function

    '显示按钮列表
    Private Sub ShowButtonList()
        ' The form posts back to buttonsave with the style and toolbar ids in its URL. It carries
        ' the current button list in the hidden d_button field, escaped with inHTML.
        ShowMessage("<b class=blue>当前样式：<span class=red>" & outHTML(sStyleName) & "</span>&nbsp;&nbsp;当前工具栏：<span class=red>" & outHTML(sToolBarName) & "</span></b>")
        Response.Write("<script language='javascript' src='../js/buttons.js'></" & "script>")
        Response.Write("<script language='javascript' src='../language/zh-cn.js'></" & "script>")
        Response.Write("<table border=0 cellpadding=5 cellspacing=0 align=center>" & _
            "<form action='?action=buttonsave&id=" & sStyleID & "&toolbarid=" & sToolBarID & "' method=post name=myform>" & _
            "<tr align=center><td>可选按钮</td><td></td><td>已选按钮</td><td></td></tr>" & _
            "<tr>" & _
            "<td><DIV id=div1 style='BORDER-RIGHT: 1.5pt inset; PADDING-RIGHT: 0px; BORDER-TOP: 1.5pt inset; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; OVERFLOW: auto; BORDER-LEFT: 1.5pt inset; WIDTH: 250px; PADDING-TOP: 0px; BORDER-BOTTOM: 1.5pt inset; HEIGHT: 350px; BACKGROUND-COLOR: white'></DIV></td>" & _
            "<td><input type=button name=b1 value=' → ' onclick='Add()'><br><br><input type=button name=b1 value=' ← ' onclick='Del()'></td>" & _
            "<td><DIV id=div2 style='BORDER-RIGHT: 1.5pt inset; PADDING-RIGHT: 0px; BORDER-TOP: 1.5pt inset; PADDING-LEFT: 0px; PADDING-BOTTOM: 0px; OVERFLOW: auto; BORDER-LEFT: 1.5pt inset; WIDTH: 250px; PADDING-TOP: 0px; BORDER-BOTTOM: 1.5pt inset; HEIGHT: 350px; BACKGROUND-COLOR: white'></DIV></td>" & _
            "<td><input type=button name=b3 value='↑' onclick='Up()'><br><br><br><input type=button name=b4 value='↓' onclick='Down()'></td>" & _
            "</tr>" & _
            "<input type=hidden name='d_button' value=""" & inHTML(sToolBarButton) & """>" & _
            "<tr><td colspan=4 align=right><input type=submit name=b value=' 保存设置 '></td></tr>" & _
            "</form>" & _
            "</table>")
        Response.Write("<script language=javascript>")
        ' The style's skin is passed to initButtonOptions as a quoted script string.
        Response.Write("initButtonOptions('" & sSkin & "');")
        Response.Write("</s" & "cript>")
        ShowMessage("<b class=blue>提示：</b>你可以通过按""Ctrl""""Shift""来快速多选定，可以在指定项上""双击""快速增加或删除项。可以选定多个按钮同时上移或下移操作。")
    End Sub

    ' 保存按钮设置
    Private Sub DoButtonSave()
        ' Saves the posted d_button string as the toolbar's button list. It relies on sToolBarID
        ' having been set by InitToolBar, and it replaces only the second field, so the style id,
        ' name and order stay as stored.
        Dim a, n, sButtons
        sButtons = Trim(Request("d_button"))
        n = CLng(sToolBarID)
        a = Split(aToolbar(n), "|||")
        aToolbar(n) = a(0) & "|||" & sButtons & "|||" & a(2) & "|||" & a(3)
        WriteConfig()
        ShowMessage("<b><span class=red>工具栏按钮设置保存成功！</span></b>" & _
            "<li><a href='?action=stylepreview&id=" & sStyleID & "' target='_blank'>预览此样式</a>" & _
            "<li><a href='?action=toolbar&id=" & sStyleID & "'>返回工具栏管理</a>" & _
            "<li><a href='?action=buttonset&id=" & sStyleID & "&toolbarid=" & sToolBarID & "'>重新设置此工具栏下的按钮</a>")
    End Sub

    ''' <summary>
    ''' Redirects through a script written into the page and then ends the response, so nothing
    ''' written after the call in this request reaches the browser.
    ''' </summary>
    Private Sub GoUrl(ByVal url)
        Response.Write("<script language=javascript>location.href=""" & url & """;</s" & "cript>")
        Response.End()
    End Sub
End Class
