' Holds a cached table of credit-type rows and produces filtered copies of it, keyed by a single
' IsActive flag. CacheItem carries the flag, turns it into a stored-procedure parameter, and
' through ApplyLinq returns a new item that keeps this item's cache metadata but holds only the
' matching rows. Fields supplies the column names that the row filter reads.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.CreditType_SalesOrderAction

''' <summary>
''' Adds IsActive to the framework cache item as this class's only filter value; it is sent to SQL
''' as a parameter and is also applied to rows in memory.
''' </summary>
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property IsActive As Boolean

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list is built on every read, so a change to IsActive shows up in the next
            ' list.
            Dim list As New List(Of SqlParameter)
            list.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
            Return list
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim list As New List(Of SqlParameter)
            ' This list always holds exactly the one IsActive parameter, so ApplyLinq's Count > 0
            ' test always takes the filtering branch.
            list.AddRange(Me.SQLParameters)
            Return list
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean)
        Me.IsActive = IsActive
    End Sub


    ''' <summary>
    ''' Leaves this item's MasterData unchanged and gives the result its own table. For example,
    ''' ApplyLinq(True) on a table with three rows, one of them active, returns a new item whose
    ''' table holds that one row.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
        Dim o As New CacheItem(Me.IsActive)
        o.IsActive = IsActive
        o.CacheItemID = Me.CacheItemID
        o.CacheExpiryMins = Me.CacheExpiryMins
        o.ExpiryDateTime = Me.ExpiryDateTime
        o.ProcName = Me.ProcName
        o.RootName = Me.RootName
        o.RootDisplayName = Me.RootDisplayName
        o.IsMaxRows = Me.IsMaxRows
        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim innerJoin As IEnumerable(Of DataRow)
            Try
                innerJoin = Me.MasterData.AsEnumerable().Where(Function(row As DataRow)
                                                                   ' False keeps every row; True keeps only rows whose
                                                                   ' ISACTIVE is True. ToList below runs the query
                                                                   ' inside the Try.
                                                                   Return (Not o.IsActive OrElse (o.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                                                               End Function).Select(Function(row As DataRow)
                                                                                        Return row
                                                                                    End Function)
                innerJoin = innerJoin.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for CreditType_SalesOrderAction", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row matches (such as True
            ' with every row inactive) Clone gives an empty table with the same columns instead.
            If Not innerJoin Is Nothing AndAlso innerJoin.Count > 0 Then
                o.MasterData = innerJoin.CopyToDataTable
            Else
                o.MasterData = Me.MasterData.Clone
            End If
        Else
            o.MasterData = Me.MasterData.Copy
        End If
        Return o
    End Function

End Class

End Namespace

Namespace DAL.Silos.CreditType_SalesOrderAction

''' <summary>
''' Column names for DataRow lookups. They are Public String fields rather than constants, so any
''' code can reassign them.
''' </summary>
Public Module Fields

    Public CREDITTYPEID As String = "CREDITTYPEID"
    Public CREDITTYPENAME As String = "CREDITTYPENAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTSTOCKRELATED As String = "ISNOTSTOCKRELATED"
    Public ISDELIVERY As String = "ISDELIVERY"
    Public ISPRICECORRECTION As String = "ISPRICECORRECTION"
    Public ISRELATEDORDERLINEREQ As String = "ISRELATEDORDERLINEREQ"

End Module

End Namespace
