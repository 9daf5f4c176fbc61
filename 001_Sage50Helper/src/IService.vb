Imports System.ServiceModel
Imports Sage50Helper

Namespace Global.Sage50API

    ''' <summary>
    ''' The Sage50API bridge's contract: the operations of Sage50APIHelper, served by Sage50API.exe
    ''' on API_ADDRESS and called by QUAVIRA.Common's SageHelper.
    ''' </summary>
    <ServiceContract>
    Public Interface IService

        ''' <summary>
        ''' Each operation is request-reply: the calling thread blocks until the SageAPIResult
        ''' arrives, up to the one-hour SendTimeout set in GetBinding.
        ''' </summary>
        <OperationContract>
        Function OpenConnection(applicationInstallPath As String, companyName As String, sageLoginUserName As String, sageLoginPassword As String) As SageAPIResult

        ''' <summary>
        ''' It takes no key or identity. The service is one shared instance, so this acts on
        ''' whatever connection that instance holds, whichever client opened it.
        ''' </summary>
        <OperationContract>
        Function CloseConnection() As SageAPIResult

        <OperationContract>
        Function GetCustomers(key As String) As SageAPIResult

        <OperationContract>
        Function GetSuppliers(key As String) As SageAPIResult

        <OperationContract>
        Function GetTransactions(key As String) As SageAPIResult

        ''' <summary>
        ''' WCF names message parts after these parameters. A rename or reorder here reaches both
        ''' ends only because Service and ServiceClient implement this same interface.
        ''' </summary>
        <OperationContract>
        Function PostCustomer(key As String, isInsert As Boolean, accountRef As String, name As String,
                              address1 As String, address2 As String, address3 As String, address4 As String, address5 As String,
                              contactName As String, telephone As String, telephone2 As String, fax As String, deptNumber As Short?,
                              defTaxCode As String, defNomCode As String, vatRegNumber As String, currency As Short,
                              countryCode As String, creditLimit As Double?, termsAgreedFlag As Integer?) As SageAPIResult

        <OperationContract>
        Function PostSupplier(key As String, isInsert As Boolean, accountRef As String, name As String,
                              address1 As String, address2 As String, address3 As String, address4 As String, address5 As String,
                              contactName As String, telephone As String, telephone2 As String, terms As String, fax As String,
                              deptNumber As Integer?, defTaxCode As String, defNomCode As String, vatRegNumber As String,
                              currency As Integer, countryCode As String, creditLimit As Double?, termsAgreedFlag As Integer?) As SageAPIResult

        ''' <summary>
        ''' transactionCategory crosses the wire as an enum, so the bridge and the client must be
        ''' built with the same SageConstants.TransactionCategory members.
        ''' </summary>
        <OperationContract>
        Function PostTransaction(key As String, headerColumns As List(Of String), itemArray As List(Of String),
                                 transactionCategory As SageConstants.TransactionCategory, logTransaction As Boolean) As SageAPIResult

    End Interface

End Namespace
