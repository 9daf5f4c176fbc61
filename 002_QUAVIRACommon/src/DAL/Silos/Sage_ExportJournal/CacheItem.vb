Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.Sage_ExportJournal
	Public Class CacheItem
		Inherits Framework.CacheItem

		''' <summary>
		''' List of SQL Parameters - Used as Parameters in SP Exec & FieldNames in LINQFieldsList
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				' A new empty list on every call, so the procedure always runs with no parameters.
				Return New List(Of SqlParameter)
			End Get
		End Property

		''' <summary>
		''' List of SQL Parameters used to return LINQFieldsList
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				' A separate list, so adding fields here leaves SQLParameters unchanged.
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

	End Class
End Namespace
