' Saves a sales order's invoice address through the stored procedure
' usp_SaveSalesOrder_InvoiceAddress and returns the outcome as a ProcResult, and holds an
' in-memory cache list that callers can query by ID. Save builds eight parameters and records them
' on the result. It then opens a connection with the credentials given to the constructor, runs
' the procedure and reads SalesOrderID back as the return value. Errors raised while connecting or
' executing are not thrown but passed to ProcResult.Finalise, after which CacheExpiry clears other
' silos' caches. The hourglass shown before the call is hidden in the outer Finally.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_InvoiceAddress
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Only items in this list are seen by CacheExists; Save never adds to it or clears it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder_InvoiceAddress"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts every match rather than stopping at the first, so each lookup walks the whole
            ' list; an empty list gives 0 and so False.
            Dim iCount = (From item As CacheItem In CacheItemList
                         Where item.CacheItemID = id
                         Select item).Count
            Return iCount > 0
        End Get
    End Property

    ''' <summary>
    ''' SalesOrderID goes in as InputOutput, and whatever the procedure leaves in it becomes
    ''' ReturnValue, so the returned ID need not equal the one passed, and Nothing can be passed.
    ''' </summary>
    Public Function Save(Address1 As String, Address2 As String, Address3 As String, Country As String, County As String, Postcode As String, SalesOrderID As Integer?, Town As String) As ProcResult


        Dim cmd As SqlCommand = Nothing
        Dim webUserName As String = Nothing
        Dim parameters = New List(Of SqlParameter)
        Dim procName As String = Nothing
        Dim result As New ProcResult
        Dim startTicks As Long

        ' Stamped before any work, so a save that later fails still counts as activity.
        Global.QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
            parameters.Add(ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
            parameters.Add(ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
            parameters.Add(ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
            parameters.Add(ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
            parameters.Add(ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
            parameters.Add(ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))

            procName = "usp_SaveSalesOrder_InvoiceAddress"

            result.ProcName = procName
            result.RootName = "SalesOrder_InvoiceAddress"
            result.Parameters = parameters
            result.ProcType = Constants.Enums.ProcType.SAVE

            Global.QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            ' Taken before the connection opens, so the elapsed time passed to Finalise includes
            ' connecting.
            startTicks = DateTime.Now.Ticks
            Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New System.Data.SqlClient.SqlCommand
                cmd.Connection = conn.Conn
                cmd.CommandType = System.Data.CommandType.StoredProcedure
                ' Each procedure has its own timeout, looked up by the enum member that carries
                ' the procedure's name.
                cmd.CommandTimeout = Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrder_InvoiceAddress)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                ' A DBNull output is treated as a failure; the exception thrown here is caught by
                ' the general clause below and recorded on the result instead of a ReturnValue.
                If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for SalesOrderID")
                Else
                    result.ReturnValue = cmd.Parameters("@SalesOrderID").Value
                End If

                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As System.Data.SqlClient.SqlException
                ' This clause must stay ahead of the general Exception one, which would otherwise
                ' catch SqlException too; SQL errors go in a different Finalise argument from
                ' other errors.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Run in Finally, so caches are cleared after failed saves as well as successful
                ' ones.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            Global.QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
