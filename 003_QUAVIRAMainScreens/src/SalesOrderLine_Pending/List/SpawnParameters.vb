' Carries optional filter IDs used when opening the pending list, with two flags that record
' whether any value was supplied. Each setter stores its value and, when the value is non-null,
' sets both flags; a null value leaves the flags unchanged, so the setters never lower them back
' to False.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_Pending.List
Public Class SpawnParameters
    Implements ISpawnParameters

    '-----------------------------------------------------------------------------------------------'
    Public Sub New()
        'triggering the assignments to set flags to false
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

    '-----------------------------------------------------------------------------------------------'
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


    Public Property DispatchLocationID As System.Nullable(Of Integer)
        Get
            Return Me._DispatchLocationID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            Me._DispatchLocationID = value
            ' Setting Nothing clears the stored value but does not reset either flag. For example,
            ' ProductID = 5 then ProductID = Nothing leaves both flags True.
            If value IsNot Nothing Then
                Me.HasSpawnCallValue = True
                Me.HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing, so an untouched filter adds no spawn value.
    ''' </summary>
    Private _DispatchLocationID As System.Nullable(Of Integer) = Nothing


    Public Property ProductID As System.Nullable(Of Integer)
        Get
            Return Me._ProductID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            Me._ProductID = value
            If value IsNot Nothing Then
                Me.HasSpawnCallValue = True
                Me.HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
    Private _ProductID As System.Nullable(Of Integer) = Nothing


    Public Property StockTypeID As System.Nullable(Of Integer)
        Get
            Return Me._StockTypeID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            Me._StockTypeID = value
            ' This follows the same rule as the other filters: any one non-null ID is enough to
            ' set both flags.
            If value IsNot Nothing Then
                Me.HasSpawnCallValue = True
                Me.HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
    Private _StockTypeID As System.Nullable(Of Integer) = Nothing

End Class
End Namespace
