' Saves a product's tasting notes and web flags through usp_SaveProduct_TastingNotes and reports
' the outcome as a ProcResult instead of throwing. Save stamps RENNONOR activity, builds the
' parameter list, shows the busy indicator, opens a connection, executes the procedure and reads
' back the product ID from its in/out parameter. Errors during connection and execution are
' recorded on the result through Finalise, and the finally blocks then expire related cache, close
' the connection and hide the busy indicator.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_TastingNotes
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product_TastingNotes"

    ''' <summary>
    ''' Reports whether any item in this instance's CacheItemList carries the given CacheItemID;
    ''' Save neither adds to nor reads this list.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Overloads Function Save(
            ByVal LongTastingNote As String,
            ByVal ProductID As Integer?,
            ByVal ShortTastingNote As String,
            ByVal IsAgency As Boolean,
            ByVal IsBiodynamic As Boolean,
            ByVal IsFineWine As Boolean,
            ByVal IsOrganic As Boolean,
            ByVal IsPending As Boolean,
            ByVal IsSparkling As Boolean,
            ByVal IsVegan As Boolean,
            ByVal IsVegetarian As Boolean,
            ByVal IsVindies As Boolean,
            ByVal IsWebAlways As Boolean,
            ByVal IsWebIfStock As Boolean
        ) As ProcResult

        Dim parameters = New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        ' This outer Try has no Catch: an exception while building parameters reaches the caller,
        ' though the hide callback in its Finally still runs.
        Try
            parameters.Add(ParameterHelper.CreateParameter("LongTastingNote", SqlDbType.VarChar, ParameterDirection.Input, LongTastingNote))
            ' InputOutput lets the procedure overwrite the value passed in; whatever it leaves
            ' there becomes ReturnValue.
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("ShortTastingNote", SqlDbType.VarChar, ParameterDirection.Input, ShortTastingNote))
            parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
            parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter("IsPending", SqlDbType.Bit, ParameterDirection.Input, IsPending))
            parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
            parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
            parameters.Add(ParameterHelper.CreateParameter("IsWebAlways", SqlDbType.Bit, ParameterDirection.Input, IsWebAlways))
            parameters.Add(ParameterHelper.CreateParameter("IsWebIfStock", SqlDbType.Bit, ParameterDirection.Input, IsWebIfStock))
            Dim result = New ProcResult With {
                .ProcName = "usp_SaveProduct_TastingNotes",
                .RootName = "Product_TastingNotes",
                .Parameters = parameters,
                .ProcType = ProcType.SAVE
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn = New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProduct_TastingNotes),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray())
                cmd.ExecuteNonQuery()

                ' A DBNull output is turned into an exception so the Catch below records it as a
                ' failure instead of the cast being attempted.
                If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ProductID")
                End If
                result.ReturnValue = DirectCast(cmd.Parameters("@ProductID").Value, Integer?)

                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs after every attempt, successful or not, before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            ' Reached on success and on any caught failure alike; check the result rather than
            ' expecting an exception.
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
