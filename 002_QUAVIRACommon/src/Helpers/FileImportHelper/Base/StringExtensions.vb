Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace Helpers.FileImportHelper.Base
    ''' <summary>
    ''' Cell text tests used while importing. Both read the text in the current culture.
    ''' </summary>
    Public Module StringExtensions

        <Extension()>
        Public Function IsNumeric(value As String, style As NumberStyles) As Boolean
            Dim result As Decimal
            Return Decimal.TryParse(value, style, CultureInfo.CurrentCulture, result)
        End Function

        <Extension()>
        Public Function IsDate(value As String) As Boolean
            Dim result As Date
            Return Date.TryParse(value, CultureInfo.CurrentCulture, DateTimeStyles.None, result)
        End Function

    End Module
End Namespace
