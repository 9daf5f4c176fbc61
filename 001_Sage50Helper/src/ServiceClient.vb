Imports System.ServiceModel
Imports Sage50Helper

Namespace Global.Sage50API

    ''' <summary>
    ''' IService over a channel to the bridge that is opened on the first call, and opened again when
    ''' the last one failed or was closed (for example after the bridge process was restarted).
    ''' </summary>
    Friend Class ServiceClient
        Implements IService

        ''' <summary>
        ''' Built once for each ServiceClient and reused for every channel it creates.
        ''' SageConstants.API_ADDRESS must name the same endpoint that Program's host opens at
        ''' Sage50APIHelper.API_ADDRESS, or no call can connect.
        ''' </summary>
        Private ReadOnly _factory As New ChannelFactory(Of IService)(Application.GetBinding(), New EndpointAddress(SageConstants.API_ADDRESS))
        ''' <summary>
        ''' Stays Nothing until the first call reads Channel.
        ''' </summary>
        Private _channel As IService

        Private ReadOnly Property Channel As IService
            Get
                ' TryCast is needed because IService has no State member, but the proxy that
                ' CreateChannel returns also implements ICommunicationObject.
                Dim current = TryCast(_channel, ICommunicationObject)
                ' A channel in Created, Opening or Opened is reused. Once a call fails over the
                ' wire, for example after the bridge restarts, the channel is Faulted: that call
                ' still throws, and only the next read replaces the channel.
                If current Is Nothing OrElse current.State = CommunicationState.Faulted OrElse current.State = CommunicationState.Closed Then
                    ' Abort drops the dead channel without the close handshake, which would itself
                    ' throw on a Faulted channel. On the first call current is Nothing and the ?.
                    ' skips this.
                    current?.Abort()
                    ' The new channel is not opened here; WCF opens it on its first call.
                    _channel = _factory.CreateChannel()
                End If
                Return _channel
            End Get
        End Property

        ''' <summary>
        ''' Makes a call and puts back the ambient transaction: Mono's WCF client leaves one of its own
        ''' as Transaction.Current, which the program's next SqlConnection would enlist in.
        ''' </summary>
        Private Shared Function Called(Of T)(serviceCall As Func(Of T)) As T
            ' Saved before the call so that whatever the WCF client leaves as the current
            ' transaction can be undone afterwards.
            Dim ambient = Transactions.Transaction.Current
            Try
                ' Exceptions pass through unchanged and the call is never retried. Only the next
                ' call gets a fresh channel.
                Return serviceCall()
            Finally
                ' This runs in Finally, so the caller's transaction is put back even when the call
                ' throws.
                Transactions.Transaction.Current = ambient
            End Try
        End Function

        Public Function OpenConnection(applicationInstallPath As String, companyName As String, sageLoginUserName As String, sageLoginPassword As String) As SageAPIResult Implements IService.OpenConnection
            ' Every operation goes through both Called and Channel, so each one reconnects when
            ' needed and restores the transaction.
            Return Called(Function() Channel.OpenConnection(applicationInstallPath, companyName, sageLoginUserName, sageLoginPassword))
        End Function

        Public Function CloseConnection() As SageAPIResult Implements IService.CloseConnection
            Return Called(Function() Channel.CloseConnection())
        End Function

        Public Function GetCustomers(key As String) As SageAPIResult Implements IService.GetCustomers
            Return Called(Function() Channel.GetCustomers(key))
        End Function

        Public Function GetSuppliers(key As String) As SageAPIResult Implements IService.GetSuppliers
            Return Called(Function() Channel.GetSuppliers(key))
        End Function

        Public Function GetTransactions(key As String) As SageAPIResult Implements IService.GetTransactions
            Return Called(Function() Channel.GetTransactions(key))
        End Function

        Public Function PostCustomer(key As String, isInsert As Boolean, accountRef As String, name As String,
                                     address1 As String, address2 As String, address3 As String, address4 As String, address5 As String,
                                     contactName As String, telephone As String, telephone2 As String, fax As String, deptNumber As Short?,
                                     defTaxCode As String, defNomCode As String, vatRegNumber As String, currency As Short,
                                     countryCode As String, creditLimit As Double?, termsAgreedFlag As Integer?) As SageAPIResult Implements IService.PostCustomer
            ' Arguments are forwarded in IService's order. The lambda captures them and runs only
            ' inside Called.
            Return Called(Function() Channel.PostCustomer(key, isInsert, accountRef, name, address1, address2, address3, address4, address5, contactName,
                                        telephone, telephone2, fax, deptNumber, defTaxCode, defNomCode, vatRegNumber, currency,
                                        countryCode, creditLimit, termsAgreedFlag))
        End Function

        Public Function PostSupplier(key As String, isInsert As Boolean, accountRef As String, name As String,
                                     address1 As String, address2 As String, address3 As String, address4 As String, address5 As String,
                                     contactName As String, telephone As String, telephone2 As String, terms As String, fax As String,
                                     deptNumber As Integer?, defTaxCode As String, defNomCode As String, vatRegNumber As String,
                                     currency As Integer, countryCode As String, creditLimit As Double?, termsAgreedFlag As Integer?) As SageAPIResult Implements IService.PostSupplier
            Return Called(Function() Channel.PostSupplier(key, isInsert, accountRef, name, address1, address2, address3, address4, address5, contactName,
                                        telephone, telephone2, terms, fax, deptNumber, defTaxCode, defNomCode, vatRegNumber, currency,
                                        countryCode, creditLimit, termsAgreedFlag))
        End Function

        Public Function PostTransaction(key As String, headerColumns As List(Of String), itemArray As List(Of String),
                                        transactionCategory As SageConstants.TransactionCategory, logTransaction As Boolean) As SageAPIResult Implements IService.PostTransaction
            ' Like the other operations, a throw from the bridge reaches the caller after the
            ' transaction has been restored.
            Return Called(Function() Channel.PostTransaction(key, headerColumns, itemArray, transactionCategory, logTransaction))
        End Function

    End Class

End Namespace
