Imports System.Reflection
Imports CloudStreet.WinForms.Controls.DateTimePickers

''' <summary>The tick box of a date picker (PurchaseOrder/Editor's Scheduled Delivery): ticking it is a change.</summary>
Public Class DatePickerTests

  <Fact>
  Public Sub TickingTheBoxRaisesValueChanged()
    Dim datePicker As New DatePicker()
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(datePicker)
      form.Show()
      datePicker.Value = Nothing
      Dim changes = 0
      AddHandler datePicker.ValueChanged, Sub(sender, e) changes += 1
      Dim picker = DirectCast(GetType(DateTimePicker).GetField("Picker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(datePicker), System.Windows.Forms.DateTimePicker)
      Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 8, picker.Height \ 2, 0)
      For Each name In {"OnMouseDown", "OnMouseUp"}
        GetType(System.Windows.Forms.Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picker, {click})
      Next

      Assert.True(datePicker.Value.HasValue)
      Assert.Equal(1, changes)
    End Using
  End Sub

End Class
