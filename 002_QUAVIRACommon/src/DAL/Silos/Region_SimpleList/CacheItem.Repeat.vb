' Adds to the Region_SimpleList CacheItem a way to derive a filtered copy of its rows. ApplyLinq
' builds a new item that carries the given ParentRegionID and RegionTypeID together with this
' item's cache metadata. It fills that item with the rows of this MasterData that match each
' argument that is not Nothing.
Namespace DAL.Silos.Region_SimpleList

	Partial Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function ApplyLinq(ParentRegionID As Integer?, RegionTypeID As Integer?) As CacheItem
            Dim tempCacheItem = New CacheItem(Me.ParentRegionID, Me.RegionTypeID)

            tempCacheItem.ParentRegionID = ParentRegionID
            tempCacheItem.RegionTypeID = RegionTypeID

            tempCacheItem.CacheItemID = Me.CacheItemID
            tempCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            tempCacheItem.ExpiryDateTime = Me.ExpiryDateTime
            tempCacheItem.ProcName = Me.ProcName

            tempCacheItem.RootName = Me.RootName
            tempCacheItem.RootDisplayName = Me.RootDisplayName

            tempCacheItem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim linqResults As IEnumerable(Of DataRow)
                Try
                    ' An argument of Nothing accepts every row. For a set argument, a null column
                    ' compares as Nothing and the inner If turns it into False, so that row is
                    ' dropped.
                    linqResults = (From row In Me.MasterData.AsEnumerable
                                   Where
                                   If(ParentRegionID Is Nothing, True, If(row.Field(Of Integer?)(Fields.PARENTREGIONID) = ParentRegionID, False)) AndAlso
                                   If(RegionTypeID Is Nothing, True, If(row.Field(Of Integer?)(Fields.REGIONTYPEID) = RegionTypeID, False))
                                   Select row)
                    linqResults = linqResults.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Region_SimpleList", ex)
                End Try

                ' When nothing matches, a column-only Clone is used, since CopyToDataTable throws
                ' on an empty sequence.
                If linqResults IsNot Nothing AndAlso linqResults.Count > 0 Then
                    tempCacheItem.MasterData = linqResults.CopyToDataTable
                Else
                    tempCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                tempCacheItem.MasterData = Me.MasterData.Copy
            End If

            Return tempCacheItem
        End Function

    End Class

End Namespace
