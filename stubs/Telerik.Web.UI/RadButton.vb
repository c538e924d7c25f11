' Stand-in for Telerik's commercial RadButton: a plain button that calls the OnClientClicking
' function with (sender, args) on click and never posts back.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI
    Public Class RadButton
        Inherits WebControl

        Public Property Text As String
        Public Property Skin As String
        Public Property AutoPostBack As Boolean
        Public Property CausesValidation As Boolean
        Public Property OnClientClicking As String

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Button)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "button")
            If Not String.IsNullOrEmpty(OnClientClicking) Then
                ' set_cancel here does nothing, whereas in Telerik's RadButton
                ' args.set_cancel(true) stops the click.
                writer.AddAttribute(HtmlTextWriterAttribute.Onclick,
                    OnClientClicking & "(this, {set_cancel: function (cancel) { }});")
            End If
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.Write(HttpUtility.HtmlEncode(Text))
        End Sub
    End Class
End Namespace
