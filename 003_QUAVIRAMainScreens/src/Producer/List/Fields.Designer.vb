Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports QUAVIRA.Common.DAL

Namespace Producer.List
    Public Class Fields
        Implements IFields
#Region " Initialization "
        Private ReadOnly _cfg As Configuration
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Producers"
            }

            Me.HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            Me.HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            Me.FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            Me.FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            Me.FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29
            }

            Me.FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29
            }

            Me.FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            Me.FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            Me.Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            Me.GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Producers"
            }
            Me.GridTab.ControlPermissions.SecurityGroup = "Producers"

            Me.GridCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            Me.GridSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Producers"

            Me.AddProducerButton = New Button With {
                .Caption = "&Add Producer",
                .Name = "AddProducer",
                .Height = 29,
                .IsDataAction = True
            }
            Me.AddProducerButton.ControlPermissions.SecurityGroup = "Producers"

            Me.DBSearchTextFilterTextBox = New NonMaskedTextBox With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            Me.DBSearchTextFilterTextBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Search:"
            }

            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
                    PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
                    PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
                    PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
                    PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
                    PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
                    PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ProducerID = New GridColumn(Silos.Producer_List.Fields.PRODUCERID, ColumnType.Numeric, Nothing, Nothing,
                    PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProducerName = New GridColumn(Silos.Producer_List.Fields.PRODUCERNAME, ColumnType.Text, "Producer Name", Nothing,
                    PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 50, Nothing, Nothing, "Producers",
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortNotes = New GridColumn(Silos.Producer_List.Fields.SHORTNOTES, ColumnType.Text, "Producer Note", Nothing,
                    PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 103, Nothing, Nothing, "Producers",
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ActiveProductCount = New GridColumn(Silos.Producer_List.Fields.ACTIVEPRODUCTCOUNT, ColumnType.Numeric, "No of Active" & vbCrLf & "Products", 60,
                    PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Producers",
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.IsActive = New GridColumn(Silos.Producer_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60,
                    PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Producers",
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EditProducerButton = New GridColumn("GRID_EDITPRODUCERBUTTON", ColumnType.Button, ">>", 29,
                    PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Producers",
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22,
                    PinnedColumnPosition.Right, PermissionType.ReadOnly, False, True, False, False, Nothing, Nothing, Nothing, "Producers",
                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Me.Grid = New Grid("Grid",
                    GetType(Grid_Columns),
                    Silos.Producer_List.Fields.PRODUCERID,
                    PermissionType.ReadOnly,
                    False, False, False, False, True, False,
                    "Producers",
                    False, Nothing, Nothing, Nothing, False, False)


            Me.Tabs = New TabStrip(New Global.System.Collections.Generic.List(Of Tab)(New Tab() {GridTab}), "Grid")
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#End Region

#Region " Screen Control Declarations GENERATED "

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#Region " Filter Panel "
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button


        Public Property Filter_ValidationLabel As Label


#End Region

#Region " Tabs/Grids "

        Public Property AppScreenID As Integer? = 236

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
        Public Property AddProducerButton As Button
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label


#End Region

#End Region

#Region " Grid Declarations "


        Public Property Grid As Grid

#End Region
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProducerName As GridColumn
            Public Shared Property ShortNotes As GridColumn
            Public Shared Property ActiveProductCount As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property EditProducerButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure
    End Class
End Namespace
