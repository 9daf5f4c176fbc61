' Writes supplier contact-log entries through usp_SaveContactLog_Supplier. Save packs its twelve
' arguments into SQL parameters and runs the procedure on a connection opened with the credentials
' given at construction. It reads back the ContactLogID output as the result's ReturnValue and
' records either success or the caught exception on a ProcResult. Its Finally block calls
' CacheExpiry.ExpireSaveRelatedCache on every outcome, clearing the client, contact-log and
' supplier caches listed there. The class has the same CacheItemList and CacheExists members as
' the Contact silo, though nothing here adds to the list.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog_Supplier
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Nothing in this class adds to this list; CacheExists reads it, and Friend access lets other
    ''' code in the assembly clear it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ContactLog_Supplier"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the ContactLogID from the procedure; errors are
    ''' recorded on the result rather than thrown.
    ''' </summary>
    Public Function Save(ByVal ActionByUID As Integer?, ByVal ActionDate As Date?, ByVal ActionPriorityID As Integer?, ByVal AddedByUID As Integer?, ByVal AddedDateTime As DateTime?, ByVal CompletedByUID As Integer?, ByVal CompletedDateTime As DateTime?, ByVal ContactLogID As Integer?, ByVal ContactName As String, ByVal Notes As String, ByVal Subject As String, ByVal SupplierID As Integer?) As ProcResult
        Const CallingMemberName As String = NameOf(Save)
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Set up parameters
            parameters.Add(ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
            ' ActionDate is sent as SqlDbType.Date, which keeps only the day, while AddedDateTime
            ' and CompletedDateTime below are sent as DateTime.
            parameters.Add(ParameterHelper.CreateParameter("ActionDate", SqlDbType.Date, ParameterDirection.Input, ActionDate))
            parameters.Add(ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
            parameters.Add(ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID))
            parameters.Add(ParameterHelper.CreateParameter("AddedDateTime", SqlDbType.DateTime, ParameterDirection.Input, AddedDateTime))
            parameters.Add(ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID))
            parameters.Add(ParameterHelper.CreateParameter("CompletedDateTime", SqlDbType.DateTime, ParameterDirection.Input, CompletedDateTime))
            ' ContactLogID is the only InputOutput parameter; its value after execution becomes
            ' ReturnValue.
            parameters.Add(ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.InputOutput, ContactLogID))
            parameters.Add(ParameterHelper.CreateParameter("ContactName", SqlDbType.VarChar, ParameterDirection.Input, ContactName))
            parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Subject))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

            'Set up ProcResult object
            Dim result As New ProcResult() With {
                .ProcName = "usp_SaveContactLog_Supplier",
                .RootName = "ContactLog_Supplier",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE}

            ' Hidden again in the outer Finally, so the hourglass is cleared on every exit.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Using conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' A failed open becomes an exception so that it is recorded through Finalise
                    ' like a query error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContactLog_Supplier),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A DBNull output counts as a failure and reaches Finalise through the general
                    ' Exception branch.
                    If cmd.Parameters("@ContactLogID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ContactLogID")
                    End If

                    result.ReturnValue = CType(cmd.Parameters("@ContactLogID").Value, Integer?)
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Expire the cache:
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The save-related caches are cleared above whether the save succeeded or
                    ' failed, before the connection is closed.
                    conn?.CloseConn()
                End Try

            End Using

            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
