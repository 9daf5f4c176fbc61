' Shared builders for report header and footer properties. Each builder loads its own cached data
' and throws a CacheItemException unless the load succeeds with exactly one row. LocationHeader
' fills the header from a location's address and contact text, and StandardFooter takes its text
' from config and its run time from the cached system date-time. In both builders, the optional
' flag swaps the logo or the footer text.
Imports QUAVIRA.Common.DAL
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.REPORTSV
Imports QUAVIRA.Common.Helpers

Namespace Reports
Module CustomCommon

#Region "METHODS"

    'METHODS
    Friend Function LocationHeader(titleText As String,
                                   locationID As Integer?,
                                   Optional isWWAgency As Boolean = False) As HeaderProperties
        'Get Data from Cache
        Dim _
            locationCacheItem As Framework.CacheItem =
                    QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location.Get(locationID:=locationID)
        ' These checks run before Rows(0) is read, so a location lookup that yields no rows or
        ' several rows throws here rather than as an index error.
        If Not locationCacheItem.Success Then Throw New Structures.CacheItemException(locationCacheItem)
        If Not locationCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(locationCacheItem, True)

        'Build Header
        Dim headerLogo = If(isWWAgency, RENNONOR.AdditionalReportImage, RENNONOR.ReportImage)

        'Single location report variables
        Dim _
            header As New HeaderProperties With {.Logo = headerLogo,
                                                 .TitleText = titleText,
                                                 .TitleFontSize = 13,
                                                 .LeftText = locationCacheItem.Data.Rows(0) _
                                                     .Field(Of String)(Silos.Location.Fields.ADDRESSTEXT),
                                                 .LeftFontSize = 9,
                                                 .LeftColumnWidth = 225,
                                                 .RightText = locationCacheItem.Data.Rows(0) _
                                                        .Field(Of String)(Silos.Location.Fields.CONTACTTEXT),
                                                 .RightFontSize = 9,
                                                 .HideSeparatorLine = False,
                                                 .LogoScaleFactor = 0.11D}

        ' The fixed widths, font sizes and the 0.11 logo scale apply to every caller, because only
        ' the title, the location and the flag vary.
        Return header

    End Function

    ''' <summary>
    ''' Both config and the system date-time must each resolve to one row before any of their fields
    ''' are read.
    ''' </summary>
    Public Function StandardFooter(Optional isWWAgency As Boolean = False) As FooterProperties

        'Get Data from Cache
        Dim _
            configCacheItem As Framework.CacheItem = RENNONOR.DataLayer.Config.Get()
        If Not configCacheItem.Success Then Throw New Structures.CacheItemException(configCacheItem)
        If Not configCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(configCacheItem, True)

        Dim _
            sysDateTimeCacheItem As Framework.CacheItem = RENNONOR.DataLayer.SysDateTime.Get()
        ' RunDateTime comes from the cached system date-time row rather than the local clock, and
        ' Field(Of DateTime) throws if that value is DBNull.
        If Not sysDateTimeCacheItem.Success Then Throw New Structures.CacheItemException(sysDateTimeCacheItem)
        If Not sysDateTimeCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(sysDateTimeCacheItem, True)

        'Build Footer
        Dim _
            footerText As String =
                    If(isWWAgency, configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.WWAGENCYCOMPANYFOOTERTEXT),
                       configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.COMPANYFOOTERTEXT))

        ' The footer text may be Nothing when the chosen config field is null, because Field(Of
        ' String) returns Nothing for DBNull.
        Dim footer As New FooterProperties With
                         {
                             .RunDateTime = sysDateTimeCacheItem.Data.Rows(0).Field(Of DateTime)(Silos.SysDateTime.Fields.
                                                                                                     SYSDATETIME),
                             .FooterText = footerText
                         }

        Return footer

    End Function

#End Region

End Module
End Namespace
