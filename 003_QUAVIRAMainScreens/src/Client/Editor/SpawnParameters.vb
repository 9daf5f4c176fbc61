' Holds optional values supplied when something is spawned, and each setter turns
' HasSpawnCallValue on once a meaningful value is given; nothing here ever turns it back off.
Imports CloudStreet.WinForms.Interfaces
Namespace Client.Editor
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ClientTypeID As Integer?
  Public Property ClientTypeID As Integer?
    Get
      Return _ClientTypeID
    End Get
    Set(value As Integer?)
      _ClientTypeID = value
      ' Assigning Nothing later leaves the flag True if an earlier value set it.
      If value.HasValue Then Me.HasSpawnCallValue = True
    End Set
  End Property

  ''' <summary>
  ''' Starts as False rather than Nothing, so an unset property reads as not a WW agency.
  ''' </summary>
  Private _IsWWAgency As Boolean? = False
  Public Property IsWWAgency As Boolean?
    Get
      Return _IsWWAgency
    End Get
    Set(value As Boolean?)
      _IsWWAgency = value
      ' Only True marks a spawn value; False or Nothing leaves the flag unchanged.
      If value.HasValue AndAlso CBool(value) Then Me.HasSpawnCallValue = True
    End Set
  End Property

  Private _SalesOrderID As Integer?
  Public Property SalesOrderID As Integer?
    Get
      Return _SalesOrderID
    End Get
    Set(value As Integer?)
      _SalesOrderID = value
      If value.HasValue Then Me.HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
