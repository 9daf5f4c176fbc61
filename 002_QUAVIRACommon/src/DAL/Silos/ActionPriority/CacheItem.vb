' Extends the framework cache item with the parameter lists for usp_GetActionPriority, which takes
' none: each property read builds and returns a new empty list.
Imports System.Data.SqlClient

Namespace DAL.Silos.ActionPriority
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

	End Class
End Namespace
