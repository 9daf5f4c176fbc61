' Carries one purchase order search: its three filter values, the stored procedure parameters
' built from them, and the result rows in the inherited MasterData. API.Get builds one from its
' arguments, fills it from usp_GetPurchaseOrder_Search, keeps it in its cache list and returns the
' copy made by ApplyLinq. ApplyLinq filters rows by supplier in memory, so a cached result loaded
' without a supplier can answer a later query for one supplier.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrder_Search
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Properties"
        Public Property DBSearchText As String
        Public Property PurchaseOrderID As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Rebuilt from the current property values on each read; the names must match the stored
        ''' procedure's parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.Add(CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
                parameters.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderID))
                parameters.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Same three parameters as SQLParameters; ApplyLinq only checks that this list is
        ''' non-empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        Public Sub New(ByVal DBSearchText As String, ByVal PurchaseOrderID As Integer?, ByVal SupplierID As Integer?)

            Me.DBSearchText = DBSearchText
            Me.PurchaseOrderID = PurchaseOrderID
            Me.SupplierID = SupplierID

        End Sub


        ''' <summary>
        ''' Returns a new item whose SupplierID is the argument, not the cached value. Example: a
        ''' cached item loaded with SupplierID Nothing, called with 7, keeps only rows whose
        ''' SUPPLIERID is 7, while a call with Nothing keeps every row.
        ''' </summary>
        Public Function ApplyLinq(ByVal SupplierID As Integer?) As CacheItem
            Dim c As CacheItem = New CacheItem(Me.DBSearchText, Me.PurchaseOrderID, Me.SupplierID)
            c.SupplierID = SupplierID

            c.CacheItemID = Me.CacheItemID
            c.CacheExpiryMins = Me.CacheExpiryMins
            c.ExpiryDateTime = Me.ExpiryDateTime
            c.ProcName = Me.ProcName
            c.RootName = Me.RootName
            c.RootDisplayName = Me.RootDisplayName
            c.IsMaxRows = Me.IsMaxRows
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim r As IEnumerable(Of Data.DataRow)
                Try
                    r = (From row As DataRow In Me.MasterData
                         Where (SupplierID Is Nothing OrElse row.Field(Of Integer?)(Fields.SUPPLIERID) = SupplierID)
                         Select row)
                    ' Runs the query here so a missing or mistyped SUPPLIERID column fails inside
                    ' the Try.
                    r = r.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for PurchaseOrder_Search", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so no match gives a Clone with the
                ' same columns and no rows.
                If r IsNot Nothing AndAlso r.Count > 0 Then
                    c.MasterData = r.CopyToDataTable
                Else
                    c.MasterData = Me.MasterData.Clone
                End If
            Else
                c.MasterData = Me.MasterData.Copy
            End If
            Return c
        End Function


#End Region

    End Class
End Namespace
