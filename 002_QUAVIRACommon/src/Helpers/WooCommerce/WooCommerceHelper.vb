' Keeps a WooCommerce shop and the local database in step through the WooCommerceNET v3 client. It
' pulls tags, categories and products from the shop into import tables. It pushes pending
' category, tag and product changes to the shop and checks what the shop echoes back. It turns
' shop orders into clients, contacts, sales orders, lines and receipts. Initialise must succeed
' first, because it builds the RestAPI and WCObject that every other public method calls through.
' Each order's steps are recorded in one WooCommerceImport_Log row, so ImportSalesOrders_Retry can
' redo only the steps that did not succeed.
Imports System.Net
Imports System.Text

Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework

Imports WooCommerceNET

Imports QUAVIRA.Common.Structures

Namespace Helpers.WooCommerce

  ''' <summary>
  ''' Until Initialise has returned a successful result, _wcObject is Nothing, and any method that
  ''' calls the shop would throw a NullReferenceException.
  ''' </summary>
  Public Class WooCommerceHelper

#Region "Vars"

    ''' <summary>
    ''' Holds the REST connection that Initialise builds from the remote server row. Its Debug flag
    ''' is taken from the Config row.
    ''' </summary>
    Private _restApi As RestAPI
    ''' <summary>
    ''' Wraps _restApi for the v3 endpoints. Every Tag, Category, Product, Order and Customer
    ''' request in this class goes through this object.
    ''' </summary>
    Private _wcObject As WooCommerceNET.WooCommerce.v3.WCObject

    ''' <summary>
    ''' When True, the Export methods still write every Adding, Updating and Removing line through
    ''' AddInfo. They then skip the row with Continue For, before any shop call or database write.
    ''' The import methods ignore this flag.
    ''' </summary>
    Private ReadOnly IsExportPreview As Boolean

    ''' <summary>
    ''' Receives progress text. Headings such as "Importing Tags From WooCommerce ..." are sent with
    ''' (True, True) and per-record detail lines with (False, False); this class gives the two flags
    ''' no meaning of its own.
    ''' </summary>
    Private ReadOnly AddInfo As Action(Of String, Boolean, Boolean)
    ''' <summary>
    ''' Used only by the two sales order imports, for exceptions caught while a page of orders is
    ''' processed. These errors are reported but do not end the import.
    ''' </summary>
    Private ReadOnly AddError As Action(Of String)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Only stores the callbacks and the preview flag and makes no connection, so Initialise must
    ''' follow before any import or export.
    ''' </summary>
    Public Sub New(AddInfo As Action(Of String, Boolean, Boolean), AddError As Action(Of String), Optional isExportPreview As Boolean = False)

      Me.IsExportPreview = isExportPreview

      Me.AddInfo = AddInfo
      Me.AddError = AddError

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads the WooCommerce remote server id from the first Config row, then loads that
    ''' RemoteServer record. Its SERVERNAME, USERNAME and LOGINPASSWORD fields become the store URL,
    ''' consumer key and consumer secret. Each failed step returns a JobHelperResult with a message
    ''' and leaves both fields unset. Only the final empty JobHelperResult means the helper is
    ''' ready.
    ''' </summary>
    Public Function Initialise() As JobHelperResult

      Dim Config = RENNONOR.DataLayer.Config
      Dim configCI = Config.Get()

      If Not configCI.Success Then
        Return New JobHelperResult(configCI.ExtendedErrorMessage)
      End If

      ' SafeRows yields Nothing when the table has no row 0, and the ?. then makes remoteServerID
      ' Nothing. The empty-config case is therefore reported by the HasValue check below rather
      ' than by an exception.
      Dim remoteServerID = GeneralHelpers.SafeRows(configCI.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEREMOTESERVERID)
      If Not remoteServerID.HasValue Then
        Return New JobHelperResult("The WooCommerce Remote Server has not been defined")
      End If

      Dim remoteServer = RENNONOR.DataLayer.RemoteServer
      Dim remoteServerCI = remoteServer.Get(remoteServerID)

      If Not remoteServerCI.Success Then
        Return New JobHelperResult(remoteServerCI.ExtendedErrorMessage)
      Else
        ' Zero rows and more than one row are both rejected, so exactly one server record must
        ' match the id.
        If Not remoteServerCI.IsSingleRow Then
          Return New JobHelperResult("The WooCommerce Remote Server record could not be found")
        End If
      End If

      Dim url As String = GeneralHelpers.SafeRows(remoteServerCI.Data, 0)?.Field(Of String)(Silos.RemoteServer.Fields.SERVERNAME)
      Dim consumerKey As String = GeneralHelpers.SafeRows(remoteServerCI.Data, 0)?.Field(Of String)(Silos.RemoteServer.Fields.USERNAME)
      Dim consumerSecret As String = GeneralHelpers.SafeRows(remoteServerCI.Data, 0)?.Field(Of String)(Silos.RemoteServer.Fields.LOGINPASSWORD)

      ' Only Nothing is rejected here. Empty strings pass this check and are handed to the RestAPI
      ' constructor as they are.
      If (url Is Nothing OrElse consumerKey Is Nothing) OrElse consumerSecret Is Nothing Then
        Return New JobHelperResult("The WooCommerce Remote Server Credentials have not been defined")
      End If

      ' JSonFilter is handed to RestAPI as a filter on JSON text, so the shop's JSON is trimmed of
      ' the characters that JSonFilter removes.
      Me._restApi = New WooCommerceNET.RestAPI(url, consumerKey, consumerSecret, True, Nothing, AddressOf JSonFilter)

      ' Indexing Rows(0) directly is possible here because remoteServerID only has a value when
      ' row 0 of configCI.Data exists.
      Me._restApi.Debug = configCI.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISWOOCOMMERCEDEBUG)
      If Me._restApi.Debug Then Me.AddInfo($"WooCommerce.Net Debug Mode: {Me._restApi.Debug}", True, False)

      ' The helper becomes usable only once this object exists; all later methods dereference
      ' _wcObject without checking it.
      Me._wcObject = New WooCommerceNET.WooCommerce.v3.WCObject(Me._restApi)

      Return New JobHelperResult()

    End Function

#Region "--- Imports ---"

    ''' <summary>
    ''' Fetches every tag page by page into memory. It then empties WooCommerceImport_Tag and saves
    ''' each tag's name and WooCommerce id. The table is cleared only after all pages have arrived,
    ''' so a fetch failure or timeout leaves the previous contents untouched.
    ''' </summary>
    Public Function ImportTags() As JobHelperResult

      Me.AddInfo("Importing Tags From WooCommerce ...", True, True)

      ' Applies to each page request separately: 120000 ms is two minutes per page, not for the
      ' whole import.
      Dim timeout = 120000

      Dim defaultPageSize = 25
      Dim pageSize = defaultPageSize

      Dim pageNum = 1

      Dim morePages = True

      Dim wcRecords As New List(Of WooCommerceNET.WooCommerce.v3.ProductTag)

      Try
        While morePages

          Dim parms As New Dictionary(Of String, String)
          parms.Add("per_page", $"{pageSize}")
          parms.Add("page", $"{pageNum}")

          ' GetAll returns a Task. Wait(timeout) returns False if the task is still running when
          ' the timeout ends. A faulted task makes Wait throw an AggregateException, which the
          ' Catch below unwraps.
          Dim getWCRecords = Me._wcObject.Tag.GetAll(parms)
          Dim success = getWCRecords.Wait(timeout)

          If success Then
            ' A page shorter than pageSize is taken as the last one. With 60 tags the pages hold
            ' 25, 25 and 10, and the third ends the loop. With exactly 50 tags, a third request
            ' returns 0 items and ends it.
            morePages = getWCRecords.Result.Count = pageSize : pageNum += 1
            wcRecords.AddRange(getWCRecords.Result)
          Else
            Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrieving Tags: WooCommerce has failed to return any records within the timeout period ({timeout} ms)")
          End If

        End While
      Catch ex As Exception
        ' Task failures arrive wrapped in an AggregateException, so the inner exception's message
        ' is preferred because it carries the underlying error.
        Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrieving Tags:{vbCrLf}{vbCrLf}{If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)}")
      End Try

      ' An empty result is only reported, not treated as a failure. The clear below still runs, so
      ' the import table ends up empty too.
      If wcRecords.Count = 0 Then
        Me.AddInfo("No Tags were retrieved", True, True)
      End If

      Dim result = RENNONOR.DataLayer.WooCommerceImport_ClearTag.Execute()

      If Not result.Success Then
        Return New JobHelperResult(result.ExtendedErrorMessage)
      End If

      Me.AddInfo($"Importing {wcRecords.Count} Tags into WooCommerceImport_Tag table ...", True, True)

      ' Saving stops at the first failed row. Because the table was already cleared, it then holds
      ' only the tags saved before that row.
      For Each wcRec In wcRecords
        result = RENNONOR.DataLayer.WooCommerceImport_Tag.Save(wcRec.name, wcRec.id)
        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If
      Next

      Me.AddInfo("Tag Import completed successfully", True, True)

      Return New JobHelperResult()

    End Function

    ''' <summary>
    ''' Uses the same paging, timeout and clear-then-save order as ImportTags, but for categories.
    ''' The parent id is also stored.
    ''' </summary>
    Public Function ImportCategories() As JobHelperResult

      Me.AddInfo("Importing Categories From WooCommerce ...", True, True)

      Dim timeout = 120000

      Dim defaultPageSize = 25
      Dim pageSize = defaultPageSize

      Dim pageNum = 1

      Dim morePages = True

      Dim wcRecords As New List(Of WooCommerceNET.WooCommerce.v3.ProductCategory)

      Try
        While morePages

          Dim parms As New Dictionary(Of String, String)
          parms.Add("per_page", $"{pageSize}")
          parms.Add("page", $"{pageNum}")

          Dim getWCRecords = Me._wcObject.Category.GetAll(parms)
          Dim success = getWCRecords.Wait(timeout)

          If success Then
            morePages = getWCRecords.Result.Count = pageSize : pageNum += 1
            wcRecords.AddRange(getWCRecords.Result)
          Else
            Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrieving Categories: WooCommerce has failed to return any records within the timeout period ({timeout} ms)")
          End If

        End While
      Catch ex As Exception
        Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrieving Categories:{vbCrLf}{vbCrLf}{If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)}")
      End Try

      If wcRecords.Count = 0 Then
        Me.AddInfo("No Categories were retrieved", True, True)
      End If

      Dim result = RENNONOR.DataLayer.WooCommerceImport_ClearCategory.Execute()

      If Not result.Success Then
        Return New JobHelperResult(result.ExtendedErrorMessage)
      End If

      Me.AddInfo($"Importing {wcRecords.Count} Categories into WooCommerceImport_Category table ...", True, True)

      For Each wcRec In wcRecords
        ' Each category's parent id is stored next to its own id, so the shop's hierarchy can be
        ' rebuilt from WooCommerceImport_Category.
        result = RENNONOR.DataLayer.WooCommerceImport_Category.Save(wcRec.name, wcRec.parent, wcRec.id)
        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If
      Next

      Me.AddInfo("Category Import completed successfully", True, True)

      Return New JobHelperResult()

    End Function

    ''' <summary>
    ''' Uses the same paging and clear-then-save pattern as ImportTags, for products. Besides the
    ''' plain fields, it stores the flattened text from GetProductText, which ExportProducts also
    ''' uses when it re-saves products it has sent.
    ''' </summary>
    Public Function ImportProducts() As JobHelperResult

      Me.AddInfo("Importing Products From WooCommerce ...", True, True)

      Dim timeout = 120000

      Dim defaultPageSize = 25
      Dim pageSize = defaultPageSize

      Dim pageNum = 1

      Dim morePages = True

      Dim wcRecords As New List(Of WooCommerceNET.WooCommerce.v3.Product)

      Try
        While morePages

          Dim parms As New Dictionary(Of String, String)
          parms.Add("per_page", $"{pageSize}")
          parms.Add("page", $"{pageNum}")

          Dim getWCRecords = Me._wcObject.Product.GetAll(parms)
          Dim success = getWCRecords.Wait(timeout)

          If success Then
            morePages = getWCRecords.Result.Count = pageSize : pageNum += 1
            wcRecords.AddRange(getWCRecords.Result)
          Else
            ' On a timeout the task is normally still running, and its Exception is then Nothing.
            ' The ?. turns that part of the message into empty text instead of throwing.
            Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrieving Products: WooCommerce has failed to return any records within the timeout period ({timeout} ms){vbCrLf}{vbCrLf}{getWCRecords.Exception?.Message}")
          End If

        End While
      Catch ex As Exception
        Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrieving Products:{vbCrLf}{vbCrLf}{If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)}")
      End Try

      If wcRecords.Count = 0 Then
        Me.AddInfo("No Products were retrieved", True, True)
      End If

      Dim result = RENNONOR.DataLayer.WooCommerceImport_ClearProduct.Execute()

      If Not result.Success Then
        Return New JobHelperResult(result.ExtendedErrorMessage)
      End If

      Me.AddInfo($"Importing {wcRecords.Count} Products into WooCommerceImport_Product table ...", True, True)

      For Each wcRec In wcRecords
        ' GetProductText is called without isIgnoreID here, so the stored text begins with the
        ' WooCommerce id.
        result = RENNONOR.DataLayer.WooCommerceImport_Product.Save(wcRec.name, Me.GetProductText(wcRec), wcRec.sku, wcRec.status, wcRec.type, wcRec.id)
        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If
      Next

      Me.AddInfo("Product Import completed successfully", True, True)

      Return New JobHelperResult()

    End Function

#End Region

#Region "--- Exports ---"

    ''' <summary>
    ''' Sends one level of pending categories, as selected by levelNo, to the shop. For each row it
    ''' logs the change, adds or updates the category, and checks that the returned name and parent
    ''' match what was sent. It then refreshes WooCommerceImport_Category and marks the export row
    ''' as sent. The parent sent is the row's PARENTWOOCOMMERCECATEGORYID, so a parent must already
    ''' have a WooCommerce id when its children are exported. The first failure ends the method.
    ''' </summary>
    Public Function ExportCategories(levelNo As Integer) As JobHelperResult

      Dim ci = RENNONOR.DataLayer.WooCommerceExport_Category.Get(levelNo)
      If Not ci.Success Then
        Return New JobHelperResult(ci.ExtendedErrorMessage)
      End If

      If GeneralHelpers.IsNotEmpty(ci.Data) Then
        Me.AddInfo($"Exporting Level {levelNo} Categories ...", True, True)
      End If

      For Each row As DataRow In ci.Data.Rows

        Dim categoryID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Category.Fields.WOOCOMMERCECATEGORYID)
        Dim parentCategoryID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Category.Fields.PARENTWOOCOMMERCECATEGORYID)
        Dim prevParentCategoryID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Category.Fields.PREVPARENTWOOCOMMERCECATEGORYID)

        Dim exportCategoryID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Category.Fields.CATEGORYID)
        Dim categoryName As String = row.Field(Of String)(Silos.WooCommerceExport_Category.Fields.CATEGORYNAME)
        Dim prevCategoryName As String = row.Field(Of String)(Silos.WooCommerceExport_Category.Fields.PREVCATEGORYNAME)

        Dim isAdd As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Category.Fields.ISADD)
        Dim isUpdate As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Category.Fields.ISUPDATE)

        ' Only adds are labelled "Adding"; every other row, whatever its flags, is reported and
        ' handled as an update.
        Dim action As String = If(isAdd, "Adding", "Updating")

        ' The request object carries the id from the export row. For updates the same id must come
        ' back, which is checked below.
        Dim wcRec As New WooCommerceNET.WooCommerce.v3.ProductCategory With {.id = categoryID, .name = categoryName, .parent = parentCategoryID}
        Dim wcRecSvr As WooCommerceNET.WooCommerce.v3.ProductCategory

        If isAdd Then
          Me.AddInfo($"Adding Category: '{categoryName}'", False, False)
        Else
          Me.AddInfo($"Updating Category: '{categoryName}'", False, False)
          ' For updates, only the fields that changed are listed under the heading line.
          If Not prevCategoryName.Equals(categoryName) Then
            Me.AddInfo($" * CategoryName '{prevCategoryName}' > '{categoryName}'", False, False)
          End If
          ' With Integer? operands the <> result is Nothing when either side is Nothing, and If
          ' treats that as False. This line is therefore written only when both parent IDs have
          ' values and differ.
          If prevParentCategoryID <> parentCategoryID Then
            Me.AddInfo($" * ParentWooCommerceCategoryID '{prevParentCategoryID}' > '{parentCategoryID}'", False, False)
          End If
        End If

        ' In preview mode every row has been logged at this point, and nothing is sent to the shop
        ' or written to the database.
        If Me.IsExportPreview Then
          Continue For
        End If

        Try
          If isAdd Then
            ' Result blocks until the request completes. A failure surfaces as an
            ' AggregateException, so the Catch shows the inner message when it is a WebException
            ' and the outer message otherwise.
            wcRecSvr = Me._wcObject.Category.Add(wcRec).Result
          Else
            wcRecSvr = Me._wcObject.Category.Update(categoryID, wcRec).Result
          End If
        Catch ex As Exception
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the category:{vbCrLf}{vbCrLf}{If(TypeOf ex.InnerException Is WebException, ex.InnerException.Message, ex.Message)}")
        End Try

        If wcRecSvr Is Nothing Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the category: {vbCrLf}{vbCrLf}WooCommerce Category was not returned")
        End If

        ' A new category must come back with an id, because that id is what gets stored and marked
        ' as sent below.
        If isAdd AndAlso Not wcRecSvr.id.HasValue Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the category: {vbCrLf}{vbCrLf}WooCommerceCategoryID was not returned")
        End If

        ' For updates, the shop must return the same id that was sent. A different or missing id
        ' stops the export.
        If isUpdate AndAlso Not wcRec.id.Equals(wcRecSvr.id) Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the category: {vbCrLf}{vbCrLf}WooCommerceCategoryID does not match")
        End If

        ' The shop may return names HTML-encoded ('&' as '&amp;'), so the returned name is decoded
        ' before comparing.
        If wcRec.name <> WebUtility.HtmlDecode(wcRecSvr.name) OrElse Not wcRec.parent.Equals(wcRecSvr.parent) Then
          Return New JobHelperResult($"Validation failed while {action} the category ({categoryName}): {vbCrLf}{vbCrLf}The exported category did not match the returned category{vbCrLf}{vbCrLf}Exported Category{vbCrLf}{vbCrLf}Name = {wcRec.name}, Parent Category ID = {wcRec.parent}{vbCrLf}{vbCrLf}Returned Category{vbCrLf}{vbCrLf}Name = {WebUtility.HtmlDecode(wcRecSvr.name)}, Parent Category ID = {wcRecSvr.parent}")
        End If

        ' Stores the record as the shop returned it, not as it was sent. The import mirror then
        ' matches the shop without another full ImportCategories.
        Dim result = RENNONOR.DataLayer.WooCommerceImport_Category.Save(wcRecSvr.name, wcRecSvr.parent, wcRecSvr.id)

        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If

        ' Records the WooCommerce id against the local export row. This happens after the import
        ' table save, so a failure here leaves the category already saved in
        ' WooCommerceImport_Category.
        result = RENNONOR.DataLayer.WooCommerceExport_CategorySent.Execute(exportCategoryID, wcRecSvr.id)

        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If

      Next

      Return New JobHelperResult()

    End Function

    ''' <summary>
    ''' Follows the same per-row sequence as ExportCategories, for tags: log, preview skip, add or
    ''' update, validate, save to WooCommerceImport_Tag, mark sent. There is no level or parent. The
    ''' whole pending set is read in one call.
    ''' </summary>
    Public Function ExportTags() As JobHelperResult

      Dim ci = RENNONOR.DataLayer.WooCommerceExport_Tag.Get()
      If Not ci.Success Then
        Return New JobHelperResult(ci.ExtendedErrorMessage)
      End If

      If GeneralHelpers.IsNotEmpty(ci.Data) Then
        Me.AddInfo("Exporting Tags ...", True, True)
      End If

      For Each row As DataRow In ci.Data.Rows

        Dim tagID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Tag.Fields.WOOCOMMERCETAGID)

        Dim exportTagID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Tag.Fields.TAGID)

        ' Only isAdd decides between Add and Update. isUpdate is used only to require that the
        ' returned id matches the one sent.
        Dim isAdd As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Tag.Fields.ISADD)
        Dim isUpdate As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Tag.Fields.ISUPDATE)

        Dim tagName As String = row.Field(Of String)(Silos.WooCommerceExport_Tag.Fields.TAGNAME)
        Dim prevTagName As String = row.Field(Of String)(Silos.WooCommerceExport_Tag.Fields.PREVTAGNAME)

        Dim action As String = If(isAdd, "Adding", "Updating")

        Dim wcRec As New WooCommerceNET.WooCommerce.v3.ProductTag With {.id = tagID, .name = tagName}
        Dim wcRecSvr As WooCommerceNET.WooCommerce.v3.ProductTag

        If isAdd Then
          Me.AddInfo($"Adding Tag: '{tagName}'", False, False)
        Else
          Me.AddInfo($"Updating Tag: '{tagName}'", False, False)
          If Not prevTagName.Equals(tagName) Then
            Me.AddInfo($" * TagName '{prevTagName}' > '{tagName}'", False, False)
          End If
        End If

        If Me.IsExportPreview Then
          Continue For
        End If

        Try
          If isAdd Then
            wcRecSvr = Me._wcObject.Tag.Add(wcRec).Result
          Else
            wcRecSvr = Me._wcObject.Tag.Update(tagID, wcRec).Result
          End If
        Catch ex As Exception
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the tag:{vbCrLf}{vbCrLf}{If(TypeOf ex.InnerException Is WebException, ex.InnerException.Message, ex.Message)}")
        End Try

        If wcRecSvr Is Nothing Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the tag: {vbCrLf}{vbCrLf}WooCommerce Tag was not returned")
        End If

        If isAdd AndAlso Not wcRecSvr.id.HasValue Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the tag: {vbCrLf}{vbCrLf}WooCommerceTagID was not returned")
        End If

        If isUpdate AndAlso Not wcRec.id.Equals(wcRecSvr.id) Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the tag: {vbCrLf}{vbCrLf}WooCommerceTagID does not match")
        End If

        ' The returned tag name is compared exactly as sent back, with no HtmlDecode step, unlike
        ' the category comparison above.
        If wcRec.name <> wcRecSvr.name Then
          Return New JobHelperResult($"Validation failed while {action} the tag ({tagName}): {vbCrLf}{vbCrLf}The exported tag did not match the returned tag{vbCrLf}{vbCrLf}Exported Tag{vbCrLf}{vbCrLf}Name = {wcRec.name}{vbCrLf}{vbCrLf}Returned Tag{vbCrLf}{vbCrLf}Name = {wcRecSvr.name}")
        End If

        Dim result = RENNONOR.DataLayer.WooCommerceImport_Tag.Save(wcRecSvr.name, wcRecSvr.id)

        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If

        result = RENNONOR.DataLayer.WooCommerceExport_TagSent.Execute(exportTagID, wcRecSvr.id)

        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If

      Next

      Return New JobHelperResult()

    End Function

    ''' <summary>
    ''' Sends pending products. Adds and updates are built from the export row and its attribute,
    ''' category and tag rows. A removal is not a delete: the product is fetched from the shop, set
    ''' to "draft" and saved back. Every returned product is re-saved to WooCommerceImport_Product.
    ''' Adds and updates are also marked sent, and their flattened text is compared with what was
    ''' sent.
    ''' </summary>
    Public Function ExportProducts() As JobHelperResult

      Dim ci = RENNONOR.DataLayer.WooCommerceExport_Product.Get()
      If Not ci.Success Then
        Return New JobHelperResult(ci.ExtendedErrorMessage)
      End If

      If GeneralHelpers.IsNotEmpty(ci.Data) Then
        Me.AddInfo("Exporting Products ...", True, True)
      End If

      For Each row As DataRow In ci.Data.Rows

        Dim productID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Product.Fields.WOOCOMMERCEPRODUCTID)

        Dim productRecordID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Product.Fields.PRODUCTID)
        Dim exportProductID As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Product.Fields.EXPORTPRODUCTID)

        Dim sku As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.SKU)

        Dim name As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.NAME)
        Dim prevName As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.PREVNAME)
        Dim description As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.DESCRIPTION)
        Dim shortDescription As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.SHORTDESCRIPTION)
        Dim regularPrice As Decimal? = row.Field(Of Decimal?)(Silos.WooCommerceExport_Product.Fields.REGULARPRICE)
        Dim stockQuantity As Integer? = row.Field(Of Integer?)(Silos.WooCommerceExport_Product.Fields.STOCKQUANTITY)
        Dim taxStatus As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.TAXSTATUS)
        Dim status As String = row.Field(Of String)(Silos.WooCommerceExport_Product.Fields.STATUS)

        Dim isAdd As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Product.Fields.ISADD)
        Dim isUpdate As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Product.Fields.ISUPDATE)
        Dim isRemove As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Product.Fields.ISREMOVE)
        Dim isBonded As Boolean = row.Field(Of Boolean)(Silos.WooCommerceExport_Product.Fields.ISBONDED)

        ' Removals also get "Updating" as their action text, so error messages for a removal speak
        ' of updating the product.
        Dim action As String = If(isAdd, "Adding", "Updating")

        Dim wcRec As WooCommerceNET.WooCommerce.v3.Product
        Dim wcRecSvr As WooCommerceNET.WooCommerce.v3.Product

        wcRec = Nothing
        ' For removals nothing is built from the export row. The record to send is fetched from
        ' the shop inside the Try below.
        If Not isRemove Then wcRec = Me.GetProduct(exportProductID, productID, sku, name, description, shortDescription, regularPrice, stockQuantity, status, taxStatus)

        If isAdd Then
          ' The Bonded/Duty Paid label comes only from the row's ISBONDED flag and is for the log
          ' only. The request itself does not depend on it.
          Me.AddInfo($"Adding Product: '{name}' ({If(isBonded, "Bonded", "Duty Paid")})", False, False)
        ElseIf isRemove Then
          Me.AddInfo($"Removing Product: '{prevName}'", False, False)
        Else
          Me.AddInfo($"Updating Product: '{name}' ({If(isBonded, "Bonded", "Duty Paid")})", False, False)
          If Not prevName.Equals(name) Then
            Me.AddInfo($" * Name '{prevName}' > '{name}'", False, False)
          End If
        End If

        If Me.IsExportPreview Then
          Continue For
        End If

        Try
          If isAdd Then
            wcRecSvr = Me._wcObject.Product.Add(wcRec).Result
          Else
            If isRemove Then
              ' The shop's current copy of the product is sent back with only its status changed.
              ' All other fields stay as the shop holds them, and the product is unpublished
              ' rather than removed.
              wcRec = Me._wcObject.Product.Get(productID).Result
              wcRec.status = "draft"
            End If

            wcRecSvr = Me._wcObject.Product.Update(productID, wcRec).Result

          End If
        Catch ex As Exception
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the product:{vbCrLf}{vbCrLf}{If(TypeOf ex.InnerException Is WebException, ex.InnerException.Message, ex.Message)}")
        End Try

        If Not isRemove And wcRecSvr Is Nothing Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the product: {vbCrLf}{vbCrLf}WooCommerce Product was not returned")
        End If

        If isAdd AndAlso Not wcRecSvr.id.HasValue Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the product: {vbCrLf}{vbCrLf}WooCommerceProductID was not returned")
        End If

        If isUpdate AndAlso Not wcRec.id.Equals(wcRecSvr.id) Then
          Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} {action} the product: {vbCrLf}{vbCrLf}WooCommerceProductID does not match")
        End If

        ' This runs for removals too, so the import table shows the product's new draft status.
        Dim result = RENNONOR.DataLayer.WooCommerceImport_Product.Save(wcRecSvr.name, Me.GetProductText(wcRecSvr), wcRecSvr.sku, wcRecSvr.status, wcRecSvr.type, wcRecSvr.id)

        If Not result.Success Then
          Return New JobHelperResult(result.ExtendedErrorMessage)
        End If

        ' Removals are neither marked sent nor compared, because their request came from the shop
        ' rather than from the export row.
        If Not isRemove Then
          result = RENNONOR.DataLayer.WooCommerceExport_ProductSent.Execute(exportProductID, wcRecSvr.id)
          If Not result.Success Then
            Return New JobHelperResult(result.ExtendedErrorMessage)
          End If

          ' For adds the id is left out of both texts, because the shop assigns a new one. For
          ' updates it is included, so the id must match as well. The comparison comes after the
          ' sent mark, so a mismatch is reported for a row that is already marked sent.
          If Me.GetProductText(wcRec, isAdd) <> Me.GetProductText(wcRecSvr, isAdd) Then
            Return New JobHelperResult($"Validation failed while {action} the product ({name} - {If(isBonded, "Bonded", "Duty Paid")}): {vbCrLf}{vbCrLf}The exported product did not match the returned product{vbCrLf}{vbCrLf}Exported Product{vbCrLf}{vbCrLf}{Me.GetProductText(wcRec, isAdd)}{vbCrLf}{vbCrLf}Returned Product{vbCrLf}{vbCrLf}{Me.GetProductText(wcRecSvr, isAdd)}")
          End If
        End If

      Next

      Return New JobHelperResult()

    End Function

