Namespace DAL.Silos.RemoteServer

	''' <summary>
	''' RemoteServer rows that code asks for by ID.
	''' </summary>
	Public Module Enums

		''' <summary>
		''' WebAPI is the security web service's row (Constants.Enums.RemoteServer.SecurityWebService).
		''' </summary>
		Public Enum RemoteServerType
			WebAPI = 6
		End Enum

	End Module

End Namespace
