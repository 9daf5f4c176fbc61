' Carries optional values for opening the list already filtered, and flags whether any were
' supplied. Each setter raises both flags, but neither ever lowers them, so they stay True even if
' a value is later cleared.
Imports CloudStreet.WinForms.Interfaces

Namespace ClientStock.List

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _IsNonZeroStock As Boolean? = False
    Private _ProductID As Integer? = Nothing

    Public Property IsNonZeroStock As Boolean?
      Get
        Return _IsNonZeroStock
      End Get
      Set(value As Boolean?)
        _IsNonZeroStock = value
        ' Only a True value counts here: assigning False or Nothing stores the value but leaves
        ' both flags as they were.
        If value.HasValue AndAlso value.Value Then HasSpawnCallValue = True
        If value.HasValue AndAlso value.Value Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property ProductID As Integer?
      Get
        Return _ProductID
      End Get
      Set(value As Integer?)
        _ProductID = value
        ' Any ProductID with a value, including zero, raises both flags.
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
