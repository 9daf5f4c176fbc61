Imports System.Globalization

Namespace CloudStreet.WinForms.Controls.TextBoxes

  ''' <summary>A box for a date and time; T is the nullable date type, and an empty box has the value Nothing.</summary>
  Public Class MaskedDateTimeTextBox(Of T)
    Inherits MaskedTextBox(Of T)

    Private _value As T

    Public Property Value As T
      Get
        Return _value
      End Get
      Set(value As T)
        _value = value
        ShowValue(ContainsFocus)
      End Set
    End Property

    Protected Overrides Function FormatValue(forEditing As Boolean) As String
      Dim boxed As Object = _value
      If boxed Is Nothing Then Return ""
      Return CDate(boxed).ToString(If(String.IsNullOrEmpty(FormatString), "g", FormatString), CultureInfo.CurrentCulture)
    End Function

    Protected Overrides Sub ReadText(text As String)
      _value = ParseText(text, FormatString)
    End Sub

    ''' <summary>Reads text written in the format string, or any date the culture reads; anything else gives Nothing.</summary>
    Friend Shared Function ParseText(text As String, formatString As String) As T
      Dim s = If(text, "").Trim()
      Dim result As Date
      If s = "" Then Return Nothing
      If Not String.IsNullOrEmpty(formatString) AndAlso Date.TryParseExact(s, formatString, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, result) Then Return CType(CObj(result), T)
      If Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, result) Then Return CType(CObj(result), T)
      Return Nothing
    End Function

  End Class

End Namespace
