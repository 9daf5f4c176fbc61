' Stand-in for the WooCommerceNET package (WooCommerceNET.WooCommerce.v3), which no registry serves here. It holds
' only the record types, fields and calls (GetAll, Get, Add, Update, Delete) that WooCommerceHelper uses, each
' call one request to the shop's REST API through RestAPI.
Imports System.Globalization
Imports System.Net.Http
Imports Newtonsoft.Json

Namespace WooCommerceNET.WooCommerce.v3

    ''' <summary>The shop's records, one endpoint each.</summary>
    Public Class WCObject
        ''' <summary>
        ''' Only tags, categories, products, orders and customers can be reached here, whereas the
        ''' package's WCObject also offers other endpoints, such as coupons.
        ''' </summary>
        Public ReadOnly Property Tag As WCItem(Of ProductTag)
        Public ReadOnly Property Category As WCItem(Of ProductCategory)
        Public ReadOnly Property Product As WCItem(Of Product)
        Public ReadOnly Property Order As WCItem(Of Order)
        Public ReadOnly Property Customer As WCItem(Of Customer)

        Public Sub New(api As RestAPI)
            Tag = New WCItem(Of ProductTag)(api, "products/tags")
            Category = New WCItem(Of ProductCategory)(api, "products/categories")
            Product = New WCItem(Of Product)(api, "products")
            Order = New WCItem(Of Order)(api, "orders")
            Customer = New WCItem(Of Customer)(api, "customers")
        End Sub
    End Class

    ''' <summary>List, read, add, change and delete the records of one endpoint.</summary>
    Public Class WCItem(Of T)
        Private ReadOnly _api As RestAPI
        Private ReadOnly _endpoint As String

        Friend Sub New(api As RestAPI, endpoint As String)
            _api = api
            _endpoint = endpoint
        End Sub

        Public Function GetAll(Optional parms As Dictionary(Of String, String) = Nothing) As Task(Of List(Of T))
            Return _api.SendAsync(Of List(Of T))(HttpMethod.Get, _endpoint, Nothing, parms)
        End Function

        Public Function [Get](id As Integer) As Task(Of T)
            Return _api.SendAsync(Of T)(HttpMethod.Get, $"{_endpoint}/{id}")
        End Function

        Public Function Add(item As T) As Task(Of T)
            Return _api.SendAsync(Of T)(HttpMethod.Post, _endpoint, item)
        End Function

        Public Function Update(id As Integer, item As T) As Task(Of T)
            Return _api.SendAsync(Of T)(HttpMethod.Put, $"{_endpoint}/{id}", item)
        End Function

        Public Function Delete(id As Integer, Optional force As Boolean = False) As Task(Of T)
            Return _api.SendAsync(Of T)(HttpMethod.Delete, $"{_endpoint}/{id}", Nothing, New Dictionary(Of String, String) From {{"force", If(force, "true", "false")}})
        End Function
    End Class

    ''' <summary>The REST API carries prices and totals as text ("9.50"); read either text or a number.</summary>
    Public Class DecimalTextConverter
        Inherits JsonConverter

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return objectType Is GetType(Decimal?) OrElse objectType Is GetType(Decimal)
        End Function

        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            If reader.TokenType = JsonToken.Null Then Return Nothing
            Dim text As String = Convert.ToString(reader.Value, CultureInfo.InvariantCulture)
            If String.IsNullOrWhiteSpace(text) Then Return Nothing
            Return Decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            writer.WriteValue(CDec(value).ToString(CultureInfo.InvariantCulture))
        End Sub
    End Class

    Public Class ProductTag
        Public Property id As Integer?
        Public Property name As String
    End Class

    Public Class ProductCategory
        Public Property id As Integer?
        Public Property name As String
        Public Property parent As Integer?
    End Class

    Public Class ProductAttributeLine
        Public Property name As String
        Public Property options As List(Of String)
        Public Property visible As Boolean?
    End Class

    Public Class ProductCategoryLine
        Public Property id As Integer?
    End Class

    Public Class ProductTagLine
        Public Property id As Integer?
    End Class

    Public Class Product
        Public Property id As Integer?
        Public Property sku As String
        Public Property name As String
        Public Property type As String
        Public Property status As String
        Public Property description As String
        Public Property short_description As String
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property regular_price As Decimal?
        Public Property tax_status As String
        Public Property manage_stock As Boolean?
        Public Property stock_quantity As Integer?
        Public Property categories As List(Of ProductCategoryLine)
        Public Property tags As List(Of ProductTagLine)
        Public Property attributes As List(Of ProductAttributeLine)
    End Class

    Public Class BillingAddress
        Public Property first_name As String
        Public Property last_name As String
        Public Property company As String
        Public Property address_1 As String
        Public Property address_2 As String
        Public Property city As String
        Public Property state As String
        Public Property postcode As String
        Public Property country As String
        Public Property email As String
        Public Property phone As String
    End Class

    Public Class ShippingAddress
        Public Property first_name As String
        Public Property last_name As String
        Public Property company As String
        Public Property address_1 As String
        Public Property address_2 As String
        Public Property city As String
        Public Property state As String
        Public Property postcode As String
        Public Property country As String
    End Class

    Public Class OrderLineItem
        Public Property id As Integer?
        Public Property name As String
        Public Property product_id As Integer?
        Public Property sku As String
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property quantity As Decimal?
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property total As Decimal?
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property total_tax As Decimal?
    End Class

    Public Class Order
        Public Property id As Integer?
        Public Property number As String
        Public Property status As String
        Public Property date_created As DateTime?
        Public Property date_paid As DateTime?
        Public Property customer_id As Integer?
        Public Property customer_note As String
        Public Property transaction_id As String
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property shipping_total As Decimal?
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property shipping_tax As Decimal?
        <JsonConverter(GetType(DecimalTextConverter))>
        Public Property total As Decimal?
        Public Property billing As BillingAddress
        Public Property shipping As ShippingAddress
        Public Property line_items As List(Of OrderLineItem)
    End Class

    Public Class Customer
        Public Property id As Integer?
        Public Property email As String
        Public Property first_name As String
        Public Property last_name As String
    End Class

End Namespace
