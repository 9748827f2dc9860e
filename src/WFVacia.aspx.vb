''' <summary>What the first-look frame shows while no list is chosen, or a folder is.</summary>
Public Class WFVacia
    Inherits System.Web.UI.Page
End Class
