' Holds an editor state snapshot with read-only flags for add or edit mode, a missing product, a
' confirmed or cancelled line, and an unconfirmed line with no list price.
Namespace SalesOrderLine_Bonded.Editor
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoProductID As Boolean
        Public ReadOnly Property IsConfirmedOrCancelled As Boolean
        Public ReadOnly Property NotConfirmedOrCancelledAndNoItemListPrice As Boolean

        ''' <summary>
        ''' All five flags must be given together, because the properties have no setters and can
        ''' only be assigned here.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoProductID As Boolean, ByVal IsConfirmedOrCancelled As Boolean, ByVal NotConfirmedOrCancelledAndNoItemListPrice As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoProductID = HasNoProductID
            Me.IsConfirmedOrCancelled = IsConfirmedOrCancelled
            Me.NotConfirmedOrCancelledAndNoItemListPrice = NotConfirmedOrCancelledAndNoItemListPrice
        End Sub
    End Structure
End Namespace
