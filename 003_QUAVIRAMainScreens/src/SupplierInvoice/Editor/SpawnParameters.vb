' Carries the optional invoice and supplier keys that are passed when the supplier invoice editor
' is opened. Setting either key to a non-null value sets HasSpawnCallValue to True. Nothing here
' sets it back, so it stays True even if that key is later set to Nothing.
Namespace SupplierInvoice.Editor
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters
        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
            _InvoiceID = Nothing
            _SupplierID = Nothing
        End Sub
        Public Property InvoiceID() As Integer?
            Get
                Return _InvoiceID
            End Get
            Set(ByVal Value As Integer?)
                _InvoiceID = Value
                If Value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property
        Private _InvoiceID As Integer?


        Public Property SupplierID() As Integer?
            Get
                Return _SupplierID
            End Get
            Set(ByVal value As Integer?)
                _SupplierID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property
        Private _SupplierID As Integer?

        ''' <summary>
        ''' This class never sets HasVisibleFilterSpawnCallValue to True. It stays False, as the
        ''' constructor leaves it, unless a caller assigns it directly.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class
End Namespace
