' Cached product tag item result set keyed by an optional product ID. API.Get matches cached items
' on ProductID and sends SQLParameters to usp_GetProductTagItem.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.ProductTagItem
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

	Public Property ProductID As Integer?

	''' <summary>
	''' Rebuilt on every read, so the list stored in Parameters and the one added to the command in
	''' API.Get are separate lists.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.Add(ParameterHelper.CreateParameter("ProductID",SqlDbType.Int,ParameterDirection.Input,ProductID))
			Return parameters
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New(
			ByVal ProductID As Integer?
		)
		MyBase.New
		Me.ProductID = ProductID
	End Sub

End Class
End Namespace
