' Builds a report listing product labels from the product label list data, on an A4 landscape
' page. The constructor loads that data once and throws a CacheItemException if the load failed,
' so an instance only exists once its data is in hand. GenerateReport then creates the report over
' that data, adds one seven-column grid section and returns the report.
#Region " Imports "

Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Constants

Imports sc = QUAVIRA.Common.DAL.Silos
Imports CloudStreet.Reporting

#End Region

Namespace Reports.Label.Excel

	Public Class Report
		Implements Interfaces.IReport

#Region " Accessors "

		Public ReadOnly Property DocumentFileName As String = "Labels Report" Implements Interfaces.IReport.DocumentFileName

#End Region

#Region " Private Variables "

		Private _report As CloudStreetReport
		''' <summary>
		''' Loaded once in the constructor and read by both GenerateReport and the grid method, so
		''' the report and its grid share the same row set.
		''' </summary>
		Private ReadOnly _product_LabelListCacheItem As DAL.Framework.CacheItem

#End Region

#Region " Constructor "

		Public Sub New()

			_product_LabelListCacheItem = Helpers.RENNONOR.DataLayer.Product_LabelList.Get()
			' A failed load stops construction here, so GenerateReport never runs against an
			' unsuccessful cache item.
			If Not _product_LabelListCacheItem.Success Then Throw New Structures.CacheItemException(_product_LabelListCacheItem, False, False)

		End Sub

#End Region

#Region " Main Report "

		Public Function GenerateReport() As CloudStreetReport Implements Interfaces.IReport.GenerateReport

			' A new report replaces any previous one on each call, and it must exist before
			' Product_LabelListGrid runs, because that method reads _report.PageType.
			_report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _product_LabelListCacheItem.Data)

			Product_LabelListGrid()

			Return _report

		End Function

#End Region

#Region " Product_LabelListGrid Section "

		Private Sub Product_LabelListGrid()

			Dim p_GridSection As New GridSection(_report.PageType, _product_LabelListCacheItem.Data, AbstractBorderType.vbGridCellsTBLR)

			p_GridSection.AddColumn(sc.Product_LabelList.Fields.PRODUCTNAME, ColumnType.VarChar, , , "Product Name", , , 300)
			p_GridSection.AddColumn(sc.Product_LabelList.Fields.PRODUCERNAME, ColumnType.VarChar, , , "Producer", , , 300)
			' Vintage is a right-aligned decimal column, and the {0:f0} pattern drops the
			' fraction, so 2015.0 shows as 2015.
			p_GridSection.AddColumn(sc.Product_LabelList.Fields.VINTAGE, ColumnType.Decimal, , AlignmentH.Right, "Vintage", , , 60, , , "{0:f0}")
			p_GridSection.AddColumn(sc.Product_LabelList.Fields.REGIONNAME, ColumnType.VarChar, , , "Region", , , 120)
			p_GridSection.AddColumn(sc.Product_LabelList.Fields.COUNTRYNAME, ColumnType.VarChar, , , "Country", , , 120)
			p_GridSection.AddColumn(sc.Product_LabelList.Fields.SHORTTASTINGNOTE, ColumnType.VarChar, , , "Short Tasting Note", , , 500)
			p_GridSection.AddColumn(sc.Product_LabelList.Fields.RETAILPRICETEXT, ColumnType.VarChar, , AlignmentH.Right, "Price", , , 90)

			_report.AddSection(p_GridSection, SpacerType.EndOfReport)

		End Sub

#End Region

	End Class

End Namespace
