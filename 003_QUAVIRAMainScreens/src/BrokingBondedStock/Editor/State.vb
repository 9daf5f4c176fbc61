' Holds six read-only flags that describe the editor's current situation; each is set once through
' the constructor and never changed afterwards.
Namespace BrokingBondedStock.Editor
Public Structure State

    Public Sub New(
                    Add As Boolean,
                    Edit As Boolean,
                    HasNoSalesOrderLineID As Boolean,
                    HasRotationNo As Boolean,
                    HasSalesOrderLineID As Boolean,
                    NoClientIDOrLocationIDOrProductID As Boolean
        )

        Me.Add = Add
        Me.Edit = Edit
        ' The constructor does not check that HasNoSalesOrderLineID and HasSalesOrderLineID are
        ' opposite, since callers pass both. A default State has every flag False.
        Me.HasNoSalesOrderLineID = HasNoSalesOrderLineID
        Me.HasRotationNo = HasRotationNo
        Me.HasSalesOrderLineID = HasSalesOrderLineID
        Me.NoClientIDOrLocationIDOrProductID = NoClientIDOrLocationIDOrProductID
    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoSalesOrderLineID As Boolean
    Public ReadOnly Property HasRotationNo As Boolean
    Public ReadOnly Property HasSalesOrderLineID As Boolean
    Public ReadOnly Property NoClientIDOrLocationIDOrProductID As Boolean

End Structure
End Namespace
