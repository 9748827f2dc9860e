<%@ Page Language="C#" AutoEventWireup="false" Inherits="Default2" %>
<%@ Register TagPrefix="uc" TagName="Cabecera" Src="~/WUCCabeceraPrincipal3.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta charset="utf-8" />
    <link id="MyStylesheet" runat="server" rel="stylesheet" type="text/css" />
    <link id="MyFavicon" runat="server" rel="shortcut icon" />
    <title></title>
</head>
<body>
    <noscript id="errnoscript" runat="server">JavaScript está desactivado.</noscript>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <div id="DivCabecera" runat="server">
            <uc:Cabecera ID="BarraPrincipal" runat="server" />
        </div>
        <div id="content" runat="server" class="PWContenido">
            <div id="Info" runat="server" class="PWAcercaDe"></div>
        </div>
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
    </form>
</body>
</html>
