' Imports a supplier price workbook chosen by the user and reports how many rows came out valid
' and invalid. Import asks for an .xlsx file and describes the columns it expects. It then runs
' the SupplierPriceImport_Delete procedure and lets the Excel helper read the workbook, calling
' SaveRow for each row. SaveRow sends the row's price, validity, price id, error message and row
' number to the save procedure and updates the progress box. Afterwards the valid and invalid sets
' are read back from the data layer to build the summary shown to the user.
Imports QUAVIRA.Common

Namespace ExcelImport_SupplierPrice.Editor

  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

#Region " Private Members "

    ''' <summary>
    ''' Screen configuration that supplies the field controls; it is set in the constructor.
    ''' </summary>
    Private _cfg As Configuration

#End Region

#Region " Constructors "

    Friend Sub New(config As Configuration)
      Me._cfg = config
    End Sub

#End Region

#Region " CustomMethods "

    ''' <summary>
    ''' Returns a cancel result when no file is picked, and an error result for the first step that
    ''' fails (delete, workbook import, valid read or invalid read). Otherwise it returns success,
    ''' even when invalid rows were found.
    ''' </summary>
    Friend Function Import() As Structures.ICustomMethodResult

      With Me._cfg.Fields

        Dim fileName As String = MainFormHelpers.ShowOpenFileDialog(
          "Please select an Supplier Prices file to import",
          Nothing,
          "Excel Workbook (*.xlsx)|*.xlsx",
          Nothing)

        ' Both Nothing and an empty string from the dialog count as backing out; nothing has been
        ' deleted at this point.
        If String.IsNullOrEmpty(fileName) = True Then
          Return New Structures.CustomMethodCancel()
        End If

        Dim importFileModel = New Common.Helpers.FileImportHelper.Model.ImportFileModel(
          fileName,
          Nothing,
          False,
          1,
          2)

        ' Each column pairs a field name with the workbook header text and the .NET type the cell
        ' is read as; RowNo, IsValid and ErrorMessage are given no header.
        importFileModel.AddColumn("RowNo", Nothing, GetType(Int32), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.SUPPLIERNAME, "Supplier", GetType(String), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.SUPPLIERQUOTENAME, "Supplier Quote", GetType(String), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.STOCKTYPENAME, "Stock Type", GetType(String), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.PRODUCTFULLNAME, "Product", GetType(String), Nothing, False)
        ' The expected header text is "Product", a line break and then "Volume", built by
        ' replacing the placeholder with vbNewLine.
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.PRODUCTVOLUME, "Product{0}Volume".Replace("{0}", vbNewLine), GetType(Decimal), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.BATCHSIZE, "Case Size", GetType(Int32), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.BATCHPRICE, "Case Price", GetType(Decimal), Nothing, True)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.CURRENCYCODE, "Currency", GetType(String), Nothing, False)
        importFileModel.AddColumn(DAL.Silos.SupplierPrice_ValidImport.Fields.SUPPLIERPRICEID, DAL.Silos.SupplierPrice_ValidImport.Fields.SUPPLIERPRICEID, GetType(Int32), Nothing, True)
        importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing, False)
        importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing, False)

        ' Runs before the workbook is read, so a failed delete returns before anything is
        ' imported.
        Dim result As DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.SupplierPriceImport_Delete.Execute()

        If result.Success = False Then
          Return New Structures.CustomMethodError(result)
        End If

        Dim excelHelper = New Common.Helpers.FileImportHelper.ExcelImportHelper(importFileModel)
        Dim importResult As Common.Helpers.FileImportHelper.Model.FileImportResult =
          excelHelper.Import(New Common.Helpers.FileImportHelper.Base.FileImportHelper.SaveRowDelegate(AddressOf SaveRow))

        If importResult.IsSuccess = False Then
          Return New Structures.CustomMethodError(importResult.ErrorMessage)
        End If

        ' The counts come from what the data layer holds after the import, not from the rows
        ' SaveRow was given.
        Dim validImport As DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.Get()

        If validImport.Success = False Then
          Return New Structures.CustomMethodError(validImport)
        End If

        Dim invalidImport As DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.Get()
        If invalidImport.Success = False Then
          Return New Structures.CustomMethodError(invalidImport)
        End If

        Dim validCount As Integer = validImport.Data.Rows.Count
        Dim invalidCount As Integer = invalidImport.Data.Rows.Count
        ' With 5 valid and 2 invalid rows, the message is "5 Valid Price Row(s) imported", a line
        ' break, "2 Invalid Price Row(s) imported", a blank line and the commit warning. With 0
        ' and 0, every part is empty and an empty message box is shown.
        Dim message As String =
          If( _
            validCount > 0,
            "{0} Valid Price Row(s) imported".Replace("{0}", validCount), "") &
          If( _
            validCount > 0 AndAlso invalidCount > 0,
            "{0}".Replace("{0}", vbNewLine), "") &
          If( _
            invalidCount > 0,
            "{0} Invalid Price Row(s) imported{1}{2}".Replace("{0}", invalidCount).Replace("{1}", vbNewLine).Replace("{2}", vbNewLine) &
            "Data cannot be committed to the database until all rows are valid", "")
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(message, False)

        Return New Structures.CustomMethodSuccess()

      End With

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Called by the Excel helper for each workbook row; current is the counter the helper passes,
    ''' and it is shown in the progress box.
    ''' </summary>
    Private Function SaveRow(current As Integer, importRow As DataRow) As Common.Helpers.FileImportHelper.Model.SaveRowResult

      With Me._cfg.Fields

        ' Only these five fields are sent to the save procedure. ISVALID is read as a non-nullable
        ' Boolean, so a row where it is null would throw from Field(Of Boolean), while the other
        ' four values may be Nothing.
        Dim result As DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.SupplierPriceImport.Save(
          importRow.Field(Of Decimal?)(DAL.Silos.SupplierPrice_ValidImport.Fields.BATCHPRICE),
          importRow.Field(Of Boolean)(DAL.Silos.SupplierPrice_ValidImport.Fields.ISVALID),
          importRow.Field(Of Integer?)(DAL.Silos.SupplierPrice_ValidImport.Fields.SUPPLIERPRICEID),
          importRow.Field(Of String)(DAL.Silos.SupplierPrice_ValidImport.Fields.ERRORMESSAGE),
          importRow.Field(Of Integer?)(DAL.Silos.SupplierPrice_ValidImport.Fields.ROWNO))

        .ImportProgressTextBox.Value = "{0}".Replace("{0}", current)

        'yield control to UI so that importProgressTextBox can be updated and also to allow user to turn off the hourglass mouse pointer
        Application.DoEvents()

        ' Hands the save procedure's error message and success flag back to the import helper as
        ' the row's result.
        Return New Common.Helpers.FileImportHelper.Model.SaveRowResult(result.ErrorMessage, result.Success)

      End With

    End Function

#End Region

  End Class

End Namespace
