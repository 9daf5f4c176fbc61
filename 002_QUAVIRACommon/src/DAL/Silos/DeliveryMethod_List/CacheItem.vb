' Holds a cached delivery-method list with its single IsActive filter and turns that filter into
' the SQL parameter sent to the stored procedure. ApplyLinq makes a new item that carries over
' this item's cache metadata, then filters the cached MasterData rows in memory by the ISACTIVE
' column. The Fields module supplies the column names used for filtering.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryMethod_List
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem


#Region "Properties"
    ''' <summary>
    ''' Corresponds to the parameter in the stored procedure with name IsActive.
    ''' </summary>
    Public Property IsActive As Boolean
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
        Return parameters
      End Get
    End Property
    ''' <summary>
    ''' This list always holds exactly the one IsActive parameter, so ApplyLinq always takes its
    ''' filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(Me.SQLParameters)
        Return parameters
      End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal IsActive As Boolean)
      Me.IsActive = IsActive
    End Sub
#End Region


#Region "ApplyLinq"
    Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
      Dim cfg As New CacheItem(Me.IsActive)

      cfg.IsActive = IsActive

      cfg.CacheItemID = Me.CacheItemID
      cfg.CacheExpiryMins = Me.CacheExpiryMins
      cfg.ExpiryDateTime = Me.ExpiryDateTime
      cfg.ProcName = Me.ProcName
      cfg.RootName = Me.RootName
      cfg.RootDisplayName = Me.RootDisplayName
      cfg.IsMaxRows = Me.IsMaxRows

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim results As IEnumerable(Of DataRow)
        Try
          ' False keeps every row, and True keeps only rows whose ISACTIVE is true: of 5 rows with
          ' 3 active, True gives 3 and False gives 5. A DBNull in ISACTIVE throws here.
          results = From row In Me.MasterData Where _
             (Not cfg.IsActive OrElse (cfg.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
             Select row
          ' ToList runs the query inside the Try, so row errors are wrapped by the message below.
          results = results.ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for DeliveryMethod_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no matches gives an empty table with the
        ' same columns.
        If results IsNot Nothing AndAlso results.Count > 0 Then
          cfg.MasterData = results.CopyToDataTable
        Else
          cfg.MasterData = Me.MasterData.Clone
        End If

      Else
        cfg.MasterData = Me.MasterData.Copy
      End If

      Return cfg
    End Function
#End Region
  End Class

  Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public DELIVERYMETHODID As String = "DELIVERYMETHODID"
    Public DELIVERYMETHODNAME As String = "DELIVERYMETHODNAME"
    Public DELIVERYCOSTTYPENAME As String = "DELIVERYCOSTTYPENAME"
  End Module
End Namespace
