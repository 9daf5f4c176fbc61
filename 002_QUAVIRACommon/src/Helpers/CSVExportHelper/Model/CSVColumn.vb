' Describes one output column: its source field, heading, Boolean flag, display format and how
' text line breaks are replaced.
Imports QUAVIRA.Common.Helpers.CSVExportHelper.Constant.Constants

Namespace Helpers.CSVExportHelper.Model
    Public Class CSVColumn
        Public Property FieldName As String = Nothing
        Public Property Caption As String = Nothing
        Public Property IsBoolean As Boolean = False
        Public Property Format As Format = Format.Text
        Public Property NewLineReplacement As NewLineReplacement = Constant.Constants.NewLineReplacement.Space
        Public ReadOnly Property NewLineReplacementChar As String
            Get
                ' Comma gives "٬ " and anything else gives " ", so with Comma, "a" CR LF "b"
                ' becomes "a٬ b".
                Return If(NewLineReplacement = Constant.Constants.NewLineReplacement.Comma, "٬", "") & " "
            End Get
        End Property
    End Class
End Namespace
