' Stand-in for Telerik's Web UI controls: the grid's table view, its template columns, its rows
' and the enumerations that the grid's settings take.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum GridItemType
        Header
        FilteringItem
        Item
        Pager
    End Enum

    Public Enum GridPagerMode
        NextPrevAndNumeric
    End Enum

    ''' <summary>
    ''' The filter functions that the grid applies. The grid's FilterMenu starts with one item
    ''' named after each.
    ''' </summary>
    Public Enum GridKnownFunction
        NoFilter
        Contains
        DoesNotContain
        StartsWith
        EndsWith
        EqualTo
        NotEqualTo
        GreaterThan
        LessThan
        GreaterThanOrEqualTo
        LessThanOrEqualTo
        IsEmpty
        NotIsEmpty
        IsNull
        NotIsNull
    End Enum

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode
    End Class

    Public Class GridTemplateColumn
        Public Property ItemTemplate As ITemplate
        Public Property DataField As String = ""
        Public Property UniqueName As String = ""
        Public Property SortExpression As String = ""
        Public Property HeaderText As String = ""
        Public Property DataType As Type
        Public Property AllowFiltering As Boolean = True
        Public Property Visible As Boolean = True
        Public Property FilterControlWidth As Unit
        Public Property AutoPostBackOnFilter As Boolean
        Public Property CurrentFilterFunction As GridKnownFunction
        Public Property CurrentFilterValue As String = ""
        Public ReadOnly Property HeaderStyle As New TableItemStyle()
        Public ReadOnly Property ItemStyle As New TableItemStyle()
    End Class

    Public Class GridTableView
        Private ReadOnly grid As RadGrid

        Friend Sub New(grid As RadGrid)
            Me.grid = grid
        End Sub

        Public ReadOnly Property Columns As New List(Of GridTemplateColumn)
        Public Property DataKeyNames As String() = New String() {}
        Public Property ClientDataKeyNames As String()
        Public ReadOnly Property PagerStyle As New GridPagerStyle()

        Public Property CurrentPageIndex As Integer
            Get
                Return grid.CurrentPageIndex
            End Get
            Set(value As Integer)
                grid.CurrentPageIndex = value
            End Set
        End Property

        Public Function GetItems(itemType As GridItemType) As GridItem()
            Return grid.Items().Where(Function(item) item.ItemType = itemType).ToArray()
        End Function

        Public Function GetColumn(columnUniqueName As String) As GridTemplateColumn
            Return Columns.Find(Function(column) column.UniqueName = columnUniqueName)
        End Function
    End Class

    ''' <summary>
    ''' A row of the grid. It is the naming container of its cells' controls and, in a data row,
    ''' carries the record that they bind to.
    ''' </summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer

        Public Sub New(ownerTableView As GridTableView, itemType As GridItemType)
            Me.OwnerTableView = ownerTableView
            Me.ItemType = itemType
        End Sub

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemType As GridItemType
        Public Property DataItem As Object

        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Return Cells(OwnerTableView.Columns.FindIndex(Function(column) column.UniqueName = columnUniqueName))
            End Get
        End Property

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As CommandEventArgs = TryCast(args, CommandEventArgs)
            If command Is Nothing Then Return False
            RaiseBubbleEvent(Me, New GridCommandEventArgs(Me, command))
            Return True
        End Function
    End Class

    Public Class GridFilteringItem
        Inherits GridItem

        Public Sub New(ownerTableView As GridTableView)
            MyBase.New(ownerTableView, GridItemType.FilteringItem)
        End Sub
    End Class

    ''' <summary>
    ''' A data row. Its DataKeyNames values are kept in its view state, so they can be read on
    ''' later postbacks too.
    ''' </summary>
    Public Class GridDataItem
        Inherits GridItem

        Public Sub New(ownerTableView As GridTableView)
            MyBase.New(ownerTableView, GridItemType.Item)
        End Sub

        Public Function GetDataKeyValue(keyName As String) As Object
            Return ViewState("DataKey:" & keyName)
        End Function

        Friend Sub SetDataKeyValue(keyName As String, value As Object)
            ViewState("DataKey:" & keyName) = value
        End Sub
    End Class

End Namespace
