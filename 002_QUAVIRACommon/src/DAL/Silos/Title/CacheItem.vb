' Cache item for titles whose parameter lists are rebuilt on every property read, so each caller
' gets its own list.
Option Explicit On


Namespace DAL.Silos.Title
Public Class CacheItem
	Inherits [QUAVIRA].[Common].[DAL].[Framework].[CacheItem]

#Region "Public Interfaces"
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			Return parameters
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			' Copies SQLParameters, which is always empty here, so this list starts empty too.
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property
#End Region

End Class
End Namespace
