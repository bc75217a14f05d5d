Option Explicit On
Option Strict On
Imports System.Text
Imports System.Net
Imports System
Imports System.IO
Public Class FormUrlEncodedContent
    ''' <summary>
    ''' Get the byte array of HttpContent's content property. 
    ''' </summary>
    ''' <param>Dictionary of name-value pairs.</param>
    ''' <returns>Byte array of name-value pairs in URL-encoded format.</returns>
    Public Shared Function GetContentByteArray(ByRef nameValueCollection As Dictionary(Of String, String)) As Byte()
        'Validate arguments.
        If nameValueCollection Is Nothing Then
            Throw New ArgumentNullException("nameValueCollection")
        End If

        'Construct the form data.
        Dim formData As New StringBuilder()
        ' Pairs are joined in dictionary order, for example
        ' "grant_type=client_credentials&scope=a+b".
        For Each pair In nameValueCollection
            If formData.Length > 0 Then
                formData.Append("&")
            End If

            formData.Append(Encode(pair.Key))
            formData.Append("=")
            formData.Append(Encode(pair.Value))
        Next

        'Return formData byte array.
        Return System.Text.Encoding.GetEncoding(28591).GetBytes(formData.ToString())
    End Function

    ''' <summary>
    ''' URL-encode a form data string per W3C recommendations for 'application/x-www-form-urlencoded'.
    ''' </summary>
    ''' <param name="data">Data to be encoded.</param>
    ''' <returns>Encoded data.</returns>
    ''' <see cref="http://www.w3.org/TR/html4/interact/forms.html#h-17.13.4"/>
    Public Shared Function Encode(ByVal data As String) As String
        ' Null and empty both encode to an empty string, so such a pair is sent as "name=".
        If (String.IsNullOrEmpty(data)) Then
            Return String.Empty
        End If

        'Escape the data string.
        Return System.Uri.EscapeDataString(data) _
        .Replace("%20", "+")
    End Function
End Class


Public Class clsOAuth2Client

    Private request As WebRequest
    Private clientID As String
    Private clientSecret As String

    Public Sub New(uri As Uri)
        request = WebRequest.Create(uri)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
    End Sub

    Public Sub New(uri As Uri, clientId As String, clientSecret As String)
        Me.New(uri)

        clientID = clientId
        Me.clientSecret = clientSecret

        ' Credentials travel in the Basic Authorization header, not in the form body.
        request.Headers.Add("Authorization", BuildBasicAuthString(clientId, clientSecret))
    End Sub

    Private Function BuildBasicAuthString(username As String, password As String) As String
        Dim token As String = String.Concat(username, ":", password)
        ' For example, "id" and "secret" become "id:secret", giving "Basic aWQ6c2VjcmV0".
        Dim token64 As String = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(token))
        Return String.Concat("Basic ", token64)
    End Function

    Public Function RequestClientCredentials() As TokenResponse
        Return RequestClientCredentials(scope:=Nothing, proxyServer:=Nothing)
    End Function

    Public Function RequestClientCredentials(scope As String, Optional proxyServer As WebProxy = Nothing) As TokenResponse
        Dim NameValueCollection As Dictionary(Of String, String) = New Dictionary(Of String, String)
        NameValueCollection.Add("grant_type", "client_credentials")

        ' Scope is sent only when it is non-empty.
        If Not String.IsNullOrEmpty(scope) Then : NameValueCollection.Add("scope", scope) : End If

        ' The proxy has to be set before the request stream is opened below.
        If proxyServer IsNot Nothing Then : request.Proxy = proxyServer : End If

        Try
            ' Request the token
            Using requestStream = request.GetRequestStream()
                ' The form body is fully written and its stream closed before GetResponse is called.
                Dim encodedBytes = FormUrlEncodedContent.GetContentByteArray(NameValueCollection)
                requestStream.Write(encodedBytes, 0, encodedBytes.Length)
            End Using

            Dim response = DirectCast(request.GetResponse(), HttpWebResponse)

            Dim responseText As String
            Using responseStream = response.GetResponseStream()
                Using reader = New StreamReader(responseStream)
                    responseText = reader.ReadToEnd()
                End Using
            End Using

            Return New TokenResponse(responseText)
        Catch ex As WebException
            ' An error status from the server arrives as a WebException, so its status and body
            ' are returned rather than thrown.
            ' With no answer at all (no connection, no such host) the failure text is returned.
            If ex.Response Is Nothing Then Return New TokenResponse(CType(0, HttpStatusCode), ex.Message)
            Using response = ex.Response
                Dim httpResponse = DirectCast(response, HttpWebResponse)

                Using data = response.GetResponseStream()
                    Using reader = New StreamReader(data)
                        Dim text = reader.ReadToEnd()
                        Return New TokenResponse(httpResponse.StatusCode, text)
                    End Using
                End Using
            End Using
        End Try

    End Function

End Class

''' <summary>
''' The token server's reply to RequestClientCredentials: the JSON body of a success, or the
''' HTTP status and body of a failure.
''' </summary>
Public Class TokenResponse
    Public ReadOnly Property Raw As String
    Public ReadOnly Property HttpErrorStatusCode As HttpStatusCode
    Public ReadOnly Property IsError As Boolean
    Public ReadOnly Property AccessToken As String
    Public ReadOnly Property TokenType As String
    Public ReadOnly Property ExpiresIn As Integer
    Public ReadOnly Property [Error] As String

    Public Sub New(raw As String)
        Me.Raw = raw
        Try
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(raw)
            AccessToken = CStr(json("access_token"))
            TokenType = CStr(json("token_type"))
            ExpiresIn = If(json("expires_in") Is Nothing, 0, CInt(json("expires_in")))
            [Error] = CStr(json("error"))
        Catch ex As Newtonsoft.Json.JsonException
            [Error] = ex.Message
        End Try
        IsError = Not String.IsNullOrEmpty([Error])
    End Sub

    Public Sub New(statusCode As HttpStatusCode, reason As String)
        Raw = reason
        HttpErrorStatusCode = statusCode
        IsError = True
        [Error] = reason
    End Sub
End Class
