' Builds an A4 landscape pick list report from pick list item rows that are filtered by product,
' type, category, sub category, wine and diet flags, stock options and search text. The
' constructor loads the filtered item rows and the single pick list row straight away, and throws
' a CacheItemException if either load fails. From the pick list row it copies the location flags,
' notes and subtitle into read-only fields. GenerateReport then creates the report over the item
' data and adds the header and footer, the filter summary and the item grid, in that order. The
' filter lookups run during generation, so GenerateReport can also throw.
Imports System.Drawing
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Reports.PickListItem.Custom
Public Class Report
  Implements IReport

#Region "Attributes"

  ''' <summary>
  ''' Assigned only in GenerateReport, so HeaderFooterSection, FilterSection and PickListItemGrid
  ''' all write into it and must run only after it has been created.
  ''' </summary>
  Private _report As CloudStreetReport

  ''' <summary>
  ''' Taken from the pick list row's SubtitleText and shown under the title in the header.
  ''' </summary>
  Private ReadOnly _subTitle As String

  ''' <summary>
  ''' Nullable IDs: Nothing means no filter, and FilterSection then adds no entry and makes no
  ''' lookup for that ID.
  ''' </summary>
  Private ReadOnly _ProductID As Integer?
  Private ReadOnly _ProductTypeID As Integer?
  Private ReadOnly _ProductCategoryID As Integer?
  Private ReadOnly _PickListID As Integer?
  Private ReadOnly _ProductSubCategoryID As Integer?
  Private ReadOnly _IsOrganic As Boolean
  Private ReadOnly _IsBiodynamic As Boolean
  Private ReadOnly _IsFineWine As Boolean
  Private ReadOnly _IsSparkling As Boolean
  Private ReadOnly _IsVegetarian As Boolean
  Private ReadOnly _IsVegan As Boolean
  Private ReadOnly _DBSearchText As String
  Private ReadOnly _HasStock As Boolean
  Private ReadOnly _IsNotZero As Boolean
  ''' <summary>
  ''' Read from the pick list row, not passed in. This flag and the next decide whether the grid
  ''' shows the From and To stock location columns.
  ''' </summary>
  Private ReadOnly _IsFromLocationUnit As Boolean
  Private ReadOnly _IsToLocationUnit As Boolean
  Private ReadOnly _Notes As String

  ''' <summary>
  ''' Both cache items are loaded once in the constructor and then reused. The item data feeds both
  ''' the report object and the grid.
  ''' </summary>
  Private ReadOnly _pickListCacheItem As DAL.Framework.CacheItem
  Private ReadOnly _PickListItemCacheItem As DAL.Framework.CacheItem

  ''' <summary>
  ''' Used both as the header title and as DocumentFileName, so every instance gets the same file
  ''' name.
  ''' </summary>
  Private Const REPORT_TITLE As String = "Pick List Report"

#End Region

#Region "Properties"

  ''' <summary>
  ''' Auto-implemented read-only property. The constructor sets it through the generated backing
  ''' field _DocumentFileName.
  ''' </summary>
  Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Loads all data up front, so a bad filter or pick list fails at construction and not halfway
  ''' through rendering.
  ''' </summary>
  Public Sub New(ProductID As Integer?, ProductTypeID As Integer?, ProductCategoryID As Integer?, PickListID As Integer?, ProductSubCategoryID As Integer?, IsOrganic As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsSparkling As Boolean, IsVegetarian As Boolean, IsVegan As Boolean, DBSearchText As String, HasStock As Boolean, IsNotZero As Boolean)

    ' assign parameters to instance variables
    Me._ProductID = ProductID
    Me._ProductTypeID = ProductTypeID
    Me._ProductCategoryID = ProductCategoryID
    Me._PickListID = PickListID
    Me._ProductSubCategoryID = ProductSubCategoryID
    Me._IsOrganic = IsOrganic
    Me._IsBiodynamic = IsBiodynamic
    Me._IsFineWine = IsFineWine
    Me._IsSparkling = IsSparkling
    Me._IsVegetarian = IsVegetarian
    Me._IsVegan = IsVegan
    Me._DBSearchText = DBSearchText
    Me._HasStock = HasStock
    Me._IsNotZero = IsNotZero

    ' The arguments are not in the constructor's parameter order. When editing, keep each one
    ' aligned with the position Get expects, because several are Booleans or Integer? and a swap
    ' would still compile.
    Me._PickListItemCacheItem = DataLayer.PickListItem.Get(_DBSearchText, _HasStock,
                                                           _IsBiodynamic, _IsFineWine, _IsNotZero, _IsOrganic, _IsSparkling,
                                                           _PickListID, _ProductCategoryID, _ProductID, _ProductSubCategoryID,
                                                           _ProductTypeID, _IsVegan, _IsVegetarian)

    If Not _PickListItemCacheItem.Success Then
      Throw New Structures.CacheItemException(_PickListItemCacheItem)
    End If

    ' The pick list is loaded even though the item query already took PickListID. It must resolve
    ' to exactly one row or the constructor throws below.
    Me._pickListCacheItem = DataLayer.PickList.Get(PickListID)

    If Not _pickListCacheItem.Success Then
      Throw New Structures.CacheItemException(_pickListCacheItem)
    End If

    ' This check is what makes the Rows(0) reads below valid; an empty or multi-row result stops
    ' here.
    If Not _pickListCacheItem.IsSingleRow Then
      Throw New Structures.CacheItemException(_pickListCacheItem, isSingleRowDataError:=True)
    End If

    ' Field(Of Boolean) throws if the column holds DBNull, whereas the Field(Of String) reads
    ' below return Nothing for DBNull.
    Me._IsFromLocationUnit = _pickListCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.PickList.Fields.IsFromLocationUnit)
    Me._IsToLocationUnit = _pickListCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.PickList.Fields.IsToLocationUnit)
    Me._Notes = _pickListCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.PickList.Fields.Notes)

    _subTitle = _pickListCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.PickList.Fields.SubtitleText)

    ' The file name is the fixed title, not anything specific to the pick list.
    _DocumentFileName = REPORT_TITLE

  End Sub

#End Region

  ''' <summary>
  ''' Each call builds a fresh report over the same preloaded item data. Header, filters and grid
  ''' are added in that sequence.
  ''' </summary>
  Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport

    ' instantiate the report object
    _report = New CloudStreetReport(PageTypes.A4_Landscape, _PickListItemCacheItem.Data)

    ' generate report sections
    HeaderFooterSection()
    FilterSection()
    PickListItemGrid()

    ' return the report
    Return _report

  End Function

#Region "Private Methods"

  ''' <summary>
  ''' Uses the shared header and footer helpers, so only the title and subtitle are specific to this
  ''' report.
  ''' </summary>
  Private Sub HeaderFooterSection()
    ' add header
    _report.AddHeaderSection(Common.GenericHeader(REPORT_TITLE, subTitleText:=_subTitle))
    ' add footer
    _report.AddFooterSection(Common.GenericFooter)
  End Sub

  ''' <summary>
  ''' Each ID filter resolves its display name and requires a successful, single-row lookup,
  ''' otherwise it throws. The Boolean, search and notes entries are always added, even when false
  ''' or empty.
  ''' </summary>
  Private Sub FilterSection()

    If _ProductID IsNot Nothing Then
      Dim ProductCI = DataLayer.Product.Get(_ProductID)
      If Not ProductCI.Success Then
        Throw New Structures.CacheItemException(ProductCI)
      ElseIf Not ProductCI.IsSingleRow Then
        Throw New Structures.CacheItemException(ProductCI, isSingleRowDataError:=True)
      Else
        _report.AddFilterListSection("Product", _ProductID, ProductCI.Data.Rows(0).Field(Of String)(DAL.Silos.Product.Fields.ProductFullName))
      End If
    End If

    If _ProductTypeID IsNot Nothing Then
      Dim ProductTypeCI = DataLayer.ProductType.Get(_ProductTypeID)
      If Not ProductTypeCI.Success Then
        Throw New Structures.CacheItemException(ProductTypeCI)
      ElseIf Not ProductTypeCI.IsSingleRow Then
        Throw New Structures.CacheItemException(ProductTypeCI, isSingleRowDataError:=True)
      Else
        _report.AddFilterListSection("Product Type", _ProductTypeID, ProductTypeCI.Data.Rows(0).Field(Of String)(DAL.Silos.ProductType.Fields.ProductTypeName))
      End If
    End If

    If _ProductCategoryID IsNot Nothing Then
      Dim ProductCategoryCI = DataLayer.ProductCategory.Get(_ProductCategoryID)
      If Not ProductCategoryCI.Success Then
        Throw New Structures.CacheItemException(ProductCategoryCI)
      ElseIf Not ProductCategoryCI.IsSingleRow Then
        Throw New Structures.CacheItemException(ProductCategoryCI, isSingleRowDataError:=True)
      Else
        _report.AddFilterListSection("Product Category", _ProductCategoryID, ProductCategoryCI.Data.Rows(0).Field(Of String)(DAL.Silos.ProductCategory.Fields.ProductCategoryName))
      End If
    End If

    If _ProductSubCategoryID IsNot Nothing Then
      ' Unlike the other lookups, ProductSubCategory.Get takes Nothing as its first argument and
      ' the ID as its second.
      Dim ProductSubCategoryCI = DataLayer.ProductSubCategory.Get(Nothing, _ProductSubCategoryID)
      If Not ProductSubCategoryCI.Success Then
        Throw New Structures.CacheItemException(ProductSubCategoryCI)
      ElseIf Not ProductSubCategoryCI.IsSingleRow Then
        Throw New Structures.CacheItemException(ProductSubCategoryCI, isSingleRowDataError:=True)
      Else
        _report.AddFilterListSection("Product Sub Category", _ProductSubCategoryID, ProductSubCategoryCI.Data.Rows(0).Field(Of String)(DAL.Silos.ProductSubCategory.Fields.ProductSubCategoryName))
      End If
    End If

    ' The flags are listed whether true or false, so the printout records exactly which options
    ' were applied.
    _report.AddFilterListSection("Organic?", _IsOrganic)
    _report.AddFilterListSection("Biodynamic?", _IsBiodynamic)
    _report.AddFilterListSection("Fine Wine?", _IsFineWine)
    _report.AddFilterListSection("Sparkling?", _IsSparkling)
    _report.AddFilterListSection("Vegetarian?", _IsVegetarian)
    _report.AddFilterListSection("Vegan?", _IsVegan)

    _report.AddFilterListSection("Search", _DBSearchText)

    ' Shows the HasStock flag; the next line shows IsNotZero, the other stock option passed to the
    ' item query.
    _report.AddFilterListSection("Show In Stock or Non Zero?", _HasStock)
    _report.AddFilterListSection("Show Non-Zero Only?", _IsNotZero)
    ' The notes come from the pick list row, not from any filter argument.
    _report.AddFilterListSection("Pick List Notes", _Notes)

  End Sub

  ''' <summary>
  ''' Binds the grid to the same item data as the report, without borders or row shading and at font
  ''' size 8, then adds the columns in this sequence.
  ''' </summary>
  Private Sub PickListItemGrid()

    Dim gridSection As New GridSection(reportType:=_report.PageType,
                                       data:=_PickListItemCacheItem.Data,
                                       borderType:=AbstractBorderType.None,
                                       shadeAlternateRows:=False,
                                       fontSize:=8)

    ' No width is given, unlike every other column here.
    gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.ProductFullName,
                          summaryType:=ColumnSummaryType.None,
                          name:="Product")

    gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.ProductTypeName,
                          summaryType:=ColumnSummaryType.None,
                          name:="Product Type",
                          width:=80)

    ' set up summary columns
    gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.ActualItemQty,
                          summaryType:=ColumnSummaryType.Sum,
                          name:="Actual" & vbNewLine & "Pick Qty",
                          width:=70,
                          valueFormat:="{0:n0}")

    ' A checkbox column with no data field behind it, left empty on every row.
    gridSection.AddBlankCheckboxColumn(width:=70,
                                       headerText:="Checked?")

    ' The location columns are added only when the pick list row enabled them, so the set of
    ' columns changes from one pick list to another.
    If _IsFromLocationUnit Then
      gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.FromStockLocationName,
                            summaryType:=ColumnSummaryType.None,
                            name:="From Stock" & vbNewLine & "Location",
                            width:=90)
    End If

    If _IsToLocationUnit Then
      gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.CompositeToStockLocationName,
                            summaryType:=ColumnSummaryType.None,
                            name:="To Stock" & vbNewLine & "Location",
                            width:=90)
    End If
    ' The item notes are a grid field, separate from the pick list notes in the filter section.
    gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.Notes,
                          summaryType:=ColumnSummaryType.None,
                          name:="Notes",
                          width:=150)

    ' The format {0:n0} rounds to a whole number with group separators, so 1234.6 prints as
    ' "1,235" under an English culture. Unlike the Actual Pick Qty column, this one is not summed.
    gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.FromStockQty,
                          summaryType:=ColumnSummaryType.None,
                          name:="From Depot" & vbNewLine & "Current Qty",
                          valueFormat:="{0:n0}",
                          width:=100)

    gridSection.AddColumn(column:=DAL.Silos.PickListItem.Fields.ToStockQty,
                          summaryType:=ColumnSummaryType.None,
                          name:="To Depot" & vbNewLine & "Current Qty",
                          valueFormat:="{0:n0}",
                          width:=70)

    ' add as a table
    _report.AddSection(gridSection)

  End Sub

#End Region

End Class
End Namespace
