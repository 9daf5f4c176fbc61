Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.ComboBoxes

  ''' <summary>
  ''' A drop-down list over the rows of a DataTable: it shows the display member and its value is the value
  ''' member of the chosen row (an Integer key), Nothing when no row is chosen. The choice is from the fixed
  ''' list only: typing moves to the item it starts, and text that is no item cannot be entered.
  ''' </summary>
  Public Class ComboBox
    Inherits BaseControl

    Private ReadOnly _combo As New TypeAheadComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList,
                                                                         .AutoCompleteMode = AutoCompleteMode.SuggestAppend,
                                                                         .AutoCompleteSource = AutoCompleteSource.ListItems}
    Private _isAutoComplete As Boolean = True
    Private _isClearing As Boolean

    Public Event SelectedValueChanged(sender As Object, e As EventArgs)

    ''' <summary>Raised when the user presses Enter in the box.</summary>
    Public Event EnterKeyPressed(sender As Object, e As EventArgs)

    Public Sub New()
      Controls.Add(_combo)
      _combo.BindingContext = New BindingContext()
      AddHandler _combo.SelectedIndexChanged, Sub(s, e) If Not AreEventsSuppressed AndAlso Not _isClearing Then RaiseEvent SelectedValueChanged(Me, e)
      AddHandler _combo.KeyDown, AddressOf Combo_KeyDown
      AddHandler _combo.DrawItem, AddressOf Combo_DrawItem
    End Sub

    ''' <summary>The control belongs to a filter panel.</summary>
    Public Property IsFilter As Boolean

    ''' <summary>A value must be chosen before its screen saves (the screens check it).</summary>
    Public Property IsRequired As Boolean

    ''' <summary>Whether typing completes from the list.</summary>
    Public Property IsAutoComplete As Boolean
      Get
        Return _isAutoComplete
      End Get
      Set(value As Boolean)
        _isAutoComplete = value
        _combo.AutoCompleteMode = If(value, AutoCompleteMode.SuggestAppend, AutoCompleteMode.None)
      End Set
    End Property

    ''' <summary>Fills the list from the rows of data: valueMember is the key column, displayMember the shown one.</summary>
    Public Sub Initialize(data As DataTable, valueMember As String, displayMember As String)
      Dim selected = SelectedValue
      _combo.DataSource = Nothing
      _combo.Items.Clear()
      If data IsNot Nothing Then
        _combo.DisplayMember = displayMember
        _combo.ValueMember = valueMember
        _combo.DataSource = data.DefaultView
      End If
      SelectedValue = selected
    End Sub

    Public Sub Initialize(Of TValue)(data As DataTable, valueMember As String, displayMember As String)
      Initialize(data, valueMember, displayMember)
    End Sub

    Public Sub Initialize(Of TValue, TDisplay)(data As DataTable, valueMember As String, displayMember As String)
      Initialize(data, valueMember, displayMember)
    End Sub

    Public Property SelectedValue As Integer?
      Get
        If _combo.SelectedIndex < 0 Then Return Nothing
        Dim value = _combo.SelectedValue
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
        Return CInt(value)
      End Get
      Set(value As Integer?)
        If Not value.HasValue OrElse _combo.DataSource Is Nothing Then
          Clear()
          Return
        End If
        ' The key column may be of any whole-number type: compare as numbers. A value not in the list
        ' selects nothing.
        Dim index = -1
        For i = 0 To _combo.Items.Count - 1
          Dim item = TryCast(_combo.Items(i), DataRowView)
          Dim key = If(item Is Nothing, Nothing, item(_combo.ValueMember))
          If key IsNot Nothing AndAlso Not TypeOf key Is DBNull AndAlso Convert.ToInt64(key) = value.Value Then index = i : Exit For
        Next
        If index < 0 Then Clear() Else _combo.SelectedIndex = index
      End Set
    End Property

    ''' <summary>The row of the data behind the chosen item, Nothing when none is chosen.</summary>
    Public ReadOnly Property SelectedDataRow As DataRow
      Get
        Dim view = TryCast(_combo.SelectedItem, DataRowView)
        Return If(view Is Nothing, Nothing, view.Row)
      End Get
    End Property

    ''' <summary>The text of the chosen item; setting it chooses the item with that text.</summary>
    Public Property SelectedText As String
      Get
        If _combo.SelectedIndex < 0 Then Return Nothing
        Return _combo.GetItemText(_combo.SelectedItem)
      End Get
      Set(value As String)
        Dim index = If(value Is Nothing, -1, _combo.FindStringExact(value))
        If index < 0 Then Clear() Else _combo.SelectedIndex = index
      End Set
    End Property

    ''' <summary>Chooses nothing.</summary>
    Public Sub Clear()
      ' A list bound to data chooses its first row again after the first -1: the second -1 clears it.
      ' That first row is never chosen, so one change is raised, once nothing is chosen. The empty text goes first: set
      ' after, it chose an item whose text is empty (a Sender with no user name).
      Dim wasChosen = _combo.SelectedIndex >= 0
      _isClearing = True
      _combo.Text = ""
      _combo.SelectedIndex = -1
      _combo.SelectedIndex = -1
      _isClearing = False
      If wasChosen AndAlso Not AreEventsSuppressed Then RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub SelectFirstItem()
      If _combo.Items.Count > 0 Then _combo.SelectedIndex = 0
    End Sub

    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
      ' A WinForms combo box cannot be read-only: it is disabled instead, keeping its text, so no list opens and no key
      ' or wheel changes it (see OnEnabledChanged for how it shows).
      If isReadOnly Then Enabled = False
    End Sub

    ''' <summary>
    ''' A disabled box draws its text pale (under Mono pale blue on white, hardly legible), yet a box that cannot be changed
    ''' still shows a value the screen counts on: while the box is not enabled it draws its text itself (Combo_DrawItem).
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
      MyBase.OnEnabledChanged(e)
      _combo.DrawMode = If(Enabled, DrawMode.Normal, DrawMode.OwnerDrawFixed)
      _combo.BackColor = If(Enabled, SystemColors.Window, SystemColors.Control)
    End Sub

    ''' <summary>
    ''' Draws the chosen item of a box that is not enabled (the only box drawn here) as a read-only text box shows its text:
    ''' in the window text colour on the read-only back colour.
    ''' </summary>
    Private Sub Combo_DrawItem(sender As Object, e As DrawItemEventArgs)
      e.Graphics.FillRectangle(SystemBrushes.Control, e.Bounds)
      If e.Index < 0 Then Return
      Using format As New StringFormat With {.FormatFlags = StringFormatFlags.LineLimit}
        e.Graphics.DrawString(_combo.GetItemText(_combo.Items(e.Index)), e.Font, SystemBrushes.WindowText, e.Bounds, format)
      End Using
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
      MyBase.OnEnter(e)
      _combo.Focus()
    End Sub

    Private Sub Combo_KeyDown(sender As Object, e As KeyEventArgs)
      If e.KeyCode = Keys.Enter AndAlso Not _combo.WasDroppedDown Then
        e.SuppressKeyPress = True
        RaiseEvent EnterKeyPressed(Me, EventArgs.Empty)
      End If
    End Sub

    ''' <summary>
    ''' Mono's list ignores AutoCompleteMode and moves by the first letter typed only: here the letters typed one after
    ''' another (within a second) choose the first item they start, as the list does under .NET.
    ''' </summary>
    Private Class TypeAheadComboBox
      Inherits System.Windows.Forms.ComboBox

      Private Shared ReadOnly IsMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
      Private _typed As String = ""
      Private _typedAt As Date

      ''' <summary>
      ''' Whether the list was open as the key being handled came. Mono's own KeyDown handler closes the list on Enter before
      ''' the box's handler sees it, so the Enter that picks an item in a filter list also ran the filter at once.
      ''' </summary>
      Friend Property WasDroppedDown As Boolean

      Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        WasDroppedDown = DroppedDown
        MyBase.OnKeyDown(e)
      End Sub

      Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If Not IsMono OrElse AutoCompleteMode = AutoCompleteMode.None OrElse Char.IsControl(e.KeyChar) Then
          MyBase.OnKeyPress(e)
          Return
        End If
        _typed = If((Date.Now - _typedAt).TotalSeconds < 1, _typed, "") & e.KeyChar
        _typedAt = Date.Now
        Dim index = FindString(_typed)
        If index >= 0 Then SelectedIndex = index
        e.Handled = True
      End Sub

      ''' <summary>
      ''' Escape or Enter in the open list closes only the list, as under .NET: Mono gave them to the dialog first, whose
      ''' Cancel button closed the whole dialog and whose Save button saved it. With the list closed they still do.
      ''' </summary>
      Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Return (keyData = Keys.Escape OrElse keyData = Keys.Enter) AndAlso DroppedDown OrElse MyBase.IsInputKey(keyData)
      End Function

    End Class

  End Class

End Namespace
