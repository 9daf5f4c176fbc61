' Builds an A4 portrait tasting-notes report for one sales order, in a plain or gift form. The
' constructor loads the order header, the tasting-note rows and the config row. It throws
' CacheItemException if any load fails, or if the header or config is not a single row.
' GenerateReport then binds a fresh report to the header data and adds the header and footer, the
' delivery address, the gift message, the notes grid and the promotion text. The gift message is
' added only when isGift is set, and the same flag picks which note text fills the grid.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Sections
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Reports.SalesOrder_TastingNotes.Custom

    Public Class Report
        Implements IReport

        Private _report As CloudStreetReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _salesOrderCacheItem As CacheItem
        Private ReadOnly _salesOrder_TastingNotesCacheItem As CacheItem
        ''' <summary>
        ''' This flag is fixed at construction. It controls both whether the gift message appears
        ''' and which note field the grid shows.
        ''' </summary>
        Private ReadOnly _isGift As Boolean
        Private ReadOnly _isWWAgencySaleLocation As Boolean

        Public Sub New(salesOrderID As Integer, Optional isGift As Boolean = False)
            _isGift = isGift
            _salesOrderCacheItem = DataLayer.SalesOrder_Report.Get(salesOrderID)
            If Not _salesOrderCacheItem.Success Then
                Throw New CacheItemException(_salesOrderCacheItem, False)
            End If
            If Not _salesOrderCacheItem.IsSingleRow Then
                Throw New CacheItemException(_salesOrderCacheItem, True)
            End If

            ' Only success is checked. An empty result gives a grid with no note lines.
            _salesOrder_TastingNotesCacheItem = DataLayer.SalesOrder_TastingNotes.Get(salesOrderID)
            If Not _salesOrder_TastingNotesCacheItem.Success Then
                Throw New CacheItemException(_salesOrder_TastingNotesCacheItem, False)
            End If

            ' It is safe to read row 0 here because of the single-row check above.
            _isWWAgencySaleLocation = _salesOrderCacheItem.Data.Rows(0).Field(Of Boolean)(SalesOrder_Report.Fields.ISWWAGENCYSALELOCATION)

            Dim configCacheItem As CacheItem = DataLayer.Config.Get
            If Not configCacheItem.Success Then
                Throw New CacheItemException(configCacheItem, False)
            End If
            If Not configCacheItem.IsSingleRow Then
                Throw New CacheItemException(configCacheItem, True)
            End If
            ' The title comes from the config row, so every order gets the same title. Only the
            ' file name carries the order number.
            _reportTitle = configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.REPORTTITLE)

            ' The property starts as Nothing, and VB string concatenation treats Nothing as empty.
            ' So order number text X gives "TastingNotes_X".
            DocumentFileName += $"TastingNotes_{_salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Report.Fields.SALESORDERNOTEXT)}"
        End Sub

        Public Function GenerateReport() As CloudStreetReport Implements IReport.GenerateReport
            _report = New CloudStreetReport(PageTypes.A4_Portrait,
                                            _salesOrderCacheItem.Data)

            Call HeaderAndFooterSection()
            Call SalesOrder_DeliveryAddressSection()
            ' The gift message goes between the address and the grid, and only in the gift form.
            If _isGift Then Call GiftMsgSection()
            Call SalesOrder_TastingNotesGrid()
            Call PromotionTextSection()

            Return _report
        End Function

        Private Sub HeaderAndFooterSection()
            _report.AddHeaderSection(CustomCommon.LocationHeader(_reportTitle, _salesOrderCacheItem.Data.Rows(0).Field(Of Integer?)(SalesOrder_Report.Fields.SALELOCATIONID), _isWWAgencySaleLocation))
            ' The footer depends on the agency-location flag read in the constructor.
            _report.AddFooterSection(CustomCommon.StandardFooter(_isWWAgencySaleLocation))
        End Sub

        Private Sub SalesOrder_DeliveryAddressSection()
            Dim section = New ListSection(_report.PageType,
                                    _salesOrderCacheItem.Data)
            With section.NewColumn(150)
                .AddItem("Tasting notes prepared for:", SalesOrder_Report.Fields.DELIVERYADDRESSTEXT)
            End With
            _report.AddSection(section)
        End Sub

        Private Sub GiftMsgSection()
            ' The GIFTMSG field of the single header row is shown in italics.
            _report.AddTextSection(_salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Report.Fields.GIFTMSG),
                                   italic:=True)
        End Sub

        Private Sub SalesOrder_TastingNotesGrid()
            Dim grid = New GridSection(_report.PageType, _salesOrder_TastingNotesCacheItem.Data,
                                       borderStyle:=AbstractBorderType.DottedLine,
                                       totalLabel:="TOTAL QUANTITY")
            ' The gift form shows the gift-format note text, otherwise the plain note text. Word
            ' wrap lets long notes run over several lines.
            grid.AddColumn(If(_isGift, DAL.Silos.SalesOrder_TastingNotes.Fields.TASTINGNOTESGIFTFORMAT, DAL.Silos.SalesOrder_TastingNotes.Fields.TASTINGNOTETEXT), title:="TASTING NOTES", isWordWrap:=True)
            ' Quantities are summed into the row labelled by totalLabel and shown with no
            ' decimals.
            grid.AddColumn(DAL.Silos.SalesOrder_TastingNotes.Fields.ITEMQTY, , ColumnSummaryType.Sum, , "QUANTITY", , , 90, , , "{0:n0}")

            _report.AddSection(grid)
        End Sub

        Private Sub PromotionTextSection()
            ' The promotion text is added last, centred and underlined, below the grid.
            _report.AddTextSection(_salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Report.Fields.PROMOTIONTEXT),
                                   alignmentH:=AlignmentH.Centre,
                                   underline:=True)
        End Sub


        ''' <summary>
        ''' It is set only in the constructor.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

    End Class

End Namespace
