' Stand-in for Telerik's Web UI controls: RadComboBox renders its items as a select list. With
' AutoPostBack, a change first calls the client function named by OnClientSelectedIndexChanging
' and, unless it cancels, posts back; the server then raises SelectedIndexChanged.
Imports System.Collections.Specialized
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class RadComboBoxItem
        Inherits WebControl

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ImageUrl As String
    End Class

    ''' <summary>
    ''' This stub's arguments carry no data, unlike Telerik's, which give the old and new text and
    ''' value.
    ''' </summary>
    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadComboBox
        Inherits RadWebControl
        Implements IPostBackDataHandler

        ''' <summary>
        ''' A plain list in this stub, where Telerik's Items is a RadComboBoxItemCollection.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of RadComboBoxItem)
        Public Property AutoPostBack As Boolean
        Public Property OnClientSelectedIndexChanging As String

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        ''' <summary>
        ''' Private in this stub, while Telerik's RadComboBox exposes SelectedIndex publicly.
        ''' </summary>
        Private Property SelectedIndex As Integer
            Get
                Return CInt(If(ViewState("SelectedIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        ''' <summary>
        ''' The selected item's value. Set to a text that is no item's value, it selects the item
        ''' with that text.
        ''' </summary>
        Public Property SelectedValue As String
            Get
                Return Items(SelectedIndex).Value
            End Get
            Set(value As String)
                Dim index As Integer = Items.FindIndex(Function(item) item.Value = value)
                If index < 0 Then index = Items.FindIndex(Function(item) item.Text = value)
                If index >= 0 Then SelectedIndex = index
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Select
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute("data-selected", SelectedIndex.ToString())
            If AutoPostBack Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, String.Format("radComboChanging(this, '{0}');", OnClientSelectedIndexChanging))
            End If
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i As Integer = 0 To Items.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString())
                writer.AddAttribute("data-value", Items(i).Value)
                If i = SelectedIndex Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(Items(i).Text)
                writer.RenderEndTag()
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As Integer = CInt(postCollection(postDataKey))
            If posted = SelectedIndex Then Return False
            SelectedIndex = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub

    End Class

End Namespace
