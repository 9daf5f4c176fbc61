' Gives the partial AppDBService class one read-only property per entity, each returning a lazily
' created API object built from DBConnection.AppDbCredentials. Each entity also has a companion
' _IsInstantiated flag that tells callers whether the property has ever been read, without
' creating the object. The file also holds shared data-access helpers. One drains a
' BlockingCollection, one builds SqlParameters with null defaults, and one renders a readable EXEC
' statement for a procedure and its parameters. AppDBCredentials is a plain holder for the
' connection settings the API objects are built from.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Namespace DAL
Partial Public Class AppDBService

#Region "Properties"

#Region "Silos"

    ''' <summary>
    ''' Every entity property below follows this pattern: the first read constructs the API, and
    ''' every later read returns the same cached instance.
    ''' </summary>
    Public ReadOnly Property TwoFactorType As TwoFactorType.API
        Get
            ' The credentials are passed only when the field is Nothing. A later read does not
            ' call the constructor again with whatever DBConnection.AppDbCredentials holds at that
            ' time.
            If _twoFactorType Is Nothing Then _twoFactorType = New TwoFactorType.API(DBConnection.AppDbCredentials)
            ' The flag is set on every read, not just on the read that constructs. Once it is True
            ' it stays True, because nothing here resets it.
            _twoFactorType_IsInstantiated = True
            Return _twoFactorType
        End Get
    End Property
    '<FIELD>


    Public ReadOnly Property UnauthorisedSession_IsInstantiated As Boolean
        Get
            ' Reading this flag never constructs the API. Code can test whether
            ' UnauthorisedSession has been used without the side effect that reading the
            ' UnauthorisedSession property would have.
            Return _unauthorisedSession_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern: the instance is cached per AppDBService object, so two AppDBService
    ''' instances each hold their own UnauthorisedSession API.
    ''' </summary>
    Public ReadOnly Property UnauthorisedSession As UnauthorisedSession.API
        Get
            If _unauthorisedSession Is Nothing Then _unauthorisedSession = New UnauthorisedSession.API(DBConnection.AppDbCredentials)
            ' The flag only becomes True after construction succeeds. If the API constructor
            ' throws, this line is skipped and the flag stays False.
            _unauthorisedSession_IsInstantiated = True
            Return _unauthorisedSession
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property Variety_IsInstantiated As Boolean
        Get
            ' Reports False until the Variety getter below has completed at least once.
            Return _variety_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with the application database credentials and reused for the life of
    ''' this AppDBService.
    ''' </summary>
    Public ReadOnly Property Variety As Variety.API
        Get
            If _variety Is Nothing Then _variety = New Variety.API(DBConnection.AppDbCredentials)
            _variety_IsInstantiated = True
            Return _variety
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property VATRate_IsInstantiated As Boolean
        Get
            Return _vATRate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' VATRate and VATType keep separate backing fields, so reading one never creates the other.
    ''' </summary>
    Public ReadOnly Property VATRate As VATRate.API
        Get
            If _vATRate Is Nothing Then _vATRate = New VATRate.API(DBConnection.AppDbCredentials)
            _vATRate_IsInstantiated = True
            Return _vATRate
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property VATType_IsInstantiated As Boolean
        Get
            Return _vATType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Uses the same credentials source as every other property here, so all of these APIs target
    ''' the same configured database.
    ''' </summary>
    Public ReadOnly Property VATType As VATType.API
        Get
            If _vATType Is Nothing Then _vATType = New VATType.API(DBConnection.AppDbCredentials)
            _vATType_IsInstantiated = True
            Return _vATType
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property VoucherNo_IsInstantiated As Boolean
        Get
            Return _voucherNo_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' VoucherNo, VoucherNo_List and VoucherNo_Search are three distinct API types, each with its
    ''' own cached instance and flag.
    ''' </summary>
    Public ReadOnly Property VoucherNo As VoucherNo.API
        Get
            If _voucherNo Is Nothing Then _voucherNo = New VoucherNo.API(DBConnection.AppDbCredentials)
            _voucherNo_IsInstantiated = True
            Return _voucherNo
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property VoucherNo_List_IsInstantiated As Boolean
        Get
            Return _voucherNo_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The list API is built independently of VoucherNo, and reading it leaves
    ''' VoucherNo_IsInstantiated unchanged.
    ''' </summary>
    Public ReadOnly Property VoucherNo_List As VoucherNo_List.API
        Get
            If _voucherNo_List Is Nothing Then _voucherNo_List = New VoucherNo_List.API(DBConnection.AppDbCredentials)
            _voucherNo_List_IsInstantiated = True
            Return _voucherNo_List
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property VoucherNo_Search_IsInstantiated As Boolean
        Get
            Return _voucherNo_Search_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The search API follows the same first-read construction, so its cost is paid only by callers
    ''' that actually use it.
    ''' </summary>
    Public ReadOnly Property VoucherNo_Search As VoucherNo_Search.API
        Get
            If _voucherNo_Search Is Nothing Then _voucherNo_Search = New VoucherNo_Search.API(DBConnection.AppDbCredentials)
            _voucherNo_Search_IsInstantiated = True
            Return _voucherNo_Search
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WebsiteAction_IsInstantiated As Boolean
        Get
            Return _websiteAction_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached after the first read; repeated reads return the same WebsiteAction.API reference.
    ''' </summary>
    Public ReadOnly Property WebsiteAction As WebsiteAction.API
        Get
            If _websiteAction Is Nothing Then _websiteAction = New WebsiteAction.API(DBConnection.AppDbCredentials)
            _websiteAction_IsInstantiated = True
            Return _websiteAction
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_Calc_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_Calc_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The WooCommerceExport_* properties each expose a separate API type. None of them shares an
    ''' instance or a flag with another.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_Calc As WooCommerceExport_Calc.API
        Get
            If _wooCommerceExport_Calc Is Nothing Then _wooCommerceExport_Calc = New WooCommerceExport_Calc.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_Calc_IsInstantiated = True
            Return _wooCommerceExport_Calc
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_Category_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_Category_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazy like the rest: nothing is constructed for categories unless this getter is read.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_Category As WooCommerceExport_Category.API
        Get
            If _wooCommerceExport_Category Is Nothing Then _wooCommerceExport_Category = New WooCommerceExport_Category.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_Category_IsInstantiated = True
            Return _wooCommerceExport_Category
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_CategorySent_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_CategorySent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The Sent variant has its own type and cache, separate from WooCommerceExport_Category.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_CategorySent As WooCommerceExport_CategorySent.API
        Get
            If _wooCommerceExport_CategorySent Is Nothing Then _wooCommerceExport_CategorySent = New WooCommerceExport_CategorySent.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_CategorySent_IsInstantiated = True
            Return _wooCommerceExport_CategorySent
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_Product_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_Product_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The export product API is created once per AppDBService and then reused.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_Product As WooCommerceExport_Product.API
        Get
            If _wooCommerceExport_Product Is Nothing Then _wooCommerceExport_Product = New WooCommerceExport_Product.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_Product_IsInstantiated = True
            Return _wooCommerceExport_Product
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_ProductAttribute_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_ProductAttribute_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceExport_ProductAttribute As WooCommerceExport_ProductAttribute.API
        Get
            If _wooCommerceExport_ProductAttribute Is Nothing Then _wooCommerceExport_ProductAttribute = New WooCommerceExport_ProductAttribute.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_ProductAttribute_IsInstantiated = True
            Return _wooCommerceExport_ProductAttribute
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_ProductBySKU_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_ProductBySKU_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' A separate API type from WooCommerceExport_Product, with its own instance and its own
    ''' _IsInstantiated flag.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_ProductBySKU As WooCommerceExport_ProductBySKU.API
        Get
            If _wooCommerceExport_ProductBySKU Is Nothing Then _wooCommerceExport_ProductBySKU = New WooCommerceExport_ProductBySKU.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_ProductBySKU_IsInstantiated = True
            Return _wooCommerceExport_ProductBySKU
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_ProductCategory_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_ProductCategory_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceExport_ProductCategory As WooCommerceExport_ProductCategory.API
        Get
            If _wooCommerceExport_ProductCategory Is Nothing Then _wooCommerceExport_ProductCategory = New WooCommerceExport_ProductCategory.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_ProductCategory_IsInstantiated = True
            Return _wooCommerceExport_ProductCategory
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_ProductSent_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_ProductSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Reading this property sets WooCommerceExport_ProductSent_IsInstantiated even if the caller
    ''' never uses the returned object.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_ProductSent As WooCommerceExport_ProductSent.API
        Get
            If _wooCommerceExport_ProductSent Is Nothing Then _wooCommerceExport_ProductSent = New WooCommerceExport_ProductSent.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_ProductSent_IsInstantiated = True
            Return _wooCommerceExport_ProductSent
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_ProductTag_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_ProductTag_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceExport_ProductTag As WooCommerceExport_ProductTag.API
        Get
            If _wooCommerceExport_ProductTag Is Nothing Then _wooCommerceExport_ProductTag = New WooCommerceExport_ProductTag.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_ProductTag_IsInstantiated = True
            Return _wooCommerceExport_ProductTag
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_Refresh_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_Refresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built with the same credentials as the other export APIs, on first read only.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_Refresh As WooCommerceExport_Refresh.API
        Get
            If _wooCommerceExport_Refresh Is Nothing Then _wooCommerceExport_Refresh = New WooCommerceExport_Refresh.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_Refresh_IsInstantiated = True
            Return _wooCommerceExport_Refresh
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_Tag_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_Tag_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceExport_Tag As WooCommerceExport_Tag.API
        Get
            If _wooCommerceExport_Tag Is Nothing Then _wooCommerceExport_Tag = New WooCommerceExport_Tag.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_Tag_IsInstantiated = True
            Return _wooCommerceExport_Tag
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceExport_TagSent_IsInstantiated As Boolean
        Get
            Return _wooCommerceExport_TagSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The TagSent API is kept apart from WooCommerceExport_Tag, just as CategorySent and
    ''' ProductSent are kept apart from their counterparts.
    ''' </summary>
    Public ReadOnly Property WooCommerceExport_TagSent As WooCommerceExport_TagSent.API
        Get
            If _wooCommerceExport_TagSent Is Nothing Then _wooCommerceExport_TagSent = New WooCommerceExport_TagSent.API(DBConnection.AppDbCredentials)
            _wooCommerceExport_TagSent_IsInstantiated = True
            Return _wooCommerceExport_TagSent
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_Category_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_Category_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The WooCommerceImport_* properties mirror the export group: one lazily built, independently
    ''' cached API per type.
    ''' </summary>
    Public ReadOnly Property WooCommerceImport_Category As WooCommerceImport_Category.API
        Get
            If _wooCommerceImport_Category Is Nothing Then _wooCommerceImport_Category = New WooCommerceImport_Category.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_Category_IsInstantiated = True
            Return _wooCommerceImport_Category
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_ClearCategory_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_ClearCategory_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The three Clear APIs (category, product, tag) are separate objects, so reading one does not
    ''' create the others.
    ''' </summary>
    Public ReadOnly Property WooCommerceImport_ClearCategory As WooCommerceImport_ClearCategory.API
        Get
            If _wooCommerceImport_ClearCategory Is Nothing Then _wooCommerceImport_ClearCategory = New WooCommerceImport_ClearCategory.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_ClearCategory_IsInstantiated = True
            Return _wooCommerceImport_ClearCategory
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_ClearProduct_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_ClearProduct_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceImport_ClearProduct As WooCommerceImport_ClearProduct.API
        Get
            If _wooCommerceImport_ClearProduct Is Nothing Then _wooCommerceImport_ClearProduct = New WooCommerceImport_ClearProduct.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_ClearProduct_IsInstantiated = True
            Return _wooCommerceImport_ClearProduct
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_ClearTag_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_ClearTag_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceImport_ClearTag As WooCommerceImport_ClearTag.API
        Get
            If _wooCommerceImport_ClearTag Is Nothing Then _wooCommerceImport_ClearTag = New WooCommerceImport_ClearTag.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_ClearTag_IsInstantiated = True
            Return _wooCommerceImport_ClearTag
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_Log_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_Log_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' WooCommerceImport_Log, LogCount, LogList, LogRetry and LogRetryList are five distinct cached
    ''' instances, each with its own flag.
    ''' </summary>
    Public ReadOnly Property WooCommerceImport_Log As WooCommerceImport_Log.API
        Get
            If _wooCommerceImport_Log Is Nothing Then _wooCommerceImport_Log = New WooCommerceImport_Log.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_Log_IsInstantiated = True
            Return _wooCommerceImport_Log
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_LogCount_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_LogCount_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceImport_LogCount As WooCommerceImport_LogCount.API
        Get
            If _wooCommerceImport_LogCount Is Nothing Then _wooCommerceImport_LogCount = New WooCommerceImport_LogCount.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_LogCount_IsInstantiated = True
            Return _wooCommerceImport_LogCount
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_LogList_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_LogList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceImport_LogList As WooCommerceImport_LogList.API
        Get
            If _wooCommerceImport_LogList Is Nothing Then _wooCommerceImport_LogList = New WooCommerceImport_LogList.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_LogList_IsInstantiated = True
            Return _wooCommerceImport_LogList
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_LogRetry_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_LogRetry_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on demand; the flag below records that a retry API has been handed out.
    ''' </summary>
    Public ReadOnly Property WooCommerceImport_LogRetry As WooCommerceImport_LogRetry.API
        Get
            If _wooCommerceImport_LogRetry Is Nothing Then _wooCommerceImport_LogRetry = New WooCommerceImport_LogRetry.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_LogRetry_IsInstantiated = True
            Return _wooCommerceImport_LogRetry
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_LogRetryList_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_LogRetryList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceImport_LogRetryList As WooCommerceImport_LogRetryList.API
        Get
            If _wooCommerceImport_LogRetryList Is Nothing Then _wooCommerceImport_LogRetryList = New WooCommerceImport_LogRetryList.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_LogRetryList_IsInstantiated = True
            Return _wooCommerceImport_LogRetryList
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_Product_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_Product_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The import product API is independent of the export product APIs, even though both are built
    ''' from the same credentials.
    ''' </summary>
    Public ReadOnly Property WooCommerceImport_Product As WooCommerceImport_Product.API
        Get
            If _wooCommerceImport_Product Is Nothing Then _wooCommerceImport_Product = New WooCommerceImport_Product.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_Product_IsInstantiated = True
            Return _wooCommerceImport_Product
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property WooCommerceImport_Tag_IsInstantiated As Boolean
        Get
            Return _wooCommerceImport_Tag_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property WooCommerceImport_Tag As WooCommerceImport_Tag.API
        Get
            If _wooCommerceImport_Tag Is Nothing Then _wooCommerceImport_Tag = New WooCommerceImport_Tag.API(DBConnection.AppDbCredentials)
            _wooCommerceImport_Tag_IsInstantiated = True
            Return _wooCommerceImport_Tag
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property PickList_IsInstantiated As Boolean
        Get
            Return _pickList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' PickList and PickListItem follow the same lazy pattern, with separate caches and flags.
    ''' </summary>
    Public ReadOnly Property PickList As PickList.API
        Get
            If _pickList Is Nothing Then _pickList = New PickList.API(DBConnection.AppDbCredentials)
            _pickList_IsInstantiated = True
            Return _pickList
        End Get
    End Property
    '<FIELD>

    Public ReadOnly Property PickListItem_IsInstantiated As Boolean
        Get
            Return _pickListItem_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access and reused afterwards.
    ''' </summary>
    Public ReadOnly Property PickListItem As PickListItem.API
        Get
            If _pickListItem Is Nothing Then _pickListItem = New PickListItem.API(DBConnection.AppDbCredentials)
            _pickListItem_IsInstantiated = True
            Return _pickListItem
        End Get
    End Property
    '<FIELD>

