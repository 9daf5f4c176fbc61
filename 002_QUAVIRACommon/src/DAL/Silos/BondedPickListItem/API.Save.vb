Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient



Namespace DAL.Silos.BondedPickListItem

  Partial Public Class API


    ''' <summary>
    ''' Sends every argument to usp_SaveBondedPickListItem and returns the BondedPickListItemID it
    ''' hands back in ReturnValue. Errors are recorded through Finalise, not thrown.
    ''' </summary>
    Public Function [Save](ActualItemQty As Decimal?,
                          BondedPickListID As Integer?,
                          BondedPickListItemID As Integer?,
                          BottlingCostExcVAT As Decimal?,
                          FromRotationNo As String,
                          FromStockLocationID As Integer?,
                          MiscCostExcVAT As Decimal?,
                          ProductID As Integer?,
                          PurchaseOrderLineID As Integer?,
                          SalesOrderLineID As Integer?,
                          ToItemQty As Decimal?,
                          ToProductID As Integer?,
                          ToRotationNo As String,
                          ToStockLocationID As Integer?,
                          Notes As String
    ) As ProcResult

      '-------------------------------------------------------------------------------
      Dim params As New List(Of SqlParameter)
      '-------------------------------------------------------------------------------
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now      '-> Can be used to autoclose the database at off-peak periods.
      Try
        params.Add(CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
        params.Add(CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
        ' InputOutput: the given ID goes in, and the procedure's value is read back after
        ' execution. A DBNull back counts as failure.
        params.Add(CreateParameter("BondedPickListItemID", SqlDbType.Int, ParameterDirection.InputOutput, BondedPickListItemID))
        ' Costs go as Money, which SQL Server stores to four decimal places. Quantities go as
        ' Decimal.
        params.Add(CreateParameter("BottlingCostExcVAT", SqlDbType.Money, ParameterDirection.Input, BottlingCostExcVAT))
        params.Add(CreateParameter("FromRotationNo", SqlDbType.VarChar, ParameterDirection.Input, FromRotationNo))
        params.Add(CreateParameter("FromStockLocationID", SqlDbType.Int, ParameterDirection.Input, FromStockLocationID))
        params.Add(CreateParameter("MiscCostExcVAT", SqlDbType.Money, ParameterDirection.Input, MiscCostExcVAT))
        params.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        params.Add(CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
        params.Add(CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
        params.Add(CreateParameter("ToItemQty", SqlDbType.Decimal, ParameterDirection.Input, ToItemQty))
        params.Add(CreateParameter("ToProductID", SqlDbType.Int, ParameterDirection.Input, ToProductID))
        params.Add(CreateParameter("ToRotationNo", SqlDbType.VarChar, ParameterDirection.Input, ToRotationNo))
        params.Add(CreateParameter("ToStockLocationID", SqlDbType.Int, ParameterDirection.Input, ToStockLocationID))
        params.Add(CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))

        ' Built before connecting, so a failed save still returns a ProcResult naming the
        ' procedure and its parameters.
        Dim result As New ProcResult With {
          .ProcName = "usp_SaveBondedPickListItem",
          .RootName = "BondedPickListItem",
          .Parameters = params,
          .ProcType = Constants.Enums.ProcType.SAVE
        }
        '------------------------------------------------------------------------------
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim dbConn As New Connection
        Dim sqlCmd As SqlCommand
        Dim start As Long = Date.Now.Ticks
        Try

          If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' The timeout comes from its own ProcID setting, separate from the one Get uses.
            sqlCmd = New SqlCommand With {
              .Connection = dbConn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcID:=593),
              .CommandText = result.ProcName
            }
            sqlCmd.Parameters.AddRange(params.ToArray)
            ' Output parameter values are only filled once ExecuteNonQuery returns, so the ID is
            ' read after it.
            sqlCmd.ExecuteNonQuery()
            If sqlCmd.Parameters("@BondedPickListItemID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for BondedPickListItemID")
            End If
            ' The DBNull check above is needed, because DirectCast of DBNull to Integer? throws
            ' InvalidCastException.
            result.ReturnValue = DirectCast(sqlCmd.Parameters("@BondedPickListItemID").Value, Integer?)
            '------------------------------------------------------------------------------
            result.Finalise(webUserName,
                             start)
            '------------------------------------------------------------------------------
          Else
            ' A False from OpenConn is thrown so that the Catch records ConnectionError through
            ' Finalise.
            Throw New Exception(dbConn.ConnectionError)
          End If

        Catch sqlEx As SqlException
          result.Finalise(webUserName,
                           start,
                           sqlException:=sqlEx)
        Catch ex As Exception
          result.Finalise(webUserName,
                           start,
                           exception:=ex)
        Finally
          ' This is in Finally, so dependent caches are cleared after every attempt, failed saves
          ' and failed connections included.
          CacheExpiry.ExpireSaveRelatedCache()
          If dbConn IsNot Nothing Then dbConn.CloseConn()
          dbConn.Dispose()
        End Try

        '------------------------------------------------------------------------------
        Return result
        '------------------------------------------------------------------------------

      Finally
        '-----------------------------------------------------------------------------
        RENNONOR.HideDALHourGlass?.Invoke()
        '-----------------------------------------------------------------------------
      End Try

    End Function

  End Class
End Namespace
