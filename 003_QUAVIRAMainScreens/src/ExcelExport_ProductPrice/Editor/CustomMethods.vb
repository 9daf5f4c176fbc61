' Exports the product price list to an Excel workbook. It asks for a file path, fetches the rows
' using the screen's current filter fields, maps them to formatted columns and writes the file
' while reporting progress. It then opens the finished file and returns a success, cancel or error
' result for BusinessLogic.Main_PreSave_Action to act on.
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures

Namespace ExcelExport_ProductPrice.Editor

    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

#Region " Private "

        Private _cfg As Configuration

#End Region

#Region " Ctor "

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Methods "

        Friend Function Export() As ICustomMethodResult

            Dim d = _cfg.Fields

            Dim filePath = MainFormHelpers.ShowSaveFileDialog("Save Product Prices As", Nothing, "Excel Workbook (*.xlsx)|*.xlsx", ".xlsx")

            ' A null or empty path means the save dialog was dismissed, so the export ends as a
            ' cancel without touching any data.
            If String.IsNullOrEmpty(filePath) Then Return New CustomMethodCancel

            'Export everything

            Dim result = Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.Get(d.Main_DBSearchTextFilter, d.Main_ClientTypeIDFilter, False, False, d.Main_IsBiodynamicFilter, d.Main_IsFineWineFilter, False, d.Main_IsOrganicFilter, d.Main_IsSparklingFilter, False, False, False, d.Main_ProducerIDFilter, d.Main_ProductCategoryIDFilter, d.Main_ProductIDFilter, d.Main_ProductSubCategoryIDFilter, d.Main_ProductTypeIDFilter, d.Main_StockTypeIDFilter, d.Main_SupplierIDFilter, Nothing, Nothing)

            ' The rows were fetched using the Main_ filter values from Fields plus fixed False and
            ' Nothing arguments. A failed fetch returns an error that carries the data result, a
            ' source file path and the method name.
            If result.Success = False Then Return New CustomMethodError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ExcelExport_ProductPrice.Editor\CustomMethods.vb", "Export")

            Dim model = New Common.Helpers.ExcelExportHelper.Model.ExportWorkSheetModel(filePath, "Price Sheet", result.Data, True, True)

            model.AddColumn("Product", Common.DAL.Silos.ProductPrice_List.Fields.PRODUCTFULLNAME, Nothing, True, False)
            model.AddColumn("Product Type", Common.DAL.Silos.ProductPrice_List.Fields.PRODUCTTYPENAME, Nothing, True, False)
            model.AddColumn("Client Type", Common.DAL.Silos.ProductPrice_List.Fields.CLIENTTYPENAME, Nothing, True, False)
            model.AddColumn("Stock Type", Common.DAL.Silos.ProductPrice_List.Fields.STOCKTYPENAME, Nothing, True, False)
            ' Cost and Price use four decimal places and RRP uses two, so a value of 12.5 appears
            ' as £12.5000 in the first case and £12.50 in the second.
            model.AddColumn("Avg Cost Price", Common.DAL.Silos.ProductPrice_List.Fields.ITEMCOSTPRICE, "£#,##0.0000", True, False)
            model.AddColumn("RRP", Common.DAL.Silos.ProductPrice_List.Fields.RRP, "£#,##0.00", True, False)
            model.AddColumn("Price", Common.DAL.Silos.ProductPrice_List.Fields.ITEMPRICE, "£#,##0.0000", False, False)
            model.AddColumn(Common.DAL.Silos.ProductPrice_List.Fields.PRODUCTPRICEID, Common.DAL.Silos.ProductPrice_List.Fields.PRODUCTPRICEID, Nothing, True, True)

            Dim exportHelper = New Common.Helpers.ExcelExportHelper.ExcelExportHelper(model)
            ' UpdateProgress is passed as the callback, so the dialog's text box is updated while
            ' the workbook is written.
            Dim exportResult = exportHelper.Export(AddressOf UpdateProgress)

            If exportResult.IsSuccess = False Then Return New CustomMethodError(exportResult.ErrorMessage)

            'Show the file

            MainFormHelpers.ViewFile(model.FileName)

            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Shows progress as current over total; for example, 3 and 10 give "3/10".
        ''' </summary>
        Private Sub UpdateProgress(current As Integer, total As Integer)

            Dim d = _cfg.Fields

            d.ExportProgressTextBox.Value = $"{current.ToString}/{total.ToString}"

            ' Processes pending window messages so the new text is painted during the long export.
            ' The buttons were locked beforehand so these messages cannot start a second export.
            Application.DoEvents()

        End Sub

#End Region

    End Class

End Namespace
