<%@ Page Language="C#" AutoEventWireup="false" Inherits="WFCalendario" %>
<%@ Register TagPrefix="uc" TagName="Cabecera" Src="~/WUCCabeceraPrincipal3.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" http-equiv="X-UA-Compatible" content="IE=edge" />
    <meta charset="utf-8" />
    <link id="MyStylesheet" runat="server" rel="stylesheet" type="text/css" />
    <link id="MyFavicon" runat="server" rel="shortcut icon" />
    <style id="DynamicStyles" runat="server" type="text/css"></style>
    <title></title>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript está desactivado.</noscript>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <div id="DivCabecera" runat="server">
            <uc:Cabecera ID="BarraPrincipal" runat="server" />
        </div>
        <div id="content" runat="server" class="PWContenido">
            <table class="PWCalendario">
                <tr>
                    <td id="tdCalendarioMini" runat="server" class="PWCalendarioLateral">
                        <div id="CalendarioMiniCuerpo" runat="server">
                            <div id="DivCalendarioMini" runat="server"></div>
                            <div id="DivCalendarioFiltros" runat="server"></div>
                        </div>
                    </td>
                    <td class="PWCalendarioPrincipal">
                        <div id="DivFullCalendar" runat="server"></div>
                        <div id="DivCalendarioAnual" runat="server"></div>
                    </td>
                </tr>
            </table>
        </div>
        <div id="DivSelectorDeAltas" style="display:none">
            <div id="PWCalendario_SelectorDeAltas" runat="server">
                <div id="PWCalendario_SelectorDeAltasCab" runat="server">
                    <span id="PWCalendario_SelectorDeAltasTitulo" runat="server"></span>
                    <span id="PWCalendario_SelectorDeAltasCancel" runat="server"></span>
                </div>
                <ul id="PWCalendario_SelectorDeAltasLista" runat="server"></ul>
            </div>
        </div>
        <div id="DivCapaOpaca" runat="server"></div>
        <div id="DivCapaModal" runat="server"></div>
        <div id="DivCapaRecarga" runat="server" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>
        <div id="DivControlesOcultos" runat="server" style="display:none">
            <a id="modalista" runat="server"></a>
            <input type="hidden" id="Hidden_IndicativoModal" runat="server" />
            <input type="hidden" id="HiddenCurrentValueFormXPage" runat="server" />
            <asp:HiddenField ID="INFO_Tocado" runat="server" />
            <asp:HiddenField ID="INFO_position_scroll_info" runat="server" />
            <asp:HiddenField ID="HiddenFieldFecha" runat="server" />
            <asp:HiddenField ID="HiddenFieldFiltros" runat="server" />
            <asp:HiddenField ID="HiddenFieldCalendario" runat="server" />
            <asp:HiddenField ID="HiddenFielEvento" runat="server" />
            <asp:HiddenField ID="HiddenFieSelectFini" runat="server" />
            <asp:HiddenField ID="HiddenFieSelectFfin" runat="server" />
            <asp:HiddenField ID="HiddenFieSelectTipo" runat="server" />
            <asp:Button ID="PWCalendario_ClickOnEvent" runat="server" />
            <asp:Button ID="PWCalendario_Select" runat="server" />
            <input type="button" id="WFCalendario_refresh" runat="server" />
        </div>
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
    </form>
</body>
</html>
