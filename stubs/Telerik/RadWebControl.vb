' Stand-in for Telerik's Web UI controls: the base of the skinned controls, their animation
' settings, and the client functions that the menus, combo boxes and tooltips call. Skins and
' animations belong to Telerik's renderer, which is not rebuilt: they are plain properties.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum AnimationType
        None
        OutQuint
    End Enum

    Public Class AnimationSettings
        Public Property Type As AnimationType
        Public Property Duration As Integer
    End Class

    Public MustInherit Class RadWebControl
        Inherits WebControl

        Public Property Skin As String

        ''' <summary>
        ''' Registers the client functions and the page's __doPostBack before the form renders.
        ''' </summary>
        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
            ' The client objects passed to handlers are small: the menu's sender offers only
            ' findItemByValue, and its args offer only get_item and set_cancel. The combo box
            ' handler gets the raw select element as sender, unlike Telerik, which passes its
            ' client control object.
            Page.ClientScript.RegisterClientScriptBlock(GetType(RadWebControl), "RadClientFunctions",
                "function radMenuItemClicking(link, handler, target, argument) {" & vbCrLf &
                "    var cancelled = false, menu = link.closest('.RadMenu');" & vbCrLf &
                "    var item = function (element) {" & vbCrLf &
                "        return {" & vbCrLf &
                "            get_text: function () { return element.getAttribute('data-text'); }," & vbCrLf &
                "            get_value: function () { return element.getAttribute('data-value'); }," & vbCrLf &
                "            close: function () { var group = element.nextElementSibling; if (group) group.style.display = 'none'; }" & vbCrLf &
                "        };" & vbCrLf &
                "    };" & vbCrLf &
                "    var sender = {" & vbCrLf &
                "        findItemByValue: function (value) {" & vbCrLf &
                "            var links = menu.getElementsByTagName('a');" & vbCrLf &
                "            for (var i = 0; i < links.length; i++) if (links[i].getAttribute('data-value') == value) return item(links[i]);" & vbCrLf &
                "            return null;" & vbCrLf &
                "        }" & vbCrLf &
                "    };" & vbCrLf &
                "    var args = { get_item: function () { return item(link); }, set_cancel: function (value) { cancelled = value; } };" & vbCrLf &
                "    if (handler) window[handler](sender, args);" & vbCrLf &
                "    if (cancelled) return false;" & vbCrLf &
                "    var group = link.nextElementSibling;" & vbCrLf &
                "    if (group) group.style.display = group.style.display == 'none' ? '' : 'none';" & vbCrLf &
                "    if (argument) __doPostBack(target, argument);" & vbCrLf &
                "    return false;" & vbCrLf &
                "}" & vbCrLf &
                "function radComboChanging(select, handler) {" & vbCrLf &
                "    var cancelled = false, option = select.options[select.selectedIndex];" & vbCrLf &
                "    var args = {" & vbCrLf &
                "        get_item: function () { return { get_value: function () { return option.getAttribute('data-value'); } }; }," & vbCrLf &
                "        set_cancel: function (value) { cancelled = value; }" & vbCrLf &
                "    };" & vbCrLf &
                "    if (handler) window[handler](select, args);" & vbCrLf &
                "    if (cancelled) select.selectedIndex = select.getAttribute('data-selected');" & vbCrLf &
                "    else __doPostBack(select.name, '');" & vbCrLf &
                "}" & vbCrLf &
                "function radToolTip(targetId, toolTipId) {" & vbCrLf &
                "    var target = document.getElementById(targetId), toolTip = document.getElementById(toolTipId);" & vbCrLf &
                "    target.onmouseover = function () { toolTip.style.display = ''; };" & vbCrLf &
                "    target.onmouseout = function () { toolTip.style.display = 'none'; };" & vbCrLf &
                "}" & vbCrLf, True)
        End Sub

    End Class

End Namespace
