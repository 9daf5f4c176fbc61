Imports CloudStreet.WinForms.Interfaces

Namespace Client.Selector
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' These filters stay Nothing unless the caller assigns them; assigning them does not change
    ''' HasSpawnCallValue.
    ''' </summary>
    Public Property Main_IsActive As Boolean?
    Public Property Main_IsNotAnonymous As Boolean?
    Public Property Main_IsNotWWAgency As Boolean?
    Private _ClientID As Integer? = Nothing
    ''' <summary>
    ''' Assigning a non-null ClientID sets HasSpawnCallValue to True. Assigning Nothing afterwards
    ''' leaves the flag True, so the flag records that an ID was supplied at some point, not that
    ''' one is present now.
    ''' </summary>
    Public Property ClientID As Integer?
      Get
        Return _ClientID
      End Get
      Set(value As Integer?)
        _ClientID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property


  End Class
End Namespace
