Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.TextBoxes

  ''' <summary>
  ''' What the text boxes share: the inner TextBox, its length limit, the read-only look, the Enter key and
  ''' the remembered text that HasTextChanged compares against.
  ''' </summary>
  Public MustInherit Class TextEntryControl
    Inherits BaseControl

    Protected ReadOnly Box As New TextBox With {.Dock = DockStyle.Fill}
    Private _prevText As String = ""
    Private _readOnlyBackColor As Color = Color.Empty
    Private _foreColor As Color = Color.Empty

    ''' <summary>Raised when the user presses Enter in the box.</summary>
    Public Event EnterKeyPressed(sender As Object, e As EventArgs)

    Protected Sub New()
      Controls.Add(Box)
      AddHandler Box.TextChanged, Sub(s, e) OnTextChanged(e)
      AddHandler Box.KeyDown, AddressOf Box_KeyDown
    End Sub

    Public Property MaxLength As Integer
      Get
        Return Box.MaxLength
      End Get
      Set(value As Integer)
        Box.MaxLength = value
      End Set
    End Property

    ''' <summary>The control belongs to a filter panel.</summary>
    Public Property IsFilter As Boolean

    ''' <summary>The control must be filled in before its screen saves (the screens check it).</summary>
    Public Property IsRequired As Boolean

    ''' <summary>Greyed text shown while the box is empty and has no focus.</summary>
    Public Property PlaceholderText As String

    ''' <summary>The back colour of the box while it is read-only.</summary>
    Public Property ReadOnlyBackColor As Color
      Get
        Return _readOnlyBackColor
      End Get
      Set(value As Color)
        _readOnlyBackColor = value
        If Box.ReadOnly Then Box.BackColor = If(value.IsEmpty, SystemColors.Control, value)
      End Set
    End Property

    ''' <summary>The colour of the text (a traffic light's, shown with ReadOnlyBackColor): the inner box's while it is read-only; an editable box keeps the default. Nothing gives the default back.</summary>
    Public Overrides Property ForeColor As Color
      Get
        Return Box.ForeColor
      End Get
      Set(value As Color)
        _foreColor = value
        Box.ForeColor = If(value.IsEmpty OrElse Not Box.ReadOnly, SystemColors.WindowText, value)
      End Set
    End Property

    ''' <summary>Whether the text differs from the text remembered on entering the box or by the last ResetPrevText.</summary>
    Public ReadOnly Property HasTextChanged As Boolean
      Get
        Return Box.Text <> _prevText
      End Get
    End Property

    ''' <summary>Remembers the present text, for HasTextChanged.</summary>
    Public Sub ResetPrevText()
      _prevText = Box.Text
    End Sub

    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
      Box.ReadOnly = isReadOnly
      Box.BackColor = If(isReadOnly, If(_readOnlyBackColor.IsEmpty, SystemColors.Control, _readOnlyBackColor), SystemColors.Window)
      Box.ForeColor = If(isReadOnly AndAlso Not _foreColor.IsEmpty, _foreColor, SystemColors.WindowText)
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
      If Not AreEventsSuppressed Then MyBase.OnTextChanged(e)
    End Sub

    ''' <summary>A box the user cannot change raises no Validated when it is left: its screen recomputes nothing from it.</summary>
    Protected Overrides Sub OnValidated(e As EventArgs)
      If Not Box.ReadOnly Then MyBase.OnValidated(e)
    End Sub

    ''' <summary>A text set in code before the box is entered is no change made in it: entering the box remembers the text.</summary>
    Protected Overrides Sub OnEnter(e As EventArgs)
      ResetPrevText()
      MyBase.OnEnter(e)
      Box.Focus()
    End Sub

    Private Sub Box_KeyDown(sender As Object, e As KeyEventArgs)
      If e.KeyCode = Keys.Enter AndAlso Not Box.Multiline Then
        e.SuppressKeyPress = True
        RaiseEvent EnterKeyPressed(Me, EventArgs.Empty)
      End If
    End Sub

  End Class

End Namespace
