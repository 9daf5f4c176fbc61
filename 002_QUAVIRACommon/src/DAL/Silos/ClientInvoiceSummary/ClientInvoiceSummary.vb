' Holds one cached ClientInvoiceSummary result set with the filter values that produced it, and
' derives narrower result sets from it in memory. SQLParameters turns the seven filter properties
' into stored procedure inputs, and LinqParameters wraps the same list. ApplyLinq builds a new
' item whose MasterData keeps only those rows of this item's MasterData that match the given
' client, summary ID and flags. The Fields module supplies the column names the filter reads, so
' they must match the columns present in MasterData.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientInvoiceSummary
	''' <summary>
	''' Extends the framework cache item with this silo's filter values; the members ApplyLinq
	''' copies besides these (CacheItemID, expiry, ProcName, root names, IsMaxRows, MasterData) are
	''' inherited from the base class.
	''' </summary>
	Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property StatementDateFrom As Date?
    Public Property StatementDateTo As Date?
    Public Property ClientID As Integer?
    Public Property ClientInvoiceSummaryID As Integer?
    Public Property IsNotSent As Boolean
    Public Property IsNotWWAgency As Boolean
    Public Property IsWWAgency As Boolean

    ''' <summary>
    ''' Builds a fresh list on each read, one input parameter per filter property, with the nullable
    ''' values handed to ParameterHelper unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("StatementDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.StatementDateFrom))
            parameters.Add(ParameterHelper.CreateParameter("StatementDateTo", SqlDbType.Date, ParameterDirection.Input, Me.StatementDateTo))
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
            parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceSummaryID))
            parameters.Add(ParameterHelper.CreateParameter("IsNotSent", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotSent))
            parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWWAgency))
            parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsWWAgency))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base member and returns a new list holding the same seven parameters as
    ''' SQLParameters.
    ''' </summary>
    Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(StatementDateFrom As Date?, StatementDateTo As Date?, ClientID As Integer?,
                   ClientInvoiceSummaryID As Integer?, IsNotSent As Boolean, IsNotWWAgency As Boolean,
                   IsWWAgency As Boolean)
        Me.StatementDateFrom = StatementDateFrom
        Me.StatementDateTo = StatementDateTo
        Me.ClientID = ClientID
        Me.ClientInvoiceSummaryID = ClientInvoiceSummaryID
        Me.IsNotSent = IsNotSent
        Me.IsNotWWAgency = IsNotWWAgency
        Me.IsWWAgency = IsWWAgency
    End Sub

    ''' <summary>
    ''' The statement dates are taken from this item, while the other five filters come from the
    ''' arguments and overwrite the constructor values just passed in, so the new item describes the
    ''' narrower filter it holds.
    ''' </summary>
    Public Overloads Function ApplyLinq(ClientID As Integer?, ClientInvoiceSummaryID As Integer?,
                                        IsNotSent As Boolean, IsNotWWAgency As Boolean,
                                        IsWWAgency As Boolean) As CacheItem

        Dim l_CacheItem As New CacheItem(StatementDateFrom, StatementDateTo, Me.ClientID,
                                         Me.ClientInvoiceSummaryID, Me.IsNotSent, Me.IsNotWWAgency, Me.IsWWAgency)
        With l_CacheItem
            .ClientID = ClientID
            .ClientInvoiceSummaryID = ClientInvoiceSummaryID
            .IsNotSent = IsNotSent
            .IsNotWWAgency = IsNotWWAgency
            .IsWWAgency = IsWWAgency
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredData As IEnumerable(Of DataRow)
                Try
                    ' A Nothing ID matches every row, otherwise the row's column must equal it.
                    ' Each Boolean flag only narrows: when True the row's column must be True,
                    ' when False the row passes. For example, IsNotSent = True with IsWWAgency =
                    ' False keeps rows whose ISNOTSENT is True, whatever their ISWWAGENCY.
                    ' Field(Of Boolean) throws on a DBNull cell.
                    filteredData = From row In Me.MasterData
                                   Where ((.ClientID Is Nothing OrElse (Not .ClientID Is Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = .ClientID))) _
                                     AndAlso ((.ClientInvoiceSummaryID Is Nothing OrElse (Not .ClientInvoiceSummaryID Is Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTINVOICESUMMARYID) = .ClientInvoiceSummaryID))) _
                                     AndAlso (Not (.IsNotSent AndAlso ((Not .IsNotSent OrElse Not row.Field(Of Boolean)(Fields.ISNOTSENT))))) _
                                     AndAlso (Not (.IsNotWWAgency AndAlso ((Not .IsNotWWAgency OrElse Not row.Field(Of Boolean)(Fields.ISNOTWWAGENCY))))) _
                                     AndAlso (Not (.IsWWAgency AndAlso ((Not .IsWWAgency OrElse Not row.Field(Of Boolean)(Fields.ISWWAGENCY)))))
                                   Select row
                    ' ToList runs the deferred query here, inside the Try, so a missing column or
                    ' a DBNull flag cell surfaces as the wrapped exception below rather than later
                    ' at CopyToDataTable.
                    filteredData = filteredData.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ClientInvoiceSummary",ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives
                ' a table with the same columns and no rows.
                If Not filteredData Is Nothing AndAlso filteredData.Count > 0 Then
                    .MasterData = filteredData.CopyToDataTable
                Else
                    .MasterData = Me.MasterData.Clone
                End If
            Else
                .MasterData = Me.MasterData.Copy
            End If
        End With
        Return l_CacheItem
    End Function

End Class

''' <summary>
''' Column names of the cached result set; ApplyLinq reads CLIENTID, CLIENTINVOICESUMMARYID and the
''' three flag columns through these names.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public INVOICEADDRESSTEXT As String = "INVOICEADDRESSTEXT"
    Public INVOICECONTACTEMAILADDRESS As String = "INVOICECONTACTEMAILADDRESS"
    Public INVOICECONTACTNAME As String = "INVOICECONTACTNAME"
    Public ISNOTSENT As String = "ISNOTSENT"
    Public SENTDATETIME As String = "SENTDATETIME"
    Public STATEMENTDATETIME As String = "STATEMENTDATETIME"
    Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
    Public ISWWAGENCY As String = "ISWWAGENCY"
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
End Module
End Namespace
