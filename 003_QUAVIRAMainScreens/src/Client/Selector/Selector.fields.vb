' Builds and holds the controls and state for a client selection screen: header labels, Cancel and
' Clear buttons, a search box, and a grid whose columns are built on the Client_Search data
' fields. The constructor creates the controls first, then every grid column, and creates the grid
' last. The grid is given the Grid_Columns type and the CLIENTID field. Column definitions live in
' Shared properties of Grid_Columns, so all instances share one set, and each new Fields object
' overwrites it. ClientID and ClientName are reset to Nothing on construction, while the filter
' flags and HasFiltersChanged keep their default of False.
Namespace Client.Selector
''' <summary>
''' Implementing IFields exposes the three header labels through the interface, so code that knows
''' only IFields can still reach them.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' The steps run in a fixed order: the grid is created at the end, after every Grid_Columns
    ''' property has been assigned. Moving the grid creation above the column definitions would hand
    ''' it the Grid_Columns type while those Shared properties were still Nothing.
    ''' </summary>
    Public Sub New(ByVal configuration As CloudStreet.WinForms.Base.Configuration)

        'Reset Variables
        ClientID = Nothing
        ClientName = Nothing

        'Header Controls
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
        ' The title passes 14 to GetFont where the subtitle passes 12, and the two labels get
        ' different fore colours.
        HeaderPanelTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
        HeaderPanelTitleLabel.ForeColor = Color.White
        HeaderPanelTitleLabel.Caption = "Select Client"
        ' The subtitle gets a font and colour but no caption in this constructor.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
        HeaderPanelSubTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
        HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

        'Seperator Buttons
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button
        ' The ampersand follows the Windows Forms access-key convention, marking C for Cancel and
        ' L for Clear so the two buttons do not share a key.
        MainCancelButton.Caption = "&Cancel"
        MainCancelButton.DefaultTabStop = False
        MainClearButton = New CloudStreet.WinForms.Controls.Buttons.Button
        MainClearButton.Caption = "C&lear"
        MainClearButton.DefaultTabStop = False

        'Search Textbox
        SearchTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
        SearchTextBox_Label.Caption = "Search:"
        ' Both the label and the search box use PermissionType.None, and only the box also gets
        ' the Universal Full Access security group.
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        SearchTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ' The search box is the only control here whose Name property is set directly. The grid
        ' receives its name through its constructor instead.
        SearchTextBox.Name = "SearchTextBox"
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        'Define Grid Columns
        Grid_Columns.ClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.Bit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotAnonymous = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.ISNOTANONYMOUS, CloudStreet.WinForms.Controls.Grids.ColumnType.Bit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotWWAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.ISNOTWWAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.Bit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The client name column and the separator after it are both pinned left, so in the
        ' Telerik grid they stay in view while the other columns scroll horizontally.
        Grid_Columns.ClientName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.MemoTextBox, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The separator is built on a literal name rather than a Client_Search field. Its fourth
        ' argument is 5, where most columns pass Nothing.
        Grid_Columns.PostSeparator34006 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator34006", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.MemoTextBox, "Client Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' ControlChars.CrLf splits each caption across two lines, so "Web" sits above "Client?".
        ' These two Bit columns are the only ones centred (MiddleCenter). Their fourth argument is
        ' 60, against 55 for the select button.
        Grid_Columns.IsWooCommerce = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.ISWOOCOMMERCE, CloudStreet.WinForms.Controls.Grids.ColumnType.Bit, "Web" & ControlChars.CrLf & "Client?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsWWAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.ISWWAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.Bit, "QUAVIRA" & ControlChars.CrLf & "Agencies?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.KeyContactName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.KEYCONTACTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.MemoTextBox, "Key Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.KeyContactEmail = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.KEYCONTACTEMAIL, CloudStreet.WinForms.Controls.Grids.ColumnType.MemoTextBox, "Key Contact Email", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each visible data column pairs a Client_Search field with a caption, the MemoTextBox
        ' type and the ReadOnly permission.
        Grid_Columns.MainDeliveryShortAddress = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.MAINDELIVERYSHORTADDRESS, CloudStreet.WinForms.Controls.Grids.ColumnType.MemoTextBox, "Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SageRef = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.SAGEREF, CloudStreet.WinForms.Controls.Grids.ColumnType.MemoTextBox, "Sage Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The select button uses a literal name instead of a Client_Search field, is pinned right,
        ' and has PermissionType.None. It is the only column that passes True as the first Boolean
        ' after the permission.
        Grid_Columns.SelectButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Define Grids
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTID, CloudStreet.WinForms.Security.PermissionType.None, False, False, False, False, True, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)

    End Sub


#Region "Header Fields"
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the title and subtitle, this label is not created in the constructor, so it stays
    ''' Nothing unless other code assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Bottom Panel"
    Public Property MainClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

    ''' <summary>
    ''' The constructor never sets this flag, so it starts as False.
    ''' </summary>
    Public Property HasFiltersChanged As Boolean

#Region "Search TextBox Fields"
    Public Property SearchTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SearchTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Form Variables"
    ''' <summary>
    ''' These two properties are the screen's selection result. Both are Nothing after construction
    ''' until something assigns them.
    ''' </summary>
    Public Property ClientID As System.Nullable(Of Int32)
    Public Property ClientName As String
#Region "Status Filters"
    ''' <summary>
    ''' None of the three flags is assigned in the constructor, so all start as False.
    ''' </summary>
    Public Property Main_IsActiveFilter As Boolean
    Public Property Main_IsNotAnonymousFilter As Boolean
    Public Property Main_IsNotWWAgencyFilter As Boolean

#End Region
#End Region

#Region "Grid Fields"
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' Grid_Label is declared but not created in the constructor, so it stays Nothing unless
    ''' assigned elsewhere.
    ''' </summary>
    Public Property Grid_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

    ''' <summary>
    ''' The structure holds only Shared properties, so its instances carry no data. It serves as a
    ''' named set of column definitions that the grid receives as a type, and Friend keeps it
    ''' visible only within this assembly.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotAnonymous As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotWWAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator34006 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsWooCommerce As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsWWAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property KeyContactName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property KeyContactEmail As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MainDeliveryShortAddress As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SageRef As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SelectButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    End Structure

End Class
End Namespace
