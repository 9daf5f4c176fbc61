Namespace BrokingClientPrice.List
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration


    Public Sub New(ByVal configuration As Configuration)
        AppScreenID = 719
        _cfg = configuration


        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        With HeaderPanelTitleLabel
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14)
            .ForeColor = Color.White
            .Caption = "DP Broking Client Prices"
        End With

        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        With HeaderPanelSubTitleLabel
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12)
            .ForeColor = Color.Yellow
        End With

        HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        With HeaderPanelUserInfoLabel
            .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole
            .AutoSize = False
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25)
            .ForeColor = Color.White
            .TextAlignment = ContentAlignment.TopRight
        End With

        FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        With FilterPanelExpandedFilterLabel
            .Caption = "Filters"
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14)
            .ForeColor = Color.White
        End With

        FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        With FilterPanelCollapsedFilterLabel
            .Caption = "Filters"
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14)
            .ForeColor = Color.White
            .TextOrientation = Orientation.Vertical
        End With

        FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With FilterPanelCollapseButton
            .Caption = "<<"
            .Height = 29
        End With

        FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With FilterPanelExpandButton
            .Caption = ">>"
            .Height = 29
        End With

        FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With FilterPanelFilterButton
            .Caption = "&Filter"
            .Height = 29
        End With

        FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With FilterPanelClearButton
            .Caption = "C&lear"
            .Height = 29
        End With

        Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label()
        With Filter_ValidationLabel
            .Caption = ""
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True)
            .ForeColor = Color.FromArgb(255, 247, 91)
        End With

        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full



        '''''''''''''''
        '  Grid Tab '
        '''''''''''''''
        GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab()
        With GridTab
            .Name = "Grid"
            .Caption = "DP Broking Client Prices"
        End With

        GridTab.ControlPermissions.SecurityGroup = "Product Prices"

        GridCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With GridCancelButton
            .Name = "CancelButton"
            .Caption = "&Cancel"
            .Height = 29
            .DefaultTabStop = False
        End With

        GridSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With GridSaveButton

            .IsDataAction = True
            .Caption = "&Save"
            .Height = 29
            .DefaultTabStop = False
        End With

        GridSaveButton.ControlPermissions.SecurityGroup = "Product Prices"

        ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button()
        With ExportReportButton
            .Caption = "E&xport to Excel"

            .Name = "ExportReport"
            .Height = 29
            .IsDataAction = False
        End With

        ExportReportButton.ControlPermissions.SecurityGroup = "Product Prices"


        DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        With DBSearchTextFilterTextBox
            .Name = "DBSearchTextFilterTextBox"
            .IsFilter = True
            .Height = 23
        End With
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With DBSearchTextFilterTextBox_Label
            .ForeColor = Color.White
            .Caption = "Product Search:"
        End With
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        SellingClientIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        With SellingClientIDFilterSelector
            .Name = "SellingClientIDFilterSelector"
            .IsFilter = True
            .Height = 23
        End With
        SellingClientIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        SellingClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With SellingClientIDFilterSelector_Label
            .ForeColor = Color.White
            .Caption = "Selling Client:"
        End With
        SellingClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        SellingClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button()
        With SellingClientIDFilterSelector_Button
            .Caption = ">>"
        End With

        ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox()
        With ProductTypeIDFilterComboBox
            .Name = "ProductTypeIDFilterComboBox"
            .IsFilter = True
            .Height = 23
        End With
        ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With ProductTypeIDFilterComboBox_Label
            .ForeColor = Color.White
            .Caption = "Product Type:"
        End With
        ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox()
        With ProductCategoryIDFilterComboBox
            .Name = "ProductCategoryIDFilterComboBox"
            .IsFilter = True
            .Height = 23
        End With
        ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProductCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With ProductCategoryIDFilterComboBox_Label
            .ForeColor = Color.White
            .Caption = "Product Category:"
        End With
        ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox()
        With ProductSubCategoryIDFilterComboBox
            .Name = "ProductSubCategoryIDFilterComboBox"
            .IsFilter = True
            .Height = 23
        End With
        ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProductSubCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With ProductSubCategoryIDFilterComboBox_Label
            .ForeColor = Color.White
            .Caption = "Product Sub Category:"
        End With
        ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsOrganicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox()
        With IsOrganicFilterCheckBox
            .Name = "IsOrganicFilterCheckBox"
            .IsFilter = True
            .Height = 23
        End With
        IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsOrganicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With IsOrganicFilterCheckBox_Label
            .ForeColor = Color.White
            .Caption = "Organic?:"
        End With
        IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsBiodynamicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox()
        With IsBiodynamicFilterCheckBox
            .Name = "IsBiodynamicFilterCheckBox"
            .IsFilter = True
            .Height = 23
        End With
        IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsBiodynamicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With IsBiodynamicFilterCheckBox_Label
            .ForeColor = Color.White
            .Caption = "Biodynamic?:"
        End With
        IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsFineWineFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox()
        With IsFineWineFilterCheckBox
            .Name = "IsFineWineFilterCheckBox"
            .IsFilter = True
            .Height = 23
        End With
        IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsFineWineFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With IsFineWineFilterCheckBox_Label
            .ForeColor = Color.White
            .Caption = "Fine Wine?:"
        End With
        IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsSparklingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox()
        With IsSparklingFilterCheckBox
            .Name = "IsSparklingFilterCheckBox"
            .IsFilter = True
            .Height = 23
        End With
        IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsSparklingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With IsSparklingFilterCheckBox_Label
            .ForeColor = Color.White
            .Caption = "Sparkling?:"
        End With
        IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsVegetarianFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox()
        With IsVegetarianFilterCheckBox
            .Name = "IsVegetarianFilterCheckBox"
            .IsFilter = True
            .Height = 23
        End With
        IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsVegetarianFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With IsVegetarianFilterCheckBox_Label
            .ForeColor = Color.White
            .Caption = "Vegetarian?:"
        End With
        IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsVeganFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox()
        With IsVeganFilterCheckBox
            .Name = "IsVeganFilterCheckBox"
            .IsFilter = True
            .Height = 23
        End With
        IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        IsVeganFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With IsVeganFilterCheckBox_Label
            .ForeColor = Color.White
            .Caption = "Vegan?:"
        End With
        IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox()
        With ProducerIDFilterComboBox
            .Name = "ProducerIDFilterComboBox"
            .IsFilter = True
            .Height = 23
        End With
        ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProducerIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With ProducerIDFilterComboBox_Label
            .ForeColor = Color.White
            .Caption = "Producer:"
        End With
        ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

        ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox()
        With ProductIDFilterSelector
            .Name = "ProductIDFilterSelector"
            .IsFilter = True
            .Height = 23
        End With
        ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label()
        With ProductIDFilterSelector_Label
            .ForeColor = Color.White
            .Caption = "Product:"
        End With
        ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button()
        With ProductIDFilterSelector_Button
            .Caption = ">>"
        End With

        Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)

        Grid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ISBIODYNAMIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox)
        Grid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ISFINEWINE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox)
        Grid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ISORGANIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox)
        Grid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ISSPARKLING, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox)
        Grid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ISVEGAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox)
        Grid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ISVEGETARIAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox)
        Grid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Double)
        Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Double)
        Grid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTSUBCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Double)
        Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Double)
        Grid_Columns.StockTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.STOCKTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Double)
        Grid_Columns.SellingClientName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.VisibilityStatusIcon, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.SellingClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.SELLINGCLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.ComboBoxForeignKey, "Selling Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", , , , , , QUAVIRA.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, QUAVIRA.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
        Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.ComboBoxForeignKey, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", , , , , , QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)

        Grid_Columns.ItemPriceExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.ITEMPRICEEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Double, "DP Broking " & ControlChars.CrLf & " Price Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, 0, 1000000000000, "Product Prices", Nothing, Nothing, Nothing, Nothing, ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.CommissionExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.COMMISSIONEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Double, "Commission" & ControlChars.CrLf & "Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, 0, 1000000000000, "Product Prices", Nothing, Nothing, Nothing, Nothing, ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.CommissionVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.COMMISSIONVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Double, "Commission" & ControlChars.CrLf & "VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, Nothing, Nothing, ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.CommissionIncVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.COMMISSIONINCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Double, "Commission" & ControlChars.CrLf & "Inc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, Nothing, Nothing, ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.CommissionPercent = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.COMMISSIONPERCENT, CloudStreet.WinForms.Controls.Grids.ColumnType.Double, "Commission" & ControlChars.CrLf & "Percent", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, Nothing, Nothing, ContentAlignment.MiddleRight, , , , "p2", "p2")
        Grid_Columns.RetailPriceExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.RETAILPRICEEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Double, "Standard" & ControlChars.CrLf & "Price Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, Nothing, Nothing, ContentAlignment.MiddleRight, , , , "c2", "c2")

        Grid_Columns.ViewBrokingStockButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_VIEWBROKINGSTOCKBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Broking Stock >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Full, True, , , , Nothing, Nothing, Nothing, "Stock Control")
        Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Full, False, True, , , Nothing, Nothing, Nothing, "Product Prices")

        ' Grid
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.BrokingClientPrice.Fields.PRODUCTID, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, False, False, "Product Prices", True, Nothing, Nothing, Nothing, False, False)

        Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")
        With Tabs
            .UseCustomKeyHandlers(_cfg)
        End With


    End Sub

    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

    Public Property AppScreenID As Nullable(Of Integer)

    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

    Public Property GridSaveButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property GridCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property SellingClientIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SellingClientID As Nullable(Of Integer)
    Public Property SellingClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SellingClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductSubCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductSubCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsOrganicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsOrganicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsBiodynamicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsBiodynamicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsFineWineFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsFineWineFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsSparklingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsSparklingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsVegetarianFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVegetarianFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsVeganFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVeganFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ProductID As Nullable(Of Integer)
    Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property IsBiodynamic As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsFineWine As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsOrganic As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsSparkling As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVegan As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVegetarian As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProducerID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductSubCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SellingClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SellingClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property ItemPriceExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CommissionExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CommissionVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CommissionIncVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CommissionPercent As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RetailPriceExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property ViewBrokingStockButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeleteButton As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure


End Class
End Namespace
