Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_RotationNo.Selector
    ''' <summary>
    ''' Carries the optional values a caller passes when it opens the rotation-number selector. Each
    ''' value is a nullable Integer, and Nothing means "not supplied".
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' The four setters below set this to True when they are given a non-null value. None of
        ''' them resets it, so assigning Nothing after a real value leaves it True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' No setter in this class changes this flag. It stays False unless a caller assigns it
        ''' directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _Main_ClientID As Integer? = Nothing
        Public Property Main_ClientID As Integer?
            Get
                Return Me._Main_ClientID
            End Get
            Set(value As Integer?)
                Me._Main_ClientID = value
                ' Only a value with HasValue raises the flag. Setting Nothing stores Nothing but
                ' leaves the flag as it was. The other three setters follow the same rule.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_LocationID As Integer? = Nothing
        Public Property Main_LocationID As Integer?
            Get
                Return Me._Main_LocationID
            End Get
            Set(value As Integer?)
                Me._Main_LocationID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_ProductID As Integer? = Nothing
        Public Property Main_ProductID As Integer?
            Get
                Return Me._Main_ProductID
            End Get
            Set(value As Integer?)
                Me._Main_ProductID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _SalesOrderLineID As Integer? = Nothing
        Public Property SalesOrderLineID As Integer?
            Get
                Return Me._SalesOrderLineID
            End Get
            Set(value As Integer?)
                Me._SalesOrderLineID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
