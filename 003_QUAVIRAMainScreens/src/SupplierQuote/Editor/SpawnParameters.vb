' Carries optional keys passed when the supplier quote editor is opened, and records whether any
' was supplied.
Namespace SupplierQuote.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No setter in this class changes this flag, so it stays False unless set from outside.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    Private _StockTypeID As System.Nullable(Of Integer) = Nothing
    ''' <summary>
    ''' Each of the three key setters raises HasSpawnCallValue when given a value. Assigning Nothing
    ''' stores Nothing but leaves the flag unchanged, so these setters never reset it to False.
    ''' </summary>
    Public Property StockTypeID() As System.Nullable(Of Integer)
        Get
            Return _StockTypeID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _StockTypeID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _SupplierID As System.Nullable(Of Integer) = Nothing
    Public Property SupplierID() As System.Nullable(Of Integer)
        Get
            Return _SupplierID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _SupplierID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _SupplierQuoteID As System.Nullable(Of Integer) = Nothing
    ''' <summary>
    ''' With StockTypeID = 5 and the other keys left as Nothing, HasSpawnCallValue becomes True,
    ''' because a single supplied key is enough.
    ''' </summary>
    Public Property SupplierQuoteID() As System.Nullable(Of Integer)
        Get
            Return _SupplierQuoteID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _SupplierQuoteID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
