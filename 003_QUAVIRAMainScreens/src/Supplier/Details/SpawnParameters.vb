' Carries the values handed to the supplier details screen when it is opened, where assigning a
' SupplierID also marks that a spawn value was given.
Namespace Supplier.Details

    ''' <summary>
    ''' Contains definitions of spawn parameters
    ''' </summary>
    Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Starts False; only the SupplierID setter raises it, and nothing in this class lowers it.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _SupplierID As Integer? = Nothing
        Public Property SupplierID As Integer?
            Get
                Return Me._SupplierID
            End Get
            Set(ByVal value As Integer?)
                Me._SupplierID = value
                ' Assigning Nothing still stores the null, but leaves an earlier True flag
                ' unchanged.
                If (value.HasValue) Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
