Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security

''' <summary>What the numeric and date boxes, and a percent grid cell, read from the text typed into them.</summary>
Public Class TextBoxTests

  Public Sub New()
    ' Parsing depends on the current culture; en-GB fixes the pound sign, comma grouping and
    ' day-first dates that the assertions below rely on.
    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-GB")
  End Sub

  <Fact>
  Public Sub ANumericBoxReadsFormattedNumbersAndRejectsOthers()
    Assert.Equal(New Decimal?(1234.5D), MaskedNumericTextBox(Of Decimal).ParseText("£1,234.50"))
    ' A trailing percent sign divides by 100, so "12.5%" reads as 0.125.
    Assert.Equal(New Decimal?(0.125D), MaskedNumericTextBox(Of Decimal).ParseText("12.5%"))
    ' Empty or non-numeric text reads as Nothing rather than zero.
    Assert.Null(MaskedNumericTextBox(Of Decimal).ParseText(""))
    Assert.Null(MaskedNumericTextBox(Of Decimal).ParseText("twelve"))
    Assert.Equal(New Integer?(2024), MaskedNumericTextBox(Of Integer).ParseText("2,024"))
    ' 3000000000 is above Integer.MaxValue (2147483647), so a value that overflows the type
    ' parameter reads as Nothing.
    Assert.Null(MaskedNumericTextBox(Of Integer).ParseText("3000000000"))
  End Sub

  <Fact>
  Public Sub ADateBoxReadsItsFormatOrTheCulturesDates()
    Assert.Equal(New Date?(New Date(2024, 3, 5, 14, 30, 0)), MaskedDateTimeTextBox(Of Date?).ParseText("05 Mar 2024 14:30", "dd MMM yyyy HH:mm"))
    ' Text that doesn't match the given format is still read as a culture date, day first under
    ' en-GB, giving 5 March at midnight.
    Assert.Equal(New Date?(New Date(2024, 3, 5)), MaskedDateTimeTextBox(Of Date?).ParseText("05/03/2024", "dd MMM yyyy HH:mm"))
    Assert.Null(MaskedDateTimeTextBox(Of Date?).ParseText("soon", "dd MMM yyyy HH:mm"))
  End Sub

  ''' <summary>
  ''' Passed to the Grid constructor by type; its shared Rate column is assigned before the grid is
  ''' built.
  ''' </summary>
  Friend Structure Rate_Columns
    Public Shared Property Rate As GridColumn
  End Structure

  <Fact>
  Public Sub APercentBoxOrCellTakesATypedNumberAsAPercent()
    Dim box As New MaskedNumericTextBox(Of Decimal) With {.FormatString = "p2", .Value = 0.2D}
    Rate_Columns.Rate = New GridColumn("RATE", ColumnType.Numeric, "Rate", 80, designPermissionType:=PermissionType.Full, formatString:="p2")
    Dim grid As New Grid("Grid", GetType(Rate_Columns), "RATE", PermissionType.Full, False, False, False, False, False, False, Nothing, False)
    Dim data As New DataTable()
    data.Columns.Add("RATE", GetType(Decimal))
    data.Rows.Add(0.2D)
    Using form As New Form With {.Size = New Size(600, 400)}
      form.Controls.Add(box)
      grid.Top = 50
      form.Controls.Add(grid)
      form.Show()
      grid.RefreshGrid(data)
      box.Focus()
      ' Once focused, the inner text box shows the fraction times 100, so 0.2 under "p2" parses as
      ' 20.
      Assert.Equal(20D, Decimal.Parse(box.Controls(0).Text))
      ' A number typed without a percent sign is still taken as a percent: 13.5 / 100 = 0.135.
      box.Controls(0).Text = "13.5"
      Assert.Equal(New Decimal?(0.135D), box.Value)

      ' The grid cell has the same "p2" format and must store 0.135, not 13.5, in the bound row
      ' once the edit ends.
      grid.View.CurrentCell = grid.View.Rows(0).Cells("RATE")
      grid.View.BeginEdit(True)
      grid.View.EditingControl.Text = "13.5"
      Assert.True(grid.View.EndEdit())
      Assert.Equal(0.135D, data.Rows(0).Field(Of Decimal)("RATE"))
    End Using
  End Sub

  <Fact>
  Public Sub ABoxEnteredAndLeftWithoutTypingHasNotChanged()
    Dim box As New MaskedNumericTextBox(Of Decimal) With {.FormatString = "n0"}
    Dim other As New MaskedNumericTextBox(Of Decimal) With {.Top = 30}
    ' Left Nothing so both assertions fail if Validated never fires, instead of passing on a
    ' default False.
    Dim changed As Boolean? = Nothing
    AddHandler box.Validated, Sub(s, e) changed = box.HasTextChanged
    Using form As New Form()
      form.Controls.Add(box)
      form.Controls.Add(other)
      form.Show()
      other.Focus()
      ' Set while the other box holds the focus, so the round trip below starts from a loaded
      ' value with no typing.
      box.Value = 0
      box.Focus()
      ' Leaving fires Validated, which records HasTextChanged; entering and leaving alone must
      ' leave it False.
      other.Focus()
      Assert.False(changed)
      box.Focus()
      ' Typing through the inner control is a real edit, so the next leave must record True.
      box.Controls(0).Text = "2"
      other.Focus()
      Assert.True(changed)
    End Using
  End Sub

  <Fact>
  Public Sub ABoxShowsItsTextInTheColourItIsGiven()
    Dim box As New NonMaskedTextBox With {.Value = "12"}
    box.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly
    box.ControlPermissions.ApplyPermissionType()
    ' A colour set on the outer box reaches the inner control even while it is read-only.
    box.ForeColor = Color.White
    Assert.Equal(Color.White, box.Controls(0).ForeColor)
    ' Nothing is Color.Empty here, which brings the inner control back to SystemColors.WindowText.
    box.ForeColor = Nothing
    Assert.Equal(SystemColors.WindowText, box.Controls(0).ForeColor)
  End Sub

  <Fact>
  Public Sub AnEditableBoxShowsALightsTextInTheNormalColour()
    ' Purchase Details' Order Status for a full grant: designed ReadOnly, left editable, given the green light.
    Dim box As New NonMaskedTextBox With {.Value = "Delivered", .ForeColor = Color.White, .ReadOnlyBackColor = Color.Green}
    ' Unlike the previous test no RuntimePermissionType is set; the White ForeColor must then not
    ' reach the inner box.
    box.ControlPermissions.ApplyPermissionType()
    Assert.Equal(SystemColors.WindowText, box.Controls(0).ForeColor)
  End Sub

End Class
