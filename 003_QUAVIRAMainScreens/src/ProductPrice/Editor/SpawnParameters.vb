' Carries the values given when the editor is opened: a price ID to edit, or client type, product
' and stock type IDs to prefill a new price. Each setter stores its value and sets
' HasSpawnCallValue only for a non-Nothing value. Setting Nothing never clears the flag, so it
' stays True once any ID was supplied.
Namespace ProductPrice.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' None of the setters here change this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientTypeID As Integer?
    Public Property ClientTypeID As Integer?
        Get
            Return _ClientTypeID
        End Get
        Set(value As Integer?)
            _ClientTypeID = value
            ' For example, setting ClientTypeID to 3 and later to Nothing leaves the stored ID
            ' empty but HasSpawnCallValue still True.
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _ProductID As Integer?
    Public Property ProductID As Integer?
        Get
            Return _ProductID
        End Get
        Set(value As Integer?)
            _ProductID = value
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _ProductPriceID As Integer?
    Public Property ProductPriceID As Integer?
        Get
            Return _ProductPriceID
        End Get
        Set(value As Integer?)
            _ProductPriceID = value
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _StockTypeID As Integer?
    Public Property StockTypeID As Integer?
        Get
            Return _StockTypeID
        End Get
        Set(value As Integer?)
            _StockTypeID = value
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
