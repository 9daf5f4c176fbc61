Imports QUAVIRA.Common.Business.Scheduled_Reports
Imports QUAVIRA.Common.DAL.Silos

Namespace Client_WithAdd.Selector

''' <summary>
''' Holds the controls and filter values for a screen that lists clients in a grid with a search
''' box, and lets the user pick one or start adding one. The constructor builds every control it
''' assigns in one pass, and the grid takes its column set from the shared Grid_Columns structure.
''' Only the three header labels are bound to IFields through Implements clauses; every other
''' property is reachable only through Fields itself.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' After this constructor runs, HeaderPanelUserInfoLabel, Grid_Label, the filter properties and
    ''' HasFiltersChanged still hold their defaults of Nothing or False, because none of them is
    ''' assigned here.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration) 

        ' The title uses a 14-point font in white with a fixed caption; the subtitle below it uses
        ' 12 points in yellow.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        HeaderPanelTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False)
        HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
        HeaderPanelTitleLabel.Caption = "Select / Add Client"

        ' No Caption is set on the subtitle here, so whatever it shows has to be assigned after
        ' construction.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        HeaderPanelSubTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False)
        HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        ' The ampersand marks the access key. Clear uses L because C is already taken by Cancel.
        MainCancelButton.Caption = "&Cancel"
        ' Both footer buttons turn DefaultTabStop off, while the Add Client button further down
        ' leaves that property at the Button class's own default.
        MainCancelButton.DefaultTabStop = False

        MainClearButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        MainClearButton.Caption = "C&lear"
        MainClearButton.DefaultTabStop = False

        ' The label gets a ReadOnly design permission but no SecurityGroup, unlike the text box it
        ' labels.
        SearchTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        SearchTextBox_Label.Caption = "Search:"
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        SearchTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        ' Its Name matches its property name, whereas the Add Client button below is named
        ' "AddClient" rather than after its property Main_AddClientButton.
        SearchTextBox.Name = "SearchTextBox"
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        ' The search box carries both a security group and a ReadOnly design permission, and is
        ' the only filter control built here; the ID and flag filters further down are plain
        ' values with no control.
        SearchTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ' Alt+A is its access key, which does not clash with Cancel's C or Clear's L.
        Main_AddClientButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        Main_AddClientButton.Caption = "&Add Client"
        Main_AddClientButton.Name = "AddClient"
        ' Unlike the search box and the grid columns, this button is tied to the "Clients"
        ' security group rather than "Universal Full Access".
        Main_AddClientButton.ControlPermissions.SecurityGroup = "Clients"

        ' The first six columns are Hidden, so they stay in the grid's data without being shown.
        ' ClientID's field name is also passed to the grid below.
        Grid_Columns.ClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden columns still declare a type: Integer for the ID fields and CheckBox for the
        ' flags, the same types the visible columns of the same kind use.
        Grid_Columns.ClientTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The three hidden flag columns pass Nothing for the header text and the security group,
        ' as every hidden column does.
        Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotAnonymous = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISNOTANONYMOUS, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotWWAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISNOTWWAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ParentClientTypeID is the last hidden column; it and ClientTypeID share their names with
        ' the two nullable ID filters declared further down.
        Grid_Columns.ParentClientTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.PARENTCLIENTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Client name and the separator after it are both pinned left, so they stay in view
        ' together while the other columns scroll sideways.
        Grid_Columns.ClientName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The separator has no silo field behind it, so its name is a literal rather than a
        ' Client_Search field.
        Grid_Columns.PostSeparator5647 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5647", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible data columns pass a header caption as the third argument and "Universal Full
        ' Access" as the fourteenth, where the hidden columns pass Nothing for both. Width is left
        ' as Nothing, as for the other text columns.
        Grid_Columns.ClientTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Client Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines so it fits the fixed width of 60, and the check
        ' box is centred under it.
        Grid_Columns.IsWooCommerce = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISWOOCOMMERCE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, "Web" & vbCrLf & "Client?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same two-line header and width as the web client column, so the two flag columns line
        ' up.
        Grid_Columns.IsWWAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISWWAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, "QUAVIRA" & vbCrLf & "Agencies?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Key contact, email, address and Sage Ref follow one pattern: Text type, a header
        ' caption, no fixed width, left aligned, Editable and not pinned. They therefore scroll
        ' between the left-pinned client name block and the right-pinned Select button.
        Grid_Columns.KeyContactName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.KEYCONTACTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Key Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Only the header caption and the field constant differ from the key contact column above.
        Grid_Columns.KeyContactEmail = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.KEYCONTACTEMAIL, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Key Contact Email", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The field is the short form of the main delivery address, shown under the header
        ' "Address".
        Grid_Columns.MainDeliveryShortAddress = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.MAINDELIVERYSHORTADDRESS, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last column backed by a silo field; the one after it is the Select button.
        Grid_Columns.SageRef = New CloudStreet.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.SAGEREF, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Sage Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned right so the Select button stays visible at any scroll position. It has no silo
        ' field, so its name is a literal.
        Grid_Columns.SelectButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Keep this after the column assignments. The grid is handed the Grid_Columns type, and
        ' that type's shared properties are only filled by the lines above.
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Client_Search.Fields.CLIENTID, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, True, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
    End Sub

