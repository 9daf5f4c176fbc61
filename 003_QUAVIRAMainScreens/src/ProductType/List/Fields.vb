Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Settings

Namespace ProductType.List

    ''' <summary>
    ''' Fields builds every control the product type list screen shows (header labels, one tab, save
    ''' and cancel buttons, a grid and its columns) and exposes them as properties. The column
    ''' definitions go into the Shared properties of Grid_Columns, and the grid is then built from
    ''' that type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' ReadOnly, so only the constructor can set it, and it stays the same for the life of this
        ''' Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Steps run top to bottom and some depend on earlier ones. GridTab must exist before the
        ''' tab strip's list is built, or the list would hold Nothing. A Nothing configuration is
        ''' stored without a check and is passed on to UseCustomKeyHandlers as it is.
        ''' </summary>
        Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title uses the fully qualified label type and the other two use Labels.Label.
            ' Both name the same class through the Controls import. Font sizes step down from 14
            ' for the title to 12 for the subtitle and 8.25 for the user line.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Product Types"
            }
            ' No caption is set here, so the subtitle stays empty unless other code fills it in.
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }
            ' The user's display name and role are read once, when Fields is built. The caption
            ' does not follow a later change to WFSV.CurrentUser until a new Fields is created.
            HeaderPanelUserInfoLabel = New Labels.Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = System.Drawing.Color.White,
                .TextAlignment = System.Drawing.ContentAlignment.TopRight
            }

            ' The TabStrip at the end of the constructor is given the text "Grid" as its second
            ' argument. That text and this Name must stay in step if either is renamed.
            GridTab = New Tabs.Tab With {
                .Name = "Grid",
                .Caption = "Product Types"
            }
            ' The security group text "Product Types" is repeated on this tab, the save button,
            ' the grid and most columns. Renaming the group means changing every copy, or the
            ' copies left behind will name a different group.
            GridTab.ControlPermissions.SecurityGroup = "Product Types"

            ' Only the save button below is marked IsDataAction and given a security group, and
            ' only Cancel has a Name. Both turn off DefaultTabStop and share a height of 29.
            GridCancelButton = New Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            GridSaveButton = New Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            GridSaveButton.ControlPermissions.SecurityGroup = "Product Types"

            ' common columns
            Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six common columns share one pattern: a literal name rather than a field
            ' constant, Text type, no header caption, PermissionType.F, no security group text and
            ' no summary.
            Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Width 21 and a left pin set this column apart from the other common columns, which
            ' pass Nothing for width and PinnedColumnPosition.None.
            Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' fields and calculated columns
            Grid_Columns.ProductTypeID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' SortOrder and ProductTypeID take their names from the ProductType silo field
            ' constants. Apart from that they match the common columns: no caption, no width,
            ' PermissionType.F and no security group.
            Grid_Columns.SortOrder = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.SORTORDER, Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.F,
                False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ProductTypeName is the only data column with a caption but no width. It is also the
            ' only one passing True in the fourth flag and 25 in the slot after it.
            Grid_Columns.ProductTypeName = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPENAME, Grids.ColumnType.Text, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.E,
                False, False, False, True, 25, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three default columns differ only in field and header text. vbCrLf splits each
            ' header into two lines.
            Grid_Columns.DefaultSupplierBatchSize = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.DEFAULTSUPPLIERBATCHSIZE, Grids.ColumnType.Integer, "Default Purchase" & vbCrLf & "Case Size", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.E,
                False, False, False, False, Nothing, 0, 2000000000, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Every integer column with a caption passes "n0" in the two format slots near the
            ' end. Each also uses the width of 60 shared by all captioned data columns except
            ' ProductTypeName.
            Grid_Columns.DefaultClientBatchSize = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.DEFAULTCLIENTBATCHSIZE, Grids.ColumnType.Integer, "Default Sale" & vbCrLf & "Case Size", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.E,
                False, False, False, False, Nothing, 0, 2000000000, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This column and the two batch size columns are the only ones passing 0 and
            ' 2000000000 as numeric arguments. Every other column leaves those two slots as
            ' Nothing.
            Grid_Columns.DefaultDeliveryLeadTime = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.DEFAULTDELIVERYLEADTIME, Grids.ColumnType.Integer, "Default Delivery" & vbCrLf & "Lead Time", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.E,
                False, False, False, False, Nothing, 0, 2000000000, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' IsStockItem is the one column passing True in the slot just before the alignment,
            ' where all others pass Nothing. It is also the only Bool column with
            ' PermissionType.E, while the two Req columns below use C.
            Grid_Columns.IsStockItem = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISSTOCKITEM, Grids.ColumnType.Bool, "Stock Item?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.E,
                False, False, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, True,
                System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' All three Bool columns are centred, while integer columns align right and text
            ' columns align left.
            Grid_Columns.IsProductCategoryReq = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISPRODUCTCATEGORYREQ, Grids.ColumnType.Bool, "Product" & vbCrLf & "Category Req?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.C,
                False, False, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The doubled ampersand is the WinForms escape for one literal ampersand. This is the
            ' same convention in which "&Save" and "&Cancel" mark access keys.
            Grid_Columns.IsStrengthReq = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISSTRENGTHREQ, Grids.ColumnType.Bool, "Strength &&" & vbCrLf & "Volume Req?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.C,
                False, False, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both product count columns use a Sum summary with "n0" formatting. In .NET, "n0"
            ' prints whole numbers with group separators and no decimals, so rows of 1200 and 34
            ' total as 1,234 under an English culture.
            Grid_Columns.ActiveProductCount = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ACTIVEPRODUCTCOUNT, Grids.ColumnType.Integer, "No of Active" & vbCrLf & "Products", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.C,
                False, False, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.Sum, "n0", False, Nothing,
                System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This column mirrors ActiveProductCount except for its field and caption, so each
            ' count gets its own n0 Sum total. These two are the only columns built with a Sum
            ' summary.
            Grid_Columns.InActiveProductCount = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductType.Fields.INACTIVEPRODUCTCOUNT, Grids.ColumnType.Integer, "No of Inactive" & vbCrLf & "Products", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.C,
                False, False, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.Sum, "n0", False, Nothing,
                System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' common functional grid columns
            Grid_Columns.ViewProductCategoryButton = New Grids.GridColumn("GRID_VIEWPRODUCTCATEGORYBUTTON", Grids.ColumnType.Button, "Categories >>", 101, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.E,
                True, False, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both button columns use GRID_ names, are Button typed and pin Right. They differ in
            ' width, 101 against 22, and in the first two flags: the category button passes True
            ' in the first and the delete button in the second.
            Grid_Columns.DeleteButton = New Grids.GridColumn("GRID_DELETEBUTTON", Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.E,
                False, True, False, False, Nothing, Nothing, Nothing, "Product Types", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type rather than column objects, so every shared
            ' column property above is assigned before this call. The third argument is the same
            ' PRODUCTTYPEID field name that the ProductTypeID column uses.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ProductType.Fields.PRODUCTTYPEID, PermissionType.E,
                False, False, False, False, False, False, "Product Types", True, Nothing, Nothing, Nothing, False, False)
            ' The "Grid" text passed here matches the Name given to GridTab above.
            Tabs = New Tabs.TabStrip(New List(Of Tabs.Tab) From {
                GridTab
                                         }, "Grid")
            ' This is the only place in the class that reads _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Only the three header label properties are tied to IFields. The other public properties
        ''' are plain class members and cannot be reached through the interface.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The initializer runs before the constructor body, so every new Fields starts with
        ''' AppScreenID at 268. Nothing in this class changes it after that.
        ''' </summary>
        Public Property AppScreenID As Integer? = 268
        ''' <summary>
        ''' Built last in the constructor from a list holding GridTab. Assigning a new GridTab later
        ''' leaves the strip holding the original tab object.
        ''' </summary>
        Public Property Tabs As Tabs.TabStrip
        Public Property GridTab As Tabs.Tab
        Public Property GridSaveButton As Buttons.Button
        Public Property GridCancelButton As Buttons.Button

        ''' <summary>
        ''' Created from GetType(Grid_Columns), so the grid reaches its column objects through
        ''' Shared properties, which a later Fields can replace.
        ''' </summary>
        Public Property Grid As Grids.Grid

        ''' <summary>
        ''' Grid_Columns holds only Shared properties, so the column objects belong to the type and
        ''' not to any one Fields instance. Each new Fields replaces them for every screen that
        ''' reads them, including screens already open.
        ''' </summary>
        Friend Structure Grid_Columns
            ' common columns
            Shared Property COLUMN_ISVALID As Grids.GridColumn
            ''' <summary>
            ''' Each property is Nothing until the first Fields constructor runs.
            ''' </summary>
            Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Shared Property COLUMN_ERRORTEXT As Grids.GridColumn
            ' fields and calculated columns
            Shared Property ProductTypeID As Grids.GridColumn
            Shared Property SortOrder As Grids.GridColumn
            Shared Property ProductTypeName As Grids.GridColumn
            Shared Property DefaultSupplierBatchSize As Grids.GridColumn
            Shared Property DefaultClientBatchSize As Grids.GridColumn
            Shared Property DefaultDeliveryLeadTime As Grids.GridColumn
            Shared Property IsStockItem As Grids.GridColumn
            Shared Property IsProductCategoryReq As Grids.GridColumn
            Shared Property IsStrengthReq As Grids.GridColumn
            Shared Property ActiveProductCount As Grids.GridColumn
            Shared Property InActiveProductCount As Grids.GridColumn
            ' common functional grid columns
            Shared Property ViewProductCategoryButton As Grids.GridColumn
            ''' <summary>
            ''' Fields never creates an instance of Grid_Columns. The type itself is what GetType
            ''' hands to the grid.
            ''' </summary>
            Shared Property DeleteButton As Grids.GridColumn
        End Structure

    End Class

End Namespace
