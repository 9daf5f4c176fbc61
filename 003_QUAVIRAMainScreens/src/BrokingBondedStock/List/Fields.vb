' Builds every control and grid column for the bonded stock broking list screen. All of it is
' configured in the constructor and exposed as read-write properties for other code to lay out and
' wire up. The constructor runs in a fixed order: header and filter-panel labels and buttons, then
' action buttons and filter inputs with their permission settings, then the column definitions in
' Grid_Columns, and last the Grid and the TabStrip that hold them. Column definitions live in
' Shared properties, so they are state shared by every instance of this class, not per screen.
' Only the three header labels are bound to IFields; everything else is reached through the
' concrete Fields type.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Configuration
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports System.Drawing
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Common.DAL.Silos


Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace BrokingBondedStock.List
''' <summary>
''' Holds no behaviour beyond construction. Most properties are assigned exactly once in New, but
''' all are public and writable, so other code can swap a control after construction.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept for the lifetime of the object. In this class its only use is being handed to
    ''' Tabs.UseCustomKeyHandlers at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Precondition: WFSV.CurrentUser must already be set, because its DisplayName and UserRole are
    ''' read while building the user-info label, and member access on Nothing would throw here.
    ''' Order matters further down: all Grid_Columns entries are assigned before Grid is created,
    ''' and GridTab before Tabs.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' Fonts come from StyleHelper.GetFont by point size: 14 for the title and filter captions,
        ' 12 for the subtitle, 8.25 for the user info and 8 for the validation text.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Bonded Stock Broking"
        }

        ' No caption is given here, unlike the title. The subtitle differs from the other header
        ' labels only by its smaller font and yellow colour.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is concatenated once, giving "<DisplayName> - <UserRole>". A later change of
        ' the current user is not reflected until a new Fields is built. AutoSize is off, so the
        ' label keeps whatever size layout gives it and aligns text to the top right within it.
        HeaderPanelUserInfoLabel = New Label With
            {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

        ' Two labels carry the same "Filters" caption. This one uses default orientation, and the
        ' collapsed variant below sets TextOrientation to Vertical.
        FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }

        FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' The collapse and expand buttons differ only in caption. Every filter-panel and action
        ' button uses Height 29, so keep new buttons at the same height for a uniform row.
        FilterPanelCollapseButton = New Button With {
            .Caption = "<<",
            .Height = 29
        }

        FilterPanelExpandButton = New Button With {
            .Caption = ">>",
            .Height = 29
        }

        ' The ampersand follows the Windows Forms access-key convention. Across this screen the
        ' marked letters are F, l, A, u and x, all different, so new or edited captions should
        ' avoid reusing one of them.
        FilterPanelFilterButton = New Button With {
            .Caption = "&Filter",
            .Height = 29
        }

        FilterPanelClearButton = New Button With {
            .Caption = "C&lear",
            .Height = 29
        }

        ' This is the only label whose GetFont call passes True as the second flag. Its colour is
        ' built from red, green and blue components with full opacity.
        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' Permissions are set in separate statements because a Visual Basic object initializer can
        ' only assign direct members of the new object, not nested ones such as
        ' ControlPermissions.DesignPermissionType.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Inherited
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Inherited
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Inherited

        ' The Name "Grid" must stay equal to the literal passed to the TabStrip constructor at the
        ' end of New.
        GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "Bonded Stock Broking"
        }
        ' The literal "Stock Control" is repeated on the tab, the three action buttons, every
        ' visible grid column and the Grid itself. Renaming the group means changing each
        ' occurrence.
        GridTab.ControlPermissions.SecurityGroup = "Stock Control"

        ' IsDataAction is True for the Add and Calculate buttons and False for the Export button.
        ' Names without spaces are set on all three action buttons, unlike the filter-panel
        ' buttons.
        AddBrokingBondedStockButton = New Button With {
            .Caption = "&Add Bonded Broking Stock",
            .Name = "AddBrokingBondedStock",
            .Height = 29,
            .IsDataAction = True
        }
        AddBrokingBondedStockButton.ControlPermissions.SecurityGroup = "Stock Control"

        CalculateStockButton = New Button With {
            .Caption = "Calc&ulate Stock",
            .Name = "CalculateStock",
            .Height = 29,
            .IsDataAction = True
        }
        CalculateStockButton.ControlPermissions.SecurityGroup = "Stock Control"

        ExportReportButton = New Button With {
            .Caption = "E&xport to PDF",
            .Name = "ExportReport",
            .Height = 29,
            .IsDataAction = False
        }
        ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

        ' Client filtering uses three controls: a text box, its caption label and a ">>" button.
        ' The text box and the label get ReadOnly design permission, while the button gets no
        ' permission setting here.
        ClientIDFilterSelector = New NonMaskedTextBox With {
            .Name = "ClientIDFilterSelector",
            .IsFilter = True,
            .Height = 23
        }
        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ' The white foreground matches the other filter-panel labels.
        ClientIDFilterSelector_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Client:"
        }
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ClientIDFilterSelector_Button = New Button With {
            .Caption = ">>"
        }

        ' Same three-control pattern as the client filter, with the same ReadOnly settings on the
        ' text box and label.
        ProductIDFilterSelector = New NonMaskedTextBox With {
            .Name = "ProductIDFilterSelector",
            .IsFilter = True,
            .Height = 23
        }
        ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ProductIDFilterSelector_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Product:"
        }
        ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ProductIDFilterSelector_Button = New Button With {
            .Caption = ">>"
        }

        ' The depot filter is a combo box rather than a text box with a button. Its permission is
        ' Inherited, not ReadOnly like the client and product filters.
        LocationIDFilterComboBox = New ComboBox With {
            .Name = "LocationIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited

        LocationIDFilterComboBox_Label = New Label With {
            .ForeColor = Color.White,
            .Caption = "Depot:"
        }
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

        ' The six COLUMN_ entries are captionless String columns with Hidden permission that
        ' differ only in name. COLUMN_ERRORBUTTON is the exception: it passes 21 as the fourth
        ' argument and is pinned to the left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing,
                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing,
                                                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned Left, so unlike the other flag columns it stays at the left edge while the grid
        ' scrolls horizontally.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21,
                                                         Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden identifier columns take their names from the BrokingBondedStock silo field
        ' constants, so they track any rename in the data layer. They use StringOrNumber rather
        ' than String.
        Grid_Columns.BrokingBondedStockID = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.BROKINGBONDEDSTOCKID, ColumnType.StringOrNumber, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.CLIENTID, ColumnType.StringOrNumber, Nothing, Nothing,
                                               Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.LOCATIONID, ColumnType.StringOrNumber, Nothing, Nothing,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                 False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.PRODUCTID, ColumnType.StringOrNumber, Nothing, Nothing,
                                                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.TRAFFICLIGHTID, ColumnType.StringOrNumber, Nothing, Nothing,
                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Visible text columns share a pattern: ReadOnly permission, a caption as third argument,
        ' Nothing as fourth, a number as eleventh argument (20, 100, 156, 50, 21, 25) and the
        ' "Stock Control" group as fourteenth.
        Grid_Columns.StockTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.STOCKTYPENAME, ColumnType.String, "Stock Type", Nothing,
                                                    Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                    False, False, False, False, 20, Nothing, Nothing, "Stock Control",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.CLIENTNAME, ColumnType.String, "Client", Nothing,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                 False, False, False, False, 100, Nothing, Nothing, "Stock Control",
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductFullName = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.PRODUCTFULLNAME, ColumnType.String, "Product", Nothing,
                                                      Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                      False, False, False, False, 156, Nothing, Nothing, "Stock Control",
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.LOCATIONNAME, ColumnType.String, "Depot", Nothing,
                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 50, Nothing, Nothing, "Stock Control",
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.SALESORDERLINENOTEXT, ColumnType.String, "Line No", Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                           False, False, False, False, 21, Nothing, Nothing, "Stock Control",
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RotationNo = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.ROTATIONNO, ColumnType.String, "Rotation No", Nothing,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                 False, False, False, False, 25, Nothing, Nothing, "Stock Control",
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Numeric columns use the reverse pattern: a number in the fourth argument (60 or 90),
        ' Nothing in the eleventh, and right alignment. ItemQty also requests a Sum summary
        ' formatted with the standard "n0" string. For example, rows of 12 and 1500 give 1512,
        ' shown as "1,512" under a culture that groups with commas; "n0" rounds, so 3.6 shows as
        ' "4".
        Grid_Columns.ItemQty = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.ITEMQTY, ColumnType.StringOrNumber, "Item Qty", 60,
                                              Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                              False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                              ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                              Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' vbCrLf splits the header onto two lines, "Current Stock" above "Available". The same
        ' split is used in the price and value captions below.
        Grid_Columns.CurrentStockQty = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.CURRENTSTOCKQTY, ColumnType.StringOrNumber, "Current Stock" & vbCrLf & "Available", 60,
                                                      Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                      False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                      ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                                      Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' "c2" is the standard currency format with two decimals, using the current culture's
        ' symbol. For example, 12.5 shows as "£12.50" under en-GB.
        Grid_Columns.ItemPriceExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.ITEMPRICEEXCVAT, ColumnType.StringOrNumber, "Selling Price" & vbCrLf & "Exc VAT", 90,
                                                      Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                      False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                      ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                                      Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Only ItemQty, TotalSellingValue and TotalBrokingClientValue request
        ' ColumnSummaryType.Sum; every other column passes None. Values of 100.10 and 250 would
        ' sum to 350.10, shown as "£350.10" under en-GB.
        Grid_Columns.TotalSellingValue = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.TOTALSELLINGVALUE, ColumnType.StringOrNumber, "Total Selling" & vbCrLf & "Value", 90,
                                                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                        False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                        ColumnSummaryType.Sum, "c2", False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                                        Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.CommissionExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.COMMISSIONEXCVAT, ColumnType.StringOrNumber, "Commission" & vbCrLf & "Exc VAT", 90,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                       ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                                       Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.TotalBrokingClientValue = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.TOTALBROKINGCLIENTVALUE, ColumnType.StringOrNumber, "Total Broking" & vbCrLf & "Client Value", 90,
                                                              Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                              False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                              ColumnSummaryType.Sum, "c2", False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                                              Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Integer-style "n0" formatting, like the two quantity columns, with no summary.
        Grid_Columns.BatchSize = New GridColumn(QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.BATCHSIZE, ColumnType.StringOrNumber, "Case Size", 60,
                                                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                False, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight,
                                                Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The name is a plain literal, not a silo field constant. This column is the only one of
        ' Button type, the only one pinned Right, and the only one whose first boolean argument is
        ' True. Its caption ">>" matches the filter selector buttons.
        Grid_Columns.EditBrokingBondedStockButton = New GridColumn("GRID_EDITBROKINGBONDEDSTOCKBUTTON", ColumnType.Button, ">>", 29,
                                                                   Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Inherited,
                                                                   True, False, False, False, Nothing, Nothing, Nothing, "Stock Control",
                                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Grid receives the Grid_Columns type, not the column objects, so it can reach the columns
        ' only through the Shared properties assigned above; building it earlier would expose
        ' unassigned properties. The third argument is the same silo field name used by the hidden
        ' BrokingBondedStockID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.BrokingBondedStock.Fields.BROKINGBONDEDSTOCKID,
                        PermissionType.Inherited, False, False, True, False, False, False, "Stock Control", False,
                        Nothing, Nothing, Nothing, False, False)

        ' The strip holds a single tab, GridTab. The literal "Grid" matches GridTab.Name.
        Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
        ' This must follow the TabStrip creation, since it is called on the new Tabs object, and
        ' it is the only place _cfg is used.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region "Public Fields"

#Region "Header Panel"

    ''' <summary>
    ''' The three header labels are the only members in this class bound to IFields. Code that holds
    ''' just an IFields reference cannot reach the filter, grid or button members.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel


    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel"

    ''' <summary>
    ''' Filter-panel controls are created in New but are not part of IFields.
    ''' </summary>
    Public Property FilterPanelClearButton As Button

    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

    Public Property FilterPanelCollapseButton As Button

    Public Property FilterPanelExpandButton As Button

    Public Property Filter_ValidationLabel As Label

#End Region

#Region "Grid Panel"

    ''' <summary>
    ''' A property initializer runs before the constructor body, so this fixed value is present
    ''' throughout construction. It is nullable and writable, and this class never reads it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 870


