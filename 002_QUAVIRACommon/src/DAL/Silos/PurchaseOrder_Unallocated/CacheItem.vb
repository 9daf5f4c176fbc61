Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.PurchaseOrder_Unallocated
''' <summary>
''' Cache entry keyed by SupplierID alone; Get reuses a cached item only on a match of this value.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    REM Parameters
    Public Property SupplierID As Nullable(Of Integer)

    REM SQL Parameters for the stored procedure
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            Return parameters
        End Get
    End Property

    REM Linq Parameters applied to the cached data
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Same single parameter as SQLParameters, rebuilt on every read.
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    REM Base constructor - must initialise parameters
    Public Sub New()
    End Sub

    REM Two step constructor
    Public Sub New(ByVal SupplierID As Nullable(Of Integer))
        Me.SupplierID = SupplierID
    End Sub
End Class
End Namespace