#Region "Property Declarations"

#Region "Control Declarations"
#Region "Main Form Declarations"

#Region "Header"
    ''' <summary>
    ''' These three labels are the only members tied to IFields, so code that holds the screen as an
    ''' IFields reference reaches these and nothing else.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Created in the constructor with no caption, so it exists on a new instance but starts blank.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the title and subtitle, this label is not created in the constructor, so it is
    ''' Nothing until it is assigned.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region
#Region "Footer"
    ''' <summary>
    ''' Both footer buttons are created in the constructor, so neither is Nothing on a new instance.
    ''' </summary>
    Public Property MainClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region
#Region "General"
    ''' <summary>
    ''' Starts False and is not changed by the constructor.
    ''' </summary>
    Public Property HasFiltersChanged As Boolean
#End Region
#End Region

#Region "Filter Form Declarations"
#Region "Search Filters"
    ''' <summary>
    ''' Built in the constructor with the caption "Search:" and a ReadOnly design permission.
    ''' </summary>
    Public Property SearchTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Its control Name is "SearchTextBox" and its security group is "Universal Full Access", both
    ''' set in the constructor.
    ''' </summary>
    Public Property SearchTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' These are nullable and start as Nothing, so "no client given" stays distinct from an ID of
    ''' 0.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' A String is already a reference type, so it starts as Nothing without a nullable wrapper;
    ''' the explicit initialiser matches the two Integer? properties beside it.
    ''' </summary>
    Public Property ClientName As String = Nothing
    ''' <summary>
    ''' Starts as Nothing like ClientID, so an order ID of 0 is still told apart from no order at
    ''' all.
    ''' </summary>
    Public Property SalesOrderID As Integer? = Nothing
#End Region

#End Region

#End Region

#Region "Grid Column Declarations"

    ''' <summary>
    ''' These four Boolean filters are False on every new Fields. Their names pair with the columns
    ''' IsActive, IsNotAnonymous, IsNotWWAgency and IsWWAgency; the first three of those are hidden,
    ''' the last is the visible agencies column.
    ''' </summary>
    Public Property Main_IsActiveFilter As Boolean
    Public Property Main_IsNotAnonymousFilter As Boolean
    Public Property Main_IsNotWWAgencyFilter As Boolean
    Public Property Main_IsWWAgencyFilter As Boolean
    ''' <summary>
    ''' The ID filters can hold Nothing, while the Boolean flags above default to False.
    ''' </summary>
    Public Property Main_ClientTypeIDFilter As Integer?
    ''' <summary>
    ''' Pairs by name with the hidden ParentClientTypeID column and, like Main_ClientTypeIDFilter,
    ''' starts as Nothing.
    ''' </summary>
    Public Property Main_ParentClientTypeIDFilter As Integer?
    ''' <summary>
    ''' Its security group is "Clients", the only control here outside "Universal Full Access" apart
    ''' from those that set no group at all.
    ''' </summary>
    Public Property Main_AddClientButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Built last in the constructor with ReadOnly permission and Client_Search.Fields.CLIENTID as
    ''' its third argument, the same field constant the hidden ClientID column uses.
    ''' </summary>
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' Not assigned in the constructor, so it is Nothing on a new instance.
    ''' </summary>
    Public Property Grid_Label As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' All members are Shared, so one set of columns serves every Fields instance. Each new Fields
    ''' replaces them, and any earlier instance then sees the columns made by the latest
    ''' constructor.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' The structure holds sixteen columns: six hidden and ten shown. Four of them have a fixed
        ''' width (separator 5, the two flag columns 60 each, Select 55), which adds up to 180; the
        ''' other twelve pass Nothing and leave their width to the grid.
        ''' </summary>
        Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Stored as a CheckBox column though hidden, so the flag keeps its Boolean column type in
        ''' the grid.
        ''' </summary>
        Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotAnonymous As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotWWAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ParentClientTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Pinned left with the separator after it; it is the first visible column.
        ''' </summary>
        Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Width 5 with no header text; together with ClientName it forms the left-pinned block.
        ''' </summary>
        Public Shared Property PostSeparator5647 As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Not pinned; it shows under the header "Client Type" and scrolls with the other data
        ''' columns.
        ''' </summary>
        Public Shared Property ClientTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Its header renders as "Web" above "Client?", and the check box is centred.
        ''' </summary>
        Public Shared Property IsWooCommerce As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Its header renders as "QUAVIRA" above "Agencies?", at the same width of 60 as the web
        ''' client column.
        ''' </summary>
        Public Shared Property IsWWAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Text column; it shows under the header "Key Contact", with no fixed width.
        ''' </summary>
        Public Shared Property KeyContactName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property KeyContactEmail As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MainDeliveryShortAddress As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The last column here built from a Client_Search field constant.
        ''' </summary>
        Public Shared Property SageRef As CloudStreet.WinForms.Controls.Grids.GridColumn

        'Non Silo Columns
        Public Shared Property SelectButton As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

#End Region

#End Region

End Class

End Namespace
