' Stand-in for a WooCommerce shop: the REST API under /wp-json/wc/v3/ that WooCommerceHelper
' reaches through WooCommerceNET (products, products/categories, products/tags, orders, customers), over plain
' HTTP, with the records kept in one JSON file. Usage:
'   WooCommerceShopStandIn [--listen host:port] [--data file.json] [--key consumer-key] [--secret consumer-secret]
' or the environment variables WOOCOMMERCESHOP_LISTEN, WOOCOMMERCESHOP_DATA, WOOCOMMERCESHOP_KEY and
' WOOCOMMERCESHOP_SECRET. Defaults: 127.0.0.1:8089, /tmp/quavira/woocommerce-shop.json (made empty when
' missing), key ck_quavira and secret cs_quavira. The key and secret come as HTTP Basic authentication or as
' the consumer_key and consumer_secret query values.
Imports System.Net
Imports System.Text.Json.Nodes
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Hosting
Imports Microsoft.AspNetCore.Http
Imports Microsoft.Extensions.Logging

Friend Module Program

    Private Const PREFIX As String = "/wp-json/wc/v3/"
    Private ConsumerKey As String
    Private ConsumerSecret As String

    Function Main(args As String()) As Integer
        Dim listen = If(Environment.GetEnvironmentVariable("WOOCOMMERCESHOP_LISTEN"), "127.0.0.1:8089")
        Dim data = If(Environment.GetEnvironmentVariable("WOOCOMMERCESHOP_DATA"), "/tmp/quavira/woocommerce-shop.json")
        ConsumerKey = If(Environment.GetEnvironmentVariable("WOOCOMMERCESHOP_KEY"), "ck_quavira")
        ConsumerSecret = If(Environment.GetEnvironmentVariable("WOOCOMMERCESHOP_SECRET"), "cs_quavira")
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--listen" : listen = args(i + 1)
                Case "--data" : data = args(i + 1)
                Case "--key" : ConsumerKey = args(i + 1)
                Case "--secret" : ConsumerSecret = args(i + 1)
            End Select
        Next
        Shop.Load(data)

        Dim at = listen.LastIndexOf(":"c)
        Dim address = IPAddress.Parse(listen.Substring(0, at))
        Dim port = Integer.Parse(listen.Substring(at + 1))
        Dim builder = WebApplication.CreateBuilder()
        builder.Logging.SetMinimumLevel(LogLevel.Warning)
        builder.WebHost.ConfigureKestrel(Sub(o) o.Listen(address, port))
        Dim app = builder.Build()
        RunExtensions.Run(app, AddressOf Dispatch)
        System.Console.WriteLine($"{Now:s} WooCommerce shop stand-in listening on http://{listen}{PREFIX}, data in {data}")
        app.Run()
        Return 0
    End Function

    Private Async Function Dispatch(ctx As HttpContext) As Task
        Dim path = ctx.Request.Path.Value
        Dim body As String
        Using reader As New StreamReader(ctx.Request.Body)
            body = Await reader.ReadToEndAsync()
        End Using
        Dim status = 200
        Dim answer As JsonNode
        Try
            If Not path.StartsWith(PREFIX, StringComparison.OrdinalIgnoreCase) Then Throw New ShopError(404, "rest_no_route", "No route was found matching the URL and request method.")
            If Not IsAuthorised(ctx.Request) Then Throw New ShopError(401, "woocommerce_rest_authentication_error", "Invalid consumer key or secret.")
            Dim parts = path.Substring(PREFIX.Length).Trim("/"c).ToLowerInvariant().Split("/"c).ToList()
            Dim id As Integer? = Nothing
            Dim n As Integer
            If parts.Count > 1 AndAlso Integer.TryParse(parts.Last(), n) Then id = n : parts.RemoveAt(parts.Count - 1)
            Dim query = ctx.Request.Query.ToDictionary(Function(q) q.Key.ToLowerInvariant(), Function(q) q.Value.ToString())
            Dim input As JsonObject = Nothing
            If Not String.IsNullOrWhiteSpace(body) Then
                Try
                    input = JsonNode.Parse(body).AsObject()
                Catch ex As Exception
                    Throw New ShopError(400, "rest_invalid_json", "Invalid JSON body passed.")
                End Try
            End If
            Dim result = Shop.Handle(ctx.Request.Method, String.Join("/", parts), id, query, input)
            status = result.Status
            answer = result.Body
            If result.Total.HasValue Then
                ctx.Response.Headers("X-WP-Total") = result.Total.Value.ToString()
                ctx.Response.Headers("X-WP-TotalPages") = result.TotalPages.ToString()
            End If
        Catch ex As ShopError
            status = ex.Status
            answer = New JsonObject From {{"code", ex.Code}, {"message", ex.Message}, {"data", New JsonObject From {{"status", ex.Status}}}}
        Catch ex As Exception
            System.Console.Error.WriteLine($"{Now:s} {ctx.Request.Method} {path}: {ex}")
            status = 500
            answer = New JsonObject From {{"code", "internal_server_error"}, {"message", ex.Message}, {"data", New JsonObject From {{"status", 500}}}}
        End Try
        System.Console.WriteLine($"{Now:s} {ctx.Request.Method} {path}{ctx.Request.QueryString} {status}")
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json; charset=UTF-8"
        Await ctx.Response.WriteAsync(answer.ToJsonString())
    End Function

    ''' <summary>The consumer key and secret, as Basic authentication or as query values.</summary>
    Private Function IsAuthorised(request As HttpRequest) As Boolean
        ' This accepts Basic credentials and the consumer_key and consumer_secret query values
        ' over plain HTTP. A real WooCommerce shop accepts them only over HTTPS and wants OAuth
        ' 1.0a signed requests over plain HTTP.
        Dim header = request.Headers("Authorization").ToString()
        If header.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then
            Try
                Return Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6).Trim())) = $"{ConsumerKey}:{ConsumerSecret}"
            Catch ex As FormatException
                Return False
            End Try
        End If
        Return request.Query("consumer_key").ToString() = ConsumerKey AndAlso request.Query("consumer_secret").ToString() = ConsumerSecret
    End Function

End Module