#End Region

#End Region

End Class
End Namespace

Namespace DAL.Helpers
''' <summary>
''' Friend scope keeps this extension visible only inside this assembly.
''' </summary>
Friend Module Extensions

    ''' <summary>
    ''' Marked as an extension so callers can write collection.Clear() on any BlockingCollection(Of
    ''' T).
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub Clear(Of T)(blockingCollection As System.Collections.Concurrent.BlockingCollection(Of T))
        ' The null check comes first, so a Nothing argument raises ArgumentNullException naming
        ' the parameter rather than failing later inside Count.
        If blockingCollection Is Nothing Then Throw New ArgumentNullException(NameOf(blockingCollection))
        ' Drains by taking items one at a time until Count reaches zero, and the removed items are
        ' discarded. If another consumer takes the last item between the Count check and TryTake,
        ' TryTake returns False and the loop re-checks Count. If producers keep adding, the loop
        ' keeps running.
        Do While blockingCollection.Count > 0
            Dim item As T
            ' The overload without a timeout returns at once instead of blocking, so an empty
            ' collection cannot stall the loop here.
            blockingCollection.TryTake(item)
        Loop
    End Sub

End Module
End Namespace

Namespace DAL.Helpers
''' <summary>
''' Public helpers for building SqlParameters and for rendering a procedure call as readable text.
''' </summary>
Public Module ParameterHelper

    Public Function CreateParameter(fieldName As String, sqlType As Data.SqlDbType, direction As Data.ParameterDirection, Optional value As Object = Nothing) As Data.SqlClient.SqlParameter
        'Create sqlParameter
        Dim sqlParameter As New Data.SqlClient.SqlParameter()

        'Set the input values
        sqlParameter.ParameterName = String.Format("@{0}", fieldName)
        ' The direction is applied as given, so Output and ReturnValue parameters also receive the
        ' default value chosen below.
        sqlParameter.Direction = direction
        sqlParameter.SqlDbType = sqlType

        'Set the parameter value
        If value Is Nothing Then
            ' For Bit only, a missing value becomes False, so an omitted flag is sent as 0 rather
            ' than NULL.
            If sqlParameter.SqlDbType.Equals(Data.SqlDbType.Bit) Then
                sqlParameter.Value = False
            Else
                ' Any non-Bit type with no value is sent as SQL NULL. A caller who explicitly
                ' passes DBNull.Value gets the same result through the Else branch.
                sqlParameter.Value = DBNull.Value
            End If
        Else
            ' Zero, False and empty strings are not Nothing, so they are kept as real values here
            ' and not turned into NULL.
            sqlParameter.Value = value
        End If

        'Return the result
        Return sqlParameter

    End Function

    ''' <summary>
    ''' Generate a string to show the parameters
    ''' </summary>
    ''' <param name="procName"></param>
    ''' <param name="sqlParameters"></param>
    ''' <returns></returns>
    Friend Function ParameterText(procName As String, sqlParameters As List(Of SqlClient.SqlParameter)) As String

        'Start the build of the SQL
        Dim paramText As New System.Text.StringBuilder()
        ' The procedure name is inserted verbatim after "dbo.": "GetOrders" gives "EXEC
        ' dbo.GetOrders". A Nothing or empty parameter list leaves just this text, because the
        ' null-conditional Count comparison is then not True.
        paramText.Append(String.Format("EXEC dbo.{0}", procName))

        'Add the parameters
        If sqlParameters?.Count > 0 Then

            'Do for each parameter passed in
            For Each param In sqlParameters

                'Add the comma if not the first parameter
                If param IsNot sqlParameters(0) Then paramText.Append(",")

                'Add the paramname and value
                paramText.Append(" ")
                ' Each entry is written as " name=value", using ParameterName unchanged (including
                ' any "@"). A comma goes before every entry except one that is the same object as
                ' the first list item. Two parameters @Id=5 and @Name='A' render as "EXEC dbo.P
                ' @Id=5, @Name='A'".
                paramText.Append(String.Format("{0}=", param.ParameterName))

                ' Only DBNull prints NULL. A parameter whose Value is Nothing falls into the
                ' formatting below instead, and a VarChar one then renders as ''.
                If param.Value Is DBNull.Value Then
                    paramText.Append("NULL")
                Else
                    'Set proper formatting depending on the sqlType
                    Dim paramValue As String
                    If param.SqlDbType = Data.SqlDbType.VarChar _
                        OrElse param.SqlDbType = Data.SqlDbType.NVarChar _
                        OrElse param.SqlDbType = Data.SqlDbType.Time Then
                        ' Text and Time values are wrapped in single quotes around their string
                        ' form, so a TimeSpan of 13 hours 5 minutes renders as '13:05:00'.
                        paramValue = String.Format("'{0}'", param.Value)
                    ElseIf param.SqlDbType = Data.SqlDbType.Date Then
                        ' Date keeps only the day part in year-month-day order. The value must
                        ' convert to DateTime, or CType throws InvalidCastException.
                        paramValue = String.Format("'{0:yyyy-MM-dd}'", CType(param.Value, DateTime))
                    ElseIf param.SqlDbType = Data.SqlDbType.DateTime Then
                        ' DateTime renders in 24-hour time with seconds, so milliseconds are
                        ' dropped from the text.
                        paramValue = String.Format("'{0:yyyy-MM-dd HH:mm:ss}'", CType(param.Value, DateTime))
                    ElseIf param.SqlDbType = Data.SqlDbType.Bit Then
                        ' The conversion follows Visual Basic rules, so a True bit renders as -1
                        ' and False renders as 0.
                        paramValue = String.Format("{0}", CType(param.Value, Integer))
                    Else
                        ' All other types use their default string form under the current culture,
                        ' so a decimal 12.5 renders as 12,5 under a culture that uses a comma
                        ' separator.
                        paramValue = String.Format("{0}", param.Value)
                    End If

                    ' The formatted value is appended right after the "=" written above, with no
                    ' separator between them.
                    paramText.Append(paramValue)

                End If

            Next

        End If

        'Return the built string
        Return paramText.ToString()

    End Function

End Module
End Namespace

Namespace DAL.Framework
''' <summary>
''' A plain holder of connection settings. It does no validation and builds no connection string
''' itself.
''' </summary>
Public Class AppDBCredentials

    ''' <summary>
    ''' Nullable, so Nothing means no database id has been assigned, which is distinct from 0.
    ''' </summary>
    Property DatabaseID As Integer?
    ''' <summary>
    ''' Left as Nothing until assigned, like the other String properties here.
    ''' </summary>
    Property APPNAMESPACE As String

    Property Server As String
    Property ServerShortName As String
    Property Database As String
    Property UserName As String
    Property Password As String
    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Property IsAzure As Boolean

End Class
End Namespace
