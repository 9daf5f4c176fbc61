' Holds the key of one cached DeliveryOrderLine lookup, which is a nullable line ID, on top of the
' shared framework cache entry. It turns that key into the SQL parameters that the stored
' procedure call receives, and LinqParameters copies the same parameters into a separate list.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DeliveryOrderLine
''' -----------------------------------------------------------------------------------------------------------
''' Project	 : QUAVIRA.Common.DAL.Silos.DeliveryOrderLine
''' Class	 : CacheItem
''' -----------------------------------------------------------------------------------------------------------
''' <summary>
''' The Cache Item class for DeliveryOrderLine
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Constructors & New "

    Sub New()
    End Sub

    Sub New(ByVal DeliveryOrderLineID As Integer?)
        Me.DeliveryOrderLineID = DeliveryOrderLineID
    End Sub

#End Region

#Region " Properties "

#Region " Always Populated "
    Public Property DeliveryOrderLineID As Integer?
#End Region

#End Region

#Region " Functions "


    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' A single Int input named DeliveryOrderLineID is added, and its value is Nothing when
            ' no ID was given. A new list is built on every read.
            parameters.Add(ParameterHelper.CreateParameter("DeliveryOrderLineID", SqlDbType.Int, ParameterDirection.Input, DeliveryOrderLineID))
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
