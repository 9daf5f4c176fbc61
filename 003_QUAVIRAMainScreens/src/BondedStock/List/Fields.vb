Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace BondedStock.List

    ''' <summary>
    ''' Screen definition for the bonded stock list. The constructor creates every control, grid
    ''' column and the tab strip, all at construction. Only the members marked Implements are
    ''' reachable through IFields; the rest are read through this class.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' ReadOnly, so it can only be set in the constructor. In this class it is used only for
        ''' the tab strip's key handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Header Components"

        ''' <summary>
        ''' Only the title label is part of IFields. The subtitle and user info labels are reached
        ''' through this class.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Declared with Implements IFields.HeaderPanelSubTitleLabel, so code holding only the
        ''' IFields interface reaches this label as well as the title. Both labels are created once
        ''' in the constructor and never replaced anywhere in this class.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Also implements an IFields member. The label is built with AutoSize False and TopRight
        ''' alignment. It therefore keeps the size the layout gives it and draws its text against
        ''' the top-right corner instead of growing to fit the user text.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Components"

        ''' <summary>
        ''' Clear, Filter, Collapse and Expand are the four filter panel buttons. Each is given only
        ''' a caption and a height of 29, while the filter inputs use 23. None of the four gets a
        ''' Name or a permission type in the constructor, unlike the panel labels.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        ''' <summary>
        ''' No handler is attached in this class. The button and the IsFilter flags on the filter
        ''' controls are only created and configured here.
        ''' </summary>
        Public Property FilterPanelFilterButton As Button
        ''' <summary>
        ''' This label and FilterPanelCollapsedFilterLabel are two separate controls that carry the
        ''' same "Filters" caption. Changing the text or font on one leaves the other as it was.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Label
        ''' <summary>
        ''' This is the only label in the class given TextOrientation Vertical.
        ''' </summary>
        Public Property FilterPanelCollapsedFilterLabel As Label
        ''' <summary>
        ''' Its caption is "&lt;&lt;", the reverse of FilterPanelExpandButton's "&gt;&gt;". The
        ''' product and supplier selector buttons also use "&gt;&gt;", so the caption alone does not
        ''' tell these buttons apart.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Button
        ''' <summary>
        ''' Code that needs this button should go through the property and not match on the
        ''' "&gt;&gt;" caption, which three buttons here share.
        ''' </summary>
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' The label is created with an empty caption and a pale yellow colour. The three-argument
        ''' FromArgb takes red 255, green 247 and blue 91 and leaves alpha at 255. Nothing shows
        ''' until some code outside the constructor assigns a caption.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

#End Region

