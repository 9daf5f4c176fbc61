' Carries optional client and product ids for opening the editor from another screen. Setting
' either id to a value also sets HasSpawnCallValue. That flag is never cleared, and
' HasVisibleFilterSpawnCallValue is not set in this class.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.EventArgs.Spawn

Namespace ClientPrice.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Integer? = Nothing
    Public Property ClientID() As Integer?
      Get
        Return _ClientID
      End Get
      Set(ByVal value As Integer?)
        _ClientID = value
        ' Only a non-Nothing value raises the flag. For example, ClientID = 5 followed by ClientID
        ' = Nothing leaves HasSpawnCallValue True.
        If value IsNot Nothing Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

    Private _ProductID As Integer? = Nothing
    Public Property ProductID() As Integer?
      Get
        Return _ProductID
      End Get
      Set(ByVal value As Integer?)
        _ProductID = value
        If value IsNot Nothing Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

  End Class

End Namespace
