Imports System.Globalization
Imports System.Threading
Imports CloudStreet.WinForms.Controls.TextBoxes

''' <summary>What the numeric and date boxes read from the text typed into them.</summary>
Public Class TextBoxTests

  Public Sub New()
    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-GB")
  End Sub

  <Fact>
  Public Sub ANumericBoxReadsFormattedNumbersAndRejectsOthers()
    Assert.Equal(New Decimal?(1234.5D), MaskedNumericTextBox(Of Decimal).ParseText("£1,234.50"))
    Assert.Equal(New Decimal?(0.125D), MaskedNumericTextBox(Of Decimal).ParseText("12.5%"))
    Assert.Null(MaskedNumericTextBox(Of Decimal).ParseText(""))
    Assert.Null(MaskedNumericTextBox(Of Decimal).ParseText("twelve"))
    Assert.Equal(New Integer?(2024), MaskedNumericTextBox(Of Integer).ParseText("2,024"))
    Assert.Null(MaskedNumericTextBox(Of Integer).ParseText("3000000000"))
  End Sub

  <Fact>
  Public Sub ADateBoxReadsItsFormatOrTheCulturesDates()
    Assert.Equal(New Date?(New Date(2024, 3, 5, 14, 30, 0)), MaskedDateTimeTextBox(Of Date?).ParseText("05 Mar 2024 14:30", "dd MMM yyyy HH:mm"))
    Assert.Equal(New Date?(New Date(2024, 3, 5)), MaskedDateTimeTextBox(Of Date?).ParseText("05/03/2024", "dd MMM yyyy HH:mm"))
    Assert.Null(MaskedDateTimeTextBox(Of Date?).ParseText("soon", "dd MMM yyyy HH:mm"))
  End Sub

End Class
