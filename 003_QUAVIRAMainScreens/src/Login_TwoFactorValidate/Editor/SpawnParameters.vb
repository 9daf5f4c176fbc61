Imports CloudStreet.WinForms.Interfaces

Namespace Login_TwoFactorValidate.Editor
''' <summary>
''' The caller fills these values before the screen opens. DataBinder.RefreshControls reads them
''' once to build the captions.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Constructor"
    Public Sub New()
        _HasSpawnCallValue = False
        _HasVisibleFilterSpawnCallValue = False
    End Sub
#End Region

#Region "Properties"
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property CompositeUserName As String

    Public Property SecurityWebServiceURL As String

    ''' <summary>
    ''' Only AuthenticatorApp picks the app text. Any other value, including Nothing, gets the
    ''' e-mail text.
    ''' </summary>
    Public Property TwoFactorTypeID As Integer?

    ''' <summary>
    ''' When this is Nothing, the trust label keeps its "Trust this device:" default.
    ''' </summary>
    Public Property TwoFactorExpiryDays As Integer?

    Public Property MaskedEmailAddress As String

    ''' <summary>
    ''' This is consulted only when the type is AuthenticatorApp.
    ''' </summary>
    Public Property IsAppSetupTextVisible As Boolean

#End Region

End Class
End Namespace
