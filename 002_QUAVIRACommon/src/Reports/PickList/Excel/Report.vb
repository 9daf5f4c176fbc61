' Builds an A4 landscape grid of pick lists, selected by reference, from and to depot, date range
' and confirmation state. The constructor stores those filters, hands them to the data layer in
' that call's own argument order, and throws a CacheItemException if the load fails.
' GenerateReport then wraps the loaded data in a report, adds one seven-column grid section and
' returns the report.
#Region " Imports "

Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Sections
Imports CloudStreet.Reporting.Rendering
Imports CloudStreet.Reporting.Constants

Imports sc = QUAVIRA.Common.DAL.Silos

#End Region

Namespace Reports.PickList.Excel

	Public Class Report
		Implements Interfaces.IReport

#Region " Accessors "

		Public ReadOnly Property DocumentFileName As String = "Pick Lists Report" Implements Interfaces.IReport.DocumentFileName

#End Region

#Region " Private Variables "

		Private _report As CloudStreetReport

		''' <summary>
		''' Filter values kept as given: the nullable ones may be Nothing, and all of them are
		''' passed to the data layer unchanged.
		''' </summary>
		Private ReadOnly _pickListRef As String
		Private ReadOnly _fromLocationID As Integer?
		Private ReadOnly _toLocationID As Integer?
		Private ReadOnly _dateFrom As Date?
		Private ReadOnly _dateTo As Date?
		Private ReadOnly _isUnconfirmed As Boolean

		Private ReadOnly _pickList_ListCacheItem As DAL.Framework.CacheItem

#End Region

#Region " Constructor "

		Public Sub New(PickListRef As String, FromLocationID As Integer?, ToLocationID As Integer?, DateFrom As Date?, DateTo As Date?, IsUnconfirmed As Boolean)

			_pickListRef = PickListRef
			_fromLocationID = FromLocationID
			_toLocationID = ToLocationID
			_dateFrom = DateFrom
			_dateTo = DateTo
			_isUnconfirmed = IsUnconfirmed

			' The argument order differs from the constructor's: dates first, then the
			' from-location, the unconfirmed flag, the reference, and the to-location last.
			' Matching these by position to the constructor's order would filter on the wrong
			' values.
			_pickList_ListCacheItem = Helpers.RENNONOR.DataLayer.PickList_List.Get(_dateFrom, _dateTo, _fromLocationID, _isUnconfirmed, _pickListRef, _toLocationID)
			If Not _pickList_ListCacheItem.Success Then Throw New Structures.CacheItemException(_pickList_ListCacheItem, False, False)

		End Sub

#End Region

#Region " Main Report "

		Public Function GenerateReport() As CloudStreetReport Implements Interfaces.IReport.GenerateReport

			' Rebuilt on every call, and it must be set before PickList_ListGrid runs, because the
			' grid takes its page type from it.
			_report = New CloudStreetReport(CloudStreet.Reporting.Constants.PageTypes.A4_Landscape, _pickList_ListCacheItem.Data)

			PickList_ListGrid()

			Return _report

		End Function

#End Region

#Region " PickList_ListGrid "

		Private Sub PickList_ListGrid()

			Dim p_GridSection As New GridSection(_report.PageType, _pickList_ListCacheItem.Data, AbstractBorderType.vbGridCellsTBLR)

			' The vbCrLf splits the header over two lines, with Pick List above Ref.
			p_GridSection.AddColumn(sc.PickList_List.Fields.PICKLISTREF, ColumnType.VarChar, , , "Pick List" & vbCrLf & "Ref", , , 70)
			' From Depot, To Depot and Confirmed By pass nothing after the header, unlike the
			' other columns, which leaves those optional arguments unset.
			p_GridSection.AddColumn(sc.PickList_List.Fields.FROMLOCATIONNAME, ColumnType.VarChar, , , "From Depot")
			p_GridSection.AddColumn(sc.PickList_List.Fields.TOLOCATIONNAME, ColumnType.VarChar, , , "To Depot")
			' Both timestamp columns are typed VarChar yet given a date pattern, which renders the
			' day, abbreviated month name, four-digit year and 24-hour hours and minutes, centred
			' in the cell.
			p_GridSection.AddColumn(sc.PickList_List.Fields.ADDEDDATETIME, ColumnType.VarChar, , AlignmentH.Center, "Added Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
			p_GridSection.AddColumn(sc.PickList_List.Fields.CONFIRMEDDATETIME, ColumnType.VarChar, , AlignmentH.Center, "Confirmed Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
			p_GridSection.AddColumn(sc.PickList_List.Fields.CONFIRMEDBYUSERDISPLAYNAME, ColumnType.VarChar, , , "Confirmed By")
			p_GridSection.AddColumn(sc.PickList_List.Fields.NOTES, ColumnType.VarChar, , , "Notes", , , 200)

			_report.AddSection(p_GridSection, SpacerType.EndOfReport)

		End Sub

#End Region

	End Class

End Namespace
