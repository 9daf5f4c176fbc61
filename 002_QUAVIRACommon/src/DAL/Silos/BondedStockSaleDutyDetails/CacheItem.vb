' Holds one cached duty details result keyed by OriginalSalesOrderLineID. The API compares that
' value to decide cache hits and turns it into the stored procedure's only parameter.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSaleDutyDetails

Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property OriginalSalesOrderLineID As Integer?
    
#Region "Parameters"
    ''' <summary>
    ''' Built fresh on each read, so the API's two reads give separate SqlParameter objects. The
    ''' parameter is added even when the ID is Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("OriginalSalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, OriginalSalesOrderLineID))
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


    Sub New()
        MyBase.New()
    End Sub

    Sub New(
        OriginalSalesOrderLineID As Integer?
        )

        Me.OriginalSalesOrderLineID = OriginalSalesOrderLineID

    End Sub

End Class

End Namespace
