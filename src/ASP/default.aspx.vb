' Builds the full server-side control tree for an admin page that lists password lists in a paged,
' sortable, filterable Telerik RadGrid, together with a shared/private type switch, export and
' ID-toggle links, and two action combo boxes. FrameworkInitialize drives construction:
' BuildControlTree appends the document skeleton, then BuildHead1 and BuildForm1, which call
' smaller Build helpers whose AddParsedSubObject order is the render order. Grid columns use
' templates that create controls for each row, and those controls get their values in Bind
' DataBinding handlers that read the current row with Eval or DataBinder.Eval. Inline client
' script links to the server controls through exact IDs, menu item texts and combo values, so
' those strings must stay in step. The first instance fills shared string-resource and
' file-dependency fields that every later instance reuses.
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
Partial Public Class admin_passwords_default_aspx
    Inherits admin_sharedpasswords_default

    ''' <summary>
    ''' Shared by all instances of this page type; the first constructor run sets it, so later
    ''' instances skip reading the string resource and building the dependency list again.
    ''' </summary>
    Private Shared initialized As Boolean
    ''' <summary>
    ''' The page's UTF-8 string resource, read once and handed to every instance in
    ''' FrameworkInitialize so that WriteUTF8ResourceString in RenderSkinCodeBlock can copy byte
    ''' ranges from it.
    ''' </summary>
    Private Shared stringResource As Object
    ''' <summary>
    ''' Wrapped form of the markup and code-behind paths, registered on every instance in
    ''' FrameworkInitialize so that both files are tracked as dependencies of the page.
    ''' </summary>
    Private Shared fileDependencies As Object

    ''' <summary>
    ''' Runs once for each page instance; the block inside the If does the one-time shared setup
    ''' only while initialized is still False.
    ''' </summary>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/admin/passwords/default.aspx"
        If Not initialized Then
            stringResource = Me.ReadStringResource()
            ' A bound of 1 gives two slots, index 0 and 1, one for each of the two paths below.
            Dim dependencies(1) As String
            dependencies(0) = "~/admin/passwords/default.aspx"
            dependencies(1) = "~/admin/passwords/default.aspx.vb"
            fileDependencies = GetWrappedFileDependencies(dependencies)
            initialized = True
        End If
        ' ScriptTimeout is measured in seconds. It sits outside the one-time block, so every
        ' instance raises the limit for its own request.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False turns off name-based wiring of page events. Handlers must then be attached
    ''' explicitly with AddHandler, as BuildActionsMenu and the template builders do.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Supplies the whitespace placed around controls inside grid templates; setting
    ''' TemplateControl ties the literal to this page, as the other template controls are tied.
    ''' </summary>
    Private Function BuildTemplateLiteral(text As String) As LiteralControl
        Dim lit As New LiteralControl(text)
        lit.TemplateControl = Me
        Return lit
    End Function

    ''' <summary>
    ''' The "~" in href is resolved to an application-relative URL when the link renders; rel and
    ''' type are written as plain attributes through IAttributeAccessor.
    ''' </summary>
    Private Function BuildStyleSheetLink(href As String) As HtmlLink
        Dim link As New HtmlLink()
        link.Href = href
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    ''' <summary>
    ''' Keeps the literal in litHead so page code can inject extra head markup; it renders after the
    ''' title and before the two code blocks.
    ''' </summary>
    Private Function BuildLitHead() As Literal
        Dim lit As New Literal()
        litHead = lit
        lit.ID = "litHead"
        Return lit
    End Function

    ''' <summary>
    ''' The block has no child controls; all of its output comes from RenderSkinCodeBlock through
    ''' the render delegate.
    ''' </summary>
    Private Function BuildSkinCodeBlock() As RadCodeBlock
        Dim codeBlock As New RadCodeBlock()
        codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderSkinCodeBlock))
        Return codeBlock
    End Function

    ''' <summary>
    ''' Writes two consecutive byte ranges of the string resource, offset 0 for 349 bytes and then
    ''' offset 349 for 440 bytes (ending at byte 789), with the sprite URL written between them so
    ''' the URL lands at that point in the emitted markup. Changing either offset or size shifts or
    ''' cuts the surrounding markup.
    ''' </summary>
    Private Sub RenderSkinCodeBlock(writer As HtmlTextWriter, container As Control)
        Me.WriteUTF8ResourceString(writer, 0, 349, True)
        ' The URL points at an image embedded in the RadGrid assembly and is resolved for this
        ' page at render time rather than hard-coded.
        writer.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
        Me.WriteUTF8ResourceString(writer, 349, 440, True)
    End Sub

    ''' <summary>
    ''' These client functions are called by name from RadAjaxManager1 (onRequestStart), the row
    ''' action menu (onGridMenuClicked), the grid actions combo (GridActionsIndexChanging), the
    ''' export link (ShowReportLoading) and the list link (NavFromAdminWarning), so renaming any of
    ''' them breaks that link.
    ''' </summary>
    Private Function BuildRadCodeBlock1() As RadCodeBlock
        Dim codeBlock As New RadCodeBlock()
        RadCodeBlock1 = codeBlock
        codeBlock.ID = "RadCodeBlock1"
        Dim parser As IParserAccessor = codeBlock
        ' onGridMenuClicked compares item texts with the texts given in BuildActionsMenu, so they
        ' must match exactly. "RootMenu" is the root item's Value and is used to close the menu
        ' when a confirm is declined. The script also expects each item value to hold fields
        ' separated by ¿ and reads the list name from index 1.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "<script type=""text/javascript"" language=""javascript"">" & vbCrLf &
            "    //We have to cancel Ajax if the user clicks on the ExportButton, due to the error below (remember to include the ClientEvents for RadAjaxManager, and the AjaxUpdateControl as well):" & vbCrLf &
            "    //Sys.WebForms.PageRequestManagerParserErrorException: The message received from the server could not be parsed. Common causes for this error are when the response is modified by calls to Response.Write(), response filters, HttpModules, or server trace is enabled." & vbCrLf &
            "    function onRequestStart(sender, args) {" & vbCrLf &
            "        if (args.get_eventTarget().indexOf(""ExportButton"") >= 0) {" & vbCrLf &
            "            args.set_enableAjax(false);" & vbCrLf &
            "        }" & vbCrLf &
            vbCrLf &
            "        if (args.get_eventTarget().indexOf(""ExportAllButton"") >= 0) {" & vbCrLf &
            "            args.set_enableAjax(false);" & vbCrLf &
            "        }" & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function ShowReportLoading() {" & vbCrLf &
            "        var URL = '';" & vbCrLf &
            vbCrLf &
            "        URL = '/reportloading.aspx';" & vbCrLf &
            "        top.openMyRadWindow(URL, '320', '190');" & vbCrLf &
            "        return true;" & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function onGridMenuClicked(sender, eventArgs) {" & vbCrLf &
            "        var item = eventArgs.get_item();" & vbCrLf &
            vbCrLf &
            "        // ¿ is used so we can extract multiple values" & vbCrLf &
            "        // Arg(0) = PasswordListID " & vbCrLf &
            "        // Arg(1) = PasswordList" & vbCrLf &
            "        // Arg(4) = TimeBasedAccessRequired" & vbCrLf &
            "        " & vbCrLf &
            "        var commandArgs = item.get_value().split(""¿""); " & vbCrLf &
            vbCrLf &
            "        if (item.get_text() == 'View Password List Permissions') {" & vbCrLf &
            "            var strURL = '/help/navfromadmin2.aspx';" & vbCrLf &
            "            top.openMyRadWindow(strURL, 615, 300);" & vbCrLf &
            "        }" & vbCrLf &
            vbCrLf &
            "        if (item.get_text() == 'Bulk Permissions for Individual Passwords') {" & vbCrLf &
            "            var strURL = '/help/navfromadmin2.aspx';" & vbCrLf &
            "            top.openMyRadWindow(strURL, 615, 300);" & vbCrLf &
            "        }" & vbCrLf &
            vbCrLf &
            "        if (item.get_text() == 'Convert to Private Password List') {" & vbCrLf &
            "            var alertMessage = ""Prior to converting '"" + commandArgs[1] + ""' to a Private Password List, please ensure the only permissions applied to the Password List are for the intended user (no other users or Security Groups, including your own account if applicable). Please confirm this is the case before proceeding? "";" & vbCrLf &
            "            var proceed = confirm(alertMessage);" & vbCrLf &
            "            if (!proceed) {" & vbCrLf &
            "                eventArgs.set_cancel(true);" & vbCrLf &
            "                sender.findItemByValue(""RootMenu"").close();" & vbCrLf &
            "            }" & vbCrLf &
            "            else {" & vbCrLf &
            "                var alertMessage = ""Are you sure you wish to convert '"" + commandArgs[1] + ""' to a Private Password List - please confirm one more time?"";" & vbCrLf &
            "                var proceed = confirm(alertMessage);" & vbCrLf &
            "                if (!proceed) {" & vbCrLf &
            "                    eventArgs.set_cancel(true);" & vbCrLf &
            "                    sender.findItemByValue(""RootMenu"").close();" & vbCrLf &
            "                }" & vbCrLf &
            "                else" & vbCrLf &
            "                    displayPopupMessage('Password List Successfully Converted.');" & vbCrLf &
            "            }" & vbCrLf &
            "        }" & vbCrLf &
            vbCrLf &
            "        if (item.get_text() == 'Convert to Shared Password List') {" & vbCrLf &
            "            var alertMessage = ""Are you sure you wish to convert '"" + commandArgs[1] + ""' to a Shared Password List - Auditing data will be added to reflect you have done this?"";" & vbCrLf &
            "            var proceed = confirm(alertMessage);" & vbCrLf &
            "            if (!proceed) {" & vbCrLf &
            "                eventArgs.set_cancel(true);" & vbCrLf &
            "                sender.findItemByValue(""RootMenu"").close();" & vbCrLf &
            "            }" & vbCrLf &
            "            else" & vbCrLf &
            "                displayPopupMessage('Password List Successfully Converted.');" & vbCrLf &
            "        }        " & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function GridActionsIndexChanging(sender, eventArgs) {" & vbCrLf &
            "        var numberRecords = eventArgs.get_item().get_value()" & vbCrLf &
            vbCrLf &
            "        if (numberRecords == '0') {" & vbCrLf &
            "            var alertMessage = ""Are you sure you want to display All Records - this could cause slow page loading times depending on how many records there are to display?"";" & vbCrLf &
            "            var proceed = confirm(alertMessage);" & vbCrLf &
            "            if (!proceed)" & vbCrLf &
            "                eventArgs.set_cancel(true);" & vbCrLf &
            "        }" & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function NavFromAdminWarning() {" & vbCrLf &
            "        var strURL = '/help/navfromadmin.aspx';" & vbCrLf &
            "        top.openMyRadWindow(strURL, 615, 300);" & vbCrLf &
            "    }" & vbCrLf &
            "</script>" & vbCrLf))
        Return codeBlock
    End Function

    ''' <summary>
    ''' Child order is the head's render order: two stylesheets, the jQuery and site script files,
    ''' an empty title, litHead, then the two code blocks, so the inline functions are defined after
    ''' the libraries load.
    ''' </summary>
    Private Function BuildHead1() As HtmlHead
        Dim head As New HtmlHead("head")
        Head1 = head
        head.ID = "Head1"
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(BuildStyleSheetLink("~/App_Themes/stylesheet-8000.css"))
        parser.AddParsedSubObject(BuildStyleSheetLink("~/App_Themes/Menu.Metro.css"))
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/jquery-3.4.1.min.js""></script>" & vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/cs_library-8806.min.js""></script>" & vbCrLf))
        ' The title starts empty, leaving its text to be set at runtime.
        parser.AddParsedSubObject(New HtmlTitle())
        parser.AddParsedSubObject(BuildLitHead())
        parser.AddParsedSubObject(BuildSkinCodeBlock())
        parser.AddParsedSubObject(BuildRadCodeBlock1())
        Return head
    End Function

    ''' <summary>
    ''' AsyncPostBackTimeout is in seconds; 3600 lets a partial postback run for up to an hour
    ''' before the client stops waiting.
    ''' </summary>
    Private Function BuildRadScriptManager1() As RadScriptManager
        Dim manager As New RadScriptManager()
        RadScriptManager1 = manager
        manager.ID = "RadScriptManager1"
        manager.AsyncPostBackTimeout = 3600
        Return manager
    End Function

    ''' <summary>
    ''' Each setting makes a postback raised by ajaxControlId refresh updatedControlId through Ajax.
    ''' Each call adds exactly one updated control.
    ''' </summary>
    Private Function BuildAjaxSetting(ajaxControlId As String, updatedControlId As String) As AjaxSetting
        Dim setting As New AjaxSetting()
        setting.AjaxControlID = ajaxControlId
        Dim updated As New AjaxUpdatedControl()
        updated.ControlID = updatedControlId
        setting.UpdatedControls.Add(updated)
        Return setting
    End Function

    ''' <summary>
    ''' Two settings are added: the grid refreshes itself on its own postbacks, and ExportButton
    ''' also targets the grid. onRequestStart then turns Ajax off for any event target containing
    ''' "ExportButton", so the export response arrives as a full, non-partial response.
    ''' </summary>
    Private Function BuildRadAjaxManager1() As RadAjaxManager
        Dim manager As New RadAjaxManager()
        RadAjaxManager1 = manager
        manager.ApplyStyleSheetSkin(Me)
        manager.ID = "RadAjaxManager1"
        ' Set as a raw attribute rather than through a typed property; the typed asynchronous
        ' timeout is the one on RadScriptManager1.
        CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
        manager.ClientEvents.OnRequestStart = "onRequestStart"
        manager.AjaxSettings.Add(BuildAjaxSetting("RadGrid1", "RadGrid1"))
        manager.AjaxSettings.Add(BuildAjaxSetting("ExportButton", "RadGrid1"))
        Return manager
    End Function

    ''' <summary>
    ''' Heading icon; Baseline alignment keeps it level with the "Password Lists" title text that
    ''' follows it.
    ''' </summary>
    Private Function BuildImage2() As WebControls.Image
        Dim img As New WebControls.Image()
        Image2 = img
        img.ApplyStyleSheetSkin(Me)
        img.ID = "Image2"
        img.ImageUrl = "~/images/black-password-lists-16.png"
        img.ImageAlign = WebControls.ImageAlign.Baseline
        Return img
    End Function

    ''' <summary>
    ''' Shared is pre-selected, so the first load shows shared lists. AutoPostBack posts every
    ''' change of selection, letting the server reload the grid for the chosen type.
    ''' </summary>
    Private Function BuildPasswordListType() As RadioButtonList
        Dim typeList As New RadioButtonList()
        PasswordListType = typeList
        typeList.ApplyStyleSheetSkin(Me)
        typeList.ID = "PasswordListType"
        typeList.RepeatDirection = WebControls.RepeatDirection.Horizontal
        typeList.AutoPostBack = True

        Dim sharedItem As New WebControls.ListItem()
        sharedItem.Value = "Shared"
        sharedItem.Selected = True
        sharedItem.Text = "Shared Password Lists"
        typeList.Items.Add(sharedItem)

        Dim privateItem As New WebControls.ListItem()
        privateItem.Value = "Private"
        privateItem.Text = "Private Password Lists"
        typeList.Items.Add(privateItem)

        Return typeList
    End Function

    ''' <summary>
    ''' Common styling for every row action; only the text and the icon differ. Because
    ''' onGridMenuClicked matches on text, the text also serves as the item's identifier on the
    ''' client.
    ''' </summary>
    Private Function BuildActionMenuItem(text As String, imageUrl As String) As RadMenuItem
        Dim item As New RadMenuItem()
        item.ApplyStyleSheetSkin(Me)
        item.FocusedCssClass = "BaseColor"
        item.Text = text
        item.ImageUrl = imageUrl
        CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
        Return item
    End Function

    ''' <summary>
    ''' Called once for each grid row from the Actions template, so every row has its own menu: a
    ''' single clickable root icon holding six actions.
    ''' </summary>
    Private Function BuildActionsMenu() As RadMenu
        Dim menu As New RadMenu()
        menu.TemplateControl = Me
        menu.ApplyStyleSheetSkin(Me)
        menu.ID = "RadMenu1"
        menu.Skin = "Metro"
        CType(menu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
        ' onGridMenuClicked can cancel a click on the client with set_cancel, and a cancelled
        ' click produces no server ItemClick.
        menu.OnClientItemClicking = "onGridMenuClicked"
        menu.BorderColor = System.Drawing.Color.Transparent
        menu.BackColor = System.Drawing.Color.Transparent
        menu.ForeColor = System.Drawing.Color.Transparent
        ' ClickToOpen makes the menu open only on click, and the 1 ms animations make it expand
        ' and collapse almost at once.
        menu.ClickToOpen = True
        menu.ExpandAnimation.Duration = 1
        menu.CollapseAnimation.Duration = 1

        Dim rootItem As New RadMenuItem()
        rootItem.ApplyStyleSheetSkin(Me)
        rootItem.GroupSettings.OffsetY = 2
        rootItem.GroupSettings.OffsetX = 1
        ' The root item does not post back, so clicking the icon only expands the list; the child
        ' items carry the actions.
        rootItem.PostBack = False
        CType(rootItem, IAttributeAccessor).SetAttribute("style", "height:18px; margin-top: -2px; cursor: pointer;")
        rootItem.ImageUrl = "~/images/action3.png"
        rootItem.HoveredImageUrl = "~/images/action3_hover.png"
        rootItem.ExpandedImageUrl = "~/images/action3_expanded.png"
        ' findItemByValue in onGridMenuClicked looks up this value to close the menu after the
        ' user declines a confirm.
        rootItem.Value = "RootMenu"
        rootItem.Items.Add(BuildActionMenuItem("Bulk Permissions for Individual Passwords", "~/images/black-bulk-permissions-16.png"))
        rootItem.Items.Add(BuildActionMenuItem("Convert to Private Password List", "~/images/black-upgrade-16.png"))
        rootItem.Items.Add(BuildActionMenuItem("Convert to Shared Password List", "~/images/black-upgrade-16.png"))
        rootItem.Items.Add(BuildActionMenuItem("Delete Password List", "~/images/black-delete-16.png"))
        rootItem.Items.Add(BuildActionMenuItem("Edit Password List Properties", "~/images/black-system-settings-16.png"))
        rootItem.Items.Add(BuildActionMenuItem("View Password List Permissions", "~/images/black-user-accounts-16.png"))
        menu.Items.Add(rootItem)

        ' Needed because SupportAutoEvents is False; the menu of every row is wired to the same
        ' RadMenu1_ItemClick handler.
        AddHandler menu.ItemClick, AddressOf RadMenu1_ItemClick
        Return menu
    End Function

    ''' <summary>
    ''' The template builder calls this once for each row; the two literals only add whitespace
    ''' around the menu.
    ''' </summary>
    Private Sub BuildActionsTemplate(container As Control)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "        "))
        parser.AddParsedSubObject(BuildActionsMenu())
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "                    "))
    End Sub

    ''' <summary>
    ''' The builder calls BuildActionsTemplate for every data row, so no menu instances are shared
    ''' between rows. Filtering is off because the column has no data field to filter on.
    ''' </summary>
    Private Function BuildActionsColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildActionsTemplate), Nothing)
        column.UniqueName = "ActionsColumn"
        column.HeaderText = "Actions"
        column.AllowFiltering = False
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
        column.ItemStyle.Width = New Unit(60, UnitType.Pixel)
        Return column
    End Function

    ''' <summary>
    ''' DataBoundLiteralControl(1, 1) has one static slot and one bound slot; only the bound slot is
    ''' ever filled, so the cell shows just the ID.
    ''' </summary>
    Private Sub BuildPasswordListIdTemplate(container As Control)
        Dim lit As New DataBoundLiteralControl(1, 1)
        lit.TemplateControl = Me
        AddHandler lit.DataBinding, AddressOf BindPasswordListIdLiteral
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(lit)
    End Sub

    ''' <summary>
    ''' Eval reads PasswordListID from the row being bound; Convert.ToString with CurrentCulture
    ''' formats the number in the culture of the request.
    ''' </summary>
    Public Sub BindPasswordListIdLiteral(sender As Object, e As EventArgs)
        Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        lit.SetDataBoundString(0, Convert.ToString(Eval("PasswordListID"), CultureInfo.CurrentCulture))
    End Sub

    ''' <summary>
    ''' Hidden when the grid is first built (Visible is False). The Integer DataType makes sorting
    ''' and filtering treat IDs as numbers, so 9 sorts before 10.
    ''' </summary>
    Private Function BuildPasswordListIdColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPasswordListIdTemplate), Nothing)
        column.DataField = "PasswordListID"
        column.UniqueName = "PasswordListID"
        column.SortExpression = "PasswordListID"
        column.HeaderText = "PasswordListID"
        column.DataType = GetType(Integer)
        column.HeaderStyle.Width = New Unit(50, UnitType.Pixel)
        column.ItemStyle.Width = New Unit(50, UnitType.Pixel)
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.HeaderStyle.ForeColor = System.Drawing.Color.FromArgb(255, 51, 51)
        column.ItemStyle.ForeColor = System.Drawing.Color.FromArgb(255, 51, 51)
        column.Visible = False
        Return column
    End Function

    ''' <summary>
    ''' Small icon at the start of the list cell; BindPasswordListImage picks its URL when the row
    ''' binds.
    ''' </summary>
    Private Function BuildPasswordListImage() As WebControls.Image
        Dim img As New WebControls.Image()
        img.TemplateControl = Me
        img.ApplyStyleSheetSkin(Me)
        img.ID = "PasswordListImage"
        img.BorderWidth = New Unit(0, UnitType.Pixel)
        CType(img, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
        AddHandler img.DataBinding, AddressOf BindPasswordListImage
        Return img
    End Function

    ''' <summary>
    ''' Chooses between a per-list lookup image and a default key bullet for the row being bound.
    ''' </summary>
    Public Sub BindPasswordListImage(sender As Object, e As EventArgs)
        Dim img As WebControls.Image = CType(sender, WebControls.Image)
        Dim container As GridItem = CType(img.BindingContainer, GridItem)
        ' Example: an ImageFileName of "lock.png" gives "~/images/lookupimages/lock.png", while an
        ' empty value, or DBNull, whose ToString is "", gives "~/images/bullet_key.png". The
        ' encoded name is only tested for emptiness; the raw name goes into the URL.
        img.ImageUrl = Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "ImageFileName").ToString()) <> "", "~/images/lookupimages/" & DataBinder.Eval(container.DataItem, "ImageFileName").ToString(), "~/images/bullet_key.png"), CultureInfo.CurrentCulture)
    End Sub

    ''' <summary>
    ''' The link text is the row's CombinedTreePath, supplied by a bound child literal, and its
    ''' CommandArgument is set by BindPasswordListLink. A click first runs NavFromAdminWarning on
    ''' the client, then posts back with CommandName "ViewPasswords", which bubbles up to the grid.
    ''' </summary>
    Private Function BuildPasswordListLink() As LinkButton
        Dim button As New LinkButton()
        button.TemplateControl = Me
        button.ApplyStyleSheetSkin(Me)
        button.ID = "LinkButton1"
        button.CssClass = "GridHyperlink"
        button.OnClientClick = "NavFromAdminWarning();"
        button.CommandName = "ViewPasswords"
        Dim lit As New DataBoundLiteralControl(1, 1)
        AddHandler lit.DataBinding, AddressOf BindCombinedTreePathLiteral
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(lit)
        AddHandler button.DataBinding, AddressOf BindPasswordListLink
        Return button
    End Function

    ''' <summary>
    ''' Encoding makes markup characters show as text; for example, a path "A &amp; B" is written as
    ''' "A &amp;amp; B".
    ''' </summary>
    Public Sub BindCombinedTreePathLiteral(sender As Object, e As EventArgs)
        Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("CombinedTreePath").ToString()))
    End Sub

    Public Sub BindPasswordListLink(sender As Object, e As EventArgs)
        Dim button As LinkButton = CType(sender, LinkButton)
        ' The argument has the form "ID¿encoded name", so the command handler can split it on ¿.
        ' For example, ID 42 with name "A&B" gives "42¿A&amp;B".
        button.CommandArgument = String.Format("{0}¿{1}", Eval("PasswordListID"), HttpUtility.HtmlEncode(Eval("PasswordList").ToString()))
    End Sub

    ''' <summary>
    ''' Notes icon for rows that have a Guide. BuildNotesToolTip points its tooltip at this ID, so
    ''' renaming one means renaming the other.
    ''' </summary>
    Private Function BuildNotesImage() As WebControls.Image
        Dim img As New WebControls.Image()
        img.TemplateControl = Me
        img.ApplyStyleSheetSkin(Me)
        img.ID = "NotesImage"
        img.BorderWidth = New Unit(0, UnitType.Pixel)
        CType(img, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
        AddHandler img.DataBinding, AddressOf BindNotesImage
        Return img
    End Function

    ''' <summary>
    ''' Gives a non-empty Guide the alert icon and shows it; an empty Guide gets a spacer and is
    ''' hidden. For example, Guide "Rotate monthly" shows the icon, and Guide "" hides it.
    ''' </summary>
    Public Sub BindNotesImage(sender As Object, e As EventArgs)
        Dim img As WebControls.Image = CType(sender, WebControls.Image)
        Dim container As GridItem = CType(img.BindingContainer, GridItem)
        img.ImageUrl = Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Guide").ToString()) Is DBNull.Value Or HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Guide").ToString()) = "", "~/images/spacer.gif", "~/images/black-alert-16.png"), CultureInfo.CurrentCulture)
        img.Visible = CBool(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Guide").ToString()) Is DBNull.Value Or HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Guide").ToString()) = "", "false", "true"))
    End Sub

    ''' <summary>
    ''' The tooltip opens under the notes icon and closes by itself after AutoCloseDelay, 60000 ms
    ''' or 60 seconds. Its text is the row's Guide, filled in by BindGuideLiteral.
    ''' </summary>
    Private Function BuildNotesToolTip() As RadToolTip
        Dim tooltip As New RadToolTip()
        tooltip.TemplateControl = Me
        tooltip.ApplyStyleSheetSkin(Me)
        tooltip.ID = "RadToolTip1"
        tooltip.TargetControlID = "NotesImage"
        tooltip.RelativeTo = ToolTipRelativeDisplay.Element
        tooltip.Position = ToolTipPosition.BottomCenter
        tooltip.Skin = "Silk"
        tooltip.AutoCloseDelay = 60000
        ' With two static slots and one bound slot, the output is static 0, then the bound value,
        ' then static 1, so the guide text is wrapped in the two whitespace strings.
        Dim lit As New DataBoundLiteralControl(2, 1)
        lit.SetStaticString(0, vbCrLf & "             ")
        lit.SetStaticString(1, vbCrLf & "             ")
        AddHandler lit.DataBinding, AddressOf BindGuideLiteral
        Dim parser As IParserAccessor = tooltip
        parser.AddParsedSubObject(lit)
        Return tooltip
    End Function

    ''' <summary>
    ''' The Guide is HTML-encoded before it goes into the tooltip, so any markup in it shows as
    ''' text.
    ''' </summary>
    Public Sub BindGuideLiteral(sender As Object, e As EventArgs)
        Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("Guide")))
    End Sub

    ''' <summary>
    ''' Sets the cell's layout from left to right: list icon, link, notes icon, then the notes
    ''' tooltip.
    ''' </summary>
    Private Sub BuildPasswordListTemplate(container As Control)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "            "))
        parser.AddParsedSubObject(BuildPasswordListImage())
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "            "))
        parser.AddParsedSubObject(BuildPasswordListLink())
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "            "))
        parser.AddParsedSubObject(BuildNotesImage())
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "             "))
        parser.AddParsedSubObject(BuildNotesToolTip())
        parser.AddParsedSubObject(BuildTemplateLiteral(vbCrLf & "            "))
    End Sub

    ''' <summary>
    ''' DataField is CombinedTreePath but SortExpression is PasswordList, so the Contains filter
    ''' matches against the full tree path while sorting follows the list name. AutoPostBackOnFilter
    ''' posts as soon as the filter text changes.
    ''' </summary>
    Private Function BuildPasswordListColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPasswordListTemplate), Nothing)
        column.UniqueName = "PasswordList"
        column.DataField = "CombinedTreePath"
        column.SortExpression = "PasswordList"
        column.HeaderText = "Password List"
        column.FilterControlWidth = New Unit(300, UnitType.Pixel)
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
        column.AutoPostBackOnFilter = True
        column.CurrentFilterFunction = GridKnownFunction.Contains
        Return column
    End Function

    ''' <summary>
    ''' Same one-bound-slot pattern as the ID column, filled by BindDescriptionLiteral.
    ''' </summary>
    Private Sub BuildDescriptionTemplate(container As Control)
        Dim lit As New DataBoundLiteralControl(1, 1)
        lit.TemplateControl = Me
        AddHandler lit.DataBinding, AddressOf BindDescriptionLiteral
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(lit)
    End Sub

    ''' <summary>
    ''' The description is HTML-encoded so that any markup in it renders as text.
    ''' </summary>
    Public Sub BindDescriptionLiteral(sender As Object, e As EventArgs)
        Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("Description")))
    End Sub

    ''' <summary>
    ''' A text column with a 200 px Contains filter that posts back when its text changes.
    ''' </summary>
    Private Function BuildDescriptionColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildDescriptionTemplate), Nothing)
        column.DataField = "Description"
        column.UniqueName = "Description"
        column.SortExpression = "Description"
        column.HeaderText = "Description"
        column.FilterControlWidth = New Unit(200, UnitType.Pixel)
        column.DataType = GetType(String)
        column.AutoPostBackOnFilter = True
        column.CurrentFilterFunction = GridKnownFunction.Contains
        Return column
    End Function

    Private Sub BuildSiteLocationTemplate(container As Control)
        Dim lit As New DataBoundLiteralControl(1, 1)
        lit.TemplateControl = Me
        AddHandler lit.DataBinding, AddressOf BindSiteLocationLiteral
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(lit)
    End Sub

    ''' <summary>
    ''' The site location is HTML-encoded in the same way before it is shown.
    ''' </summary>
    Public Sub BindSiteLocationLiteral(sender As Object, e As EventArgs)
        Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("SiteLocation")))
    End Sub

    ''' <summary>
    ''' Filters with Contains on SiteLocation and posts back as the filter changes.
    ''' </summary>
    Private Function BuildSiteLocationColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildSiteLocationTemplate), Nothing)
        column.DataField = "SiteLocation"
        column.UniqueName = "SiteLocation"
        column.SortExpression = "SiteLocation"
        column.HeaderText = "Site Location"
        column.DataType = GetType(String)
        column.AutoPostBackOnFilter = True
        column.CurrentFilterFunction = GridKnownFunction.Contains
        Return column
    End Function

    Private Sub BuildTotalPasswordsTemplate(container As Control)
        Dim lit As New DataBoundLiteralControl(1, 1)
        lit.TemplateControl = Me
        AddHandler lit.DataBinding, AddressOf BindTotalPasswordsLiteral
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(lit)
    End Sub

    ''' <summary>
    ''' The count is passed through HtmlEncode like the text columns.
    ''' </summary>
    Public Sub BindTotalPasswordsLiteral(sender As Object, e As EventArgs)
        Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Eval("TotalPasswords")))
    End Sub

    ''' <summary>
    ''' The Integer DataType makes sorting numeric, so a list with 100 passwords sorts after one
    ''' with 20.
    ''' </summary>
    Private Function BuildTotalPasswordsColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildTotalPasswordsTemplate), Nothing)
        column.DataField = "TotalPasswords"
        column.UniqueName = "TotalPasswords"
        column.SortExpression = "TotalPasswords"
        column.HeaderText = "Passwords"
        column.DataType = GetType(Integer)
        column.AllowFiltering = True
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        Return column
    End Function

    ''' <summary>
    ''' Shared builder for the three flag columns; the handler passed in decides, for each row,
    ''' between a tick image and a blank spacer.
    ''' </summary>
    Private Function BuildFlagImage(id As String, handler As EventHandler) As WebControls.Image
        Dim img As New WebControls.Image()
        img.TemplateControl = Me
        img.ApplyStyleSheetSkin(Me)
        img.ID = id
        img.BorderWidth = New Unit(0, UnitType.Pixel)
        CType(img, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
        AddHandler img.DataBinding, handler
        Return img
    End Function

    Private Sub BuildAllowExportTemplate(container As Control)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(BuildFlagImage("AllowExportImage", AddressOf BindAllowExportImage))
    End Sub

    ''' <summary>
    ''' AllowExport is compared as text with "False", and the tick marks lists where export is
    ''' denied, which matches the "Deny Export" header.
    ''' </summary>
    Public Sub BindAllowExportImage(sender As Object, e As EventArgs)
        Dim img As WebControls.Image = CType(sender, WebControls.Image)
        Dim container As GridItem = CType(img.BindingContainer, GridItem)
        ' Example: AllowExport False gives "/images/yes.png" with the deny message as alt text;
        ' True gives "~/images/spacer.gif" and empty alt text.
        img.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "AllowExport") = "False", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        img.AlternateText = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "AllowExport") = "False", "List Administrators have chosen to deny exporting of this Password List", ""), CultureInfo.CurrentCulture)
    End Sub

    Private Function BuildAllowExportColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildAllowExportTemplate), Nothing)
        column.DataField = "AllowExport"
        column.UniqueName = "AllowExport"
        column.SortExpression = "AllowExport"
        column.HeaderText = "Deny Export"
        column.DataType = GetType(String)
        column.AllowFiltering = False
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.HeaderStyle.Width = New Unit(90, UnitType.Pixel)
        Return column
    End Function

    Private Sub BuildTimeBasedAccessTemplate(container As Control)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(BuildFlagImage("TimeBasedAccessRequiredImage", AddressOf BindTimeBasedAccessImage))
    End Sub

    ''' <summary>
    ''' A tick appears only when TimeBasedAccessRequired compares equal to "True"; any other value
    ''' gives the spacer and an empty alt text.
    ''' </summary>
    Public Sub BindTimeBasedAccessImage(sender As Object, e As EventArgs)
        Dim img As WebControls.Image = CType(sender, WebControls.Image)
        Dim container As GridItem = CType(img.BindingContainer, GridItem)
        img.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "TimeBasedAccessRequired") = "True", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        img.AlternateText = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "TimeBasedAccessRequired") = "True", "Time Based Access is mandatory for this Password List", ""), CultureInfo.CurrentCulture)
    End Sub

    Private Function BuildTimeBasedAccessColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildTimeBasedAccessTemplate), Nothing)
        column.DataField = "TimeBasedAccessRequired"
        column.UniqueName = "TimeBasedAccessRequired"
        column.SortExpression = "TimeBasedAccessRequired"
        column.HeaderText = "Time Based Access"
        column.DataType = GetType(String)
        column.AllowFiltering = False
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.HeaderStyle.Width = New Unit(120, UnitType.Pixel)
        Return column
    End Function

    Private Sub BuildProvideAccessReasonTemplate(container As Control)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(BuildFlagImage("ProvideAccessReason", AddressOf BindProvideAccessReasonImage))
    End Sub

    ''' <summary>
    ''' A tick appears only when ProvideAccessReason compares equal to "True"; otherwise the cell
    ''' shows the spacer.
    ''' </summary>
    Public Sub BindProvideAccessReasonImage(sender As Object, e As EventArgs)
        Dim img As WebControls.Image = CType(sender, WebControls.Image)
        Dim container As GridItem = CType(img.BindingContainer, GridItem)
        img.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "ProvideAccessReason") = "True", "/images/yes.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        img.AlternateText = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "ProvideAccessReason") = "True", "User must specify a reason why the need to add/edit/view the Password.", ""), CultureInfo.CurrentCulture)
    End Sub

    Private Function BuildProvideAccessReasonColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildProvideAccessReasonTemplate), Nothing)
        column.DataField = "ProvideAccessReason"
        column.UniqueName = "ProvideAccessReason"
        column.SortExpression = "ProvideAccessReason"
        column.HeaderText = "Provide Access Reason"
        column.DataType = GetType(String)
        column.AllowFiltering = False
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.HeaderStyle.Width = New Unit(130, UnitType.Pixel)
        Return column
    End Function

    ''' <summary>
    ''' Keeps the grid in RadGrid1 so other code can reach it. Starts at 10 rows per page with
    ''' paging, sorting and per-column filtering on, and columns declared by hand rather than
    ''' generated.
    ''' </summary>
    Private Function BuildRadGrid1() As RadGrid
        Dim grid As New RadGrid()
        RadGrid1 = grid
        grid.ApplyStyleSheetSkin(Me)
        grid.ID = "RadGrid1"
        grid.AllowPaging = True
        grid.AllowSorting = True
        grid.Skin = "Metro"
        grid.AutoGenerateColumns = False
        CType(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
        grid.PageSize = 10
        grid.ShowStatusBar = True
        grid.EnableLinqExpressions = False
        grid.AllowFilteringByColumn = True

        Dim tableView As GridTableView = grid.MasterTableView
        ' The six data key values of each row are kept per item on the server, and the same six
        ' are sent to the client rows through ClientDataKeyNames.
        tableView.DataKeyNames = New String() {"PasswordListID", "PasswordList", "TimeBasedAccessRequired", "TreePath", "SiteID", "PasswordStrengthPolicyID"}
        tableView.ClientDataKeyNames = New String() {"PasswordListID", "PasswordList", "TimeBasedAccessRequired", "TreePath", "SiteID", "PasswordStrengthPolicyID"}
        tableView.PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
        ' The order of addition is the default column order: actions, hidden ID, list,
        ' description, site location, passwords, then the three flag columns.
        tableView.Columns.Add(BuildActionsColumn())
        tableView.Columns.Add(BuildPasswordListIdColumn())
        tableView.Columns.Add(BuildPasswordListColumn())
        tableView.Columns.Add(BuildDescriptionColumn())
        tableView.Columns.Add(BuildSiteLocationColumn())
        tableView.Columns.Add(BuildTotalPasswordsColumn())
        tableView.Columns.Add(BuildAllowExportColumn())
        tableView.Columns.Add(BuildTimeBasedAccessColumn())
        tableView.Columns.Add(BuildProvideAccessReasonColumn())

        ' Filtering ignores case, so a filter of "abc" matches "ABC".
        grid.GroupingSettings.CaseSensitive = False

        ' Columns can be dragged into a new order, but because ReorderColumnsOnClient is False the
        ' new order is applied through a postback.
        grid.ClientSettings.AllowColumnsReorder = True
        grid.ClientSettings.ReorderColumnsOnClient = False
        grid.ClientSettings.ColumnsReorderMethod = GridClientSettings.GridColumnsReorderMethod.Reorder
        grid.ClientSettings.EnableRowHoverStyle = True
        ' Rows cannot be selected; each row's action menu is its only interaction besides the list
        ' link.
        grid.ClientSettings.Selecting.AllowRowSelect = False
        grid.ClientSettings.Resizing.AllowResizeToFit = True
        grid.ClientSettings.Resizing.AllowColumnResize = True
        grid.ClientSettings.Resizing.AllowRowResize = False
        grid.ClientSettings.Resizing.ResizeGridOnColumnResize = False
        grid.ClientSettings.Resizing.ClipCellContentOnResize = False
        grid.ClientSettings.Resizing.EnableRealTimeResize = False

        grid.FilterMenu.Skin = "Metro"
        grid.FilterMenu.EnableTheming = True
        grid.FilterMenu.CollapseAnimation.Type = AnimationType.OutQuint
        grid.FilterMenu.CollapseAnimation.Duration = 200

        Return grid
    End Function

    ''' <summary>
    ''' The ID "ExportButton" must stay as it is: RadAjaxManager1's setting and onRequestStart both
    ''' use it. ShowReportLoading returns true, so the postback still goes ahead after the loading
    ''' window opens.
    ''' </summary>
    Private Function BuildExportButton() As LinkButton
        Dim button As New LinkButton()
        ExportButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "ExportButton"
        button.CssClass = "stLink"
        button.CausesValidation = False
        button.ToolTip = "Export basic Password Lists details to a CSV file"
        button.OnClientClick = "return ShowReportLoading();"
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Export Password List Information"))
        Return button
    End Function

    ''' <summary>
    ''' Has no client-side step and simply posts back; its tooltip describes showing or hiding the
    ''' PasswordListID column, which starts hidden.
    ''' </summary>
    Private Function BuildToggleIDsButton() As LinkButton
        Dim button As New LinkButton()
        ToggleIDsButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "ToggleIDsButton"
        button.CssClass = "stLink"
        button.CausesValidation = False
        button.ToolTip = "Show/Hide the PasswordListID values for each of the Lists"
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl("Toggle ID Column Visibility"))
        Return button
    End Function

    ''' <summary>
    ''' Value is what the server reads after the combo's AutoPostBack; Text and ImageUrl are for
    ''' display only.
    ''' </summary>
    Private Function BuildComboItem(text As String, value As String, imageUrl As String) As RadComboBoxItem
        Dim item As New RadComboBoxItem()
        item.ApplyStyleSheetSkin(Me)
        item.Text = text
        item.Value = value
        item.ImageUrl = imageUrl
        Return item
    End Function

    ''' <summary>
    ''' Placeholder entry: italic, with no value and no image, added first so it shows as the
    ''' prompt.
    ''' </summary>
    Private Function BuildComboHeaderItem(text As String) As RadComboBoxItem
        Dim item As New RadComboBoxItem()
        item.ApplyStyleSheetSkin(Me)
        item.Text = text
        item.Font.Italic = True
        Return item
    End Function

    ''' <summary>
    ''' Each pick posts back with its Value, which is one of Permissions, CopyMove, Import, Resets
    ''' or MobileAccess.
    ''' </summary>
    Private Function BuildBulkActionsCombobox() As RadComboBox
        Dim combo As New RadComboBox()
        BulkActionsCombobox = combo
        combo.ApplyStyleSheetSkin(Me)
        combo.ID = "BulkActionsCombobox"
        combo.Skin = "Metro"
        combo.Width = New Unit(230, UnitType.Pixel)
        combo.AutoPostBack = True
        combo.Items.Add(BuildComboHeaderItem("Perform Bulk Processing..."))
        combo.Items.Add(BuildComboItem("Administer Bulk Permissions", "Permissions", "/images/black-bulk-permissions-16.png"))
        combo.Items.Add(BuildComboItem("Bulk Copy/Move Passwords", "CopyMove", "/images/black-password-lists-16.png"))
        combo.Items.Add(BuildComboItem("Bulk Password Import", "Import", "/images/black-import-16.png"))
        combo.Items.Add(BuildComboItem("Bulk Password Resets", "Resets", "/images/black-sync-16.png"))
        combo.Items.Add(BuildComboItem("Mobile Access Bulk Permissions", "MobileAccess", "/images/black-mobile-16.png"))
        Return combo
    End Function

    ''' <summary>
    ''' Values "10" to "50" are page sizes, "0" means all records, and "Save" is separate. Example:
    ''' choosing "Reset to All Records" sends "0", GridActionsIndexChanging asks for confirmation,
    ''' and declining cancels the change so no postback happens.
    ''' </summary>
    Private Function BuildGridActionsComboBox() As RadComboBox
        Dim combo As New RadComboBox()
        GridActionsComboBox = combo
        combo.ApplyStyleSheetSkin(Me)
        combo.ID = "GridActionsComboBox"
        combo.Skin = "Metro"
        combo.Width = New Unit(160, UnitType.Pixel)
        combo.AutoPostBack = True
        combo.OnClientSelectedIndexChanging = "GridActionsIndexChanging"
        combo.Items.Add(BuildComboHeaderItem("Grid Layout Actions..."))
        combo.Items.Add(BuildComboItem("Save Grid Layout", "Save", "/images/black-save-16.png"))
        combo.Items.Add(BuildComboItem("Reset to 10 Records", "10", "/images/black-bars-10-16.png"))
        combo.Items.Add(BuildComboItem("Reset to 20 Records", "20", "/images/black-bars-20-16.png"))
        combo.Items.Add(BuildComboItem("Reset to 30 Records", "30", "/images/black-bars-30-16.png"))
        combo.Items.Add(BuildComboItem("Reset to 40 Records", "40", "/images/black-bars-40-16.png"))
        combo.Items.Add(BuildComboItem("Reset to 50 Records", "50", "/images/black-bars-50-16.png"))
        combo.Items.Add(BuildComboItem("Reset to All Records", "0", "/images/black-bars-all-16.png"))
        Return combo
    End Function

    ''' <summary>
    ''' An inline div keeps the grid actions combo on the same line as the export and bulk controls;
    ''' GridActions lets code reach the whole group.
    ''' </summary>
    Private Function BuildGridActions() As HtmlGenericControl
        Dim actions As New HtmlGenericControl("div")
        GridActions = actions
        actions.ID = "GridActions"
        CType(actions, IAttributeAccessor).SetAttribute("style", "display:inline;")
        Dim parser As IParserAccessor = actions
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(BuildGridActionsComboBox())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return actions
    End Function

    ''' <summary>
    ''' The RadAjaxPanel holds the entire visible content, including the type switch, grid, links
    ''' and combos, and fills its container at 100% width and height.
    ''' </summary>
    Private Function BuildMainPanel() As RadAjaxPanel
        Dim panel As New RadAjaxPanel()
        MainPanel = panel
        panel.ApplyStyleSheetSkin(Me)
        panel.ID = "MainPanel"
        panel.Width = New Unit(100, UnitType.Percentage)
        panel.Height = New Unit(100, UnitType.Percentage)
        panel.CssClass = "mainPanel"
        Dim parser As IParserAccessor = panel
        ' Opens the innerPageContainer and paddingContainer divs, which stay open until the
        ' closing literal after GridActions.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf &
            "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf &
            "         <div class=""title"">"))
        parser.AddParsedSubObject(BuildImage2())
        parser.AddParsedSubObject(New LiteralControl("&nbsp;Password Lists</div> " & vbCrLf &
            "    <div class=""line"" style=""width: 190px;""></div> " & vbCrLf &
            "    Listed below are all the Password Lists within Passwordstate. " & vbCrLf &
            "    <br /><br />" & vbCrLf &
            vbCrLf &
            "    <div style=""float: left; padding-top: 4px;"">" & vbCrLf &
            "     <strong>Show only :</strong>" & vbCrLf &
            "     </div>   " & vbCrLf &
            "         "))
        parser.AddParsedSubObject(BuildPasswordListType())
        parser.AddParsedSubObject(New LiteralControl("                 " & vbCrLf &
            "     <br />" & vbCrLf &
            vbCrLf &
            "    Clicking on a Shared Password List allows you to <strong>Administer Permissions and Edit Password List Details only</strong> - all other functions are disabled. <strong>Passwords</strong> will also be hidden on the screen." & vbCrLf &
            "    <br /><br />" & vbCrLf &
            vbCrLf &
            "     "))
        parser.AddParsedSubObject(BuildRadGrid1())
        ' Opens the row holding the links and combos below the grid.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "    <div style=""margin-top: 8px;"">" & vbCrLf &
            "        "))
        parser.AddParsedSubObject(BuildExportButton())
        parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "        "))
        parser.AddParsedSubObject(BuildToggleIDsButton())
        parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "        "))
        parser.AddParsedSubObject(BuildBulkActionsCombobox())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        parser.AddParsedSubObject(BuildGridActions())
        ' Closes three divs in order: the links row, paddingContainer and innerPageContainer.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "    </div>" & vbCrLf &
            "    </div>" & vbCrLf &
            "            </div>" & vbCrLf &
            "    "))
        Return panel
    End Function

    ''' <summary>
    ''' The script manager is added before the Ajax manager and the panel, because ASP.NET Ajax
    ''' controls need a script manager that appears earlier on the page.
    ''' </summary>
    Private Function BuildForm1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        parser.AddParsedSubObject(BuildRadScriptManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        parser.AddParsedSubObject(BuildRadAjaxManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "    <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf &
            "        "))
        parser.AddParsedSubObject(BuildMainPanel())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            "    </div>" & vbCrLf &
            vbCrLf &
            "    " & vbCrLf &
            "    "))
        Return form
    End Function

    ''' <summary>
    ''' Encrypts view state on every request whatever the controls ask for, and sets the culture
    ''' before any child control is created. The parsed literals and builders then lay out the
    ''' document from doctype to closing html tag.
    ''' </summary>
    Private Sub BuildControlTree(page As admin_passwords_default_aspx)
        page.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
        InitializeCulture()
        Dim parser As IParserAccessor = page
        parser.AddParsedSubObject(New LiteralControl(vbCrLf &
            vbCrLf &
            "<!DOCTYPE html>" & vbCrLf &
            vbCrLf &
            "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        parser.AddParsedSubObject(BuildHead1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(BuildForm1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    ''' <summary>
    ''' The string resource pointer must be set before render, because RenderSkinCodeBlock copies
    ''' bytes from it. Request.ValidateInput marks the form, query string and cookies for validation
    ''' when they are next read.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(stringResource, 0)
        BuildControlTree(Me)
        AddWrappedFileDependencies(fileDependencies)
        Request.ValidateInput()
    End Sub

    ''' <summary>
    ''' Returns a fixed constant that the framework uses as this page type's hash code, for example
    ''' when validating view state.
    ''' </summary>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -1134408985
    End Function

    ''' <summary>
    ''' Hands the whole request to the base page, which in turn calls FrameworkInitialize and runs
    ''' the page lifecycle.
    ''' </summary>
    Public Overrides Sub ProcessRequest(context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
