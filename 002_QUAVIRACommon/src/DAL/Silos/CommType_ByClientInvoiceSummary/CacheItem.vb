' Cache entry that records which ClientInvoiceSummaryID it was fetched for. The API matches cached
' entries on that ID and passes it to the stored procedure through SQLParameters.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.CommType_ByClientInvoiceSummary

	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Compared by the API when choosing a cached entry; it may be Nothing when Get is called
		''' without an ID.
		''' </summary>
		Public Property ClientInvoiceSummaryID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				' Built anew on every read, as an Int input parameter named
				' ClientInvoiceSummaryID.
				parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceSummaryID))
				Return parameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				' A separate list holding the same parameters SQLParameters returns on this read.
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()
			MyBase.New()

		End Sub
		''' <summary>
		''' Used by Get so the item carries the requested ID from the start.
		''' </summary>
		Public Sub New(ClientInvoiceSummaryID As Integer?)

			MyBase.New()
			Me.ClientInvoiceSummaryID = ClientInvoiceSummaryID
		End Sub

	End Class

End Namespace
