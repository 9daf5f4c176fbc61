' Holds five read-only flags describing which actions and conditions apply to the current
' stocktake record. They can be set only through the constructor. A default State value has every
' flag False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace StockTake.Details
    ''' <summary>
    ''' As a structure, each copy is independent, and a new instance is needed to change any flag.
    ''' </summary>
    Public Structure State


#Region " Constructor "

        ''' <summary>
        ''' The arguments are stored in the same order as they are declared.
        ''' </summary>
        Sub New(Add As Boolean,
                Edit As Boolean,
                HasNoInvalidCorrection As Boolean,
                IsNotUnconfirmed As Boolean,
                IsUnconfirmed As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoInvalidCorrection = HasNoInvalidCorrection
            ' IsNotUnconfirmed and IsUnconfirmed are separate arguments, so the code does not tie
            ' one to the opposite of the other.
            Me.IsNotUnconfirmed = IsNotUnconfirmed
            Me.IsUnconfirmed = IsUnconfirmed
        End Sub

#End Region


#Region " Properties "

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoInvalidCorrection As Boolean
        Public ReadOnly Property IsNotUnconfirmed As Boolean
        Public ReadOnly Property IsUnconfirmed As Boolean

#End Region

    End Structure
End Namespace
