' Cache entry for the Colour silo, whose query takes no arguments. SQLParameters builds a new
' empty list on every read, and LinqParameters returns another new list copied from it.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Colour

	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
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
			MyBase.New()

		End Sub

	End Class

End Namespace
