<%@ Control Language="C#" AutoEventWireup="false" Inherits="WUCCabeceraPrincipal3" %>
<div class="PWCabecera">
    <div id="ContenedorBarraCero" runat="server" class="PWBarraCero">
        <span id="SpanTitulo" runat="server" class="PWTituloContenido"></span>
        <span id="SpanMigas" runat="server" class="PWMigasDePan"></span>
        <span id="ContenedorParaBotonesAdicionales" runat="server" class="PWBotonesAdicionales"></span>
    </div>
    <ul id="ContenedorPrimeraBarra" runat="server" class="PWTabs"></ul>
    <div id="segundaBarra" runat="server" class="PWSegundaBarra"></div>
</div>
