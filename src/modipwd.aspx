<%@ Page Language="C#" AutoEventWireup="false" Inherits="eWebEditorAdmin.modipwd_aspx" %>
