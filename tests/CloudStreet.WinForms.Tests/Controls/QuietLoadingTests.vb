Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Settings

''' <summary>A value loaded while WFSV.IsSuppressEvents is set marks nothing changed, also when the user tabs through it.</summary>
Public Class QuietLoadingTests

  <Fact>
  Public Sub ALoadedAmountRaisesNoTextChangedWhenTabbedThrough()
    Using form As New System.Windows.Forms.Form()
      Dim amount As New MaskedNumericTextBox(Of Decimal) With {.FormatString = "c2"}
      Dim other As New MaskedNumericTextBox(Of Decimal) With {.Top = 40}
      form.Controls.Add(amount)
      form.Controls.Add(other)
      Dim changes = 0
      AddHandler amount.TextChanged, Sub(s, e) changes += 1
      ' The load of 100 happens between setting and clearing the shared flag, so the handler added
      ' above must not count it.
      WFSV.IsSuppressEvents = True
      amount.Value = 100D
      WFSV.IsSuppressEvents = False
      form.Show()
      ' Entering and leaving may reformat the text under "c2", and that round trip must not count
      ' as a change either.
      amount.Focus()
      other.Focus()
      Assert.Equal(0, changes)
      ' A value set with the flag cleared counts exactly once, which shows the handler is
      ' attached.
      amount.Value = 120D
      Assert.Equal(1, changes)
    End Using
  End Sub

End Class
