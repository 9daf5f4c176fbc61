' Carries the optional values handed to the client selector when it is spawned, and records in
' HasSpawnCallValue whether any meaningful value was supplied. The Integer properties raise that
' flag whenever they are given any value, even 0. The Boolean properties raise it only when set to
' True. The setters only ever set the flag to True and never reset it.
' HasVisibleFilterSpawnCallValue is not touched by this class.
Namespace Client_WithAdd.Selector
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Once a setter sets this to True, it stays True even if that property is later set back to
    ''' Nothing.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Nullable(Of Integer)
    Public Property ClientID As Integer?

        Get
            Return _ClientID
        End Get
        Set(ByVal value As Integer?)
            _ClientID = value
            ' HasValue is enough, so an ID of 0 still counts as a supplied spawn value.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _Main_ClientTypeID As Nullable(Of Integer)
    Public Property Main_ClientTypeID As Integer?

        Get
            Return _Main_ClientTypeID
        End Get
        Set(ByVal value As Integer?)
            _Main_ClientTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    ''' <summary>
    ''' Starts as False, not Nothing. GetValueOrDefault treats both Nothing and False as False, so
    ''' assigning either leaves HasSpawnCallValue unchanged.
    ''' </summary>
    Private _Main_IsActive As Nullable(Of Boolean) = False
    Public Property Main_IsActive As Boolean?

        Get
            Return _Main_IsActive
        End Get
        Set(ByVal value As Boolean?)
            _Main_IsActive = value
            If value.GetValueOrDefault Then HasSpawnCallValue = True
        End Set
    End Property
    Private _Main_IsNotAnonymous As Nullable(Of Boolean) = False
    Public Property Main_IsNotAnonymous As Boolean?

        Get
            Return _Main_IsNotAnonymous
        End Get
        Set(ByVal value As Boolean?)
            _Main_IsNotAnonymous = value
            If value.GetValueOrDefault Then HasSpawnCallValue = True
        End Set
    End Property
    Private _Main_IsNotWWAgency As Nullable(Of Boolean) = False
    Public Property Main_IsNotWWAgency As Boolean?

        Get
            Return _Main_IsNotWWAgency
        End Get
        Set(ByVal value As Boolean?)
            _Main_IsNotWWAgency = value
            If value.GetValueOrDefault Then HasSpawnCallValue = True
        End Set
    End Property
    Private _Main_IsWWAgency As Nullable(Of Boolean) = False
    Public Property Main_IsWWAgency As Boolean?

        Get
            Return _Main_IsWWAgency
        End Get
        Set(ByVal value As Boolean?)
            _Main_IsWWAgency = value
            If value.GetValueOrDefault Then HasSpawnCallValue = True
        End Set
    End Property
    Private _Main_ParentClientTypeID As Nullable(Of Integer)
    Public Property Main_ParentClientTypeID As Integer?

        Get
            Return _Main_ParentClientTypeID
        End Get
        Set(ByVal value As Integer?)
            _Main_ParentClientTypeID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _SalesOrderID As Nullable(Of Integer)
    Public Property SalesOrderID As Integer?

        Get
            Return _SalesOrderID
        End Get
        Set(ByVal value As Integer?)
            _SalesOrderID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
End Class
End Namespace
