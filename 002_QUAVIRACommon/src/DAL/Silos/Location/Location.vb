' Filters location data held in memory. A CacheItem carries four filter values and turns them into
' stored-procedure parameters. ApplyLinq builds a new item whose MasterData is cut down from this
' item's table by other filter values. The Fields names are the column names those row lookups
' read, so MasterData must contain ISACTIVE, ISHEADOFFICE, LOCATIONID and ISWWAGENCY.
Namespace DAL.Silos.Location


	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem


#Region "Properties"

		Property IsActive As Boolean
		Property IsHeadOffice As Boolean
		Property LocationID As Integer?
		Property IsWWAgency As Boolean

#End Region

#Region "Read Only Properties"

		''' <summary>
		''' Builds a fresh list on each read, in the order IsActive, IsHeadOffice, LocationID,
		''' IsWWAgency.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of SqlClient.SqlParameter)

				parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("IsHeadOffice", SqlDbType.Bit, ParameterDirection.Input, IsHeadOffice))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))

				Return parameters
			End Get
		End Property


		''' <summary>
		''' Returns a separate list that holds the items of one SQLParameters call, so callers can
		''' change the list without touching the item.
		''' </summary>
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of SqlClient.SqlParameter)

				parameters.AddRange(SQLParameters)

				Return parameters
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New()
		End Sub

		Public Sub New(IsActive As Boolean, IsHeadOffice As Boolean, LocationID As Integer?, IsWWAgency As Boolean)
			Me.New()

			Me.IsActive = IsActive
			Me.IsHeadOffice = IsHeadOffice
			Me.LocationID = LocationID
			Me.IsWWAgency = IsWWAgency

		End Sub

#End Region

#Region "Functions"

		''' <summary>
		''' Copies this item's cache metadata onto a new item with the given filter values. The new
		''' item gets its own table (a filtered copy, an empty clone or a full copy), so later edits
		''' to it do not reach this item's MasterData.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean, IsHeadOffice As Boolean, LocationID As Integer?, IsWWAgency As Boolean) As CacheItem

			Dim result As New CacheItem(Me.IsActive, Me.IsHeadOffice, Me.LocationID, Me.IsWWAgency)

			result.IsActive = IsActive
			result.IsHeadOffice = IsHeadOffice
			result.LocationID = LocationID
			result.IsWWAgency = IsWWAgency


			result.CacheItemID = Me.CacheItemID
			result.CacheExpiryMins = Me.CacheExpiryMins
			result.ExpiryDateTime = Me.ExpiryDateTime
			result.ProcName = Me.ProcName
			result.RootName = Me.RootName
			result.RootDisplayName = Me.RootDisplayName
			result.IsMaxRows = Me.IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim masterRows As IEnumerable(Of DataRow)
				Try
					' Each flag set to True keeps only rows whose column is true, and a False flag
					' filters nothing; LocationID filters only when it has a value. For example,
					' IsActive True, LocationID 7 and the other flags False keep active rows with
					' LOCATIONID 7, whatever their head-office or agency values.
					masterRows = From row As DataRow In MasterData
								 Where (Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
									   (Not result.IsHeadOffice OrElse (result.IsHeadOffice AndAlso row.Field(Of Boolean)(Fields.ISHEADOFFICE))) AndAlso
									   (Not result.LocationID.HasValue OrElse (result.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = result.LocationID)) AndAlso
									   (Not result.IsWWAgency OrElse (result.IsWWAgency AndAlso row.Field(Of Boolean)(Fields.ISWWAGENCY)))
								 Select row
					' ToList runs the query here, inside the Try, so a missing column or a DBNull
					' in a Boolean column fails now and is wrapped with the Location message.
					masterRows = masterRows.ToList()

				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Location", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so when nothing matches the code
				' falls back to Clone, which keeps the columns but has no rows.
				If masterRows IsNot Nothing AndAlso masterRows.Count > 0 Then
					result.MasterData = masterRows.CopyToDataTable
				Else
					result.MasterData = MasterData.Clone
				End If
			Else
				result.MasterData = MasterData.Copy
			End If

			Return result

		End Function

#End Region

	End Class


	Public Module Fields
		Public ADDRESSTEXT As String = "ADDRESSTEXT"
		Public CONTACTTEXT As String = "CONTACTTEXT"
		Public DEFAULTSTOCKLOCATIONID As String = "DEFAULTSTOCKLOCATIONID"
		Public DEPARTMENTCODE As String = "DEPARTMENTCODE"
		Public ISACTIVE As String = "ISACTIVE"
		Public ISHEADOFFICE As String = "ISHEADOFFICE"
		Public LOCATIONID As String = "LOCATIONID"
		Public LOCATIONNAME As String = "LOCATIONNAME"
		Public LOCATIONTYPEID As String = "LOCATIONTYPEID"
		Public REMOTESERVERID As String = "REMOTESERVERID"
		Public SORTORDER As String = "SORTORDER"
		Public SUPPLIERID As String = "SUPPLIERID"
		Public ISWWAGENCY As String = "ISWWAGENCY"
	End Module


End Namespace
