' Supplies the CSV field delimiter, the quote character that wraps fields, a comma substitute, and
' enums that choose each column's output format and how line breaks are replaced.
Namespace Helpers.CSVExportHelper.Constant
    Public Module Constants

        Public Const TEXT_DELIMITER As Char = ","c
        Public Const TEXT_QUALIFIER As Char = """"c

        ''' <summary>
        ''' Differs from TEXT_DELIMITER, so text that uses it in place of commas is not split into
        ''' extra fields.
        ''' </summary>
        Public Const COMMA_REPLACEMENT_CHAR As Char = "٬"c

        Public Enum Format
            Text = 1
            [Date] = 2
            DateWithDayAndMonth = 3
            DateTime = 4
            DateTimeWithDayAndMonth = 5
            YesNo = 6
            YesNull = 7
            PassNull = 8
            FailNull = 9
            Decimal2DP = 10
            Decimal3DP = 11
            [Integer] = 12
            Money2DP = 13
            Percentage0DP = 14
            Percentage1DP = 15
            Percentage2DP = 16
        End Enum

        Public Enum NewLineReplacement
            Comma = 1
            Space = 2
        End Enum

    End Module
End Namespace
