''' <summary>
''' Lets a logged-in administrator change the login username and password. Page_Load checks admin
''' access, appends this page's title to sPosition, writes the header, calls Content and then writes
''' the footer. Content dispatches on sAction. "MODI" runs DoModi, which validates the posted
''' fields, stores them in sUsername and sPassword and calls WriteConfig. Any other value shows the
''' entry form.
''' </summary>
Public Class modipwd_aspx
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If InitAdmin(True) = False Then Exit Sub
        ' Appended rather than assigned, so any earlier text in sPosition is kept; ShowForm and
        ' DoModi both reuse it as the heading.
        sPosition &= "修改用户名及密码"
        mPublic.Header()
        Content()
        Footer()
    End Sub

    Private Sub Content()
        Select Case sAction
        Case "MODI"
            DoModi()
        Case Else
            ShowForm()
        End Select
    End Sub

    Private Sub ShowForm()
        Response.Write("<table border=0 cellspacing=1 align=center class=navi>" & _
            "<tr><th>" & sPosition & "</th></tr>" & _
            "</table>")
        Response.Write("<br>")
        Response.Write("<table border=0 cellspacing=1 align=center class=form>" & _
            "<form action='?action=modi' method=post name=myform onsubmit=""return checkModipwdForm()"">" & _
            "<tr>" & _
            "<th>设置名称</th>" & _
            "<th>基本参数设置</th>" & _
            "<th>设置说明</th>" & _
            "</tr>" & _
            "<tr>" & _
            "<td width=""15%"">新用户名：</td>" & _
            "<td width=""55%""><input type=text class=input size=20 name=newusr value=""" & inHTML(Session("eWebEditor_User")) & """></td>" & _
            "<td width=""30%""><span class=red>*</span>&nbsp;&nbsp;旧用户名：<span class=blue>" & outHTML(Session("eWebEditor_User")) & "</span></td>" & _
            "</tr>" & _
            "<tr>" & _
            "<td width=""15%"">新 密 码：</td>" & _
            "<td width=""55%""><input type=password class=input size=20 name=newpwd1 maxlength=30></td>" & _
            "<td width=""30%""><span class=red>*</span></td>" & _
            "</tr>" & _
            "<tr>" & _
            "<td width=""15%"">确认密码：</td>" & _
            "<td width=""55%""><input type=password class=input size=20 name=newpwd2 maxlength=30></td>" & _
            "<td width=""30%""><span class=red>*</span></td>" & _
            "</tr>" & _
            "<tr><td align=center colspan=3><input type=submit name=bSubmit value=""  提交  ""></a>&nbsp;<input type=reset name=bReset value=""  重填  ""></td></tr>" & _
            "</form>" & _
            "</table>")

    End Sub

    Private Sub DoModi()
        Dim usr, pwd1, pwd2
        usr = Trim(Request("newusr"))
        pwd1 = Trim(Request("newpwd1"))
        pwd2 = Trim(Request("newpwd2"))
        ' Checks run in order and only the first failure reaches GoError. For example, an empty
        ' username with mismatched passwords reports only the username error. Because values are
        ' trimmed, a password of only spaces counts as empty.
        If usr = "" Then
            GoError("新用户名不能为空！")
        ElseIf pwd1 = "" Then
            GoError("新密码不能为空！")
        ElseIf pwd1 <> pwd2 Then
            GoError("新密码和确认密码不相同！")
        Else
            ' Both values are set before WriteConfig runs, and the success message is written only
            ' after it returns.
            sUsername = usr
            sPassword = pwd1
            WriteConfig()
            Response.Write("<table border=0 cellspacing=1 align=center class=navi>" & _
                "<tr><th>" & sPosition & "</th></tr>" & _
                "</table>")
            Response.Write("<br>")
            Response.Write("<table border=0 cellspacing=1 align=center class=list><tr><td>登录用户名及密码修改成功！</td></tr></table>")

        End If
    End Sub

End Class
