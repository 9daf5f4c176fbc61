' Holds the search arguments for one Region query along with the rows returned for them, and
' derives filtered copies of those rows. The seven properties feed SQLParameters, and
' LinqParameters copies that list, so both hold the same seven entries in the same order.
' ApplyLinq copies this item's arguments and cache metadata into a new item and replaces the six
' ID arguments with the ones given. It then fills the new item's MasterData from this item's
' MasterData, keeping only rows whose region ID columns equal every given ID that is not Nothing.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Region

Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " cacheitem Properties "

    Public Property DBSearchText As String
    Public Property ParentRegionID As Integer?
    Public Property RegionID As Integer?
    Public Property ContinentRegionID As Integer?
    Public Property CountryRegionID As Integer?
    Public Property RegionRegionID As Integer?
    Public Property SubRegionRegionID As Integer?

    ''' <summary>
    ''' Builds a new list on each read. DBSearchText is sent as VarChar and each ID as Int, and an
    ''' ID of Nothing is passed to ParameterHelper.CreateParameter as it stands.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            parameters.Add(ParameterHelper.CreateParameter("ParentRegionID", SqlDbType.Int, ParameterDirection.Input, ParentRegionID))
            parameters.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))
            parameters.Add(ParameterHelper.CreateParameter("ContinentRegionID", SqlDbType.Int, ParameterDirection.Input, ContinentRegionID))
            parameters.Add(ParameterHelper.CreateParameter("CountryRegionID", SqlDbType.Int, ParameterDirection.Input, CountryRegionID))
            parameters.Add(ParameterHelper.CreateParameter("RegionRegionID", SqlDbType.Int, ParameterDirection.Input, RegionRegionID))
            parameters.Add(ParameterHelper.CreateParameter("SubRegionRegionID", SqlDbType.Int, ParameterDirection.Input, SubRegionRegionID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Holds the same entries as SQLParameters but in a separate list, so changing this list does
    ''' not affect the next SQLParameters result.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets every search argument in one call; ApplyLinq uses it to seed a copy from this item.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String,
                   ByVal ParentRegionID As Integer?,
                   ByVal RegionID As Integer?,
                   ByVal ContinentRegionID As Integer?,
                   ByVal CountryRegionID As Integer?,
                   ByVal RegionRegionID As Integer?,
                   ByVal SubRegionRegionID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.ParentRegionID = ParentRegionID
        Me.RegionID = RegionID
        Me.ContinentRegionID = ContinentRegionID
        Me.CountryRegionID = CountryRegionID
        Me.RegionRegionID = RegionRegionID
        Me.SubRegionRegionID = SubRegionRegionID
    End Sub

#End Region

#Region " ApplyLinq "

    ''' <summary>
    ''' Returns a new item instead of changing this one, so the cached MasterData is not handed to
    ''' the caller. DBSearchText is kept from this item and plays no part in the row filter.
    ''' </summary>
    Public Function ApplyLinq(ByVal ParentRegionID As Integer?,
                              ByVal RegionID As Integer?,
                              ByVal ContinentRegionID As Integer?,
                              ByVal CountryRegionID As Integer?,
                              ByVal RegionRegionID As Integer?,
                              ByVal SubRegionRegionID As Integer?) As CacheItem
        Dim cacheItem = New CacheItem(Me.DBSearchText,
                                      Me.ParentRegionID,
                                      Me.RegionID,
                                      Me.ContinentRegionID,
                                      Me.CountryRegionID,
                                      Me.RegionRegionID,
                                      Me.SubRegionRegionID)

        cacheItem.ParentRegionID = ParentRegionID
        cacheItem.RegionID = RegionID
        cacheItem.ContinentRegionID = ContinentRegionID
        cacheItem.CountryRegionID = CountryRegionID
        cacheItem.RegionRegionID = RegionRegionID
        cacheItem.SubRegionRegionID = SubRegionRegionID

        ' Cache identity, expiry and the row-limit flag travel with the copy, so the caller can
        ' still tell which cached entry its rows came from.
        cacheItem.CacheItemID = CacheItemID
        cacheItem.CacheExpiryMins = CacheExpiryMins
        cacheItem.ExpiryDateTime = ExpiryDateTime
        cacheItem.ProcName = ProcName
        cacheItem.RootName = RootName
        cacheItem.RootDisplayName = RootDisplayName
        cacheItem.IsMaxRows = IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim linqResults As IEnumerable(Of DataRow)
        Try
        ' An argument of Nothing accepts every row. For a set argument, comparing two Integer?
        ' values gives Nothing when the column is null, and the inner If turns that into False, so
        ' such a row is dropped. Example: CountryRegionID 7 keeps rows whose COUNTRYREGIONID is 7
        ' and drops rows where it is 3 or null.
        linqResults = (From row In Me.MasterData.AsEnumerable
                            Where If(ParentRegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.PARENTREGIONID) = ParentRegionID, False)) _
        AndAlso If(RegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.REGIONID) = RegionID, False)) _
        AndAlso If(ContinentRegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.CONTINENTREGIONID) = ContinentRegionID, False)) _
        AndAlso If(CountryRegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.COUNTRYREGIONID) = CountryRegionID, False)) _
        AndAlso If(RegionRegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.REGIONREGIONID) = RegionRegionID, False)) _
        AndAlso If(SubRegionRegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.SUBREGIONREGIONID) = SubRegionRegionID, False))
                               Select row)
        ' ToList runs the query here, inside the Try, so a missing column or a wrongly typed value
        ' raises the wrapped exception below rather than failing later.
        linqResults = linqResults.ToList()
            Catch ex As Exception
            Throw New Exception("Linq filtering exception for Region", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches the code uses
        ' Clone, which gives the same columns with no rows.
        If linqResults IsNot Nothing AndAlso linqResults.Count > 0 Then
            cacheItem.MasterData = linqResults.CopyToDataTable
        Else
            cacheItem.MasterData = Me.MasterData.Clone
        End If
    Else
        ' Copy duplicates both schema and rows, keeping the result separate from the cached table.
        cacheItem.MasterData = Me.MasterData.Copy
    End If

        Return cacheItem
    End Function

#End Region

End Class

End Namespace
