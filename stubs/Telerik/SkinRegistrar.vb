' Stand-in for Telerik's Web UI controls: the URLs of the resources embedded in this assembly.
Imports System.Web.UI

<Assembly: WebResource("Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png", "image/png")>

Namespace Telerik.Web

    Public NotInheritable Class SkinRegistrar

        Public Shared Function GetWebResourceUrl(page As Page, type As Type, resourceName As String) As String
            Return page.ClientScript.GetWebResourceUrl(type, resourceName)
        End Function

    End Class

End Namespace
