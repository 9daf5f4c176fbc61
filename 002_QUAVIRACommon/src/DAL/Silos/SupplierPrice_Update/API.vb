' Saves one supplier price through the usp_SaveSupplierPrice_Update stored procedure and reports
' errors inside the returned ProcResult rather than throwing them. Save builds the parameters,
' opens a connection with the credentials given to the constructor, runs the procedure and reads
' back the SupplierPriceID it leaves. Whether or not the call succeeded, it then expires
' save-related cache and closes the connection. The busy indicator is shown before the database
' work and hidden in an outer Finally, so it is cleared even when an exception escapes.
' CacheItemList and CacheExists keep a thread-safe collection of cached items keyed by
' CacheItemID.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierPrice_Update
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Properties"


        Friend Property CacheItemList As BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "SupplierPrice_Update"

#End Region

#Region " Cache functions "

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item As QUAVIRA.Common.DAL.Framework.CacheItem In Me.CacheItemList
                        Where item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

#Region " API List functions "


#End Region

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Save function"

        Public Function Save(ByVal BatchPrice As Decimal?, ByVal BatchSize As Integer?, ByVal ProductID As Integer?, ByVal SupplierPriceID As Integer?, ByVal SupplierQuoteID As Integer?) As ProcResult
            Dim params As New List(Of Data.SqlClient.SqlParameter)
            Dim webUserName As String = Nothing
            ' Activity is stamped before anything can fail, so a failed save still counts as
            ' activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                params.Add(ParameterHelper.CreateParameter("BatchPrice", Data.SqlDbType.Money, ParameterDirection.Input, BatchPrice))
                params.Add(ParameterHelper.CreateParameter("BatchSize", Data.SqlDbType.Int, ParameterDirection.Input, BatchSize))
                params.Add(ParameterHelper.CreateParameter("ProductID", Data.SqlDbType.Int, ParameterDirection.Input, ProductID))
                ' InputOutput: the given ID goes in, and after execution the parameter holds the
                ' value the procedure set, which becomes ReturnValue.
                params.Add(ParameterHelper.CreateParameter("SupplierPriceID", Data.SqlDbType.Int, ParameterDirection.InputOutput, SupplierPriceID))
                params.Add(ParameterHelper.CreateParameter("SupplierQuoteID", Data.SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))
                Dim result = New ProcResult With
                             {
                                 .ProcName = "usp_SaveSupplierPrice_Update",
                                 .RootName = "SupplierPrice_Update",
                                 .Parameters = params,
                                 .ProcType = ProcType.SAVE
                             }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' A failed open becomes an exception so that it reaches the general Catch and
                    ' is recorded in the result like any other error.
                    If (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand

                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure

                        ' The timeout is set per procedure by the data layer and looked up by the
                        ' matching DBProcData entry.
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierPrice_Update)

                        .CommandText = result.ProcName
                    End With

                    cmd.Parameters.AddRange(params.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A null ID counts as a failed save: the exception is caught below and
                    ' finalised into the result.
                    If cmd.Parameters("@SupplierPriceID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for SupplierPriceID")
                    Else
                        result.ReturnValue = DirectCast(cmd.Parameters("@SupplierPriceID").Value, Integer?)
                    End If

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SqlException is caught first and passed in its own argument, so Finalise can
                    ' tell database errors from other failures. If the Catch order were swapped,
                    ' the general case would take it.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs after success and failure alike, so save-related cache is expired even
                    ' when the save did not complete.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If

                    conn.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class
End Namespace
