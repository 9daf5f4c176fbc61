Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DirectDebitScheduleType
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    'Parameters
    Public Property IsDirectDebit As Boolean
    Public Property IsNotComposite As Boolean

    ''' <summary>
    ''' Builds a new list on every read, so callers can change the returned list without touching
    ''' this item. Both flags are sent even when False.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("IsDirectDebit", SqlDbType.Bit, ParameterDirection.Input, IsDirectDebit))
        parameters.Add(ParameterHelper.CreateParameter("IsNotComposite", SqlDbType.Bit, ParameterDirection.Input, IsNotComposite))
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Always holds the two flag parameters, so the filtering branch in ApplyLinq always runs.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(IsDirectDebit As Boolean, IsNotComposite As Boolean)
      MyBase.New()
      Me.IsDirectDebit = IsDirectDebit
      Me.IsNotComposite = IsNotComposite
    End Sub

    ''' <summary>
    ''' Returns a new item and leaves this item's MasterData unchanged, so the cached full set can
    ''' serve later filters. The flags copied from Me are overwritten at once by the requested ones.
    ''' </summary>
    Public Function ApplyLinq(IsDirectDebit As Boolean, IsNotComposite As Boolean) As CacheItem
      'Recreate the object from the prior CacheItem
      Dim tmp As New CacheItem(Me.IsDirectDebit, Me.IsNotComposite)
      'a) Updated the parameter fields & parameters
      tmp.IsDirectDebit = IsDirectDebit
      tmp.IsNotComposite = IsNotComposite
      'b) Transfer across the new cacheitem details
      tmp.CacheItemID = Me.CacheItemID
      tmp.CacheExpiryMins = Me.CacheExpiryMins
      tmp.ExpiryDateTime = Me.ExpiryDateTime
      tmp.ProcName = Me.ProcName
      tmp.RootName = Me.RootName
      tmp.RootDisplayName = Me.RootDisplayName
      tmp.IsMaxRows = Me.IsMaxRows
      'c) Apply linq
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, so an empty match falls back to Clone
        ' below, which keeps the columns but no rows.
        Dim linqResult As IEnumerable(Of DataRow)
        Try
          ' A True flag keeps only rows whose column of that name is True, and a False flag keeps
          ' every row. For example, IsDirectDebit True with IsNotComposite False returns all
          ' direct-debit rows, composite or not.
          linqResult = From row In MasterData
                       Where (Not tmp.IsDirectDebit OrElse tmp.IsDirectDebit AndAlso row.Field(Of Boolean)(Fields.ISDIRECTDEBIT)) AndAlso
                             (Not tmp.IsNotComposite OrElse tmp.IsNotComposite AndAlso row.Field(Of Boolean)(Fields.ISNOTCOMPOSITE))
                       Select row
          linqResult = linqResult.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for DirectDebitScheduleType", ex)
        End Try
        'If Not Linq results are nothing
        If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
          'And there has been some results then set result into cacheitem
          tmp.MasterData = linqResult.CopyToDataTable
        Else
          'No results for this filter so result tmp set masterdata to empty table 
          'but maintain exact structure including column headings
          tmp.MasterData = MasterData.Clone
        End If
      Else
        'There is no Linq to process
        tmp.MasterData = MasterData.Copy
      End If
      'e) Return extracted cache
      Return tmp
    End Function
  End Class

  ''' <summary>
  ''' These names must match the columns the data carries, because the filter reads ISDIRECTDEBIT
  ''' and ISNOTCOMPOSITE by name.
  ''' </summary>
  Public Module Fields
    Public DIRECTDEBITSCHEDULETYPEID As String = "DIRECTDEBITSCHEDULETYPEID"
    Public DIRECTDEBITSCHEDULETYPENAME As String = "DIRECTDEBITSCHEDULETYPENAME"
    Public ISDIRECTDEBIT As String = "ISDIRECTDEBIT"
    Public ISNOTCOMPOSITE As String = "ISNOTCOMPOSITE"
  End Module
End Namespace
