' Holds the filter arguments and cached rows for a direct debit client list, and derives narrower
' copies of it in memory. The seven filter properties feed two consumers. SQLParameters turns them
' into query parameters. ApplyLinq returns a new item whose MasterData keeps only the rows
' matching the boolean flags it is given. The Fields module names the result columns that the
' filter reads.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Client_DirectDebitList

Public Class CacheItem
    Inherits Framework.CacheItem

    Property DateFrom As Date?
    Property DateTo As Date?
    Property DirectDebitScheduleTypeID As Integer?
    Property IsNotCredit As Boolean
    Property IsNotZero As Boolean
    Property IsNotWWAgency As Boolean
    Property IsWWAgency As Boolean

    ''' <summary>
    ''' Builds a new list on each read, with one input parameter per filter property, in the order
    ''' the properties are declared.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim list = New List(Of SqlParameter)
            list.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
            list.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
            list.Add(ParameterHelper.CreateParameter("DirectDebitScheduleTypeID", SqlDbType.Int, ParameterDirection.Input, DirectDebitScheduleTypeID))
            list.Add(ParameterHelper.CreateParameter("IsNotCredit", SqlDbType.Bit, ParameterDirection.Input, IsNotCredit))
            list.Add(ParameterHelper.CreateParameter("IsNotZero", SqlDbType.Bit, ParameterDirection.Input, IsNotZero))
            list.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsNotWWAgency))
            list.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))
            Return list
        End Get
    End Property

    ''' <summary>
    ''' Holds the same seven parameters in a separate list. ApplyLinq checks its count before
    ''' filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim list = New List(Of SqlParameter)
            list.AddRange(Me.SQLParameters)
            Return list
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(DateFrom As Date?, DateTo As Date?, DirectDebitScheduleTypeID As Integer?, IsNotCredit As Boolean, IsNotZero As Boolean, IsNotWWAgency As Boolean, IsWWAgency As Boolean)
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.DirectDebitScheduleTypeID = DirectDebitScheduleTypeID
        Me.IsNotCredit = IsNotCredit
        Me.IsNotZero = IsNotZero
        Me.IsNotWWAgency = IsNotWWAgency
        Me.IsWWAgency = IsWWAgency
    End Sub

    ''' <summary>
    ''' Returns a new item that keeps this item's dates, schedule type and cache metadata but uses
    ''' the given flags, with MasterData narrowed to the matching rows. This item's own MasterData
    ''' is only read, and the result gets a different table.
    ''' </summary>
    Public Function ApplyLinq(
        IsNotCredit As Boolean,
        IsNotZero As Boolean,
        IsNotWWAgency As Boolean,
        IsWWAgency As Boolean) As CacheItem

        Dim cacheItem = New CacheItem(
            DateFrom,
            DateTo,
            DirectDebitScheduleTypeID,
            Me.IsNotCredit,
            Me.IsNotZero,
            Me.IsNotWWAgency,
            Me.IsWWAgency
            )

        ' The constructor copied this item's flags, so they are overwritten here to make the
        ' filter below use the caller's values.
        cacheItem.IsNotCredit = IsNotCredit
        cacheItem.IsNotZero = IsNotZero
        cacheItem.IsNotWWAgency = IsNotWWAgency
        cacheItem.IsWWAgency = IsWWAgency

        cacheItem.CacheItemID = Me.CacheItemID
        cacheItem.CacheExpiryMins = Me.CacheExpiryMins
        cacheItem.ExpiryDateTime = Me.ExpiryDateTime
        cacheItem.ProcName = Me.ProcName
        cacheItem.RootName = Me.RootName
        cacheItem.RootDisplayName = Me.RootDisplayName
        cacheItem.IsMaxRows = Me.IsMaxRows

        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim filteredData As IEnumerable(Of DataRow)

            Try
                ' A True flag keeps only rows whose matching column is True, while a False flag
                ' ignores that column. For example, IsNotCredit True with the other three False
                ' keeps only rows whose ISNOTCREDIT is True, whatever their other columns hold.
                filteredData = From row In Me.MasterData
                               Where (Not cacheItem.IsNotCredit OrElse (cacheItem.IsNotCredit AndAlso row.Field(Of Boolean)(Fields.ISNOTCREDIT))) _
                               AndAlso (Not cacheItem.IsNotZero OrElse (cacheItem.IsNotZero AndAlso row.Field(Of Boolean)(Fields.ISNOTZERO))) _
                               AndAlso (Not cacheItem.IsNotWWAgency OrElse (cacheItem.IsNotWWAgency AndAlso row.Field(Of Boolean)(Fields.ISNOTWWAGENCY))) _
                               AndAlso (Not cacheItem.IsWWAgency OrElse (cacheItem.IsWWAgency AndAlso row.Field(Of Boolean)(Fields.ISWWAGENCY)))
                               Select row
                ' The query is deferred, so rows are actually read here. Doing it inside Try means
                ' a failing row, such as a DBNull in a flag column read through Field(Of Boolean),
                ' surfaces as the wrapped exception below.
                filteredData = filteredData.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Client_DirectDebitList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches the item gets a
            ' Clone instead: the same columns with no rows.
            If Not filteredData Is Nothing AndAlso filteredData.Count > 0 Then
                cacheItem.MasterData = filteredData.CopyToDataTable
            Else
                cacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy gives a separate table with the same schema and every row.
            cacheItem.MasterData = Me.MasterData.Copy
        End If

        Return cacheItem
    End Function

End Class

''' <summary>
''' Result column names as strings. ApplyLinq reads ISNOTCREDIT, ISNOTZERO, ISNOTWWAGENCY and
''' ISWWAGENCY by these names, so each must match a column in MasterData.
''' </summary>
Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public DIRECTDEBITSCHEDULETYPEID As String = "DIRECTDEBITSCHEDULETYPEID"
    Public DIRECTDEBITSCHEDULETYPENAME As String = "DIRECTDEBITSCHEDULETYPENAME"
    Public HASUNALLOCATEDRECEIPT As String = "HASUNALLOCATEDRECEIPT"
    Public ISNOTCREDIT As String = "ISNOTCREDIT"
    Public ISNOTZERO As String = "ISNOTZERO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public UNALLOCATEDSALESORDERAMT As String = "UNALLOCATEDSALESORDERAMT"
    Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
    Public ISWWAGENCY As String = "ISWWAGENCY"

End Module

End Namespace
