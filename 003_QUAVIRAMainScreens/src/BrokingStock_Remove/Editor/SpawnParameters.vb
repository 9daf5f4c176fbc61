' Carries the current-stock ID a caller supplies when opening the editor. RefreshControls copies
' it into Fields on first load.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

Namespace BrokingStock_Remove.Editor
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _CurrentStockID As Integer? = Nothing
    Public Property [CurrentStockID] As Integer?
      Get
        Return _CurrentStockID
      End Get
      Set(value As Integer?)
        _CurrentStockID = value
        ' Only a non-null value sets HasSpawnCallValue, and nothing here resets it to False.
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property
  End Class
End Namespace
