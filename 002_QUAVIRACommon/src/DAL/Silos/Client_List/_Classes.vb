' Client List filter values are carried in two forms: as a list of SQL input parameters for the
' stored procedure, and as predicates applied with LINQ to an already loaded MasterData table.
' ApplyLinq copies this item's filters and cache settings into a new item and overrides the
' filters passed in. It then narrows a copy of this item's MasterData by them, so the source table
' is left unchanged. The Fields module holds the column names those predicates read, so they must
' match the columns in MasterData. DBSearchText and FilterDirectDebitScheduleTypeID are sent to
' SQL but are not filtered again in memory.
Namespace DAL.Silos.Client_List

  ''' <summary>
  ''' Extended cache item properties for Client List screen
  ''' </summary>
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Database text search - used for cache item
    ''' </summary> 
    Public Property DBSearchText As String

    ''' <summary>
    ''' Filter for Account Manager User - used for cache item and sql proc parameters
    ''' </summary>
    ''' <value>AccountManagerUID</value>
    Public Property AccountManagerUID As Integer?


    ''' <summary>
    ''' Filter for specific Client ID - for search screens.
    ''' </summary>
    ''' <value>ID</value>
    Public Property ClientID As Integer?

    ''' <summary>
    ''' Filter for specific Client Price Group ID
    ''' </summary>
    ''' <value>ID</value>
    Public Property ClientPriceGroupID As Integer?

    ''' <summary>
    ''' Filter for specific Client Type ID
    ''' </summary>
    ''' <value>Lookup ID</value>
    Public Property ClientTypeID As Integer?

    ''' <summary>
    ''' Filter IsActive option
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsActive As Boolean

    ''' <summary>
    ''' Filter IsNotAnonymous option - used for cache item and sql proc parameters
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsNotAnonymous As Boolean

    ''' <summary>
    ''' Filter for set of Client Direct Debit Schedule Type ID
    ''' (ie, NULL, Quarterly (1))
    ''' </summary>
    ''' <value>Lookup ID</value>
    Public Property FilterDirectDebitScheduleTypeID As Integer?

    ''' <summary>
    ''' Filter IsNotWWAgency option
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsNotWWAgency As Boolean

    ''' <summary>
    ''' Filter IsWWAgency option
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsWWAgency As Boolean

    ''' <summary>
    ''' Filter IsWooCommerce option
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsWooCommerce As Boolean

    ''' <summary>
    ''' Filter IsNotWooCommerce option
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsNotWooCommerce As Boolean

    ''' <summary>
    ''' SQL procedure parameters - used when executing procedure
    ''' </summary>
    ''' <value>List of SQL Parameters</value>
    Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' A new list is built on every read, so a caller can add to or change the returned list
        ' without affecting later reads or LinqParameters.
        Dim parameters = New List(Of SqlClient.SqlParameter)

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
   
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))

        ' Boolean flags are always sent as bit values, so an unset flag reaches the procedure as 0
        ' and cannot be told apart from one deliberately set to False.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotAnonymous", SqlDbType.Bit, ParameterDirection.Input, IsNotAnonymous))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterDirectDebitScheduleTypeID", SqlDbType.Int, ParameterDirection.Input, FilterDirectDebitScheduleTypeID))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsNotWWAgency))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsWooCommerce", SqlDbType.Bit, ParameterDirection.Input, IsWooCommerce))

        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotWooCommerce", SqlDbType.Bit, ParameterDirection.Input, IsNotWooCommerce))

        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' LINQ parameters - used when filtering cached datatable with Linq, often same as SQLParameters
    ''' </summary>
    ''' <value>List of SQL Parameters</value>
    Public Shadows ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        ' The SQL parameter objects are added to a separate list, and that list is rebuilt each
        ' time the property is read; ApplyLinq reads it only to decide whether to filter.
        Dim parameters = New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Leaves every filter at its default: Nothing for the nullable IDs, Nothing for the search
    ''' text and False for every flag.
    ''' </summary>
    Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Only the filter properties are set here; cache settings and MasterData keep the base
    ''' defaults, which is why ApplyLinq copies those separately.
    ''' </summary>
    Sub New(DBSearchText As String, AccountManagerUID As Integer?, ClientID As Integer?, ClientPriceGroupID As Integer?, ClientTypeID As Integer?, IsActive As Boolean, IsNotAnonymous As Boolean, FilterDirectDebitScheduleTypeID As Integer?, IsNotWWAgency As Boolean, IsWWAgency As Boolean, IsWooCommerce As Boolean, IsNotWooCommerce As Boolean)
      Me.DBSearchText = DBSearchText
      Me.AccountManagerUID = AccountManagerUID
      Me.ClientID = ClientID
      Me.ClientPriceGroupID = ClientPriceGroupID
      Me.ClientTypeID = ClientTypeID
      Me.IsActive = IsActive
      Me.IsNotAnonymous = IsNotAnonymous
      Me.FilterDirectDebitScheduleTypeID = FilterDirectDebitScheduleTypeID
      Me.IsNotWWAgency = IsNotWWAgency
      Me.IsWWAgency = IsWWAgency
      Me.IsWooCommerce = IsWooCommerce
      Me.IsNotWooCommerce = IsNotWooCommerce
    End Sub

    ''' <summary>
    ''' Apply LINQ-to-dataset filtering on Master Data
    ''' </summary>
    ''' <returns>Cache item</returns>
    Public Function ApplyLinq(AccountManagerUID As Integer?, ClientID As Integer?, ClientPriceGroupID As Integer?, ClientTypeID As Integer?, IsActive As Boolean, IsNotAnonymous As Boolean, IsNotWWAgency As Boolean, IsWWAgency As Boolean, IsWooCommerce As Boolean, IsNotWooCommerce As Boolean) As CacheItem

      ' Starting from a full copy of the filters keeps DBSearchText and
      ' FilterDirectDebitScheduleTypeID, which ApplyLinq does not take as arguments, carried over
      ' unchanged.
      Dim obj = New CacheItem(Me.DBSearchText,
                              Me.AccountManagerUID,
                              Me.ClientID,
                              Me.ClientPriceGroupID,
                              Me.ClientTypeID,
                              Me.IsActive,
                              Me.IsNotAnonymous,
                              Me.FilterDirectDebitScheduleTypeID,
                              Me.IsNotWWAgency,
                              Me.IsWWAgency,
                              Me.IsWooCommerce,
                              Me.IsNotWooCommerce)

      ' Each argument replaces the copied value, so passing Nothing or False removes that filter
      ' rather than keeping the current one.
      obj.AccountManagerUID = AccountManagerUID
      obj.ClientID = ClientID
      obj.ClientPriceGroupID = ClientPriceGroupID
      obj.ClientTypeID = ClientTypeID
      obj.IsActive = IsActive
      obj.IsNotAnonymous = IsNotAnonymous
      obj.IsNotWWAgency = IsNotWWAgency
      obj.IsWWAgency = IsWWAgency
      obj.IsWooCommerce = IsWooCommerce
      obj.IsNotWooCommerce = IsNotWooCommerce
      ' The cache identity, expiry, procedure and root names are carried over so the filtered item
      ' reports the same settings as its source.
      obj.CacheItemID = Me.CacheItemID
      obj.CacheExpiryMins = Me.CacheExpiryMins
      obj.ExpiryDateTime = Me.ExpiryDateTime
      obj.ProcName = Me.ProcName
      obj.RootName = Me.RootName
      obj.RootDisplayName = Me.RootDisplayName
      obj.IsMaxRows = Me.IsMaxRows

      'build linq parameter set
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim rows As IEnumerable(Of System.Data.DataRow)
        Try
          ' An ID filter applies only when it has a value, and a row whose ID column is null does
          ' not match a given ID. A flag restricts rows only when True; False means the column is
          ' ignored, not that it must be False. For example, with IsActive False and IsWWAgency
          ' True, every row whose ISWWAGENCY is True is kept whatever its ISACTIVE value. The
          ' query is lazy, so nothing runs until the next line.
          rows = From row _
                  In Me.MasterData _
                  Where _
                  If(Not obj.AccountManagerUID Is Nothing, If(Not obj.AccountManagerUID Is Nothing, row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = obj.AccountManagerUID, False), True) _
                  AndAlso If(Not obj.ClientID Is Nothing, If(Not obj.ClientID Is Nothing, row.Field(Of Integer?)(Fields.CLIENTID) = obj.ClientID, False), True) _
                  AndAlso If(Not obj.ClientPriceGroupID Is Nothing, If(Not obj.ClientPriceGroupID Is Nothing, row.Field(Of Integer?)(Fields.CLIENTPRICEGROUPID) = obj.ClientPriceGroupID, False), True) _
                  AndAlso If(Not obj.ClientTypeID Is Nothing, If(Not obj.ClientTypeID Is Nothing, row.Field(Of Integer?)(Fields.CLIENTTYPEID) = obj.ClientTypeID, False), True) _
                  AndAlso If(obj.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE) = True, True) _
                  AndAlso If(obj.IsNotAnonymous, row.Field(Of Boolean)(Fields.ISNOTANONYMOUS) = True, True) _
                  AndAlso If(obj.IsNotWWAgency, row.Field(Of Boolean)(Fields.ISNOTWWAGENCY) = True, True) _
                  AndAlso If(obj.IsWWAgency, row.Field(Of Boolean)(Fields.ISWWAGENCY) = True, True) _
                  AndAlso If(obj.IsWooCommerce, row.Field(Of Boolean)(Fields.ISWOOCOMMERCE) = True, True) _
                  AndAlso If(obj.IsNotWooCommerce, row.Field(Of Boolean)(Fields.ISNOTWOOCOMMERCE) = True, True) _
                  Select row
          ' ToList forces the query to run inside the Try block. Without it, errors would surface
          ' later on enumeration instead of here. Such errors include a missing column or a DBNull
          ' in a column read as Boolean.
          rows = rows.ToList()
        Catch ex As Exception
          ' The original error is kept as the inner exception, so the failing column or cast can
          ' still be found.
          Throw New Exception("Linq filtering exception for Client_List", ex)
        End Try
       
        ' CopyToDataTable throws on an empty sequence, so an empty result instead takes the
        ' schema-only Clone of the master table.
        If Not rows Is Nothing AndAlso rows.Count > 0 Then
          obj.MasterData = rows.CopyToDataTable
        Else
          obj.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates schema and rows, so even unfiltered results never share a DataTable
        ' instance with the source item.
        obj.MasterData = Me.MasterData.Copy
      End If

      Return obj
    End Function

  End Class

End Namespace


Namespace DAL.Silos.Client_List

  ''' <summary>
  ''' These are column names passed to DataRow.Field. They are public mutable fields rather than
  ''' constants, so assigning one changes the lookup for every caller. Of these, ApplyLinq reads the
  ''' four ID columns and the six flag columns.
  ''' </summary>
  Public Module Fields
    Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTPRICEGROUPID As String = "CLIENTPRICEGROUPID"
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public DIRECTDEBITSCHEDULETYPENAME As String = "DIRECTDEBITSCHEDULETYPENAME"
    ''' <summary>
    ''' The flag columns are read with Field(Of Boolean), so a DBNull in any of them makes the LINQ
    ''' filter throw once it runs.
    ''' </summary>
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTANONYMOUS As String = "ISNOTANONYMOUS"
    Public ISSENTSTATEMENTS As String = "ISSENTSTATEMENTS"

    Public KEYCONTACTEMAIL As String = "KEYCONTACTEMAIL"
    Public KEYCONTACTFIRSTNAME As String = "KEYCONTACTFIRSTNAME"
    Public KEYCONTACTLASTNAME As String = "KEYCONTACTLASTNAME"

    ''' <summary>
    ''' The name matches the procedure parameter, but ApplyLinq never reads this column, so a
    ''' filtered result keeps whatever direct debit filtering the source data already had.
    ''' </summary>
    Public FILTERDIRECTDEBITSCHEDULETYPEID As String = "FILTERDIRECTDEBITSCHEDULETYPEID"

    Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
    Public ISWWAGENCY As String = "ISWWAGENCY"

    Public ISWOOCOMMERCE As String = "ISWOOCOMMERCE"
    Public ISNOTWOOCOMMERCE As String = "ISNOTWOOCOMMERCE"

    Public DEFAULTDELIVERYMETHODNAME As String = "DEFAULTDELIVERYMETHODNAME"
    Public SHORTNOTES As String = "SHORTNOTES"
    Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
    Public ISWOOCOMMERCEGUEST As String = "ISWOOCOMMERCEGUEST"
    Public MAINDELIVERYPOSTCODE As String = "MAINDELIVERYPOSTCODE"
    Public MAINDELIVERYTOWN As String = "MAINDELIVERYTOWN"

  End Module

End Namespace
