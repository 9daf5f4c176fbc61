Option Explicit On
Option Infer Off
Option Strict On

Imports Core = CloudStreet.WinForms.Controls

Imports EF = QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SalesOrderCreditLine.Editor
  
  ''' <summary>
  ''' Module state is shared across the process, so every instance of this editor reads and clears
  ''' the same cache entries.
  ''' </summary>
  Friend Module SCREENDATA

    Public Property CacheItem As EF.CacheItem = Nothing
    Public Property CreditTypeIDComboBox_CACHEITEM As EF.CacheItem = Nothing

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      ' Or evaluates both sides, so CacheExists is always queried. A missing or expired entry is
      ' dropped, so later calls fail at the Nothing check without another lookup.
      If Not DataLayer.SalesOrderCreditLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      '''Set Cache Check For Lookup Item CreditTypeIDComboBox
      If CreditTypeIDComboBox_CACHEITEM IsNot Nothing Then
        ' The lookup cache is optional. When it is stale, only it is cleared and CacheItem is
        ' kept, but the whole check still reports False.
        If Not DataLayer.CreditType_SalesOrderAction.CacheExists(CreditTypeIDComboBox_CACHEITEM.CacheItemID) Or CreditTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          CreditTypeIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function
  End Module

  ''' <summary>
  ''' Represents a SearchCriteria that can be used to 'Spawn' the screen
  ''' </summary>
  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
      HasSpawnCallValue = False
      HasVisibleFilterSpawnCallValue = False
      _SalesOrderCreditLineID = Nothing
      _SalesOrderID = Nothing
    End Sub
    ''' <summary>
    ''' Indicates if the Spawn Parameters was set with values.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Sets if the Screen state to open in the first place, basically whether the Filter Toolbar would be visible or not
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Properties"

    Private _SalesOrderCreditLineID As Nullable(Of Integer) = Nothing
    Private _SalesOrderID As Nullable(Of Integer) = Nothing

    Public Property SalesOrderCreditLineID As Nullable(Of Integer)
      Get
        Return _SalesOrderCreditLineID
      End Get
      Set(value As Nullable(Of Integer))
        _SalesOrderCreditLineID = value
        ' Assigning Nothing never resets the flag. Once either ID has held a value,
        ' HasSpawnCallValue stays True.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    Public Property SalesOrderID As Nullable(Of Integer)
      Get
        Return _SalesOrderID
      End Get
      Set(value As Nullable(Of Integer))
        _SalesOrderID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

#End Region

  End Class

End Namespace
