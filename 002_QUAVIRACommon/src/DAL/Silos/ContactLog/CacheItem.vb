' Holds one cached contact log result together with the three IDs it was requested with, which
' API.Get compares when choosing a cached item. SQLParameters is empty, so the procedure is never
' filtered. ApplyLinq filters the loaded rows in memory instead and hands back the same item.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ContactLog
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' These IDs act as the cache key, and API.Get fills them from the request.
        ''' </summary>
        Public Sub New(ByVal ClientID As Integer?, ByVal ContactLogID As Integer?, ByVal SupplierID As Integer?)
            Me.ClientID = ClientID
            Me.ContactLogID = ContactLogID
            Me.SupplierID = SupplierID
        End Sub

        Public Property ClientID As Integer?
        Public Property ContactLogID As Integer?
        Public Property SupplierID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Lists the three IDs as parameters for in-memory filtering, after any SQL parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                parameters.CreateIntParameter(Fields.CLIENTID, ClientID)
                parameters.CreateIntParameter(Fields.CONTACTLOGID, ContactLogID)
                parameters.CreateIntParameter(Fields.SUPPLIERID, SupplierID)
                Return parameters
            End Get
        End Property

        Friend Function ApplyLinq(ByVal [ClientID] As Integer?, ByVal [ContactLogID] As Integer?, ByVal [SupplierID] As Integer?) As CacheItem
            Dim query As IEnumerable(Of DataRow) = MasterData.AsEnumerable

            ' Columns are read as Integer?, and a row holding null in the column never matches.
            If [ClientID].HasValue Then query = query.Where(Function(r) r.Field(Of Integer?)(ContactLog.Fields.CLIENTID) = [ClientID])
            If [ContactLogID].HasValue Then query = query.Where(Function(r) r.Field(Of Integer?)(ContactLog.Fields.CONTACTLOGID) = [ContactLogID])
            If [SupplierID].HasValue Then query = query.Where(Function(r) r.Field(Of Integer?)(ContactLog.Fields.SUPPLIERID) = [SupplierID])

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, an empty clone
            ' keeps the columns instead.
            If query.Any Then
                MasterData = query.CopyToDataTable
            Else
                MasterData = MasterData.Clone
            End If

            ' The same instance is returned, and its MasterData now holds only the matching rows.
            Return Me
        End Function

    End Class
End Namespace
