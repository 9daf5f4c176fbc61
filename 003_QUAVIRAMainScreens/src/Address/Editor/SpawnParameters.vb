' Carries the address ID passed in when the editor is spawned. Setting a non-null AddressID raises
' HasSpawnCallValue, and setting Nothing later leaves that flag unchanged.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Forms

Namespace Address.Editor
Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No code in this class sets this flag, so it stays False unless set elsewhere.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _AddressID As Int32? = Nothing
    Public Property AddressID As Int32?
        Get
            Return _AddressID
        End Get
        Set(value As Int32?)
            _AddressID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