#End Region

#Region "--- General ---"

    ''' <summary>
    ''' Imports shop orders created after a cut-off, leaving out any already recorded in the import
    ''' log list. Orders are fetched in pages of 100, oldest first. Each order gets a new log row,
    ''' then a client, invoice contact, sales order, lines and receipt, and finally a recalculation
    ''' of totals. When the client or the sales order step returns no id, the rest of that order is
    ''' skipped. An exception abandons the rest of the current page, is reported through AddError,
    ''' and the next page is still requested.
    ''' </summary>
    Public Function ImportSalesOrders() As JobHelperResult

      Dim config = RENNONOR.DataLayer.Config

      Dim ci = config.Get()
      If Not ci.Success Then
        Return New JobHelperResult(ci.ExtendedErrorMessage)
      End If

      Dim importStartDateTime = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Date?)(Silos.Config.Fields.WOOCOMMERCEIMPORTSTARTDATETIME)
      ' The look-back window is WOOCOMMERCEIMPORTHOURS hours before RENNONOR.SysDateTime. With a
      ' value of 24, refDateTime is 24 hours before that time.
      Dim refDateTime = RENNONOR.SysDateTime?.AddHours(GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEIMPORTHOURS) * -1)
      Dim afterDateTime As Date? = refDateTime

      Dim timeout As Integer? = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEIMPORTTIMEOUT)
      ' Without a configured timeout, each page request may take up to 300000 ms, which is five
      ' minutes.
      If Not timeout.HasValue Then timeout = 300000

      ' The later of the two times wins. If the configured start is 6 hours ago and the window
      ' reaches back 24 hours, orders after the 6-hours-ago time are requested. A missing start
      ' time makes the comparison Nothing, which If treats as False, so the window is used.
      If importStartDateTime > refDateTime Then
        afterDateTime = importStartDateTime
      End If

      Dim ciLogs = RENNONOR.DataLayer.WooCommerceImport_LogList.Get()
      Dim LogList = ciLogs.Data

      Dim defaultPageSize = 100

      Dim pageNum = 1

      Dim pageSize = defaultPageSize

      Dim processedFirstBatch = False

      Try

        ' pageSize holds the count of the last page. The loop ends only when a page comes back
        ' empty, so there is always one final request that returns no orders.
        While pageSize > 0

          ' LogList is read once before the loop, so this exclude list is the same on every page.
          ' Orders imported during this run are not added to it, which keeps the page offsets of
          ' the unchanged query consistent from one request to the next.
          Dim ids = GeneralHelpers.DistinctValues(Of Integer?)(LogList, Silos.WooCommerceImport_LogList.Fields.SALESORDERWOOCOMMERCEID)

          Dim parms As New Dictionary(Of String, String)
          parms.Add("per_page", $"{defaultPageSize}")
          parms.Add("page", $"{pageNum}")
          ' The "o" format writes the time in ISO 8601 round-trip form, the form the REST "after"
          ' filter takes.
          parms.Add("after", afterDateTime?.ToString("o"))
          parms.Add("exclude", String.Join(",", ids.Select(Function(x) x.ToString).ToArray))
          parms.Add("status", "processing, on-hold, completed, failed")
          ' Ascending order makes older orders import first.
          parms.Add("order", "asc")

          Dim getWCSalesOrders = Me._wcObject.Order.GetAll(parms)
          Dim success = getWCSalesOrders.Wait(timeout)
          Dim wcSalesOrders As New List(Of WooCommerceNET.WooCommerce.v3.Order)
          If success Then
            wcSalesOrders = getWCSalesOrders.Result
          Else
            Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} importing Sales Orders: WooCommerce has failed to return new Orders within the timeout period ({timeout} ms)")
          End If

          ' The heading is written once, and only if at least one order is returned, so an empty
          ' run produces no output.
          If Not processedFirstBatch And wcSalesOrders.Count > 0 Then
            Me.AddInfo("Importing Sales Orders:", True, True)
            processedFirstBatch = True
          End If

          pageSize = wcSalesOrders.Count
          pageNum += 1

          Dim logID As Integer? = Nothing
          Dim wcCustomer As WooCommerceNET.WooCommerce.v3.Customer = Nothing
          Dim clientID As Integer? = Nothing
          Dim invoiceContactID As Integer? = Nothing
          Dim salesOrderID As Integer? = Nothing

          ' This inner Try covers a single page. One failing order abandons the remaining orders
          ' on that page, and the outer loop still moves on to the next page.
          Try

            For Each wcSalesOrder In wcSalesOrders

              Me.AddInfo($"Importing WooCommerce Order {wcSalesOrder.number} ...", True, False)

              logID = Nothing
              wcCustomer = Nothing
              clientID = Nothing
              invoiceContactID = Nothing
              salesOrderID = Nothing

              ' Creates this order's log row with its WooCommerce id, number and creation date.
              ' The returned log id is then passed to every step, and each step updates the same
              ' row with its own outcome.
              logID = RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, False, False, False, False, Nothing, wcSalesOrder.id, wcSalesOrder.number, wcSalesOrder.date_created, Nothing).ReturnValue

              ' With a customer_id of Nothing or 0, wcCustomer stays Nothing, and the client and
              ' contact steps take names and email from the order's billing details instead.
              If wcSalesOrder.customer_id IsNot Nothing AndAlso wcSalesOrder.customer_id <> 0 Then
                wcCustomer = Me._wcObject.Customer.Get(wcSalesOrder.customer_id).Result
              End If

              clientID = Me.ImportClient(wcSalesOrder, wcCustomer, logID)

              ' ImportClient has already written its error to the log row, so a missing client
              ' just moves on to the next order.
              If Not clientID.HasValue Then
                Continue For
              End If

              invoiceContactID = Me.ImportInvoiceContact(wcSalesOrder, wcCustomer, clientID, logID)
              ' An invoice contact that could not be created leaves invoiceContactID as Nothing.
              ' The sales order is still created without it.
              salesOrderID = Me.ImportSalesOrder(wcSalesOrder, clientID, invoiceContactID, logID)

              If Not salesOrderID.HasValue Then
                Continue For
              End If

              Me.ImportSalesOrderLines(wcSalesOrder, salesOrderID, logID)
              Me.ImportClientReceipt(wcSalesOrder, clientID, salesOrderID, logID)

              ' Totals are recalculated after the lines and receipt have been written: line totals
              ' first, then the order totals.
              RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(salesOrderID)
              RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID)

            Next

          Catch ex As Exception
            ' The exception text is written to the log row of the order that was being processed.
            ' logID is still Nothing if that row was never created.
            RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, ex.Message, False, False, False, False, False, logID, Nothing, Nothing, Nothing, Nothing)
            Me.AddError($"{ex.Message}{If(ex.InnerException IsNot Nothing, $"{vbCrLf}{vbCrLf}{ex.InnerException.Message}", "")}")
          End Try

        End While
      Catch ex As Exception
        Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} importing Sales Orders:{vbCrLf}{vbCrLf}{ex.InnerException.Message}")
      End Try

      Return New JobHelperResult()

    End Function

    ''' <summary>
    ''' Re-imports the orders listed by WooCommerceImport_LogRetryList, fetched by id with no date
    ''' or status filter. For each order, a new log row is opened and the previous attempt's log
    ''' decides which steps to repeat. Steps that succeeded before are not run again: their stored
    ''' ids are reused and their success flag is copied to the new row, so the new row describes the
    ''' whole order. Totals are recalculated, and an earlier receipt is re-allocated against lines
    ''' added since.
    ''' </summary>
    Public Function ImportSalesOrders_Retry() As JobHelperResult

      Dim config = RENNONOR.DataLayer.Config

      Dim ci = config.Get()
      If Not ci.Success Then
        Return New JobHelperResult(ci.ExtendedErrorMessage)
      End If

      Dim timeout As Integer? = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEIMPORTTIMEOUT)
      If Not timeout.HasValue Then timeout = 300000

      Dim ciLogs = RENNONOR.DataLayer.WooCommerceImport_LogRetryList.Get()
      Dim LogList = ciLogs.Data
      ' With nothing to retry, the method returns success without contacting the shop.
      If GeneralHelpers.IsEmpty(LogList) Then Return New JobHelperResult()

      Dim ids = GeneralHelpers.DistinctValues(Of Integer?)(LogList, Silos.WooCommerceImport_LogRetryList.Fields.SALESORDERWOOCOMMERCEID)

      ' The ids are converted to strings once and reused on every page as the "include" filter.
      Dim parms = ids.Select(Function(x) x.ToString).ToArray

      Dim defaultPageSize = 100
      Dim pageNum = 1
      Dim pageSize = defaultPageSize

      Dim processedFirstBatch = False

      Try
        While pageSize > 0

          Dim dict As New Dictionary(Of String, String)
          dict.Add("per_page", $"{defaultPageSize}")
          dict.Add("page", $"{pageNum}")
          dict.Add("include", String.Join(",", parms))
          dict.Add("order", "asc")

          Dim getWCSalesOrders = Me._wcObject.Order.GetAll(dict)
          Dim success = getWCSalesOrders.Wait(timeout)
          Dim wcSalesOrders As New List(Of WooCommerceNET.WooCommerce.v3.Order)
          If success Then
            wcSalesOrders = getWCSalesOrders.Result
          Else
            Return New JobHelperResult($"{AN_ERROR_OCCURRED_WHILE} retrying Sales Order Import: WooCommerce has failed to return new Orders within the timeout period ({timeout} ms)")
          End If

          If Not processedFirstBatch And wcSalesOrders.Count > 0 Then
            Me.AddInfo("Retrying Sales Orders:", True, True)
            processedFirstBatch = True
          End If

          pageSize = wcSalesOrders.Count
          pageNum += 1

          Dim logID As Integer? = Nothing

          Dim wcCustomer As WooCommerceNET.WooCommerce.v3.Customer = Nothing

          Dim clientID As Integer? = Nothing
          Dim invoiceContactID As Integer? = Nothing
          Dim salesOrderID As Integer? = Nothing

          Try

            For Each wcSalesOrder In wcSalesOrders

              Me.AddInfo($"Retrying WooCommerce Order {wcSalesOrder.number} ...", True, False)

              logID = Nothing
              wcCustomer = Nothing
              clientID = Nothing
              invoiceContactID = Nothing
              salesOrderID = Nothing

              ' The most recent log data for this order, read before the new log row below is
              ' created.
              Dim ciLastLog = RENNONOR.DataLayer.WooCommerceImport_LogRetryList.Get(wcSalesOrder.id)
              Dim lastLog = ciLastLog.Data

              ' Each retry opens a new log row. Earlier attempts' rows stay as they were.
              logID = RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, False, False, False, False, Nothing, wcSalesOrder.id, wcSalesOrder.number, wcSalesOrder.date_created, Nothing).ReturnValue

              If wcSalesOrder.customer_id IsNot Nothing AndAlso wcSalesOrder.customer_id <> 0 Then
                wcCustomer = Me._wcObject.Customer.Get(wcSalesOrder.customer_id).Result
              End If

              ' SafeRows(...)?.Field gives a Boolean?. When lastLog has no row the test is
              ' Nothing, which If treats as False, so the Else branch runs and reads a clientID of
              ' Nothing. The order is then skipped at the next check.
              If Not GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Boolean)(Silos.WooCommerceImport_LogRetryList.Fields.ISCLIENTSUCCESS) Then
                clientID = Me.ImportClient(wcSalesOrder, wcCustomer, logID)
              Else
                clientID = GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Integer?)(Silos.WooCommerceImport_LogRetryList.Fields.CLIENTID)
                ' True in the fourth flag position is the same position ImportClient fills from
                ' its own success. The reused client is therefore recorded as a successful client
                ' step on the new log row.
                RENNONOR.DataLayer.WooCommerceImport_Log.Execute(clientID, Nothing, False, True, False, False, False, logID, Nothing, Nothing, Nothing, Nothing)
              End If

              If Not clientID.HasValue Then
                Continue For
              End If

              If Not GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Boolean)(Silos.WooCommerceImport_LogRetryList.Fields.ISINVOICECONTACTSUCCESS) Then
                invoiceContactID = Me.ImportInvoiceContact(wcSalesOrder, wcCustomer, clientID, logID)
              Else
                invoiceContactID = GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Integer?)(Silos.WooCommerceImport_LogRetryList.Fields.INVOICECONTACTID)
                ' The fifth flag position matches the one ImportInvoiceContact sets, so the reused
                ' invoice contact counts as a success on the new row.
                RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, False, True, False, False, logID, Nothing, Nothing, Nothing, Nothing)
              End If

              If Not GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Boolean)(Silos.WooCommerceImport_LogRetryList.Fields.ISSALESORDERSUCCESS) Then
                salesOrderID = Me.ImportSalesOrder(wcSalesOrder, clientID, invoiceContactID, logID)
              Else
                salesOrderID = GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Integer?)(Silos.WooCommerceImport_LogRetryList.Fields.SALESORDERID)
                ' The seventh flag position matches ImportSalesOrder's success flag, so the reused
                ' order id counts as a successful sales order step.
                RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, False, False, False, True, logID, Nothing, Nothing, Nothing, Nothing)
              End If

              If Not salesOrderID.HasValue Then
                Continue For
              End If

              If Not GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Boolean)(Silos.WooCommerceImport_LogRetryList.Fields.ISSALESORDERLINESUCCESS) Then
                Me.ImportSalesOrderLines(wcSalesOrder, salesOrderID, logID)
              Else
                ' The sixth flag position matches ImportSalesOrderLines. The previous line item
                ' count is copied too, because that step normally supplies it.
                RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, False, False, False, True, False, logID, Nothing, Nothing, Nothing, GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Integer?)(Silos.WooCommerceImport_LogRetryList.Fields.WOOCOMMERCELINEITEMCOUNT))
              End If

              If Not GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Boolean)(Silos.WooCommerceImport_LogRetryList.Fields.ISCLIENTRECEIPTSUCCESS) Then
                Me.ImportClientReceipt(wcSalesOrder, clientID, salesOrderID, logID)
              Else
                ' The third flag position matches ImportClientReceipt's success flag.
                RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, Nothing, True, False, False, False, False, logID, Nothing, Nothing, Nothing, Nothing)
              End If

              RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(salesOrderID)
              RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID)

              ' A receipt imported by an earlier attempt was allocated to the lines imported then; it pays the
              ' lines imported since as well, as far as it goes (one that used up its receipt or the order is left as it is).
              If GeneralHelpers.SafeRows(lastLog, 0)?.Field(Of Boolean)(Silos.WooCommerceImport_LogRetryList.Fields.ISCLIENTRECEIPTSUCCESS) Then
                For Each allocation As DataRow In RENNONOR.DataLayer.ClientReceiptReconciliation.Get(SalesOrderID:=salesOrderID).Data.Rows
                  Dim allocated = allocation.Field(Of Decimal?)(Silos.ClientReceiptReconciliation.Fields.ALLOCATEDAMT)
                  ' Reallocation happens only while the allocated amount is below both the receipt
                  ' and the order total. With a receipt of 100, an order total now of 100 and 60
                  ' allocated, the receipt is allocated again. With 100 already allocated, the row
                  ' is left as it is. A Nothing amount makes the test Nothing, and the row is
                  ' skipped.
                  If allocated < allocation.Field(Of Decimal?)(Silos.ClientReceiptReconciliation.Fields.RECEIPTAMT) AndAlso allocated < allocation.Field(Of Decimal?)(Silos.ClientReceiptReconciliation.Fields.NETTOTALINCVAT) Then
                    RENNONOR.DataLayer.ClientReceiptReconciliation.Save(allocation.Field(Of Integer?)(Silos.ClientReceiptReconciliation.Fields.CLIENTRECEIPTID), salesOrderID)
                  End If
                Next
              End If

            Next

          Catch ex As Exception
            RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, ex.Message, False, False, False, False, False, logID, Nothing, Nothing, Nothing, Nothing)
            Me.AddError(ex.Message)
            Me.AddError($"{ex.Message}{If(ex.InnerException IsNot Nothing, $"{vbCrLf}{vbCrLf}{ex.InnerException.Message}", "")}")
          End Try

        End While

        ' Adds a blank heading line after the retry output, only when something was retried.
        If processedFirstBatch Then Me.AddInfo("", True, True)

      Catch ex As Exception
        Return New JobHelperResult($"{ex.InnerException.Message}")
      End Try

      Return New JobHelperResult()

    End Function

    Public Sub GetCategory()
      Dim parms As New Dictionary(Of String, String) From {{"per_page", "100"}}
      Dim categories = Me._wcObject.Category.GetAll(parms).Result
    End Sub

    Public Sub GetProducts()
      Dim parms As New Dictionary(Of String, String) From {{"per_page", "100"}}
      Dim products = Me._wcObject.Product.GetAll(parms).Result
    End Sub

    Public Sub GetTags()
      Dim parms As New Dictionary(Of String, String) From {{"per_page", "100"}}
      Dim tags = Me._wcObject.Tag.GetAll(parms).Result
    End Sub

    ''' <summary>
    ''' Empties the shop. It repeatedly fetches the first 100 products and deletes each with force
    ''' set to True, which in the WooCommerce API deletes permanently rather than moving to the
    ''' trash. It then deletes the tags from a single fetch of up to 100. Finally it deletes
    ''' categories until a fetch returns exactly one category.
    ''' </summary>
    Public Sub MorningReset()

      Dim parms As New Dictionary(Of String, String) From {{"per_page", "100"}}
      Dim products = Me._wcObject.Product.GetAll(parms).Result

      ' Deleting shifts the remaining products forward, so the first page is fetched again until
      ' it comes back empty.
      While products.Count <> 0
        For Each product In products
          Me._wcObject.Product.Delete(product.id.Value, True)
        Next
        products = Me._wcObject.Product.GetAll(parms).Result
      End While

      parms = New Dictionary(Of String, String) From {{"per_page", "100"}}
      Dim tags = Me._wcObject.Tag.GetAll(parms).Result

      For Each tag In tags
        Me._wcObject.Tag.Delete(tag.id.Value, True)
      Next

      parms = New Dictionary(Of String, String) From {{"per_page", "100"}}
      Dim categories = Me._wcObject.Category.GetAll(parms).Result

      ' The loop ends only when exactly one category is returned.
      While categories.Count <> 1
        For Each category In categories
          Me._wcObject.Category.Delete(category.id.Value, True)
        Next
        categories = Me._wcObject.Category.GetAll(parms).Result
      End While

    End Sub

