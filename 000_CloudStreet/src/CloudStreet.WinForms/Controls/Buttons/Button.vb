Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.Buttons

  ''' <summary>A push button. Its Click is raised with the framework button as sender.</summary>
  Public Class Button
    Inherits BaseControl

    ''' <summary>A button keeps the button colours inside the dark panels (it does not take their colours).</summary>
    Private ReadOnly _button As New System.Windows.Forms.Button With {.Dock = DockStyle.Fill, .UseVisualStyleBackColor = True,
                                                                     .BackColor = SystemColors.Control, .ForeColor = SystemColors.ControlText}
    Private _defaultCaption As String

    Public Shadows Event Click(sender As Object, e As EventArgs)

    Public Sub New()
      Controls.Add(_button)
      Height = 29
      AddHandler _button.Click, Sub(s, e) RaiseEvent Click(Me, e)
    End Sub

    Public Property Caption As String
      Get
        Return _button.Text
      End Get
      Set(value As String)
        If _defaultCaption Is Nothing Then _defaultCaption = value
        _button.Text = value
      End Set
    End Property

    ''' <summary>Whether the button changes data (as opposed to only opening or moving).</summary>
    Public Property IsDataAction As Boolean

    ''' <summary>The inner button, for a form's AcceptButton and CancelButton.</summary>
    Public ReadOnly Property ButtonControl As IButtonControl
      Get
        Return _button
      End Get
    End Property

    ''' <summary>Gives the button the focus, so that the user sees which button a key has worked.</summary>
    Public Sub Highlight()
      If _button.CanFocus Then _button.Focus()
    End Sub

    ''' <summary>
    ''' A read-only button still works when it neither changes data nor is held back by a modal state, nor is put
    ''' in the Denied state by its screen (Supplier Invoices' Export while the list is empty).
    ''' </summary>
    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
      If isReadOnly AndAlso (IsDataAction OrElse ControlPermissions.IsModal OrElse ControlPermissions.CurrentPermissionType = Security.PermissionType.Denied) Then Enabled = False
    End Sub

    ''' <summary>Puts back the caption the button was given first.</summary>
    Public Sub ResetCaption()
      If _defaultCaption IsNot Nothing Then _button.Text = _defaultCaption
    End Sub

  End Class

End Namespace
