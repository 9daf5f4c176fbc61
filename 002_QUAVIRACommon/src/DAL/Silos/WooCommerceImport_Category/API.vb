' Saves one imported category through usp_SaveWooCommerceImport_Category and returns the category
' ID that the procedure writes back, as ProcResult.ReturnValue. WooCommerceCategoryID is sent as
' an input-output parameter. A DBNull coming back is turned into an error and reported through
' Finalise like any other failure. Afterwards the export-category cache is cleared, whether or not
' the save worked.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.WooCommerceImport_Category

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Any of the three arguments may be Nothing, and the values go to CreateParameter as given.
    ''' </summary>
    Function Save(CategoryName As String, ParentWooCommerceCategoryID As Integer?, WooCommerceCategoryID As Integer?) As ProcResult

      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        parameters.Add(CreateParameter("CategoryName", SqlDbType.VarChar, ParameterDirection.Input, CategoryName))
        parameters.Add(CreateParameter("ParentWooCommerceCategoryID", SqlDbType.Int, ParameterDirection.Input,
                                       ParentWooCommerceCategoryID))
        ' InputOutput lets the caller send an ID in and read the procedure's value back from the
        ' same parameter after execution.
        parameters.Add(CreateParameter("WooCommerceCategoryID", SqlDbType.Int, ParameterDirection.InputOutput,
                                       WooCommerceCategoryID))

        Save = New ProcResult With {
          .ProcName = "usp_SaveWooCommerceImport_Category",
          .RootName = "WooCommerceImport_Category",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.SAVE
        }

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks
        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                                 _appDbCredentials.Password) Then _
            Throw New Exception(conn.ConnectionError)

          cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveWooCommerceImport_Category),
            .CommandText = Save.ProcName
          }
          cmd.Parameters.AddRange(parameters.ToArray)

          cmd.ExecuteNonQuery()

          ' This throw lands in the generic Catch, so the caller gets the failure through Finalise
          ' rather than as an exception.
          If cmd.Parameters("@WooCommerceCategoryID").Value Is DBNull.Value Then _
            Throw New Exception("No value was returned for WooCommerceCategoryID")

          ' Set only when a non-null value came back.
          Save.ReturnValue = cmd.Parameters("@WooCommerceCategoryID").Value

          Save.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlException
          Save.Finalise(webUserName, startTicks, sqlException:=sqlEx)
        Catch ex As Exception
          Save.Finalise(webUserName, startTicks, exception:=ex)
        Finally
          ' This runs in Finally, so the export-category cache is dropped even after a failed
          ' save.
          CacheExpiry.ExpireSaveRelatedCache
          If conn IsNot Nothing Then conn.CloseConn
          conn.Dispose()
        End Try

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    ''' <summary>
    ''' No code in this class adds to this list.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceImport_Category"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

  End Class
End Namespace
