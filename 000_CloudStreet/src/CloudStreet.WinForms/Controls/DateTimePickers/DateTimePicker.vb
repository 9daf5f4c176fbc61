Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.DateTimePickers

  ''' <summary>
  ''' A date and time picker whose value may be Nothing: the tick box in the picker clears it and sets it again.
  ''' </summary>
  Public Class DateTimePicker
    Inherits BaseControl

    Protected ReadOnly Picker As New System.Windows.Forms.DateTimePicker With {.Dock = DockStyle.Fill, .ShowCheckBox = True,
                                                                                 .Format = DateTimePickerFormat.Custom}
    Private _formatString As String
    Private _minValue As Date = Date.MinValue
    Private _maxValue As Date = Date.MaxValue
    Private _isSetting As Boolean
    Private _prevValue As Date?
    Private _wasChecked As Boolean

    Public Event ValueChanged(sender As Object, e As EventArgs)

    ''' <summary>Raised when the user presses Enter in the picker.</summary>
    Public Event EnterKeyPressed(sender As Object, e As EventArgs)

    Public Sub New()
      Controls.Add(Picker)
      FormatString = "dd/MM/yyyy HH:mm"
      Picker.Checked = False
      AddHandler Picker.ValueChanged, AddressOf Picker_ValueChanged
      AddHandler Picker.KeyDown, AddressOf Picker_KeyDown
      AddHandler Picker.MouseUp, AddressOf Picker_CheckedMayHaveChanged
      AddHandler Picker.KeyUp, AddressOf Picker_CheckedMayHaveChanged
      AddHandler Picker.DropDown, AddressOf Picker_CheckedMayHaveChanged
      AddHandler Picker.Paint, AddressOf Picker_Paint
    End Sub

    ''' <summary>The control belongs to a filter panel.</summary>
    Public Property IsFilter As Boolean

    ''' <summary>A value must be given before its screen saves (the screens check it).</summary>
    Public Property IsRequired As Boolean

    ''' <summary>The value the screen loaded, kept by the screen.</summary>
    Public Property InitialValue As Date?

    Public Property FormatString As String
      Get
        Return _formatString
      End Get
      Set(value As String)
        _formatString = value
        Picker.CustomFormat = If(String.IsNullOrEmpty(value), "dd/MM/yyyy HH:mm", value)
      End Set
    End Property

    Public Property MinValue As Date
      Get
        Return _minValue
      End Get
      Set(value As Date)
        _minValue = value
        Picker.MinDate = If(value < System.Windows.Forms.DateTimePicker.MinimumDateTime, System.Windows.Forms.DateTimePicker.MinimumDateTime, value)
      End Set
    End Property

    Public Property MaxValue As Date
      Get
        Return _maxValue
      End Get
      Set(value As Date)
        _maxValue = value
        Picker.MaxDate = If(value > System.Windows.Forms.DateTimePicker.MaximumDateTime, System.Windows.Forms.DateTimePicker.MaximumDateTime, value)
      End Set
    End Property

    Public Overridable Property Value As Date?
      Get
        If Not Picker.Checked Then Return Nothing
        Return Picker.Value
      End Get
      Set(value As Date?)
        Dim changed = Not Nullable.Equals(Me.Value, value)
        _isSetting = True
        Try
          If value.HasValue Then
            Dim d = value.Value
            If d < Picker.MinDate Then d = Picker.MinDate
            If d > Picker.MaxDate Then d = Picker.MaxDate
            Picker.Value = d
          End If
          Picker.Checked = value.HasValue
        Finally
          _wasChecked = Picker.Checked
          _isSetting = False
        End Try
        If changed AndAlso Not AreEventsSuppressed Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
      End Set
    End Property

    ''' <summary>Whether the value differs from the one remembered by the last ResetPrevText.</summary>
    Public ReadOnly Property HasTextChanged As Boolean
      Get
        Return Not Nullable.Equals(Value, _prevValue)
      End Get
    End Property

    ''' <summary>Remembers the present value, for HasTextChanged.</summary>
    Public Sub ResetPrevText()
      _prevValue = Value
    End Sub

    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
      ' A WinForms picker cannot be read-only: it is disabled instead, keeping its value shown.
      If isReadOnly Then Enabled = False
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
      MyBase.OnEnter(e)
      Picker.Focus()
    End Sub

    Private Sub Picker_ValueChanged(sender As Object, e As EventArgs)
      If Not _isSetting Then _wasChecked = Picker.Checked
      If Not _isSetting AndAlso Not AreEventsSuppressed Then RaiseEvent ValueChanged(Me, e)
    End Sub

    ''' <summary>Mono's picker raises no ValueChanged when its tick box is ticked or cleared, nor when opening its calendar ticks it: the change is raised here.</summary>
    Private Sub Picker_CheckedMayHaveChanged(sender As Object, e As EventArgs)
      If _isSetting OrElse Picker.Checked = _wasChecked Then Return
      Picker_ValueChanged(sender, EventArgs.Empty)
    End Sub

    ''' <summary>Mono's picker draws itself the same enabled or not: a disabled one is greyed over here, as a disabled text box is.</summary>
    Private Sub Picker_Paint(sender As Object, e As PaintEventArgs)
      If Enabled Then Return
      Using brush As New SolidBrush(Color.FromArgb(160, SystemColors.Control))
        e.Graphics.FillRectangle(brush, Picker.ClientRectangle)
      End Using
    End Sub

    Private Sub Picker_KeyDown(sender As Object, e As KeyEventArgs)
      If e.KeyCode = Keys.Enter Then
        e.SuppressKeyPress = True
        RaiseEvent EnterKeyPressed(Me, EventArgs.Empty)
      End If
    End Sub

  End Class

End Namespace
