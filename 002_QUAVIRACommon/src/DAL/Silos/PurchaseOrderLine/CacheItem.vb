' Describes a cached purchase order line lookup by its nullable PurchaseOrderLineID and turns that
' key into the SQL parameter list for the query. LinqParameters returns the same parameters in a
' separate list.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrderLine
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Fields"

        Public Property PurchaseOrderLineID As Integer?

#End Region

#Region "SQL Parameters"

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                ' The parameter name matches the property name, and the value is handed over as
                ' is, so an unset ID reaches CreateParameter as Nothing.
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))

                Return parameters
            End Get
        End Property

#End Region

#Region "Linq Parameters"

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                ' Copies the entries into a new list, so adding to this result leaves
                ' SQLParameters untouched.
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New()

        End Sub

#End Region

#Region "Alternative Constructor"

        Public Sub New(ByVal PurchaseOrderLineID As Integer?)
            MyBase.New

            Me.PurchaseOrderLineID = PurchaseOrderLineID

        End Sub

#End Region


    End Class
End Namespace