#Region "Screen Components"

        ''' <summary>
        ''' Initialised here and not part of IFields.
        ''' </summary>
        Public Property AppScreenID As Integer? = 208

        ''' <summary>
        ''' Assigned last in the constructor, after the Grid, and GridTab is its only tab.
        ''' </summary>
        Public Property Tabs As TabStrip
        ''' <summary>
        ''' Its Name, "Grid", is the same string given as the second TabStrip argument and as the
        ''' first argument of the Grid itself. Those three literals are not tied together by any
        ''' constant.
        ''' </summary>
        Public Property GridTab As Tab
        ''' <summary>
        ''' It is created with Name "ExportReport", which differs from the property name. Every
        ''' filter control, by contrast, gets a Name string equal to its own property name.
        ''' </summary>
        Public Property ExportReportButton As Button

#End Region

#Region "Filter Controls"

        ''' <summary>
        ''' A free-text search box with IsFilter True and height 23. The Name literal repeats the
        ''' property name, so renaming the property in code does not rename the control.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        ''' <summary>
        ''' Each filter label gets only a white caption and no Name. Each takes the same design
        ''' permission type as the control it labels, so changing one without the other would split
        ''' them.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox_Label As Label
        ''' <summary>
        ''' The depot filter. The grid keeps the matching LocationID as a hidden Whole_Number column
        ''' and shows LocationName under the caption "Depot".
        ''' </summary>
        Public Property LocationIDFilterComboBox As ComboBoxes.ComboBox
        ''' <summary>
        ''' Captioned "Depot:", matching the grid's LocationName caption and not the location
        ''' wording of the property.
        ''' </summary>
        Public Property LocationIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The product selector is a NonMaskedTextBox with IsFilter True. The nullable ProductID
        ''' property and ProductIDFilterSelector_Button sit beside it. The constructor does not link
        ''' any of the three to the others.
        ''' </summary>
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Nullable and never assigned in this class, so it stays Nothing until set from outside.
        ''' The text box beside it does not hold the ID.
        ''' </summary>
        Public Property ProductID As Integer?
        ''' <summary>
        ''' Created with only a caption, so its Name and height stay at whatever the Button type
        ''' gives by default.
        ''' </summary>
        Public Property ProductIDFilterSelector_Button As Button
        ''' <summary>
        ''' Captioned "Product:". Like the selector it labels, it is set to Transactional_No_Access
        ''' and not to Universal_No_Access.
        ''' </summary>
        Public Property ProductIDFilterSelector_Label As Label
        ''' <summary>
        ''' The product type filter. The grid has both a hidden ProductTypeID column and a visible
        ''' ProductTypeName column whose two-line caption reads "Product" over "Type".
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The category and sub category boxes each pair with a hidden ID column. Unlike product
        ''' type, neither has a visible name column in the grid.
        ''' </summary>
        Public Property ProductCategoryIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ProductCategoryIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Built the same way as the category box: Name equal to the property, IsFilter True,
        ''' height 23, and Universal_No_Access on both the box and its label.
        ''' </summary>
        Public Property ProductSubCategoryIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ProductSubCategoryIDFilterComboBox_Label As Label
        ''' <summary>
        ''' First of six product attribute check boxes: organic, biodynamic, fine wine, sparkling,
        ''' vegetarian and vegan. Each has a Disabled Checkbox column of the same name in
        ''' Grid_Columns, and none of them appears among the visible columns.
        ''' </summary>
        Public Property IsOrganicFilterCheckBox As CheckBoxes.CheckBox
        ''' <summary>
        ''' The caption "Organic?:" ends in a question mark and a colon. Every check box label in
        ''' this class follows that pattern, up to "In Stock Only?:".
        ''' </summary>
        Public Property IsOrganicFilterCheckBox_Label As Label
        ''' <summary>
        ''' Set up like the organic box, with its own Name and the hidden IsBiodynamic column as its
        ''' grid counterpart.
        ''' </summary>
        Public Property IsBiodynamicFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsBiodynamicFilterCheckBox_Label As Label
        ''' <summary>
        ''' Pairs with the hidden IsFineWine Checkbox column. The label caption splits the words as
        ''' "Fine Wine?:".
        ''' </summary>
        Public Property IsFineWineFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsFineWineFilterCheckBox_Label As Label
        ''' <summary>
        ''' Pairs with the hidden IsSparkling column.
        ''' </summary>
        Public Property IsSparklingFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsSparklingFilterCheckBox_Label As Label
        ''' <summary>
        ''' The vegetarian and vegan boxes are separate controls. Nothing in this class keeps their
        ''' checked states in step with each other.
        ''' </summary>
        Public Property IsVegetarianFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsVegetarianFilterCheckBox_Label As Label
        Public Property IsVeganFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsVeganFilterCheckBox_Label As Label
        ''' <summary>
        ''' The producer filter. The grid keeps ProducerID hidden and also has a ProducerName
        ''' column. That column is created Disabled with no caption, unlike the other name columns
        ''' in the visible block.
        ''' </summary>
        Public Property ProducerIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ProducerIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The region filter. Both the control and its hidden column carry the FilterRegion prefix,
        ''' and the grid has no region name column to show.
        ''' </summary>
        Public Property FilterRegionIDFilterComboBox As ComboBoxes.ComboBox
        Public Property FilterRegionIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The colour filter. It pairs with the hidden ColourID Whole_Number column, and the grid
        ''' has no visible colour column.
        ''' </summary>
        Public Property ColourIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ColourIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The supplier selector, built like the product selector: a NonMaskedTextBox, the nullable
        ''' SupplierID property and a "&gt;&gt;" button, with Transactional_No_Access on the box and
        ''' its label. The grid shows the supplier as SupplierName, captioned "Supplier".
        ''' </summary>
        Public Property SupplierIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Nullable and never assigned in this class, so it stays Nothing until set from outside.
        ''' </summary>
        Public Property SupplierID As Integer?
        ''' <summary>
        ''' Caption only, exactly as with ProductIDFilterSelector_Button.
        ''' </summary>
        Public Property SupplierIDFilterSelector_Button As Button
        ''' <summary>
        ''' Set to Transactional_No_Access, matching the selector it labels.
        ''' </summary>
        Public Property SupplierIDFilterSelector_Label As Label
        ''' <summary>
        ''' Four agency/vindies check boxes, each with a same-named flag column in Grid_Columns.
        ''' </summary>
        Public Property IsAgencyFilterCheckBox As CheckBoxes.CheckBox
        ''' <summary>
        ''' Captioned "Agency?:" and set to Universal_No_Access like its check box.
        ''' </summary>
        Public Property IsAgencyFilterCheckBox_Label As Label
        ''' <summary>
        ''' Pairs with the hidden IsVindies Checkbox column.
        ''' </summary>
        Public Property IsVindiesFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsVindiesFilterCheckBox_Label As Label
        ''' <summary>
        ''' The combined "Agency Or Vindies" box is its own control with its own IsAgencyOrVindies
        ''' column. Its checked state is not derived here from the agency and vindies boxes.
        ''' </summary>
        Public Property IsAgencyOrVindiesFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsAgencyOrVindiesFilterCheckBox_Label As Label
        ''' <summary>
        ''' Also independent of the other three agency/vindies boxes. The constructor gives no rule
        ''' that keeps the four mutually consistent when several are ticked.
        ''' </summary>
        Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBoxes.CheckBox
        ''' <summary>
        ''' The caption reads "Not Agency Or Vindies?:", while the control and its grid column use
        ''' the NotAgencyAndNotVindies wording.
        ''' </summary>
        Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label
        ''' <summary>
        ''' The variety filter. It pairs with a hidden FilterVarietyID column, and no variety name
        ''' is shown in the grid.
        ''' </summary>
        Public Property FilterVarietyIDFilterComboBox As ComboBoxes.ComboBox
        Public Property FilterVarietyIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Both numeric filters are Of Integer boxes with the same bounds. Only the purchase order
        ''' box has placeholder text.
        ''' </summary>
        Public Property VintageFilterTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        ''' <summary>
        ''' Captioned "Vintage:". The box formats with "d0", while the grid's Vintage column
        ''' displays with an all-# custom format.
        ''' </summary>
        Public Property VintageFilterTextBox_Label As Label
        ''' <summary>
        ''' Pairs with the hidden PurchaseOrderNo Whole_Number column. It is the only filter whose
        ''' Integer type matches an ID-style column that the user types into directly.
        ''' </summary>
        Public Property PurchaseOrderNoFilterTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        ''' <summary>
        ''' Captioned "Purchase Order No:", with Universal_No_Access like its box.
        ''' </summary>
        Public Property PurchaseOrderNoFilterTextBox_Label As Label
        ''' <summary>
        ''' Captioned "In Stock Only?" on screen. The matching grid column is IsNonZeroStock.
        ''' </summary>
        Public Property IsNonZeroStockFilterCheckBox As CheckBoxes.CheckBox
        ''' <summary>
        ''' The last filter label built in the constructor. The grid column assignments follow
        ''' directly after it.
        ''' </summary>
        Public Property IsNonZeroStockFilterCheckBox_Label As Label

#End Region

#Region "Grid Component"

        ''' <summary>
        ''' Created after every Grid_Columns member and before Tabs. It is built from the
        ''' structure's type, the PURCHASEORDERLINEID field name and the "Investment Stock" group.
        ''' </summary>
        Public Property Grid As Grid

