Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.CheckBoxes

  ''' <summary>A tick box; IsChecked Nothing shows the in-between state.</summary>
  Public Class CheckBox
    Inherits BaseControl

    Private ReadOnly _check As New System.Windows.Forms.CheckBox With {.Dock = DockStyle.Fill, .Text = ""}
    ''' <summary>
    ''' True only while the IsChecked setter changes the inner box, so Check_CheckStateChanged stays
    ''' quiet and the setter raises at most one event itself.
    ''' </summary>
    Private _isSetting As Boolean

    Public Event ToggleStateChanged(sender As Object, e As EventArgs)

    Public Sub New()
      Controls.Add(_check)
      AddHandler _check.CheckStateChanged, AddressOf Check_CheckStateChanged
    End Sub

    ''' <summary>The control belongs to a filter panel.</summary>
    Public Property IsFilter As Boolean

    Public Property IsChecked As Boolean?
      Get
        If _check.CheckState = CheckState.Indeterminate Then Return Nothing
        Return _check.Checked
      End Get
      Set(value As Boolean?)
        ' Read before the box changes: setting True over True, or Nothing over Nothing, raises no
        ' event.
        Dim changed = Not Nullable.Equals(IsChecked, value)
        _isSetting = True
        Try
          ' Three states are allowed only while the value is Nothing, so a box set to True or
          ' False never clicks into the in-between state.
          _check.ThreeState = Not value.HasValue
          _check.CheckState = If(Not value.HasValue, CheckState.Indeterminate, If(value.Value, CheckState.Checked, CheckState.Unchecked))
        Finally
          ' Cleared even if setting the state throws, or user clicks would stop raising events.
          _isSetting = False
        End Try
        If changed AndAlso Not AreEventsSuppressed Then RaiseEvent ToggleStateChanged(Me, EventArgs.Empty)
      End Set
    End Property

    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
      ' Code can still set IsChecked; only clicks stop toggling.
      _check.AutoCheck = Not isReadOnly
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
      MyBase.OnEnter(e)
      ' Focus goes on to the inner box, which takes the keys.
      _check.Focus()
    End Sub

    Private Sub Check_CheckStateChanged(sender As Object, e As EventArgs)
      If _isSetting OrElse AreEventsSuppressed Then Return
      ' Once the user clicks, the box toggles between ticked and not.
      If _check.CheckState <> CheckState.Indeterminate Then _check.ThreeState = False
      ' Raised with the inner box's event arguments, not EventArgs.Empty.
      RaiseEvent ToggleStateChanged(Me, e)
    End Sub

  End Class

End Namespace
