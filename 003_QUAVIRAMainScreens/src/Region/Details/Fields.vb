' Builds every control and grid column that a Geo Tree region screen shows, all in one
' constructor, and exposes them as public properties. The constructor runs in a fixed order. It
' stores the configuration, then creates the header labels, the filter panel controls, the tab and
' action buttons, and the four place-level filter combo boxes and the search box. Next it assigns
' the grid columns to the shared properties of a nested structure, hands that structure's type to
' the Grid, and finally wraps the single tab in a TabStrip. Only the three header labels are bound
' to members of the implemented interface; the rest are ordinary public properties.
Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.DAL.Silos


Namespace Region.Details

''' <summary>
''' Holds the controls as properties so that other code can place and wire them. The constructor
''' fills every control property except those in the non-standard block that have no initializer.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Standard properties - Do not modify"
    ''' <summary>
    ''' Set once in the constructor and read only at its end, where the tab strip takes its key
    ''' handlers from it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ' Standard properties
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Filter panel controls are created in the constructor but are not bound to IFields members.
    ''' </summary>
    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The initializer runs before the constructor body, and nothing in this class reassigns the
    ''' value.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5546
#End Region

#Region "Non standard fields"
    'Local property
    Public Property ParentRegionIDFilter As Integer?
    ''' <summary>
    ''' These two nullable flags are set to Nothing explicitly, which leaves them unset and distinct
    ''' from False until other code assigns them.
    ''' </summary>
    Public Property CanAddChildRegion As Boolean? = Nothing
    Public Property CanNavBack As Boolean? = Nothing

    ''' <summary>
    ''' MainTab is the only tab placed in Tabs.
    ''' </summary>
    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    Public Property MainTab As CloudStreet.WinForms.Layout.Tabs.Tab

    Public Property AddRegionButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property EditNavigateBackButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' There is one combo box and one caption label for each level: Continent, Country, Region and
    ''' Sub-Region.
    ''' </summary>
    Public Property ContinentRegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ContinentRegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CountryRegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CountryRegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property RegionRegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property RegionRegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SubRegionRegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property SubRegionRegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' The short WinForms path resolves through Imports CloudStreet, so this is the same label type
    ''' as the fully qualified ones above.
    ''' </summary>
    Public Property DBSearchTextFilterTextBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Every column is a Shared property, so each Fields instance built overwrites the same column
    ''' objects for all instances. The Grid receives this structure's type rather than an instance.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' These six status and error columns are plain text columns. Only the error button column
        ''' gets a width and is pinned left.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' These data columns are keyed by field-name constants from the Region silo, not by
        ''' literal strings.
        ''' </summary>
        Public Shared Property CanNavToChildRegion As WinForms.Controls.Grids.GridColumn
        Public Shared Property ContinentRegionID As WinForms.Controls.Grids.GridColumn
        Public Shared Property CountryRegionID As WinForms.Controls.Grids.GridColumn
        Public Shared Property ParentRegionID As WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionID As WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionRegionID As WinForms.Controls.Grids.GridColumn
        Public Shared Property SubRegionRegionID As WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionName As WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionCode As WinForms.Controls.Grids.GridColumn
        Public Shared Property RegionTypeName As WinForms.Controls.Grids.GridColumn
        Public Shared Property ParentRegionName As WinForms.Controls.Grids.GridColumn
        Public Shared Property CountChildRegion As WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' These two action columns are keyed by literal names that are not Region silo fields, and
        ''' both are pinned to the right edge.
        ''' </summary>
        Public Shared Property ViewChildRegionButton As WinForms.Controls.Grids.GridColumn
        Public Shared Property EditRegionButton As WinForms.Controls.Grids.GridColumn
    End Structure
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
#End Region

    Public Sub New(configuration As Configuration)

        ' This must be assigned before the last step of the constructor, which passes it to the
        ' tab strip.
        _cfg = configuration

        'Header
        HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With
                                    {
                                        .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                        .ForeColor = Color.White,
                                        .Caption = "Geo Tree"
                                    }
        ' The subtitle gets no caption here, so it stays empty until other code sets one.
        HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With
                                    {
                                        .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                                        .ForeColor = Color.Yellow
                                    }
        ' The caption is built once, as display name, " - ", then role, from the user current at
        ' construction. A later change of user does not update it.
        HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With
                                    {
                                        .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + WinForms.Settings.WFSV.CurrentUser.UserRole,
                                        .AutoSize = False,
                                        .Font = WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
                                        .ForeColor = Color.White,
                                        .TextAlignment = ContentAlignment.TopRight
                                    }
        'Filter
        FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label With
                                   {
                                        .Caption = "Filters",
                                       .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                       .ForeColor = Color.White
                                   }
        ' The caption repeats the expanded label's caption but is drawn vertically, so the filter
        ' title still fits when the panel is collapsed.
        FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label With
                               {
                                   .Caption = "Filters",
                                   .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                   .ForeColor = Color.White,
                                    .TextOrientation = Orientation.Vertical
                               }
        ' All four filter panel buttons share a height of 29. The ampersand in "&Filter" and
        ' "C&lear" marks the access keys Alt+F and Alt+L.
        FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' The caption starts empty, so the label shows nothing until validation text is written
        ' into it.
        Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' The two title labels and the validation label opt out of permission control, so security
        ' settings cannot hide or lock them.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl

        'Tabs
        MainTab = New WinForms.Layout.Tabs.Tab() With {.Name = "Main", .Caption = "Geo Tree"}
        ' The tab and both action buttons share the security group "Geo Tree", so permissions
        ' granted to that group govern all three together.
        MainTab.ControlPermissions.SecurityGroup = "Geo Tree"

        ' IsDataAction is set on this button and on the parent button below, but not on the filter
        ' panel buttons. Alt+A is its access key.
        AddRegionButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Add Geo Tree Item", .Name = "AddRegion", .Height = 29, .IsDataAction = True}
        AddRegionButton.ControlPermissions.SecurityGroup = "Geo Tree"

        ' Its access key is Alt+R, taken from the ampersand before the "r" in "Parent".
        EditNavigateBackButton = New WinForms.Controls.Buttons.Button With {.Caption = "View Pa&rent >>", .Name = "EditNavigateBack", .Height = 29, .IsDataAction = True}
        EditNavigateBackButton.ControlPermissions.SecurityGroup = "Geo Tree"

        ' Each filter combo box has a Name equal to its property name, IsFilter set to True and a
        ' height of 23. Its caption label, like the box itself, is exempt from permission control.
        ContinentRegionIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ContinentRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        ContinentRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        ContinentRegionIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Continent:"}
        ContinentRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        CountryRegionIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CountryRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        CountryRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        CountryRegionIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Country:"}
        CountryRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        RegionRegionIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "RegionRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        RegionRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        RegionRegionIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Region:"}
        RegionRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        SubRegionRegionIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SubRegionRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        SubRegionRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        SubRegionRegionIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Sub-Region:"}
        SubRegionRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        ' The free-text search box follows the same pattern as the combo boxes, using a non-masked
        ' text box so input is not forced into a format.
        DBSearchTextFilterTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl
        DBSearchTextFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NoControl

        ' Grid
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", WinForms.Controls.Grids.ColumnType.TextColumn)
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", WinForms.Controls.Grids.ColumnType.TextColumn)
        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", WinForms.Controls.Grids.ColumnType.TextColumn)
        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", WinForms.Controls.Grids.ColumnType.TextColumn)
        ' Named arguments give this column no caption, a width of 21 and a left pin, keeping the
        ' error button visible while scrolling.
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", WinForms.Controls.Grids.ColumnType.TextColumn, caption:=Nothing, width:=21, frozenPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", WinForms.Controls.Grids.ColumnType.TextColumn)

        ' This checkbox column must be assigned before the View Children column, which passes it
        ' as editablestatecolumn. Created later, that argument would be Nothing.
        Grid_Columns.CanNavToChildRegion = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.CANNAVTOCHILDREGION, WinForms.Controls.Grids.ColumnType.CheckBoxColumn, caption:=Nothing)
        ' The ID columns pass only the field name and rely on the constructor's defaults for type
        ' and every other setting.
        Grid_Columns.ContinentRegionID = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.CONTINENTREGIONID)
        Grid_Columns.CountryRegionID = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.COUNTRYREGIONID)
        Grid_Columns.ParentRegionID = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.PARENTREGIONID)
        Grid_Columns.RegionID = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONID)
        Grid_Columns.RegionRegionID = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONREGIONID)
        Grid_Columns.SubRegionRegionID = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.SUBREGIONREGIONID)

        ' These four text columns pass their arguments by position. Anyone editing one must count
        ' positions against the constructor's parameter list rather than rely on names. Each is
        ' read-only through PermissionType.ReadOnly and grouped under "Geo Tree".
        Grid_Columns.RegionName = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONNAME, WinForms.Controls.Grids.ColumnType.TextColumn, "Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, displayGroup:="Geo Tree")
        Grid_Columns.RegionCode = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONCODE, WinForms.Controls.Grids.ColumnType.TextColumn, "Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 10, displayGroup:="Geo Tree")
        Grid_Columns.RegionTypeName = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONTYPENAME, WinForms.Controls.Grids.ColumnType.TextColumn, "Region Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, displayGroup:="Geo Tree")
        Grid_Columns.ParentRegionName = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.PARENTREGIONNAME, WinForms.Controls.Grids.ColumnType.TextColumn, "Parent", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, displayGroup:="Geo Tree")
        ' vbCrLf splits the header over two lines, "No of" and "Children". The format "n0" shows a
        ' thousands separator and no decimals, so 1234 appears as "1,234" under an English
        ' culture, and MiddleRight aligns the digits.
        Grid_Columns.CountChildRegion = New Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Region.Fields.COUNTCHILDREGION, WinForms.Controls.Grids.ColumnType.DecimalColumn, "No of" + vbCrLf + "Children", 60, ColumnBindingPermissionType:=WinForms.Security.PermissionType.ReadOnly, align:=ContentAlignment.MiddleRight, displayGroup:="Geo Tree", numberformat:="n0", dataformatstring:="n0")

        ' The View Children button is tied to the CanNavToChildRegion column through
        ' editablestatecolumn, and it is pinned right at a width of 121 so its caption fits.
        Grid_Columns.ViewChildRegionButton = New Controls.Grids.GridColumn("GRID_VIEWCHILDREGIONBUTTON", WinForms.Controls.Grids.ColumnType.ActionColumn, caption:="View Children >>", width:=121, frozenPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Right, ColumnBindingPermissionType:=WinForms.Security.PermissionType.NoControl, displayGroup:="Geo Tree", editablestatecolumn:=Grid_Columns.CanNavToChildRegion)
        ' This narrow ">>" column is marked read-only and, like the View Children column, is
        ' exempt from binding permissions.
        Grid_Columns.EditRegionButton = New Controls.Grids.GridColumn("GRID_EDITREGIONBUTTON", WinForms.Controls.Grids.ColumnType.ActionColumn, caption:=">>", width:=29, isReadOnly:=True, frozenPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Right, ColumnBindingPermissionType:=WinForms.Security.PermissionType.NoControl, displayGroup:="Geo Tree")
        ' The Grid is given the column structure's type and REGIONID as its third argument. All
        ' column assignments above must run before this line, because the Grid receives only the
        ' type and not the column objects.
        Grid = New WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONID, ColumnBindingPermissionType:=WinForms.Security.PermissionType.NoControl, displayGroup:="Geo Tree")

        ' - TabStrip
        Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)({MainTab}), "Main")
        ' Key handling for the tabs comes from the stored configuration, which is why _cfg must be
        ' set before this call.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class

End Namespace
