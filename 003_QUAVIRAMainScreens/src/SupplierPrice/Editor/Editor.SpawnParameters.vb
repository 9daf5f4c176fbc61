' Carries the IDs a caller passes when opening the editor, plus flags that tell the screen whether
' any call values were supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace SupplierPrice.Editor
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Sub New()
    MyBase.New()
    HasSpawnCallValue = False
    ' This flag is only ever set False in this class.
    HasVisibleFilterSpawnCallValue = False
  End Sub

#Region " ISpawnParameters Implementation "
  Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

#Region " Public Call Parameters "

  Private _ProductID As Integer? = Nothing
  Public Property ProductID As Integer?
    Get
      Return _ProductID
    End Get
    Set
      ' Assigning a value sets HasSpawnCallValue. Assigning Nothing never clears it, so once
      ' either ID has been given the flag stays True.
      _ProductID = Value
      If Value.HasValue Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

  Private _SupplierPriceID As Integer? = Nothing
  Public Property SupplierPriceID As Integer?
    Get
      Return _SupplierPriceID
    End Get
    Set
      _SupplierPriceID = Value
      If Value.HasValue Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

#End Region
End Class
End Namespace
