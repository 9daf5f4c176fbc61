Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Namespace StockTake.Details

''' <summary>
''' Holds every label, button, filter, tab, grid and grid column of the stocktake details screen,
''' all created in the constructor. IFields covers the header and filter panel members, Tabs and
''' AppScreenID. The members from MainTab on are reached through this class directly.
''' </summary>
Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields

  ''' <summary>
  ''' Kept only for Tabs.UseCustomKeyHandlers at the end of the constructor. ReadOnly, so it cannot
  ''' be replaced after construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Reached through IFields.HeaderPanelTitleLabel as well as through this class, so both routes
  ''' get the same label object. The constructor sets its caption to "Stocktake Items", the same
  ''' text as MainTab's caption, and changing one leaves the other as it was.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  ''' <summary>
  ''' The second IFields header label. The constructor sets its font and color but never gives it a
  ''' caption. SubtitleText further down is a separate String that nothing in this class copies into
  ''' this label.
  ''' </summary>
  Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' The last of three header members declared with an Implements clause. Its caption is built from
  ''' two WFSV.CurrentUser values joined by " - ". A display name of Stores and a role of Supervisor
  ''' would read "Stores - Supervisor".
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' Declared without an Implements clause, unlike the three header labels above. The constructor
  ''' gives it the caption "C&amp;lear", which makes L its access key.
  ''' </summary>
  Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
  Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' The horizontal "Filters" label. The constructor later gives it the ReadWrite design
  ''' permission, together with the collapsed label and the validation label.
  ''' </summary>
  Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The vertical twin of the expanded label. This class creates both and sets no visibility on
  ''' either, so which one appears depends on the code that places them.
  ''' </summary>
  Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' Caption "&lt;&lt;" and Height 29, with no Name, security group or design permission set in the
  ''' constructor.
  ''' </summary>
  Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Its "&gt;&gt;" caption is also used by ProductIDFilterSelector_Button, so a search by caption
  ''' alone finds two buttons.
  ''' </summary>
  Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Created with an empty caption, so it carries no text until other code writes a message into
  ''' it. The constructor sets a bold 8-point font on it, against the 14-point font of the other two
  ''' filter-panel labels.
  ''' </summary>
  Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The one property given a non-Nothing value at declaration. The initializer runs before the
  ''' constructor body.
  ''' </summary>
  Public Property AppScreenID As Integer? = 230
  ''' <summary>
  ''' Implements IFields.Tabs. The three Tab properties below are not part of IFields and reach it
  ''' only inside this TabStrip.
  ''' </summary>
  Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
  ''' <summary>
  ''' The first tab in the strip and its default. The TabStrip is built with "Main", which is this
  ''' tab's Name and not its caption.
  ''' </summary>
  Public Property MainTab As CloudStreet.WinForms.Layout.Tabs.Tab
  ''' <summary>
  ''' The second tab. Its Name "StocktakeItem_Totals" is the same stem as the totals grid and its
  ''' column structure. The constructor, though, never attaches that grid to this tab.
  ''' </summary>
  Public Property StocktakeItem_TotalsTab As CloudStreet.WinForms.Layout.Tabs.Tab
  ''' <summary>
  ''' The third tab, captioned "Unpurchased Corrections" while its Name keeps the InvalidCorrection
  ''' stem. Like the other two, it gets the "Stock Control" group before it goes into the TabStrip.
  ''' </summary>
  Public Property StocktakeItem_InvalidCorrectionTab As CloudStreet.WinForms.Layout.Tabs.Tab
  ''' <summary>
  ''' A data action with S as its access key. Save and Cancel are the only buttons given
  ''' DefaultTabStop False; the other command buttons leave it unset.
  ''' </summary>
  Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Named "CancelButton". It is the only command button created after MainTab that gets neither a
  ''' security group nor an IsDataAction setting.
  ''' </summary>
  Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Named "ConfirmStockTake". Like the other named command buttons, its Name is the property name
  ''' without the Button suffix.
  ''' </summary>
  Public Property ConfirmStockTakeButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' "&amp;Discard Stocktake" makes D its access key, and no other caption in this class marks D.
  ''' </summary>
  Public Property DiscardStockTakeButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Named "AddStockTakeItem", with U as its access key from "Add &amp;Unlisted Stock".
  ''' </summary>
  Public Property AddStockTakeItemButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Its caption ends in "&gt;&gt;", the same marker used by the three grid button columns with
  ''' captions such as "Stock Targets &gt;&gt;".
  ''' </summary>
  Public Property ViewStock_MovementButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' R is taken by Stock History, so this caption marks I, from "&amp;Item".
  ''' </summary>
  Public Property ExportStocktakeItemReportButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' The &amp; sits before x, so X is this button's key. The two export buttons differ only in
  ''' caption, Name and access key.
  ''' </summary>
  Public Property ExportStocktakeItem_TotalsReportButton As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' The first of six filter inputs. Each filter input is created with a Name equal to its own
  ''' property name, so "DBSearchTextFilterTextBox" here.
  ''' </summary>
  Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  ''' <summary>
  ''' Like every filter label, it sets only a white color, a caption and a design permission, and no
  ''' font, unlike the 14-point "Filters" labels.
  ''' </summary>
  Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' A combo box filter for stock location. No items are loaded into it in this class.
  ''' </summary>
  Public Property StockLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
  ''' <summary>
  ''' Its caption "Stock Location:" is the one-line form of the two-line "Stock Location" header on
  ''' the main grid's location columns.
  ''' </summary>
  Public Property StockLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The text box part of the product filter. This box, the "&gt;&gt;" button, the label and the
  ''' ProductID property make up one filter, but the constructor links them only through their
  ''' names.
  ''' </summary>
  Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  ''' <summary>
  ''' Separate from ProductIDFilterSelector, which is a text box. The constructor never sets this,
  ''' so it starts as Nothing.
  ''' </summary>
  Public Property ProductID As Integer?
  ''' <summary>
  ''' It has the same "&gt;&gt;" caption as FilterPanelExpandButton and no Name, so the two can be
  ''' told apart only by the property that holds them.
  ''' </summary>
  Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Captioned "Product:", next to the "Product Search:" of the text filter. On screen, the two
  ''' product filters differ only in these captions.
  ''' </summary>
  Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The combo box filter for who did the count. Its label reads "Counted By:", the main grid heads
  ''' the matching text column "Count By", and the CountByUID value sits in a Hidden Decimal column
  ''' there.
  ''' </summary>
  Public Property CountByUIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
  ''' <summary>
  ''' Gets ReadWrite, the same as its combo box.
  ''' </summary>
  Public Property CountByUIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' A check box filter. The main and totals grids each hold a Hidden Boolean IsNotEmptyLocation
  ''' column with the same name stem.
  ''' </summary>
  Public Property IsNotEmptyLocationFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
  ''' <summary>
  ''' The caption ends in "?:", the same pattern as the other check box label.
  ''' </summary>
  Public Property IsNotEmptyLocationFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' A check box filter labelled "Show Differences Only?:". Both the main and totals grids hold a
  ''' Hidden Boolean IsNotAsPlanned column.
  ''' </summary>
  Public Property IsNotAsPlannedFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
  ''' <summary>
  ''' The last filter label created. After it, the constructor moves on to the grid columns.
  ''' </summary>
  Public Property IsNotAsPlannedFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' These six start as Nothing, and the constructor never sets them. The explicit = Nothing
  ''' matches the default for Nullable and String.
  ''' </summary>
  Public Property AddedDateTime As DateTime? = Nothing
  ''' <summary>
  ''' A three-state flag: Nothing means no value has been given, which is not the same as False.
  ''' Code reading it has to handle all three states.
  ''' </summary>
  Public Property HasInvalidCorrection As Boolean? = Nothing
  ''' <summary>
  ''' In Visual Basic, a test such as If IsUnconfirmed Then treats Nothing as False. A Nothing here
  ''' therefore behaves like a confirmed stocktake in such a test, unless HasValue is checked first.
  ''' </summary>
  Public Property IsUnconfirmed As Boolean? = Nothing
  ''' <summary>
  ''' An Integer?, while the main grid's LOCATIONID column is typed Decimal. A value moved between
  ''' the two needs a conversion and must fit the Integer range.
  ''' </summary>
  Public Property LocationID As Integer? = Nothing
  ''' <summary>
  ''' Nothing and 0 are different values here. HasValue is the way to tell an unset stocktake from
  ''' one whose ID is 0.
  ''' </summary>
  Public Property StocktakeID As Integer? = Nothing
  ''' <summary>
  ''' A plain String, not a label. Nothing in this class connects it to HeaderPanelSubTitleLabel.
  ''' </summary>
  Public Property SubtitleText As String = Nothing
  ''' <summary>
  ''' Built near the end of the constructor from Grid_Columns and keyed on STOCKTAKEITEMID. The
  ''' setter is public, but assigning a new grid here does not touch the Shared column properties
  ''' the old one was built from.
  ''' </summary>
  Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
  ''' <summary>
  ''' Keyed on STOCKTAKEID, not on an item ID. Its twelfth constructor argument is False, where the
  ''' main grid passes True.
  ''' </summary>
  Public Property StocktakeItem_TotalsGrid As CloudStreet.WinForms.Controls.Grids.Grid
  ''' <summary>
  ''' Keyed on PRODUCTID. It is the only one of the three grids whose seventh constructor argument
  ''' is False instead of True.
  ''' </summary>
  Public Property StocktakeItem_InvalidCorrectionGrid As CloudStreet.WinForms.Controls.Grids.Grid

