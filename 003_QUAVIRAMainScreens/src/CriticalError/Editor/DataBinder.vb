Imports CloudStreet.WinForms.Settings

Namespace CriticalError.Editor
  ''' <summary>
  ''' The error report starts with empty notes. Nothing is saved here.
  ''' </summary>
  Public Class DataBinder

#Region " Public Interface "

    ''' <summary>
    ''' IsDirty is reset to False by the constructor and by RefreshControls, and nothing in this
    ''' class sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        ' The shared suppress flag is on while the notes are cleared and the initial control is
        ' set, and it is turned off again before IsDirty is reset.
        WFSV.IsSuppressEvents = True
        .NotesTextBox.Value = Nothing
        ' The notes box is recorded as the control to focus first when the screen opens.
        _cfg.InitialControl = .NotesTextBox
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
