<%@ Page Language="C#" AutoEventWireup="false" Inherits="WFRedirect" %>
