Imports QUAVIRA.Common.Enums
Imports System.IO
Imports System.Text.RegularExpressions
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports Azure
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports Azure.Storage.Blobs.Specialized

Namespace Helpers
	''' <summary>
	''' Helper class to handle files on BLOB Storage Servers
	''' </summary>
	Public Class BlobStorageHelper

#Region " Properties "
		Private ReadOnly _remoteServerID As Integer?
		Private _connectionString As String
		Private _containerName As String
		Private _blobServiceClient As BlobServiceClient
		Private _remoteServerRow As DataRow

		Private Const DEFAULT_CONTAINER_NAME As String = "files"
#End Region

#Region " Constructors "
		''' <summary>
		''' Initialises an instance of the <see cref="BlobStorageHelper" /> class.
		''' </summary>
		''' <param name="remoteServerID">ID of the Remote Server Record on APPDB that defines the server to use</param>
		''' <param name="containerName">Container Name on BLOB Storage Server to use (will default to 'files' on live servers and app name on test servers if not provided)</param>
		Public Sub New(remoteServerID As Integer?, Optional containerName As String = Nothing)
			_remoteServerID = remoteServerID
			_containerName = containerName
		End Sub

		''' <summary>
		''' Initialises an instance of the <see cref="BlobStorageHelper" /> class.
		''' </summary>
		''' <param name="remoteServerRow">DataRow for the remote server record for the server to use (defined on APPDB)</param>
		''' <param name="containerName">Container Name on BLOB Storage Server to use (will default to 'files' on live servers and app name on test servers if not provided)</param>
		Public Sub New(remoteServerRow As DataRow, Optional containerName As String = Nothing)
			_remoteServerRow = remoteServerRow
			_containerName = containerName
		End Sub
#End Region

#Region " Properties "
		Public Structure MetadataItem
			Public Name As String
			Public Value As String

			Public Sub New(name As String, value As String)
				Me.Name = name
				Me.Value = value
			End Sub
		End Structure

		Public Enum UploadStatus
			Success
			FileExists
		End Enum
#End Region

#Region " Public Methods "
		''' <summary>
		''' Initialises the BLOB Storage Server connection
		''' </summary>
		''' <param name="AddInfo"></param>
		Public Function Initialise(Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult
			' Build the Cloud Storage Credentials
			AddInfo?.Invoke($"Building Cloud Storage Credentials ...", True)
			Dim result As JobHelperResult = GetStorageAccount()
			If result.IsCriticalError Then Return result

			' Create the Connection
			AddInfo?.Invoke("Connecting to Cloud Storage ...", True)
			result = CreateCloudBlobClient()
			If result.IsCriticalError Then Return result

			Return New JobHelperResult()
		End Function

		''' <summary>
		''' Uploads a file to the BLOB Storage Server
		''' </summary>
		''' <param name="blobName"></param>
		''' <param name="sourceFilePath"></param>
		''' <param name="stream"></param>
		''' <param name="metadataItems">List containing the Metadata items (Name and Value)</param>
		''' <param name="deleteSourceFile">If source file is not required once uploaded, set to True</param>
		''' <returns></returns>
		Public Function UploadFile(blobName As String, Optional sourceFilePath As String = Nothing, Optional stream As Stream = Nothing, Optional metadataItems As List(Of MetadataItem) = Nothing, Optional deleteSourceFile As Boolean = False, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult
			Dim result As JobHelperResult
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				' Get the BLOB Service Client (if not already set up)
				If _blobServiceClient Is Nothing Then
					result = Initialise(AddInfo)
					If result.IsCriticalError Then Return result
				End If

				' Create the Container if it doesn't exist
				Dim containerClient As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)
				containerClient.CreateIfNotExists()

				' Create the BlobClient
				Dim blob As BlobClient = containerClient.GetBlobClient(blobName)

				' Check if the blob exists already
				If blob.Exists().Value Then Return New JobHelperResult("A file already exists at this location", Nothing, False, UploadStatus.FileExists)

				' Upload to the BLOB Storage Server
				If sourceFilePath IsNot Nothing Then
					blob.Upload(sourceFilePath)
				Else
					blob.Upload(stream)
				End If

				If metadataItems IsNot Nothing Then
					' Upload Metadata
					Dim metadata As New Dictionary(Of String, String)
					For Each item As MetadataItem In metadataItems
						metadata(item.Name) = item.Value
					Next
					blob.SetMetadata(metadata)
				End If

				If sourceFilePath IsNot Nothing AndAlso deleteSourceFile Then
					File.Delete(sourceFilePath)
				End If

				Return New JobHelperResult(Nothing, Nothing, False, UploadStatus.Success)
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while uploading the file '{Path.GetFileName(sourceFilePath)}'"
				GeneralHelpers.LogError("Blob File Upload Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Source File: '{sourceFilePath}'{vbNewLine}{vbNewLine}Blob Name: '{blobName}'", ex)
				Return New JobHelperResult(errorMessage)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Downloads a file from the BLOB Storage Server to the local file system
		''' </summary>
		''' <param name="blobName">Name of the file to download (can include the folder if required)</param>
		''' <param name="fileName">Name of the file to use when saving locally (without extension)</param>
		''' <param name="fileExtension">Extension for file to use when saving locally (with . e.g. '.pdf')</param>
		''' <param name="fileFolder">Folder on local file system to save file (if not provided, uses a folder in the temp path)</param>
		''' <param name="AddInfo"></param>
		''' <returns>Result: Exception - catches all exceptions and logs them (Critical)
		''' Information: file path of the downloaded file (local file system)
		''' </returns>
		Public Function DownloadFile(blobName As String, fileName As String, fileExtension As String, Optional fileFolder As String = Nothing, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				' Get the Blob provided it exists
				Dim blobResult As (JobHelperResult, BlobClient) = GetBlob(blobName, AddInfo)
				Dim result As JobHelperResult = blobResult.Item1
				Dim blob As BlobClient = blobResult.Item2
				If result.IsCriticalError Then Return result

				' Check the File Folder
				fileFolder = If(fileFolder, Path.Combine(Path.GetTempPath, RENNONOR.AppNamespace, _containerName))
				Dim existingFile As FileInfo

				' Remove existing file
				Dim filePath As String = Path.Combine(fileFolder, $"{fileName}{fileExtension}")
				If File.Exists(filePath) Then
					existingFile = New FileInfo(filePath) With {.IsReadOnly = False}
					File.Delete(filePath)
				End If

				' Ensure directory exists
				If Not Directory.Exists(fileFolder) Then Directory.CreateDirectory(fileFolder)

				' Download the files to the local file system
				blob.DownloadTo(filePath)
				Return New JobHelperResult(Nothing, information:=filePath)
			Catch ex As IOException
				Dim errorMessage As String = $"An error occurred while downloading the file: Please ensure the file and its viewing application are closed."
				GeneralHelpers.LogError("Blob File Download Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'{vbNewLine}{vbNewLine}File Folder: '{fileFolder}'", ex)
				Return New JobHelperResult(errorMessage)
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while downloading the file"
				GeneralHelpers.LogError("Blob File Download Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'{vbNewLine}{vbNewLine}File Folder: '{fileFolder}'", ex)
				Return New JobHelperResult(errorMessage)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function

		Public Function DownloadMemoryStream(blobName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, MemoryStream)
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				' Get the Blob provided it exists
				Dim blobResult As (JobHelperResult, BlobClient) = GetBlob(blobName, AddInfo)
				Dim result As JobHelperResult = blobResult.Item1
				Dim blob As BlobClient = blobResult.Item2
				If result.IsCriticalError Then Return (result, Nothing)

				' Download the files to a MemoryStream
				Dim ms As New MemoryStream()
				blob.DownloadTo(ms)
				Return (New JobHelperResult(), ms)
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while downloading the file"
				GeneralHelpers.LogError("Blob File Download Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'", ex)
				Return (New JobHelperResult(errorMessage), Nothing)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Deletes a file from the BLOB Storage Server
		''' </summary>
		''' <param name="blobName">Name of the blob to delete (including folder path if required)</param>
		''' <param name="AddInfo">Progress Bar Info</param>
		''' <returns></returns>
		Public Function DeleteFile(blobName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				' Get the BLOB Service Client (if not already set up)
				If _blobServiceClient Is Nothing Then
					Dim result As JobHelperResult = Initialise(AddInfo)
					If result.IsCriticalError Then Return result
				End If

				' Create the BlobContainerClient
				Dim containerClient As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)

				' Create the BlobClient and Delete the Blob
				Dim blob As BlobClient = containerClient.GetBlobClient(blobName)
				blob.DeleteIfExists()

				Return New JobHelperResult()
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while deleting the file"
				GeneralHelpers.LogError("Blob File Delete Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'", ex)
				Return New JobHelperResult(errorMessage)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Gets the Metadata Value based on Key name
		''' </summary>
		''' <param name="blobName">Name of the blob to check (including folder path if required)</param>
		''' <param name="keyName">Name of the Key to find</param>
		''' <param name="AddInfo"></param>
		''' <returns></returns>
		Public Function GetMetaData(blobName As String, keyName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, String)
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				Dim blobResult As (JobHelperResult, BlobClient) = GetBlob(blobName, AddInfo)
				Dim result As JobHelperResult = blobResult.Item1
				Dim blob As BlobClient = blobResult.Item2
				If result.IsCriticalError Then Return (result, Nothing)

				Dim value As String = Nothing
				Dim p As BlobProperties = blob.GetProperties()
				For Each kvp As KeyValuePair(Of String, String) In p.Metadata
					If kvp.Key = keyName Then
						value = kvp.Value
						Exit For
					End If
				Next

				Return (New JobHelperResult(), value)
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while getting file info"
				GeneralHelpers.LogError("Blob File Metadata Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'{vbNewLine}{vbNewLine}Key Name: '{keyName}'", ex)
				Return (New JobHelperResult(errorMessage), Nothing)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function
		''' <summary>
		''' Creates a list of file names from the storage container of the BLOB Storage Server
		''' </summary>
		''' <param name="AddInfo"></param>
		''' <returns></returns>
		Public Function GetBlobList(Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, List(Of String))
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				' Define the list object that will contain the data
				Dim blobFiles As New List(Of String)

				' Get the BLOB Service Client (if not already set up)
				If _blobServiceClient Is Nothing Then
					Dim result As JobHelperResult = Initialise(AddInfo)
					If result.IsCriticalError Then Return (result, Nothing)
				End If

				AddInfo?.Invoke($"Connecting to Storage Container: {_containerName} ...", True)

				' Get the BLOB Container
				Dim containerClient As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)

				' Check if the Container exists (if not return empty list)
				Dim containerExists As Boolean = containerClient.Exists().Value
				If Not containerExists Then Return (New JobHelperResult(), blobFiles)

				' Loop through all the blobs and add the name to the list
				For Each item As BlobItem In containerClient.GetBlobs()
					blobFiles.Add(item.Name)
				Next

				Return (New JobHelperResult(), blobFiles)
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while getting the file list"
				GeneralHelpers.LogError("Blob File List Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, Nothing, ex)
				Return (New JobHelperResult(errorMessage), Nothing)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Copies a blob with a new name
		''' </summary>
		''' <param name="blobName">Name of the newly created Blob</param>
		''' <param name="sourceBlobName">Name of the source Blob</param>
		''' <param name="AddInfo">Progress Bar Info</param>
		''' <returns></returns>
		Public Function CopyBlob(blobName As String, sourceBlobName As String, Optional metadataItems As List(Of MetadataItem) = Nothing, Optional AddInfo As Action(Of String, Boolean) = Nothing) As JobHelperResult
			Try
				RENNONOR.ShowProcessHourGlass?.Invoke()

				' Download the source file
				Dim result As JobHelperResult = DownloadFile(sourceBlobName, "temp", ".tmp", AddInfo:=AddInfo)
				If result.IsCriticalError Then Return result

				' Upload the new file
				Dim tempFilePath As String = result.Information
				result = UploadFile(blobName, tempFilePath, metadataItems:=metadataItems, deleteSourceFile:=True)
				If tempFilePath IsNot Nothing AndAlso File.Exists(tempFilePath) Then File.Delete(tempFilePath)
				If result.IsCriticalError Then Return result

				Return result
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while copying the file"
				GeneralHelpers.LogError("Blob File Copy Error", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Source Blob: '{sourceBlobName}'{vbNewLine}{vbNewLine}Blob Name: '{blobName}'", ex)
				Return New JobHelperResult(errorMessage)
			Finally
				RENNONOR.HideProcessHourGlass?.Invoke()
			End Try
		End Function

#End Region

#Region " Private Methods "
		''' <summary>
		''' Gets a storage account
		''' </summary>
		''' <returns></returns>
		Private Function GetStorageAccount() As JobHelperResult
			Try
				' Get the Remote Server record
				If _remoteServerID Is Nothing AndAlso _remoteServerRow Is Nothing Then
					Dim errorMessage As String = "The Blob Storage Remote Server has not been defined"
					GeneralHelpers.LogError("Blob Storage Remote Server not configured", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage)
					Return New JobHelperResult(errorMessage)
				End If

				If _remoteServerID IsNot Nothing Then
					Dim result As CacheItem = RENNONOR.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
					If Not result.Success Then Return New JobHelperResult(result.UserErrorMessage(Nothing))

					If Not GeneralHelpers.IsSingleRow(result.Data) Then
						Dim errorMessage As String = "The Blob Storage Remote Server record could not be found"
						GeneralHelpers.LogError("Blob Storage Remote Server record not found", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, result.ParameterText)
						Return New JobHelperResult(errorMessage)
					End If

					_remoteServerRow = result.Data.Rows(0)
				End If

				Dim isSecure As Boolean = _remoteServerRow.Field(Of Boolean)(RemoteServer.Fields.ISSECURE)
				Dim httpType As String = $"http{If(isSecure, "s", "")}"
				Dim userName As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.USERNAME)
				Dim key As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)
				Dim serverName As String = _remoteServerRow.Field(Of String)(RemoteServer.Fields.SERVERNAME)
				Dim port As Integer? = _remoteServerRow.Field(Of Integer?)(RemoteServer.Fields.PORT)
				Dim portString As String = If(port Is Nothing, "", $":{port}")

				' Create the Connection String
				_connectionString = $"DefaultEndpointsProtocol={httpType};AccountName={userName};AccountKey={key};"
				If serverName <> "blob.core.windows.net" Then
					_connectionString &= $"BlobEndpoint={httpType}://{serverName}{portString}/{userName};"
				End If

				' Determine the container to use
				If _containerName Is Nothing Then
					If RENNONOR.DataLayer.IsLiveServer Then
						_containerName = DEFAULT_CONTAINER_NAME
					Else
						_containerName = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database.ToLower.Replace("_", "")
					End If
				End If
			Catch ex As Exception
				Dim errorMessage As String = $"An error occurred while connecting to the Blob Storage Server"
				Dim safeConnectionString As String = If(_connectionString Is Nothing, Nothing, Regex.Replace(_connectionString, "AccountKey=[^;]*", "AccountKey=****"))
				GeneralHelpers.LogError("Blob Storage Server connection failure", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, safeConnectionString, ex)
				Return New JobHelperResult(errorMessage)
			End Try
			Return New JobHelperResult()
		End Function

		''' <summary>
		''' Tests if the blob exists before returning the Blob Client
		''' </summary>
		''' <param name="blobName"></param>
		''' <returns></returns>
		Private Function GetBlob(blobName As String, Optional AddInfo As Action(Of String, Boolean) = Nothing) As (JobHelperResult, BlobClient)
			' Get the BLOB Service Client (if not already set up)
			If _blobServiceClient Is Nothing Then
				Dim result As JobHelperResult = Initialise(AddInfo)
				If result.IsCriticalError Then Return (result, Nothing)
			End If

			' Create the BlobContainerClient
			Dim containerClient As BlobContainerClient = _blobServiceClient.GetBlobContainerClient(_containerName)

			' Create the BlobClient
			Dim blob As BlobClient = containerClient.GetBlobClient(blobName)

			' Check if the blob exists
			Dim blobExists As Boolean = blob.Exists().Value
			If Not blobExists Then
				Dim errorMessage As String = $"An error occurred while getting the file: The file does not exist"
				GeneralHelpers.LogError("Blob File could not be found", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'")
				Return (New JobHelperResult(errorMessage), Nothing)
			End If

			' Check the blob's tags for the malware scan result (if on live server)
			If RENNONOR.DataLayer.IsLiveServer Then
				Dim malwareScanned As Boolean
				For Each tag As KeyValuePair(Of String, String) In blob.GetTags().Value.Tags
					If tag.Key = "Malware Scanning scan result" Then
						malwareScanned = True

						If tag.Value = "Malicious" Then
							' This is malware so can never be used
							Dim errorMessage As String = "This file has been identified as malware or spam and cannot be opened"
							GeneralHelpers.LogError("Malware Identified", DAL.Constants.Enums.ErrorType.MalwareIdentified, errorMessage, Nothing, $"Blob Name: '{blobName}'")
							Return (New JobHelperResult(errorMessage), Nothing)
						ElseIf tag.Value <> "No threats found" Then
							Dim errorMessage As String
							If tag.Value.Contains("the requested blob is protected by password") Then
								errorMessage = "This file is password protected and cannot be automatically scanned for malware. All files must be malware scanned before they can be opened."
							Else
								errorMessage = "Malware scanning failed for this file, the file must be manually scanned before it can be opened."
							End If
							GeneralHelpers.LogError("Blob File malware scan failed", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, tag.Value, $"Blob Name: '{blobName}'")
							Return (New JobHelperResult(errorMessage), Nothing)
						End If
					End If
				Next

				If Not malwareScanned Then
					' This file isn't ready to open yet, please try later
					Dim errorMessage As String = "This file has not yet been scanned for malware, please try again later."
					GeneralHelpers.LogError("Blob File not malware scanned", DAL.Constants.Enums.ErrorType.FileManagementError, errorMessage, Nothing, $"Blob Name: '{blobName}'")
					Return (New JobHelperResult(errorMessage), Nothing)
				End If
			End If

			Return (New JobHelperResult(), blob)
		End Function

		''' <summary>
		''' Creates the Cloud Blob Client from the connection string
		''' </summary>
		''' <returns></returns>
		Private Function CreateCloudBlobClient() As JobHelperResult
			Try
				_blobServiceClient = New BlobServiceClient(_connectionString)
			Catch ex As Exception
				Return New JobHelperResult($"An error occurred while creating Cloud Blob Client:{vbNewLine}{vbNewLine}{ex.Message}")
			End Try

			Return New JobHelperResult()
		End Function

#End Region

	End Class
End Namespace
