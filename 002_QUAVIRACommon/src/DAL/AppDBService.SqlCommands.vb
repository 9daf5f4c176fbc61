' Runs SQL text on the connection held by DBConnection.Conn and returns a result object whose
' Finalise call records elapsed time and any exception, so errors are reported to the caller
' rather than thrown. ExecuteSqlCommand runs a single non-query. ExecuteSqlScript splits a script
' into GO-separated batches and runs them inside one transaction. ExecuteSqlSelect loads rows into
' a DataTable held by a CacheItem. The two non-query methods collect server info messages into the
' instance's shared InfoMessage through Proc_InfoMessage, clear it at the start of each call, and
' close the connection in Finally.
Imports System.Data.SqlClient
Imports System.Text

Namespace DAL
	Partial Public Class AppDBService

		Public Function ExecuteSqlCommand(sql As String, Optional timeout As Integer? = Nothing, Optional isHideParameterText As Boolean = False) As Framework.ProcResult
			' Ticks are taken before any work, so the time Finalise records includes the failure
			' path too.
			Dim lngStartTicks As Long = DateTime.Now.Ticks

			Dim cmd As SqlCommand = Me.DBConnection.Conn.CreateCommand()
			cmd.CommandText = sql

			Dim Result As New Framework.ProcResult With {.CommandText = sql, .IsHideParameterText = isHideParameterText}
			' Clearing first keeps only this call's server messages; the handler is removed again
			' in Finally so handlers don't pile up on a reused connection.
			Me.InfoMessage.Clear()
			Dim infoMessageHandler As New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
			AddHandler cmd.Connection.InfoMessage, infoMessageHandler
			' With no timeout given, the command keeps the SqlCommand default of 30 seconds.
			If timeout IsNot Nothing Then
				cmd.CommandTimeout = Convert.ToInt32(timeout)
			End If
			Try

				cmd.ExecuteNonQuery()
				Result.Finalise(startTimer:=lngStartTicks)

			Catch ex As SqlException
				' SqlException is caught before Exception so server errors reach the SqlException
				' overload of Finalise.
				Result.Finalise(startTimer:=lngStartTicks, sqlException:=ex)
			Catch ex As Exception
				Result.Finalise(startTimer:=lngStartTicks, exception:=ex)
			Finally
				' Set in Finally so messages printed before a failure still reach the caller.
				Result.Information = Me.InfoMessage
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, infoMessageHandler
					cmd.Connection.Close()
				End If
				cmd.Connection = Nothing
				cmd = Nothing
			End Try

			Return Result
		End Function

		Public Function ExecuteSqlScript(sql As String, Optional timeout As Integer? = Nothing) As Framework.ProcResult
			Dim lngStartTicks As Long = DateTime.Now.Ticks

			Dim cmd As SqlCommand = Me.DBConnection.Conn.CreateCommand()
			' BeginTransaction sits outside the Try, so a failure here goes to the caller instead
			' of into Result.
			Dim objTrans As SqlTransaction = Me.DBConnection.Conn.BeginTransaction()

			Dim Result As New Framework.ProcResult With {.CommandText = sql}
			Me.InfoMessage.Clear()
			Dim infoMessageHandler As New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
			AddHandler cmd.Connection.InfoMessage, infoMessageHandler
			If timeout IsNot Nothing Then
				cmd.CommandTimeout = Convert.ToInt32(timeout)
			End If
			Try
				sql = sql & vbCrLf
				' Batches are split on a line that holds only GO, after any spaces or tabs, followed
				' directly by CRLF, case-sensitive, and GO is dropped. "A\r\nGO\r\nB" plus the added
				' CRLF gives "A\r\n" and "B\r\n".
				Dim sqlList() As String = System.Text.RegularExpressions.Regex.Split(sql, "(?m)^[ \t]*GO\r\n")
				For Each sqlItem As String In sqlList

					'skip empty statements
					If sqlItem = "" Then Continue For

					' A command on a connection with an open local transaction must be given that
					' transaction, or ExecuteNonQuery throws.
					cmd.Transaction = objTrans
					cmd.CommandText = sqlItem
					cmd.ExecuteNonQuery()
				Next
				' Commit runs only after every batch succeeds; the first failing batch jumps to
				' Catch and earlier batches are rolled back.
				objTrans.Commit()

				Result.Finalise(startTimer:=lngStartTicks)

			Catch ex As SqlException
				Try
					' Connection is Nothing once the transaction is already finished; a rollback
					' error replaces the original one in Result.
					If objTrans.Connection IsNot Nothing Then objTrans.Rollback()
					Result.Finalise(startTimer:=lngStartTicks, sqlException:=ex)
				Catch ex2 As SqlException
					Result.Finalise(startTimer:=lngStartTicks, sqlException:=ex2)
				End Try
			Catch ex As Exception
				Try
					If objTrans.Connection IsNot Nothing Then objTrans.Rollback()
					Result.Finalise(startTimer:=lngStartTicks, exception:=ex)
				Catch ex2 As SqlException
					Result.Finalise(startTimer:=lngStartTicks, sqlException:=ex2)
				End Try
			Finally
				Result.Information = Me.InfoMessage

				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, infoMessageHandler
					cmd.Connection.Close()
				End If
			End Try

			Return Result
		End Function

    Public Function ExecuteSqlSelect(sql As String, Optional timeout As Integer? = Nothing) As Framework.CacheItem
      Dim lngStartTicks As Long = DateTime.Now.Ticks

      Dim da As SqlDataAdapter = New SqlDataAdapter()
      Dim ds As DataTable = New DataTable()
      Dim cmd As SqlCommand = Me.DBConnection.Conn.CreateCommand()

      Dim cacheItem As New Framework.CacheItem With {.SelectCommand = sql}
      If timeout IsNot Nothing Then
        cmd.CommandTimeout = Convert.ToInt32(timeout)
      End If

      Try
        cmd.CommandText = sql
        da.SelectCommand = cmd

        ' Load mode suspends index upkeep and constraint checks during Fill; EndLoadData can then
        ' throw, which the generic Catch records.
        ds.BeginLoadData()
        da.Fill(ds)
        ds.EndLoadData()

        cacheItem.MasterData = ds
        ' The ID is the current tick count, so it reflects load time.
        cacheItem.CacheItemID = DateTime.Now.Ticks
        cacheItem.Finalise(startTimer:=lngStartTicks)

      Catch ex As SqlException
        cacheItem.Finalise(startTimer:=lngStartTicks, sqlException:=ex)
      Catch ex As Exception
        cacheItem.Finalise(startTimer:=lngStartTicks, exception:=ex)
      Finally
        da.Dispose()
        ds.Dispose()
      End Try

      Return cacheItem

    End Function

	End Class
End Namespace
