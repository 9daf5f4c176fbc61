' Carries the optional product and selling-client IDs passed when the list is spawned, and records
' in two flags whether any value arrived. Assigning a non-Nothing ID to either property turns on
' both HasSpawnCallValue and HasVisibleFilterSpawnCallValue. No code in this class ever turns the
' flags back off.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Misc
Imports QUAVIRA.Common

Namespace BrokingClientPrice.List

Public Class SpawnParameters
    Implements ISpawnParameters

    Private _HasSpawnCallValue As Boolean = False
    ''' <summary>
    ''' Starts False and becomes True once an ID is supplied or a caller sets it directly.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property

    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property

    'Fields
    Private _ProductID As Int32? = Nothing
    Public Property ProductID As Int32?
        Get
            Return _ProductID
        End Get
        Set(ByVal value As Int32?)

            ' The value is stored even when it is Nothing. Assigning Nothing leaves both flags
            ' unchanged, so clearing an ID after setting one keeps the flags True.
            _ProductID = value

            If value IsNot Nothing Then
                Me.HasSpawnCallValue = True
            End If

            If value IsNot Nothing Then
                Me.HasVisibleFilterSpawnCallValue = True
            End If


        End Set
    End Property

    Private _SellingClientID As Int32? = Nothing
    Public Property SellingClientID As Int32?
        Get
            Return _SellingClientID
        End Get
        Set(ByVal value As Int32?)

            _SellingClientID = value

            If value IsNot Nothing Then
                Me.HasSpawnCallValue = True
            End If

            If value IsNot Nothing Then
                Me.HasVisibleFilterSpawnCallValue = True
            End If

        End Set
    End Property

End Class

End Namespace
