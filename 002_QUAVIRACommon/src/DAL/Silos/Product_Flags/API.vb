' Saves a product's flag bits through the stored procedure usp_SaveProduct_Flags and reports the
' outcome in a ProcResult. Save builds SQL parameters from its arguments and opens a connection
' with the credentials given to the constructor. It runs the procedure, reads back the ProductID
' output, and records success or failure through result.Finalise. Whether the save succeeds or
' fails, it then expires the save-related cache, closes the connection and hides the hourglass.
' CacheExists searches the shared cache list by ID on its own.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.Product_Flags

   Public Class API

      ''' <summary>
      ''' Set once in the constructor and read on every Save to open the connection.
      ''' </summary>
      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' Thread-safe collection of cached items, searched by CacheItemID in CacheExists.
      ''' </summary>
      Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

      Friend Property CacheName As String = "Product_Flags"
      Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
         End Get
      End Property

      ''' <summary>
      ''' Only stores the credentials; no connection is opened until Save runs.
      ''' </summary>
      Public Sub New(ByVal appDbCredentials As AppDBCredentials)

         Me._appDbCredentials = appDbCredentials

      End Sub

      ''' <summary>
      ''' Exceptions inside the inner Try are caught and recorded in the returned result rather than
      ''' thrown, so callers must inspect the ProcResult to learn whether the save worked.
      ''' </summary>
      Public Function Save(ByVal IsAgency As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVindies As Boolean, ByVal ProductID As System.Nullable(Of Integer), ByVal IsPending As Boolean) As ProcResult

         Dim result As ProcResult

         'Make the parameter list
         Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)
         ' Stays Nothing and is passed to every Finalise call.
         Dim webUserName As String = Nothing

         ' Set before anything else, so the activity time moves even when the save fails.
         QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now()

         ' This outer Try has only a Finally, so an exception while the parameters are built
         ' reaches the caller, while the hourglass hide still runs.
         Try

            'Add the search parameters
            parameters.Add(ParameterHelper.CreateParameter("IsAgency", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsAgency))
            parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsBiodynamic))
            parameters.Add(ParameterHelper.CreateParameter("IsFineWine", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsFineWine))
            parameters.Add(ParameterHelper.CreateParameter("IsOrganic", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsOrganic))
            parameters.Add(ParameterHelper.CreateParameter("IsSparkling", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsSparkling))
            parameters.Add(ParameterHelper.CreateParameter("IsVegan", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsVegan))
            parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsVegetarian))
            parameters.Add(ParameterHelper.CreateParameter("IsVindies", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsVindies))
            ' InputOutput so the procedure can write the product's ID back into this parameter.
            parameters.Add(ParameterHelper.CreateParameter("ProductID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("IsPending", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsPending))

            ' ProcName doubles as the command text, so renaming it changes which procedure is
            ' executed.
            result = New ProcResult() With {.ProcName = "usp_SaveProduct_Flags", .RootName = "Product_Flags", .Parameters = parameters, .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE}

            ' The null-conditional call skips this when no handler is assigned; the matching hide
            ' is in the outer Finally.
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim Connection As New QUAVIRA.Common.DAL.Framework.Connection
            Dim cmd As System.Data.SqlClient.SqlCommand

            'time it
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

               'Open the connection
               If Not Connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                  ' Thrown so the general catch records the connection error in result like any
                  ' other failure.
                  Throw New Exception(Connection.ConnectionError)
               End If

               'Create a command object to run the stored proc
               cmd = New System.Data.SqlClient.SqlCommand() With {.Connection = Connection.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProduct_Flags), .CommandText = result.ProcName}
               ' These are the same parameter objects as in the list, so the ProductID written by
               ' the procedure can be read afterwards from cmd.Parameters.
               cmd.Parameters.AddRange(parameters.ToArray)

               'Run the proc
               cmd.ExecuteNonQuery()

               ' The lookup by "@ProductID" depends on the name ParameterHelper gave the parameter
               ' built from "ProductID". A DBNull output is thrown as an error, so no result is
               ' left with an empty ID.
               If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
                  Throw New Exception("No value was returned for ProductID")
               Else
                  ' For example, if the procedure writes 1234, ReturnValue becomes 1234.
                  result.ReturnValue = CType(cmd.Parameters("@ProductID").Value, Integer?)
               End If

               result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As System.Data.SqlClient.SqlException
               ' This catch must stay before the general one, because SqlException derives from
               ' Exception and would otherwise be caught as a general error.
               result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
               result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
               'Only use one finally or other code will be run first (ie. popup exception messages)
               CacheExpiry.ExpireSaveRelatedCache()
               ' Runs after the cache expiry in the same Finally, so the cache is expired even
               ' when the procedure failed.
               If Connection IsNot Nothing Then Connection.CloseConn()
               Connection.Dispose()
            End Try

            Return result

         Finally
            ' Runs on every exit from Save, including exceptions that escape to the caller.
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
         End Try

      End Function

   End Class

End Namespace
