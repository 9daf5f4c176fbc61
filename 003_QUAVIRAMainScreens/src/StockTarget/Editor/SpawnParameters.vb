' Carries the optional IDs passed when the stock target editor is spawned. Each setter stores its
' value and sets HasSpawnCallValue when the value is not Nothing. No setter clears the flag, so
' assigning Nothing later leaves it True.
Imports CloudStreet.WinForms.Interfaces

Namespace StockTarget.Editor
Public Class SpawnParameters
  Implements ISpawnParameters

  ''' <summary>
  ''' Backing fields start as Nothing, meaning no value was passed for that ID.
  ''' </summary>
  Private _DefaultStockLocationID As Integer? = Nothing
  Private _LocationID As Integer? = Nothing
  Private _ProductID As Integer? = Nothing
  Private _StockTargetID As Integer? = Nothing

  ''' <summary>
  ''' HasVisibleFilterSpawnCallValue is never changed by the setters in this class.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Public Property DefaultStockLocationID As Integer?
    Get
      Return Me._DefaultStockLocationID
    End Get
    Set(value As Integer?)
      Me._DefaultStockLocationID = value
      If value.HasValue Then Me.HasSpawnCallValue = True
    End Set
  End Property
  Public Property LocationID As Integer?
    Get
      Return Me._LocationID
    End Get
    Set(value As Integer?)
      Me._LocationID = value
      If value.HasValue Then Me.HasSpawnCallValue = True
    End Set
  End Property
  Public Property ProductID As Integer?
    Get
      Return Me._ProductID
    End Get
    Set(value As Integer?)
      Me._ProductID = value
      If value.HasValue Then Me.HasSpawnCallValue = True
    End Set
  End Property

  Public Property StockTargetID As Integer?
    Get
      Return Me._StockTargetID
    End Get
    Set(value As Integer?)
      Me._StockTargetID = value
      If value.HasValue Then Me.HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
