' Builds every control of a varieties list screen in one constructor and exposes each one as a
' property for the screen code that reads it. The controls are header labels, filter panel
' captions and buttons, a search box with its label, a single grid tab with save and cancel
' buttons, and a data grid. Grid columns go into shared properties of the nested Grid_Columns
' structure, and they are all filled before the grid that receives that structure's type is built.
' The configuration passed in is kept only so that the tab strip's key handlers can be set up as
' the last step.
Namespace Variety.List
    ''' <summary>
    ''' Only the three header labels are tied to IFields through Implements clauses; every other
    ''' control property here is a plain public property that callers reach through this class
    ''' directly.
    ''' </summary>
    Public Class Fields : Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once in the constructor and read only at the end of it, when it is handed to
        ''' Tabs.UseCustomKeyHandlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Order inside this constructor matters. The configuration is stored first because the
        ''' last step reads it. All Grid_Columns properties are assigned before the Grid that takes
        ''' their type is created. GridTab exists before the TabStrip that lists it. None of the
        ''' control properties has an initializer, so each stays Nothing until this body runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration


#Region "Screen"
            ' The title caption is fixed here. The subtitle below gets no caption, only a font and
            ' a colour, so anything shown there has to be set later by other code.
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label _
                                           With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                                 .ForeColor = Color.White,
                                                 .Caption = "Varieties"}

            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label _
                                       With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                                             .ForeColor = Color.Yellow}

            ' The caption is read once from the current user at construction and joined as display
            ' name, " - ", role: display name "Planner" and role "Editor" give "Planner - Editor".
            ' A later change of user is not reflected unless this caption is set again. AutoSize
            ' is off, so the text is aligned to the top right inside whatever bounds the layout
            ' gives the label.
            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label _
                                          With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                                                .AutoSize = False,
                                                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
                                                .ForeColor = Color.White,
                                                .TextAlignment = ContentAlignment.TopRight}

            ' Two labels carry the same "Filters" caption and font. The collapsed one differs only
            ' in its vertical text orientation, which suits the collapsed state of the panel.
            Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label _
                        With {.Caption = "Filters",
                              .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                              .ForeColor = Color.White}
            Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label _
                        With {.Caption = "Filters",
                              .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                              .ForeColor = Color.White,
                              .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons, like every button built in this constructor, use a
            ' fixed height of 29.
            Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button _
                                       With {.Caption = "<<",
                                             .Height = 29}
            Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button _
                                       With {.Caption = ">>",
                                             .Height = 29}
            ' The ampersand follows the Windows access-key style of marking the next letter, so
            ' Filter and Clear use different keys (F and L), and Cancel and Save below use C and
            ' S.
            Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button _
                                       With {.Caption = "&Filter",
                                             .Height = 29}
            Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button _
                                      With {.Caption = "C&lear",
                                            .Height = 29}
            ' The caption starts empty. Its font call passes True as the second argument, unlike
            ' the other labels here. Color.FromArgb with three values gives a fully opaque colour.
            Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label _
                                      With {.Caption = "",
                                            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                                            .ForeColor = Color.FromArgb(255, 247, 91)}
            ' Of the screen-level controls built above, only these three labels get an explicit
            ' design permission in this constructor.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

#End Region

#Region "Tabs"

            ' The tab name "Grid" is the same string passed to the TabStrip constructor below,
            ' next to the tab list. The security group literal "Varieties" is repeated on the save
            ' button, the grid and the data columns' gridGroup.
            Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab _
                With {.Name = "Grid",
                      .Caption = "Varieties"}
            Me.GridTab.ControlPermissions.SecurityGroup = "Varieties"

            ' Both grid buttons turn off DefaultTabStop. Only Save is flagged IsDataAction and
            ' given a security group, so the two buttons are set up differently for permissions
            ' even though they sit together.
            Me.GridCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button _
                              With {.Name = "CancelButton",
                                    .Caption = "&Cancel",
                                    .Height = 29,
                                    .DefaultTabStop = False}
            Me.GridSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button _
                                With {.IsDataAction = True,
                                      .Caption = "&Save",
                                      .Height = 29,
                                      .DefaultTabStop = False}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Varieties"

#End Region

#Region "Fields"
            ' IsFilter marks this text box as a filter input. It and its white "Search:" label
            ' both get ReadWrite design permission, like the filter panel labels.
            Me.DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Me.DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

#End Region

#Region "Grid"

            ' The six bookkeeping columns take their names from NameOf on members of
            ' _Constants.GridColumns, so each name is the member's own identifier string, here
            ' "COLUMN_ISVALID". All are ShortString with no header, no width and no pinning,
            ' except the error button column.
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.COLUMN_ISVALID),
                                                                                            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                            headerText:=Nothing,
                                                                                            columnWidth:=Nothing,
                                                                                            pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)

            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.COLUMN_HASCHANGED),
                                                                                               columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                               headerText:=Nothing,
                                                                                               columnWidth:=Nothing,
                                                                                               pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.COLUMN_ISDELETED),
                                                                                              columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                              headerText:=Nothing,
                                                                                              columnWidth:=Nothing,
                                                                                              pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.COLUMN_ERRORFLAG),
                                                                                              columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                              headerText:=Nothing,
                                                                                              columnWidth:=Nothing,
                                                                                              pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
            ' The error button column is the only bookkeeping column with a width (21) and a pin
            ' (left). Together with the delete column pinned right, it brackets the data columns.
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.COLUMN_ERRORBUTTON),
                                                                                                columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                                headerText:=Nothing,
                                                                                                columnWidth:=21,
                                                                                                pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.COLUMN_ERRORTEXT),
                                                                                              columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                              headerText:=Nothing,
                                                                                              columnWidth:=Nothing,
                                                                                              pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)

            ' The data columns take their names from the Variety field constants, so each name
            ' must match a field of the rows the grid shows. VarietyID passes only a name, a type
            ' and a width, and every other parameter takes its default.
            Grid_Columns.VarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID,
                                                                                       columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Integer,
                                                                                       columnWidth:=Nothing)
            ' Arguments here are positional. By the named calls elsewhere in this file, the first
            ' five are name, type, header "Name", width and pin, and the sixth matches the design
            ' permission type. The four Boolean values and the 100 fall on parameters that no
            ' named call here shows, so reordering them or inserting parameters in GridColumn
            ' would silently change their meaning.
            Grid_Columns.VarietyName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME,
                                                                                         CloudStreet.WinForms.Controls.Grids.ColumnType.ShortString,
                                                                                         "Name",
                                                                                         Nothing,
                                                                                         Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                         CloudStreet.WinForms.Security.PermissionType.ReadWrite,
                                                                                         False,
                                                                                         False,
                                                                                         False,
                                                                                         True,
                                                                                         100,
                                                                                         gridGroup:="Varieties")
            ' This column is a read-only lookup headed "Parent". Both its display member and its
            ' value member are fields of the same Variety silo that supplies the grid's own rows.
            Grid_Columns.ParentVarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=QUAVIRA.Common.DAL.Silos.Variety.Fields.PARENTVARIETYID,
                                                                                             columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.ReadOnlyLookup,
                                                                                             headerText:="Parent",
                                                                                             columnWidth:=Nothing,
                                                                                             gridGroup:="Varieties",
                                                                                             designPermissionType:=CloudStreet.WinForms.Security.PermissionType.ReadWrite,
                                                                                             horizontalAlignment:=ContentAlignment.MiddleLeft,
                                                                                             displayMember:=QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID,
                                                                                             valueMember:=QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME)
            ' Both product count columns are ReadOnly, right-aligned and 60 wide. The vbCrLf
            ' splits each header over two lines to fit that width. The format "n0" shows whole
            ' numbers with group separators, so 12345 appears as "12,345" under an en-US culture.
            Grid_Columns.ActiveProductCount = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=QUAVIRA.Common.DAL.Silos.Variety.Fields.ACTIVEPRODUCTCOUNT,
                                                                                                columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Integer,
                                                                                                headerText:="No of Active" & vbCrLf & "Products",
                                                                                                columnWidth:=60,
                                                                                                gridGroup:="Varieties",
                                                                                                designPermissionType:=CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                                                                                                horizontalAlignment:=ContentAlignment.MiddleRight,
                                                                                                directFormatString:="n0",
                                                                                                formatString:="n0")
            Grid_Columns.InActiveProductCount = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=QUAVIRA.Common.DAL.Silos.Variety.Fields.INACTIVEPRODUCTCOUNT,
                                                                                                  columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Integer,
                                                                                                  headerText:="No of Inactive" & vbCrLf & "Products",
                                                                                                  columnWidth:=60,
                                                                                                  gridGroup:="Varieties",
                                                                                                  designPermissionType:=CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                                                                                                  horizontalAlignment:=ContentAlignment.MiddleRight,
                                                                                                  directFormatString:="n0",
                                                                                                  formatString:="n0")
            ' The column name comes from NameOf GRID_DELETEBUTTON, so it is "GRID_DELETEBUTTON"
            ' rather than the property name DeleteButton. It has header "X", width 22, is pinned
            ' right and is the only column here passing autoSizeColumnsMode.
            Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(columnName:=NameOf(CloudStreet.WinForms.Helpers._Constants.GridColumns.GRID_DELETEBUTTON),
                                                                                          columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.DeleteButton,
                                                                                          headerText:="X",
                                                                                          columnWidth:=22,
                                                                                          pinnedColumnPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                                                          designPermissionType:=CloudStreet.WinForms.Security.PermissionType.ReadWrite,
                                                                                          autoSizeColumnsMode:=True,
                                                                                          gridGroup:="Varieties")

            ' The grid receives the Grid_Columns type rather than the column instances, so the
            ' shared properties must already be filled at this point. VARIETYID is given as the
            ' key field, the same field the VarietyID column shows.
            Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid(gridName:="Grid",
                                                                   gridColumnsEnumType:=GetType(Grid_Columns),
                                                                   gridKeyField:=QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID,
                                                                   designPermissionType:=CloudStreet.WinForms.Security.PermissionType.ReadWrite,
                                                                   securityGroup:="Varieties")

            ' The tab strip holds one tab, and "Grid" matches GridTab.Name. The key handlers are
            ' attached right after, using the configuration stored at the start of the
            ' constructor.
            Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({Me.GridTab}), "Grid")
            Me.Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

        ''' <summary>
        ''' The structure has only shared properties and no instance state. Building another Fields
        ''' reassigns all twelve properties, so the structure always holds the columns of the most
        ''' recently constructed instance, shared by every screen using this type.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' These six bookkeeping columns all get their names through NameOf on
            ''' _Constants.GridColumns in the constructor.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' These data columns are named from Variety field constants. DeleteButton is the
            ''' exception, named through NameOf on GRID_DELETEBUTTON.
            ''' </summary>
            Public Shared Property VarietyID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property VarietyName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ParentVarietyID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActiveProductCount As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property InActiveProductCount As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeleteButton As CloudStreet.WinForms.Controls.Grids.GridColumn

        End Structure

        ''' <summary>
        ''' The initializer sets 271 before the constructor body runs. The property is nullable and
        ''' settable, and nothing else in this class reads it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 271

#Region "Screen"
        ''' <summary>
        ''' These three properties satisfy IFields through their Implements clauses. Renaming them
        ''' here does not break the interface binding, but removing a clause would.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' The filter panel buttons and labels are assigned in the constructor's Screen region and
        ''' have no interface binding.
        ''' </summary>
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Filters"

#End Region

#Region "Tabs"
        ''' <summary>
        ''' Tabs and GridTab are linked: Tabs is built from a list holding GridTab. Replacing
        ''' GridTab after construction does not change the list Tabs was given.
        ''' </summary>
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property GridSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property GridCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

#Region "DB Search"
        ''' <summary>
        ''' The search text box and its label are created together in the constructor's Fields
        ''' region, and both have ReadWrite design permission.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Grid"
        ''' <summary>
        ''' The grid is created after all Grid_Columns values are set, keyed on VARIETYID and placed
        ''' in the "Varieties" security group.
        ''' </summary>
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
#End Region
    End Class
End Namespace
