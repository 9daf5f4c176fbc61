' Holds one cached ContactLog_ActionList result set along with the filter values it was fetched
' with, and turns those values into stored-procedure parameters. ApplyLinq derives a narrower item
' from an existing one without going back to the database. It copies the cache metadata, swaps in
' new account manager, action-by, client and supplier filters, and filters the held MasterData
' rows in memory by the column names in Fields. DBSearchText and ActionFilterID stay as fetched,
' so only the other four filters can be narrowed this way.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ContactLog_ActionList
    Public Class CacheItem
        Inherits Framework.CacheItem
        Public Property DBSearchText As String
        Public Property AccountManagerUID As Integer?
        Public Property ActionByUID As Integer?
        Public Property ActionFilterID As Integer?
        Public Property ClientID As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Builds a fresh list on every read, with six input parameters in a fixed order, one for
        ''' each filter property; each property value, null or not, goes to ParameterHelper as it
        ''' stands.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
                parameters.Add(ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
                parameters.Add(ParameterHelper.CreateParameter("ActionFilterID", SqlDbType.Int, ParameterDirection.Input, ActionFilterID))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same entries as one SQLParameters read, so a caller
        ''' can add to or remove from it freely.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
            '--- leave empty
        End Sub

        Public Sub New(ByVal DBSearchText As String, ByVal AccountManagerUID As Integer?, ByVal ActionByUID As Integer?, ByVal ActionFilterID As Integer?, ByVal ClientID As Integer?, ByVal SupplierID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.AccountManagerUID = AccountManagerUID
            Me.ActionByUID = ActionByUID
            Me.ActionFilterID = ActionFilterID
            Me.ClientID = ClientID
            Me.SupplierID = SupplierID
        End Sub

        ''' <summary>
        ''' Each argument replaces the stored value even when it is Nothing, so passing Nothing
        ''' drops that filter instead of keeping this item's value. Example: AccountManagerUID 5
        ''' with the other three Nothing keeps only rows whose ACCOUNTMANAGERUID column equals 5; a
        ''' row where that column is null compares to Nothing and is not kept.
        ''' </summary>
        Public Function ApplyLinq(ByVal AccountManagerUID As Integer?, ByVal ActionByUID As Integer?, ByVal ClientID As Integer?, ByVal SupplierID As Integer?) As CacheItem

            Dim item As New CacheItem(Me.DBSearchText, Me.AccountManagerUID, Me.ActionByUID, Me.ActionFilterID, Me.ClientID, Me.SupplierID)
            item.AccountManagerUID = AccountManagerUID
            item.ActionByUID = ActionByUID
            item.ClientID = ClientID
            item.SupplierID = SupplierID
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    results = From row In Me.MasterData
                              Where If(item.AccountManagerUID Is Nothing, True, row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = item.AccountManagerUID) _
                              AndAlso If(item.ActionByUID Is Nothing, True, row.Field(Of Integer?)(Fields.ACTIONBYUID) = item.ActionByUID) _
                              AndAlso If(item.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = item.ClientID) _
                              AndAlso If(item.SupplierID Is Nothing, True, row.Field(Of Integer?)(Fields.SUPPLIERID) = item.SupplierID)
                              Select row
                    ' Forcing the query here makes it run inside the Try, so a missing column or a
                    ' type mismatch in Field surfaces as the wrapped exception below and not
                    ' later, when the rows are read.
                    results = results.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ContactLog_ActionList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match, the item
                ' gets a Clone instead: the same columns with no rows.
                If results IsNot Nothing AndAlso results.Count > 0 Then
                    item.MasterData = results.CopyToDataTable
                Else
                    item.MasterData = Me.MasterData.Clone()
                End If
            Else
                item.MasterData = Me.MasterData.Copy()
            End If

            Return item
        End Function
    End Class
End Namespace
