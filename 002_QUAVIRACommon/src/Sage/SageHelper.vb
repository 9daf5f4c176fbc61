' Moves customer, supplier and transaction data between a Sage 50 company, reached through an
' IService and a separately started Sage50API process, and the application's SQL tables.
' OpenConnection starts that process if needed and stores a key in _key, which every later get and
' post call passes to the service. CloseConnection closes the connection and ends the process. The
' import methods pull rows from the service and either save them one at a time through DataLayer
' procedures or bulk copy them, as for transactions. The export methods read export tables, post
' each row and record rejected rows through error procedures. Failures come back as
' JobHelperResult messages, except exceptions raised outside a Try and anything in
' CloseConnection, which returns nothing.
Imports System.Data.SqlClient
Imports Sage50Helper.SageConstants
Imports Sage50Helper
Imports Sage50API
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Sage
''' <summary>
''' Each instance holds one service reference and one key, so each instance tracks its own
''' connection, and the key is shared by all of the instance's get and post methods.
''' </summary>
Public Class SageHelper

    ''' <summary>
    ''' Obtained once in the constructor and used for every open, close, get and post call; ReadOnly
    ''' keeps the same service for the whole life of the instance.
    ''' </summary>
    Private ReadOnly _service As IService
    ''' <summary>
    ''' Key returned by the service's OpenConnection; it is Nothing until an open succeeds, and the
    ''' get and post methods pass it as it stands without checking it.
    ''' </summary>
    Private _key As String
    ''' <summary>
    ''' Executable started by OpenConnection when no Sage50API process is found. It is separate from
    ''' the configured SAGEAPPLICATIONPATH, which is only handed to the service's OpenConnection.
    ''' </summary>
    Private Const APPLICATION_PATH = "C:\Program Files (x86)\Cloud Street\Sage 50 API\Sage50API.exe"
    ''' <summary>
    ''' Number of rows between progress reports in the import loops; a larger value means fewer
    ''' AddInfo calls.
    ''' </summary>
    Private Const GET_UI_UPDATE_INTERVAL As Integer = 100
    ''' <summary>
    ''' Number of rows between progress reports in the export and transaction posting loops; for
    ''' example, 25 rows report at 10, 20 and 25.
    ''' </summary>
    Private Const POST_UI_UPDATE_INTERVAL As Integer = 10
    ''' <summary>
    ''' Compared exactly and case-sensitively with each export row's SAGEACTION column when posting
    ''' customers and suppliers.
    ''' </summary>
    Private Const SAGEACTION_INSERT As String = "Insert"
    Private Const SAGEACTION_UPDATE As String = "Update"

    ''' <summary>
    ''' The service is fetched here, once, so all calls on this instance go to the same service
    ''' object.
    ''' </summary>
    Public Sub New()

        _service = Application.GetService()

    End Sub

    ''' <summary>
    ''' Runs the six export-population procedures in a fixed order and stops at the first one that
    ''' fails, because each later call runs only while currentResult.Success holds. If the supplier
    ''' procedure fails, the sales invoice, client receipt, supplier invoice and journal procedures
    ''' never run, and the supplier procedure's ExtendedErrorMessage becomes CriticalErrorMessage.
    ''' Procedures that already ran are not undone here. There is no Try, so an exception from any
    ''' procedure reaches the caller.
    ''' </summary>
    Public Function PopulateExportTables() As Structures.JobHelperResult

        Dim currentResult As DAL.Framework.ProcResult
        ' Starts as an all-Nothing result, the form every method here returns on success; only a
        ' failure below sets its message.
        Dim result As New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

        currentResult = DataLayer.Sage_PopulateExportCustomer.Execute()

        If (currentResult.Success) Then
            currentResult = DataLayer.Sage_PopulateExportSupplier.Execute()
        End If

        If (currentResult.Success) Then
            currentResult = DataLayer.Sage_PopulateExportSalesInvoice.Execute()
        End If

        If (currentResult.Success) Then
            currentResult = DataLayer.Sage_PopulateExportClientReceipt.Execute()
        End If

        If (currentResult.Success) Then
            currentResult = DataLayer.Sage_PopulateExportSupplierInvoice.Execute()
        End If

        If (currentResult.Success) Then
            currentResult = DataLayer.Sage_PopulateExportJournal.Execute()
        End If

        If (Not currentResult.Success) Then
            result.CriticalErrorMessage = currentResult.ExtendedErrorMessage
        End If

        Return result

    End Function

    ''' <summary>
    ''' Confirms that this machine is the one configured as the Sage server by comparing its DNS
    ''' host name with SAGESERVERNAME from the first configuration row. There is no Try, so an
    ''' exception, such as Rows(0) on an empty configuration table, reaches the caller instead of
    ''' becoming a message.
    ''' </summary>
    Public Function ValidateLocalMachine() As Structures.JobHelperResult

        Dim sageSchedulerConfigurationResult As DAL.Framework.CacheItem = DataLayer.Config.Get(Nothing)

        If (Not sageSchedulerConfigurationResult.Success) Then
            Return New Structures.JobHelperResult(sageSchedulerConfigurationResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        Dim SageServerName As String = sageSchedulerConfigurationResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SAGESERVERNAME)

        ' This check must come before the ToUpper call below, which would throw on a Nothing
        ' server name.
        If (SageServerName Is Nothing) Then
            Return New Structures.JobHelperResult(String.Format("{0} validating the Local Machine: Sage Scheduler has not been configured", AN_ERROR_OCCURRED_WHILE), Nothing, Nothing, Nothing, Nothing)
        End If

        ' Both sides are upper-cased, so "sage01" and "SAGE01" match; any other difference fails,
        ' for example "sage01.local" against "SAGE01".
        If ((Net.Dns.GetHostName()).ToUpper <> SageServerName.ToUpper()) Then
            Return New Structures.JobHelperResult(String.Format("{0} validating the Local Machine: This Scheduler is not configured as the Sage Server", AN_ERROR_OCCURRED_WHILE), Nothing, Nothing, Nothing, Nothing)
        End If

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' If the bridge is already running, its existing connection is closed first so a new one is
    ''' opened. Otherwise the bridge is started. Either way, _key is replaced by the key from this
    ''' call once the open succeeds; a failed open is returned as the result's message. Exceptions
    ''' are caught and returned the same way.
    ''' </summary>
    Public Function OpenConnection() As Structures.JobHelperResult

        ' Configuration is read before the Try, so a failed read comes back as a message, but an
        ' exception from the Rows(0) reads below reaches the caller.
        Dim configurationResult As DAL.Framework.CacheItem = DataLayer.Config.Get(Nothing)

        If (Not configurationResult.Success) Then
            Return New Structures.JobHelperResult(configurationResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        Dim SageApplicationPath As String = configurationResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SAGEAPPLICATIONPATH)
        Dim SageCompanyName As String = configurationResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SAGECOMPANYNAME)

        Try

            Dim sageResult As SageAPIResult

            ' Check if Sage API is already open

            If (IsSageAPIRunning()) Then

                ' If open close the connection
                sageResult = _service.CloseConnection()

                ' Sage 50 database only available during specific times such as when zero invoices are being posted
                If (sageResult.IsCriticalError) Then
                    ' When closing the running connection fails, no new open is attempted and _key
                    ' keeps whatever value it had.
                    Return New Structures.JobHelperResult(sageResult.CriticalErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

            Else

                ' If closed open the Sage API 
                ' Start process
                Dim fi As New ProcessStartInfo(APPLICATION_PATH)
                ' UseShellExecute must be False for CreateNoWindow to take effect, because
                ' CreateNoWindow applies only to processes started directly.
                fi.CreateNoWindow = True
                fi.UseShellExecute = False
                ' The returned Process object is not kept; the check below looks for the process
                ' by name instead.
                Process.Start(fi)
                ' Waits a fixed ten seconds (10000 ms) with no polling, so a process that takes
                ' longer to appear fails the check below.
                Threading.Thread.Sleep(10000)

                ' Make sure Sage API is now running 
                If (Not IsSageAPIRunning()) Then

                    ' The check is by name only, so a process that started and then exited within
                    ' the wait also ends up here.
                    Return New Structures.JobHelperResult("Unable to start Sage API", Nothing, Nothing, Nothing, Nothing)

                End If

            End If

            ' Open connection
            sageResult = _service.OpenConnection(SageApplicationPath,
                                                 SageCompanyName,
                                                 configurationResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SAGELOGINUSERNAME),
                                                 configurationResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SAGELOGINPASSWORD))

            ' A failed open returns the service's own message and leaves _key as it was, so _key
            ' may still hold the key from an earlier successful open.
            If (sageResult.IsCriticalError) Then
                Return New Structures.JobHelperResult(sageResult.CriticalErrorMessage, Nothing, Nothing, Nothing, Nothing)
            End If

            ' Returns POST key - use in further calls to Interop
            _key = sageResult.Key

        Catch ex As Exception

            ' Covers starting the process, the waits, the checks and the service calls.
            ' Process.Start throws when the file at APPLICATION_PATH does not exist, and that
            ' exception's message is returned here.
            Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)

        End Try

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Closes the service connection, kills the Sage50API process and then waits ten seconds; it
    ''' does nothing when no such process is running. As a Sub, it reports neither a failed close
    ''' nor any other outcome to the caller.
    ''' </summary>
    Public Sub CloseConnection()

        ' Check if Sage API is already open
        If (IsSageAPIRunning()) Then

            ' If open close the connection and give time to shutdown
            Dim SageAPIResult = _service.CloseConnection()

            ' Sage 50 database only available during specific times such as when zero invoices are being posted
            If (SageAPIResult.IsCriticalError) Then
                ' After a failed close, the process is left running and no wait happens, so a
                ' later OpenConnection finds the process and tries the close again before opening.
                Exit Sub
            End If

            ' Kill any existing Sage API processes
            IsSageAPIRunning(True)

            ' Give the Sage API time to shut down
            Threading.Thread.Sleep(10000)

        End If

    End Sub

    ''' <summary>Get customer data from Sage</summary>
    ''' <param name="AddInfo">Delegate to show user status message</param>
    ''' <returns>Result object</returns>
    Friend Function PopulateCustomersFromSage(AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim rowCount As Integer
        Dim iterationCount As Integer
        Dim sageResult As SageAPIResult
        Dim result As DAL.Framework.ProcResult

        Try

            sageResult = _service.GetCustomers(_key)

            If sageResult.IsCriticalError Then
                Return New Structures.JobHelperResult(sageResult.CriticalErrorMessage, Nothing, Nothing, Nothing, Nothing)
            End If

            ' Data is used without a null check, so a non-critical result must carry a table; a
            ' Nothing Data throws here and is reported through the Catch.
            For Each dataRow As DataRow In sageResult.Data.Rows

                rowCount += 1
                iterationCount += 1

                result = DataLayer.Sage_ImportCustomer.Save(dataRow.Field(Of String)("ACCOUNT_REF"),
                                                            dataRow.Field(Of String)("ADDRESS_1"),
                                                            dataRow.Field(Of String)("ADDRESS_2"),
                                                            dataRow.Field(Of String)("ADDRESS_3"),
                                                            dataRow.Field(Of String)("ADDRESS_4"),
                                                            dataRow.Field(Of String)("ADDRESS_5"),
                                                            dataRow.Field(Of String)("BANK_ACCOUNT_NAME"),
                                                            dataRow.Field(Of String)("BANK_ACCOUNT_NUMBER"),
                                                            dataRow.Field(Of String)("BANK_ADDRESS_1"),
                                                            dataRow.Field(Of String)("BANK_NAME"),
                                                            dataRow.Field(Of String)("BANK_SORT_CODE"),
                                                            dataRow.Field(Of String)("CONTACT_NAME"),
                                                            dataRow.Field(Of String)("COUNTRY_CODE"),
                                                            dataRow.Field(Of Double?)("CREDIT_LIMIT"),
                                                            dataRow.Field(Of Short?)("CURRENCY"),
                                                            dataRow.Field(Of String)("DEF_NOM_CODE"),
                                                            dataRow.Field(Of String)("DEF_TAX_CODE"),
                                                            dataRow.Field(Of Short?)("DEPT_NUMBER"),
                                                            dataRow.Field(Of String)("FAX"),
                                                            dataRow.Field(Of String)("NAME"),
                                                            dataRow.Field(Of String)("TELEPHONE"),
                                                            dataRow.Field(Of String)("TELEPHONE_2"),
                                                            dataRow.Field(Of Short?)("TERMS_AGREED_FLAG"),
                                                            dataRow.Field(Of String)("VAT_REG_NUMBER"))

                If (Not result.Success) Then
                    Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

                ' Both counters rise together, but iterationCount is reset at each report, so the
                ' Mod test fires every 100 rows, and the Rows.Count test adds a final report. For
                ' example, 250 rows report "Customer: 100/250 ", "Customer: 200/250 " and
                ' "Customer: 250/250 ".
                If iterationCount Mod GET_UI_UPDATE_INTERVAL = 0 OrElse rowCount = sageResult.Data.Rows.Count Then
                    AddInfo.Invoke(UpdateProgress("Customer", rowCount, sageResult.Data.Rows.Count, ""), False)
                    iterationCount = 0
                End If

            Next

        Catch ex As Exception

            Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)

        End Try

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>Get supplier data from Sage</summary>
    ''' <param name="AddInfo">Delegate to show user status message</param>
    ''' <returns>Result object</returns>
    Friend Function PopulateSuppliersFromSage(AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim rowCount As Integer
        Dim iterationCount As Integer
        Dim sageResult As SageAPIResult
        Dim result As DAL.Framework.ProcResult

        Try

            sageResult = _service.GetSuppliers(_key)

            If sageResult.IsCriticalError Then
                Return New Structures.JobHelperResult(sageResult.CriticalErrorMessage, Nothing, Nothing, Nothing, Nothing)
            End If

            For Each dataRow As DataRow In sageResult.Data.Rows

                rowCount += 1
                iterationCount += 1

                result = DataLayer.Sage_ImportSupplier.Save(dataRow.Field(Of String)("ACCOUNT_REF"),
                                                            dataRow.Field(Of String)("ADDRESS_1"),
                                                            dataRow.Field(Of String)("ADDRESS_2"),
                                                            dataRow.Field(Of String)("ADDRESS_3"),
                                                            dataRow.Field(Of String)("ADDRESS_4"),
                                                            dataRow.Field(Of String)("ADDRESS_5"),
                                                            dataRow.Field(Of String)("BANK_ACCOUNT_NAME"),
                                                            dataRow.Field(Of String)("BANK_ACCOUNT_NUMBER"),
                                                            dataRow.Field(Of String)("BANK_ADDRESS_1"),
                                                            dataRow.Field(Of String)("BANK_NAME"),
                                                            dataRow.Field(Of String)("BANK_SORT_CODE"),
                                                            dataRow.Field(Of String)("CONTACT_NAME"),
                                                            dataRow.Field(Of String)("COUNTRY_CODE"),
                                                            dataRow.Field(Of Double?)("CREDIT_LIMIT"),
                                                            dataRow.Field(Of Short?)("CURRENCY"),
                                                            dataRow.Field(Of String)("DEF_NOM_CODE"),
                                                            dataRow.Field(Of String)("DEF_TAX_CODE"),
                                                            dataRow.Field(Of Short?)("DEPT_NUMBER"),
                                                            dataRow.Field(Of String)("FAX"),
                                                            dataRow.Field(Of String)("NAME"),
                                                            dataRow.Field(Of String)("TELEPHONE"),
                                                            dataRow.Field(Of String)("TELEPHONE_2"),
                                                            dataRow.Field(Of String)("TERMS"),
                                                            dataRow.Field(Of Short?)("TERMS_AGREED_FLAG"),
                                                            dataRow.Field(Of String)("VAT_REG_NUMBER"))

                If (Not result.Success) Then
                    Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

                If iterationCount Mod GET_UI_UPDATE_INTERVAL = 0 OrElse rowCount = sageResult.Data.Rows.Count Then
                    AddInfo.Invoke(UpdateProgress("Supplier", rowCount, sageResult.Data.Rows.Count, ""), False)
                    iterationCount = 0
                End If

            Next

        Catch ex As Exception

            Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)

        End Try

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>Get transaction data from Sage</summary>
    ''' <param name="AddInfo">Delegate to show user status message</param>
    ''' <returns>Result object</returns>
    Friend Function PopulateTransactionsFromSage(AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim sageResult As SageAPIResult
        Dim result As Structures.JobHelperResult

        Try

            sageResult = _service.GetTransactions(_key)

            If (sageResult.IsCriticalError) Then
                Return New Structures.JobHelperResult(sageResult.CriticalErrorMessage, Nothing, Nothing, Nothing, Nothing)
            End If

            If (sageResult.Data.Rows.Count > 0) Then
                AddInfo.Invoke("Importing Transactions ...", False)

                ' The service's column names must match columns of dbo.Sage_ImportTransaction,
                ' because SQLBulkCopy maps each column to a destination column with the same name.
                result = SQLBulkCopy("Sage_ImportTransaction", sageResult.Data)

                If (result.IsCriticalError) Then
                    Return result
                End If

                AddInfo.Invoke("Import Complete", False)

            End If

        Catch ex As Exception

            Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)

        End Try

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Send customers to Sage
    ''' </summary>
    ''' <param name="AddInfo">Interface to simulate property setter format allowing current value to be updated and the status bar message to also be updated but only if the process takes longer than 1 second</param>
    ''' <returns></returns>
    Public Function SendCustomersToSage(AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim rowCount As Integer = 0
        Dim iterationCount As Integer = 0
        Dim errors As Integer = 0

        ' New records to be posted to Sage
        Dim customerResult As DAL.Framework.CacheItem = DataLayer.Sage_ExportCustomer.Get()

        If (Not customerResult.Success) Then
            Return New Structures.JobHelperResult(customerResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        ' The count is announced even when it is zero; with zero rows the loop never runs and no
        ' progress line follows.
        AddInfo.Invoke(String.Format("Posting {0} Customers ...", customerResult.Data.Rows.Count), True)

        For Each dataRow As DataRow In customerResult.Data.Rows

            rowCount += 1
            iterationCount += 1

            ' Post the new customers to Sage
            Dim sageResult As SageAPIResult

            Try

                ' The second argument is True only when SAGEACTION equals "Insert"; "Update", any
                ' other text or a null value gives False. CURRENCY is read as a non-nullable
                ' Short, so a null CURRENCY throws inside this Try and ends the whole run.
                sageResult = _service.PostCustomer(_key,
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.SAGEACTION) = SAGEACTION_INSERT,
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.ACCOUNT_REF),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.NAME),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.ADDRESS_1),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.ADDRESS_2),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.ADDRESS_3),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.ADDRESS_4),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.ADDRESS_5),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.CONTACT_NAME),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.TELEPHONE),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.TELEPHONE_2),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.FAX),
                                                              dataRow.Field(Of Short?)(DAL.Silos.Sage_ExportCustomer.Fields.DEPT_NUMBER),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.DEF_TAX_CODE),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.DEF_NOM_CODE),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.VAT_REG_NUMBER),
                                                              dataRow.Field(Of Short)(DAL.Silos.Sage_ExportCustomer.Fields.CURRENCY),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportCustomer.Fields.COUNTRY_CODE),
                                                              dataRow.Field(Of Double?)(DAL.Silos.Sage_ExportCustomer.Fields.CREDIT_LIMIT),
                                                              dataRow.Field(Of Int32?)(DAL.Silos.Sage_ExportCustomer.Fields.TERMS_AGREED_FLAG))
            Catch ex As Exception
                Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)
            End Try

            If (sageResult.IsCriticalError) Then

                ' The failing row is identified by its own ID column, unlike the transaction path,
                ' which uses the service's ReturnValue.
                Dim updateResult As DAL.Framework.ProcResult = DataLayer.Sage_ExportErrorCustomer.Execute(sageResult.CriticalErrorMessage, dataRow.Field(Of Int32)(DAL.Silos.Sage_ExportCustomer.Fields.ID))

                If (Not updateResult.Success) Then
                    Return New Structures.JobHelperResult(updateResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

                errors = errors + 1

            End If

            ' For example, 25 rows with 2 rejections report at 10, 20 and 25, the last reading
            ' "Customer: 25/25  - 2 Error(s)", with two spaces because UpdateProgress adds one
            ' before the suffix.
            If iterationCount Mod POST_UI_UPDATE_INTERVAL = 0 OrElse rowCount = customerResult.Data.Rows.Count Then
                AddInfo.Invoke(UpdateProgress("Customer", rowCount, customerResult.Data.Rows.Count, If(errors > 0, String.Format(" - {0} Error(s)", errors), "")), False)
                iterationCount = 0
            End If

        Next

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Send suppliers to Sage
    ''' </summary>
    ''' <param name="AddInfo">Interface to simulate property setter format allowing current value to be updated and the status bar message to also be updated but only if the process takes longer than 1 second</param>
    ''' <returns></returns>
    Public Function SendSuppliersToSage(AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim rowCount As Integer = 0
        Dim iterationCount As Integer = 0
        Dim errors As Integer = 0

        ' New records to be posted to Sage
        Dim supplierResult As DAL.Framework.CacheItem = DataLayer.Sage_ExportSupplier.Get()

        If (Not supplierResult.Success) Then
            Return New Structures.JobHelperResult(supplierResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        AddInfo.Invoke(String.Format("Posting {0} Suppliers ...", supplierResult.Data.Rows.Count), True)

        For Each dataRow As DataRow In supplierResult.Data.Rows

            rowCount += 1
            iterationCount += 1

            ' Post the new suppliers to Sage
            Dim sageResult As SageAPIResult

            Try

                sageResult = _service.PostSupplier(_key,
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.SAGEACTION) = SAGEACTION_INSERT,
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.ACCOUNT_REF),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.NAME),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.ADDRESS_1),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.ADDRESS_2),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.ADDRESS_3),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.ADDRESS_4),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.ADDRESS_5),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.CONTACT_NAME),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.TELEPHONE),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.TELEPHONE_2),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.TERMS),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.FAX),
                                                              dataRow.Field(Of Short?)(DAL.Silos.Sage_ExportSupplier.Fields.DEPT_NUMBER),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.DEF_TAX_CODE),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.DEF_NOM_CODE),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.VAT_REG_NUMBER),
                                                              dataRow.Field(Of Integer)(DAL.Silos.Sage_ExportSupplier.Fields.CURRENCY),
                                                              dataRow.Field(Of String)(DAL.Silos.Sage_ExportSupplier.Fields.COUNTRY_CODE),
                                                              dataRow.Field(Of Double?)(DAL.Silos.Sage_ExportSupplier.Fields.CREDIT_LIMIT),
                                                              dataRow.Field(Of Int32?)(DAL.Silos.Sage_ExportSupplier.Fields.TERMS_AGREED_FLAG))
            Catch ex As Exception
                Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)
            End Try

            If (sageResult.IsCriticalError) Then

                Dim updateResult As DAL.Framework.ProcResult = DataLayer.Sage_ExportErrorSupplier.Execute(sageResult.CriticalErrorMessage, dataRow.Field(Of Int32)(DAL.Silos.Sage_ExportSupplier.Fields.ID))

                If (Not updateResult.Success) Then
                    Return New Structures.JobHelperResult(updateResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

                errors = errors + 1

            End If

            If iterationCount Mod POST_UI_UPDATE_INTERVAL = 0 OrElse rowCount = supplierResult.Data.Rows.Count Then
                AddInfo.Invoke(UpdateProgress("Supplier", rowCount, supplierResult.Data.Rows.Count, If(errors > 0, String.Format(" - {0} error(s)", errors), "")), False)
                iterationCount = 0
            End If

        Next

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Send transactions to Sage
    ''' </summary>
    ''' <param name="AddInfo">Interface to simulate property setter format allowing current value to be updated and the status bar message to also be updated</param>
    ''' <returns></returns>
    Public Function SendTransactionsToSage(AddError As Action(Of String), AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim result As Structures.JobHelperResult
        Dim currentResult As DAL.Framework.CacheItem
        Dim procResult As DAL.Framework.ProcResult

        currentResult = DataLayer.Sage_ExportSalesInvoice.Get()

        If (Not currentResult.Success) Then
            Return New Structures.JobHelperResult(currentResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        AddInfo.Invoke(String.Format("Posting {0} Sales Invoices ...", currentResult.Data.Rows.Count), True)

        ' Every category posted from this method passes True for logTransaction, which goes
        ' straight to the service's PostTransaction.
        result = SendTransactionsToSageByType(TransactionCategory.SalesInvoice, currentResult.Data, AddInfo, True)

        If result.IsCriticalError Then
            AddError.Invoke(result.CriticalErrorMessage)
        End If

        currentResult = DataLayer.Sage_ExportClientReceipt.Get()

        If (Not currentResult.Success) Then
            Return New Structures.JobHelperResult(currentResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        AddInfo.Invoke(String.Format("Posting {0} Client Receipts ...", currentResult.Data.Rows.Count), True)

        result = SendTransactionsToSageByType(TransactionCategory.ClientReceipt, currentResult.Data, AddInfo, True)

        If result.IsCriticalError Then
            AddError.Invoke(result.CriticalErrorMessage)
        End If

        currentResult = DataLayer.Sage_ExportSupplierInvoice.Get()

        If (Not currentResult.Success) Then
            Return New Structures.JobHelperResult(currentResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        AddInfo.Invoke(String.Format("Posting {0} Supplier Invoices ...", currentResult.Data.Rows.Count), True)

        result = SendTransactionsToSageByType(TransactionCategory.SupplierInvoice, currentResult.Data, AddInfo, True)

        If result.IsCriticalError Then
            AddError.Invoke(result.CriticalErrorMessage)
        End If

        AddInfo.Invoke("Populating Import Supplier Invoices ...", True)

        ' Runs after the supplier invoice posts whether or not they reported an error through
        ' AddError, and before the journal rows are read.
        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_PopulateImportSupplierInvoice.Execute()

        If (Not procResult.Success) Then
            Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        currentResult = DataLayer.Sage_ExportJournal.Get()

        If (Not currentResult.Success) Then
            Return New Structures.JobHelperResult(currentResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        AddInfo.Invoke(String.Format("Posting {0} Journal Entries ...", currentResult.Data.Rows.Count), True)

        result = SendTransactionsToSageByType(TransactionCategory.Journal, currentResult.Data, AddInfo, True)

        If result.IsCriticalError Then
            AddError.Invoke(result.CriticalErrorMessage)
        End If

        AddInfo.Invoke("Populating Import Journal Entries ...", True)

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_PopulateImportJournal.Execute()

        If (Not procResult.Success) Then
            Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
        End If

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Posts each row of headerData as two parallel lists, column names and string values, so one
    ''' service call covers every category's table layout. Values are converted with ToString, so
    ''' DBNull becomes an empty string and numbers and dates take the current culture's format. A
    ''' rejection is logged through the category's error procedure, and an accepted post is saved
    ''' into Sage_ImportTransaction. An exception, a failed save or a failed error log ends the loop
    ''' with that message.
    ''' </summary>
    Private Function SendTransactionsToSageByType(ByVal transactionCategory As TransactionCategory, ByVal headerData As DataTable, ByVal AddInfo As Action(Of String, Boolean), Optional ByVal logTransaction As Boolean = False) As Structures.JobHelperResult

        Dim rowCount As Integer = 0
        Dim iterationCount As Integer = 0
        Dim errors As Integer = 0
        Dim sageResult As SageAPIResult
        Dim result As DAL.Framework.ProcResult

        For Each dr As DataRow In headerData.Rows

            rowCount += 1
            iterationCount += 1

            Try

                ' Columns and ItemArray follow the same column order, so the two lists pair each
                ' name with its value by index; for example, columns A and B holding 5 and DBNull
                ' send ["A","B"] and ["5",""].
                sageResult = _service.PostTransaction(_key,
                                        headerData.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName).ToList(),
                                        dr.ItemArray.Select(Function(item) item.ToString()).ToList(), transactionCategory, logTransaction)

            Catch ex As Exception
                Return New Structures.JobHelperResult(ex.Message, Nothing, Nothing, Nothing, Nothing)
            End Try

            If sageResult.IsCriticalError Then

                ' The rejected row is identified by the service's ReturnValue, not by a column
                ' read here; any category other than the first three, including Journal, falls to
                ' the journal procedure in the Else branch.
                If (transactionCategory = TransactionCategory.SalesInvoice) Then

                    result = DataLayer.Sage_ExportErrorSalesInvoice.Execute(sageResult.CriticalErrorMessage, sageResult.ReturnValue)

                ElseIf (transactionCategory = TransactionCategory.ClientReceipt) Then

                    result = DataLayer.Sage_ExportErrorClientReceipt.Execute(sageResult.CriticalErrorMessage, sageResult.ReturnValue)

                ElseIf (transactionCategory = TransactionCategory.SupplierInvoice) Then

                    result = DataLayer.Sage_ExportErrorSupplierInvoice.Execute(sageResult.CriticalErrorMessage, sageResult.ReturnValue)

                Else

                    result = DataLayer.Sage_ExportErrorJournal.Execute(sageResult.CriticalErrorMessage, sageResult.ReturnValue)

                End If

                If (Not result.Success) Then
                    Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

                errors = errors + 1

            Else

                ' Each accepted post is saved with the seven SuccessfulTransaction fields the
                ' service returns; a rejected post saves nothing here.
                result = DataLayer.Sage_ImportTransaction.Save(sageResult.SuccessfulTransaction.AccountRef,
                                                   sageResult.SuccessfulTransaction.Details,
                                                   sageResult.SuccessfulTransaction.FirstSplit,
                                                   sageResult.SuccessfulTransaction.InternalRef,
                                                   sageResult.SuccessfulTransaction.InvRef,
                                                   sageResult.SuccessfulTransaction.RecordNumber,
                                                   sageResult.SuccessfulTransaction.Type)

                If (Not result.Success) Then
                    Return New Structures.JobHelperResult(result.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
                End If

            End If

            If iterationCount Mod POST_UI_UPDATE_INTERVAL = 0 OrElse rowCount = headerData.Rows.Count Then
                AddInfo.Invoke(UpdateProgress(transactionCategory.ToString(), rowCount, headerData.Rows.Count, If(errors > 0, String.Format(" - {0} error(s)", errors), "")), False)
                iterationCount = 0
            End If

        Next

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Writes the whole DataTable into dbo.&lt;tableName&gt; and then confirms the write by
    ''' counting the table's rows. Each column is mapped to a destination column with the same name,
    ''' so every source column name must exist in the destination table. The 900-second (15-minute)
    ''' timeout covers the whole write. An exception from the copy or the count comes back as the
    ''' standard error prefix, two line breaks and the exception text.
    ''' </summary>
    Private Function SQLBulkCopy(ByVal tableName As String, ByVal Data As DataTable) As Structures.JobHelperResult

        Try

            Using s As SqlBulkCopy = New SqlBulkCopy(DataLayer.DBConnection.Conn)

                s.DestinationTableName = "dbo." & tableName

                s.BulkCopyTimeout = 900

                For Each column As DataColumn In Data.Columns
                    s.ColumnMappings.Add(column.ColumnName, column.ColumnName)
                Next

                s.WriteToServer(Data)

            End Using

            ' The count covers the whole table, so it matches only when the table held no other
            ' rows: 500 rows written into a table that already held 20 give 520, and the method
            ' reports that no data was inserted. This query names the table without the "dbo."
            ' prefix used for the copy.
            Dim checkRowCountResult As DAL.Framework.CacheItem = DataLayer.ExecuteSqlSelect("SELECT COUNT(*) AS [RowCount] FROM " & tableName, Nothing)

            If (Not checkRowCountResult.Success) Then
                Return New Structures.JobHelperResult(checkRowCountResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing)
            ElseIf (Helpers.GeneralHelpers.IsEmpty(checkRowCountResult.Data)) OrElse (checkRowCountResult.Data.Rows(0).Field(Of Int32)("RowCount") <> Data.Rows.Count) Then
                Return New Structures.JobHelperResult(String.Format("{0} performing Bulk Copy: No data has been inserted", AN_ERROR_OCCURRED_WHILE), Nothing, Nothing, Nothing, Nothing)
            End If

        Catch ex As Exception

            Return New Structures.JobHelperResult(String.Format("{0} performing Bulk Copy:{1}{2}{3}", AN_ERROR_OCCURRED_WHILE, vbNewLine, vbNewLine, ex.Message), Nothing, Nothing, Nothing, Nothing)

        End Try

        Return New Structures.JobHelperResult(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Builds "section: current/total additionalText"; for example, ("Supplier", 30, 45, " - 2
    ''' error(s)") gives "Supplier: 30/45  - 2 error(s)", and an empty additionalText leaves a
    ''' trailing space.
    ''' </summary>
    Private Function UpdateProgress(ByVal section As String, current As Integer, total As Integer, ByVal additionalText As String) As String

        Return String.Format("{0}: {1}/{2} {3}", section, current, total, additionalText)

    End Function

    ''' <summary>
    ''' Looks up only the processes named "Sage50API" (without the ".exe" extension), so other
    ''' processes ending meanwhile do not matter, and matches ProcessName exactly and case-sensitively.
    ''' The loop exits at the first match, so isKillProcess ends at most one process.
    ''' </summary>
    Private Function IsSageAPIRunning(Optional ByVal isKillProcess As Boolean = False) As Boolean

        Dim isRunning As Boolean = False

        For Each p As Process In Process.GetProcessesByName("Sage50API")

            If p.ProcessName = "Sage50API" Then
                isRunning = True
                If isKillProcess Then
                    ' Kill returns before the process has exited, so a call to this method
                    ' straight afterwards can still return True.
                    p.Kill()
                End If
                Exit For
            End If

        Next

        Return isRunning

    End Function

End Class
End Namespace
