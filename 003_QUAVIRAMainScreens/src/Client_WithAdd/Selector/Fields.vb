Imports QUAVIRA.Common.Business.Scheduled_Reports
Imports QUAVIRA.Common.DAL.Silos

Namespace Client_WithAdd.Selector

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Public Sub New(ByVal configuration As Configuration) 

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()
        HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False)
        HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
        HeaderPanelTitleLabel.Caption = "Select / Add Client"

        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label()
        HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False)
        HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button()
        ' The ampersand marks the access key. Clear uses L because C is already taken by Cancel.
        MainCancelButton.Caption = "&Cancel"
        MainCancelButton.DefaultTabStop = False

        MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button()
        MainClearButton.Caption = "C&lear"
        MainClearButton.DefaultTabStop = False

        SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label()
        SearchTextBox_Label.Caption = "Search:"
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        SearchTextBox.Name = "SearchTextBox"
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        Main_AddClientButton = New RalnoRo.WinForms.Controls.Buttons.Button()
        Main_AddClientButton.Caption = "&Add Client"
        Main_AddClientButton.Name = "AddClient"
        ' Unlike the search box and the grid columns, this button is tied to the "Clients"
        ' security group rather than "Universal Full Access".
        Main_AddClientButton.ControlPermissions.SecurityGroup = "Clients"

        ' The first six columns are Hidden, so they stay in the grid's data without being shown.
        ' ClientID's field name is also passed to the grid below.
        Grid_Columns.ClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotAnonymous = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISNOTANONYMOUS, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotWWAgency = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISNOTWWAGENCY, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ParentClientTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.PARENTCLIENTTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Client name and the separator after it are both pinned left, so they stay in view
        ' together while the other columns scroll sideways.
        Grid_Columns.ClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The separator has no silo field behind it, so its name is a literal rather than a
        ' Client_Search field.
        Grid_Columns.PostSeparator5647 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator5647", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.CLIENTTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines so it fits the fixed width of 60, and the check
        ' box is centred under it.
        Grid_Columns.IsWooCommerce = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISWOOCOMMERCE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Web" & vbCrLf & "Client?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same two-line header and width as the web client column, so the two flag columns line
        ' up.
        Grid_Columns.IsWWAgency = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.ISWWAGENCY, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "QUAVIRA" & vbCrLf & "Agencies?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.KeyContactName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.KEYCONTACTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Key Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.KeyContactEmail = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.KEYCONTACTEMAIL, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Key Contact Email", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MainDeliveryShortAddress = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.MAINDELIVERYSHORTADDRESS, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SageRef = New RalnoRo.WinForms.Controls.Grids.GridColumn(Client_Search.Fields.SAGEREF, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Sage Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned right so the Select button stays visible at any scroll position. It has no silo
        ' field, so its name is a literal.
        Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Keep this after the column assignments. The grid is handed the Grid_Columns type, and
        ' that type's shared properties are only filled by the lines above.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Client_Search.Fields.CLIENTID, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, True, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
    End Sub

#Region "Property Declarations"

#Region "Control Declarations"
#Region "Main Form Declarations"

#Region "Header"
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
#End Region
#Region "Footer"
    Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button Implements RalnoRo.WinForms.Interfaces.IFields.MainClearButton
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button Implements RalnoRo.WinForms.Interfaces.IFields.MainCancelButton
#End Region
#Region "General"
    Public Property HasFiltersChanged As Boolean Implements RalnoRo.WinForms.Interfaces.IFields.HasFiltersChanged
#End Region
#End Region

#Region "Filter Form Declarations"
#Region "Search Filters"
    Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' These are nullable and start as Nothing, so "no client given" stays distinct from an ID of
    ''' 0.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ClientName As String = Nothing
    Public Property SalesOrderID As Integer? = Nothing
#End Region

#End Region

#End Region

#Region "Grid Column Declarations"

    Public Property Main_IsActiveFilter As Boolean
    Public Property Main_IsNotAnonymousFilter As Boolean
    Public Property Main_IsNotWWAgencyFilter As Boolean
    Public Property Main_IsWWAgencyFilter As Boolean
    ''' <summary>
    ''' The ID filters can hold Nothing, while the Boolean flags above default to False.
    ''' </summary>
    Public Property Main_ClientTypeIDFilter As Integer?
    Public Property Main_ParentClientTypeIDFilter As Integer?
    Public Property Main_AddClientButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid Implements RalnoRo.WinForms.Interfaces.IFields.Grid
    Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.Grid_Label

    ''' <summary>
    ''' All members are Shared, so one set of columns serves every Fields instance. Each new Fields
    ''' replaces them, and any earlier instance then sees the columns made by the latest
    ''' constructor.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotAnonymous As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotWWAgency As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ParentClientTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator5647 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsWooCommerce As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsWWAgency As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property KeyContactName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property KeyContactEmail As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MainDeliveryShortAddress As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SageRef As RalnoRo.WinForms.Controls.Grids.GridColumn

        'Non Silo Columns
        Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure

#End Region

#End Region

End Class

End Namespace
