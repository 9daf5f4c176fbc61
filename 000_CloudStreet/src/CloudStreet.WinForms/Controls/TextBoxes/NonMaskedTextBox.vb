Namespace CloudStreet.WinForms.Controls.TextBoxes

  ''' <summary>A plain text box. An empty box has the value Nothing.</summary>
  Public Class NonMaskedTextBox
    Inherits TextEntryControl

    Public Sub New()
      Box.MaxLength = 32767
    End Sub

    Public Property Value As String
      Get
        Return If(Box.Text = "", Nothing, Box.Text)
      End Get
      Set(value As String)
        Box.Text = If(value, "")
      End Set
    End Property

    Public Property IsMultiLine As Boolean
      Get
        Return Box.Multiline
      End Get
      Set(value As Boolean)
        Box.Multiline = value
        Box.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
        Box.AcceptsReturn = value
      End Set
    End Property

    ''' <summary>Shows the typed characters masked, as for a password.</summary>
    Public Property IsPassword As Boolean
      Get
        Return Box.UseSystemPasswordChar
      End Get
      Set(value As Boolean)
        Box.UseSystemPasswordChar = value
      End Set
    End Property

    ''' <summary>Leaves the caret at the end of the text with nothing selected.</summary>
    Public Sub ResetSelection()
      Box.SelectionStart = Box.TextLength
      Box.SelectionLength = 0
    End Sub

  End Class

End Namespace
