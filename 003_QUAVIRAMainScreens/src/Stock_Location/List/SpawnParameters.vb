' Carries optional location and product identifiers supplied when the stock location list is
' opened, and records through two flags whether any such value was given.
Namespace Stock_Location.List

Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _LocationID As Integer? = Nothing
    Public Property LocationID As Integer?
        Get
            Return _LocationID
        End Get
        Set(ByVal Value As Integer?)
            ' Assigning a value sets both flags True, while assigning Nothing stores Nothing but
            ' leaves the flags as they were, so once set they stay True for this instance.
            _LocationID = Value
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
            If Value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _ProductID As Integer? = Nothing
    Public Property ProductID As Integer?
        Get
            Return _ProductID
        End Get
        Set(ByVal Value As Integer?)
            ' Same flag handling as LocationID.
            _ProductID = Value
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
            If Value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

End Class

End Namespace
