' Builds the controls and values for a sales order line selector screen: header labels, Clear and
' Cancel buttons, the search box, the line id and filter values, and a grid. Grid_Columns holds
' one Shared GridColumn per search field. Its members are filled in the constructor before the
' grid is created from GetType(Grid_Columns), so each new Fields instance replaces the column
' definitions for every instance. DataBinder reads SearchTextBox, SalesOrderLineID, the two
' filters and the SalesOrderLineNoText column, and it clears HasFiltersChanged after each grid
' refresh.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls
Imports System.Drawing
Imports Telerik.WinControls.UI

Namespace SalesOrderLine.Selector
Public Class Fields

    Implements IFields

    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property MainClearButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    Public Property HasFiltersChanged As Boolean

#Region "Search"
    Public Property SearchTextBox_Label As Labels.Label
    Public Property SearchTextBox As NonMaskedTextBox
    ''' <summary>
    ''' A preset line to select in the grid; Nothing means no line is preset and, before
    ''' initialisation, no search is run.
    ''' </summary>
    Public Property SalesOrderLineID As Nullable(Of Integer) = Nothing
    Public Property SalesOrderLineNoText As String = Nothing
#End Region

    ''' <summary>
    ''' These filters are passed with the search text to the search query; Nothing leaves that
    ''' filter unset.
    ''' </summary>
    Public Property Main_ClientIDFilter As Nullable(Of Integer)
    Public Property Main_StockTypeIDFilter As Nullable(Of Integer)

    Public Property Grid As Grids.Grid

#Region "Grid"
    Public Property Grid_Label As Labels.Label

    ''' <summary>
    ''' Its properties are Shared, so there is one set of column definitions per process, not one
    ''' per Fields instance.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property ClientID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn
        Public Shared Property StockTypeID As GridColumn
        Public Shared Property OrderDateTime As GridColumn
        ''' <summary>
        ''' The separator has no data field, so its name is a literal instead of a search field
        ''' constant.
        ''' </summary>
        Public Shared Property PostSeparator16624 As GridColumn
        Public Shared Property SalesOrderLineNoText As GridColumn
        Public Shared Property OrderLineSummary As GridColumn
        Public Shared Property ProductCode As GridColumn

        Public Shared Property SelectButton As GridColumn
    End Structure

#End Region
    Public Sub New(configuration As Configuration)

        _HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14),
                                                       .ForeColor = Color.White,
                                                       .Caption = "Select Sales Order Line"}

        _HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12),
                                                          .ForeColor = Color.Yellow}

        _MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Cancel",
                                                                                     .DefaultTabStop = False}
        _MainClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "C&lear",
                                                                                    .DefaultTabStop = False}

#Region "Search"
        _SearchTextBox_Label = New Labels.Label With {.Caption = "Search:"}
        ' The label only needs display permission; the search box below also belongs to a security
        ' group.
        _SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Use_Display

        _SearchTextBox = New NonMaskedTextBox With {.Name = "SearchTextBox"}
        _SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        _SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Use_Display
#End Region

#Region "Grid"
        ' ClientID is assigned through the type name, and the rest through a throwaway instance.
        ' Both routes set the same Shared properties.
        Grid_Columns.ClientID = New GridColumn(SalesOrderLine_Search.Fields.CLIENTID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None,
                                        PermissionType.None)
        With New Grid_Columns()
            ' Hidden id columns carry keys in each row; they get no header, no width and no
            ' permission.
            .SalesOrderLineID = New GridColumn(SalesOrderLine_Search.Fields.SALESORDERLINEID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None,
                                            PermissionType.None)
            .StockTypeID = New GridColumn(SalesOrderLine_Search.Fields.STOCKTYPEID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None,
                                            PermissionType.None)
            ' Dates use a String column formatted as "dd MMM yyyy HH:mm", 140 wide, centred and
            ' pinned left with the separator.
            .OrderDateTime = New GridColumn(SalesOrderLine_Search.Fields.ORDERDATETIME, ColumnType.String,
                                            "Order Date", 140, PinnedColumnPosition.Left,
                                            PermissionType.Use_Autofilter_Display, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", contentAlignment:=ContentAlignment.MiddleCenter, fieldDisplayFormat:="dd MMM yyyy HH:mm")
            ' The separator is 5 wide and is also pinned left, so it stays beside the order date
            ' while scrolling.
            .PostSeparator16624 = New GridColumn("PostSeparator16624", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left,
                                            PermissionType.Use_Autofilter_Display)
            ' Refresh_Grid reads this column from the current row to fill the search box after
            ' selecting a preset line.
            .SalesOrderLineNoText = New GridColumn(SalesOrderLine_Search.Fields.SALESORDERLINENOTEXT, ColumnType.String, "Line No", Nothing, PinnedColumnPosition.None,
                                            PermissionType.Use_Autofilter_Display, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Universal Full Access")
            .OrderLineSummary = New GridColumn(SalesOrderLine_Search.Fields.ORDERLINESUMMARY, ColumnType.String, "Line Summary", Nothing, PinnedColumnPosition.None,
                                            PermissionType.Use_Autofilter_Display, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Universal Full Access")
            .ProductCode = New GridColumn(SalesOrderLine_Search.Fields.PRODUCTCODE, ColumnType.String, "Product Code", Nothing, PinnedColumnPosition.None,
                                            PermissionType.Use_Autofilter_Display, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Universal Full Access")
            ' The select button is the only column pinned right, 55 wide, with display permission.
            .SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.SelectButton, "Select", 55, PinnedColumnPosition.Right,
                                            PermissionType.Use_Display, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access")
        End With


        ' The grid's key is the same line id field that Refresh_Grid passes to SelectRow.
        _Grid = New Grids.Grid("Grid", GetType(Fields.Grid_Columns), SalesOrderLine_Search.Fields.SALESORDERLINEID, PermissionType.Use_Display,
                               False, False, False, False, False, False, "Universal Full Access")


#End Region

    End Sub

End Class

End Namespace
