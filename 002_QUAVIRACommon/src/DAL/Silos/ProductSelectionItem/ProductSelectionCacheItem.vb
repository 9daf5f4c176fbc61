' Describes one product-selection lookup, keyed only by a nullable ParentProductID, on top of the
' shared framework cache item. The same value feeds both the stored-procedure parameter list and
' the LINQ parameter list. The Fields module supplies column names for a LINQ join.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductSelectionItem
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ParentProductID As Integer?

        ' sql parameters
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Each read builds a new list, so callers can add it to a command without altering
                ' this item.
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("ParentProductID", SqlDbType.Int, ParameterDirection.Input, ParentProductID))
                Return parameters
            End Get
        End Property

        ' linq parameters
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' The LINQ parameters are exactly the SQL parameters, so any later filtering uses
                ' only ParentProductID.
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ' default constructor
        Sub New()
        End Sub

        ' constructor with parameters
        Sub New(ParentProductID As Integer?)
            Me.ParentProductID = ParentProductID
        End Sub

    End Class

    ' additional fields for linq join
    Public Module Fields
        ''' <summary>
        ''' These column names are used as join keys alongside the framework's own fields.
        ''' </summary>
        Public PARENTPRODUCTID As String = "PARENTPRODUCTID"
        Public PRODUCTID As String = "PRODUCTID"
        Public QUANTITY As String = "QUANTITY"
    End Module


End Namespace
