Imports CloudStreet.WinForms.Settings

Namespace Login_Full.Editor
  ''' <summary>
  ''' Fills the full login from the instance login that was cancelled. Nothing is saved here.
  ''' </summary>
  Public Class DataBinder

#Region " Public Interface "

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Copies server, database and user from SpawnParameters, always blanks the password, and gives
    ''' focus to the first box still empty. For example, with server and database given but user
    ''' Nothing, focus goes to the user box; with all three given, it goes to the password box.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Suppression stops these four assignments from raising TextChanged work. It is lifted
        ' before IsDirty is reset.
        WFSV.IsSuppressEvents = True

        .ServerNameTextBox.Value = _cfg.SpawnParameters.ServerName
        .DatabaseNameTextBox.Value = _cfg.SpawnParameters.DatabaseName
        .UserNameTextBox.Value = _cfg.SpawnParameters.UserName
        .PasswordNameTextBox.Value = Nothing

        ' The first empty box takes the focus.
        If .ServerNameTextBox.Value Is Nothing Then
          _cfg.InitialControl = .ServerNameTextBox
        ElseIf .DatabaseNameTextBox.Value Is Nothing Then
          _cfg.InitialControl = .DatabaseNameTextBox
        ElseIf .UserNameTextBox.Value Is Nothing Then
          _cfg.InitialControl = .UserNameTextBox
        Else
          _cfg.InitialControl = .PasswordNameTextBox
        End If

        WFSV.IsSuppressEvents = False
        Me.IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Private Members"

    Private ReadOnly _cfg As Configuration

#End Region

  End Class
End Namespace
