' Immutable pair of Add and Edit flags that can only be set through the constructor.
Namespace StockTakeItem.Editor

    Public Structure State

#Region "Properties"

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

#End Region

        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

    End Structure

End Namespace
