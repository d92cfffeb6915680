<%@ Page Language="C#" AutoEventWireup="false" Inherits="eWebEditorAdmin.style_aspx" %>
