''' <summary>
''' Hands each call to Sage50APIHelper, whose state is Shared, one call at a time. An exception's
''' message reaches the caller as the fault's message.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Single, IncludeExceptionDetailInFaults:=True)>
Public Class Service
    Implements IService

    ''' <summary>
    ''' Each operation hands its arguments to Sage50APIHelper and returns its SageAPIResult
    ''' unchanged. Because ConcurrencyMode.Single puts all clients on one instance, a slow
    ''' OpenConnection makes every other client's call wait until it returns.
    ''' </summary>
    Public Function OpenConnection(applicationInstallPath As String, companyName As String, sageLoginUserName As String, sageLoginPassword As String) As SageAPIResult Implements IService.OpenConnection
        Return Sage50APIHelper.OpenConnection(applicationInstallPath, companyName, sageLoginUserName, sageLoginPassword)
    End Function

    ''' <summary>
    ''' Returning from here does not end Main's infinite sleep, so the host keeps listening and a
    ''' later OpenConnection can reach the same process.
    ''' </summary>
    Public Function CloseConnection() As SageAPIResult Implements IService.CloseConnection
        Return Sage50APIHelper.CloseConnection()
    End Function

    ''' <summary>
    ''' Nothing here catches exceptions. A throw from the helper becomes a WCF fault, and
    ''' ServiceClient.Called lets it through, so the caller sees an exception rather than a
    ''' SageAPIResult.
    ''' </summary>
    Public Function GetCustomers(key As String) As SageAPIResult Implements IService.GetCustomers
        Return Sage50APIHelper.GetCustomers(key)
    End Function

    Public Function GetSuppliers(key As String) As SageAPIResult Implements IService.GetSuppliers
        Return Sage50APIHelper.GetSuppliers(key)
    End Function

    Public Function GetTransactions(key As String) As SageAPIResult Implements IService.GetTransactions
        Return Sage50APIHelper.GetTransactions(key)
    End Function

    ''' <summary>
    ''' deptNumber and currency are Short here but Integer in PostSupplier. These signatures must
    ''' stay identical to IService's, so a type change has to be made here, in IService and in
    ''' ServiceClient together.
    ''' </summary>
    Public Function PostCustomer(key As String, isInsert As Boolean, accountRef As String, name As String,
                                 address1 As String, address2 As String, address3 As String, address4 As String, address5 As String,
                                 contactName As String, telephone As String, telephone2 As String, fax As String, deptNumber As Short?,
                                 defTaxCode As String, defNomCode As String, vatRegNumber As String, currency As Short,
                                 countryCode As String, creditLimit As Double?, termsAgreedFlag As Integer?) As SageAPIResult Implements IService.PostCustomer
        Return Sage50APIHelper.PostCustomer(key, isInsert, accountRef, name, address1, address2, address3, address4, address5,
                                            contactName, telephone, telephone2, fax, deptNumber, defTaxCode, defNomCode, vatRegNumber,
                                            currency, countryCode, creditLimit, termsAgreedFlag)
    End Function

    ''' <summary>
    ''' Arguments are passed by position. The extra terms parameter, between telephone2 and fax, has
    ''' to stay in the same place as in Sage50APIHelper.PostSupplier, or the values shift into the
    ''' wrong fields.
    ''' </summary>
    Public Function PostSupplier(key As String, isInsert As Boolean, accountRef As String, name As String,
                                 address1 As String, address2 As String, address3 As String, address4 As String, address5 As String,
                                 contactName As String, telephone As String, telephone2 As String, terms As String, fax As String,
                                 deptNumber As Integer?, defTaxCode As String, defNomCode As String, vatRegNumber As String,
                                 currency As Integer, countryCode As String, creditLimit As Double?, termsAgreedFlag As Integer?) As SageAPIResult Implements IService.PostSupplier
        Return Sage50APIHelper.PostSupplier(key, isInsert, accountRef, name, address1, address2, address3, address4, address5,
                                            contactName, telephone, telephone2, terms, fax, deptNumber, defTaxCode, defNomCode,
                                            vatRegNumber, currency, countryCode, creditLimit, termsAgreedFlag)
    End Function

    ''' <summary>
    ''' The two lists travel as ordered sequences, so the helper receives header columns and items
    ''' in the order the client built them.
    ''' </summary>
    Public Function PostTransaction(key As String, headerColumns As List(Of String), itemArray As List(Of String),
                                    transactionCategory As SageConstants.TransactionCategory, logTransaction As Boolean) As SageAPIResult Implements IService.PostTransaction
        Return Sage50APIHelper.PostTransaction(key, headerColumns, itemArray, transactionCategory, logTransaction)
    End Function

End Class
