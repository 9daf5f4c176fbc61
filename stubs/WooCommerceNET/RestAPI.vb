' Stand-in for the WooCommerceNET package (WooCommerceNET.RestAPI), which no registry serves here. It holds only
' what WooCommerceHelper calls: a REST client for a shop's "wp-json/wc/v3/" address that sends and reads JSON
' with Newtonsoft.Json, signing each request with the shop's consumer key and secret.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json

Namespace WooCommerceNET

    Public Class RestAPI

        Private Shared ReadOnly _client As New HttpClient()

        Private ReadOnly _url As String
        Private ReadOnly _key As String
        Private ReadOnly _secret As String
        Private ReadOnly _authorizedHeader As Boolean
        Private ReadOnly _jsonSerializeFilter As Func(Of String, String)
        Private ReadOnly _jsonDeserializeFilter As Func(Of String, String)

        Friend Shared ReadOnly JsonSettings As New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore}

        ''' <summary>When set, every request and its answer are written to the trace listeners.</summary>
        Public Property Debug As Boolean

        ''' <summary>
        ''' url: the shop's REST base, e.g. "https://shop.example/wp-json/wc/v3/". With authorizedHeader the key
        ''' and secret go in a Basic Authorization header, otherwise as consumer_key/consumer_secret in the query.
        ''' </summary>
        Public Sub New(url As String, key As String, secret As String, Optional authorizedHeader As Boolean = True,
                       Optional jsonSerializeFilter As Func(Of String, String) = Nothing,
                       Optional jsonDeserializeFilter As Func(Of String, String) = Nothing)
            _url = If(url.EndsWith("/"), url, url & "/")
            _key = key
            _secret = secret
            _authorizedHeader = authorizedHeader
            _jsonSerializeFilter = jsonSerializeFilter
            _jsonDeserializeFilter = jsonDeserializeFilter
        End Sub

        ''' <summary>Sends one request to endpoint (relative to the base) and returns the object the answer holds.</summary>
        Friend Async Function SendAsync(Of T)(method As HttpMethod, endpoint As String, Optional body As Object = Nothing, Optional parms As Dictionary(Of String, String) = Nothing) As Task(Of T)
            Dim query As New List(Of String)
            If parms IsNot Nothing Then
                For Each p In parms
                    If p.Value IsNot Nothing Then query.Add($"{Uri.EscapeDataString(p.Key)}={Uri.EscapeDataString(p.Value)}")
                Next
            End If
            If Not _authorizedHeader Then
                query.Add($"consumer_key={Uri.EscapeDataString(_key)}")
                query.Add($"consumer_secret={Uri.EscapeDataString(_secret)}")
            End If
            Dim address As String = _url & endpoint & If(query.Count > 0, "?" & String.Join("&", query), "")

            Using request As New HttpRequestMessage(method, address)
                If _authorizedHeader Then
                    request.Headers.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes($"{_key}:{_secret}")))
                End If
                If body IsNot Nothing Then
                    Dim json As String = JsonConvert.SerializeObject(body, JsonSettings)
                    If _jsonSerializeFilter IsNot Nothing Then json = _jsonSerializeFilter(json)
                    request.Content = New StringContent(json, Encoding.UTF8, "application/json")
                End If
                If Debug Then Trace.WriteLine($"WooCommerceNET {method} {address}")

                Using response As HttpResponseMessage = Await _client.SendAsync(request).ConfigureAwait(False)
                    Dim text As String = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                    If Debug Then Trace.WriteLine($"WooCommerceNET {CInt(response.StatusCode)} {text}")
                    If Not response.IsSuccessStatusCode Then
                        Throw New Exception($"{CInt(response.StatusCode)} {response.ReasonPhrase}: {text}")
                    End If
                    If _jsonDeserializeFilter IsNot Nothing Then text = _jsonDeserializeFilter(text)
                    Return JsonConvert.DeserializeObject(Of T)(text, JsonSettings)
                End Using
            End Using
        End Function

    End Class

End Namespace
