' Cache entry for the StocktakeType list, whose procedure takes no parameters. Both parameter
' lists are built empty on every read, so usp_GetStocktakeType is called without arguments.
Namespace DAL.Silos.StocktakeType
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

	''' <summary>
	''' Returns a new, empty list on each read.
	''' </summary>
	Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
		Get
			Dim list As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
			Return list
		End Get
	End Property

	Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
		Get
			Dim list As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
			list.AddRange(Me.SQLParameters)
			Return list
		End Get
	End Property

#Region "constructors"

	Public Sub New()
		MyBase.New()
	End Sub

#End Region

End Class
End Namespace