#End Region

#Region "Tabs"

    ''' <summary>
    ''' Tabs keeps its own list holding the GridTab instance created in New. Assigning a different
    ''' Tab to GridTab later does not change what Tabs contains.
    ''' </summary>
    Public Property Tabs As TabStrip


    Public Property GridTab As Tab

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Each action button is tied to the "Stock Control" security group in New.
    ''' </summary>
    Public Property AddBrokingBondedStockButton As Button
    Public Property CalculateStockButton As Button

    Public Property ExportReportButton As Button


#End Region


#Region "Client"
    ''' <summary>
    ''' The text box holds only displayed text; the selected identifier is kept separately in
    ''' ClientID.
    ''' </summary>
    Public Property ClientIDFilterSelector As NonMaskedTextBox

    ''' <summary>
    ''' Never assigned in this class, so it stays Nothing until other code sets it.
    ''' </summary>
    Public Property ClientID As Integer?

    Public Property ClientIDFilterSelector_Button As Button

    Public Property ClientIDFilterSelector_Label As Label

#End Region

#Region "Product"
    Public Property ProductIDFilterSelector As NonMaskedTextBox

    ''' <summary>
    ''' Like ClientID, a nullable value that this class leaves as Nothing.
    ''' </summary>
    Public Property ProductID As Integer?

    Public Property ProductIDFilterSelector_Button As Button

    Public Property ProductIDFilterSelector_Label As Label

#End Region

#Region "Region"
    ''' <summary>
    ''' Unlike client and product, the depot filter has no companion nullable identifier property
    ''' here.
    ''' </summary>
    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label
#End Region

#Region "Grid"
    ''' <summary>
    ''' Used only as a container for Shared column properties and never instantiated in this class.
    ''' Because the properties are Shared, each new Fields instance overwrites the same column
    ''' objects, which all instances then see. Friend limits its use to this assembly.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Hidden bookkeeping columns, all created with Hidden permission and no caption.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn


        ''' <summary>
        ''' Hidden identifier columns whose names come from the silo field constants.
        ''' </summary>
        Public Shared Property BrokingBondedStockID As GridColumn

        Public Shared Property ClientID As GridColumn

        Public Shared Property LocationID As GridColumn

        Public Shared Property ProductID As GridColumn

        Public Shared Property TrafficLightID As GridColumn

        ''' <summary>
        ''' Visible ReadOnly text columns, listed in the same order as they are created in New.
        ''' </summary>
        Public Shared Property StockTypeName As GridColumn

        Public Shared Property ClientName As GridColumn
        Public Shared Property ProductFullName As GridColumn

        Public Shared Property LocationName As GridColumn

        Public Shared Property SalesOrderLineNoText As GridColumn

        Public Shared Property RotationNo As GridColumn
        Public Shared Property ItemQty As GridColumn

        Public Shared Property CurrentStockQty As GridColumn

        Public Shared Property ItemPriceExcVAT As GridColumn
        Public Shared Property TotalSellingValue As GridColumn

        Public Shared Property CommissionExcVAT As GridColumn

        Public Shared Property TotalBrokingClientValue As GridColumn


        Public Shared Property BatchSize As GridColumn


        ''' <summary>
        ''' The right-pinned button column, the only member of Button column type.
        ''' </summary>
        Public Shared Property EditBrokingBondedStockButton As GridColumn


    End Structure


    ''' <summary>
    ''' Created last in New from the Grid_Columns type. It is not placed inside GridTab by this
    ''' class.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#End Region

End Class
End Namespace
