' Admin page that lists password lists in a grid, with per-row action menus, bulk-action
' navigation, CSV export and saved grid layouts. The grid is filled by NeedDataSource from the
' PasswordListType selection. ItemDataBound writes each row's key values into its menu items, and
' RadMenu1_ItemClick splits them again to fill session values before redirecting. Several pages
' share session state with this one, such as PasswordListID and NavigatedFromAdministration.
' Display choices such as ID column visibility live in session and are applied in PreRender, so
' the handlers only change a flag and call Rebind.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Web.SessionState
Imports Passwordstate

Partial Class admin_sharedpasswords_default
    Inherits Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Runs only on the first request. On postbacks the grid settings and combo box enabled states
    ''' come from view state.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            GridSetting.LoadGridSettings("PasswordsAdmin", Session("ScreenResolution"), RadGrid1)

            ' Redirect with True ends the response, so nothing below runs for users who fail the
            ' role check.
            If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Password Lists") Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            Session("ReturnToAdminArea") = ""

            ' Disabling both combo boxes means their SelectedIndexChanged handlers cannot be
            ' triggered from this page.
            If Session("PassiveNode") = True Then
                GridActionsComboBox.Enabled = False
                BulkActionsCombobox.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The menu item value holds the row's key values joined with "¿" in DataKeyNames order.
    ''' Indexes 0, 4 and 5 are the first, fifth and sixth key names. For example, with a value of
    ''' "12¿a¿b¿c¿3¿7", PasswordListID is "12", SiteID is "3" and the policy ID is "7".
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As RadMenuEventArgs)

        Dim valueArray() As String = e.Item.Value.Split("¿"c)

        ' Clears any earlier password selection so the target pages do not act on a stale
        ' PasswordID.
        Session.Remove("PasswordID")

        ' Cases match the menu item's displayed Text, so renaming an item in the markup needs the
        ' same change here.
        Select Case e.Item.Text

            Case "View Password List Permissions"
                Session("NavigatedFromAdministration") = True  ' Just setting this so we "Cancel" back to the correct page
                Session("PasswordListID") = valueArray(0)
                Session("SiteID") = valueArray(4)
                Response.Redirect("/passwords/shared/viewpasswordlistpermissions.aspx?NavFromActionsMenu=True")

            Case "Bulk Permissions for Individual Passwords"
                Session("NavigatedFromAdministration") = True
                Session("PasswordListID") = valueArray(0)
                Session("SiteID") = valueArray(4)
                Session("PasswordStrengthPolicyID") = valueArray(5)
                Response.Redirect("bulkpermissionspasswords.aspx?NavFromActionsMenu=True")

            Case "Edit Password List Properties"
                Session("ReturnToAdminArea") = True
                Session("NavigatedFromAdministration") = True
                Session("PasswordListID") = valueArray(0)
                Response.Redirect("/passwords/shared/editpasswordlist.aspx")

            Case "Convert to Private Password List"
                ' The conversions stay on this page and rebind so the row shows its new type. CInt
                ' throws if the first key is not numeric.
                PasswordList.ProcessChangingPasswordListToPrivate(CInt(valueArray(0)))
                RadGrid1.Rebind()

            Case "Convert to Shared Password List"
                PasswordList.ProcessChangingPasswordListToShared(CInt(valueArray(0)))
                RadGrid1.Rebind()

            Case "Delete Password List"
                Session("NavigatedFromAdministration") = True
                Session("DeletePL_PasswordListID") = valueArray(0)
                Response.Redirect("/passwords/shared/confirmdeletepasswordlist.aspx")

        End Select

    End Sub

    ''' <summary>
    ''' Strips the href and the client click script, so the link renders grey and cannot post back
    ''' or navigate.
    ''' </summary>
    Public Shared Sub DisableLinkButton(ByVal linkButton As LinkButton)

        linkButton.Attributes.Remove("href")
        linkButton.Attributes.CssStyle(HtmlTextWriterStyle.Cursor) = "default"
        linkButton.Attributes.CssStyle(HtmlTextWriterStyle.Color) = "gray"
        linkButton.CssClass = "stLink_Disabled"

        If linkButton.Enabled Then linkButton.Enabled = False
        If Not linkButton.OnClientClick Is Nothing Then linkButton.OnClientClick = Nothing

    End Sub

    Protected Sub RadGrid1_ItemCommand(source As Object, e As GridCommandEventArgs) Handles RadGrid1.ItemCommand

        If e.CommandName = "ViewPasswords" Then

            ' CommandArgument uses the same "¿" separator as the menu values, and only its first
            ' field is used.
            Dim valueArray() As String = e.CommandArgument.ToString().Split("¿"c)

            Session("NavigatedFromAdministration") = True
            Session("PasswordListID") = valueArray(0)
            ' The list ID is sent in the query string after passing through Crypto.XOREncryption,
            ' while the session also holds the plain value.
            Dim qs As String = Crypto.XOREncryption("9119", valueArray(0))
            Response.Redirect("/passwords/shared/viewpasswords.aspx?SortSeed=" & qs)

        End If

    End Sub

    ''' <summary>
    ''' Fires on first bind and on every Rebind, so changing PasswordListType and rebinding
    ''' re-queries the lists.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        RadGrid1.DataSource = PasswordList.QueryPasswordLists_Admin(PasswordListType.SelectedValue)

    End Sub

    ''' <summary>
    ''' Keeps only the eleven filter functions named below. When an item is removed, RemoveAt shifts
    ''' the next item into index i, so i advances only for kept items. For example, with [NoFilter,
    ''' Between, Contains], Between is removed and Contains, now at index 1, is checked next.
    ''' </summary>
    Private Sub RadGrid1_Init(sender As Object, e As EventArgs) Handles RadGrid1.Init

        Dim filterMenu As GridFilterMenu = RadGrid1.FilterMenu
        Dim i As Int32 = 0
        While i < filterMenu.Items.Count


            If filterMenu.Items(i).Text = "NoFilter" Or
                filterMenu.Items(i).Text = "Contains" Or
                filterMenu.Items(i).Text = "DoesNotContain" Or
                filterMenu.Items(i).Text = "StartsWith" Or
                filterMenu.Items(i).Text = "EndsWith" Or
                filterMenu.Items(i).Text = "EqualTo" Or
                filterMenu.Items(i).Text = "NotEqualTo" Or
                filterMenu.Items(i).Text = "GreaterThan" Or
                filterMenu.Items(i).Text = "LessThan" Or
                filterMenu.Items(i).Text = "GreaterThanOrEqualTo" Or
                filterMenu.Items(i).Text = "LessThanOrEqualTo" Then
                i = i + 1

            Else
                filterMenu.Items.RemoveAt(i)
            End If
        End While

    End Sub

    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim selectedValue As String = GridActionsComboBox.SelectedValue

        ' "0" turns paging off, "Save" stores the current page size unchanged, and any other value
        ' is parsed as a new page size. For example, "50" enables paging, sets PageSize to 50 and
        ' saves 50, while "0" saves 0.
        Select Case selectedValue

            Case "0"
                RadGrid1.AllowPaging = False
            Case "Save"

                selectedValue = CStr(RadGrid1.PageSize)

            Case Else
                RadGrid1.AllowPaging = True
                RadGrid1.PageSize = CInt(selectedValue)

        End Select

        GridSetting.SaveGridSettings("PasswordsAdmin", Session("ScreenResolution"), RadGrid1, CInt(selectedValue))

        ' Going back to page 0 keeps the page index from pointing past the end after the page size
        ' changes.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' Resetting to the placeholder lets the same action be chosen again and still count as a
        ' selection change.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim script As String = "displayPopupMessage('Grid Settings Successfully Saved.');"

        ' Registered as a startup script so the message appears after the postback response loads.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", script, True)

    End Sub

    Protected Sub RadGrid1_PreRender(sender As Object, e As EventArgs) Handles RadGrid1.PreRender

        Dim MasterTable As GridTableView = RadGrid1.MasterTableView

        ' Assumes the grid has a filtering row and that its PasswordList cell's first control is a
        ' TextBox.
        Dim FilterItem As GridFilteringItem = CType(MasterTable.GetItems(GridItemType.FilteringItem)(0), GridFilteringItem)
        Dim Filter As TextBox = TryCast(FilterItem("PasswordList").Controls(0), TextBox)
        Filter.Focus()

        ' Applied on every render, so a flag change only takes effect through the Rebind in
        ' ToggleIDsButton_Click.
        If Session("ShowPasswordListIDs") = True Then
            RadGrid1.MasterTableView.GetColumn("PasswordListID").Visible = True
        Else
            RadGrid1.MasterTableView.GetColumn("PasswordListID").Visible = False
        End If

    End Sub

    Protected Sub ToggleIDsButton_Click(sender As Object, e As EventArgs) Handles ToggleIDsButton.Click


        If Session("ShowPasswordListIDs") = True Then
            Session("ShowPasswordListIDs") = False
            RadGrid1.Rebind()
        Else
            Session("ShowPasswordListIDs") = True
            RadGrid1.Rebind()
        End If

    End Sub

    Protected Sub ExportButton_Click(sender As Object, e As EventArgs) Handles ExportButton.Click

        ' The audit entry is written before the export, using the user's name and ID from session.
        Audit.AddAuditing("Reporting", HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") exported a list of Password Lists and their settings to a CSV file.", 0, 0)
        Dim dt As DataTable = PasswordList.ExportPasswordLists_Admin("")
        ' The CSV is written straight to Response.Output rather than to a file on the server.
        Common.CreateCSVfile(False, dt, "g", "", "", "", "", "", "", "", "", "", "", Response.Output, True, "")

    End Sub

    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound

        ' Each item under the row's actions menu root carries the row's DataKeyNames values, in
        ' their order, joined with "¿". The root item keeps its value "RootMenu".
        If TypeOf e.Item Is GridDataItem Then
            Dim item As GridDataItem = CType(e.Item, GridDataItem)
            ' Convert.ToString turns null key values into empty strings, so every field keeps its
            ' position and the indexes used in RadMenu1_ItemClick still line up.
            Dim keyValues As String = String.Join("¿", RadGrid1.MasterTableView.DataKeyNames.Select(Function(keyName) Convert.ToString(item.GetDataKeyValue(keyName))))
            For Each menuItem As RadMenuItem In CType(item.FindControl("RadMenu1"), RadMenu).Items(0).Items
                menuItem.Value = keyValues
            Next
        End If

    End Sub


    Protected Sub BulkActionsCombobox_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles BulkActionsCombobox.SelectedIndexChanged

        Dim selection As String = BulkActionsCombobox.SelectedValue

        ' Each value maps to a relative page in this folder. Any unmatched value does nothing.
        Select Case selection
            Case "Permissions"
                Response.Redirect("bulkpermissions.aspx")
            Case "CopyMove"
                Response.Redirect("bulkmove.aspx")
            Case "Import"
                Response.Redirect("bulkimport.aspx")
            Case "Resets"
                Response.Redirect("bulkpasswordresets.aspx")
            Case "MobileAccess"
                Response.Redirect("mobileaccess.aspx")
        End Select

    End Sub


    Protected Sub PasswordListType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PasswordListType.SelectedIndexChanged

        ' The new list type may give fewer pages, so paging restarts at the first page before
        ' rebinding.
        RadGrid1.MasterTableView.CurrentPageIndex = 0
        RadGrid1.Rebind()

    End Sub

End Class
