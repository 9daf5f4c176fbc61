' Holds an immutable set of five yes/no conditions about the product details screen. They are set
' once through the constructor and read back through read-only properties.
Namespace Product.Details

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasMultipleSupplierPrice As Boolean
        Public ReadOnly Property HasNoProductURL As Boolean
        Public ReadOnly Property IsNotStrengthReq As Boolean

        ''' <summary>
        ''' All five values must be given here. A default State, such as Nothing, has all five
        ''' False.
        ''' </summary>
        Public Sub New(Add As Boolean,
                       Edit As Boolean,
                       HasMultipleSupplierPrice As Boolean,
                       HasNoProductURL As Boolean,
                       IsNotStrengthReq As Boolean)

            Me.Add = Add
            Me.Edit = Edit
            Me.HasMultipleSupplierPrice = HasMultipleSupplierPrice
            Me.HasNoProductURL = HasNoProductURL
            Me.IsNotStrengthReq = IsNotStrengthReq
        End Sub

    End Structure

End Namespace