#Region "<<< Do not change anything in this region >>>"
  ''' <summary>
  ''' Order inside the constructor: labels and buttons first, then each grid's columns before that
  ''' grid, then the TabStrip once all three tabs exist, then the key handlers on it.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    ' Nothing is not checked here. A Nothing configuration is stored and passed on unchanged to
    ' the key handler call at the end of the constructor.
    _cfg = configuration
    'HEADER PANEL
    HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
      .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Stocktake Items"
    }
    ' Sized 12, between the 14-point title and the 8.25-point user label. All three header fonts
    ' come from StyleHelper.GetFont.
    HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
      .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
      .ForeColor = System.Drawing.Color.Yellow
    }
    ' The caption is built once, when Fields is constructed, from WFSV.CurrentUser. It needs a
    ' current user at that moment, and a later change of user leaves the label unchanged.
    HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25),
      .ForeColor = System.Drawing.Color.White,
      .TextAlignment = System.Drawing.ContentAlignment.TopRight
    }

    'FILTER PANEL
    FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
      .Caption = "Filters",
      .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = System.Drawing.Color.White
    }
    ' Same caption and font as the expanded label, drawn vertically; both captions need changing
    ' together.
    FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
      .Caption = "Filters",
      .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = System.Drawing.Color.White,
      .TextOrientation = System.Windows.Forms.Orientation.Vertical
    }

    ' The collapse and expand buttons carry no access key, unlike Filter and Clear.
    FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "<<",
      .Height = 29
    }

    ' The ">>" partner of the "<<" collapse button. Neither gets a Name, so code has to reach them
    ' through these properties.
    FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = ">>",
      .Height = 29
    }

    ' Filter and Clear are the only filter-panel buttons whose captions carry an access key.
    FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "&Filter",
      .Height = 29
    }

    ' "C&lear" marks L because C is already the key of "&Cancel".
    FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "C&lear",
      .Height = 29
    }

    ' Starts with an empty caption in bold 8-point yellow. The trailing comment already names the
    ' color.
    Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
      .Caption = "",
      .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True),
      .ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer)) '// bright yellow
    }
    ' The filter panel labels get a design permission but no security group.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' Gets the same ReadWrite as the expanded label, so a change of design permission should be
    ' made to both labels together.
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' The validation label gets its permission only after the two "Filters" labels, once all three
    ' exist.
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite


    'TABBED PAGES: without Search
    MainTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {
      .Name = "Main",
      .Caption = "Stocktake Items"
    }
    ' "Stock Control" is repeated as the security group on tabs, buttons, grid columns and all
    ' three grids. Every copy has to match, so renaming the group means changing each of them.
    MainTab.ControlPermissions.SecurityGroup = "Stock Control"

    ' Cancel gets a Name but no security group, so nothing in this constructor limits it to "Stock
    ' Control" the way Save is limited.
    MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Name = "CancelButton",
      .Caption = "&Cancel",
      .Height = 29,
      .DefaultTabStop = False
    }
    ' IsDataAction is True on Save, Confirm, Discard and Add Unlisted Stock. It is False on Stock
    ' History and both export buttons. A new button should follow the same split.
    MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False
    }
    ' Save gets its group right after it is created. Each command button down to the exports
    ' follows the same steps: create the button, then assign its group.
    MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' Tab Names are the strings a TabStrip default refers to, as "Main" does below. Keep them
    ' unique.
    StocktakeItem_TotalsTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {
      .Name = "StocktakeItem_Totals",
      .Caption = "Stocktake Totals"
    }
    ' Each tab gets its group on its own line. The TabStrip built at the end receives only the
    ' tabs and the default name, so it adds no group of its own in this code.
    StocktakeItem_TotalsTab.ControlPermissions.SecurityGroup = "Stock Control"
    ' Created after Save and before Confirm. The order tabs and buttons are created in does not
    ' decide tab order; the list passed to the TabStrip does.
    StocktakeItem_InvalidCorrectionTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {
      .Name = "StocktakeItem_InvalidCorrection",
      .Caption = "Unpurchased Corrections"
    }
    ' All three tabs now carry "Stock Control", before any of them goes into the TabStrip.
    StocktakeItem_InvalidCorrectionTab.ControlPermissions.SecurityGroup = "Stock Control"
    ' C is already the key of "&Cancel", so this caption marks o instead.
    ConfirmStockTakeButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "C&onfirm Stocktake",
      .Name = "ConfirmStockTake",
      .Height = 29,
      .IsDataAction = True
    }
    ' Assigned straight after creation, like each data-action button.
    ConfirmStockTakeButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' A data action like Confirm. The two differ only in caption, Name and access key.
    DiscardStockTakeButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "&Discard Stocktake",
      .Name = "DiscardStockTake",
      .Height = 29,
      .IsDataAction = True
    }
    ' The group string has to match the other "Stock Control" copies exactly.
    DiscardStockTakeButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' Named with "StockTake" in capitals, as ConfirmStockTake and DiscardStockTake are, while the
    ' tab and grid names use "Stocktake".
    AddStockTakeItemButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "Add &Unlisted Stock",
      .Name = "AddStockTakeItem",
      .Height = 29,
      .IsDataAction = True
    }
    ' The last of the four data-action buttons. The three buttons after it set IsDataAction False.
    AddStockTakeItemButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' IsDataAction False is written out here, while Cancel leaves it unset.
    ViewStock_MovementButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "Stock Histo&ry >>",
      .Name = "ViewStock_Movement",
      .Height = 29,
      .IsDataAction = False
    }
    ' Same group as the data actions, even though this button is not one.
    ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' The export buttons are not data actions, like Stock History.
    ExportStocktakeItemReportButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "Export Stocktake &Item Report",
      .Name = "ExportStocktakeItemReport",
      .Height = 29,
      .IsDataAction = False
    }
    ' The export buttons sit in the same group as every other command button except Cancel.
    ExportStocktakeItemReportButton.ControlPermissions.SecurityGroup = "Stock Control"
    ExportStocktakeItem_TotalsReportButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = "E&xport Stocktake Item Totals Report",
      .Name = "ExportStocktakeItem_TotalsReport",
      .Height = 29,
      .IsDataAction = False
    }
    ' The last command button. The filter inputs follow.
    ExportStocktakeItem_TotalsReportButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' Every filter input follows the same steps: IsFilter True, Height 23, and a
    ' DesignPermissionType. Its label gets the same permission type as the input.
    DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "DBSearchTextFilterTextBox"
    }
    ' Set after the With block rather than inside it. Both forms assign the property after the
    ' object is constructed, so the result is the same.
    DBSearchTextFilterTextBox.IsFilter = True
    ' 23 is the height of every filter input, against 29 for every button that has a height set.
    DBSearchTextFilterTextBox.Height = 23
    ' The input gets its permission first, then its label gets the same value.
    DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' Each filter label is created right after its input and named after it with a _Label suffix.
    DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Product Search:"
    }
    ' ReadWrite, matching the search box above.
    DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' Same steps as the search box: Name, IsFilter, Height, then permission.
    StockLocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "StockLocationIDFilterComboBox"
    }
    ' The second of six inputs flagged IsFilter.
    StockLocationIDFilterComboBox.IsFilter = True
    StockLocationIDFilterComboBox.Height = 23
    StockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' Caption "Stock Location:", white like the other filter labels.
    StockLocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Stock Location:"
    }
    ' Same permission as its combo box.
    StockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' Built the same way as the search box, including IsFilter and Height. Only its permission,
    ' set below, differs.
    ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "ProductIDFilterSelector"
    }
    ' Still flagged IsFilter, even though its permission is ViewOnly.
    ProductIDFilterSelector.IsFilter = True
    ' Height 23 like the other filter inputs.
    ProductIDFilterSelector.Height = 23
    ' Set ViewOnly, while every other filter input is ReadWrite; its label matches. The ">>"
    ' button beside it gets no Name, Height or permission here. The product itself is held in
    ' ProductID, separate from this text box.
    ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ViewOnly
    ' The label of the one ViewOnly filter input.
    ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Product:"
    }
    ' ViewOnly, so it stays in step with the input above.
    ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ViewOnly
    ' Not flagged IsFilter, and not given the Height 29 that the filter-panel buttons get.
    ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {
      .Caption = ">>"
    }
    ' The fourth filter input. It follows the same Name, IsFilter, Height and permission steps as
    ' the others.
    CountByUIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "CountByUIDFilterComboBox"
    }
    ' Flagged IsFilter like the other inputs.
    CountByUIDFilterComboBox.IsFilter = True
    ' 23, as for every filter input.
    CountByUIDFilterComboBox.Height = 23
    ' ReadWrite, like every filter input except the product selector.
    CountByUIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' "Counted By:" is a different wording from the grid's "Count By" caption.
    CountByUIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Counted By:"
    }
    ' Same permission as its combo box.
    CountByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' The first of two check box filters.
    IsNotEmptyLocationFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
      .Name = "IsNotEmptyLocationFilterCheckBox"
    }
    ' IsFilter True.
    IsNotEmptyLocationFilterCheckBox.IsFilter = True
    ' A check box gets the same Height 23 as the text and combo inputs.
    IsNotEmptyLocationFilterCheckBox.Height = 23
    ' ReadWrite.
    IsNotEmptyLocationFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' Its label asks a question, ending in "?:".
    IsNotEmptyLocationFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Hide Empty Locations?:"
    }
    ' ReadWrite, matching its check box.
    IsNotEmptyLocationFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' The sixth and last filter input.
    IsNotAsPlannedFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
      .Name = "IsNotAsPlannedFilterCheckBox"
    }
    ' IsFilter True.
    IsNotAsPlannedFilterCheckBox.IsFilter = True
    ' Height 23.
    IsNotAsPlannedFilterCheckBox.Height = 23
    ' ReadWrite.
    IsNotAsPlannedFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
    ' The last label in the filter panel.
    IsNotAsPlannedFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Show Differences Only?:"
    }
    ' After this line every filter control and its permission exist.
    IsNotAsPlannedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

    'GRID
    Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The six COLUMN_ columns are named with literal strings, not Fields constants, and the other
    ' two grids use the same six literals. All six are String typed, have no caption and no
    ' security group.
    Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden, with the same settings as COLUMN_ISVALID.
    Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden String column, with no summary.
    Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Unlike the other five, this one is pinned left with a width of 21, while still Hidden.
    Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The last of the six. The bound Hidden columns follow it.
    Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' These Hidden columns down to TrafficLightID are still bound to StocktakeItem_List fields.
    ' Cost values exist on this grid, but only the totals grid shows cost columns.
    Grid_Columns.CostPriceDifference = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.COSTPRICEDIFFERENCE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Typed Decimal, even though the name ends in UID. The filter combo box shares this stem.
    Grid_Columns.CountByUID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.COUNTBYUID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' A Hidden Boolean column. The totals grid builds an IsNotAsPlanned column the same way from
    ' its own Fields class.
    Grid_Columns.IsNotAsPlanned = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.ISNOTASPLANNED, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' A Hidden Boolean column, built the same way as IsNotAsPlanned.
    Grid_Columns.IsNotEmptyLocation = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.ISNOTEMPTYLOCATION, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' In this grid the cost columns have no caption, format or summary. In the totals grid,
    ' columns with the same property names are shown in "c2".
    Grid_Columns.ItemCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.ITEMCOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden Decimal, with no summary here. The totals grid sums its LineCostPrice.
    Grid_Columns.LineCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.LINECOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Decimal, while the Fields property LocationID is an Integer?.
    Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.LOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Spelled StocktakeID, the same as the corrections grid, and not StockTakeID as in the totals
    ' grid.
    Grid_Columns.StocktakeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.STOCKTAKEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' STOCKTAKEITEMID is also the third argument of the Grid constructor below.
    Grid_Columns.StocktakeItemID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.STOCKTAKEITEMID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden Decimal. This class gives it no format or color settings.
    Grid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' A lookup column that stores Product_SimpleList PRODUCTID and shows PRODUCTFULLNAME. It
    ' shares the caption "Product" with the view-only ProductFullName column. This column and
    ' StockLocationID are the only ones in this grid with the ninth and tenth arguments True.
    Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.LookupColumn, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTFULLNAME, Nothing, Nothing, Nothing, Nothing)

    ' Caption "Product" again, but ViewOnly with no width argument. Of the two "Product" columns,
    ' only the lookup above has ReadWrite permission.
    Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Same lookup pattern over StockLocation STOCKLOCATIONID and STOCKLOCATIONNAME. The vbCrLf
    ' splits the header over two lines, as in the other two-line captions.
    Grid_Columns.StockLocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.STOCKLOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.LookupColumn, "Stock" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME, Nothing, Nothing, Nothing, Nothing)

    ' View-only location name, with 50 in the eleventh position where ProductFullName has 156.
    Grid_Columns.StockLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.STOCKLOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Stock" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' This is the only quantity column in this grid that is ReadWrite, and the only one given the
    ' values 0 and 100000000000.0. At 60 it is also narrower than the 90 of the view-only
    ' quantities. "n0" shows whole numbers with group separators, so 1234 shows as 1,234 and 12.6
    ' as 13.
    Grid_Columns.ActualItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.ACTUALITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Actual" & vbCrLf & "Item Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, 0, 100000000000.0, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

    ' The pattern shows at most three decimals and drops trailing zeros. For example, 1234.5 shows
    ' as 1,234.5, 2 as 2 and 0.1234 as 0.123. Grouping follows the current culture; the extra #
    ' and commas do not add separators.
    Grid_Columns.ExpectedItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.EXPECTEDITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Exp" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' Same pattern as the expected quantity. A negative difference keeps its sign, so -2.5 shows
    ' as -2.5.
    Grid_Columns.ItemQtyDifference = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.ITEMQTYDIFFERENCE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Diff" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' PostSeparator6604 is a Separator column 5 wide. It sits between the quantity columns and the
    ' count columns, and its name is not a Fields constant.
    Grid_Columns.PostSeparator6604 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator6604", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' String column with 4 in the eleventh position. It comes right after the 5-wide separator, so
    ' it opens the count columns.
    Grid_Columns.CountByInitials = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.COUNTBYINITIALS, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Count By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 4, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The format gives a two-digit day, the culture's short month name, a four-digit year and
    ' 24-hour time without seconds. Two counts in the same minute therefore show the same text.
    Grid_Columns.CountDateTime = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_List.Fields.COUNTDATETIME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Count Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
    ' Button columns take a name made from their grid in capitals (GRID_,
    ' STOCKTAKEITEM_TOTALSGRID_, STOCKTAKEITEM_INVALIDCORRECTIONGRID_) rather than a Fields
    ' constant. Each is pinned right.
    Grid_Columns.ViewStockTargetButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_VIEWSTOCKTARGETBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Stock Targets >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Built only after every Grid_Columns property is assigned. The grid is handed just the
    ' structure's type, so it can reach the columns only through those Shared properties. A column
    ' read before its assignment line would be Nothing.
    Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), StocktakeItem_List.Fields.STOCKTAKEITEMID, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, True, False, False, False, "Stock Control", True, Nothing, Nothing, Nothing, False, False)

    'GRID
    StocktakeItem_TotalsGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The totals grid repeats the main grid's six COLUMN_ columns exactly, including the 21-wide
    ' left-pinned error button column.
    StocktakeItem_TotalsGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden, the same as in the main grid.
    StocktakeItem_TotalsGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden String column.
    StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Pinned left and 21 wide, the same as in the other two grids.
    StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The last of the six shared columns in this grid.
    StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' In the totals grid, ProductID and StockTakeID are Hidden Decimal columns. They are not the
    ' editable lookup used in the main grid.
    StocktakeItem_TotalsGrid_Columns.IsNotAsPlanned = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.ISNOTASPLANNED, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' A Hidden Boolean column, the same as in the main grid.
    StocktakeItem_TotalsGrid_Columns.IsNotEmptyLocation = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.ISNOTEMPTYLOCATION, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden Decimal. It is not the key; this grid's key field is STOCKTAKEID.
    StocktakeItem_TotalsGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Spelled StockTakeID here but StocktakeID in the other two structures. Code that reads these
    ' Shared properties has to use each structure's own spelling.
    StocktakeItem_TotalsGrid_Columns.StockTakeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.STOCKTAKEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden Decimal, as in the main grid.
    StocktakeItem_TotalsGrid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Width, caption and max-style value 156 match the ProductFullName columns of the other two
    ' grids.
    StocktakeItem_TotalsGrid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' View-only and 90 wide in this grid, using the three-decimal pattern. Only the main grid's
    ' ActualItemQty is ReadWrite and uses "n0".
    StocktakeItem_TotalsGrid_Columns.ActualItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.ACTUALITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total Actual" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The second format, "g3", keeps three significant digits. 12.6 stays 12.6, 0.1234 becomes
    ' 0.123, and 1234.5 becomes 1.23e+03.
    StocktakeItem_TotalsGrid_Columns.ExpectedItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.EXPECTEDITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total Exp" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' A difference of 0 shows as 0, because the digit before the point in the pattern is a 0 and
    ' not a #.
    StocktakeItem_TotalsGrid_Columns.ItemQtyDifference = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.ITEMQTYDIFFERENCE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total Diff" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' "c2" is currency with two decimals in the current culture, so 12.5 shows as 12.50 with that
    ' culture's symbol. The symbol follows the machine's culture, not the data.
    StocktakeItem_TotalsGrid_Columns.ItemCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.ITEMCOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Item" & vbCrLf & "Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

    ' Only this column and CostPriceDifference carry a Sum summary, shown in "c2"; rows of 10.00
    ' and 2.50 sum to 12.50. ItemCostPrice has no summary, since adding per-item values across
    ' products gives no total.
    StocktakeItem_TotalsGrid_Columns.LineCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.LINECOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total" & vbCrLf & "Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "c2", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

    ' Summed like LineCostPrice. A negative total keeps its sign in the currency format of the
    ' culture.
    StocktakeItem_TotalsGrid_Columns.CostPriceDifference = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_Totals.Fields.COSTPRICEDIFFERENCE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total" & vbCrLf & "Difference", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "c2", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

    ' Pinned right and 134 wide. Its seventh argument is True, the same as the main grid's
    ' ViewStockTargetButton.
    StocktakeItem_TotalsGrid_Columns.ViewStocktakeItemButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("STOCKTAKEITEM_TOTALSGRID_VIEWSTOCKTAKEITEMBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Stocktake Items >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Same rule as the main grid: every StocktakeItem_TotalsGrid_Columns property has to be
    ' assigned above this line.
    StocktakeItem_TotalsGrid = New CloudStreet.WinForms.Controls.Grids.Grid("StocktakeItem_TotalsGrid", GetType(StocktakeItem_TotalsGrid_Columns), StocktakeItem_Totals.Fields.STOCKTAKEID, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, True, False, False, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

    'GRID
    StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden, the same as in the other two grids.
    StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden String column.
    StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Hidden String column.
    StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Pinned left, 21 wide, and Hidden, as in each grid.
    StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The last shared COLUMN_ entry.
    StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' ProductID is Hidden here but is the field handed to this grid's constructor.
    StocktakeItem_InvalidCorrectionGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Spelled StocktakeID, as in the main grid. It is Hidden Decimal.
    StocktakeItem_InvalidCorrectionGrid_Columns.StocktakeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.STOCKTAKEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The third ProductFullName column. All three share the caption "Product", ViewOnly permission
    ' and 156.
    StocktakeItem_InvalidCorrectionGrid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Uses the same pattern as the other quantity columns. 1234.5 shows as 1,234.5 in a culture
    ' that groups by three.
    StocktakeItem_InvalidCorrectionGrid_Columns.TotalDutyPaidStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.TOTALDUTYPAIDSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total Current" & vbCrLf & "Stock", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' A negative value keeps its sign under this pattern, so -4 shows as -4.
    StocktakeItem_InvalidCorrectionGrid_Columns.TotalItemQtyDifference = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.TOTALITEMQTYDIFFERENCE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total Diff" & vbCrLf & "In Stocktake", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The caption describes this as current stock plus the stocktake difference. Read that way, 10
    ' in stock with a difference of -4 reads 6.
    StocktakeItem_InvalidCorrectionGrid_Columns.TotalCorrectedDutyPaidStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.TOTALCORRECTEDDUTYPAIDSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total Current" & vbCrLf & "Stock + Diff", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The same 90 width and patterns as the other four quantity columns in this grid.
    StocktakeItem_InvalidCorrectionGrid_Columns.TotalDutyPaidPurchaseQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.TOTALDUTYPAIDPURCHASEQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Total" & vbCrLf & "Purchase Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The caption "Unpurchased Qty" matches the tab caption, while the property keeps the name
    ' InvalidQty.
    StocktakeItem_InvalidCorrectionGrid_Columns.InvalidQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.INVALIDQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Unpurchased" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The second line of the caption starts with a space, " (ACP)", unlike the other two-line
    ' captions. "c2" shows 3.456 as 3.46 with the culture's currency symbol.
    StocktakeItem_InvalidCorrectionGrid_Columns.ItemCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(StocktakeItem_InvalidCorrectionList.Fields.ITEMCOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Item Value" & vbCrLf & " (ACP)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

    ' The only button column of the four whose seventh argument is False.
    StocktakeItem_InvalidCorrectionGrid_Columns.ViewStock_ManageButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("STOCKTAKEITEM_INVALIDCORRECTIONGRID_VIEWSTOCK_MANAGEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Manage Stock >>", 115, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Same caption and width (134) as the totals grid's ViewStocktakeItemButton.
    StocktakeItem_InvalidCorrectionGrid_Columns.EditStocktakeItemButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("STOCKTAKEITEM_INVALIDCORRECTIONGRID_EDITSTOCKTAKEITEMBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Stocktake Items >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Same rule again: every StocktakeItem_InvalidCorrectionGrid_Columns property has to be
    ' assigned above this line.
    StocktakeItem_InvalidCorrectionGrid = New CloudStreet.WinForms.Controls.Grids.Grid("StocktakeItem_InvalidCorrectionGrid", GetType(StocktakeItem_InvalidCorrectionGrid_Columns), StocktakeItem_InvalidCorrectionList.Fields.PRODUCTID, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, False, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

    ' The list order gives the tabs as Main, totals, corrections. The string "Main" is the Name of
    ' MainTab, so renaming that tab means changing this argument as well.
    Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({MainTab, StocktakeItem_TotalsTab, StocktakeItem_InvalidCorrectionTab}), "Main")
    ' Needs the TabStrip from the line above, so it stays last. This is the only place the
    ' constructor reads _cfg.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub
#End Region

  ''' <summary>
  ''' Every member is Shared, so the values belong to the type, not to a Fields instance. Each new
  ''' Fields overwrites all of them, and the structure always holds the columns of the most recently
  ''' constructed Fields. Nothing here creates an instance; GetType(Grid_Columns) is the only way
  ''' the grid is given it.
  ''' </summary>
  Friend Structure Grid_Columns
    ''' <summary>
    ''' Nothing until the first Fields is constructed, then replaced by each later construction.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Shared, so it holds the column from the latest Fields.
    ''' </summary>
    Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Assigned in the main grid's first block of columns.
    ''' </summary>
    Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden String column.
    ''' </summary>
    Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The left-pinned 21-wide column.
    ''' </summary>
    Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The last of the six COLUMN_ properties.
    ''' </summary>
    Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The properties are declared in the same order the constructor assigns them. Keeping the two
    ''' in step makes a missed assignment easy to spot.
    ''' </summary>
    Public Shared Property CostPriceDifference As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Decimal column.
    ''' </summary>
    Public Shared Property CountByUID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Boolean column.
    ''' </summary>
    Public Shared Property IsNotAsPlanned As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Boolean column.
    ''' </summary>
    Public Shared Property IsNotEmptyLocation As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Decimal column.
    ''' </summary>
    Public Shared Property ItemCostPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Decimal column.
    ''' </summary>
    Public Shared Property LineCostPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Decimal column.
    ''' </summary>
    Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Spelled StocktakeID in this structure.
    ''' </summary>
    Public Shared Property StocktakeID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the column for the field that is also the main grid's key.
    ''' </summary>
    Public Shared Property StocktakeItemID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Decimal column.
    ''' </summary>
    Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the LookupColumn, where the other two structures hold a Hidden Decimal ProductID.
    ''' </summary>
    Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the view-only partner of the lookup above.
    ''' </summary>
    Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the location lookup column.
    ''' </summary>
    Public Shared Property StockLocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the view-only location name.
    ''' </summary>
    Public Shared Property StockLocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the only ReadWrite quantity column across the three structures.
    ''' </summary>
    Public Shared Property ActualItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a view-only quantity.
    ''' </summary>
    Public Shared Property ExpectedItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a view-only quantity.
    ''' </summary>
    Public Shared Property ItemQtyDifference As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The property name is the same literal as the column name passed to its GridColumn.
    ''' </summary>
    Public Shared Property PostSeparator6604 As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Count By" text column.
    ''' </summary>
    Public Shared Property CountByInitials As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Count Time" column.
    ''' </summary>
    Public Shared Property CountDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The last of the 27 properties. Its column name is GRID_VIEWSTOCKTARGETBUTTON.
    ''' </summary>
    Public Shared Property ViewStockTargetButton As CloudStreet.WinForms.Controls.Grids.GridColumn
  End Structure

  ''' <summary>
  ''' Shared like Grid_Columns, so each construction of Fields replaces these columns for every user
  ''' of the type.
  ''' </summary>
  Friend Structure StocktakeItem_TotalsGrid_Columns
    ''' <summary>
    ''' The first of the 19 properties, all assigned before StocktakeItem_TotalsGrid is built.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden, the same as in the other structures.
    ''' </summary>
    Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden String column.
    ''' </summary>
    Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden String column.
    ''' </summary>
    Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The left-pinned 21-wide column.
    ''' </summary>
    Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The last COLUMN_ property in this structure.
    ''' </summary>
    Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Boolean column.
    ''' </summary>
    Public Shared Property IsNotAsPlanned As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Boolean column.
    ''' </summary>
    Public Shared Property IsNotEmptyLocation As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' A Hidden Decimal column here, not a lookup.
    ''' </summary>
    Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Note the capital T, which differs from the other two structures.
    ''' </summary>
    Public Shared Property StockTakeID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Decimal column.
    ''' </summary>
    Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the view-only "Product" column.
    ''' </summary>
    Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' View-only here, unlike the main grid's ActualItemQty.
    ''' </summary>
    Public Shared Property ActualItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Total Exp" column.
    ''' </summary>
    Public Shared Property ExpectedItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Total Diff" column.
    ''' </summary>
    Public Shared Property ItemQtyDifference As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a "c2" column without a summary.
    ''' </summary>
    Public Shared Property ItemCostPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' One of two properties here whose column has a Sum summary.
    ''' </summary>
    Public Shared Property LineCostPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The other summed "c2" column.
    ''' </summary>
    Public Shared Property CostPriceDifference As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the right-pinned "Stocktake Items &gt;&gt;" button column.
    ''' </summary>
    Public Shared Property ViewStocktakeItemButton As CloudStreet.WinForms.Controls.Grids.GridColumn
  End Structure

  ''' <summary>
  ''' Shared like the other two column structures; a second Fields overwrites these columns too.
  ''' </summary>
  Friend Structure StocktakeItem_InvalidCorrectionGrid_Columns
    ''' <summary>
    ''' The first of 17 properties, all assigned before StocktakeItem_InvalidCorrectionGrid is
    ''' built.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden String column.
    ''' </summary>
    Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden String column.
    ''' </summary>
    Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden String column.
    ''' </summary>
    Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The left-pinned 21-wide column.
    ''' </summary>
    Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The last COLUMN_ property here.
    ''' </summary>
    Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the column for this grid's key field.
    ''' </summary>
    Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds a Hidden Decimal column.
    ''' </summary>
    Public Shared Property StocktakeID As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the view-only "Product" column.
    ''' </summary>
    Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Total Current Stock" column.
    ''' </summary>
    Public Shared Property TotalDutyPaidStockQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Total Diff In Stocktake" column.
    ''' </summary>
    Public Shared Property TotalItemQtyDifference As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Stock + Diff" column.
    ''' </summary>
    Public Shared Property TotalCorrectedDutyPaidStockQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the purchase quantity column.
    ''' </summary>
    Public Shared Property TotalDutyPaidPurchaseQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "Unpurchased Qty" column.
    ''' </summary>
    Public Shared Property InvalidQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the "c2" value column.
    ''' </summary>
    Public Shared Property ItemCostPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Holds the one button column with a False seventh argument.
    ''' </summary>
    Public Shared Property ViewStock_ManageButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The last property. It shares its caption and width with the totals grid's
    ''' ViewStocktakeItemButton.
    ''' </summary>
    Public Shared Property EditStocktakeItemButton As CloudStreet.WinForms.Controls.Grids.GridColumn
  End Structure

End Class

End Namespace
