Namespace CloudStreet.WinForms.Controls.TextBoxes

  ''' <summary>
  ''' A text box holding a value of type T: it shows the value by FormatString while it does not have the
  ''' focus, and plain for typing while it has; the text typed is read back into the value on leaving.
  ''' </summary>
  Public MustInherit Class MaskedTextBox(Of T)
    Inherits TextEntryControl

    Private _formatString As String
    Private _isFormatting As Boolean
    Private _isFocusFormatting As Boolean

    Public Property FormatString As String
      Get
        Return _formatString
      End Get
      Set(value As String)
        _formatString = value
        ShowValue(ContainsFocus)
      End Set
    End Property

    Public Property TextAlignment As HorizontalAlignment
      Get
        Return Box.TextAlign
      End Get
      Set(value As HorizontalAlignment)
        Box.TextAlign = value
      End Set
    End Property

    ''' <summary>The value as text for display (formatted) or for typing (plain); "" for no value.</summary>
    Protected MustOverride Function FormatValue(forEditing As Boolean) As String

    ''' <summary>Reads the typed text into the value.</summary>
    Protected MustOverride Sub ReadText(text As String)

    ''' <summary>Shows the value in the box, formatted, or plain while the box is being typed in.</summary>
    Protected Sub ShowValue(forEditing As Boolean)
      _isFormatting = True
      Try
        Box.Text = FormatValue(forEditing)
      Finally
        _isFormatting = False
      End Try
    End Sub

    ''' <summary>
    ''' The same value shown in the other format as the box takes or loses the focus is no change: it raises no
    ''' TextChanged (the screens' handlers would mark a screen changed that was only tabbed through after loading).
    ''' </summary>
    Protected Overrides Sub OnTextChanged(e As EventArgs)
      If _isFocusFormatting Then Return
      If Not _isFormatting AndAlso ContainsFocus Then ReadText(Box.Text)
      MyBase.OnTextChanged(e)
    End Sub

    Private Sub ShowValueOnFocus(forEditing As Boolean)
      _isFocusFormatting = True
      Try
        ShowValue(forEditing)
      Finally
        _isFocusFormatting = False
      End Try
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
      MyBase.OnEnter(e)
      If Not Box.ReadOnly Then
        ShowValueOnFocus(True)
        Box.SelectAll()
      End If
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
      ReadText(Box.Text)
      ShowValueOnFocus(False)
      MyBase.OnLeave(e)
    End Sub

  End Class

End Namespace
