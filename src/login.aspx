<%@ Page Language="C#" AutoEventWireup="false" Inherits="eWebEditorAdmin.login_aspx" %>
