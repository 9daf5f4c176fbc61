Namespace DAL.Silos.RemoteServer

	''' <summary>
	''' RemoteServer rows that code asks for by ID.
	''' </summary>
	Public Module Enums

		''' <summary>
		''' WebAPI is the security web service's row.
		''' </summary>
		Public Enum RemoteServerType
			WebAPI = Constants.Enums.RemoteServer.SecurityWebService
		End Enum

	End Module

End Namespace
