' Carries preset filter values used when the supplier price list is opened from elsewhere. Each of
' the four nullable ID setters stores its value and, when the value is set, raises both flags.
' Assigning Nothing never lowers a flag, so once raised the flags stay True unless assigned
' directly. For example, ProductID = 5 then ProductID = Nothing leaves both flags True with no ID
' set.
Namespace SupplierPrice.List
Public Class SpawnParameters
  Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

  ''' <summary>
  ''' Starts False and becomes True only through an ID setter with a value or by direct assignment.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ProductID As Integer? = Nothing
  Public Property ProductID As Integer?
    Get
      Return _ProductID
    End Get
    Set(ByVal Value As Integer?)
      _ProductID = Value
      ' Both flags are raised together, so a value passed in this way also counts as a visible
      ' filter value.
      If Value.HasValue Then HasSpawnCallValue = True
      If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _StockTypeID As Integer? = Nothing
  Public Property StockTypeID As Integer?
    Get
      Return _StockTypeID
    End Get
    Set(ByVal Value As Integer?)
      _StockTypeID = Value
      If Value.HasValue Then HasSpawnCallValue = True
      If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _SupplierID As Integer? = Nothing
  Public Property SupplierID As Integer?
    Get
      Return _SupplierID
    End Get
    Set(ByVal Value As Integer?)
      _SupplierID = Value
      If Value.HasValue Then HasSpawnCallValue = True
      If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

  Private _SupplierQuoteID As Integer? = Nothing
  Public Property SupplierQuoteID As Integer?
    Get
      Return _SupplierQuoteID
    End Get
    Set(ByVal Value As Integer?)
      _SupplierQuoteID = Value
      If Value.HasValue Then HasSpawnCallValue = True
      If Value.HasValue Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
