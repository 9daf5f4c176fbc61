Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog_Supplier
''' <summary>
''' Saves supplier contact-log entries through usp_SaveContactLog_Supplier. Errors are recorded in
''' the returned ProcResult and are not thrown to the caller.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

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

    Public Function Save(ByVal ActionByUID As Integer?, ByVal ActionDate As Date?, ByVal ActionPriorityID As Integer?, ByVal AddedByUID As Integer?, ByVal AddedDateTime As DateTime?, ByVal CompletedByUID As Integer?, ByVal CompletedDateTime As DateTime?, ByVal ContactLogID As Integer?, ByVal ContactName As String, ByVal Notes As String, ByVal Subject As String, ByVal SupplierID As Integer?) As ProcResult
        Const CallingMemberName As String = NameOf(Save)
        Dim SQLParameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        ' Stamped before any work, so a failed save still counts as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Set up parameters
            SQLParameters.Add(ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
            SQLParameters.Add(ParameterHelper.CreateParameter("ActionDate", SqlDbType.Date, ParameterDirection.Input, ActionDate))
            SQLParameters.Add(ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
            SQLParameters.Add(ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID))
            SQLParameters.Add(ParameterHelper.CreateParameter("AddedDateTime", SqlDbType.DateTime, ParameterDirection.Input, AddedDateTime))
            SQLParameters.Add(ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID))
            SQLParameters.Add(ParameterHelper.CreateParameter("CompletedDateTime", SqlDbType.DateTime, ParameterDirection.Input, CompletedDateTime))
            ' InputOutput so that the procedure can hand back the ID the entry was saved under.
            SQLParameters.Add(ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.InputOutput, ContactLogID))
            SQLParameters.Add(ParameterHelper.CreateParameter("ContactName", SqlDbType.VarChar, ParameterDirection.Input, ContactName))
            SQLParameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            SQLParameters.Add(ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Subject))
            SQLParameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

            'Set up ProcResult object
            Dim myProcResult As New ProcResult() With {
                .ProcName = "usp_SaveContactLog_Supplier",
                .RootName = "ContactLog_Supplier",
                .Parameters = SQLParameters,
                .ProcType = Constants.Enums.ProcType.SAVE}

            ' Hidden again in the outer Finally, so the indicator is cleared on every exit path.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Using myConn As New Connection
                Dim myCommand As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                ' The Finally below clears related caches after failures as well as successes, so
                ' no path keeps cached reads taken before this call.
                Try
                    If Not myConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(myConn.ConnectionError)
                    End If
                    myCommand = New SqlClient.SqlCommand() With {
                        .Connection = myConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContactLog_Supplier),
                        .CommandText = myProcResult.ProcName
                    }
                    myCommand.Parameters.AddRange(SQLParameters.ToArray)
                    myCommand.ExecuteNonQuery()
                    ' A missing ID is raised here so the general handler records it through
                    ' Finalise. A save never reports success without an ID.
                    If myCommand.Parameters("@ContactLogID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ContactLogID")
                    End If

                    ' The output parameter is read only after ExecuteNonQuery, because its value
                    ' is set when the procedure finishes.
                    myProcResult.ReturnValue = CType(myCommand.Parameters("@ContactLogID").Value, Integer?)
                    myProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    myProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    myProcResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Expire the cache:
                    CacheExpiry.ExpireSaveRelatedCache()
                    myConn?.CloseConn()
                End Try

            End Using

            Return myProcResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
