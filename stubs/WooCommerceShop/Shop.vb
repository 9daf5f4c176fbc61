' Stand-in for a WooCommerce shop: the records and the rules of the REST API calls that
' WooCommerceHelper makes: lists with paging (per_page, page) and the filters include, exclude, after, status
' and order; read, add, change and delete one record. All records live in one JSON file, written after each
' change: {"next_id": n, "products": [...], "products/categories": [...], "products/tags": [...],
' "orders": [...], "customers": [...]}. Records are kept as sent, with the fields the shop itself fills in
' (id, dates, defaults, order numbers, line and shipping totals, stock).
Imports System.Globalization
Imports System.Text.Json.Nodes

Friend Class ShopError
    Inherits Exception
    Public ReadOnly Property Status As Integer
    Public ReadOnly Property Code As String
    Public Sub New(status As Integer, code As String, message As String)
        MyBase.New(message)
        Me.Status = status
        Me.Code = code
    End Sub
End Class

Friend Structure ShopResult
    Public Status As Integer
    Public Body As JsonNode
    Public Total As Integer?
    Public TotalPages As Integer
End Structure

Friend Module Shop

    Private ReadOnly Collections As String() = {"products", "products/categories", "products/tags", "orders", "customers"}
    Private ReadOnly Gate As New Object()
    Private DataPath As String
    Private Data As JsonObject

    Public Sub Load(path As String)
        DataPath = path
        If File.Exists(path) Then
            Data = JsonNode.Parse(File.ReadAllText(path)).AsObject()
        Else
            Data = New JsonObject From {{"next_id", 1}}
        End If
        For Each c In Collections
            If Data(c) Is Nothing Then Data(c) = New JsonArray()
        Next
        Save()
    End Sub

    Private Sub Save()
        Directory.CreateDirectory(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(DataPath)))
        File.WriteAllText(DataPath & ".tmp", Data.ToJsonString(New Text.Json.JsonSerializerOptions With {.WriteIndented = True}))
        File.Move(DataPath & ".tmp", DataPath, True)
    End Sub

    Public Function Handle(method As String, collection As String, id As Integer?, query As Dictionary(Of String, String), body As JsonObject) As ShopResult
        If Not Collections.Contains(collection) Then Throw New ShopError(404, "rest_no_route", "No route was found matching the URL and request method.")
        SyncLock Gate
            Select Case method
                Case "GET"
                    If id.HasValue Then Return New ShopResult With {.Status = 200, .Body = Find(collection, id.Value).DeepClone()}
                    Return List(collection, query)
                Case "POST", "PUT", "PATCH"
                    If body Is Nothing Then Throw New ShopError(400, "rest_invalid_json", "No JSON body passed.")
                    If id.HasValue Then Return New ShopResult With {.Status = 200, .Body = Update(collection, id.Value, body).DeepClone()}
                    If method <> "POST" Then Throw New ShopError(404, "rest_no_route", "No route was found matching the URL and request method.")
                    Return New ShopResult With {.Status = 201, .Body = Create(collection, body).DeepClone()}
                Case "DELETE"
                    If Not id.HasValue Then Throw New ShopError(404, "rest_no_route", "No route was found matching the URL and request method.")
                    Return New ShopResult With {.Status = 200, .Body = Delete(collection, id.Value, Param(query, "force") = "true" OrElse Param(query, "force") = "1")}
            End Select
        End SyncLock
        Throw New ShopError(405, "rest_no_route", "No route was found matching the URL and request method.")
    End Function

    Private Function Items(collection As String) As JsonArray
        Return Data(collection).AsArray()
    End Function

    Private Function Find(collection As String, id As Integer) As JsonObject
        Dim item = Items(collection).FirstOrDefault(Function(x) CInt(x("id")) = id)
        If item Is Nothing Then Throw New ShopError(404, "woocommerce_rest_invalid_id", "Invalid ID.")
        Return item.AsObject()
    End Function

    Private Function List(collection As String, query As Dictionary(Of String, String)) As ShopResult
        Dim perPage = Number(Param(query, "per_page"), 10)
        Dim page = Number(Param(query, "page"), 1)
        If perPage < 1 OrElse perPage > 100 Then Throw New ShopError(400, "rest_invalid_param", "Invalid parameter(s): per_page")
        If page < 1 Then Throw New ShopError(400, "rest_invalid_param", "Invalid parameter(s): page")

        Dim found = Items(collection).Select(Function(x) x.AsObject())
        Dim include = Ids(Param(query, "include"))
        If include.Count > 0 Then found = found.Where(Function(x) include.Contains(CInt(x("id"))))
        Dim exclude = Ids(Param(query, "exclude"))
        If exclude.Count > 0 Then found = found.Where(Function(x) Not exclude.Contains(CInt(x("id"))))
        If Not String.IsNullOrEmpty(Param(query, "after")) Then
            Dim after = DateTime.Parse(Param(query, "after"), CultureInfo.InvariantCulture)
            found = found.Where(Function(x) x("date_created") IsNot Nothing AndAlso DateTime.Parse(CStr(x("date_created")), CultureInfo.InvariantCulture) > after)
        End If
        If Not String.IsNullOrEmpty(Param(query, "before")) Then
            Dim before = DateTime.Parse(Param(query, "before"), CultureInfo.InvariantCulture)
            found = found.Where(Function(x) x("date_created") IsNot Nothing AndAlso DateTime.Parse(CStr(x("date_created")), CultureInfo.InvariantCulture) < before)
        End If
        Dim statuses = Param(query, "status")?.Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToList()
        ' With no status filter, or with any, trashed products and orders are listed here too,
        ' whereas in WooCommerce the any status leaves out trashed records.
        If statuses IsNot Nothing AndAlso statuses.Count > 0 AndAlso Not statuses.Contains("any") Then
            found = found.Where(Function(x) statuses.Contains(CStr(x("status"))))
        End If
        If Not String.IsNullOrEmpty(Param(query, "sku")) Then found = found.Where(Function(x) CStr(x("sku")) = Param(query, "sku"))

        ' Products and orders come newest first unless asked otherwise; terms and customers by name/id.
        Dim isDated = collection = "products" OrElse collection = "orders"
        Dim orderBy = If(Param(query, "orderby"), If(isDated, "date", If(collection = "customers", "id", "name")))
        Dim descending = If(Param(query, "order"), If(isDated, "desc", "asc")).ToLowerInvariant() = "desc"
        Dim key As Func(Of JsonObject, String)
        Select Case orderBy
            Case "date" : key = Function(x) CStr(x("date_created"))
            Case "name", "title" : key = Function(x) If(CStr(x("name")), "").ToLowerInvariant()
            Case "include" : key = Function(x) include.IndexOf(CInt(x("id"))).ToString("D10")
            Case Else : key = Function(x) CInt(x("id")).ToString("D10")
        End Select
        Dim sorted = If(descending,
                        found.OrderByDescending(key, StringComparer.Ordinal).ThenByDescending(Function(x) CInt(x("id"))),
                        found.OrderBy(key, StringComparer.Ordinal).ThenBy(Function(x) CInt(x("id")))).ToList()

        Dim result As New JsonArray()
        For Each x In sorted.Skip((page - 1) * perPage).Take(perPage)
            result.Add(x.DeepClone())
        Next
        Return New ShopResult With {.Status = 200, .Body = result, .Total = sorted.Count, .TotalPages = CInt(Math.Ceiling(sorted.Count / perPage))}
    End Function

    Private Function Create(collection As String, body As JsonObject) As JsonObject
        Dim item = body.DeepClone().AsObject()
        item.Remove("id")
        Dim id = NextId()
        item.Insert(0, "id", id)
        Dim now = DateTime.Now
        If item("date_created") Is Nothing Then item("date_created") = now.ToString("s")
        item("date_created_gmt") = DateTime.Parse(CStr(item("date_created")), CultureInfo.InvariantCulture).ToUniversalTime().ToString("s")
        Stamp(item, now)
        Select Case collection
            Case "products"
                SetDefault(item, "type", "simple") : SetDefault(item, "status", "publish") : SetDefault(item, "manage_stock", False)
                SetDefault(item, "categories", New JsonArray()) : SetDefault(item, "tags", New JsonArray()) : SetDefault(item, "attributes", New JsonArray())
                CheckSku(item, id)
                SetPrice(item)
            Case "products/categories", "products/tags"
                If String.IsNullOrWhiteSpace(CStr(item("name"))) Then Throw New ShopError(400, "rest_missing_callback_param", "Missing parameter(s): name")
                If collection = "products/categories" Then SetDefault(item, "parent", 0)
                CheckTermName(collection, item, id)
                SetDefault(item, "slug", Slug(CStr(item("name"))))
                SetDefault(item, "count", 0)
            Case "customers"
                If String.IsNullOrWhiteSpace(CStr(item("email"))) Then Throw New ShopError(400, "rest_missing_callback_param", "Missing parameter(s): email")
                If Items(collection).Any(Function(x) String.Equals(CStr(x("email")), CStr(item("email")), StringComparison.OrdinalIgnoreCase)) Then
                    Throw New ShopError(400, "registration-error-email-exists", "An account is already registered with your email address.")
                End If
                SetDefault(item, "role", "customer")
            Case "orders"
                ' An order sent as paid is taken as paid for: processing, with its paid date.
                If item("set_paid")?.GetValue(Of Boolean)() Then
                    SetDefault(item, "status", "processing")
                    item("date_paid") = now.ToString("s") : item("date_paid_gmt") = now.ToUniversalTime().ToString("s")
                End If
                ' An order sent without a currency gets GBP here, whereas WooCommerce gives it the
                ' currency set for the store.
                SetDefault(item, "status", "pending") : SetDefault(item, "customer_id", 0) : SetDefault(item, "currency", "GBP")
                SetDefault(item, "billing", New JsonObject()) : SetDefault(item, "shipping", New JsonObject())
                item("number") = id.ToString()
                PriceOrder(item)
        End Select
        Items(collection).Add(item)
        Save()
        Return item
    End Function

    Private Function Update(collection As String, id As Integer, body As JsonObject) As JsonObject
        Dim item = Find(collection, id)
        For Each p In body.ToList()
            If p.Key = "id" Then Continue For
            item(p.Key) = p.Value?.DeepClone()
        Next
        ' Orders are not repriced here, and a change of status takes nothing off stock, whereas
        ' WooCommerce reduces stock when an order moves to processing, on-hold or completed.
        Select Case collection
            Case "products" : CheckSku(item, id) : SetPrice(item)
            Case "products/categories", "products/tags" : CheckTermName(collection, item, id)
        End Select
        Stamp(item, DateTime.Now)
        Save()
        Return item
    End Function

    ''' <summary>Products and orders go to the trash unless forced; terms and customers can only be deleted.</summary>
    Private Function Delete(collection As String, id As Integer, force As Boolean) As JsonNode
        Dim item = Find(collection, id)
        If Not force Then
            If collection <> "products" AndAlso collection <> "orders" Then Throw New ShopError(501, "woocommerce_rest_trash_not_supported", "Resource does not support trashing.")
            item("status") = "trash"
            Stamp(item, DateTime.Now)
        Else
            Items(collection).Remove(item)
        End If
        Save()
        Return item.DeepClone()
    End Function

    ''' <summary>Order lines take name, SKU and price from the product they name, and the order its totals,
    ''' where they were not sent; its shipping total and tax are always the sums of its shipping lines. An
    ''' order that is paid for (processing, on-hold, completed) takes its quantities off the stock of
    ''' products that manage stock.</summary>
    Private Sub PriceOrder(order As JsonObject)
        SetDefault(order, "line_items", New JsonArray())
        Dim linesTotal = 0D, taxTotal = 0D
        For Each node In order("line_items").AsArray()
            Dim line = node.AsObject()
            line("id") = NextId()
            Dim product = Items("products").FirstOrDefault(Function(x) (line("product_id") IsNot Nothing AndAlso CInt(x("id")) = Number(line("product_id")?.ToString(), 0)) OrElse
                                                               (line("product_id") Is Nothing AndAlso line("sku") IsNot Nothing AndAlso CStr(x("sku")) = CStr(line("sku"))))?.AsObject()
            Dim quantity = Amount(line("quantity"), 1D)
            line("quantity") = CInt(quantity)
            If product IsNot Nothing Then
                line("product_id") = CInt(product("id"))
                SetDefault(line, "name", CStr(product("name")))
                SetDefault(line, "sku", CStr(product("sku")))
                line("price") = Amount(product("regular_price"), 0D)
                If line("total") Is Nothing Then line("total") = Money(Amount(product("regular_price"), 0D) * quantity)
                If CStr(order("status")) = "processing" OrElse CStr(order("status")) = "on-hold" OrElse CStr(order("status")) = "completed" Then
                    If product("manage_stock")?.GetValue(Of Boolean)() AndAlso product("stock_quantity") IsNot Nothing Then
                        product("stock_quantity") = CInt(product("stock_quantity")) - CInt(quantity)
                    End If
                End If
            End If
            line("total") = Money(Amount(line("total"), 0D))
            line("total_tax") = Money(Amount(line("total_tax"), 0D))
            SetDefault(line, "subtotal", CStr(line("total")))
            linesTotal += Amount(line("total"), 0D)
            taxTotal += Amount(line("total_tax"), 0D)
        Next
        Dim shippingTotal = 0D, shippingTax = 0D
        For Each node In If(order("shipping_lines")?.AsArray(), New JsonArray())
            shippingTotal += Amount(node("total"), 0D)
            shippingTax += Amount(node("total_tax"), 0D)
        Next
        order("shipping_total") = Money(shippingTotal)
        order("shipping_tax") = Money(shippingTax)
        order("total_tax") = Money(taxTotal + Amount(order("shipping_tax"), 0D))
        ' A total sent with a new order is kept here, whereas WooCommerce treats an order's total
        ' as read-only and works it out from the order's lines.
        If order("total") Is Nothing Then order("total") = Money(linesTotal + taxTotal + Amount(order("shipping_total"), 0D) + Amount(order("shipping_tax"), 0D))
        order("total") = Money(Amount(order("total"), 0D))
    End Sub

    Private Sub CheckSku(item As JsonObject, id As Integer)
        Dim sku = CStr(item("sku"))
        If String.IsNullOrEmpty(sku) Then Return
        If Items("products").Any(Function(x) CInt(x("id")) <> id AndAlso CStr(x("sku")) = sku) Then
            Throw New ShopError(400, "product_invalid_sku", "Invalid or duplicated SKU.")
        End If
    End Sub

    Private Sub CheckTermName(collection As String, item As JsonObject, id As Integer)
        Dim parent = Number(item("parent")?.ToString(), 0)
        If Items(collection).Any(Function(x) CInt(x("id")) <> id AndAlso Number(x("parent")?.ToString(), 0) = parent AndAlso
                                     String.Equals(CStr(x("name")), CStr(item("name")), StringComparison.OrdinalIgnoreCase)) Then
            Throw New ShopError(400, "term_exists", "A term with the name provided already exists with this parent.")
        End If
    End Sub

    ''' <summary>
    ''' The price always copies regular_price here and any sale_price is ignored, whereas in
    ''' WooCommerce a product's price is its sale price while one is set.
    ''' </summary>
    Private Sub SetPrice(item As JsonObject)
        If item("regular_price") IsNot Nothing Then
            item("regular_price") = If(item("regular_price").ToString() = "", "", Money(Amount(item("regular_price"), 0D)))
            item("price") = CStr(item("regular_price"))
        End If
    End Sub

    Private Sub Stamp(item As JsonObject, now As DateTime)
        item("date_modified") = now.ToString("s")
        item("date_modified_gmt") = now.ToUniversalTime().ToString("s")
    End Sub

    Private Sub SetDefault(item As JsonObject, name As String, value As JsonNode)
        If item(name) Is Nothing Then item(name) = value
    End Sub

    Private Function NextId() As Integer
        Dim id = CInt(Data("next_id"))
        Data("next_id") = id + 1
        Return id
    End Function

    Private Function Param(query As Dictionary(Of String, String), name As String) As String
        Dim value As String = Nothing
        Return If(query.TryGetValue(name, value), value, Nothing)
    End Function

    Private Function Number(text As String, fallback As Integer) As Integer
        Dim n As Integer
        Return If(Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, n), n, fallback)
    End Function

    ''' <summary>Ids of an include or exclude list ("3,5,8"; an empty list leaves nothing out).</summary>
    Private Function Ids(text As String) As List(Of Integer)
        If String.IsNullOrWhiteSpace(text) Then Return New List(Of Integer)
        Return text.Split(","c).Select(Function(s) Number(s.Trim(), -1)).Where(Function(n) n >= 0).ToList()
    End Function

    ''' <summary>A price, quantity or total sent as text ("9.50") or as a number.</summary>
    Private Function Amount(node As JsonNode, fallback As Decimal) As Decimal
        Dim value As Decimal
        If node Is Nothing Then Return fallback
        Return If(Decimal.TryParse(node.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, value), value, fallback)
    End Function

    Private Function Money(value As Decimal) As String
        Return value.ToString("0.00", CultureInfo.InvariantCulture)
    End Function

    Private Function Slug(name As String) As String
        Return Text.RegularExpressions.Regex.Replace(name.ToLowerInvariant(), "[^a-z0-9]+", "-").Trim("-"c)
    End Function

End Module
