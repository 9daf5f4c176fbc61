' Runs database maintenance jobs: backups to files (a BACPAC export or a server-side .bak, each
' gzip-compressed), removal of old backup files by age, Azure SQL service-objective changes, and
' Azure database copies and drops. An instance holds the target service, the source and target
' credentials and a backup folder, all set by one of two constructors. The instance methods read
' these fields, while the shared file helpers take all their input as parameters. Failures the
' code detects come back as a JobHelperResult carrying a message, and progress goes to a
' caller-supplied AddInfo callback. The polling loops sleep on the calling thread, so
' SetAzureLevel and CopyAzureDatabase can block for up to ten and thirty minutes.
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.SqlServer.Dac
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures

Namespace Helpers
    Public Class JobHelper
        ''' <summary>
        ''' Credentials of the source database; only the default mode of CopyAzureDatabase reads it,
        ''' and in that mode it must not be Nothing.
        ''' </summary>
        Protected _fromAppDBCredentials As AppDBCredentials
        ''' <summary>
        ''' Credentials of the target database; CopyAzureDatabase, DropAzureDatabase and
        ''' GetDacServices dereference it without a null check, so those methods need a constructor
        ''' call that supplied it.
        ''' </summary>
        Protected _toAppDBCredentials As AppDBCredentials
        ''' <summary>
        ''' Connection to the target database; its server, user name and password are also reused to
        ''' open a separate connection to master for copies and drops.
        ''' </summary>
        Protected _toAppDbService As AppDBService
        ''' <summary>
        ''' Root folder for backup files; BACPACBackup and BAKBackup return an error without doing
        ''' anything while it is Nothing.
        ''' </summary>
        Protected _backupFileFolder As String

        ''' <summary>
        ''' Database name used to build backup file names such as "&lt;name&gt;_&lt;stamp&gt;.bak";
        ''' it comes from the credentials or the job row, not from the live connection.
        ''' </summary>
        Protected _toDatabaseName As String
        Protected _fromDatabaseName As String

        Protected _fromServerShortName As String

        ''' <summary>
        ''' Builds a helper from credentials; the target database name is taken from
        ''' toAppDBCredentials, and the source name and server short name from fromAppDBCredentials,
        ''' each only when that argument is given.
        ''' </summary>
        Public Sub New(toAppDbService As AppDBService, Optional toAppDBCredentials As AppDBCredentials = Nothing, Optional fromAppDBCredentials As AppDBCredentials = Nothing, Optional backupFileFolder As String = Nothing)
            _toAppDbService = toAppDbService
            _toAppDBCredentials = toAppDBCredentials
            _fromAppDBCredentials = fromAppDBCredentials
            _backupFileFolder = backupFileFolder

            If toAppDBCredentials IsNot Nothing Then _toDatabaseName = toAppDBCredentials.Database

            If fromAppDBCredentials IsNot Nothing Then
                _fromDatabaseName = fromAppDBCredentials.Database
                _fromServerShortName = fromAppDBCredentials.ServerShortName
            End If
        End Sub

        ''' <summary>
        ''' Builds a helper from a schedule-job row, which supplies the folder and the database and
        ''' server names; the optional credentials come in from-then-to order here, the reverse of
        ''' the other constructor, so positional calls must match.
        ''' </summary>
        Public Sub New(dbScheduleJobRow As DataRow, toAppDbService As AppDBService, Optional fromAppDBCredentials As AppDBCredentials = Nothing, Optional toAppDBCredentials As AppDBCredentials = Nothing)
            _fromAppDBCredentials = fromAppDBCredentials
            _toAppDBCredentials = toAppDBCredentials
            _toAppDbService = toAppDbService

            ' Field(Of String) returns Nothing for a DBNull column, so an empty folder column
            ' later makes both backup methods stop with their "not set" message.
            _backupFileFolder = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.BACKUPFILEFOLDER)

            _toDatabaseName = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.TODATABASENAME)
            _fromDatabaseName = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.FROMDATABASENAME)

            _fromServerShortName = dbScheduleJobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.FROMSERVERSHORTNAME)
        End Sub

#Region "Database Backup Code"

        ''' <summary>
        ''' Exports the "&lt;db&gt;_SNAPSHOT" database to "&lt;db&gt;.bacpac" in the backup folder,
        ''' copies that to a timestamped name, gzips the copy and deletes the uncompressed copy,
        ''' leaving "&lt;db&gt;.bacpac" and "&lt;db&gt;_&lt;stamp&gt;.bacpac.gz". The snapshot
        ''' database must already exist, as created by CopyAzureDatabase with isSnapshot.
        ''' </summary>
        Public Function BACPACBackup(AddInfo As Action(Of String)) As JobHelperResult
            If _backupFileFolder Is Nothing Then
                Return New JobHelperResult("Backup File Folder has not been set", Nothing)
            End If

            ' The timestamp comes from the database's local date and time, not the machine clock;
            ' the lookup must return exactly one row or the method stops before touching any file.
            Dim localDateTime_CacheItem = RENNONOR.DataLayer.LocalDateTime.Get()

            If Not localDateTime_CacheItem.Success Then
                Return New JobHelperResult(localDateTime_CacheItem.ExtendedErrorMessage, Nothing)
            ElseIf Not localDateTime_CacheItem.IsSingleRow Then
                Return New JobHelperResult(localDateTime_CacheItem.SingleRowDataErrorMessage, Nothing)
            End If

            ' yyyy_MM_dd_HHmm gives a four-digit year, month and day joined by underscores, then
            ' the 24-hour hour and minute with no separator, so two runs within the same minute
            ' produce the same name.
            Dim sLocalDateTime As String = localDateTime_CacheItem.Data.Rows(0).Field(Of Date)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).ToString("yyyy_MM_dd_HHmm")

            Dim bacpacFile As String = IO.Path.Combine(_backupFileFolder, String.Format("{0}.bacpac", _toDatabaseName))
            Dim snapshotDatabaseName As String = String.Format("{0}_SNAPSHOT", _toDatabaseName)
            ' CopyFile does not overwrite, so a second run within the same minute fails at the
            ' copy step once this name already exists.
            Dim backupFile As String = IO.Path.Combine(_backupFileFolder, String.Format("{0}_{1}.bacpac", _toDatabaseName, sLocalDateTime))

            Dim createDirectory_JobHelperResult As JobHelperResult = CreateDirectory(_backupFileFolder)
            Dim copyFile_JobHelperResult As JobHelperResult

            If createDirectory_JobHelperResult.IsCriticalError Then
                Return New JobHelperResult(createDirectory_JobHelperResult.CriticalErrorMessage, Nothing)
            Else
                AddInfo.Invoke(String.Format("Initialising DAC Services... @{0}", RENNONOR.LocalDateTime))

                Try
                    Dim dacService As DacServices = GetDacServices()

                    AddInfo.Invoke(String.Format("Backing up {0} to file: {1} ... @{2}", snapshotDatabaseName, bacpacFile, RENNONOR.LocalDateTime))

                    ' Only DacServicesException is caught here; any other exception from
                    ' GetDacServices or the export leaves the method as an exception.
                    dacService.ExportBacpac(bacpacFile, $"{snapshotDatabaseName}")

                Catch ex As DacServicesException
                    ' The message holds the export error and, when present, the inner exception's
                    ' message, separated by blank lines.
                    Return New JobHelperResult(String.Format("{0} performing the BACPAC Export: @{1}{2}{3}{4}", AN_ERROR_OCCURRED_WHILE, RENNONOR.LocalDateTime, vbCrLf, vbCrLf, ex.Message & If(ex.InnerException Is Nothing, "", vbCrLf & vbCrLf & ex.InnerException.Message)), Nothing)
                End Try

                ' Copying instead of renaming keeps the fixed-name .bacpac in place, so only the
                ' timestamped copy is compressed and then removed.
                copyFile_JobHelperResult = CopyFile(bacpacFile, backupFile)
            End If

            If copyFile_JobHelperResult.IsCriticalError Then
                Return New JobHelperResult(copyFile_JobHelperResult.CriticalErrorMessage, Nothing)
            Else
                AddInfo.Invoke($"Creating compressed file: {backupFile} ... @{RENNONOR.LocalDateTime}")

                ' A missing timestamped copy is reported as an export failure rather than a
                ' compression failure.
                If IO.File.Exists(backupFile) Then
                    Dim compressFile_JobHelperResult As JobHelperResult = CompressFile(New FileInfo(backupFile))

                    If compressFile_JobHelperResult.IsCriticalError Then
                        Return New JobHelperResult(compressFile_JobHelperResult.CriticalErrorMessage, Nothing)
                    Else
                        ' Deletion runs only after CompressFile reports success, and that success
                        ' also covers the case where CompressFile skipped a hidden file.
                        Dim deleteFile_JobHelperResult As JobHelperResult = DeleteFile(backupFile)

                        If deleteFile_JobHelperResult.IsCriticalError Then
                            Return New JobHelperResult(deleteFile_JobHelperResult.CriticalErrorMessage, Nothing)
                        End If
                    End If
                Else
                    Return New JobHelperResult(String.Format("{0} performing the BACPAC Export: File '{1}' does not exist", AN_ERROR_OCCURRED_WHILE, bacpacFile), Nothing)
                End If

                Return New JobHelperResult()
            End If

        End Function

        ''' <summary>
        ''' Asks the target database to write a .bak file through its DatabaseBackup procedure, then
        ''' gzips it and deletes the .bak. With isDeployment the folder is not created and the file
        ''' is not compressed, so the path is used exactly as built. Compression and deletion errors
        ''' only go to AddInfo; the result still reports success once the backup itself succeeded.
        ''' </summary>
        Public Function BAKBackup(AddInfo As Action(Of String, Boolean), Optional isDeployment As Boolean = False) As JobHelperResult
            If _backupFileFolder Is Nothing Then
                Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} performing backup: Backup File Folder has not been set", Nothing)
            End If

            Dim localDateTime_CacheItem As CacheItem = RENNONOR.DataLayer.LocalDateTime.Get()

            If Not localDateTime_CacheItem.Success Then
                Return New JobHelperResult(localDateTime_CacheItem.ExtendedErrorMessage, Nothing)
            ElseIf Not localDateTime_CacheItem.IsSingleRow Then
                Return New JobHelperResult(localDateTime_CacheItem.SingleRowDataErrorMessage, Nothing)
            End If

            Dim backupFileFolder As String = _backupFileFolder
            Dim sLocalDateTime As String = localDateTime_CacheItem.Data.Rows(0).Field(Of Date)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).ToString("yyyy_MM_dd_HHmm")
            ' Same timestamp scheme as the BACPAC backup, giving "<db>_<stamp>.bak" directly in
            ' the backup folder.
            Dim backupFilePath As String = IO.Path.Combine(backupFileFolder, $"{_toDatabaseName}_{sLocalDateTime}.bak")

            AddInfo.Invoke($"Setting Backup location: {backupFilePath} @{RENNONOR.LocalDateTime}", False)

            If Not isDeployment Then
                Dim createDirectory_JobHelperResult As JobHelperResult = CreateDirectory(backupFileFolder)

                If createDirectory_JobHelperResult.IsCriticalError Then
                    Return createDirectory_JobHelperResult
                End If
            End If

            AddInfo.Invoke($"Backing up Database ... @{RENNONOR.LocalDateTime}", False)

            ' The path is handed to the database service, which performs the backup; CompressFile
            ' then opens the same path from this process, so compression works only where that
            ' path is reachable here too.
            Dim backupProcResult As ProcResult = _toAppDbService.DatabaseBackup.Execute(backupFilePath)

            If Not backupProcResult.Success Then
                Return New JobHelperResult(backupProcResult.ExtendedErrorMessage, Nothing)
            End If

            If Not isDeployment Then
                AddInfo.Invoke($"Creating compressed file ... @{RENNONOR.LocalDateTime}", False)

                Dim compressFile_JobHelperResult As JobHelperResult = CompressFile(New FileInfo(backupFilePath))

                If compressFile_JobHelperResult.IsCriticalError Then
                    AddInfo.Invoke(compressFile_JobHelperResult.CriticalErrorMessage, False)
                Else
                    Dim deleteFile_JobHelperResult As JobHelperResult = DeleteFile(backupFilePath)

                    If deleteFile_JobHelperResult.IsCriticalError Then
                        AddInfo.Invoke(deleteFile_JobHelperResult.CriticalErrorMessage, False)
                    End If
                End If
            End If

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Deletes files directly in the folder, not in subfolders, with extension .bacpac, .bak,
        ''' .zip or .gz compared case-insensitively, when both their creation and last-write times
        ''' are at least backupRetentionDays whole days before now. A missing folder counts as
        ''' success.
        ''' </summary>
        Public Shared Function ManageBackups(AddInfo As Action(Of String, Boolean), backupFileFolder As String, backupRetentionDays As Integer) As JobHelperResult
            Try
                If Directory.Exists(backupFileFolder) Then
                    For Each backupFile In Directory.GetFiles(backupFileFolder)

                        If Path.GetExtension(backupFile).ToUpper = ".BACPAC" Or
                                Path.GetExtension(backupFile).ToUpper = ".BAK" Or
                                    Path.GetExtension(backupFile).ToUpper = ".ZIP" Or
                                 Path.GetExtension(backupFile).ToUpper = ".GZ" Then

                            ' TimeSpan.Days truncates, so with a retention of 7 a file 6 days 23
                            ' hours old gives 6 and stays; a retention of 0 or less removes every
                            ' matching file. Both times must qualify, so an old file that was
                            ' recently rewritten is kept.
                            Dim backupFileInfo As New FileInfo(backupFile)

                            'Delete file if Backup File older than "Backup Retention Days" days
                            If ((Now() - backupFileInfo.CreationTime).Days >= backupRetentionDays) Then
                                If (Now() - backupFileInfo.LastWriteTime).Days >= backupRetentionDays Then
                                    ' Resetting the attributes to Normal clears read-only, which
                                    ' would otherwise make File.Delete throw.
                                    File.SetAttributes(backupFile, System.IO.FileAttributes.Normal)

                                    AddInfo($"Deleting Backup File {Path.GetFileName(backupFile)} ...", False)

                                    File.Delete(backupFile)
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ' The first failure ends the loop; files deleted before it stay deleted and later
                ' files are not examined.
                Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} managing backups:{vbCrLf}{vbCrLf}{ex.Message}", Nothing)
            End Try

            Return New JobHelperResult()
        End Function
#End Region

#Region "Azure Level Code"

        ''' <summary>
        ''' Changes the Azure SQL service objective of the target database to targetAzureLevelName,
        ''' records the change through Config_AzureLevelElevatedDateTime, and by default polls until
        ''' the database reports the new level. When the current level already matches, it only
        ''' posts a message; the comparison is exact and case-sensitive.
        ''' </summary>
        Public Function SetAzureLevel(targetAzureLevelName As String, AddInfo As Action(Of String, Boolean), Optional isElevate As Boolean = False, Optional isNotWaitForComplete As Boolean = False) As JobHelperResult
            ' The database name comes from the live connection's credentials, not from
            ' _toDatabaseName.
            Dim toDatabaseName As String = _toAppDbService.DBConnection.AppDbCredentials.Database
            Dim currentAzureLevelJobHelperResult As JobHelperResult = GetCurrentAzureLevel()
            If currentAzureLevelJobHelperResult.IsCriticalError Then
                Return currentAzureLevelJobHelperResult
            End If
            Dim currentAzureLevelName As String = currentAzureLevelJobHelperResult.Information

            Dim targetAzureLevel_CacheItem As CacheItem = _toAppDbService.Config.Get

            If Not targetAzureLevel_CacheItem.Success Then
                Return New JobHelperResult(targetAzureLevel_CacheItem, False, False)
            ElseIf Not targetAzureLevel_CacheItem.IsSingleRow Then
                Return New JobHelperResult(targetAzureLevel_CacheItem, False, False)
            End If

            ' Used only in messages; it is read before any change so the "already elevated"
            ' message can show when the last elevation happened.
            Dim azureLevelElevatedDateTime As Date? = targetAzureLevel_CacheItem.Data.Rows(0).Field(Of Date?)(DAL.Silos.Config.Fields.AZURELEVELELEVATEDDATETIME)
            'Compare current Azure level with target
            'If same then no further action
            If currentAzureLevelName = targetAzureLevelName Then
                If isElevate Then
                    AddInfo.Invoke($"{toDatabaseName} Azure Level has already been elevated to {targetAzureLevelName} @ {azureLevelElevatedDateTime:ddd dd MMM yyyy HH:mm}", True)
                Else
                    AddInfo.Invoke($"{toDatabaseName} Azure Level has already been restored to {targetAzureLevelName}", True)
                End If
                Return New JobHelperResult()
            End If
            AddInfo.Invoke($"Setting Azure Level for {toDatabaseName} to {targetAzureLevelName} ...", Nothing)
            ' alter database MyDB MODIFY(SERVICE_OBJECTIVE='S1')
            Dim cmdText As String = $"ALTER DATABASE {QuoteName(toDatabaseName)} MODIFY(SERVICE_OBJECTIVE='{QuoteLiteral(targetAzureLevelName)}')"
            ' The name is bracket-quoted and the level is quote-escaped, so a value containing ]
            ' or ' stays within its delimiters.
            Dim sqlProcResult As ProcResult = _toAppDbService.ExecuteSqlCommand(cmdText)
            If Not sqlProcResult.Success Then
                Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} setting Azure Level: {sqlProcResult.ExtendedErrorMessage}", Nothing)
            End If

            ' This runs only after the ALTER has been accepted, so a failure here leaves the level
            ' change requested but not recorded.
            sqlProcResult = _toAppDbService.Config_AzureLevelElevatedDateTime.Execute(isElevate)
            If Not sqlProcResult.Success Then
                Return New JobHelperResult(sqlProcResult, Nothing, Nothing)
            End If

            ' The config row is read again so the messages below show the elevated time just
            ' recorded.
            targetAzureLevel_CacheItem = _toAppDbService.Config.Get
            If Not targetAzureLevel_CacheItem.Success Then
                Return New JobHelperResult(targetAzureLevel_CacheItem, False, False)
            ElseIf Not targetAzureLevel_CacheItem.IsSingleRow Then
                Return New JobHelperResult(targetAzureLevel_CacheItem, False, False)
            End If
            azureLevelElevatedDateTime = targetAzureLevel_CacheItem.Data.Rows(0).Field(Of Date?)(DAL.Silos.Config.Fields.AZURELEVELELEVATEDDATETIME)

            'Wait for Azure Level to change
            Dim waitTime As Integer = 30
            Dim maxWaitTime As Integer = 10 * 60 ' 10 minutes
            Dim totalTimeWaited As Integer = 0
            Dim checkForCopyComplete As Boolean? = False

            If isElevate Then
                AddInfo.Invoke($"{toDatabaseName} Azure Level is now requested to be elevated to {targetAzureLevelName} @ {azureLevelElevatedDateTime:ddd dd MMM yyyy HH:mm}", Nothing)
            Else
                AddInfo.Invoke($"{toDatabaseName} Azure Level is now requested to be restored to {targetAzureLevelName}", Nothing)
            End If

            ' Returning here reports success when the change has only been requested, not
            ' confirmed.
            If isNotWaitForComplete Then
                'If Running from AppMan Trigger, then this call will 'hang' unless we return immediately
                Return New JobHelperResult()
            End If


            ' The timeout is tested before each check, so the level is checked at 0, 30, … 570
            ' seconds, 20 checks in all, and the method gives up once 600 seconds have been
            ' waited, without a final check.
            While checkForCopyComplete = False
                If totalTimeWaited >= maxWaitTime Then
                    ' maxWaitTime / 60 is 600 / 60, shown as 10.
                    Return New JobHelperResult($"The Azure Level change could not be verified within {maxWaitTime / 60} minutes")
                End If

                'Check if Azure level changed
                currentAzureLevelJobHelperResult = GetCurrentAzureLevel()
                If currentAzureLevelJobHelperResult.IsCriticalError Then
                    Return currentAzureLevelJobHelperResult
                End If
                If targetAzureLevelName = currentAzureLevelJobHelperResult.Information Then
                    AddInfo.Invoke($"Azure Level is now verified as {If(isElevate, "elevated", "restored")} to {targetAzureLevelName}", Nothing)
                    checkForCopyComplete = True
                Else
                    AddInfo.Invoke($"Waiting {waitTime} seconds for Azure Level {targetAzureLevelName} to apply ...", Nothing)
                    ' Sleeps the calling thread for 30 000 milliseconds; nothing here allows the
                    ' wait to be cancelled.
                    System.Threading.Thread.Sleep(waitTime * 1000)
                    totalTimeWaited += waitTime
                End If
            End While
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Copies database and periodically (waitTime) checks for completion 
        ''' </summary>
        Friend Function CopyAzureDatabase(AddInfo As Action(Of String, Boolean), Optional isDeployment As Boolean = False, Optional isSnapshot As Boolean = False) As JobHelperResult
            ' Drops the target of the copy, then recreates it as a copy of the source.
            ' isDeployment copies the target database to "<DB>_RESTORE", isSnapshot copies it to
            ' "<DB>_SNAPSHOT", and otherwise the source credentials' database is copied onto the
            ' target credentials' name. isDeployment wins when both flags are set, and all server
            ' and database names are upper-cased.
            Dim fromAppDBCredentials As AppDBCredentials = _fromAppDBCredentials
            Dim toAppDBCredentials As AppDBCredentials = _toAppDBCredentials

            Dim fromServer As String
            Dim fromDatabase As String

            Dim toServer As String = toAppDBCredentials.ServerShortName.ToUpper
            Dim toDatabase As String = toAppDBCredentials.Database.ToUpper

            If isDeployment Then
                fromAppDBCredentials = toAppDBCredentials
                fromServer = fromAppDBCredentials.ServerShortName.ToUpper
                fromDatabase = fromAppDBCredentials.Database.ToUpper

                ' For a target named "Sales" this gives the source SALES and the new database
                ' SALES_RESTORE.
                toDatabase = $"{fromDatabase}_RESTORE"
            ElseIf isSnapshot Then
                fromAppDBCredentials = toAppDBCredentials
                fromServer = fromAppDBCredentials.ServerShortName.ToUpper
                fromDatabase = fromAppDBCredentials.Database.ToUpper

                toDatabase = $"{fromDatabase}_SNAPSHOT"
            Else
                fromServer = fromAppDBCredentials.ServerShortName.ToUpper
                fromDatabase = fromAppDBCredentials.Database.ToUpper
            End If

            ' This check uses the main target connection; the names above are built first, so
            ' missing credentials fail before it runs.
            If Not _toAppDbService.IsAzure Then
                Return New JobHelperResult("The database is not a SQL Azure database", Nothing)
            End If

            AddInfo.Invoke($"Connecting to master database on {_toAppDbService.DBConnection.AppDbCredentials.Server} ...", Nothing)
            AddInfo.Invoke("", Nothing)
            ' CREATE and DROP DATABASE run in master, so a second connection is opened to the
            ' target service's server with its user name and password; the Finally block closes it
            ' on every return path.
            Dim cmdAppDBService As AppDBService = New AppDBService
            Dim commandResult As ProcResult
            Dim copiesCacheItem As CacheItem

            Try
                If Not cmdAppDBService.OpenConn(_toAppDbService.DBConnection.AppDbCredentials.Server, "master", _toAppDbService.DBConnection.AppDbCredentials.UserName, _toAppDbService.DBConnection.AppDbCredentials.Password) Then
                    Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} while connecting to the master database", Nothing)
                End If

                If Not cmdAppDBService.IsAzure Then
                    Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} creating {toServer}/{toDatabase}: Master Database is not a SQL Azure database", Nothing)
                End If

                AddInfo.Invoke($"Dropping database: {toServer}/{toDatabase} ...", Nothing)

                ' Dropping first lets the copy be repeated, since an existing database of that
                ' name is removed; when none exists, no drop is attempted.
                commandResult = cmdAppDBService.ExecuteSqlCommand($"IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = '{QuoteLiteral(toDatabase)}') DROP DATABASE {QuoteName(toDatabase)}")

                If Not commandResult.Success Then
                    Return New JobHelperResult(commandResult.ExtendedErrorMessage, Nothing)
                End If

                AddInfo.Invoke($"Creating Database Copy Of : fromServer = {fromServer}, fromDatabase = {fromDatabase}, toServer = {toServer}, toDatabase = {toDatabase} ...", Nothing)
                AddInfo.Invoke("", Nothing)

                ' The source is named as server.database using the short server name, while the
                ' new database is created on the server of the master connection; toServer appears
                ' only in messages. The 3600 argument is annotated as one hour.
                commandResult = cmdAppDBService.ExecuteSqlCommand($"CREATE DATABASE {QuoteName(toDatabase)} AS COPY OF {QuoteName(fromServer)}.{QuoteName(fromDatabase)}", 3600) ' 1 hour

                If Not commandResult.Success Then
                    Return New JobHelperResult(commandResult.ExtendedErrorMessage)
                End If

                'Wait for Database Copy to Begin
                Dim waitTime As Integer = 30
                ' Same polling scheme as SetAzureLevel with 30-second steps, but up to 1800
                ' seconds, so at most 60 checks.
                Dim maxWaitTime As Integer = 30 * 60 ' 30 minutes
                Dim totalTimeWaited As Integer = 0
                Dim checkForCopyComplete As Boolean? = False

                While checkForCopyComplete = False
                    If totalTimeWaited >= maxWaitTime Then
                        Return New JobHelperResult($"The maximum wait time of {maxWaitTime} seconds has been reached")
                    End If

                    'Check if Snapshot is still copying
                    copiesCacheItem = cmdAppDBService.ExecuteSqlSelect("SELECT * FROM sys.dm_database_copies")

                    If Not copiesCacheItem.Success Then
                        Return New JobHelperResult(copiesCacheItem.ExtendedErrorMessage)
                    Else
                        ' The view is queried without a filter, so completion means no copy at all
                        ' is listed on this server; any other copy in progress keeps the loop
                        ' waiting.
                        If GeneralHelpers.IsEmpty(copiesCacheItem.Data) Then
                            checkForCopyComplete = True
                        Else
                            AddInfo.Invoke($"Waiting {waitTime} seconds for Snapshot to complete ...", Nothing)
                            System.Threading.Thread.Sleep(waitTime * 1000)
                            totalTimeWaited += waitTime
                        End If
                    End If
                End While

            Finally
                ' Closing in Finally covers the early returns inside the Try as well as
                ' exceptions.
                cmdAppDBService.CloseConn()
            End Try

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Drops the target database, or its "_SNAPSHOT" companion when isSnapshot is set, through
        ''' a master connection. A database flagged as live is refused unless the name being dropped
        ''' is the snapshot or contains "_RESTORE".
        ''' </summary>
        Friend Function DropAzureDatabase(AddInfo As Action(Of String, Boolean), Optional isSnapshot As Boolean = False) As JobHelperResult
            Dim toServer As String = _toAppDBCredentials.ServerShortName.ToUpper
            Dim toDatabase As String = _toAppDBCredentials.Database.ToUpper

            Dim isDeployment As Boolean
            If isSnapshot Then
                toDatabase = $"{toDatabase}_SNAPSHOT"
            ElseIf toDatabase.Contains("_RESTORE") Then
                isDeployment = True
            End If

            If Not _toAppDbService.IsAzure Then
                Return New JobHelperResult("This database is not a SQL Azure database", Nothing)
            ElseIf _toAppDbService.IsLiveDatabase = True AndAlso Not isSnapshot AndAlso Not isDeployment Then
                Return New JobHelperResult("This is a Live database", Nothing)
            End If

            AddInfo.Invoke($"Connecting to master database on {toServer} ...", Nothing)
            Dim cmdAppDBService As AppDBService = New AppDBService
            Try
                If Not cmdAppDBService.OpenConn(_toAppDbService.DBConnection.AppDbCredentials.Server, "master", _toAppDbService.DBConnection.AppDbCredentials.UserName, _toAppDbService.DBConnection.AppDbCredentials.Password) Then
                    Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} while connecting to the master database", Nothing)
                End If

                AddInfo.Invoke($"Dropping database: {toServer}/{toDatabase} ...", Nothing)
                ' The existence check makes dropping an absent database succeed instead of
                ' failing.
                Dim dropProcResult As ProcResult = cmdAppDBService.ExecuteSqlCommand($"IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = '{QuoteLiteral(toDatabase)}') DROP DATABASE {QuoteName(toDatabase)}", 180)

                If Not dropProcResult.Success Then
                    Return New JobHelperResult(dropProcResult.ExtendedErrorMessage, Nothing)
                End If
            Finally
                cmdAppDBService.CloseConn()
            End Try

            Return New JobHelperResult()
        End Function
#End Region

        ''' <summary>
        ''' Wraps an identifier in square brackets and doubles any closing bracket, so "a]b" becomes
        ''' "[a]]b]"; Nothing becomes "[]".
        ''' </summary>
        Private Shared Function QuoteName(name As String) As String
            Return $"[{If(name, "").Replace("]", "]]")}]"
        End Function

        ''' <summary>
        ''' Doubles single quotes for use inside a T-SQL string literal, so "it's" becomes "it''s";
        ''' Nothing becomes an empty string.
        ''' </summary>
        Private Shared Function QuoteLiteral(value As String) As String
            Return If(value, "").Replace("'", "''")
        End Function

        ''' <summary>
        ''' Connects to the target server with SQL authentication. For Azure the string adds the
        ''' tcp: prefix, the database, encryption and a 30-second connect timeout; otherwise it
        ''' names no database, and ExportBacpac supplies the database to export.
        ''' </summary>
        Private Function GetDacServices() As DacServices
            Dim dacString As String

            If _toAppDBCredentials.IsAzure Then
                dacString = $"Server=tcp:{_toAppDBCredentials.Server};Database={_toAppDBCredentials.Database};User ID={_toAppDBCredentials.UserName};Password={_toAppDBCredentials.Password};Trusted_Connection=False;Encrypt=True;Connection Timeout=30;"
            Else
                dacString = $"Server={_toAppDBCredentials.Server};User ID={_toAppDBCredentials.UserName};Password={_toAppDBCredentials.Password};Integrated Security=false;"
            End If

            Return New DacServices(dacString)
        End Function

        ''' <summary>
        ''' Writes a gzip copy beside the file and leaves the original in place; callers delete the
        ''' original themselves.
        ''' </summary>
        Friend Shared Function CompressFile(fi As FileInfo) As JobHelperResult
            Dim result As JobHelperResult

            Try
                ' The .gz name is the file name, in the same folder, with every space replaced by
                ' an underscore plus ".gz", so "Sales DB.bak" is written as "Sales_DB.bak.gz". An
                ' existing file of that name is overwritten by File.Create.
                Dim fileCopy As String = Path.Combine(fi.DirectoryName, fi.Name.Replace(" ", "_"))

                Using originalFileStream As FileStream = fi.OpenRead()
                    ' (Not attributes) And Hidden equals Hidden only when the Hidden bit is clear,
                    ' so hidden files and files whose extension is exactly ".gz", case-sensitive,
                    ' are skipped, and the result is still success.
                    If (Not File.GetAttributes(fi.FullName) And FileAttributes.Hidden) = FileAttributes.Hidden And fi.Extension <> ".gz" Then
                        Using compressedFileStream As FileStream = File.Create(fileCopy & ".gz")
                            Using compressionStream As GZipStream = New GZipStream(compressedFileStream, CompressionMode.Compress)
                                originalFileStream.CopyTo(compressionStream)
                            End Using
                        End Using
                    End If
                End Using

                result = New JobHelperResult()
            Catch ex As Exception
                result = New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} compressing file '{fi.FullName}':{vbCrLf}{vbCrLf}{ex.Message}", Nothing)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Creates the folder and any missing parents; an existing folder is left as it is and
        ''' counts as success.
        ''' </summary>
        Friend Shared Function CreateDirectory(directory As String) As JobHelperResult
            Dim result As JobHelperResult

            Try
                If Not IO.Directory.Exists(directory) Then
                    IO.Directory.CreateDirectory(directory)
                End If

            Catch ex As Exception
                result = New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} creating directory '{directory}':{vbCrLf}{vbCrLf}{ex.Message}", Nothing)
                Return result
            End Try

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' File.Delete does not throw when the file is absent, so a missing file counts as success;
        ''' a missing directory or a locked file gives an error result.
        ''' </summary>
        Friend Shared Function DeleteFile(filePath As String) As JobHelperResult
            Dim result As JobHelperResult

            Try
                File.Delete(filePath)
            Catch ex As Exception
                result = New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} deleting file '{filePath}':{vbCrLf}{vbCrLf}{ex.Message}", Nothing)
                Return result
            End Try

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' File.Copy without the overwrite flag throws when the destination exists, and that
        ''' becomes an error result.
        ''' </summary>
        Private Function CopyFile(source As String, destination As String) As JobHelperResult
            Dim result As JobHelperResult

            Try
                System.IO.File.Copy(source, destination)
            Catch ex As Exception
                result = New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} copying file '{source}' to '{destination}':{vbCrLf}{vbCrLf}{ex.Message}", Nothing)
                Return result
            End Try

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Get Current Azure Level Loaded into JobHelpeResult.Information
        ''' </summary>
        Friend Function GetCurrentAzureLevel() As JobHelperResult
            ' The query runs on the target connection, so it measures the target database; exactly
            ' one row is required, otherwise an error result is returned.
            Dim errorMessage As String = $"{AN_ERROR_OCCURRED_WHILE} getting the current Azure Level:"

            'SELECT DATABASEPROPERTYEX(DB_NAME(), 'Edition');
            Dim levelCacheItem As CacheItem = _toAppDbService.ExecuteSqlSelect("SELECT service_objective AS LevelName FROM sys.database_service_objectives;")

            If Not levelCacheItem.Success Then
                Return New JobHelperResult($"{errorMessage}{vbCrLf}{vbCrLf}{levelCacheItem.ExtendedErrorMessage}", Nothing)
            ElseIf Not levelCacheItem.IsSingleRow Then
                Return New JobHelperResult($"{errorMessage}{vbCrLf}{vbCrLf}{levelCacheItem.SingleRowDataErrorMessage}", Nothing)
            End If

            Dim currentAzureLevel_Name As String = levelCacheItem.Data.Rows(0).Field(Of String)("LevelName")

            ' The level name travels in the result's Information property, which SetAzureLevel
            ' compares against the requested level.
            Return New JobHelperResult(Nothing, currentAzureLevel_Name, Nothing, Nothing)
        End Function
    End Class

End Namespace
