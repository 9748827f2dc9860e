<%@ Page Language="C#" AutoEventWireup="false" Inherits="WFBusquedaForm" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><link rel="stylesheet" type="text/css" href="./Estilos/Plan.css" /><title></title></head>
<body>
    <form id="form1" runat="server">
        <asp:GridView ID="Lista" runat="server" CssClass="PWTablaLista" EmptyDataText="No hay actividades." />
    </form>
</body>
</html>
