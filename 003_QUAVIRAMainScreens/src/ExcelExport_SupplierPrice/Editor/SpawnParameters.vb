' Holds optional integer keys (producer, product, product type, stock type, supplier, supplier
' quote) that a caller can set before the export editor is spawned, and exposes them through the
' framework's ISpawnParameters contract. Each key setter stores its value and, when the value is
' non-null, raises HasSpawnCallValue, so the flag reports whether at least one key was supplied.
' Code here only ever sets the flag to True, so assigning Nothing to a key later leaves it set.
' HasVisibleFilterSpawnCallValue is never changed by this class.
Namespace ExcelExport_SupplierPrice.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' The key setters below set this to True whenever they receive a value, and nothing in this
    ''' class clears it, so an instance that is reused keeps the True state.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _Main_ProducerID As Integer?

    Public Property Main_ProducerID As Integer?
        Get
            Return _Main_ProducerID
        End Get
        Set(value As Integer?)
            ' The value is stored before the flag is checked. A Nothing value is still stored but
            ' does not touch HasSpawnCallValue, so setting 5 and then Nothing leaves the key empty
            ' and the flag True.
            _Main_ProducerID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_ProductID As Integer?

    Public Property Main_ProductID As Integer?
        Get
            Return _Main_ProductID
        End Get
        Set(value As Integer?)
            _Main_ProductID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_ProductTypeID As Integer?

    Public Property Main_ProductTypeID As Integer?
        Get
            Return _Main_ProductTypeID
        End Get
        Set(value As Integer?)
            _Main_ProductTypeID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_StockTypeID As Integer?

    Public Property Main_StockTypeID As Integer?
        Get
            Return _Main_StockTypeID
        End Get
        Set(value As Integer?)
            _Main_StockTypeID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_SupplierID As Integer?

    Public Property Main_SupplierID As Integer?
        Get
            Return _Main_SupplierID
        End Get
        Set(value As Integer?)
            _Main_SupplierID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _Main_SupplierQuoteID As Integer?

    Public Property Main_SupplierQuoteID As Integer?
        Get
            Return _Main_SupplierQuoteID
        End Get
        Set(value As Integer?)
            _Main_SupplierQuoteID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
