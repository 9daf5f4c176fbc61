' Holds filter values for log rows and derives narrowed copies of an already loaded cache entry.
' SQLParameters turns the four filter properties into stored-procedure inputs. ApplyLinq builds a
' new CacheItem that keeps this item's cache metadata and date range, takes new IsCurrentError and
' SalesOrderWooCommerceNo values, and filters MasterData in memory rather than querying again. The
' source item's MasterData is read but not changed, so one loaded table can serve many filtered
' views.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_Log

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Public Properties "

        ''' <summary>
        ''' DateFrom and DateTo are sent as SqlDbType.Date and are carried into filtered copies, but
        ''' ApplyLinq does not filter rows by them.
        ''' </summary>
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        Public Property IsCurrentError As Boolean
        Public Property SalesOrderWooCommerceNo As Integer?

        ''' <summary>
        ''' Builds a new list on each read, with the four input parameters always in the same order;
        ''' Nothing in a nullable property is handed to ParameterHelper unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim list As List(Of SqlParameter) = New List(Of SqlParameter)
                list.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
                list.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
                list.Add(ParameterHelper.CreateParameter("IsCurrentError", SqlDbType.Bit, ParameterDirection.Input, IsCurrentError))
                list.Add(ParameterHelper.CreateParameter("SalesOrderWooCommerceNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderWooCommerceNo))
                Return list
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the parameter objects from one fresh read of
        ''' SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim list As List(Of SqlParameter) = New List(Of SqlParameter)
                list.AddRange(SQLParameters)
                Return list
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets only the filter values; CacheItemID, expiry, proc details and MasterData are left
        ''' for the caller or ApplyLinq to fill.
        ''' </summary>
        Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal IsCurrentError As Boolean, ByVal SalesOrderWooCommerceNo As Integer?)
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.IsCurrentError = IsCurrentError
            Me.SalesOrderWooCommerceNo = SalesOrderWooCommerceNo
        End Sub

#End Region

#Region " Linq "

        ''' <summary>
        ''' Example: if MasterData has 10 rows and 3 of them have ISCURRENTERROR true,
        ''' ApplyLinq(True, Nothing) returns an item with those 3 rows, and ApplyLinq(False,
        ''' Nothing) returns all 10.
        ''' </summary>
        Public Function ApplyLinq(ByVal IsCurrentError As Boolean, ByVal SalesOrderWooCommerceNo As Integer?) As CacheItem
            Dim item As CacheItem = New CacheItem(Me.DateFrom, Me.DateTo, Me.IsCurrentError, Me.SalesOrderWooCommerceNo)
            ' The constructor copies Me's filter values; these two assignments then replace them,
            ' so the arguments win.
            item.IsCurrentError = IsCurrentError
            item.SalesOrderWooCommerceNo = SalesOrderWooCommerceNo
            ' Copying the metadata lets the filtered item report the same id, expiry and procedure
            ' as its source.
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' ToList evaluates the rows inside this Try. With IsCurrentError set,
                    ' ISCURRENTERROR must be non-null, because Field(Of Boolean) throws on
                    ' DBNull. A Nothing SalesOrderWooCommerceNo keeps every row.
                    rows = MasterData.AsEnumerable().Where( _
                            Function(row As DataRow) _
                            ( _
                                (Not item.IsCurrentError OrElse (item.IsCurrentError AndAlso row.Field(Of Boolean)(Fields.ISCURRENTERROR))) _
                             AndAlso (If(item.SalesOrderWooCommerceNo Is Nothing, True, If(item.SalesOrderWooCommerceNo Is Nothing, False, row.Field(Of Integer?)(Fields.SALESORDERWOOCOMMERCENO) = item.SalesOrderWooCommerceNo))) _
                            )
                        ).Select(Function(row As DataRow) row)
                    rows = rows.ToList()
                Catch ex As Exception
                    ' Any failure in the filter, such as a DBNull read as Boolean, is wrapped with
                    ' the root name, and the original is kept as InnerException.
                    Throw New Exception("Linq filtering exception for WooCommerceImport_Log", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
                ' instead, which keeps the columns and has no rows.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    item.MasterData = rows.CopyToDataTable()
                Else
                    item.MasterData = Me.MasterData.Clone()
                End If
            Else
                ' Copy duplicates both the schema and the rows, so the new item never shares a
                ' DataTable with Me.
                item.MasterData = Me.MasterData.Copy()
            End If

            Return item
        End Function

#End Region

    End Class

End Namespace
