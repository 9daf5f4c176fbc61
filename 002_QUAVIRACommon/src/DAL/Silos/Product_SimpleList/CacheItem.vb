' Carries the four parameters that keyed one usp_GetProduct_SimpleList load together with its
' cached DataTable, inheriting timing, expiry and result handling from the framework CacheItem.
' API.Get builds its procedure parameters from SQLParameters, stores a loaded item, and later
' calls ApplyLinq on it to produce a new item holding only the rows a request asks for, while the
' cached item's own table is only read.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Product_SimpleList
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property IsActive As Boolean
    Public Property IsNotSelection As Boolean
    Public Property ProductTypeID As Integer?
    Public Property SupplierID As Integer?

    ''' <summary>
    ''' Built fresh on each read, so every caller receives new parameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim parameters = New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(ParameterHelper.CreateParameter("IsNotSelection", SqlDbType.Bit, ParameterDirection.Input, IsNotSelection))
            parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters = New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(
            ByVal IsActive As Boolean,
            ByVal IsNotSelection As Boolean,
            ByVal ProductTypeID As Integer?,
            ByVal SupplierID As Integer?
        )

        Me.IsActive = IsActive
        Me.IsNotSelection = IsNotSelection
        Me.ProductTypeID = ProductTypeID
        Me.SupplierID = SupplierID

    End Sub

    Public Function ApplyLinq(ByVal IsNotSelection As Boolean, ByVal ProductTypeID As Integer?) As CacheItem

        ' Constructor arguments copy this item's values, then the initializer overrides
        ' IsNotSelection and ProductTypeID with the request's, so the result reports what was
        ' asked while keeping the cached IsActive and SupplierID.
        Dim filteredItem = New CacheItem(Me.IsActive, Me.IsNotSelection, Me.ProductTypeID, Me.SupplierID) _
            With {
                .IsNotSelection = IsNotSelection,
                .ProductTypeID = ProductTypeID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
        }

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim results As IEnumerable(Of DataRow)
            Try
                ' A True IsNotSelection keeps rows whose ISNOTSELECTION is true; a set
                ' ProductTypeID keeps rows with that PRODUCTTYPEID, and a row with a null
                ' PRODUCTTYPEID compares as Nothing and is dropped. Example: types 1, 2, 2 with
                ' request type 2 and IsNotSelection False gives two rows.
                results = From row In Me.MasterData
                          Where (Not filteredItem.IsNotSelection OrElse (filteredItem.IsNotSelection AndAlso row.Field(Of Boolean)(Fields.ISNOTSELECTION))) AndAlso
                                ((filteredItem.ProductTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = filteredItem.ProductTypeID) OrElse filteredItem.ProductTypeID Is Nothing)
                          Select row
                ' Forces the deferred query to run inside the Try, so row-read errors are wrapped
                ' here rather than surfacing later.
                results = results.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Product_SimpleList", ex)
            End Try

            If results IsNot Nothing AndAlso results.Count > 0 Then
                filteredItem.MasterData = results.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so no match yields an empty table
                ' with the cached schema.
                filteredItem.MasterData = Me.MasterData.Clone
            End If

        Else
            filteredItem.MasterData = Me.MasterData.Copy
        End If

        Return filteredItem

    End Function

End Class

End Namespace
