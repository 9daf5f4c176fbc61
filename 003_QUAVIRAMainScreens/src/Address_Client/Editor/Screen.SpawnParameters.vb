Imports CloudStreet.WinForms.Interfaces

Namespace Address_Client.Editor


  ''' <summary>
  ''' Opening values for the editor. HasSpawnCallValue turns on once either id is set.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' The setters below only ever set this flag to True, so clearing an id afterwards leaves it
    ''' True; only a direct assignment resets it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No member of this class sets this flag, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _AddressID As Integer?
    Public Property AddressID As Integer?
      Set(value As Integer?)
        _AddressID = value
        ' Assigning Nothing stores the null but leaves HasSpawnCallValue as it was.
        If value.HasValue Then
          Me.HasSpawnCallValue = True
        End If
      End Set
      Get
        Return _AddressID
      End Get
    End Property

    Private _ClientID As Integer?
    Public Property ClientID As Integer?
      Set(value As Integer?)
        _ClientID = value
        ' Works the same way as AddressID: ClientID = 5 followed by ClientID = Nothing still
        ' leaves HasSpawnCallValue True.
        If value.HasValue Then
          Me.HasSpawnCallValue = True
        End If
      End Set
      Get
        Return _ClientID
      End Get
    End Property

  End Class

End Namespace
