Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Security

''' <summary>The value of a look-up combo box: the key of the chosen row, Nothing when none is chosen.</summary>
Public Class ComboBoxTests

  Private Shared Function NewCombo() As ComboBox
    Dim dt As New DataTable()
    dt.Columns.Add("COLOURID", GetType(Integer))
    dt.Columns.Add("COLOURNAME", GetType(String))
    dt.Rows.Add(1, "Red")
    dt.Rows.Add(2, "White")
    Dim combo As New ComboBox()
    combo.Initialize(dt, "COLOURID", "COLOURNAME")
    Return combo
  End Function

  <Fact>
  Public Sub TheSelectedValueIsTheKeyOfTheChosenRow()
    Dim combo = NewCombo()
    Assert.Null(combo.SelectedValue)

    combo.SelectedValue = 2

    Assert.Equal(2, combo.SelectedValue)
    Assert.Equal("White", combo.SelectedText)
    Assert.Equal("White", combo.SelectedDataRow.Field(Of String)("COLOURNAME"))
  End Sub

  <Fact>
  Public Sub AValueNotInTheListOrAClearChoosesNothing()
    Dim combo = NewCombo()
    combo.SelectedValue = 1
    combo.SelectedValue = 99
    Assert.Null(combo.SelectedValue)
    combo.SelectedValue = 1
    combo.Clear()
    Assert.Null(combo.SelectedValue)
    Assert.Null(combo.SelectedDataRow)
  End Sub

  <Fact>
  Public Sub OneClearOfAShownListChoosesNothing()
    Dim combo = NewCombo()
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(combo)
      form.Show()
      combo.SelectedValue = 2
      combo.SelectedValue = Nothing
      Assert.Null(combo.SelectedValue)
    End Using
  End Sub

  <Fact>
  Public Sub AClearChoosesNoItemWhoseTextIsEmpty()
    Dim dt As New DataTable()
    dt.Columns.Add("REMOTESERVERID", GetType(Integer))
    dt.Columns.Add("USERNAME", GetType(String))
    dt.Rows.Add(1, "quavira@quavira.example")
    dt.Rows.Add(6, "")
    Dim combo As New ComboBox()
    combo.Initialize(dt, "REMOTESERVERID", "USERNAME")
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(combo)
      form.Show()
      combo.SelectedValue = Nothing
      Assert.Null(combo.SelectedValue)
    End Using
  End Sub

  <Fact>
  Public Sub ClearingAShownListRaisesOneChangeToNothing()
    Dim combo = NewCombo()
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(combo)
      form.Show()
      combo.SelectedValue = 2
      Dim raised As New List(Of Integer?)
      AddHandler combo.SelectedValueChanged, Sub(s, e) raised.Add(combo.SelectedValue)
      combo.SelectedValue = Nothing
      Assert.Equal(New Integer?() {Nothing}, raised)
    End Using
  End Sub

  <Fact>
  Public Sub TypingTheStartOfAnItemChoosesIt()
    ' Sales Order Line (Duty Paid)'s Product: under Mono the box moved by the first letter typed only.
    Dim dt As New DataTable()
    dt.Columns.Add("PRODUCTID", GetType(Integer))
    dt.Columns.Add("PRODUCTNAME", GetType(String))
    dt.Rows.Add(1, "Bordeaux Blanc")
    dt.Rows.Add(2, "Bordeaux Rouge")
    dt.Rows.Add(3, "Bourgogne Rouge")
    Dim combo As New ComboBox()
    combo.Initialize(dt, "PRODUCTID", "PRODUCTNAME")
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(combo)
      form.Show()
      Dim inner = GetType(ComboBox).GetField("_combo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(combo)
      For Each typed In "bou"
        GetType(System.Windows.Forms.Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
          Invoke(inner, {New System.Windows.Forms.KeyPressEventArgs(typed)})
      Next

      Assert.Equal(3, combo.SelectedValue)
    End Using
  End Sub

  <Fact>
  Public Sub EscapeOrEnterInAnOpenListClosesTheListAndOnlyThenCancelsOrSavesTheDialog()
    ' Add New Purchase Order's Delivery Depot: under Mono the dialog's Cancel button took the Escape that closes the list,
    ' and Add Sales Order's Save the Enter that picks Sale By.
    Dim combo = NewCombo()
    Using form As New System.Windows.Forms.Form(), button As New System.Windows.Forms.Button()
      form.Controls.Add(combo)
      form.Controls.Add(button)
      form.CancelButton = button
      form.AcceptButton = button
      Dim clicked = 0
      AddHandler button.Click, Sub(s, e) clicked += 1
      form.Show()
      Dim inner = CType(GetType(ComboBox).GetField("_combo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(combo), System.Windows.Forms.ComboBox)
      For Each key In {System.Windows.Forms.Keys.Escape, System.Windows.Forms.Keys.Enter}
        clicked = 0
        inner.DroppedDown = True
        For Each isOpen In {True, False}
          Dim message = System.Windows.Forms.Message.Create(inner.Handle, &H100, New IntPtr(key), IntPtr.Zero)
          If Not inner.PreProcessMessage(message) Then
            GetType(System.Windows.Forms.Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(inner, {message})
          End If
          Assert.Equal(If(isOpen, 0, 1), clicked)
          Assert.False(inner.DroppedDown)
        Next
      Next
    End Using
  End Sub

  <Fact>
  Public Sub EnterThatPicksFromAnOpenListRunsNoFilter()
    ' Sales Orders' Sale Depot: under Mono the Enter that picked Inv from the open list also ran the filter.
    Dim combo = NewCombo()
    Dim filtered = 0
    AddHandler combo.EnterKeyPressed, Sub(s, e) filtered += 1
    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(combo)
      form.Show()
      Dim inner = CType(GetType(ComboBox).GetField("_combo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(combo), System.Windows.Forms.ComboBox)
      inner.DroppedDown = True
      For Each isOpen In {True, False}
        Dim message = System.Windows.Forms.Message.Create(inner.Handle, &H100, New IntPtr(System.Windows.Forms.Keys.Enter), IntPtr.Zero)
        If Not inner.PreProcessMessage(message) Then
          GetType(System.Windows.Forms.Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(inner, {message})
        End If
        Assert.Equal(If(isOpen, 0, 1), filtered)
      Next
    End Using
  End Sub

  <Fact>
  Public Sub AListThatCannotBeChangedShowsItsChoiceAsAReadOnlyTextBoxDoesAndIsUsableAgainWhenGrantedReadWrite()
    ' Supplier Details' Currency (read-only), a saved depot's Depot Type and Add Sales Order's Order Contact (disabled):
    ' under Mono the box, disabled, drew its text pale blue on white (about 1.3:1).
    Dim combo = NewCombo()
    combo.Width = 160
    Using form As New System.Windows.Forms.Form(), other As New System.Windows.Forms.TextBox()
      form.Controls.Add(other)
      form.Controls.Add(combo)
      form.Show()
      other.Focus()
      combo.SelectedValue = 2
      Dim inner = CType(GetType(ComboBox).GetField("_combo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(combo), System.Windows.Forms.ComboBox)
      For Each shown In {(PermissionType.ReadOnly, SystemColors.Control), (PermissionType.Disabled, SystemColors.Control),
                         (PermissionType.ReadWrite, SystemColors.Window)}
        combo.ControlPermissions.RuntimePermissionType = shown.Item1
        combo.ControlPermissions.ApplyPermissionType()

        ' Not enabled it takes no mouse, key or wheel, so no list opens and nothing changes the choice.
        Assert.Equal(shown.Item1 = PermissionType.ReadWrite, inner.Enabled)
        Assert.Equal(2, combo.SelectedValue)
        Using drawn As New Bitmap(inner.Width, inner.Height)
          inner.DrawToBitmap(drawn, New Rectangle(0, 0, inner.Width, inner.Height))
          ' The text area left of the arrow: its back colour after the text, and its darkest pixel, the text ("White"), in the
          ' window text colour on the read-only back colour while the box cannot be changed, as a read-only text box shows it.
          Dim back = drawn.GetPixel(inner.Width - 40, inner.Height \ 2)
          Dim text = Enumerable.Range(4, 50).SelectMany(Function(x) Enumerable.Range(4, inner.Height - 8).Select(Function(y) drawn.GetPixel(x, y))).
                                             OrderBy(AddressOf Luminance).First()
          Dim contrast = (Luminance(back) + 0.05) / (Luminance(text) + 0.05)
          Assert.True(contrast >= 7, $"{shown.Item1}: text {text} on {back}, contrast {contrast:0.0}:1")
          Assert.Equal(shown.Item2.ToArgb(), back.ToArgb())
        End Using
      Next
    End Using
  End Sub

  ''' <summary>The relative luminance of a colour (as the contrast ratio of WCAG reckons it).</summary>
  Private Shared Function Luminance(c As Color) As Double
    Dim linear = Function(v As Byte) If(v / 255 <= 0.03928, v / 255 / 12.92, ((v / 255 + 0.055) / 1.055) ^ 2.4)
    Return 0.2126 * linear(c.R) + 0.7152 * linear(c.G) + 0.0722 * linear(c.B)
  End Function

End Class
