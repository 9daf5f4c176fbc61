Imports CloudStreet.WinForms.Interfaces

Namespace BondedPickListItem.Editor
  ''' <summary>
  ''' Carries the BondedPickListItemID a caller passes when opening the item editor, and sets
  ''' HasSpawnCallValue whenever a non-null ID is given.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _BondedPickListItemID As Integer? = Nothing
    Public Property BondedPickListItemID As Integer?
      Get
        Return _BondedPickListItemID
      End Get
      Set(value As Integer?)
        _BondedPickListItemID = value
        ' The flag is only ever set, never reset: assigning 5 and then Nothing leaves the ID
        ' Nothing but HasSpawnCallValue still True.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property


  End Class
End Namespace
