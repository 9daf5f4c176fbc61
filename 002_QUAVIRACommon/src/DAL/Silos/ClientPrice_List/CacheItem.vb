' Carries a set of product and client filter values, exposes them as SQL input parameters for a
' stored-procedure call, and can derive a new cache entry whose rows are a filtered subset of this
' entry's MasterData. SQLParameters builds a fresh 22-entry list on each read, and LinqParameters
' wraps a copy of that list. ApplyLinq clones this entry through the full constructor and replaces
' the 18 filter values it receives as arguments. It then copies the inherited cache settings and
' runs a LINQ query over MasterData in which an unset ID or a False flag imposes no condition.
' MasterData must already be populated on this instance before ApplyLinq is called, since every
' branch of ApplyLinq reads it.
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Linq
Imports QUAVIRA.Common.DAL.Delegates
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos.DAL


Namespace DAL.Silos.ClientPrice_List
''' <summary>
''' Adds the filter criteria to the inherited cache entry; the inherited members (MasterData,
''' CacheItemID, expiry and procedure names) are read and copied by ApplyLinq.
''' </summary>
Public Class CacheItem
Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "

     ''' <summary>
     ''' Sent to the stored procedure only; ApplyLinq never filters rows on it and passes this
     ''' instance's value through unchanged.
     ''' </summary>
     Public Property DBSearchText As String

 
     ''' <summary>
     ''' For each nullable ID, Nothing means "no filter" in ApplyLinq, while a value keeps only rows
     ''' whose column equals it.
     ''' </summary>
     Public Property AccountManagerUID As Integer?

 
     Public Property ClientID As Integer?

 
     ''' <summary>
     ''' For each Boolean flag, False imposes no condition in ApplyLinq and True keeps only rows
     ''' whose column is True, so a flag can narrow results but never exclude True rows.
     ''' </summary>
     Public Property IsBiodynamic As Boolean

 
     Public Property IsFineWine As Boolean

 
     Public Property IsOrganic As Boolean

 
     Public Property IsSparkling As Boolean

 
     Public Property ProducerID As Integer?

 
     Public Property ProductCategoryID As Integer?

 
     Public Property ProductID As Integer?

 
     Public Property ProductSubCategoryID As Integer?

 
     Public Property ProductTypeID As Integer?

 
     ''' <summary>
     ''' Like DBSearchText, this is not an ApplyLinq argument, so a derived item keeps this
     ''' instance's value and it never filters rows.
     ''' </summary>
     Public Property SupplierID As Integer?

 
     Public Property IsAgency As Boolean

 
     Public Property IsVegan As Boolean

 
     Public Property IsVegetarian As Boolean

 
     Public Property IsVindies As Boolean

 
     Public Property IsAgencyOrVindies As Boolean

 
     Public Property IsNotAgencyAndNotVindies As Boolean

 
     Public Property ClientPriceGroupID As Integer?

 
     ''' <summary>
     ''' Both strength bounds reach the stored procedure only; ApplyLinq copies them across but does
     ''' not compare them against any row.
     ''' </summary>
     Public Property MaxProductStrength As Nullable(Of Decimal)

 
     Public Property MinProductStrength As Nullable(Of Decimal)

 
 
	''' <summary>
	''' List of SQL parameters, used when invoking a stored procedure. (eg. keys for a load, item for an update)
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			' A new list and new parameter calls on every read, so callers can modify the returned
			' list without affecting later reads.
			Dim list As New List(Of SqlParameter)

            ' Parameters are added in the same order as the constructor arguments; each nullable
            ' property is passed through as it stands, including Nothing.
            list.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
			list.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
			list.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			list.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
			list.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
			list.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
			list.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
			list.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
			list.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
			list.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			list.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
			list.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
			list.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
			list.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
			list.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
			list.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
			list.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
			list.Add(ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, IsAgencyOrVindies))
			list.Add(ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, IsNotAgencyAndNotVindies))
			list.Add(ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
			list.Add(ParameterHelper.CreateParameter("MaxProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MaxProductStrength))
			list.Add(ParameterHelper.CreateParameter("MinProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MinProductStrength))

			Return list
		End Get
	End Property

 
	''' <summary>
	''' List of Linq filter parameters, used when filtering the cache. (Expressed as SQL parameters)
	''' </summary>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)

		' Note that the read only linq parameter returns a copy of the SQL parameters.
        Get
			Dim list As New List(Of SqlParameter)
            ' Holds the same 22 entries, in the same order, as SQLParameters.
            list.AddRange(SQLParameters)

            Return list
		End Get
    End Property

#End Region

#Region " Construction "

     ''' <summary>
     ''' Leaves every ID Nothing and every flag False, which ApplyLinq treats as no filtering at
     ''' all.
     ''' </summary>
     Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Assigns all 22 criteria; ApplyLinq relies on this to clone an entry before overriding part
    ''' of it.
    ''' </summary>
    Public Sub New(ByVal DBSearchText As String, ByVal AccountManagerUID As Integer?, ByVal ClientID As Integer?, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal SupplierID As Integer?, ByVal IsAgency As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVindies As Boolean, ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean, ByVal ClientPriceGroupID As Integer?, ByVal MaxProductStrength As Nullable(Of Decimal), ByVal MinProductStrength As Nullable(Of Decimal))
        Me.DBSearchText = DBSearchText
		Me.AccountManagerUID = AccountManagerUID
		Me.ClientID = ClientID
		Me.IsBiodynamic = IsBiodynamic
		Me.IsFineWine = IsFineWine
		Me.IsOrganic = IsOrganic
		Me.IsSparkling = IsSparkling
		Me.ProducerID = ProducerID
		Me.ProductCategoryID = ProductCategoryID
		Me.ProductID = ProductID
		Me.ProductSubCategoryID = ProductSubCategoryID
		Me.ProductTypeID = ProductTypeID
		Me.SupplierID = SupplierID
		Me.IsAgency = IsAgency
		Me.IsVegan = IsVegan
		Me.IsVegetarian = IsVegetarian
		Me.IsVindies = IsVindies
		Me.IsAgencyOrVindies = IsAgencyOrVindies
		Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
		Me.ClientPriceGroupID = ClientPriceGroupID
		Me.MaxProductStrength = MaxProductStrength
		Me.MinProductStrength = MinProductStrength
	End Sub

     ''' <summary>
     ''' Returns a new entry rather than changing this one; this instance's MasterData is only read.
     ''' </summary>
     Public Function ApplyLinq(ByVal AccountManagerUID As Integer?, ByVal ClientID As Integer?, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal IsAgency As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVindies As Boolean, ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean, ByVal ClientPriceGroupID As Integer?) As CacheItem

        ' The unqualified DBSearchText, SupplierID and strength bounds resolve to this instance's
        ' properties because no parameter shares their names; the other 18 need Me because the
        ' parameters shadow them.
        Dim item As New CacheItem(DBSearchText, Me.AccountManagerUID, Me.ClientID, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, SupplierID, Me.IsAgency, Me.IsVegan, Me.IsVegetarian, Me.IsVindies, Me.IsAgencyOrVindies, Me.IsNotAgencyAndNotVindies, Me.ClientPriceGroupID, MaxProductStrength, MinProductStrength)

		' The arguments now overwrite the cloned values, so the filter below uses the caller's
		' criteria, not this instance's.
		item.AccountManagerUID = AccountManagerUID
		item.ClientID = ClientID
		item.IsBiodynamic = IsBiodynamic
		item.IsFineWine = IsFineWine
		item.IsOrganic = IsOrganic
		item.IsSparkling = IsSparkling
		item.ProducerID = ProducerID
		item.ProductCategoryID = ProductCategoryID
		item.ProductID = ProductID
		item.ProductSubCategoryID = ProductSubCategoryID
		item.ProductTypeID = ProductTypeID
		item.IsAgency = IsAgency
		item.IsVegan = IsVegan
		item.IsVegetarian = IsVegetarian
		item.IsVindies = IsVindies
		item.IsAgencyOrVindies = IsAgencyOrVindies
		item.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
		item.ClientPriceGroupID = ClientPriceGroupID

		' Carries the inherited cache settings across so the derived entry has the same
		' CacheItemID, expiry and procedure names as its source.
		item.CacheItemID = CacheItemID
		item.CacheExpiryMins = CacheExpiryMins
		item.ExpiryDateTime = ExpiryDateTime
		item.ProcName = ProcName
		item.RootName = RootName
		item.RootDisplayName = RootDisplayName
		item.IsMaxRows = IsMaxRows

        ' Each reference to LinqParameters rebuilds both lists, so this check constructs the
        ' parameter list twice.
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

            ' Create a Linq query for the master data that projects each row. 
            ' We will use linq where filtering if linq parameters have been passed in.
            Dim query As IEnumerable(Of DataRow)
            ' Any failure while building or evaluating the query is caught and rethrown below with
            ' the cause attached.
            Try

                ' Example: with ProducerID = 7, IsOrganic = True and everything else unset or
                ' False, a row with ProducerID 7 and IsOrganic True is kept, while a row with
                ' ProducerID 5 is dropped. Flag columns are read as non-nullable Boolean, so a
                ' DBNull in one of them throws when that flag is True.
                query = From row As DataRow In MasterData.AsEnumerable()
                    Where (item.AccountManagerUID Is Nothing OrElse If(item.AccountManagerUID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.AccountManagerUID)) = item.AccountManagerUID) AndAlso _
                          (item.ClientID Is Nothing OrElse If(item.ClientID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ClientID)) = item.ClientID) AndAlso _
                          (item.IsBiodynamic = False OrElse (row.Field(Of Boolean)(Fields.IsBiodynamic))) AndAlso _
                          (item.IsFineWine = False OrElse (row.Field(Of Boolean)(Fields.IsFineWine))) AndAlso _
                          (item.IsOrganic = False OrElse (row.Field(Of Boolean)(Fields.IsOrganic))) AndAlso _
                          (item.IsSparkling = False OrElse (row.Field(Of Boolean)(Fields.IsSparkling))) AndAlso _
                          (item.ProducerID Is Nothing OrElse If(item.ProducerID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ProducerID)) = item.ProducerID) AndAlso _
                          (item.ProductCategoryID Is Nothing OrElse If(item.ProductCategoryID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ProductCategoryID)) = item.ProductCategoryID) AndAlso _
                          (item.ProductID Is Nothing OrElse If(item.ProductID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ProductID)) = item.ProductID) AndAlso _
                          (item.ProductSubCategoryID Is Nothing OrElse If(item.ProductSubCategoryID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ProductSubCategoryID)) = item.ProductSubCategoryID) AndAlso _
                          (item.ProductTypeID Is Nothing OrElse If(item.ProductTypeID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ProductTypeID)) = item.ProductTypeID) AndAlso _
                          (item.IsAgency = False OrElse (row.Field(Of Boolean)(Fields.IsAgency))) AndAlso _
                          (item.IsVegan = False OrElse (row.Field(Of Boolean)(Fields.IsVegan))) AndAlso _
                          (item.IsVegetarian = False OrElse (row.Field(Of Boolean)(Fields.IsVegetarian))) AndAlso _
                          (item.IsVindies = False OrElse (row.Field(Of Boolean)(Fields.IsVindies))) AndAlso _
                          (item.IsAgencyOrVindies = False OrElse (row.Field(Of Boolean)(Fields.IsAgencyOrVindies))) AndAlso _
                          (item.IsNotAgencyAndNotVindies = False OrElse (row.Field(Of Boolean)(Fields.IsNotAgencyAndNotVindies))) AndAlso _
                          (item.ClientPriceGroupID Is Nothing OrElse If(item.ClientPriceGroupID Is Nothing, Nothing, row.Field(Of Integer?)(Fields.ClientPriceGroupID)) = item.ClientPriceGroupID)
                      Select row
                ' LINQ queries run lazily; ToList forces evaluation here, inside the Try, so
                ' errors from reading row fields surface now rather than at the Count check below.
                query = query.ToList()

            ' There is likely a syntax error in the supplied filter parameters.
            Catch ex As Exception
                ' The original exception is kept as InnerException, so the underlying cause, such
                ' as a missing column or a DBNull cast, stays visible to callers.
                Throw New Exception("Linq filtering exception for ClientPrice_List", ex)
            End Try

            ' If we found rows, then place them in the item master data.
            If Not query Is Nothing AndAlso query.Count > 0 Then
                ' CopyToDataTable fails on an empty sequence, hence the Count check.
                item.MasterData = query.CopyToDataTable
            Else
                ' Clone copies the table schema without any rows, so a filter that matches nothing
                ' still yields a table with the expected columns and zero rows.
                item.MasterData = MasterData.Clone
            End If
        Else

            ' Otherwise simply give the item a copy of the cached master data.
            item.MasterData = MasterData.Copy
        End If
        ' The caller receives an independent entry whose MasterData is either a filtered copy, an
        ' empty table with the same schema, or a full copy.
        Return item
    End Function

#End Region

End Class
End Namespace
