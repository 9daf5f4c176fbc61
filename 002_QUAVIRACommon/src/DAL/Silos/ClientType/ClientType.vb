Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientType

''' <summary>
''' Cached client-type rows. ClientTypeID is optional, and Nothing means all client types.
''' </summary>
Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Construction "
    Public Sub New()
        'nothing to do
    End Sub
    Public Sub New(ByVal ClientTypeID As Integer?)
        Me.ClientTypeID = ClientTypeID
    End Sub
#End Region

#Region " Fields "
    Public Property ClientTypeID As Integer?
#End Region

#Region " Parameters "
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ClientTypeID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Built fresh on each read from SQLParameters, so it always holds the one ClientTypeID
    ''' parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
#End Region

#Region " Ling T-SQL Filter "
    ''' <summary>
    ''' Returns a new item and leaves this one and its MasterData unchanged. The argument, not the
    ''' stored ClientTypeID, decides the filter.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientTypeID As Integer?) As CacheItem
        Dim _CacheItem As CacheItem = New CacheItem(Me.ClientTypeID)

        _cacheItem.ClientTypeID = ClientTypeID
        ' Copies the cache settings so the narrowed item keeps the same ID, expiry and procedure
        ' details.
        _cacheItem.CacheItemID = Me.CacheItemID
        _cacheItem.CacheExpiryMins = Me.CacheExpiryMins
        _CacheItem.ExpiryDateTime = Me.ExpiryDateTime
        _CacheItem.ProcName = Me.ProcName
        _CacheItem.RootName = Me.RootName
        _CacheItem.RootDisplayName = Me.RootDisplayName
        _cacheItem.IsMaxRows = Me.IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow)
            Try
                ' ToList runs the query inside the Try. A row whose CLIENTTYPEID is null compares
                ' as Nothing, which Where treats as False, so such rows drop out whenever a
                ' filter is given.
                results = From row In Me.MasterData
                Where (_cacheItem.ClientTypeID Is Nothing OrElse (_cacheItem.ClientTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTTYPEID) = _cacheItem.ClientTypeID))
                Select row
                results = results.ToList()
            Catch ex As Exception
                'an exception in LINQ filtering would mean a compile error.  However, the LINQ parameters are dynamically generate
                'as such it is necessary to catch any exception and rethrow as a more meaningful message before passing back up the
                'call stack, otherwise the error information is all but inpenetrable.
                Throw New Exception("Linq filtering exception for ClientType", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence. So when nothing matches, for example ID
            ' 7 with no rows of type 7, Clone returns the same columns with no rows.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                _CacheItem.MasterData = results.CopyToDataTable
            Else
                _CacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy gives a separate table, so changes to the result leave the cached MasterData as
            ' it was.
            _CacheItem.MasterData = Me.MasterData.Copy
        End If

        Return _CacheItem
    End Function
#End Region

End Class

''' <summary>
''' Column names used in row lookups. They must match the columns the stored procedure returns.
''' </summary>
Public Module Fields
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public DEPARTMENTCODE As String = "DEPARTMENTCODE"
    Public MARGINFLOORPERCENT As String = "MARGINFLOORPERCENT"
    Public NOMINALCODE As String = "NOMINALCODE"
    Public PARENTCLIENTTYPEID As String = "PARENTCLIENTTYPEID"
    Public PARENTCLIENTTYPENAME As String = "PARENTCLIENTTYPENAME"
    Public PROMOTIONTEXT As String = "PROMOTIONTEXT"
    Public MARGININCLDELIVERYFLOORPERCENT As String = "MARGININCLDELIVERYFLOORPERCENT"
End Module
End Namespace
