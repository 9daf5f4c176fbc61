Imports CloudStreet.WinForms.Interfaces

Namespace ErrorLog.Editor
''' <summary>
''' Carries the ErrorLogID the dialog opens with. RefreshControls copies it into Fields on the first
''' load only.
''' </summary>
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region "Constructor"
#End Region

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ErrorLogID As Integer? = Nothing
  Public Property ErrorLogID As Integer?
    Get
      Return _ErrorLogID
    End Get
    Set(value As Integer?)
      ' The field is stored first, and HasSpawnCallValue turns True only for a non-null value.
      _ErrorLogID = value
      ' Once set, HasSpawnCallValue stays True. Assigning Nothing later does not reset it.
      If value IsNot Nothing Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
