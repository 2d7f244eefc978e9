' Stand-in for Telerik's Web UI controls: the script manager, the AJAX manager and panel, and the
' code block. Partial updates belong to Telerik's client side, which is not rebuilt: the settings
' are kept as plain properties and every postback is a full one.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class AjaxClientEvents
        Public Property OnRequestStart As String
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class RadAjaxManager
        Inherits WebControl

        Public ReadOnly Property ClientEvents As New AjaxClientEvents()
        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

End Namespace
