Imports System.ServiceModel
Imports Sage50Helper

Namespace Global.Sage50API

    ''' <summary>
    ''' Reaches the Sage50API bridge process. Both ends use GetBinding: imports return whole tables
    ''' and posts wait on Sage, so messages and waits are not held to WCF's small defaults.
    ''' </summary>
    Public NotInheritable Class Application

        ''' <summary>
        ''' A client of the bridge on API_ADDRESS. It connects on its first call, not here: SageHelper
        ''' asks for it before it starts the bridge process (and SageQuickSync never starts it).
        ''' </summary>
        Public Shared Function GetService() As IService
            Return New ServiceClient
        End Function

        Public Shared Function GetBinding() As NetTcpBinding
            Return New NetTcpBinding(SecurityMode.None) With {
                .MaxReceivedMessageSize = Integer.MaxValue,
                .ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max,
                .SendTimeout = TimeSpan.FromHours(1),
                .ReceiveTimeout = TimeSpan.FromDays(1)}
        End Function

    End Class

End Namespace
