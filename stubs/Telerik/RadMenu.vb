' Stand-in for Telerik's Web UI controls: RadMenu renders its items as links; an item with child
' items opens them when clicked. A click first calls the client function named by
' OnClientItemClicking and, unless it cancels, posts back to raise ItemClick with that item.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class MenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuItem
        Inherits WebControl

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ImageUrl As String = ""
        ''' <summary>
        ''' This stub stores HoveredImageUrl, ExpandedImageUrl and FocusedCssClass but never renders
        ''' them, unlike Telerik, which shows the hovered and expanded images and applies the
        ''' focused class.
        ''' </summary>
        Public Property HoveredImageUrl As String
        Public Property ExpandedImageUrl As String
        Public Property FocusedCssClass As String
        Public Property PostBack As Boolean = True
        ''' <summary>
        ''' The offsets are stored but ignored when rendering; Telerik shifts the child group by
        ''' them.
        ''' </summary>
        Public ReadOnly Property GroupSettings As New MenuItemGroupSettings()
        Public ReadOnly Property Items As New List(Of RadMenuItem)
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Class RadMenu
        Inherits RadWebControl
        Implements IPostBackEventHandler

        Public Sub New()
            CssClass = "RadMenu"
        End Sub

        Public ReadOnly Property Items As New List(Of RadMenuItem)
        Public Property OnClientItemClicking As String
        ''' <summary>
        ''' ClickToOpen is ignored: child groups here open only on click, whatever its value, while
        ''' Telerik opens them on hover unless it is True.
        ''' </summary>
        Public Property ClickToOpen As Boolean
        Public ReadOnly Property ExpandAnimation As New AnimationSettings()
        Public ReadOnly Property CollapseAnimation As New AnimationSettings()

        Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

        ''' <summary>
        ''' Every item in document order. A postback names the clicked item by its place here.
        ''' </summary>
        Private Function AllItems() As List(Of RadMenuItem)
            Dim found As New List(Of RadMenuItem)
            AddItems(Items, found)
            Return found
        End Function

        Private Shared Sub AddItems(items As List(Of RadMenuItem), found As List(Of RadMenuItem))
            For Each item As RadMenuItem In items
                found.Add(item)
                AddItems(item.Items, found)
            Next
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Dim all As List(Of RadMenuItem) = AllItems()
            Return New Triplet(MyBase.SaveViewState(), all.Select(Function(item) item.Text).ToArray(), all.Select(Function(item) item.Value).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state As Triplet = CType(savedState, Triplet)
            MyBase.LoadViewState(state.First)
            Dim all As List(Of RadMenuItem) = AllItems()
            Dim texts As String() = CType(state.Second, String())
            Dim values As String() = CType(state.Third, String())
            For i As Integer = 0 To all.Count - 1
                all(i).Text = texts(i)
                all(i).Value = values(i)
            Next
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim all As List(Of RadMenuItem) = AllItems()
            For Each item As RadMenuItem In Items
                RenderItem(writer, item, all)
            Next
        End Sub

        Private Sub RenderItem(writer As HtmlTextWriter, item As RadMenuItem, all As List(Of RadMenuItem))
            Dim argument As String = If(item.PostBack, all.IndexOf(item).ToString(), "")
            writer.AddAttribute(HtmlTextWriterAttribute.Href, "#")
            writer.AddAttribute("data-text", item.Text)
            writer.AddAttribute("data-value", item.Value)
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, String.Format("return radMenuItemClicking(this, '{0}', '{1}', '{2}');", OnClientItemClicking, UniqueID, argument))
            item.Attributes.AddAttributes(writer)
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            If item.ImageUrl <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveUrl(item.ImageUrl))
                writer.AddAttribute(HtmlTextWriterAttribute.Alt, "")
                writer.RenderBeginTag(HtmlTextWriterTag.Img)
                writer.RenderEndTag()
            End If
            writer.WriteEncodedText(item.Text)
            writer.RenderEndTag()
            If item.Items.Count > 0 Then
                writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
                writer.RenderBeginTag(HtmlTextWriterTag.Ul)
                For Each child As RadMenuItem In item.Items
                    writer.RenderBeginTag(HtmlTextWriterTag.Li)
                    RenderItem(writer, child, all)
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            End If
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent ItemClick(Me, New RadMenuEventArgs(AllItems()(CInt(eventArgument))))
        End Sub

    End Class

End Namespace
