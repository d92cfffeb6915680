''' <summary>
''' Handles the administrator login page. Page_Load calls InitAdmin(False) and stops if it returns
''' False. It then extends the sPosition heading and writes header, content and footer in that
''' order. Content routes sAction "LOGIN" to DoLogin and anything else to ShowForm, whose form posts
''' usr and pwd to ?action=login. DoLogin compares the trimmed inputs with sUsername and sPassword.
''' On a match it stores the user in Session, and otherwise it calls GoError.
''' </summary>
Public Class login_aspx
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The login page is the one page that runs without a session user.
        If InitAdmin(False) = False Then Exit Sub
        ' Appending keeps any text already in sPosition, and ShowForm and DoLogin both print the
        ' result as the heading.
        sPosition &= "管理员登录"
        mPublic.Header()
        Content()
        Footer()
    End Sub

    Private Sub Content()
        Select Case sAction
        Case "LOGIN"
            DoLogin()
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
            "<form action='?action=login' method=post name=myform>" & _
            "<tr>" & _
            "<td width=""30%"">用户名：</td>" & _
            "<td width=""70%""><input type=text class=input size=20 name=usr></td>" & _
            "</tr>" & _
            "<tr>" & _
            "<td width=""30%"">密　码：</td>" & _
            "<td width=""70%""><input type=password class=input size=20 name=pwd maxlength=30></td>" & _
            "</tr>" & _
            "<tr><td align=center colspan=2><input type=submit name=bSubmit value=""  登录  ""></td></tr>" & _
            "</form>" & _
            "</table>")
    End Sub

    Private Sub DoLogin()
        Dim usr, pwd
        usr = Trim(Request("usr"))
        pwd = Trim(Request("pwd"))
        ' Or fails the login if either value differs, and trimming first means " admin " still
        ' matches "admin".
        If usr <> sUsername Or pwd <> sPassword Then
            GoError("用户名或密码错误！")
        Else
            Session("eWebEditor_User") = usr
            Response.Write("<table border=0 cellspacing=1 align=center class=navi>" & _
                "<tr><th>" & sPosition & "</th></tr>" & _
                "</table>")
            Response.Write("<br>")
            Response.Write("<table border=0 cellspacing=1 align=center class=list><tr><td>登录成功！<li><a href='style.aspx'>样式管理</a><li><a href='modipwd.aspx'>修改用户名及密码</a></td></tr></table>")
        End If
    End Sub

End Class
