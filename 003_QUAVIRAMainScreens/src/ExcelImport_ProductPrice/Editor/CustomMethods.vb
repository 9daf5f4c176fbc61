' Imports product prices from an .xlsx workbook chosen by the user into staging tables for valid
' and invalid rows, then reports how many of each were stored. Import describes the expected
' columns in an ImportFileModel, clears the staging data, and hands the model to
' ExcelImportHelper, which calls back into SaveRow per row. SaveRow writes each row through
' ProductPriceImport.Save and updates the on-screen progress. After the helper finishes, Import
' re-reads both tables to build its summary, so the clear must run before the helper for the
' counts to cover only this file.
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.FileImportHelper
Imports QUAVIRA.Common.Helpers.FileImportHelper.Model
Imports QUAVIRA.Common.Structures

Namespace ExcelImport_ProductPrice.Editor
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
        MyBase.New()
        _cfg = config
    End Sub

#Region " Import "
    ''' <summary>
    ''' Returns a cancel result when no file is picked. It returns an error result at the first
    ''' failure of the clear, the import or either table read. Only a full run shows the summary and
    ''' returns success.
    ''' </summary>
    Friend Function Import() As ICustomMethodResult

        With _cfg.Fields

            ' get the file path to import
            Dim filePath = MainFormHelpers.ShowOpenFileDialog(
                "Please select an Product Prices file to import",
                Nothing,
                "Excel Workbook (*.xlsx)|*.xlsx")
            ' An empty path from the dialog is treated as the user cancelling, before any table is
            ' touched.
            If String.IsNullOrEmpty(filePath) Then Return New CustomMethodCancel

            ' create the file structure
            Dim model As New ImportFileModel(filePath)
            ' NOTE: if it has a name of VALUE, it must be in the SILO
            model.AddColumn("RowNo", , GetType(Integer))
            model.AddColumn(ProductPrice_validImport.Fields.PRODUCTFULLNAME, "Product")
            model.AddColumn(ProductPrice_validImport.Fields.PRODUCTTYPENAME, "Product Type")
            model.AddColumn(ProductPrice_validImport.Fields.CLIENTTYPENAME, "Client Type")
            model.AddColumn(ProductPrice_validImport.Fields.STOCKTYPENAME, "Stock Type")
            model.AddColumn(ProductPrice_validImport.Fields.ITEMCOSTPRICE, "Avg Cost Price", GetType(Decimal))
            model.AddColumn(ProductPrice_validImport.Fields.RRP, "RRP", GetType(Decimal))
            model.AddColumn(ProductPrice_validImport.Fields.ITEMPRICE, "Price", GetType(Decimal), , True)
            model.AddColumn(ProductPrice_validImport.Fields.PRODUCTPRICEID, ProductPrice_validImport.Fields.PRODUCTPRICEID, GetType(Integer), , True)
            model.AddColumn("IsValid", , GetType(Boolean))
            model.AddColumn("ErrorMessage", , GetType(String))

            'delete all rows in ProductPrice_ValidImport Table
            Dim pr As ProcResult = RENNONOR.DataLayer.ProductPriceImport_Delete.Execute()
            ' The clear runs before the helper opens the file, so if it fails nothing new is
            ' imported.
            If Not pr.Success Then
                Return New CustomMethodError(pr, , "Import")
            End If

            ' load the Import Helper
            Dim helper As New ExcelImportHelper(model)

            ' Import the data (...the Helper will take care of errors and validation
            Dim result As FileImportResult = helper.Import(AddressOf Me.SaveRow)
            ' Nothing here removes rows that SaveRow already stored before the helper reported a
            ' failure, so they stay in the staging tables.
            If Not result.IsSuccess Then Return New CustomMethodError(result.ErrorMessage)

            ' completed (...refresh the list)
            Dim cipv As CacheItem = RENNONOR.DataLayer.ProductPrice_validImport.Get
            If Not cipv.Success Then
                Return New CustomMethodError(cipv, , "Import")
            End If
            Dim cipi As CacheItem = RENNONOR.DataLayer.ProductPrice_InvalidImport.Get
            If Not cipi.Success Then
                Return New CustomMethodError(cipi, , "Import")
            End If


            Dim validLines As Integer = cipv.Data.Rows.Count
            Dim InvalidLines As Integer = cipi.Data.Rows.Count
            ' Example: 3 valid and 2 invalid rows give "3 Valid Price Row(s) imported", a line
            ' break, then "2 Invalid Price Row(s) imported", two line breaks and the commit
            ' warning. With 0 and 0 the message is empty.
            Dim message As String = If(validLines > 0, String.Format("{0} Valid Price Row(s) imported", validLines), "")
            message += If(validLines > 0 AndAlso InvalidLines > 0, String.Format("{0}", vbCrLf), "")
            message += If(
                InvalidLines > 0,
                String.Format("{0} Invalid Price Row(s) imported{1}{2}Data cannot be committed to the database until all rows are valid", InvalidLines, vbCrLf, vbCrLf),
                "")
            MessageBoxHelper.ShowOK(message)

            Return New CustomMethodSuccess
        End With
    End Function

    ''' <summary>
    ''' The helper calls this with a running counter and the current row. The Save call receives the
    ''' row's validity flag and error text along with its row number, price and price id.
    ''' </summary>
    Private Function SaveRow(current As Integer, importRow As DataRow) As SaveRowResult

        Dim result As SaveRowResult
        With _cfg.Fields

            'Product Price Import into ProductPrice_ValidImport or ProductPrice_InvalidImport table
            Dim pr As ProcResult = RENNONOR.DataLayer.ProductPriceImport.Save(
                    importRow.Field(Of Boolean)(ProductPrice_validImport.Fields.ISVALID),
                    importRow.Field(Of String)(ProductPrice_validImport.Fields.ERRORMESSAGE),
                    importRow.Field(Of Integer?)(ProductPrice_validImport.Fields.ROWNO),
                    importRow.Field(Of Decimal?)(ProductPrice_validImport.Fields.ITEMPRICE),
                    importRow.Field(Of Integer?)(ProductPrice_validImport.Fields.PRODUCTPRICEID))

            ' Update the ImportProgress TextBox
            .ImportProgressTextBox.Value = String.Format("{0}", current)
            ' DoEvents lets the form process pending messages, so the progress text repaints while
            ' the import loop is running.
            Application.DoEvents()

            ' The save's error text and success flag go back to the helper unchanged.
            result = New SaveRowResult(pr.ErrorMessage, pr.Success)

        End With

        Return result

    End Function

#End Region

End Class
End Namespace
