Imports QUAVIRA.Common
Imports QUAVIRA.Common.Interfaces

Namespace Client.Details
    ''' <summary>
    ''' Carries a nullable client ID and two flags that a caller sets before a spawn call through
    ''' the ISpawnParameters interface.
    ''' </summary>
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Nothing in this class sets this flag, so it stays False unless a caller assigns it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Nullable so that "no client" differs from zero; ClientID = 0 still counts as a value and
        ''' sets HasSpawnCallValue.
        ''' </summary>
        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' Setting ClientID can only turn HasSpawnCallValue on. Assigning Nothing
                ' afterwards does not reset it to False.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class
End Namespace
