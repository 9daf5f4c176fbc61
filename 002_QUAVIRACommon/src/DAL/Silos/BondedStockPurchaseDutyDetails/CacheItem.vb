' Carries the duty-details request: one optional purchase order line ID. API.Get compares this ID
' when searching the cache, and SQLParameters turns it into the stored procedure's single input
' parameter, read once for the item's Parameters and again for the command.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Imports System.Diagnostics.CodeAnalysis
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.BondedStockPurchaseDutyDetails

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region " Properties "

    Public Property OriginalPurchaseOrderLineID As Integer?

#End Region

#Region " SQLParameters "

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)

            ' A missing ID is handed to CreateParameter as it stands, so the procedure receives
            ' whatever that helper makes of Nothing.
            parameters.Add(CreateParameter("OriginalPurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, OriginalPurchaseOrderLineID))

            Return parameters
        End Get
    End Property

#End Region

#Region " LinqParameters "

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, returned in a list of its own.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters
        End Get
    End Property

#End Region

#Region "New"

    Public Sub New()
    End Sub

    Public Sub New(OriginalPurchaseOrderLineID As Integer?)
        Me.OriginalPurchaseOrderLineID = OriginalPurchaseOrderLineID
    End Sub

#End Region

End Class

End Namespace
