Imports System.Globalization

Namespace CloudStreet.WinForms.Controls.TextBoxes

  ''' <summary>A box for a number of type T (Integer or Decimal); an empty box has the value Nothing.</summary>
  Public Class MaskedNumericTextBox(Of T As Structure)
    Inherits MaskedTextBox(Of T)

    Private _value As T?
    Private _minValue As Decimal?
    Private _maxValue As Decimal?

    Public Sub New()
      TextAlignment = HorizontalAlignment.Right
    End Sub

    Public Property Value As T?
      Get
        Return _value
      End Get
      Set(value As T?)
        _value = value
        ShowValue(ContainsFocus)
      End Set
    End Property

    ''' <summary>
    ''' The lowest value the screen accepts (the screens compare Value with it); T's own lowest if not set. A Decimal
    ''' whatever T is: the screens give Integer boxes Decimal limits (0D), also under Option Strict On.
    ''' </summary>
    Public Property MinValue As Decimal
      Get
        Return If(_minValue, Convert.ToDecimal(GetType(T).GetField("MinValue").GetValue(Nothing)))
      End Get
      Set(value As Decimal)
        _minValue = value
      End Set
    End Property

    ''' <summary>The highest value the screen accepts; T's own highest if not set.</summary>
    Public Property MaxValue As Decimal
      Get
        Return If(_maxValue, Convert.ToDecimal(GetType(T).GetField("MaxValue").GetValue(Nothing)))
      End Get
      Set(value As Decimal)
        _maxValue = value
      End Set
    End Property

    Protected Overrides Function FormatValue(forEditing As Boolean) As String
      If Not _value.HasValue Then Return ""
      Dim number = DirectCast(_value.Value, IFormattable)
      ' A percent box is typed in as a percent: 0.135 is typed as 13.5.
      If forEditing AndAlso IsPercentFormat(FormatString) Then number = Convert.ToDecimal(number) * 100D
      If forEditing OrElse String.IsNullOrEmpty(FormatString) Then Return number.ToString(Nothing, CultureInfo.CurrentCulture)
      Try
        Return number.ToString(FormatString, CultureInfo.CurrentCulture)
      Catch ex As FormatException
        ' A format for another kind of number ("d0" on a Decimal): show it plain.
        Return number.ToString(Nothing, CultureInfo.CurrentCulture)
      End Try
    End Function

    Protected Overrides Sub ReadText(text As String)
      _value = ParseText(text, FormatString)
    End Sub

    ''' <summary>
    ''' Reads typed or formatted text: group separators and the currency symbol are allowed, a trailing "%"
    ''' or a percent format ("p2") divides by a hundred, and a number that T cannot hold (or no number) gives Nothing.
    ''' </summary>
    Friend Shared Function ParseText(text As String, Optional formatString As String = Nothing) As T?
      Dim culture = CultureInfo.CurrentCulture
      Dim s = If(text, "").Trim()
      If s = "" Then Return Nothing
      Dim isPercent = s.EndsWith("%") OrElse s.EndsWith(culture.NumberFormat.PercentSymbol)
      If isPercent Then s = s.TrimEnd("%"c, culture.NumberFormat.PercentSymbol(0)).Trim()
      Dim number As Decimal
      If Not Decimal.TryParse(s, NumberStyles.Number Or NumberStyles.AllowCurrencySymbol Or NumberStyles.AllowParentheses, culture, number) Then Return Nothing
      If isPercent OrElse IsPercentFormat(formatString) Then number /= 100D
      Try
        Return CType(Convert.ChangeType(number, GetType(T), culture), T)
      Catch ex As OverflowException
        Return Nothing
      End Try
    End Function

    Private Shared Function IsPercentFormat(formatString As String) As Boolean
      Return formatString IsNot Nothing AndAlso formatString.StartsWith("p", StringComparison.OrdinalIgnoreCase)
    End Function

  End Class

End Namespace
