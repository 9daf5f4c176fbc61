' Carries the optional values a caller passes when opening the stock movement list, such as a
' client, a date range and several type and location IDs, and records whether any were supplied.
' Each setter stores its value and, when the value counts as supplied, sets both HasSpawnCallValue
' and HasVisibleFilterSpawnCallValue to True. No setter resets these flags, so once raised they
' stay True even if a value is later set back to Nothing or False.
Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Movement.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Becomes True through any setter that receives a supplied value; only a direct assignment
        ''' to this property makes it False again.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Set together with HasSpawnCallValue by every setter in this class, so the two hold the
        ''' same value unless one is assigned directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return Me._ClientID
            End Get
            Set(value As Integer?)
                Me._ClientID = value

                ' Only a non-null ID counts as supplied; assigning Nothing stores Nothing but
                ' leaves both flags as they were.
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _DateFrom As Date? = Nothing
        Public Property DateFrom As Date?
            Get
                Return Me._DateFrom
            End Get
            Set(value As Date?)
                ' A date counts as supplied whenever it has a value; DateFrom and DateTo are
                ' stored separately, with no check that one comes before the other.
                Me._DateFrom = value

                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _DateTo As Date? = Nothing
        Public Property DateTo As Date?
            Get
                Return Me._DateTo
            End Get
            Set(value As Date?)
                Me._DateTo = value

                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' Starts as False rather than Nothing. The initializer writes the field, not the property,
        ''' so creating the object raises no flags.
        ''' </summary>
        Private _IsCurrent As Boolean? = False
        Public Property IsCurrent As Boolean?
            Get
                Return Me._IsCurrent
            End Get
            Set(value As Boolean?)
                Me._IsCurrent = value

                ' Unlike the nullable IDs, only True counts as supplied. GetValueOrDefault turns
                ' Nothing into False, so setting False or Nothing stores the value without raising
                ' the flags.
                If value.GetValueOrDefault() Then HasSpawnCallValue = True
                If value.GetValueOrDefault() Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _IsOurStock As Boolean? = False
        Public Property IsOurStock As Boolean?
            Get
                Return Me._IsOurStock
            End Get
            Set(value As Boolean?)
                Me._IsOurStock = value

                ' Same rule as IsCurrent: only True marks the value as supplied.
                If value.GetValueOrDefault() Then HasSpawnCallValue = True
                If value.GetValueOrDefault() Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' This field has no initializer, so it starts as Nothing, the default for a nullable
        ''' Integer.
        ''' </summary>
        Private _LocationID As Integer?
        Public Property LocationID As Integer?
            Get
                Return Me._LocationID
            End Get
            Set(value As Integer?)
                Me._LocationID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _MovementTypeID As Integer?
        Public Property MovementTypeID As Integer?
            Get
                Return Me._MovementTypeID
            End Get
            Set(value As Integer?)
                Me._MovementTypeID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _ProductID As Integer?
        Public Property ProductID As Integer?
            Get
                Return Me._ProductID
            End Get
            Set(value As Integer?)
                Me._ProductID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _ProductTypeID As Integer?
        Public Property ProductTypeID As Integer?
            Get
                Return Me._ProductTypeID
            End Get
            Set(value As Integer?)
                Me._ProductTypeID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _StockLocationID As Integer?
        Public Property StockLocationID As Integer?
            Get
                Return Me._StockLocationID
            End Get
            Set(value As Integer?)
                Me._StockLocationID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _StockTypeID As Integer?
        Public Property StockTypeID As Integer?
            Get
                Return Me._StockTypeID
            End Get
            Set(value As Integer?)
                Me._StockTypeID = value
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
