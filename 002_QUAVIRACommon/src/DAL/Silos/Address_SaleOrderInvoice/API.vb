' Saves a sales-order invoice address through the stored procedure
' usp_SaveAddress_SaleOrderInvoice and returns a ProcResult that carries the AddressID read back
' from it. Save builds the parameters, opens a connection with the credentials given to the
' constructor, executes the procedure, reads the InputOutput AddressID and finalises the result
' with timing and any exception. Exceptions raised after the connection is opened are passed to
' Finalise rather than rethrown. Whether the save succeeds or fails, save-related cache entries
' are expired and the hourglass callback is hidden. The instance also holds a cache item
' collection that CacheExists searches by ID.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Address_SaleOrderInvoice
Public Class API

	''' <summary>
	''' Given once at construction and used to open a fresh connection on each Save call.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Address_SaleOrderInvoice"

	Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
		Get
			' Scans the whole collection on each call, so the cost grows with its size; an empty
			' collection gives False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Function Save(Address1 As String, Address2 As String, Address3 As String, AddressID As Integer?, Country As String, County As String, IsMainDeliveryAddress As Boolean, IsMainInvoiceAddress As Boolean, Postcode As String, SalesOrderID As Integer?, Town As String, IsClientAddressUpdate As Boolean) As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		' Stamped before any parameter work, so the activity time is updated even when the save
		' later fails.
		RENNONOR.LastActivityDateTime = Date.Now

		Try
			'Setup the parameters for the stored procedure
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
			' InputOutput, so the procedure can send back an AddressID, which becomes the result's
			' ReturnValue after execution.
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsMainDeliveryAddress", SqlDbType.Bit, ParameterDirection.Input, IsMainDeliveryAddress))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsMainInvoiceAddress", SqlDbType.Bit, ParameterDirection.Input, IsMainInvoiceAddress))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsClientAddressUpdate", SqlDbType.Bit, ParameterDirection.Input, IsClientAddressUpdate))

			'Create and save the results for the procedure to this object
			Const procName = "usp_SaveAddress_SaleOrderInvoice"
			' Created before the connection opens, so a connection failure is reported through the
			' same object as a successful save.
			Dim result As New ProcResult With {.ProcName = procName, .RootName = "Address_SaleOrderInvoice", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim connection As DAL.Framework.Connection = New DAL.Framework.Connection
			Dim cmd As SqlClient.SqlCommand
			Dim startTicks As Long = DateTime.Now.Ticks

			Try

				'Open Connection
				If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					' A failed open becomes a general Exception, so it is caught below and
					' finalised like any other non-SQL error.
					Throw New Exception(connection.ConnectionError)
				End If

				'Create a SqlCommand
				cmd = New SqlClient.SqlCommand With {
					.Connection = connection.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAddress_SaleOrderInvoice),
					.CommandText = result.ProcName
				}


				'Add the parameters
				cmd.Parameters.AddRange(parameters.ToArray())


				'Execute the Command
				cmd.ExecuteNonQuery()

				' A DBNull output counts as a failure and goes to the general catch, so
				' ReturnValue is left unset.
				If cmd.Parameters("@AddressID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for AddressID")
				Else
					result.ReturnValue = CType(cmd.Parameters("@AddressID").Value, Integer?)
				End If

				' Success path: both exception arguments are Nothing.
				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException
				' A SqlException is passed in the fifth argument and other exceptions in the
				' fourth, so Finalise can tell them apart.
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				' Runs after both success and failure, so related cache is expired even when the
				' save did not complete.
				CacheExpiry.ExpireSaveRelatedCache()
				If connection Is Nothing = False Then connection.CloseConn()
				connection.Dispose()
			End Try


			' The result is returned instead of throwing, so callers must inspect it for errors.
			Return result

		Finally
			' Runs on every exit path, including exceptions that escape from parameter setup
			' before the inner Try.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try


	End Function

End Class
End Namespace
