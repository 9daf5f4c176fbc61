Imports CloudStreet.WinForms.Interfaces

Namespace Location.Editor

Public Class SpawnParameters

  Implements ISpawnParameters

  ''' <summary>
  ''' Becomes True the first time LocationID is given a non-null value; nothing in this class sets
  ''' it back.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

  ''' <summary>
  ''' No code here changes this flag; it stays False unless set from outside.
  ''' </summary>
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Public Property LocationID As Integer?
    Get
      Return m_locationid
    End Get
    Set(value As Integer?)
      m_locationid = value
      ' Only a non-null value sets the flag. Assigning Nothing later leaves HasSpawnCallValue
      ' True.
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property
  ''' <summary>
  ''' Starts as Nothing, so LocationID reads empty until assigned.
  ''' </summary>
  Private m_locationid As Integer? = Nothing

End Class

End Namespace
