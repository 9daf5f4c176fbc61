' Exports filtered supplier prices to an Excel workbook. It asks for a .xlsx path, loads the price
' list using the filter values on the configuration's Fields, maps its fields to labelled,
' formatted columns, and runs the export helper, which reports progress through UpdateProgress.
' The method returns a cancel result if no file is chosen, an error result if loading or exporting
' fails, and otherwise a success result after opening the file.
Option Explicit On

Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace ExcelExport_SupplierPrice.Editor
	Public Class CustomMethods
		Inherits CloudStreet.WinForms.Base.CustomMethods

		Private _cfg As Configuration

		Friend Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Friend Function Export() As ICustomMethodResult
			With _cfg.Fields
				Dim fileName As String = MainFormHelpers.ShowSaveFileDialog(
					"Save Supplier Prices As",
					 Nothing,
					 "Excel Workbook (*.xlsx)|*.xlsx",
					 ".xlsx"
				)

				' An empty or Nothing file name counts as the user cancelling, and no data is
				' loaded.
				If String.IsNullOrEmpty(fileName) Then Return New CustomMethodCancel()

				' The first three arguments are passed as Nothing; the six filter values come from
				' the editor fields.
				Dim result As CacheItem = RENNONOR.DataLayer.SupplierPrice_List.Get(
						Nothing,
						Nothing,
						Nothing,
						.Main_ProducerIDFilter,
						.Main_ProductIDFilter,
						.Main_ProductTypeIDFilter,
						.Main_StockTypeIDFilter,
						.Main_SupplierIDFilter,
						.Main_SupplierQuoteIDFilter
				)

				' The failed load result is wrapped together with a source location and the method
				' name.
				If Not (result.Success) Then Return New CustomMethodError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ExcelExport_SupplierPrice.Editor\CustomMethods.vb", "Export")

				Dim workSheetData As New Common.Helpers.ExcelExportHelper.Model.ExportWorkSheetModel(fileName, "Price Sheet", result.Data, True, True)

				workSheetData.AddColumn("Supplier", Common.DAL.Silos.SupplierPrice_List.Fields.SUPPLIERNAME, Nothing, True, False)
				workSheetData.AddColumn("Supplier Quote", Common.DAL.Silos.SupplierPrice_List.Fields.SUPPLIERQUOTENAME, Nothing, True, False)
				workSheetData.AddColumn("Stock Type", Common.DAL.Silos.SupplierPrice_List.Fields.STOCKTYPENAME, Nothing, True, False)
				workSheetData.AddColumn("Product", Common.DAL.Silos.SupplierPrice_List.Fields.PRODUCTFULLNAME, Nothing, True, False)
				' vbCrLf splits this header over two lines, and the format shows 1234.5 as
				' "1,234.50".
				workSheetData.AddColumn(String.Format("Product{0}Volume", vbCrLf), Common.DAL.Silos.SupplierPrice_List.Fields.PRODUCTVOLUME, "#,##0.00", True, False)
				workSheetData.AddColumn("Case Size", Common.DAL.Silos.SupplierPrice_List.Fields.BATCHSIZE, Nothing, True, False)
				' Case price keeps four decimals, so 1.5 is written as "1.5000".
				workSheetData.AddColumn("Case Price", Common.DAL.Silos.SupplierPrice_List.Fields.BATCHPRICE, "#,##0.0000", False, False)
				workSheetData.AddColumn("Currency", Common.DAL.Silos.SupplierPrice_List.Fields.CURRENCYCODE, Nothing, True, False)
				' The ID column uses the field name as its header and differs from the other
				' columns only in its last flag.
				workSheetData.AddColumn(Common.DAL.Silos.SupplierPrice_List.Fields.SUPPLIERPRICEID, Common.DAL.Silos.SupplierPrice_List.Fields.SUPPLIERPRICEID, Nothing, True, True)

				Dim helper As New Common.Helpers.ExcelExportHelper.ExcelExportHelper(workSheetData)
				' UpdateProgress is called back by the helper while it writes the workbook.
				Dim exportResult As Common.Helpers.ExcelExportHelper.Model.ExcelExportResult = helper.Export(AddressOf UpdateProgress)
				If Not (exportResult.IsSuccess) Then Return New CustomMethodError(exportResult.ErrorMessage)

				' The file is opened only after a successful export.
				MainFormHelpers.ViewFile(workSheetData.FileName)

			End With

			Return New CustomMethodSuccess()
		End Function

		''' <summary>
		''' Shows progress as "current/total", for example 12 of 40 as "12/40". DoEvents processes
		''' pending window messages so the text box repaints while the export runs on this thread.
		''' </summary>
		Private Sub UpdateProgress(ByVal current As Integer, ByVal total As Integer)
			With _cfg.Fields
				.ExportProgressTextBox.Value = String.Format("{0}/{1}", current.ToString(), total.ToString())

				Windows.Forms.Application.DoEvents()
			End With
		End Sub

	End Class

End Namespace
