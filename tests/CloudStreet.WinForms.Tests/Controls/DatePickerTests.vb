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
      ' Setting Value to Nothing leaves the picker unticked, so the click below is what has to
      ' give it a value.
      datePicker.Value = Nothing
      Dim changes = 0
      ' The handler is added only after the value is cleared, so clearing it is not counted as a
      ' change.
      AddHandler datePicker.ValueChanged, Sub(sender, e) changes += 1
      ' Picker is a private field read by reflection, so renaming it in DateTimePicker breaks
      ' these tests. The clicks go to this inner control through its protected handlers, not
      ' through a real mouse.
      Dim picker = DirectCast(GetType(DateTimePicker).GetField("Picker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(datePicker), System.Windows.Forms.DateTimePicker)
      ' An X of 8 at mid height is meant to land on the tick box at the left edge. Sending a down
      ' and then an up makes one full click.
      Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 8, picker.Height \ 2, 0)
      For Each name In {"OnMouseDown", "OnMouseUp"}
        GetType(System.Windows.Forms.Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picker, {click})
      Next

      Assert.True(datePicker.Value.HasValue)
      ' Exactly one change is expected for the whole click, so a change raised on both the down
      ' and the up would fail this.
      Assert.Equal(1, changes)
    End Using
  End Sub

  <Fact>
  Public Sub ADisabledDatePickerIsDrawnGreyed()
    Dim datePicker As New DatePicker With {.Width = 120}
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(datePicker)
      form.Show()
      datePicker.Value = New Date(2024, 3, 5)
      datePicker.Enabled = False
      Dim picker = DirectCast(GetType(DateTimePicker).GetField("Picker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(datePicker), System.Windows.Forms.Control)
      Using drawn As New Bitmap(picker.Width, picker.Height)
        picker.DrawToBitmap(drawn, New Rectangle(0, 0, picker.Width, picker.Height))

        ' A pixel three rows from the top at mid width is sampled, and the test passes whenever it
        ' is not the window colour.
        Assert.NotEqual(SystemColors.Window.ToArgb(), drawn.GetPixel(picker.Width \ 2, 3).ToArgb())
      End Using
    End Using
  End Sub

  <Fact>
  Public Sub OpeningTheCalendarOfAnUntickedPickerIsAChange()
    ' Sales Order Details' Invoice Due Date: a click on the arrow ticks the picker with today's date and opens the
    ' calendar, which takes the mouse, so under Mono the picker sees no MouseUp.
    Dim datePicker As New DatePicker With {.Width = 120}
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(datePicker)
      form.Show()
      datePicker.Value = Nothing
      Dim changes = 0
      AddHandler datePicker.ValueChanged, Sub(sender, e) changes += 1
      Dim picker = DirectCast(GetType(DateTimePicker).GetField("Picker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(datePicker), System.Windows.Forms.DateTimePicker)
      ' Width minus 6 puts the click on the drop-down arrow at the right edge. Only OnMouseDown is
      ' sent, so the change has to come from the down alone.
      Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, picker.Width - 6, picker.Height \ 2, 0)
      GetType(System.Windows.Forms.Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picker, {click})

      Assert.True(datePicker.Value.HasValue)
      Assert.Equal(1, changes)
    End Using
  End Sub

End Class
