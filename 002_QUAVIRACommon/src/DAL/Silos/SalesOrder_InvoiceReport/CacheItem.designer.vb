Option Strict On
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_InvoiceReport
Public Class CacheItem
	Inherits DAL.Framework.CacheItem
	Public Property SalesOrderID As Nullable(Of Integer) 
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("SalesOrderID",SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
			}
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
	Public Sub New(
		ByVal SalesOrderID As Integer?)
		Me.New
		Me.SalesOrderID = SalesOrderID
	End Sub
End Class
End Namespace
