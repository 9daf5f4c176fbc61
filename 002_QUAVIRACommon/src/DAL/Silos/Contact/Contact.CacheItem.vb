Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Contact

''' <summary>
''' Cache entry for contacts. Its four filter values drive both the stored procedure parameters and
''' the in-memory filter in ApplyLinq.
''' </summary>
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  Public Property ClientID As Integer?

  Public Property ContactID As Integer?

  Public Property IsActive As Boolean

  Public Property SupplierID As Integer?


  ''' <summary>
  ''' Builds new parameter objects on every read, so each call can be added to a different
  ''' SqlCommand.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
      parameters.Add(CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
      parameters.Add(CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      parameters.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
      Return parameters
    End Get
  End Property


  ''' <summary>
  ''' Holds the same four parameters as SQLParameters, so its count is always four here.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property


  Public Sub New()
  End Sub

  Public Sub New(ByVal ClientID As Integer?, ByVal ContactID As Integer?, ByVal IsActive As Boolean, ByVal SupplierID As Integer?)
    Me.ClientID = ClientID
    Me.ContactID = ContactID
    Me.IsActive = IsActive
    Me.SupplierID = SupplierID
  End Sub


  ''' <summary>
  ''' Returns a new item filtered from this item's MasterData. This item and its rows are left
  ''' unchanged.
  ''' </summary>
  Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal ContactID As Integer?, ByVal IsActive As Boolean, ByVal SupplierID As Integer?) As CacheItem

    'Scenario: User supplies ClientID filter.
    '-No cache exists so cache is brought in and applied to a new CacheItem object.
    '-User then changes ContactID filter.  The original CacheItem (without the applied ClientID filter) is used and the new ContactID filter applied 'on top'.
    '-So, each 'time' a filter is changed, a new filter object is created using the root/base cache.

    Dim result As New QUAVIRA.Common.DAL.Silos.Contact.CacheItem(Me.ClientID, Me.ContactID, Me.IsActive, Me.SupplierID)
    result.ClientID = ClientID
    result.ContactID = ContactID
    result.IsActive = IsActive
    result.SupplierID = SupplierID
    ' Carries the source's ID, expiry and max-rows flag, so the filtered item still reports the
    ' cache entry it came from.
    result.CacheItemID = Me.CacheItemID
    result.CacheExpiryMins = Me.CacheExpiryMins
    result.ExpiryDateTime = Me.ExpiryDateTime
    result.ProcName = Me.ProcName
    result.RootName = Me.RootName
    result.RootDisplayName = Me.RootDisplayName
    result.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      ' A Nothing ID, or IsActive False, lets every row through for that field. IsActive True
      ' keeps only active rows. A row whose ID column is DBNull never matches a supplied ID.
      Dim bag As IEnumerable(Of DataRow)
      Try
        '*now add your where statements here
        bag = From row In Me.MasterData
              Where (result.ClientID Is Nothing OrElse (result.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID)) _
                    And (result.ContactID Is Nothing OrElse (result.ContactID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONTACTID) = result.ContactID)) _
                    And (Not result.IsActive OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
                    And (result.SupplierID Is Nothing OrElse (result.SupplierID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = result.SupplierID))
            Select row
        bag = bag.ToList()
      Catch ex As Exception
        Throw New System.Exception("Linq filtering exception for Contact", ex)
      End Try

      ' The check is needed because CopyToDataTable throws on an empty sequence.
      If bag IsNot Nothing AndAlso bag.Count > 0 Then
        result.MasterData = bag.CopyToDataTable
      Else
        result.MasterData = Me.MasterData.Clone 'gets around 'DataTable already belongs to another DataSet' - this is an empty datatable but with schema kept
      End If
    Else
      ' This is a copy rather than the same table, so the new item never shares rows with the
      ' cache.
      result.MasterData = Me.MasterData.Copy
    End If

    Return result
  End Function

End Class


''' <summary>
''' Column names as returned by the procedure. ApplyLinq reads CLIENTID, CONTACTID, ISACTIVE and
''' SUPPLIERID by these names.
''' </summary>
Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public CONTACTID As String = "CONTACTID"
  Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"
  Public EMAILADDRESS As String = "EMAILADDRESS"
  Public FIRSTNAME As String = "FIRSTNAME"
  Public HOMEPHONE As String = "HOMEPHONE"
  Public ISACTIVE As String = "ISACTIVE"
  Public ISINVOICECONTACT As String = "ISINVOICECONTACT"
  Public ISKEYCONTACT As String = "ISKEYCONTACT"
  Public ISPOCONTACT As String = "ISPOCONTACT"
  Public LASTNAME As String = "LASTNAME"
  Public MOBILEPHONE As String = "MOBILEPHONE"
  Public NOTES As String = "NOTES"
  Public OFFICEPHONE As String = "OFFICEPHONE"
  Public POSITION As String = "POSITION"
  Public SUPPLIERID As String = "SUPPLIERID"
  Public TITLEID As String = "TITLEID"
  Public PHONE As String = "PHONE"
  Public ISSTATEMENTCONTACT As String = "ISSTATEMENTCONTACT"
End Module


End Namespace
