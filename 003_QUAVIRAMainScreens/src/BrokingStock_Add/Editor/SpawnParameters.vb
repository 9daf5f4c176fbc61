' Carries optional client, location and product IDs for spawning the editor. HasSpawnCallValue
' becomes True as soon as any of these is given a value.
Imports CloudStreet.WinForms.Interfaces


Namespace BrokingStock_Add.Editor
  Public Class SpawnParameters
    Implements ISpawnParameters


    ' User Fields --------------------------------------------------------------------------------------------------------------------------------------------
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No setter in this class changes this flag, so it stays False unless it is set directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


    ' User Defined Fields ------------------------------------------------------------------------------------------------------------------------------------
    Dim _ClientID As Integer? = Nothing
    Public Overloads Property [ClientID] As Integer?
      Get
        Return _ClientID
      End Get
      Set(value As Integer?)
        ' Assigning Nothing stores Nothing but never clears HasSpawnCallValue, so once any ID has
        ' had a value the flag stays True. LocationID and ProductID follow the same rule.
        _ClientID = value
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property
    Dim _LocationID As Integer? = Nothing
    Public Overloads Property [LocationID] As Integer?
      Get
        Return _LocationID
      End Get
      Set(value As Integer?)
        _LocationID = value
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property
    Dim _ProductID As Integer? = Nothing
    Public Overloads Property [ProductID] As Integer?
      Get
        Return _ProductID
      End Get
      Set(value As Integer?)
        _ProductID = value
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

  End Class

End Namespace
