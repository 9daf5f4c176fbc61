' Carries the ParentRegionID and RegionTypeID arguments of a Region_SimpleList query together with
' its cached rows. SQLParameters turns the two arguments into stored procedure parameters, which
' the API's Get attaches to the command. LinqParameters copies that list, and ApplyLinq checks it
' to decide whether to filter. ApplyLinq returns a new item whose MasterData holds only the rows
' matching the requested IDs, so the cached table is not handed out.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Data

Namespace DAL.Silos.Region_SimpleList
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Class Constructors"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaving an argument as Nothing sends a null parameter and, in a cached item, marks that
    ''' column as unrestricted when the item is reused.
    ''' </summary>
    Public Sub New(ByVal ParentRegionID As Integer?, ByVal RegionTypeID As Integer?)

        Me.ParentRegionID = ParentRegionID
        Me.RegionTypeID = RegionTypeID
    End Sub

#End Region
#Region "Class Properties"

    Public Property ParentRegionID As System.Nullable(Of Integer)
    Public Property RegionTypeID As System.Nullable(Of Integer)

    ''' <summary>
    ''' Builds a new list on each read; both values are sent as Int input parameters, Nothing
    ''' included.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("ParentRegionID", SqlDbType.Int, ParameterDirection.Input, Me.ParentRegionID))
            parameters.Add(ParameterHelper.CreateParameter("RegionTypeID", SqlDbType.Int, ParameterDirection.Input, Me.RegionTypeID))

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

#End Region
#Region "General Methods"

    ''' <summary>
    ''' The copy takes the requested IDs, not this item's, and these drive the row filter. The cache
    ''' ID, expiry, procedure name, root names and IsMaxRows come from this item.
    ''' </summary>
    Public Function ApplyLinq(ByVal ParentRegionID As Integer?, ByVal RegionTypeID As Integer?) As CacheItem

        Dim oNewCacheItem As New CacheItem(Me.ParentRegionID, Me.RegionTypeID)


        oNewCacheItem.ParentRegionID = ParentRegionID
        oNewCacheItem.RegionTypeID = RegionTypeID

        oNewCacheItem.CacheItemID = Me.CacheItemID
        oNewCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        oNewCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        oNewCacheItem.ProcName = Me.ProcName
        oNewCacheItem.RootName = Me.RootName
        oNewCacheItem.RootDisplayName = Me.RootDisplayName
        oNewCacheItem.IsMaxRows = Me.IsMaxRows
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim LinqData As IEnumerable(Of System.Data.DataRow)

            Try
                ' HACK THIS WITH LINQ HERE
                LinqData = MasterData.AsEnumerable().Where(Function(row)
                                                               ' A set ID keeps only rows whose column equals it,
                                                               ' and an ID of Nothing leaves that column unchecked.
                                                               ' Example: ParentRegionID 12 with RegionTypeID
                                                               ' Nothing keeps every row whose PARENTREGIONID is
                                                               ' 12.
                                                               Return(
                                                                    (If(
                                                                    oNewCacheItem.ParentRegionID IsNot Nothing AndAlso oNewCacheItem.ParentRegionID.HasValue = True,
                                                                    row.Field(Of Integer?)(Fields.PARENTREGIONID) = oNewCacheItem.ParentRegionID,
                                                                    True)) _
                                                                    AndAlso (If(oNewCacheItem.RegionTypeID IsNot Nothing AndAlso oNewCacheItem.RegionTypeID.HasValue = True, row.Field(Of Integer?)(Fields.REGIONTYPEID) = oNewCacheItem.RegionTypeID, True))
                                                                   )
                                                           End Function).Select(Function(row) row)
                ' ToList runs the query inside the Try, so errors from Field, such as a missing
                ' column, are wrapped with the silo name.
                LinqData = LinqData.ToList()
                ' end of hack
            Catch ex As System.Exception
                Throw New System.Exception("Linq filtering exception for Region_SimpleList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone supplies
            ' the columns alone.
            If LinqData IsNot Nothing AndAlso LinqData.Count > 0 Then
                oNewCacheItem.MasterData = LinqData.CopyToDataTable()
            Else
                oNewCacheItem.MasterData = MasterData.Clone()
            End If

        Else
            ' Copy duplicates schema and rows, keeping them apart from the cached table.
            oNewCacheItem.MasterData = MasterData.Copy()
        End If
        Return oNewCacheItem
    End Function
#End Region

End Class
End Namespace
