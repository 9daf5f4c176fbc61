' Holds Excel number-format strings: two with a pound sign for money and two without, each with
' thousands separators and four or two decimal places.
Namespace Helpers.ExcelExportHelper
    Public Module ExcelExportFormats

#Region "Money Formats"

        Public Const EXCEL_MONEY_4DP As String = "£#,##0.0000"
        Public Const EXCEL_MONEY_2DP As String = "£#,##0.00"

#End Region

#Region "Decimal Formats"

        Public Const EXCEL_DECIMAL_4DP As String = "#,##0.0000"
        Public Const EXCEL_DECIMAL_2DP As String = "#,##0.00"

#End Region

    End Module
End Namespace
