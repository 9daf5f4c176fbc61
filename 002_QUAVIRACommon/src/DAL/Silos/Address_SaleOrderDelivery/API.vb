' Saves a sales order delivery address by running the stored procedure
' usp_SaveAddress_SaleOrderDelivery, and reports connection and database failures in the
' ProcResult it returns instead of throwing them. Save builds the parameter list, opens a new
' connection from the credentials given to the constructor, runs the procedure and reads AddressID
' back from its in/out parameter as the result's ReturnValue. Whatever the outcome, the inner
' Finally calls CacheExpiry.ExpireSaveRelatedCache and closes the connection, and the outer
' Finally hides the hourglass that was shown before the call.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.Address_SaleOrderDelivery


Public Class API

    ''' <summary>
    ''' Kept for the object's lifetime; each Save call opens its own connection with these server,
    ''' database and login values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Friend, so other code in the assembly can read or clear this silo's cache; CacheExists scans
    ''' it by CacheItemID.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    ''' <summary>
    ''' Same text as the RootName that Save puts on its ProcResult.
    ''' </summary>
    Friend Property CacheName As String = "Address_SaleOrderDelivery"


    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            ' Each call scans the whole list.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property



    ''' <summary>
    ''' Only stores the credentials; no connection is opened until Save runs.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Each argument maps to the stored procedure parameter of the same name. AddressID is the only
    ''' one sent both ways: the value the procedure writes back becomes the result's ReturnValue.
    ''' </summary>
    Public Function Save(Address1 As String,
                  Address2 As String,
                  Address3 As String,
                  AddressID As Int32?,
                  Country As String,
                  County As String,
                  IsMainDeliveryAddress As Boolean,
                  IsMainInvoiceAddress As Boolean,
                  Postcode As String,
                  SalesOrderID As Int32?,
                  Town As String,
                  IsClientAddressUpdate As Boolean
                  ) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        ' Stamped before any work, so a save that fails still counts as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Built outside the inner Try, so an exception here is not turned into a failed
            ' ProcResult; it reaches the caller after the outer Finally runs HideDALHourGlass.
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
            ' InputOutput: the caller's value goes in, and the procedure's value comes back on the
            ' same parameter after execution.
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsMainDeliveryAddress", SqlDbType.Bit, ParameterDirection.Input, IsMainDeliveryAddress))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsMainInvoiceAddress", SqlDbType.Bit, ParameterDirection.Input, IsMainInvoiceAddress))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsClientAddressUpdate", SqlDbType.Bit, ParameterDirection.Input, IsClientAddressUpdate))

            ' The same ProcName is reused below as the command text, so the result and the command
            ' always name one procedure.
            Dim result As New ProcResult With
            {
                .ProcName = "usp_SaveAddress_SaleOrderDelivery",
                .RootName = "Address_SaleOrderDelivery",
                .Parameters = parameters,
                .ProcType = ProcType.SAVE
            }

            ' The null-conditional call does nothing when no handler is assigned; HideDALHourGlass
            ' in the outer Finally pairs with it.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As SqlCommand
            ' Taken before the connection opens, so the timing handed to Finalise includes
            ' connecting as well as running the procedure.
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                ' A False from OpenConn becomes an exception carrying ConnectionError, which the
                ' general handler below records.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False _
                Then Throw New Exception(conn.ConnectionError)

                ' The timeout is looked up per procedure through the DBProcData enum.
                cmd = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                     .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAddress_SaleOrderDelivery),
                      .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)

                ' The affected-row count is ignored; success depends only on the AddressID output.
                cmd.ExecuteNonQuery()

                ' A DBNull output is treated as a failure: the exception lands in the general
                ' catch, so the result reports an error instead of a null ReturnValue.
                If cmd.Parameters("@AddressID").Value Is DBNull.Value Then Throw New Exception("No value was returned for AddressID")
                result.ReturnValue = CType(cmd.Parameters("@AddressID").Value, Int32?)
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                ' SQL Server errors go into a different Finalise argument from other exceptions;
                ' neither kind is rethrown.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

            Finally
                ' ###########################
                ' CACHE EXPIRY HERE
                '############################
                CacheExpiry.ExpireSaveRelatedCache()
                ' Reached after success or failure, once the related caches have been cleared;
                ' conn was created before the Try, so it is closed and then disposed in both
                ' cases.
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
                ' Caller should handle any exceptions and check the success status
            End Try

            Return result
        Finally
            ' Runs even when building the parameters or clearing the caches throws, so the
            ' hourglass is hidden on every exit from Save.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
