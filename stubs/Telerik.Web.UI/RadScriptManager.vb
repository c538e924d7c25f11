' Stand-in for Telerik's commercial RadScriptManager: it only holds its settings and renders nothing.
Imports System.Web.UI

Namespace Telerik.Web.UI
    Public Class RadScriptManager
        Inherits Control

        Public Property AsyncPostBackTimeout As Integer

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class
End Namespace
