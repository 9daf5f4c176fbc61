' Holds the single sales-order filter for the sales order editor query. SQLParameters turns it
' into one input parameter for the stored procedure each time it is read, and LinqParameters
' returns a separate list holding that same entry.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_Editor

Public Class CacheItem : Inherits Framework.CacheItem

Public Property SalesOrderID As Integer?

Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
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

''' <summary>
''' Leaves SalesOrderID as Nothing.
''' </summary>
Public Sub New()
End Sub

''' <summary>
''' Nothing is stored as given and passed on as the parameter value.
''' </summary>
Public Sub New(ByVal SalesOrderID As Integer?)
    Me.SalesOrderID = SalesOrderID
End Sub

End Class

End Namespace
