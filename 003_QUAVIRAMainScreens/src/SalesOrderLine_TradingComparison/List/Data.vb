' Tracks whether the cached data behind a trading comparison list screen can still be used.
' Grid_DATA holds one cache entry for the grid, and FILTER_PANEL_DATA holds one entry per filter
' combo box. Each module's IsValid checks that an entry is set, still exists in its data-layer
' cache and has not reached its expiry time. When an entry fails, IsValid clears it so that later
' calls see Nothing. Both modules keep module-level state, so every caller in the project reads
' and resets the same entries.
#Region " Usings "

Imports System.Data.SqlClient
Imports System.Reflection
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Attributes
Imports CloudStreet.Reporting.Configuration
Imports CloudStreet.WinForms.ComponentModel
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Business.MasterSlaveSynchronization
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.Framework
Imports QUAVIRA.Common.Interfaces.Controls
Imports QUAVIRA.Common.Services
Imports QUAVIRA.Main

#End Region

#Region " Namespace "

Namespace SalesOrderLine_TradingComparison.List

#Region " Functions "

    Friend Module Grid_DATA

#Region " Properties "

        ''' <summary>
        ''' Stays Nothing until a caller stores an entry, and IsValid sets it back to Nothing once
        ''' the entry is gone or expired.
        ''' </summary>
        Public Property CacheItem As CacheItem

#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns True only when an entry is set, its ID is still known to the trading comparison
        ''' data-layer cache, and its ExpiryDateTime is later than the current time.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If
            ' The test uses <=, so an expiry equal to the current time already counts as expired.
            ' For example, an expiry of 10:00:00 checked at exactly 10:00:00 fails.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' With the stale entry dropped, the next call returns False at the Nothing check
                ' without asking the data layer again.
                CacheItem = Nothing
                Return False
            End If
            Return True

        End Function

#End Region

    End Module

#End Region

#Region " Sub-Routines "

    Friend Module FILTER_PANEL_DATA

#Region " Constants "

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each entry belongs to one filter combo box and to the data-layer list that IsValid
        ''' checks it against.
        ''' </summary>
        Public Property ClientTypeID_CACHEITEM As CacheItem

        Public Property AccountManagerUID_CACHEITEM As CacheItem
        Public Property FilterSaleLocationID_CACHEITEM As CacheItem

        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductCategoryID_CACHEITEM As CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As CacheItem
        Public Property ProductTagID_CACHEITEM As CacheItem
        Public Property ProducerID_CACHEITEM As CacheItem

#End Region

#Region " Methods "


        ''' <summary>
        ''' Checks the entries in a fixed order and returns False at the first one that is missing
        ''' or stale. Entries after that one are neither checked nor cleared on that call.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            ' A combo box whose CurrentPermissionType is anything other than Edit is skipped, so
            ' its entry may be Nothing without failing the check.
            If fields.ClientTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If ClientTypeID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) OrElse ClientTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Only the failing entry is reset, and entries that already passed keep their
                    ' values.
                    ClientTypeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If AccountManagerUID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) OrElse AccountManagerUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AccountManagerUID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.FilterSaleLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If FilterSaleLocationID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_CompositeList.CacheExists(FilterSaleLocationID_CACHEITEM.CacheItemID) OrElse FilterSaleLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FilterSaleLocationID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) OrElse ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If ProductCategoryID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) OrElse ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductCategoryID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If ProductSubCategoryID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) OrElse ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductSubCategoryID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If ProductTagID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) OrElse ProductTagID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTagID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                If ProducerID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) OrElse ProducerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProducerID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            ' Reached when the entry of every editable filter is present and unexpired, and also
            ' when no filter is editable at all.
            Return True

        End Function

#End Region

    End Module

#End Region

#Region " Classes "

    ''' <summary>
    ''' Carries two flags through ISpawnParameters, and both start False until a caller sets them.
    ''' </summary>
    Public Class SpawnParameters

        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

#End Region

End Namespace

#End Region
