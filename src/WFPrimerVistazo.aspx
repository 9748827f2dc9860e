<%@ Page Language="C#" AutoEventWireup="false" Inherits="WFPrimerVistazoForm" %>
<%@ Register TagPrefix="uc" TagName="Cabecera" Src="~/WUCCabeceraPrincipal3.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta charset="utf-8" />
    <link id="MyStylesheet" runat="server" rel="stylesheet" type="text/css" href="./Estilos/Plan.css" />
    <link id="MyFavicon" runat="server" rel="shortcut icon" href="./Iconos/favicon.ico" />
    <style id="DynamicStyles" runat="server" type="text/css"></style>
    <title></title>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript está desactivado.</noscript>
    <div id="ScriptsCabecera" runat="server"></div>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <input id="Hidden_IndicativoModal" runat="server" type="hidden" />
        <div id="DivCapaOpaca" runat="server"></div>
        <div id="DivCapaModal" runat="server"></div>
        <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga"><img id="ImgCapaRecarga" runat="server" alt="" src="./Iconos/cabecera_boton_refrescar.gif" /></div>
        <div id="DivCabecera" runat="server">
            <uc:Cabecera ID="BarraPrincipal" runat="server" />
        </div>
        <div id="content" runat="server" class="PWContenido">
            <table class="PWPrimerVistazo">
                <tr>
                    <td id="TDTreeView" runat="server" class="PWPanelArbol">
                        <div id="DivSelectFiltroXUsuario" runat="server" class="PWFiltroUsuario">
                            <asp:DropDownList ID="SelectFiltroXUsuario" runat="server" AutoPostBack="true" CssClass="form-control" />
                        </div>
                        <div id="DivArbol" runat="server" class="PWDivArbol"></div>
                    </td>
                    <td id="TDBarraExpandir" runat="server" class="PWBarraExpandir" onclick="PV_MostrarOcultarArbol();">
                        <span id="SpanSimboloExpand" runat="server" class="PWArbolVisible"></span>
                    </td>
                    <td id="TDIframe" runat="server" class="PWPanelLista">
                        <iframe id="iframeListaActiv" runat="server" name="iframeListaActiv" class="PWListaActividades" frameborder="0"></iframe>
                    </td>
                </tr>
            </table>
        </div>
        <div id="DivZonaControlesOcultos" runat="server" style="display:none">
            <input id="INFO_TREEVIEW_SCROLL_MODE" runat="server" type="hidden" />
            <input id="INFO_SCROLL_POSITION" runat="server" type="hidden" />
            <input id="HiddenSelected" runat="server" type="hidden" />
            <asp:HiddenField ID="INFO_Tocado" runat="server" />
            <asp:Button ID="HiddenSelector" runat="server" Text="" />
        </div>
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
    </form>
</body>
</html>
