' Extends the framework cache item for DBWebCacheExpiry: the proc takes no parameters, so
' SQLParameters yields a fresh empty list on each read and LinqParameters copies it into another
' new list.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBWebCacheExpiry

Public Class CacheItem
	Inherits DAL.Framework.CacheItem

#Region " Public Props "

	Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			Return parameters
		End Get
	End Property

	Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

#End Region

End Class

End Namespace