#End Region


        ''' <summary>
        ''' Column set for Grid, which receives it as GetType(Grid_Columns) and not as an instance.
        ''' The members are Shared, so there is one set per application, not per Fields. Every new
        ''' Fields reassigns all of them in its constructor, replacing the columns any earlier
        ''' instance set.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Being Shared, these six bookkeeping properties hold Nothing until the first Fields
            ''' constructor runs. Reading them before any Fields exists yields Nothing.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Hidden ID and flag columns, in alphabetical order. They are created Disabled in the
            ''' constructor.
            ''' </summary>
            Public Shared Property ColourID As GridColumn
            ''' <summary>
            ''' Filled from BondedStockPurchaseSummary.Fields.FILTERREGIONID, the same spelling as
            ''' the property apart from case, as with every data column here.
            ''' </summary>
            Public Shared Property FilterRegionID As GridColumn
            Public Shared Property FilterVarietyID As GridColumn
            ''' <summary>
            ''' The four agency/vindies flags are separate Checkbox columns, each read from its own
            ''' field constant rather than computed from the others.
            ''' </summary>
            Public Shared Property IsAgency As GridColumn
            Public Shared Property IsAgencyOrVindies As GridColumn
            Public Shared Property IsBiodynamic As GridColumn
            Public Shared Property IsFineWine As GridColumn
            Public Shared Property IsNonZeroStock As GridColumn
            Public Shared Property IsNotAgencyAndNotVindies As GridColumn
            Public Shared Property IsOrganic As GridColumn
            Public Shared Property IsSparkling As GridColumn
            Public Shared Property IsVegan As GridColumn
            Public Shared Property IsVegetarian As GridColumn
            Public Shared Property IsVindies As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProductCategoryID As GridColumn
            ''' <summary>
            ''' Holds the product key from PRODUCTID. The product text the user sees comes from the
            ''' separate ProductFullName column.
            ''' </summary>
            Public Shared Property ProductID As GridColumn
            ''' <summary>
            ''' ProductPriceID, PurchaseOrderID and PurchaseOrderLineID are the hidden columns that
            ''' no filter control pairs with.
            ''' </summary>
            Public Shared Property ProductPriceID As GridColumn
            Public Shared Property ProductSubCategoryID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property PurchaseOrderLineID As GridColumn
            ''' <summary>
            ''' A Whole_Number column, in step with the Of Integer filter box that pairs with it.
            ''' </summary>
            Public Shared Property PurchaseOrderNo As GridColumn
            Public Shared Property SupplierID As GridColumn

            ''' <summary>
            ''' Visible columns, listed in the order they are created in the constructor.
            ''' </summary>
            Public Shared Property ProductFullName As GridColumn
            ''' <summary>
            ''' ProducerName is listed in the visible group, yet it is the only member of that group
            ''' created Disabled, with no caption and no security group.
            ''' </summary>
            Public Shared Property ProducerName As GridColumn
            ''' <summary>
            ''' CurrentStockQty and CurrentStockValue are the only two columns given a Sum summary,
            ''' so they are the only totals the grid is asked to show.
            ''' </summary>
            Public Shared Property CurrentStockQty As GridColumn
            ''' <summary>
            ''' Only this separator is pinned left. The other four separators are unpinned and
            ''' scroll with the data.
            ''' </summary>
            Public Shared Property PostSeparator5145 As GridColumn
            ''' <summary>
            ''' The visible text columns pass Nothing as the width and put a number in the eleventh
            ''' argument. Columns with a numeric format give a width from 60 to 100 in the fourth
            ''' argument instead.
            ''' </summary>
            Public Shared Property ProductTypeName As GridColumn
            ''' <summary>
            ''' A Whole_Number column, 60 wide and right aligned, with no summary.
            ''' </summary>
            Public Shared Property Vintage As GridColumn
            ''' <summary>
            ''' Captioned "Depot", the same word used on the depot filter label.
            ''' </summary>
            Public Shared Property LocationName As GridColumn
            ''' <summary>
            ''' The visible counterpart of the supplier selector, with 50 in the eleventh argument,
            ''' like LocationName.
            ''' </summary>
            Public Shared Property SupplierName As GridColumn
            ''' <summary>
            ''' Captioned "Volume (l)" and typed Whole_Number, even though its display format allows
            ''' up to three decimals.
            ''' </summary>
            Public Shared Property ProductVolume As GridColumn
            ''' <summary>
            ''' Captioned "Case Size" on two lines and formatted "n0" in both slots.
            ''' </summary>
            Public Shared Property BatchSize As GridColumn
            ''' <summary>
            ''' Carries no format strings and no summary, so the code is shown as the text it holds.
            ''' </summary>
            Public Shared Property CurrencyCode As GridColumn
            ''' <summary>
            ''' Its format has no currency symbol, so the figure appears bare beside the separate
            ''' CurrencyCode column.
            ''' </summary>
            Public Shared Property BatchCostPrice As GridColumn
            ''' <summary>
            ''' Shown and totalled with "c2", unlike BatchCostPrice, which prints plain numbers.
            ''' </summary>
            Public Shared Property CurrentStockValue As GridColumn
            ''' <summary>
            ''' Separates the cost and stock value block from the two selling price columns.
            ''' </summary>
            Public Shared Property PostSeparator5147 As GridColumn
            ''' <summary>
            ''' Item and case selling prices both use "c2" in both format slots and have no summary.
            ''' </summary>
            Public Shared Property ItemSellingPrice As GridColumn
            Public Shared Property BatchSellingPrice As GridColumn
            ''' <summary>
            ''' Separates the selling prices from the rotation number.
            ''' </summary>
            Public Shared Property PostSeparator5139 As GridColumn
            Public Shared Property RotationNo As GridColumn
            ''' <summary>
            ''' Separates the rotation number from the purchase order block.
            ''' </summary>
            Public Shared Property PostSeparator5169 As GridColumn
            ''' <summary>
            ''' The only column aligned MiddleCenter; every other aligned column uses MiddleRight or
            ''' MiddleLeft.
            ''' </summary>
            Public Shared Property OrderDateTime As GridColumn
            ''' <summary>
            ''' A text column captioned "Original Order No" on two lines, with 41 in the eleventh
            ''' argument.
            ''' </summary>
            Public Shared Property PurchaseOrderLineNoText As GridColumn
            ''' <summary>
            ''' Uses "n0", so unlike the quantity columns after the next separator it shows no
            ''' decimal places.
            ''' </summary>
            Public Shared Property OriginalPurchaseQty As GridColumn
            ''' <summary>
            ''' Separates the original order figures from the six stock movement quantities.
            ''' </summary>
            Public Shared Property PostSeparator5158 As GridColumn
            ''' <summary>
            ''' PurchaseStockReturnQty through DutyUnpaidQty are six quantity columns. Each is 90
            ''' wide, right aligned, has no summary and uses the volume-style formats.
            ''' </summary>
            Public Shared Property PurchaseStockReturnQty As GridColumn
            Public Shared Property NetBondedSaleQty As GridColumn
            Public Shared Property DutyPaidSaleFromBondQty As GridColumn
            Public Shared Property DutyPaidRedemptionQty As GridColumn
            Public Shared Property CurrentDutyPaidQty As GridColumn
            Public Shared Property DutyUnpaidQty As GridColumn
            ''' <summary>
            ''' The only column pinned right and the only one of type DropDown_Button.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

        ''' <summary>
        ''' Builds everything in a fixed order: header, filter panel controls, filter fields, grid
        ''' columns, then the Grid, and last the tab strip.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Must stay ahead of the Tabs setup at the end of this constructor, which passes _cfg
            ' to UseCustomKeyHandlers. Moving it later would hand over Nothing.
            _cfg = configuration

            ' A fixed 14-point white caption. GridTab's caption repeats the same text as a
            ' separate literal, so the two have to be edited together to stay alike.
            HeaderPanelTitleLabel = New Label With {
                                                    .Font = StyleHelper.GetFont(14.0!),
                                                    .ForeColor = Color.White,
                                                    .Caption = "Bonded Stock Overview"
                                                   }

            ' No caption is set here, so it starts with the Label's default until assigned
            ' elsewhere.
            HeaderPanelSubTitleLabel = New Label With {
                                                       .Font = StyleHelper.GetFont(12.0!),
                                                       .ForeColor = Color.Yellow
                                                      }

            ' The caption is concatenated once, here. It keeps the user name and role as they were
            ' at construction and does not follow later changes.
            HeaderPanelUserInfoLabel = New Label With {
                                                       .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                       .AutoSize = False,
                                                       .Font = StyleHelper.GetFont(8.25!),
                                                       .ForeColor = Color.White,
                                                       .TextAlignment = System.Drawing.ContentAlignment.TopRight
                                                      }

            ' Uses the same 14-point white styling as the header title.
            FilterPanelExpandedFilterLabel = New Label With {
                                                             .Caption = "Filters",
                                                             .Font = StyleHelper.GetFont(14.0!),
                                                             .ForeColor = Color.White
                                                            }

            ' Same caption, font and colour as the expanded label. Only the vertical text
            ' orientation differs.
            FilterPanelCollapsedFilterLabel = New Label With {
                                                              .Caption = "Filters",
                                                              .Font = StyleHelper.GetFont(14.0!),
                                                              .ForeColor = Color.White,
                                                              .TextOrientation = Orientation.Vertical
                                                             }

            ' Caption "<<" at height 29, with no Name set.
            FilterPanelCollapseButton = New Button With {
                                                         .Caption = "<<",
                                                         .Height = 29
                                                        }

            ' Caption ">>" at height 29; the selector buttons built later reuse the same caption
            ' at default height.
            FilterPanelExpandButton = New Button With {
                                                       .Caption = ">>",
                                                       .Height = 29
                                                      }

            ' Under the WinForms ampersand convention, "&Filter" marks F, "C&lear" marks l and
            ' "E&xport to Excel" marks x as access keys, so the three letters do not collide.
            FilterPanelFilterButton = New Button With {
                                                       .Caption = "&Filter",
                                                       .Height = 29
                                                      }

            ' Same height as the other panel buttons. Its caption's marked letter is l, not C.
            FilterPanelClearButton = New Button With {
                                                      .Caption = "C&lear",
                                                      .Height = 29
                                                     }

            ' Starts with an empty caption. Bold 8-point text, smaller than the other filter panel
            ' labels.
            Filter_ValidationLabel = New Label With {
                                                     .Caption = "",
                                                     .Font = StyleHelper.GetFont(8.0!, True),
                                                     .ForeColor = Color.FromArgb(255, 247, 91)
                                                    }

            ' These three panel labels, like each filter control and its label below, get
            ' Universal_No_Access as their design permission type.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ' Each permission is set after the object initializer, through ControlPermissions,
            ' because it is a property of that sub-object and not of the label itself.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The tab is named "Grid", the same string later passed to TabStrip and used as the
            ' Grid's own name.
            GridTab = New Tab With {
                                    .Name = "Grid",
                                    .Caption = "Bonded Stock Overview"
                                   }
            ' "Investment Stock" is the group shared by this tab, the export button, the Grid and
            ' every visible data column. Groups are matched as plain strings, so a misspelling
            ' here names a different group.
            GridTab.ControlPermissions.SecurityGroup = "Investment Stock"

            ' IsDataAction is False, unlike the default a button would otherwise get. The button
            ' shares the "Investment Stock" group with the tab.
            ExportReportButton = New Button With {
                                                  .Caption = "E&xport to Excel",
                                                  .Name = "ExportReport",
                                                  .Height = 29,
                                                  .IsDataAction = False
                                                 }
            ' The button joins the tab's security group, but no DesignPermissionType is set on it,
            ' unlike the filter controls.
            ExportReportButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Unlike the other filters, the search box has no matching column in Grid_Columns.
            DBSearchTextFilterTextBox = New NonMaskedTextBox With {
                                                                   .Name = "DBSearchTextFilterTextBox",
                                                                   .IsFilter = True,
                                                                   .Height = 23
                                                                  }

            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ' Captioned "Search:". It is the only filter label whose control has no grid column
            ' counterpart.
            DBSearchTextFilterTextBox_Label = New Label With {
                                                              .ForeColor = Color.White,
                                                              .Caption = "Search:"
                                                             }
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The depot box: IsFilter True, height 23 and a Name equal to the property.
            LocationIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                     .Name = "LocationIDFilterComboBox",
                                                                     .IsFilter = True,
                                                                     .Height = 23
                                                                    }

            ' Universal_No_Access, the design permission type shared by every filter except the
            ' two selectors.
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            LocationIDFilterComboBox_Label = New Label With {
                                                             .ForeColor = Color.White,
                                                             .Caption = "Depot:"
                                                            }
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The product selector is a NonMaskedTextBox, not a combo box. The ID it stands for is
            ' kept in the separate ProductID property, not in the box's text.
            ProductIDFilterSelector = New NonMaskedTextBox With {
                                                                 .Name = "ProductIDFilterSelector",
                                                                 .IsFilter = True,
                                                                 .Height = 23
                                                                }

            ' The product and supplier selectors and their labels use Transactional_No_Access.
            ' Every other filter control and label uses Universal_No_Access.
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Transactional_No_Access
            ' The label gets its Transactional_No_Access on the line after construction, the same
            ' way as the selector above.
            ProductIDFilterSelector_Label = New Label With {
                                                            .ForeColor = Color.White,
                                                            .Caption = "Product:"
                                                           }
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Transactional_No_Access

            ' The ">>" button gets no Name, Height, IsFilter flag or permission setting. Only its
            ' caption is set.
            ProductIDFilterSelector_Button = New Button With {.Caption = ">>"}

            ' The product type box, set up the same way as the depot box.
            ProductTypeIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                        .Name = "ProductTypeIDFilterComboBox",
                                                                        .IsFilter = True,
                                                                        .Height = 23
                                                                       }

            ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ProductTypeIDFilterComboBox_Label = New Label With {
                                                                .ForeColor = Color.White,
                                                                .Caption = "Product Type:"
                                                               }
            ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The category box; its column counterpart is ProductCategoryID.
            ProductCategoryIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                            .Name = "ProductCategoryIDFilterComboBox",
                                                                            .IsFilter = True,
                                                                            .Height = 23
                                                                           }

            ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ProductCategoryIDFilterComboBox_Label = New Label With {
                                                                    .ForeColor = Color.White,
                                                                    .Caption = "Product Category:"
                                                                   }
            ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The sub category box; its column counterpart is ProductSubCategoryID.
            ProductSubCategoryIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                               .Name = "ProductSubCategoryIDFilterComboBox",
                                                                               .IsFilter = True,
                                                                               .Height = 23
                                                                              }

            ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ProductSubCategoryIDFilterComboBox_Label = New Label With {
                                                                       .ForeColor = Color.White,
                                                                       .Caption = "Product Sub Category:"
                                                                      }
            ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' Each attribute check box is built from the same three settings: its own Name,
            ' IsFilter True and height 23.
            IsOrganicFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                    .Name = "IsOrganicFilterCheckBox",
                                                                    .IsFilter = True,
                                                                    .Height = 23
                                                                   }

            IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsOrganicFilterCheckBox_Label = New Label With {
                                                            .ForeColor = Color.White,
                                                            .Caption = "Organic?:"
                                                           }
            IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' Same settings as the organic box, with its own Name.
            IsBiodynamicFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                       .Name = "IsBiodynamicFilterCheckBox",
                                                                       .IsFilter = True,
                                                                       .Height = 23
                                                                      }

            IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsBiodynamicFilterCheckBox_Label = New Label With {
                                                               .ForeColor = Color.White,
                                                               .Caption = "Biodynamic?:"
                                                              }
            IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The fine wine box; its column is IsFineWine.
            IsFineWineFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                     .Name = "IsFineWineFilterCheckBox",
                                                                     .IsFilter = True,
                                                                     .Height = 23
                                                                    }

            IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsFineWineFilterCheckBox_Label = New Label With {
                                                             .ForeColor = Color.White,
                                                             .Caption = "Fine Wine?:"
                                                            }
            IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The sparkling box; its column is IsSparkling.
            IsSparklingFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                      .Name = "IsSparklingFilterCheckBox",
                                                                      .IsFilter = True,
                                                                      .Height = 23
                                                                     }

            IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsSparklingFilterCheckBox_Label = New Label With {
                                                              .ForeColor = Color.White,
                                                              .Caption = "Sparkling?:"
                                                             }
            IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The vegetarian box; its column is IsVegetarian.
            IsVegetarianFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                       .Name = "IsVegetarianFilterCheckBox",
                                                                       .IsFilter = True,
                                                                       .Height = 23
                                                                      }

            IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsVegetarianFilterCheckBox_Label = New Label With {
                                                               .ForeColor = Color.White,
                                                               .Caption = "Vegetarian?:"
                                                              }
            IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The vegan box; its column is IsVegan.
            IsVeganFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                  .Name = "IsVeganFilterCheckBox",
                                                                  .IsFilter = True,
                                                                  .Height = 23
                                                                 }

            IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsVeganFilterCheckBox_Label = New Label With {
                                                          .ForeColor = Color.White,
                                                          .Caption = "Vegan?:"
                                                         }
            IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The producer box; its hidden column is ProducerID.
            ProducerIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                     .Name = "ProducerIDFilterComboBox",
                                                                     .IsFilter = True,
                                                                     .Height = 23
                                                                    }

            ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ProducerIDFilterComboBox_Label = New Label With {
                                                             .ForeColor = Color.White,
                                                             .Caption = "Producer:"
                                                            }
            ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The region box; its hidden column is FilterRegionID.
            FilterRegionIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                         .Name = "FilterRegionIDFilterComboBox",
                                                                         .IsFilter = True,
                                                                         .Height = 23
                                                                        }

            FilterRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            FilterRegionIDFilterComboBox_Label = New Label With {
                                                                 .ForeColor = Color.White,
                                                                 .Caption = "Region:"
                                                                }
            FilterRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The colour box; its hidden column is ColourID.
            ColourIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                   .Name = "ColourIDFilterComboBox",
                                                                   .IsFilter = True,
                                                                   .Height = 23
                                                                  }

            ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            ColourIDFilterComboBox_Label = New Label With {
                                                           .ForeColor = Color.White,
                                                           .Caption = "Colour:"
                                                          }
            ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The supplier selector, a NonMaskedTextBox like the product one. It is given
            ' Transactional_No_Access on the next line.
            SupplierIDFilterSelector = New NonMaskedTextBox With {
                                                                  .Name = "SupplierIDFilterSelector",
                                                                  .IsFilter = True,
                                                                  .Height = 23
                                                                 }

            SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Transactional_No_Access
            SupplierIDFilterSelector_Label = New Label With {
                                                             .ForeColor = Color.White,
                                                             .Caption = "Supplier:"
                                                            }
            SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Transactional_No_Access

            ' Set up like the product selector button: caption only, with no Name, Height,
            ' IsFilter flag or permission setting.
            SupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}

            ' The agency box, first of the four agency/vindies check boxes built in a row.
            IsAgencyFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                   .Name = "IsAgencyFilterCheckBox",
                                                                   .IsFilter = True,
                                                                   .Height = 23
                                                                  }

            IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsAgencyFilterCheckBox_Label = New Label With {
                                                           .ForeColor = Color.White,
                                                           .Caption = "Agency?:"
                                                          }
            IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The vindies box; its column is IsVindies.
            IsVindiesFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                    .Name = "IsVindiesFilterCheckBox",
                                                                    .IsFilter = True,
                                                                    .Height = 23
                                                                   }

            IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsVindiesFilterCheckBox_Label = New Label With {
                                                            .ForeColor = Color.White,
                                                            .Caption = "Vindies?:"
                                                           }
            IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The combined agency-or-vindies box, with its own Name and column.
            IsAgencyOrVindiesFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                            .Name = "IsAgencyOrVindiesFilterCheckBox",
                                                                            .IsFilter = True,
                                                                            .Height = 23
                                                                           }

            IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsAgencyOrVindiesFilterCheckBox_Label = New Label With {
                                                                    .ForeColor = Color.White,
                                                                    .Caption = "Agency Or Vindies?:"
                                                                   }
            IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The longest Name in the class, repeated exactly from the property name like the
            ' others.
            IsNotAgencyAndNotVindiesFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                                   .Name = "IsNotAgencyAndNotVindiesFilterCheckBox",
                                                                                   .IsFilter = True,
                                                                                   .Height = 23
                                                                                  }

            IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsNotAgencyAndNotVindiesFilterCheckBox_Label = New Label With {
                                                                           .ForeColor = Color.White,
                                                                           .Caption = "Not Agency Or Vindies?:"
                                                                          }
            IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The variety box; its hidden column is FilterVarietyID.
            FilterVarietyIDFilterComboBox = New ComboBoxes.ComboBox With {
                                                                          .Name = "FilterVarietyIDFilterComboBox",
                                                                          .IsFilter = True,
                                                                          .Height = 23
                                                                         }

            FilterVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            FilterVarietyIDFilterComboBox_Label = New Label With {
                                                                  .ForeColor = Color.White,
                                                                  .Caption = "Variety:"
                                                                 }
            FilterVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' MinValue and MaxValue are Decimal literals kept inside the Integer range.
            ' 2,000,000,000 is below Integer.MaxValue (2,147,483,647), so a value at either bound
            ' still fits this Of Integer box. The bounds also allow zero and negative entries.
            ' "d0" prints an integer with no group separator, so 2015 stays "2015".
            VintageFilterTextBox = New MaskedNumericTextBox(Of Integer) With {
                                                                              .Name = "VintageFilterTextBox",
                                                                              .FormatString = "d0",
                                                                              .MinValue = -2000000000D,
                                                                              .MaxValue = 2000000000D,
                                                                              .IsFilter = True,
                                                                              .Height = 23
                                                                             }

            ' The vintage box and its label take Universal_No_Access, while the grid's visible
            ' Vintage column uses Transactional_No_Access.
            VintageFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            VintageFilterTextBox_Label = New Label With {
                                                         .ForeColor = Color.White,
                                                         .Caption = "Vintage:"
                                                        }
            VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' Built with a With block instead of an object initializer. The content matches the
            ' vintage box except for PlaceholderText, which no other filter sets.
            Dim purchaseOrderNoTextBox As New MaskedNumericTextBox(Of Integer)
            ' Every setting goes on the local variable before the property sees the box.
            With purchaseOrderNoTextBox
                .Name = "PurchaseOrderNoFilterTextBox"
                .FormatString = "d0"
                .MinValue = -2000000000D
                .MaxValue = 2000000000D
                ' This is the only filter setting that is not repeated in the vintage box above.
                .PlaceholderText = "Super Filter"
                .IsFilter = True
                .Height = 23
            End With
            ' Assigned to the property only after every setting is made, so the property never
            ' holds a partly set-up box.
            PurchaseOrderNoFilterTextBox = purchaseOrderNoTextBox

            ' The same permission type as the vintage box and its label.
            PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            PurchaseOrderNoFilterTextBox_Label = New Label With {
                                                                 .ForeColor = Color.White,
                                                                 .Caption = "Purchase Order No:"
                                                                }
            PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' The in-stock check box, last of the filter controls, paired with the hidden
            ' IsNonZeroStock column.
            IsNonZeroStockFilterCheckBox = New CheckBoxes.CheckBox With {
                                                                         .Name = "IsNonZeroStockFilterCheckBox",
                                                                         .IsFilter = True,
                                                                         .Height = 23
                                                                        }

            IsNonZeroStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access
            IsNonZeroStockFilterCheckBox_Label = New Label With {
                                                                 .ForeColor = Color.White,
                                                                 .Caption = "In Stock Only?:"
                                                                }
            IsNonZeroStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal_No_Access

            ' Row bookkeeping columns, named by string literals rather than from
            ' BondedStockPurchaseSummary.Fields. All are Disabled text columns with no caption.
            ' Only COLUMN_ERRORBUTTON has a width (21) and a pinned position (left).
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text_Regular, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text_Regular, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text_Regular, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text_Regular, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text_Regular, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Disabled)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text_Regular, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            ' Each ID or flag column from here to SupplierID is Disabled and has no caption. Every
            ' filter control except the search box and the vintage box has a matching column here:
            ' the depot, product, product type, category, sub category, producer, region, colour,
            ' supplier and variety IDs, every flag check box, and the purchase order number.
            Grid_Columns.ColourID = New GridColumn(BondedStockPurchaseSummary.Fields.COLOURID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            ' The region and variety ID columns are Whole_Number like every other ID column.
            Grid_Columns.FilterRegionID = New GridColumn(BondedStockPurchaseSummary.Fields.FILTERREGIONID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.FilterVarietyID = New GridColumn(BondedStockPurchaseSummary.Fields.FILTERVARIETYID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            ' Flag columns use ColumnType.Checkbox, while the ID and number columns use
            ' Whole_Number.
            Grid_Columns.IsAgency = New GridColumn(BondedStockPurchaseSummary.Fields.ISAGENCY, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsAgencyOrVindies = New GridColumn(BondedStockPurchaseSummary.Fields.ISAGENCYORVINDIES, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsBiodynamic = New GridColumn(BondedStockPurchaseSummary.Fields.ISBIODYNAMIC, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsFineWine = New GridColumn(BondedStockPurchaseSummary.Fields.ISFINEWINE, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsNonZeroStock = New GridColumn(BondedStockPurchaseSummary.Fields.ISNONZEROSTOCK, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsNotAgencyAndNotVindies = New GridColumn(BondedStockPurchaseSummary.Fields.ISNOTAGENCYANDNOTVINDIES, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsOrganic = New GridColumn(BondedStockPurchaseSummary.Fields.ISORGANIC, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsSparkling = New GridColumn(BondedStockPurchaseSummary.Fields.ISSPARKLING, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsVegan = New GridColumn(BondedStockPurchaseSummary.Fields.ISVEGAN, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsVegetarian = New GridColumn(BondedStockPurchaseSummary.Fields.ISVEGETARIAN, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.IsVindies = New GridColumn(BondedStockPurchaseSummary.Fields.ISVINDIES, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.LocationID = New GridColumn(BondedStockPurchaseSummary.Fields.LOCATIONID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.ProducerID = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCERID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.ProductCategoryID = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTCATEGORYID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.ProductID = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.ProductPriceID = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTPRICEID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.ProductSubCategoryID = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTSUBCATEGORYID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.ProductTypeID = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTTYPEID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            ' Like PurchaseOrderLineID below it, this column has no filter control.
            ' PurchaseOrderNo, further down, pairs with the purchase order number box.
            Grid_Columns.PurchaseOrderID = New GridColumn(BondedStockPurchaseSummary.Fields.PURCHASEORDERID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.PurchaseOrderLineID = New GridColumn(BondedStockPurchaseSummary.Fields.PURCHASEORDERLINEID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.PurchaseOrderNo = New GridColumn(BondedStockPurchaseSummary.Fields.PURCHASEORDERNO, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            Grid_Columns.SupplierID = New GridColumn(BondedStockPurchaseSummary.Fields.SUPPLIERID, ColumnType.Whole_Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            ' The left-pinned block is the error button, this column, CurrentStockQty and
            ' PostSeparator5145. Adding another pinned-left column changes what stays fixed while
            ' scrolling.
            Grid_Columns.ProductFullName = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTFULLNAME, ColumnType.Text_Regular, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.Transactional_No_Access, False, False, False, False, 156, Nothing, Nothing, "Investment Stock")
            ' Built with the short six-argument form and created Disabled, unlike the captioned
            ' data columns around it.
            Grid_Columns.ProducerName = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCERNAME, ColumnType.Text_Regular, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Disabled)
            ' Pinned left with a Sum summary. Under en-GB, rows of 12 and 1,200 show a total of
            ' "1,212" in "n0". The vbCrLf in the caption splits the header over two lines, as in
            ' the other two-line captions here.
            Grid_Columns.CurrentStockQty = New GridColumn(BondedStockPurchaseSummary.Fields.CURRENTSTOCKQTY, ColumnType.Whole_Number, "Stock" & vbCrLf & "Items", 60, PinnedColumnPosition.Left, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0")
            ' Separator columns use ColumnType.ColumnSeparator with a width of 5. Their names are
            ' literals, not data fields, and each name is distinct.
            Grid_Columns.PostSeparator5145 = New GridColumn("PostSeparator5145", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Transactional_No_Access)
            ' Its caption splits over two lines through vbCrLf, and the eleventh argument is 25,
            ' the same as RotationNo.
            Grid_Columns.ProductTypeName = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTTYPENAME, ColumnType.Text_Regular, "Product" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, 25, Nothing, Nothing, "Investment Stock")
            ' The display format is a run of "#" placeholders with no comma, so 2015 shows as
            ' "2015" and not "2,015" as "n0" would give. With an all-"#" custom format a value of
            ' 0 shows as an empty cell, not "0". The second format, "d0", also has no separator.
            Grid_Columns.Vintage = New GridColumn(BondedStockPurchaseSummary.Fields.VINTAGE, ColumnType.Whole_Number, "Vintage", 60, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0")
            ' Depot name text column, with 50 in the eleventh argument.
            Grid_Columns.LocationName = New GridColumn(BondedStockPurchaseSummary.Fields.LOCATIONNAME, ColumnType.Text_Regular, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, 50, Nothing, Nothing, "Investment Stock")
            ' Supplier name text column, set up exactly like the depot column apart from field and
            ' caption.
            Grid_Columns.SupplierName = New GridColumn(BondedStockPurchaseSummary.Fields.SUPPLIERNAME, ColumnType.Text_Regular, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, 50, Nothing, Nothing, "Investment Stock")
            ' Custom format with group separators, at least one integer digit and up to three
            ' optional decimals, where trailing zeros and a bare point are dropped. For example
            ' 1500 shows "1,500", 0.75 shows "0.75" and 2 shows "2". The same pair of formats is
            ' used by the quantity columns further down.
            Grid_Columns.ProductVolume = New GridColumn(BondedStockPurchaseSummary.Fields.PRODUCTVOLUME, ColumnType.Whole_Number, "Volume (l)", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' Case size in "n0": 12 shows "12" and 1200 shows "1,200" under en-GB.
            Grid_Columns.BatchSize = New GridColumn(BondedStockPurchaseSummary.Fields.BATCHSIZE, ColumnType.Whole_Number, "Case" & vbCrLf & "Size", 60, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0")
            ' The caption is empty. The column sits directly before Case Cost.
            Grid_Columns.CurrencyCode = New GridColumn(BondedStockPurchaseSummary.Fields.CURRENCYCODE, ColumnType.Text_Regular, "", Nothing, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, 3, Nothing, Nothing, "Investment Stock")
            ' Unlike the volume and quantity formats, ".00" always prints two decimals. For
            ' example 1234.5 shows "1,234.50" and 7 shows "7.00".
            Grid_Columns.BatchCostPrice = New GridColumn(BondedStockPurchaseSummary.Fields.BATCHCOSTPRICE, ColumnType.Whole_Number, "Case Cost", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2")
            ' Totalled with "c2", which takes its currency symbol and separators from the current
            ' culture, not from the CurrencyCode column. Under en-GB, 1234.5 shows "£1,234.50".
            Grid_Columns.CurrentStockValue = New GridColumn(BondedStockPurchaseSummary.Fields.CURRENTSTOCKVALUE, ColumnType.Whole_Number, "Stock" & vbCrLf & "Value", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2")
            ' Separates the stock value from the selling prices. It is unpinned, so it scrolls
            ' with them.
            Grid_Columns.PostSeparator5147 = New GridColumn("PostSeparator5147", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Transactional_No_Access)
            ' Item price in "c2" for both formats, with the currency symbol taken from the current
            ' culture: 12.5 shows "£12.50" under en-GB.
            Grid_Columns.ItemSellingPrice = New GridColumn(BondedStockPurchaseSummary.Fields.ITEMSELLINGPRICE, ColumnType.Whole_Number, "Item" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2")
            ' Case price, formatted like the item price and placed directly after it.
            Grid_Columns.BatchSellingPrice = New GridColumn(BondedStockPurchaseSummary.Fields.BATCHSELLINGPRICE, ColumnType.Whole_Number, "Case" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2")
            ' Separates the two selling prices from the rotation number.
            Grid_Columns.PostSeparator5139 = New GridColumn("PostSeparator5139", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Transactional_No_Access)
            ' Rotation number as plain text, with 25 in the eleventh argument.
            Grid_Columns.RotationNo = New GridColumn(BondedStockPurchaseSummary.Fields.ROTATIONNO, ColumnType.Text_Regular, "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, 25, Nothing, Nothing, "Investment Stock")
            ' Separates the rotation number from the purchase date column.
            Grid_Columns.PostSeparator5169 = New GridColumn("PostSeparator5169", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Transactional_No_Access)
            ' Declared as Text_Regular yet given the date pattern "dd MMM yyyy": two-digit day,
            ' abbreviated month name, four-digit year, centred in the cell.
            Grid_Columns.OrderDateTime = New GridColumn(BondedStockPurchaseSummary.Fields.ORDERDATETIME, ColumnType.Text_Regular, "Purchase" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy")
            ' Text column for the original order number, with 41 in the eleventh argument.
            Grid_Columns.PurchaseOrderLineNoText = New GridColumn(BondedStockPurchaseSummary.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text_Regular, "Original" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, 41, Nothing, Nothing, "Investment Stock")
            ' Original order quantity in "n0": whole numbers with group separators, so 1500 shows
            ' "1,500".
            Grid_Columns.OriginalPurchaseQty = New GridColumn(BondedStockPurchaseSummary.Fields.ORIGINALPURCHASEQTY, ColumnType.Whole_Number, "Original" & vbCrLf & "Order Qty", 60, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0")
            ' Separates the original order quantity from the movement quantities that follow.
            Grid_Columns.PostSeparator5158 = New GridColumn("PostSeparator5158", ColumnType.ColumnSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Transactional_No_Access)
            ' Like the other quantity columns from here to DutyUnpaidQty, it uses the volume
            ' column's formats, so values show up to three decimals with group separators.
            Grid_Columns.PurchaseStockReturnQty = New GridColumn(BondedStockPurchaseSummary.Fields.PURCHASESTOCKRETURNQTY, ColumnType.Whole_Number, "Stock Return", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' The second format here, lowercase "g3", keeps three significant digits. For example,
            ' 0.75 gives "0.75" and 2 gives "2", but 1500 gives "1.5e+03", because the general
            ' format switches to exponent form once the exponent reaches the precision.
            Grid_Columns.NetBondedSaleQty = New GridColumn(BondedStockPurchaseSummary.Fields.NETBONDEDSALEQTY, ColumnType.Whole_Number, "Bonded Sales", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' The caption spreads over two lines as "Duty Paid From" and "Bond Sales". The formats
            ' are the same pair as the other quantity columns.
            Grid_Columns.DutyPaidSaleFromBondQty = New GridColumn(BondedStockPurchaseSummary.Fields.DUTYPAIDSALEFROMBONDQTY, ColumnType.Whole_Number, "Duty Paid From" & vbCrLf & "Bond Sales", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' Captioned "Duty Paid" over "Redemptions", 90 wide and right aligned, with no
            ' summary.
            Grid_Columns.DutyPaidRedemptionQty = New GridColumn(BondedStockPurchaseSummary.Fields.DUTYPAIDREDEMPTIONQTY, ColumnType.Whole_Number, "Duty Paid" & vbCrLf & "Redemptions", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' Captioned "Duty Paid" over "Not Redeemed". It sits between the redemptions and the
            ' unpaid quantity.
            Grid_Columns.CurrentDutyPaidQty = New GridColumn(BondedStockPurchaseSummary.Fields.CURRENTDUTYPAIDQTY, ColumnType.Whole_Number, "Duty Paid" & vbCrLf & "Not Redeemed", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' The last data column before the right-pinned dropdown button, captioned "Duty
            ' Unpaid" over "Not Redeemed".
            Grid_Columns.DutyUnpaidQty = New GridColumn(BondedStockPurchaseSummary.Fields.DUTYUNPAIDQTY, ColumnType.Whole_Number, "Duty Unpaid" & vbCrLf & "Not Redeemed", 90, PinnedColumnPosition.None, PermissionType.Transactional_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3")
            ' Pinned right, opposite the left-pinned block. The column uses the "Universal Full
            ' Access" group, but each menu item names its own group: "Investment Stock", "Product
            ' Prices", "Products" or "Purchases". Each item can therefore be governed apart from
            ' the column and from the others.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDown_Button, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Universal_No_Access, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem)({
                New DropDownButtonMenuItem("GRID_VIEWCLIENTSTOCKBUTTON", "Client Stock Overview >>", ,
                                           "GridDropdownButton", "Investment Stock"
                                          ),
                New DropDownButtonMenuItem("GRID_EDITBONDEDSTOCKBUTTON", "Stock Movement History >>", ,
                                           "GridDropdownButton", "Investment Stock"
                                          ),
                New DropDownButtonMenuItem("GRID_EDITBONDEDSTOCK_DUTYONLYBUTTON", "Duty Payments >>", ,
                                           "GridDropdownButton", "Investment Stock"
                                          ),
                New DropDownButtonMenuItem("GRID_VIEWPRODUCTPRICEBUTTON", "Product Prices >>", ,
                                           "GridDropdownButton", "Product Prices"
                                          ),
                New DropDownButtonMenuItem("GRID_EDITPRODUCTPRICEBUTTON", "Edit Item Price >>", ,
                                           "GridDropdownButton", "Product Prices"
                                          ),
                New DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product Details >>", ,
                                           "GridDropdownButton", "Products"
                                          ),
                New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERBUTTON", "Original Purchase Order >>", ,
                                           "GridDropdownButton", "Purchases"
                                          )
               }))

            ' Built only after every Grid_Columns member has been assigned above, because the Grid
            ' gets the structure's type, whose Shared properties are Nothing until then. The third
            ' argument is the PURCHASEORDERLINEID field name, the same field as the hidden
            ' PurchaseOrderLineID column.
            Grid = New Grid(
                            "Grid",
                            GetType(Grid_Columns),
                            BondedStockPurchaseSummary.Fields.PURCHASEORDERLINEID,
                            PermissionType.Universal_No_Access, False, False, False, False, False, False, "Investment Stock"
                           )

            ' The strip holds only GridTab. The "Grid" argument is the same string as
            ' GridTab.Name, so it must change with it.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' Needs _cfg, which is assigned at the top of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
