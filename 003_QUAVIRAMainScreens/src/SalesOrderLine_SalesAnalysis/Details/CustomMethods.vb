' Exports the sales analysis grid to a CSV file when the user asks for it. A save dialog supplies
' the target path, and if no path comes back the method reports a cancel and builds nothing.
' Otherwise it pairs each heading with a field of the sales analysis silo and, where needed, a
' display format. It hands that model to the CSV export helper and turns the helper's Boolean
' result into a success result, or an error result that carries the helper's message. The
' configuration passed to the constructor is kept for the life of the instance.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers.CSVExportHelper
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Helpers.CSVExportHelper.Model
Imports CloudStreet.Reporting
Imports QUAVIRA.Main.WinForms.ExtensionMethods

Namespace SalesOrderLine_SalesAnalysis.Details
    ''' <summary>
    ''' Holds actions specific to this screen on top of the base custom-methods class; the handler
    ''' here returns an ICustomMethodResult of one of three kinds: success, cancel or error.
    ''' </summary>
    Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods
        ''' <summary>
        ''' Configuration received at construction; it is assigned only in the constructor.
        ''' </summary>
        Private _cfg As Configuration

        ''' <summary>
        ''' Friend, so only code in the same assembly can create an instance; the configuration is
        ''' stored exactly as given.
        ''' </summary>
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Custom Functions"
        ''' <summary>
        ''' Runs in four steps: ask for a path, build the column model, run the export, then map its
        ''' outcome to a result. No export is attempted until a path has been chosen.
        ''' </summary>
        Friend Overloads Function ExportSalesAnalysisButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
            Dim fm = _cfg.Fields
            ' The dialog is limited to CSV documents and uses .csv as the default extension; the
            ' returned string is the path the export will write to.
            Dim filename As String = MainFormHelpers.ShowSaveFileDialog("Save Sales Analysis As", Nothing, "CSV Document (*.csv)|*.csv", ".csv")
            ' Both Nothing and an empty string are treated as the user backing out, so the method
            ' returns a cancel rather than an error.
            If String.IsNullOrEmpty(filename) Then
                Return New CustomMethodCancel
            Else
                ' Rows come from the grid's cached data as it stands at the moment of the click,
                ' because no query runs here. Each CSVColumn maps a heading to a silo field.
                ' Captions containing vbCrLf split the heading over two lines, and numeric and
                ' date fields carry a format constant. The two flag columns, credit and delivery,
                ' are marked IsBoolean and use the YesNo format. Columns are listed in the order
                ' they are handed to the exporter.
                Dim exportModel = New CSVExportModel With {
                        .OutputFilename = filename,
                        .DataSource = Grid_DATA.CacheItem.Data,
                        .Columns = New List(Of CSVColumn) From
                        {
                                    New CSVColumn With {.Caption = "Buying Client", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ClientName},
                                    New CSVColumn With {.Caption = "Product / Delivery Method", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ProductFullName},
                                    New CSVColumn With {.Caption = "Stock Type", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.StockTypeName},
                                    New CSVColumn With {.Caption = "Line Type", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.LineTypeName},
                                    New CSVColumn With {.Caption = $"Line{vbCrLf}Margin %", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.LineMarginPercent, .Format = Constant.Constants.Format.Percentage2DP},
                                    New CSVColumn With {.Caption = $"Line{vbCrLf}Margin", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.LineMargin, .Format = Constant.Constants.Format.Money2DP},
                                    New CSVColumn With {.Caption = $"Item{vbCrLf}Qty", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ItemQty, .Format = Constant.Constants.Format.Integer},
                                    New CSVColumn With {.Caption = $"Item Price{vbCrLf}Exc VAT", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ItemPriceExcVAT, .Format = Constant.Constants.Format.Money2DP},
                                    New CSVColumn With {.Caption = "Item Cost", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ItemCostPrice, .Format = Constant.Constants.Format.Money2DP},
                                    New CSVColumn With {.Caption = $"Line Price{vbCrLf}Inc VAT", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.LinePriceIncVAT, .Format = Constant.Constants.Format.Money2DP},
                                    New CSVColumn With {.Caption = $"Line Price{vbCrLf}Exc VAT", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.LinePriceExcVAT, .Format = Constant.Constants.Format.Money2DP},
                                    New CSVColumn With {.Caption = "Line Cost", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.LineCostPrice, .Format = Constant.Constants.Format.Money2DP},
                                    New CSVColumn With {.Caption = "Discount %", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.DiscPercent, .Format = Constant.Constants.Format.Percentage0DP},
                                    New CSVColumn With {.Caption = "Client Type", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ClientTypeName},
                                    New CSVColumn With {.Caption = "Sale By", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.SaleByUserDisplayName},
                                    New CSVColumn With {.Caption = $"Credit{vbCrLf}Line?", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.IsCredit, .IsBoolean = True, .Format = Constant.Constants.Format.YesNo},
                                    New CSVColumn With {.Caption = $"Delivery{vbCrLf}Line?", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.IsDelivery, .IsBoolean = True, .Format = Constant.Constants.Format.YesNo},
                                    New CSVColumn With {.Caption = "Email", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.OrderContactEmail},
                                    New CSVColumn With {.Caption = $"Invoice{vbCrLf}Postcode", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.InvoicePostCode},
                                    New CSVColumn With {.Caption = $"Delivery{vbCrLf}Postcode", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.DeliveryPostCode},
                                    New CSVColumn With {.Caption = "Order No", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.SalesOrderNo},
                                    New CSVColumn With {.Caption = "Order Date", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.OrderDateTime, .Format = Constant.Constants.Format.Date},
                                    New CSVColumn With {.Caption = "Order Status", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.OrderStatusName},
                                    New CSVColumn With {.Caption = "Account Manager", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.AccountManagerUserDisplayName},
                                    New CSVColumn With {.Caption = "Sale Depot", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.SaleLocationName},
                                    New CSVColumn With {.Caption = "Dispatch Depot", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.DispatchLocationName},
                                    New CSVColumn With {.Caption = "Selling Client", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.SellingClientName},
                                    New CSVColumn With {.Caption = "Colour", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ColourName},
                                    New CSVColumn With {.Caption = $"Product{vbCrLf}Type", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ProductTypeName},
                                    New CSVColumn With {.Caption = $"Product{vbCrLf}Category", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ProductCategoryName},
                                    New CSVColumn With {.Caption = $"Product{vbCrLf}Sub Cat", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ProductSubCategoryName},
                                    New CSVColumn With {.Caption = "Producer", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ProducerName},
                                    New CSVColumn With {.Caption = "Strength %", .FieldName = DAL.Silos.SalesOrderLine_SalesAnalysis.Fields.ProductStrength, .Format = Constant.Constants.Format.Percentage2DP}
                                }
                        }
                ' The helper receives the whole model at construction; the export itself runs only
                ' on the following call.
                Dim export = New CSVExportHelper(exportModel)

                ' ExportCSVFile reports failure through its Boolean return and gives the details
                ' through ErrorMessage, which is read only on the failing branch.
                If Not export.ExportCSVFile(True) Then
                    ' The message is the shared prefix constant, then "exporting the Sales
                    ' Analysis Report:", then a blank line, then the helper's own error text.
                    Return New CustomMethodError($"{AN_ERROR_OCCURRED_WHILE} exporting the Sales Analysis Report:{vbCrLf}{vbCrLf}{export.ErrorMessage}")
                Else
                    ' The success result carries no data; the chosen path is not passed back to
                    ' the caller.
                    Return New CustomMethodSuccess
                End If
            End If
        End Function
#End Region


    End Class
End Namespace
