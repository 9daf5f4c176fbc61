' Holds the key of one cached DeliveryOrderLine_List result, which is a nullable purchase order ID
' that API.Get compares exactly against earlier entries. It turns that key into the parameter list
' for the stored procedure, and LinqParameters returns a separate copy of the same list.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DeliveryOrderLine_List
''' -----------------------------------------------------------------------------------------------------------
''' Project	 : QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List
''' Class	 : CacheItem
''' -----------------------------------------------------------------------------------------------------------
''' <summary>
''' The Cache Item class for DeliveryOrderLine_List
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Constructors & New "

    Sub New()
    End Sub

    Sub New(ByVal PurchaseOrderID As Integer?)
        Me.PurchaseOrderID = PurchaseOrderID
    End Sub

#End Region

#Region " Properties "

#Region " Always Populated "
    Public Property PurchaseOrderID As Integer?
#End Region

#End Region

#Region " Functions "


    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' One Int input named PurchaseOrderID is added. A new list is built on each read, so
            ' API.Get gives its command a list apart from the one it keeps in Parameters.
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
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

#End Region

End Class
End Namespace
