Imports CloudStreet.WinForms.Interfaces

Namespace Login_TwoFactor.Editor
''' <summary>
''' Carries the caller's choice in. DataBinder preselects TwoFactorTypeID when it has a value and
''' falls back to Email when it is Nothing.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Constructor"
    ''' <summary>
    ''' Resets both flags to False, matching their initialisers.
    ''' </summary>
    Public Sub New()
        _HasSpawnCallValue = False
        _HasVisibleFilterSpawnCallValue = False
    End Sub
#End Region

#Region "Properties"
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property TwoFactorTypeID As Integer?

#End Region

End Class
End Namespace
