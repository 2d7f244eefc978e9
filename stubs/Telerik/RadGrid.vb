' Stand-in for Telerik's Web UI controls: RadGrid raises NeedDataSource, then binds its DataTable
' into a header of sort links, a filter row, one row per record of the current page and a pager.
' Its rows are made again from view state on a postback, so their controls raise their events.
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Empty in this stub, while Telerik's version tells the handler why the rebind happens.
    ''' </summary>
    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As GridItem
    End Class

    ''' <summary>
    ''' This stub has no Canceled flag, unlike Telerik's GridCommandEventArgs, so an ItemCommand
    ''' handler cannot stop the built-in sort or page handling that follows it.
    ''' </summary>
    Public Class GridCommandEventArgs
        Inherits CommandEventArgs

        Public Sub New(item As GridItem, command As CommandEventArgs)
            MyBase.New(command)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As GridItem
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    Public Class GridSelectingSettings
        Public Property AllowRowSelect As Boolean
    End Class

    Public Class GridResizingSettings
        Public Property AllowResizeToFit As Boolean
        Public Property AllowColumnResize As Boolean
        Public Property AllowRowResize As Boolean
        Public Property ResizeGridOnColumnResize As Boolean
        Public Property ClipCellContentOnResize As Boolean
        Public Property EnableRealTimeResize As Boolean
    End Class

    ''' <summary>
    ''' In this stub these client settings are only stored and nothing renders or reads them, while
    ''' Telerik turns them into client-side reordering, selection, resizing and hover behaviour.
    ''' </summary>
    Public Class GridClientSettings
        Public Enum GridColumnsReorderMethod
            Swap
            Reorder
        End Enum

        Public Property AllowColumnsReorder As Boolean
        Public Property ReorderColumnsOnClient As Boolean
        Public Property ColumnsReorderMethod As GridColumnsReorderMethod
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelectingSettings()
        Public ReadOnly Property Resizing As New GridResizingSettings()
    End Class

    Public Class GridFilterMenu
        Inherits RadMenu

        Public Sub New()
            For Each name As String In [Enum].GetNames(GetType(GridKnownFunction))
                Items.Add(New RadMenuItem() With {.Text = name})
            Next
        End Sub
    End Class

    Public Class RadGrid
        Inherits RadWebControl
        Implements INamingContainer

        Private requiresBinding As Boolean

        Public Sub New()
            CssClass = "RadGrid"
            MasterTableView = New GridTableView(Me)
        End Sub

        Public ReadOnly Property MasterTableView As GridTableView
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings()
        Public ReadOnly Property ClientSettings As New GridClientSettings()
        Public ReadOnly Property FilterMenu As New GridFilterMenu()
        Public Property AllowSorting As Boolean
        Public Property AllowFilteringByColumn As Boolean
        Public Property AutoGenerateColumns As Boolean
        ''' <summary>
        ''' ShowStatusBar and EnableLinqExpressions are only stored in this stub and nothing reads
        ''' them. In Telerik they decide whether a status bar renders and how filter expressions are
        ''' built.
        ''' </summary>
        Public Property ShowStatusBar As Boolean
        Public Property EnableLinqExpressions As Boolean
        Public Property DataSource As Object

        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
        Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)

        Private Function GetState(Of T)(key As String, defaultValue As T) As T
            Return CType(If(ViewState(key), defaultValue), T)
        End Function

        Public Property AllowPaging As Boolean
            Get
                Return GetState("AllowPaging", False)
            End Get
            Set(value As Boolean)
                ViewState("AllowPaging") = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return GetState("PageSize", 10)
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return GetState("CurrentPageIndex", 0)
            End Get
            Set(value As Integer)
                ViewState("CurrentPageIndex") = value
            End Set
        End Property

        Friend Function Items() As IEnumerable(Of GridItem)
            EnsureChildControls()
            Return Controls.OfType(Of GridItem)()
        End Function

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            requiresBinding = Not Page.IsPostBack
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            If requiresBinding Then Rebind()
            MyBase.OnPreRender(e)
        End Sub

        ''' <summary>
        ''' Raises NeedDataSource and binds DataSource, with the posted filters, the sort and the
        ''' current page applied.
        ''' </summary>
        Public Sub Rebind()
            EnsureChildControls()
            Dim filterItem As GridFilteringItem = Controls.OfType(Of GridFilteringItem)().FirstOrDefault()
            If filterItem IsNot Nothing Then
                For Each column As GridTemplateColumn In MasterTableView.Columns.Where(Function(c) c.AllowFiltering)
                    Dim cell As TableCell = filterItem(column.UniqueName)
                    column.CurrentFilterValue = CType(cell.Controls(0), TextBox).Text
                    column.CurrentFilterFunction = CType([Enum].Parse(GetType(GridKnownFunction), CType(cell.Controls(1), DropDownList).SelectedValue), GridKnownFunction)
                Next
            End If

            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            ' This stub accepts only a DataTable and throws InvalidCastException for any other
            ' source, while Telerik's RadGrid also binds DataSets, DataViews and other enumerable
            ' sources.
            Dim view As New DataView(CType(DataSource, DataTable))
            view.Table.CaseSensitive = GroupingSettings.CaseSensitive
            view.RowFilter = String.Join(" AND ", MasterTableView.Columns.Select(Function(column) FilterExpression(column, view.Table)).Where(Function(filter) filter <> ""))
            Dim sortExpression As String = GetState("SortExpression", "")
            If sortExpression <> "" Then view.Sort = "[" & sortExpression & "]" & If(GetState("SortDescending", False), " DESC", " ASC")

            Dim first As Integer = 0
            Dim count As Integer = view.Count
            If AllowPaging Then
                Dim pageCount As Integer = Math.Max(1, CInt(Math.Ceiling(view.Count / PageSize)))
                ViewState("PageCount") = pageCount
                CurrentPageIndex = Math.Min(CurrentPageIndex, pageCount - 1)
                first = CurrentPageIndex * PageSize
                count = Math.Min(PageSize, view.Count - first)
            End If
            ViewState("ItemCount") = count
            Controls.Clear()
            ClearChildViewState()
            CreateItems(view, first, count)
            requiresBinding = False
        End Sub

        ''' <summary>
        ''' On a postback the rows are made again, without data, so that their controls take back
        ''' their view state and posted values.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            If ViewState("ItemCount") IsNot Nothing Then CreateItems(Nothing, 0, CInt(ViewState("ItemCount")))
        End Sub

        Private Sub CreateItems(view As DataView, first As Integer, count As Integer)
            Dim columns As List(Of GridTemplateColumn) = MasterTableView.Columns

            Dim header As New GridItem(MasterTableView, GridItemType.Header) With {.ID = "h"}
            Controls.Add(header)
            For Each column As GridTemplateColumn In columns
                Dim cell As New TableHeaderCell()
                cell.ApplyStyle(column.HeaderStyle)
                header.Cells.Add(cell)
                If AllowSorting AndAlso column.SortExpression <> "" Then
                    cell.Controls.Add(New LinkButton() With {.Text = column.HeaderText, .CommandName = "Sort", .CommandArgument = column.SortExpression})
                Else
                    cell.Text = column.HeaderText
                End If
            Next

            If AllowFilteringByColumn Then
                Dim filterItem As New GridFilteringItem(MasterTableView) With {.ID = "f"}
                Controls.Add(filterItem)
                For Each column As GridTemplateColumn In columns
                    Dim cell As New TableCell()
                    filterItem.Cells.Add(cell)
                    If column.AllowFiltering Then
                        Dim box As New TextBox() With {.ID = "FilterTextBox_" & column.UniqueName, .Width = column.FilterControlWidth, .AutoPostBack = column.AutoPostBackOnFilter}
                        Dim choice As New DropDownList() With {.ID = "FilterFunction_" & column.UniqueName, .AutoPostBack = True}
                        choice.Items.AddRange(FilterMenu.Items.Select(Function(item) New ListItem(item.Text)).ToArray())
                        AddHandler box.TextChanged, AddressOf FilterChanged
                        AddHandler choice.SelectedIndexChanged, AddressOf FilterChanged
                        cell.Controls.Add(box)
                        cell.Controls.Add(choice)
                        ' Set once the controls keep view state, so that a later postback compares
                        ' the posted filter with the one that the rows were bound with.
                        If view IsNot Nothing Then
                            box.Text = column.CurrentFilterValue
                            choice.SelectedIndex = choice.Items.IndexOf(choice.Items.FindByText(column.CurrentFilterFunction.ToString()))
                        End If
                    End If
                Next
            End If

            For index As Integer = 0 To count - 1
                Dim item As New GridDataItem(MasterTableView) With {.ID = "i" & index}
                Controls.Add(item)
                For Each column As GridTemplateColumn In columns
                    Dim cell As New TableCell()
                    cell.ApplyStyle(column.ItemStyle)
                    item.Cells.Add(cell)
                    column.ItemTemplate.InstantiateIn(cell)
                Next
                If view IsNot Nothing Then
                    item.DataItem = view(first + index)
                    For Each keyName As String In MasterTableView.DataKeyNames
                        item.SetDataKeyValue(keyName, DataBinder.Eval(item.DataItem, keyName))
                    Next
                    item.DataBind()
                    RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
                End If
            Next

            If AllowPaging Then
                Dim pager As New GridItem(MasterTableView, GridItemType.Pager) With {.ID = "p"}
                Controls.Add(pager)
                Dim cell As New TableCell() With {.ColumnSpan = columns.Count}
                pager.Cells.Add(cell)
                Dim pageCount As Integer = GetState("PageCount", 1)
                AddPagerLink(cell, "&lt;", "Prev", CurrentPageIndex > 0)
                For page As Integer = 0 To pageCount - 1
                    AddPagerLink(cell, (page + 1).ToString(), page.ToString(), page <> CurrentPageIndex)
                Next
                AddPagerLink(cell, "&gt;", "Next", CurrentPageIndex < pageCount - 1)
            End If
        End Sub

        Private Shared Sub AddPagerLink(cell As TableCell, text As String, argument As String, enabled As Boolean)
            cell.Controls.Add(New LinkButton() With {.Text = text, .CommandName = "Page", .CommandArgument = argument, .Enabled = enabled})
            cell.Controls.Add(New LiteralControl(" "))
        End Sub

        ''' <summary>
        ''' The column's filter in DataView syntax, or "" where it filters nothing.
        ''' </summary>
        Private Shared Function FilterExpression(column As GridTemplateColumn, table As DataTable) As String
            Dim field As String = "[" & column.DataField & "]"
            Dim text As String = "Convert(" & field & ", 'System.String')"
            Dim value As String = column.CurrentFilterValue.Replace("'", "''")
            Dim pattern As String = Regex.Replace(value, "[\[\]*%]", "[$0]")
            Dim literal As String = "'" & value & "'"
            If table.Columns.Contains(column.DataField) AndAlso table.Columns(column.DataField).DataType IsNot GetType(String) Then
                literal = "Convert(" & literal & ", '" & table.Columns(column.DataField).DataType.FullName & "')"
            End If

            Select Case column.CurrentFilterFunction
                Case GridKnownFunction.IsEmpty
                    Return text & " = ''"
                Case GridKnownFunction.NotIsEmpty
                    Return text & " <> ''"
                Case GridKnownFunction.IsNull
                    Return field & " IS NULL"
                Case GridKnownFunction.NotIsNull
                    Return field & " IS NOT NULL"
            End Select
            If value = "" Then Return ""
            Select Case column.CurrentFilterFunction
                Case GridKnownFunction.Contains
                    Return text & " LIKE '%" & pattern & "%'"
                Case GridKnownFunction.DoesNotContain
                    Return "NOT (" & text & " LIKE '%" & pattern & "%')"
                Case GridKnownFunction.StartsWith
                    Return text & " LIKE '" & pattern & "%'"
                Case GridKnownFunction.EndsWith
                    Return text & " LIKE '%" & pattern & "'"
                Case GridKnownFunction.EqualTo
                    Return field & " = " & literal
                Case GridKnownFunction.NotEqualTo
                    Return field & " <> " & literal
                Case GridKnownFunction.GreaterThan
                    Return field & " > " & literal
                Case GridKnownFunction.LessThan
                    Return field & " < " & literal
                Case GridKnownFunction.GreaterThanOrEqualTo
                    Return field & " >= " & literal
                Case GridKnownFunction.LessThanOrEqualTo
                    Return field & " <= " & literal
            End Select
            Return ""
        End Function

        Private Sub FilterChanged(sender As Object, e As EventArgs)
            CurrentPageIndex = 0
            requiresBinding = True
        End Sub

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As GridCommandEventArgs = TryCast(args, GridCommandEventArgs)
            If command Is Nothing Then Return False
            RaiseEvent ItemCommand(Me, command)
            Dim argument As String = CStr(command.CommandArgument)
            Select Case command.CommandName
                Case "Sort"
                    ' Clicking the sorted column flips it between ascending and descending, and a
                    ' new column starts ascending. Telerik's default natural sort also clears the
                    ' sort on a third click, which this stub never does.
                    ViewState("SortDescending") = GetState("SortExpression", "") = argument AndAlso Not GetState("SortDescending", False)
                    ViewState("SortExpression") = argument
                    Rebind()
                Case "Page"
                    CurrentPageIndex = If(argument = "Prev", CurrentPageIndex - 1, If(argument = "Next", CurrentPageIndex + 1, CInt(argument)))
                    Rebind()
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Renders the rows as one table, leaving out the cells of hidden columns.
        ''' </summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.RenderBeginTag(HtmlTextWriterTag.Table)
            For Each item As GridItem In Items()
                If item.ItemType <> GridItemType.Pager Then
                    For i As Integer = 0 To item.Cells.Count - 1
                        item.Cells(i).Visible = MasterTableView.Columns(i).Visible
                    Next
                End If
                item.RenderControl(writer)
            Next
            writer.RenderEndTag()
        End Sub

    End Class

End Namespace
