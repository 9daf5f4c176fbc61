Imports System.Text
Imports QUAVIRA.Common.Classes
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers


Namespace DAL
    Partial Public Class AppDBService

        Sub New(appDbCredentials As AppDBCredentials)
            DBConnection.AppDbCredentials = appDbCredentials
            APPNAMESPACE = appDbCredentials.APPNAMESPACE
            ' This is only provisional, because OpenConn overwrites it from the server edition.
            IsAzure = appDbCredentials.IsAzure
        End Sub

        '''<summary>Create a database connection and sets the server information messages event handler.</summary>
        Public Function OpenConn(dbServer As String, dbName As String, dbUser As String, dbUserPassword As String) As Boolean

            If Not DBConnection.OpenConn(dbServer, dbName, dbUser, dbUserPassword) Then Return False

            Dim result As CacheItem = ExecuteSqlSelect("SELECT CONVERT(VARCHAR(MAX), SERVERPROPERTY('edition')) AS ServerEdition", Nothing)
            If Not result.Success Then
                DBConnection.ConnectionError = result.UserErrorMessage(Nothing)
                Return False
            ElseIf result.IsEmpty Then
                DBConnection.ConnectionError = result.EmptyDataErrorMessage
                Return False
            End If
            ' The server's reported edition replaces the IsAzure value taken from the credentials
            ' in the constructor. Trim drops surrounding spaces before the exact, case-sensitive
            ' match.
            IsAzure = result.Data.Rows(0).Field(Of String)("ServerEdition").Trim = "SQL Azure"

            ' On master neither the procedure data nor the live flags are loaded. The Get*
            ' functions then fall back to their defaults unless an earlier open filled
            ' _dbProcDataData.
            If dbName <> "master" Then

                ' The procedure data is loaded once and reused on later opens. If a load fails,
                ' the field stays Nothing and the next OpenConn retries it.
                If _dbProcDataData Is Nothing Then
                    result = DBProcData.Get(Nothing)
                    If Not result.Success Then
                        DBConnection.ConnectionError = result.UserErrorMessage(Nothing)
                        Return False
                    ElseIf result.IsEmpty Then
                        DBConnection.ConnectionError = result.EmptyDataErrorMessage
                        Return False
                    End If
                    _dbProcDataData = result.Data
                End If

                ' _isInitialised is set only after both flags are read. A failed or non-single-row
                ' Config result leaves it False, so the next OpenConn tries again.
                If Not _isInitialised Then
                    result = Config.Get(Nothing)
                    If Not result.Success Then
                        DBConnection.ConnectionError = result.UserErrorMessage(Nothing)
                        Return False
                    ElseIf Not result.IsSingleRow Then
                        DBConnection.ConnectionError = result.SingleRowDataErrorMessage
                        Return False
                    End If

                    IsLiveDatabase = result.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVEDATABASE)
                    IsLiveServer = result.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVESERVER)

                    _isInitialised = True
                End If

            End If
            Return True

        End Function

        Public Sub CloseConn()
            DBConnection.CloseConn()
        End Sub


        '''<returns>Finds the QueryTimeout within _dbProcDataData for the given ProcID, or returns 30 as the default if not found.</returns>
        Friend Function GetQueryTimeout(ProcID As Integer) As Integer

            Dim DefaultTimeoutSecs As Integer = 30

            If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then Return DefaultTimeoutSecs 'Prevent unnecessary self call

            Dim Row As DataRow = SafeRows(Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
            ' A ProcID with no row gives a Nothing Row, so it gets the default just like a row
            ' whose value is null.
            Dim TimeoutSecs As Integer? = Row?.Field(Of Integer?)(Silos.DBProcData.Fields.QUERYTIMEOUT)
            If Not TimeoutSecs.HasValue Then 'ie. The TimeoutSecs value is missing from the DB record.
                Return DefaultTimeoutSecs
            Else
                ' Converting to Integer is safe here because HasValue was checked first.
                Return TimeoutSecs
            End If
        End Function


        '''<returns>Finds the CacheExpiryMins within _dbProcDataData for the given ProcID, or returns 900 as the default if the ProcID is not found.</returns>
        Friend Function GetCacheExpiryMins(ProcID As Integer) As Integer

            ' 900 minutes is 15 hours.
            Dim DefaultExpiryMins As Integer = 900

            If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then Return DefaultExpiryMins 'Prevent unnecessary self call

            Dim Row As DataRow = SafeRows(Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
            Dim ExpiryMins As Integer? = Row?.Field(Of Integer?)(Silos.DBProcData.Fields.CACHEEXPIRYMINS)

            If Not ExpiryMins.HasValue Then 'ie. The ExpiryMins value is missing from the DB record.
                Return DefaultExpiryMins
            Else
                Return ExpiryMins
            End If
        End Function


        '''<returns>Finds the MaxRows within _dbProcDataData for the given ProcID, or returns Nothing if the ProcID is not found.</returns>
        Friend Function GetMaxRows(ProcID As Integer) As Integer?

            Dim DefaultMaxRows As Integer? = Nothing 'Maybe in time we should apply a default? Right now there's not defined requirement for it.

            If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then Return DefaultMaxRows 'Prevent unnecessary self call

            Dim Row As DataRow = SafeRows(Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
            Dim MaxRows As Integer? = Row?.Field(Of Integer?)(Silos.DBProcData.Fields.MAXROWS)

            If Not MaxRows.HasValue Then 'ie. The MaxRows value is DBNull in the DB record or the row could not be found at all.
                Return DefaultMaxRows
            Else
                Return MaxRows
            End If
        End Function


        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            'NOTE: It appears that to capture all PRINT messages (even if lacking line feeds), the text has to be buffered till we have a full line of text (i.e. ending with a linefeed), then output using AppendLine()
            '      If we need to capture the text as it arrives in the future, (for as-it-happens progress display), it will probably need a partially different implementation.
            If e.Message = "Caution: Changing any part of an object name could break scripts and stored procedures." Then Exit Sub
            ' Messages keep adding up, each on its own line, and nothing in this class clears the
            ' buffer.
            InfoMessage.AppendLine(e.Message)
        End Sub

        Public Property InfoMessage As New StringBuilder("")

    End Class


End Namespace
