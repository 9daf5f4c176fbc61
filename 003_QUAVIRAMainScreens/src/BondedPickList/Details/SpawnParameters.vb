Imports CloudStreet.WinForms.Interfaces

Namespace BondedPickList.Details
  ''' <summary>
  ''' Carries the values supplied when the details screen is opened, together with flags telling the
  ''' framework whether any were given.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this flag, so it stays False unless set from outside.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _BondedPickListID As Integer? = Nothing
    Public Property BondedPickListID As Integer?
      Get
        Return _BondedPickListID
      End Get
      Set(value As Integer?)
        _BondedPickListID = value
        ' Only a non-null ID sets the flag. Assigning Nothing later does not reset it, so once
        ' True it stays True for this instance.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property


  End Class
End Namespace
