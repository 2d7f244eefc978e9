' Stand-in for Telerik's Web UI controls: RadToolTip shows its content while the pointer is over
' the control named by TargetControlID in the same naming container, and renders nothing where
' that control is hidden.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum ToolTipRelativeDisplay
        Mouse
        Element
    End Enum

    Public Enum ToolTipPosition
        BottomCenter
    End Enum

    Public Class RadToolTip
        Inherits RadWebControl

        Public Property TargetControlID As String
        Public Property RelativeTo As ToolTipRelativeDisplay
        Public Property Position As ToolTipPosition
        Public Property AutoCloseDelay As Integer

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            Dim target As Control = NamingContainer.FindControl(TargetControlID)
            If target Is Nothing OrElse Not target.Visible Then Return
            writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            writer.AddStyleAttribute(HtmlTextWriterStyle.Position, "absolute")
            MyBase.Render(writer)
            writer.Write(String.Format("<script type=""text/javascript"">radToolTip('{0}', '{1}');</script>", target.ClientID, ClientID))
        End Sub

    End Class

End Namespace
