' Sends one item's fifteen values to a stored procedure and returns a ProcResult holding the ID
' that the procedure hands back in BondedPickListItemID. The parameters are built first, and then
' a Connection opened with the constructor's credentials runs the procedure with ExecuteNonQuery.
' Errors in that run are passed to Finalise rather than thrown. CacheExpiry.ExpireSaveRelatedCache
' then clears the related caches whether or not the save worked. The hourglass shown before the
' connection opens is hidden on every exit.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient



Namespace DAL.Silos.BondedPickListItem

  Partial Public Class API


    ''' <summary>
    ''' Each argument goes to the procedure as given. BondedPickListItemID travels both ways: its
    ''' input value is sent, and its output becomes ReturnValue.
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
      Dim parameters As New List(Of SqlParameter)
      '-------------------------------------------------------------------------------
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now      '-> Can be used to autoclose the database at off-peak periods.
      Try
        ' Errors while the parameters are built fall outside the inner Catch blocks and reach the
        ' caller; only the outer Finally runs for them.
        parameters.Add(CreateParameter("ActualItemQty", SqlDbType.Decimal, ParameterDirection.Input, ActualItemQty))
        parameters.Add(CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
        ' InputOutput lets the procedure write the item ID back after it runs.
        parameters.Add(CreateParameter("BondedPickListItemID", SqlDbType.Int, ParameterDirection.InputOutput, BondedPickListItemID))
        parameters.Add(CreateParameter("BottlingCostExcVAT", SqlDbType.Money, ParameterDirection.Input, BottlingCostExcVAT))
        parameters.Add(CreateParameter("FromRotationNo", SqlDbType.VarChar, ParameterDirection.Input, FromRotationNo))
        parameters.Add(CreateParameter("FromStockLocationID", SqlDbType.Int, ParameterDirection.Input, FromStockLocationID))
        parameters.Add(CreateParameter("MiscCostExcVAT", SqlDbType.Money, ParameterDirection.Input, MiscCostExcVAT))
        parameters.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        parameters.Add(CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
        parameters.Add(CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
        parameters.Add(CreateParameter("ToItemQty", SqlDbType.Decimal, ParameterDirection.Input, ToItemQty))
        parameters.Add(CreateParameter("ToProductID", SqlDbType.Int, ParameterDirection.Input, ToProductID))
        parameters.Add(CreateParameter("ToRotationNo", SqlDbType.VarChar, ParameterDirection.Input, ToRotationNo))
        parameters.Add(CreateParameter("ToStockLocationID", SqlDbType.Int, ParameterDirection.Input, ToStockLocationID))
        parameters.Add(CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))

        Dim result As New ProcResult With {
          .ProcName = "usp_SaveBondedPickListItem",
          .RootName = "BondedPickListItem",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.SAVE
        }
        '------------------------------------------------------------------------------
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim start As Long = Date.Now.Ticks
        Try

          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' The timeout comes from DataLayer for ProcID 593, a different ID from the one Get
            ' uses for its settings.
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcID:=593),
              .CommandText = result.ProcName
            }
            cmd.Parameters.AddRange(parameters.ToArray)
            cmd.ExecuteNonQuery()
            ' A DBNull output is turned into an exception, so the save is reported as failed
            ' through the general Catch instead of returning a Nothing ReturnValue.
            If cmd.Parameters("@BondedPickListItemID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for BondedPickListItemID")
            End If
            ' DirectCast unboxes the output value. Any type other than Integer would throw here
            ' and be reported through the general Catch.
            result.ReturnValue = DirectCast(cmd.Parameters("@BondedPickListItemID").Value, Integer?)
            '------------------------------------------------------------------------------
            result.Finalise(webUserName,
                             start)
            '------------------------------------------------------------------------------
          Else
            ' The general Catch handles this, so a connection failure is reported only through
            ' Finalise.
            Throw New Exception(conn.ConnectionError)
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
          ' This runs in Finally, so the related caches are emptied after failed saves too, and
          ' before the connection is closed. A later Get on this silo therefore goes back to the
          ' database.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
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
