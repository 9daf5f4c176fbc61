' Holds an immutable set of flags describing the editor's situation: add or edit mode, an
' anonymous client, an external ID and which stock type is chosen.
Namespace SalesOrder.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property ClientID_Anonymous As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasWooCommerceID As Boolean
        Public ReadOnly Property StockTypeID_Bonded As Boolean
        Public ReadOnly Property StockTypeID_Broking As Boolean
        Public ReadOnly Property StockTypeID_DutyPaid As Boolean

        ''' <summary>
        ''' All seven parameters are Boolean and positional, so passing them in the wrong order
        ''' still compiles. A default State has every flag False. The read-only properties can only
        ''' be assigned here, through their backing fields.
        ''' </summary>
        Public Sub New(Add As Boolean, ClientID_Anonymous As Boolean, Edit As Boolean, HasWooCommerceID As Boolean, StockTypeID_Bonded As Boolean, StockTypeID_Broking As Boolean, StockTypeID_DutyPaid As Boolean)
            _Add = Add
            _ClientID_Anonymous = ClientID_Anonymous
            _Edit = Edit
            _HasWooCommerceID = HasWooCommerceID
            _StockTypeID_Bonded = StockTypeID_Bonded
            _StockTypeID_Broking = StockTypeID_Broking
            _StockTypeID_DutyPaid = StockTypeID_DutyPaid
        End Sub

    End Structure

End Namespace