#End Region

#Region "--- Private ---"

#Region "--- General ---"

    ''' <summary>
    ''' Builds the product to send from the export row's values plus the attribute, category and tag
    ''' rows stored for exportProductID. Stock is always managed and the type is always "simple".
    ''' The result feeds both the Add or Update request and the sent-versus-returned text comparison
    ''' in ExportProducts.
    ''' </summary>
    Private Function GetProduct(exportProductID As Integer?, wooCommerceProductID As Integer?, sku As String, name As String, description As String, shortDescription As String, regularPrice As Decimal?, stockQuantity As Integer?, status As String, taxStatus As String) As WooCommerceNET.WooCommerce.v3.Product

      Dim ci As CacheItem = RENNONOR.DataLayer.WooCommerceExport_ProductAttribute.Get(exportProductID)
      Dim dt As DataTable = ci.Data
      Dim productAttributeLines As New List(Of WooCommerceNET.WooCommerce.v3.ProductAttributeLine)
      For Each dr As DataRow In dt.Rows
        ' Each attribute row becomes its own visible attribute with exactly one option. Two rows
        ' with the same name therefore give two attribute entries, not one attribute with two
        ' options.
        productAttributeLines.Add(New WooCommerceNET.WooCommerce.v3.ProductAttributeLine With {.name = dr.Field(Of String)(Silos.WooCommerceExport_ProductAttribute.Fields.ATTRIBUTENAME), .options = New String() {dr.Field(Of String)(Silos.WooCommerceExport_ProductAttribute.Fields.ATTRIBUTEVALUE)}.ToList, .visible = True})
      Next

      ci = RENNONOR.DataLayer.WooCommerceExport_ProductCategory.Get(exportProductID)
      dt = ci.Data
      Dim productCategoryLines As New List(Of WooCommerceNET.WooCommerce.v3.ProductCategoryLine)
      For Each dr As DataRow In dt.Rows
        ' Categories and tags are sent by WooCommerce id only. The shop supplies their names in
        ' the product it returns.
        productCategoryLines.Add(New WooCommerceNET.WooCommerce.v3.ProductCategoryLine With {.id = dr.Field(Of Integer?)(Silos.WooCommerceExport_ProductCategory.Fields.WOOCOMMERCECATEGORYID)})
      Next

      ci = RENNONOR.DataLayer.WooCommerceExport_ProductTag.Get(exportProductID)
      dt = ci.Data
      Dim productTagLines As New List(Of WooCommerceNET.WooCommerce.v3.ProductTagLine)
      For Each dr As DataRow In dt.Rows
        productTagLines.Add(New WooCommerceNET.WooCommerce.v3.ProductTagLine With {.id = dr.Field(Of Integer?)(Silos.WooCommerceExport_ProductTag.Fields.WOOCOMMERCETAGID)})
      Next

      ' manage_stock is set to True so that the shop applies stock_quantity instead of ignoring
      ' it.
      Return New WooCommerceNET.WooCommerce.v3.Product With {.id = wooCommerceProductID, .sku = sku, .name = name, .description = description, .short_description = shortDescription, .regular_price = regularPrice, .stock_quantity = stockQuantity, .status = status, .tax_status = taxStatus, .attributes = productAttributeLines, .categories = productCategoryLines, .tags = productTagLines, .manage_stock = True, .type = "simple"}

    End Function

    ''' <summary>
    ''' Flattens a product into a pipe-separated text. This text is both stored in
    ''' WooCommerceImport_Product and used to compare the sent product with the returned one.
    ''' Attributes are sorted by name, and tags and categories by id, so the order the shop returns
    ''' them in does not matter. Example:
    ''' "WooCommerceID:42|SKU:A1|Name:X|...|Tags:3,7|Categories:12". With isIgnoreID the text starts
    ''' at "|SKU:".
    ''' </summary>
    Private Function GetProductText(product As WooCommerceNET.WooCommerce.v3.Product, Optional isIgnoreID As Boolean = False) As String

      Dim text As New StringBuilder

      If Not isIgnoreID Then
        text.Append($"WooCommerceID:{product.id}")
      End If
      text.Append($"|SKU:{product.sku}")
      ' Name and both descriptions are trimmed, so leading or trailing whitespace the shop adds or
      ' removes does not count as a difference.
      text.Append($"|Name:{product.name.Trim()}")
      text.Append($"|Description:{product.description.Trim()}")
      text.Append($"|ShortDescription:{product.short_description.Trim()}")
      ' n2 always prints two decimals in the current culture. 12.5 becomes "12.50", so a price the
      ' shop returns as 12.50 still compares equal to a local 12.5.
      text.Append($"|RegularPrice:{product.regular_price:n2}")
      text.Append($"|StockQuantity:{product.stock_quantity}")
      text.Append($"|Status:{product.status}")
      text.Append($"|TaxStatus:{product.tax_status}")

      text.Append($"|Attributes:")
      For Each attribute In product.attributes.OrderBy(Function(x) x.name)
        ' An attribute's options are joined with no separator and trimmed. A single option of "
        ' Red " becomes "Colour=Red".
        text.Append($"{attribute.name}={String.Join("", attribute.options)}".Trim())
        ' The Last call re-sorts the list to find its final element, so a comma goes between
        ' entries and none after the last one.
        If attribute IsNot product.attributes.OrderBy(Function(x) x.name).Last Then
          text.Append($",")
        End If
      Next

      text.Append($"|Tags:")
      For Each tag In product.tags.OrderBy(Function(x) x.id)
        text.Append($"{tag.id}")
        If tag IsNot product.tags.OrderBy(Function(x) x.id).Last Then
          text.Append($",")
        End If
      Next

      text.Append($"|Categories:")
      For Each category In product.categories.OrderBy(Function(x) x.id)
        text.Append($"{category.id}")
        If category IsNot product.categories.OrderBy(Function(x) x.id).Last Then
          text.Append($",")
        End If
      Next

      Dim textValue = text.ToString()

      ' to work around a bug in WooCommerce whereby the Line Items MetaData may return !CRLF randomly
      textValue = textValue.Replace(ChrW(&H2), "")
      textValue = textValue.Replace(ChrW(&H1E), "")
      textValue = textValue.Replace(ChrW(&H1F), "")
      ' Repeats until no "=" is followed by a line break. "Colour=" followed by two CRLFs and
      ' "Red" needs two passes: the first leaves one CRLF, the second gives "Colour=Red".
      While textValue.Contains($"={vbCrLf}")
        textValue = textValue.Replace($"={vbCrLf}", "=")
      End While

      ' Decoding the whole text means "&amp;" from the shop compares equal to "&" in local data.
      Return WebUtility.HtmlDecode(textValue)

    End Function

    ''' <summary>
    ''' Removes the two given characters from both ends of the JSON text and leaves the rest of the
    ''' text unchanged.
    ''' </summary>
    Private Function JSonFilter(ByVal json As String) As String
      Return json.Trim(ChrW(&HFEFF), ChrW(&H200B))
    End Function

