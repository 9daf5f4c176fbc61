' Collects optional starting values for a spawned selector: a product ID, several nullable lookup
' IDs and a vintage, and a set of nullable yes/no flags. Every setter stores its value and then
' raises HasSpawnCallValue when the value is meaningful. An Integer? counts once it has a value,
' while a Boolean? counts only when it is True. The flag is only ever set by these setters, never
' cleared. Once any meaningful value has been assigned it stays True, even if that property is
' later set back to Nothing or False.
Imports CloudStreet.WinForms.Interfaces

Namespace Product.Selector
    ''' <summary>
    ''' Instances start with no meaningful values. The flag backing fields are initialised to False
    ''' directly, bypassing the setters, so construction leaves HasSpawnCallValue False.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Becomes True when any setter below receives a meaningful value. No code here resets it,
        ''' so an instance that is reused keeps True until a caller assigns False.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Defaults to False and, unlike HasSpawnCallValue, is not touched by any setter in this
        ''' class, so only outside code can change it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _Main_ColourID As Integer?
        Public Property Main_ColourID As Integer?
            Get
                Return _Main_ColourID
            End Get
            Set(value As Integer?)
                _Main_ColourID = value
                ' Only a non-null ID marks the parameters as supplied. Assigning Nothing stores
                ' Nothing but leaves the flag as it was: for example, 5 then Nothing keeps
                ' HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' Starts at False rather than Nothing, so reading it before any assignment yields False,
        ''' not an empty value.
        ''' </summary>
        Private _Main_IsActive As Boolean? = False
        Public Property Main_IsActive As Boolean?
            Get
                Return _Main_IsActive
            End Get
            Set(value As Boolean?)
                _Main_IsActive = value
                ' VB treats a null Boolean? in an If as False, so only True sets the flag. False
                ' and Nothing both store the value without marking the parameters as supplied.
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsAgency As Boolean? = False
        Public Property Main_IsAgency As Boolean?
            Get
                Return _Main_IsAgency
            End Get
            Set(value As Boolean?)
                _Main_IsAgency = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsBiodynamic As Boolean? = False
        Public Property Main_IsBiodynamic As Boolean?
            Get
                Return _Main_IsBiodynamic
            End Get
            Set(value As Boolean?)
                _Main_IsBiodynamic = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsFineWine As Boolean? = False
        Public Property Main_IsFineWine As Boolean?
            Get
                Return _Main_IsFineWine
            End Get
            Set(value As Boolean?)
                _Main_IsFineWine = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsOrganic As Boolean? = False
        Public Property Main_IsOrganic As Boolean?
            Get
                Return _Main_IsOrganic
            End Get
            Set(value As Boolean?)
                _Main_IsOrganic = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsSparkling As Boolean? = False
        Public Property Main_IsSparkling As Boolean?
            Get
                Return _Main_IsSparkling
            End Get
            Set(value As Boolean?)
                _Main_IsSparkling = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsVegan As Boolean? = False
        Public Property Main_IsVegan As Boolean?
            Get
                Return _Main_IsVegan
            End Get
            Set(value As Boolean?)
                _Main_IsVegan = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsVegetarian As Boolean? = False
        Public Property Main_IsVegetarian As Boolean?
            Get
                Return _Main_IsVegetarian
            End Get
            Set(value As Boolean?)
                _Main_IsVegetarian = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsVindies As Boolean? = False
        Public Property Main_IsVindies As Boolean?
            Get
                Return _Main_IsVindies
            End Get
            Set(value As Boolean?)
                _Main_IsVindies = value
                ' An instance whose flags are all set to False still reports HasSpawnCallValue
                ' False unless some ID or True flag was assigned.
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_IsWWBottling As Boolean? = False
        Public Property Main_IsWWBottling As Boolean?
            Get
                Return _Main_IsWWBottling
            End Get
            Set(value As Boolean?)
                _Main_IsWWBottling = value
                If value Then HasSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' The ID properties from here on share one rule: the flag follows value.HasValue, so zero
        ''' or a negative ID still counts as supplied.
        ''' </summary>
        Private _Main_ProducerID As Integer?
        Public Property Main_ProducerID As Integer?
            Get
                Return _Main_ProducerID
            End Get
            Set(value As Integer?)
                _Main_ProducerID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_ProductCategoryID As Integer?
        Public Property Main_ProductCategoryID As Integer?
            Get
                Return _Main_ProductCategoryID
            End Get
            Set(value As Integer?)
                _Main_ProductCategoryID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_ProductSubCategoryID As Integer?
        Public Property Main_ProductSubCategoryID As Integer?
            Get
                Return _Main_ProductSubCategoryID
            End Get
            Set(value As Integer?)
                _Main_ProductSubCategoryID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_ProductTagID As Integer?
        Public Property Main_ProductTagID As Integer?
            Get
                Return _Main_ProductTagID
            End Get
            Set(value As Integer?)
                _Main_ProductTagID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_ProductTypeID As Integer?
        Public Property Main_ProductTypeID As Integer?
            Get
                Return _Main_ProductTypeID
            End Get
            Set(value As Integer?)
                _Main_ProductTypeID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_ProductVarietyID As Integer?
        Public Property Main_ProductVarietyID As Integer?
            Get
                Return _Main_ProductVarietyID
            End Get
            Set(value As Integer?)
                _Main_ProductVarietyID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_RegionID As Integer?
        Public Property Main_RegionID As Integer?
            Get
                Return _Main_RegionID
            End Get
            Set(value As Integer?)
                _Main_RegionID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_Vintage As Integer?
        Public Property Main_Vintage As Integer?
            Get
                Return _Main_Vintage
            End Get
            Set(value As Integer?)
                _Main_Vintage = value
                ' Vintage follows the same rule as the IDs, so any year value, including 0, marks
                ' the parameters as supplied.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        ''' <summary>
        ''' Setting ProductID alone is enough to make HasSpawnCallValue True, independent of the
        ''' filter values above.
        ''' </summary>
        Private _ProductID As Integer?
        Public Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set(value As Integer?)
                _ProductID = value
                ' Because the flag is shared, setting ProductID to Nothing after another value
                ' does not undo what any earlier setter recorded.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
