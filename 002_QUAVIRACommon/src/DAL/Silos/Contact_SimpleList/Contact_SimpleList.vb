' Defines the column names and the cache entry for the simple contact list silo. A CacheItem
' carries three filter values, which SQLParameters turns into stored-procedure parameters.
' ApplyLinq reuses one cached master table to answer a different filter request without calling
' the database again. It copies the cache bookkeeping onto a new item and fills that item's
' MasterData with only the rows that pass the filter.
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.Contact_SimpleList

	''' <summary>
	''' Column names in the result table. ApplyLinq reads CLIENTID, ISACTIVE and ISINVOICECONTACT by
	''' these names, so they must match the columns the procedure returns.
	''' </summary>
	Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public CONTACTID As String = "CONTACTID"
        Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"
        Public ISACTIVE As String = "ISACTIVE"
        Public CONTACTNAMEANDEMAIL As String = "CONTACTNAMEANDEMAIL"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISINVOICECONTACT As String = "ISINVOICECONTACT"
    End Module

    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property ClientID As Integer?
        Public Property IsActive As Boolean
        Public Property IsInvoiceContact As Boolean

        ''' <summary>
        ''' Each read builds a new list, so a caller can add to or change the list without affecting
        ''' this cache item.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsInvoiceContact", SqlDbType.Bit, ParameterDirection.Input, IsInvoiceContact))

                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ClientID As Integer?, IsActive As Boolean, IsInvoiceContact As Boolean)
            Me.ClientID = ClientID
            Me.IsActive = IsActive
            Me.IsInvoiceContact = IsInvoiceContact
        End Sub

        ''' <summary>
        ''' Returns a new item rather than changing this one, so the cached master table stays whole
        ''' for later requests with other filters.
        ''' </summary>
        Public Function ApplyLinq(ClientID As Integer?, IsActive As Boolean, IsInvoiceContact As Boolean) As CacheItem
            Dim cp As New CacheItem(Me.ClientID, Me.IsActive, Me.IsInvoiceContact)
            cp.ClientID = ClientID
            cp.IsActive = IsActive
            cp.IsInvoiceContact = IsInvoiceContact
            cp.CacheItemID = CacheItemID
            cp.CacheExpiryMins = CacheExpiryMins
            cp.ExpiryDateTime = ExpiryDateTime
            cp.ProcName = ProcName
            cp.RootName = RootName
            cp.RootDisplayName = RootDisplayName
            cp.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim linqResult As IEnumerable(Of DataRow)
                Try
                    ' Each filter is optional. A Nothing ClientID or a False flag matches every
                    ' row, while a True flag keeps only rows whose column is True. Example:
                    ' ClientID 5, IsActive True and IsInvoiceContact False keeps the active rows
                    ' of client 5, whether or not they are invoice contacts.
                    linqResult = From row In MasterData
                                 Where (cp.ClientID Is Nothing OrElse (cp.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = cp.ClientID)) AndAlso
                                       (Not cp.IsActive OrElse (cp.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                                       (Not cp.IsInvoiceContact OrElse (cp.IsInvoiceContact AndAlso row.Field(Of Boolean)(Fields.ISINVOICECONTACT)))
                                 Select row
                    ' ToList runs the deferred query here, inside the Try, so a failure while
                    ' reading any row is wrapped with the silo name.
                    linqResult = linqResult.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Contact_SimpleList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result gets Clone
                ' instead, which keeps the columns but has no rows.
                If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
                    cp.MasterData = linqResult.CopyToDataTable
                Else
                    cp.MasterData = MasterData.Clone
                End If
            Else
                cp.MasterData = MasterData.Copy
            End If

            Return cp
        End Function

    End Class

End Namespace
