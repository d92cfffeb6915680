<%@ Page Language="vb"%>
<%
'Username = "admin"
'Password = "admin"

'Style = "standard||||||office2003|||uploadfile/|||550|||350|||rar|zip|exe|doc|xls|chm|hlp|||swf|||gif|jpg|jpeg|bmp|||rm|mp3|wav|mid|midi|ra|avi|mpg|mpeg|asf|asx|wma|mov|||gif|jpg|bmp|||500|||100|||100|||100|||100|||1|||1|||EDIT|||1|||0||||||||||||1|||0||||||1|||zh-cn|||0|||300|||120|||0|||版权所有...|||000000|||12|||宋体||||||0|||bmp|jpg|jpeg|gif|||100|||FFFFFF|||1|||0|||gif|jpg|bmp|wmz|||100|||100|||1|||66|||17|||5|||5|||0|||100|||100|||1|||5|||5|||88|||31|||1|||0|||1|||1|||1|||1|||1|||0|||0|||0|||||||||1|||{page}|||0|||2000|||1|||0||||||0|||200|||1|||2|||1|||1|||1|||0||||||0|||||||||||||||||||||1|||||||||300|||1|||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||0"

'Toolbar = "1|||Bold|Italic|Underline|StrikeThrough|JustifyLeft|JustifyCenter|JustifyRight|||工具栏1|||1"
'Toolbar = "1|||Undo|Redo|Link|Image|Table|Code|||工具栏2|||2"
%>