#End Region

#Region "--- Sales Orders ---"

    ''' <summary>
    ''' Creates or matches the local client for an order through Client_WooCommerce. It returns that
    ''' call's id, or Nothing when there is none. Name and email come from the customer account when
    ''' there is one, otherwise from billing; the address always comes from billing. The outcome is
    ''' written to the order's log row.
    ''' </summary>
    Private Function ImportClient(order As WooCommerceNET.WooCommerce.v3.Order, customer As WooCommerceNET.WooCommerce.v3.Customer, logID As Integer?) As Integer?

      Dim errorMessage As String = String.Empty

      Dim procResult As ProcResult
      Dim clientID As Integer?

      Dim firstName As String
      Dim lastName As String
      Dim email As String
      Dim wcCustomerID As Integer?

      If customer IsNot Nothing Then
        firstName = customer.first_name
        lastName = customer.last_name
        email = customer.email
        ' The WooCommerce customer id is passed only for account orders. Guest orders send
        ' Nothing, so they cannot be linked to a shop customer.
        wcCustomerID = order.customer_id
      Else
        firstName = order.billing.first_name
        lastName = order.billing.last_name
        email = order.billing.email
        wcCustomerID = Nothing
      End If

      ' clientID has not been assigned yet, so the first argument is always Nothing.
      procResult = RENNONOR.DataLayer.Client_WooCommerce.Execute(clientID, firstName, lastName, wcCustomerID, email, order.billing.address_1, order.billing.address_2, order.billing.country, order.billing.state, order.billing.postcode, order.billing.city)
      If Not procResult.Success Then
        errorMessage = procResult.ExtendedErrorMessage
      End If

      ' ReturnValue is read even when the call failed, so whatever id it holds is both logged and
      ' returned.
      clientID = procResult.ReturnValue

      If Not String.IsNullOrEmpty(errorMessage) Then
        errorMessage = $"A Client could not be imported:{vbCrLf}{vbCrLf}{errorMessage}"
      End If
      ' An empty message becomes Nothing, so the log stores no error text. String.IsNullOrEmpty
      ' then sets the fourth flag, the client success flag, to True.
      errorMessage = If(Not String.IsNullOrEmpty(errorMessage), errorMessage, Nothing)

      RENNONOR.DataLayer.WooCommerceImport_Log.Execute(clientID, errorMessage, False, String.IsNullOrEmpty(errorMessage), False, False, False, logID, Nothing, Nothing, Nothing, Nothing)

      Return clientID

    End Function

    ''' <summary>
    ''' Creates or matches the invoice contact under clientID. Name and email are chosen the same
    ''' way as in ImportClient, and the phone always comes from billing. The outcome is logged in
    ''' the fifth flag position, and whatever id the call returns is handed back.
    ''' </summary>
    Private Function ImportInvoiceContact(order As WooCommerceNET.WooCommerce.v3.Order, customer As WooCommerceNET.WooCommerce.v3.Customer, clientID As Integer?, logID As Integer?) As Integer?

      Dim errorMessage As String = String.Empty

      Dim procResult As ProcResult
      Dim contactID As Integer?

      Dim firstName As String
      Dim lastName As String
      Dim email As String
      Dim phone As String

      If customer IsNot Nothing Then
        firstName = customer.first_name
        lastName = customer.last_name
        email = customer.email
      Else
        firstName = order.billing.first_name
        lastName = order.billing.last_name
        email = order.billing.email
      End If

      phone = order.billing.phone

      procResult = RENNONOR.DataLayer.Contact_WooCommerce.Execute(clientID, Nothing, email, firstName, lastName, phone)
      If Not procResult.Success Then
        errorMessage = procResult.ExtendedErrorMessage
      End If

      contactID = procResult.ReturnValue
      ' Unlike the other steps, no explanatory prefix is added, so the log holds the data layer's
      ' message exactly as returned.
      errorMessage = If(Not String.IsNullOrEmpty(errorMessage), errorMessage, Nothing)

      RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, errorMessage, False, False, String.IsNullOrEmpty(errorMessage), False, False, logID, Nothing, Nothing, Nothing, Nothing)

      Return contactID

    End Function

    ''' <summary>
    ''' Creates the local sales order, then its delivery details, invoice address and, when there is
    ''' a shipping address, its delivery address. Any duty-paid line marks the order duty paid, and
    ''' any bonded line marks it bonded; both can be true. An order with neither is treated as duty
    ''' paid. The outcome goes to the seventh log flag, and the new order id, or Nothing, is
    ''' returned.
    ''' </summary>
    Private Function ImportSalesOrder(order As WooCommerceNET.WooCommerce.v3.Order, clientID As Integer?, invoiceContactID As Integer?, logID As Integer?) As Integer?

      Dim procResult As ProcResult = Nothing
      Dim errorMessage As String = String.Empty

      Dim salesOrderID As Integer? = Nothing

      Dim isDutyPaid As Boolean = False
      Dim isBonded As Boolean = False

      Dim configCI = RENNONOR.DataLayer.Config.Get()

      ' Each line's SKU is looked up among exported products. The first matching row's ISDUTYPAID
      ' and ISBONDED flags decide the order's classification.
      For Each lineItem In order.line_items
        Dim sku = lineItem.sku

        Dim ci = RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.Get(sku)

        Dim isProductDutyPaid As Boolean = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Boolean)(Silos.WooCommerceExport_ProductBySKU.Fields.ISDUTYPAID)
        If isProductDutyPaid Then
          isDutyPaid = True
        End If

        Dim isProductBonded As Boolean = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Boolean)(Silos.WooCommerceExport_ProductBySKU.Fields.ISBONDED)
        If isProductBonded Then
          isBonded = True
        End If

      Next

      ' After this line at least one flag is True, so the If below always runs.
      If Not isBonded AndAlso Not isDutyPaid Then
        isDutyPaid = True
      End If

      If isBonded OrElse isDutyPaid Then

        ' The two location arguments follow the classification. Only bonded lines: bonded location
        ' for both. Only duty-paid lines, or no recognised lines: Nothing, then the duty-paid
        ' location. Mixed: bonded, then duty-paid. The later If(isDutyPaid, 1, 3) gives 3 only
        ' when no line is duty paid.
        procResult = RENNONOR.DataLayer.SalesOrder.Save(clientID,
                                                    Nothing,
                                                    order.shipping_total,
                                                    If(isBonded, GeneralHelpers.SafeRows(configCI.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEBONDEDLOCATIONID), Nothing),
                                                    If(Not(isDutyPaid), GeneralHelpers.SafeRows(configCI.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEBONDEDLOCATIONID), GeneralHelpers.SafeRows(configCI.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEDUTYPAIDLOCATIONID)),
                                                    Nothing,
                                                    GeneralHelpers.SafeRows(configCI.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCEIMPORTUID),
                                                    GeneralHelpers.SafeRows(configCI.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCESALELOCATIONID),
                                                    Nothing,
                                                    Nothing,
                                                    If(isDutyPaid, 1, 3),
                                                    order.id, $"{order.number}",
                                                    order.shipping_total + order.shipping_tax,
                                                    Nothing,
                                                    Nothing,
                                                    invoiceContactID)

        salesOrderID = procResult.ReturnValue

        ' The child records are written only when the save returned an id.
        If salesOrderID.HasValue Then

          procResult = RENNONOR.DataLayer.SalesOrder_Delivery.Save(Nothing, Nothing, Nothing, order.customer_note, salesOrderID, Nothing, order.shipping.first_name, order.shipping.last_name, Nothing, Nothing, Nothing)
          If Not procResult.Success Then
            errorMessage &= procResult.ExtendedErrorMessage
          End If

          procResult = RENNONOR.DataLayer.SalesOrder_InvoiceAddress.Save(order.billing.address_1, order.billing.address_2, Nothing, order.billing.country, order.billing.state, order.billing.postcode, salesOrderID, order.billing.city)

          ' Without a shipping address_1, no delivery address record is written at all.
          If Not String.IsNullOrEmpty(order.shipping.address_1) Then

            Dim Line1 As String
            Dim Line2 As String
            Dim Line3 As String

            ' A company name takes the first line and shifts the street lines down. Without one,
            ' the lines are address_1, address_2 and Nothing.
            If Not String.IsNullOrEmpty(order.shipping.company) Then
              Line1 = order.shipping.company
              Line2 = order.shipping.address_1
              Line3 = order.shipping.address_2
            Else
              Line1 = order.shipping.address_1
              Line2 = order.shipping.address_2
              Line3 = Nothing
            End If

            procResult = RENNONOR.DataLayer.SalesOrder_DeliveryAddress.Save(Line1, Line2, Line3, order.shipping.country, order.shipping.state, order.shipping.postcode, salesOrderID, order.shipping.city)

            If Not procResult.Success Then
              errorMessage &= procResult.ExtendedErrorMessage
            End If

          End If

        End If

      End If

      If Not String.IsNullOrEmpty(errorMessage) Then
        errorMessage = $"A Sales Order could not be imported:{vbCrLf}{vbCrLf}{errorMessage}"
      End If
      errorMessage = If(Not String.IsNullOrEmpty(errorMessage), errorMessage, Nothing)

      RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, errorMessage, False, False, False, False, String.IsNullOrEmpty(errorMessage), logID, Nothing, Nothing, Nothing, Nothing)

      Return salesOrderID

    End Function

    ''' <summary>
    ''' Writes one local line per order item, as a duty-paid or a bonded line depending on the
    ''' product found by SKU. Unknown SKUs and failed saves are collected into a single message.
    ''' That message, the success flag in the sixth position and the order's item count are written
    ''' to the log row.
    ''' </summary>
    Private Sub ImportSalesOrderLines(order As WooCommerceNET.WooCommerce.v3.Order, salesOrderID As Integer?, logID As Integer?)

      Dim procResult As ProcResult = Nothing
      Dim errorMessage As String = String.Empty

      For Each lineItem In order.line_items

        procResult = Nothing

        Dim casesize As Integer?
        Dim unitPrice As Decimal?
        Dim sku = lineItem.sku
        ' Prices are gross: tax is added to the line total before the unit price is worked out.
        Dim lineTotal As Decimal? = lineItem.total + lineItem.total_tax
        Dim quantity As Decimal? = lineItem.quantity
        Dim productID As Integer?

        Dim ci = RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.Get(sku)
        casesize = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Integer?)(Silos.WooCommerceExport_ProductBySKU.Fields.CASESIZE)
        ' Example: total 100, tax 20 and quantity 2 give a unitPrice of 60.
        unitPrice = lineTotal / quantity
        productID = GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Integer?)(Silos.WooCommerceExport_ProductBySKU.Fields.PRODUCTID)

        If GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Boolean)(Silos.WooCommerceExport_ProductBySKU.Fields.ISDUTYPAID) Then

          procResult = RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(casesize, unitPrice, unitPrice, lineItem.quantity, Nothing, productID, salesOrderID, Nothing, Nothing, lineItem.id, Nothing, Nothing)

        ElseIf GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Boolean)(Silos.WooCommerceExport_ProductBySKU.Fields.ISBONDED) Then

          ' Bonded lines are stored per unit within the case. With a unitPrice of 60 and a case
          ' size of 6, the price is 10 and a quantity of 2 becomes 12.
          procResult = RENNONOR.DataLayer.SalesOrderLine_Bonded.Save(casesize, Nothing, Nothing, unitPrice / casesize, unitPrice / casesize, lineItem.quantity * casesize, Nothing, productID, Nothing, salesOrderID, Nothing, Nothing, lineItem.id)

        Else

          errorMessage += $"* '{lineItem.name}' is not a recognized Product [ID:{lineItem.product_id}]{vbCrLf}"

        End If

        ' For an unrecognised SKU, procResult is Nothing, so Not procResult?.Success is Nothing
        ' and If treats it as False. Only the "not a recognized Product" message is added for that
        ' line.
        If Not procResult?.Success Then
          ' The data layer's own "*" bullets become tab-dash entries, so they read as sub-points
          ' under this line's "*" entry.
          errorMessage += $"* A Sales Order Line for {lineItem.name} could not be added;{vbCrLf}{procResult.ErrorMessage.Replace("*", $"{vbTab}-")}{vbCrLf}"
        End If
      Next

      If Not String.IsNullOrEmpty(errorMessage) Then
        errorMessage = $"Sales Order Line(s) could not be imported:{String.Concat(vbCrLf, vbCrLf, errorMessage)}"
      End If
      errorMessage = If(Not String.IsNullOrEmpty(errorMessage), errorMessage, Nothing)

      RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, errorMessage, False, False, False, String.IsNullOrEmpty(errorMessage), False, logID, Nothing, Nothing, Nothing, order?.line_items.Count)

    End Sub

    ''' <summary>
    ''' Records the order's payment as a client receipt for the full order total, with the paid date
    ''' and transaction id. Orders in WooCommerce's "failed" status get no receipt, and an error is
    ''' logged instead. The success flag goes in the third position, so the retry import will
    ''' attempt the receipt again.
    ''' </summary>
    Private Sub ImportClientReceipt(order As WooCommerceNET.WooCommerce.v3.Order, clientID As Integer?, salesOrderID As Integer?, logID As Integer?)

      Dim procResult As ProcResult
      Dim errorMessage As String = String.Empty

      ' "failed" is one of the statuses ImportSalesOrders requests. Those orders reach this point
      ' with a sales order but without a receipt.
      If order.status <> "failed" Then

        Dim ci = RENNONOR.DataLayer.Config.Get()

        procResult = RENNONOR.DataLayer.ClientReceipt.Save(clientID,
                                                      Nothing,
                                                      False,
                                                      GeneralHelpers.SafeRows(ci.Data, 0)?.Field(Of Integer?)(Silos.Config.Fields.WOOCOMMERCESALELOCATIONID),
                                                      8,
                                                      order.total,
                                                      order.date_paid,
                                                      salesOrderID,
                                                      Nothing,
                                                      order.transaction_id)
        If Not procResult.Success Then
          errorMessage = $"A Client Receipt could not be imported:{vbCrLf}{vbCrLf}{procResult.ErrorMessage}"
        End If

      Else
        errorMessage = $"A Client Receipt could not be imported as this Order is in the 'Failed' status on WooCommerce"
      End If

      errorMessage = If(Not String.IsNullOrEmpty(errorMessage), errorMessage, Nothing)
      RENNONOR.DataLayer.WooCommerceImport_Log.Execute(Nothing, errorMessage, String.IsNullOrEmpty(errorMessage), False, False, False, False, logID, Nothing, Nothing, Nothing, Nothing)

    End Sub

#End Region

#End Region

#End Region

  End Class

End Namespace
