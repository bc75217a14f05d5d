' Wraps outgoing HTTP work for the enclosing application data object: file downloads, page
' fetches, form and JSON posts, and token requests. Each request method calls SetProxyDetails on
' every attempt. That call clears the cached proxy fields, reloads them from the parent's proxy
' settings and rebuilds m_ProxyServer. A request is first tried with that proxy when it is
' enabled. On any exception the request is tried once more with the proxy set to Nothing, which in
' .NET means a direct connection, and a second failure ends the call with a failure value.
Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Text

Partial Public Class clsApplicationData
    Public Class clsDownloadThroughHTTP

#Region "Private attributes"

        ''' <summary>
        ''' Parent object whose TaltetraSettings.ProxySettings SetProxyDetails reads; if it is
        ''' Nothing, the read throws inside SetProxyDetails and every proxy field stays cleared.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData = Nothing
#End Region

#Region "Public events"
        Public Event DownloadProgress(ByVal pCurrentPosition As Integer, ByVal pContentLength As Integer)
#End Region


#Region "Public Attributes"
        Private m_ProxyAddress As String = ""
        Private m_ProxyPort As Integer = 0
        Private m_ProxyEnabled As Boolean = False
        ''' <summary>
        ''' Rebuilt by SetProxyDetails before each attempt; it is Nothing when the proxy is disabled
        ''' or when building the WebProxy throws.
        ''' </summary>
        Private m_ProxyServer As WebProxy = Nothing
        Private m_ProxyUsername As String = ""
        Private m_ProxyPassword As String = ""
        Private m_ProxyDomain As String = ""
#End Region

#Region "Public properties"
        ''' <summary>
        ''' These read-only properties show the values loaded by the latest SetProxyDetails call.
        ''' Before any request they hold the field initialisers (empty strings, port 0, disabled),
        ''' and a failed settings read resets them to those values.
        ''' </summary>
        Public ReadOnly Property ProxyAddress As String
            Get
                Return m_ProxyAddress
            End Get
        End Property

        Public ReadOnly Property ProxyPort As Integer
            Get
                Return m_ProxyPort
            End Get
        End Property

        Public ReadOnly Property ProxyUsername As String
            Get
                Return m_ProxyUsername
            End Get
        End Property

        Public ReadOnly Property ProxyPassword As String
            Get
                Return m_ProxyPassword
            End Get
        End Property

        Public ReadOnly Property ProxyDomain As String
            Get
                Return m_ProxyDomain
            End Get
        End Property

        Public ReadOnly Property ProxyEnabled As Boolean
            Get
                Return m_ProxyEnabled
            End Get
        End Property
#End Region

#Region "Public methods"
        ''' <summary>
        ''' Downloads a file to the specified location with no user feedback
        ''' </summary>
        Public Function DownloadFileWithNoFeedback(ByVal pURL As String, ByVal pFileName As String) As Boolean
            ' False on the first pass; it is set after the first exception so the loop makes
            ' exactly one more attempt, without a proxy.
            Dim l_ProxyDetailsIgnored As Boolean = False
            Do
                Try
                    Dim l_WebClient As New Net.WebClient
                    SetProxyDetails()
                    ' When no proxy is configured, the client keeps its own default proxy, so only
                    ' the retry forces a direct connection.
                    If m_ProxyServer IsNot Nothing AndAlso m_ProxyEnabled = True Then
                        l_WebClient.Proxy = m_ProxyServer
                    End If
                    ' Placed after the configured proxy so that on the retry it overrides whatever
                    ' SetProxyDetails has just rebuilt.
                    If l_ProxyDetailsIgnored Then
                        l_WebClient.Proxy = Nothing
                    End If
                    ' Any failure, including a bad URL or a path that cannot be written, leads to
                    ' the same proxy-less retry.
                    l_WebClient.DownloadFile(pURL, pFileName)
                    Return True
                Catch eFileNotFound As Exception
                    If Not l_ProxyDetailsIgnored Then
                        l_ProxyDetailsIgnored = True
                    Else
                        ' Second failure: False is the only signal, because the exception is not
                        ' passed on.
                        Return False
                    End If
                End Try
            Loop
        End Function

        ''' <summary>
        ''' Returns the page body, or an empty string when both the proxied and the direct attempt
        ''' fail, so an empty page and a failure look the same to the caller.
        ''' </summary>
        Public Function GetWebpage(ByVal pURL As String) As String
            Dim l_ProxyDetailsIgnored As Boolean = False
            Try
                Do
                    Dim l_WebClient As New Net.WebClient
                    SetProxyDetails()
                    If m_ProxyServer IsNot Nothing AndAlso m_ProxyEnabled = True Then
                        l_WebClient.Proxy = m_ProxyServer
                    End If
                    If l_ProxyDetailsIgnored Then
                        l_WebClient.Proxy = Nothing
                    End If
                    Try
                        Return l_WebClient.DownloadString(pURL)
                    Catch eFileNotFound As Exception
                        If Not l_ProxyDetailsIgnored Then
                            l_ProxyDetailsIgnored = True
                        Else
                            Return ""
                        End If
                    End Try
                Loop
            Catch exGeneral As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Sends pData as a form-encoded POST and returns the response body. After a failed proxied
        ''' attempt and a failed direct attempt, it returns the exception's ToString text in place
        ''' of a body.
        ''' </summary>
        Public Function PostData(ByVal pURL As String, ByVal pData As String) As String
            Dim l_ProxyDetailsIgnored As Boolean = False
            Do
                Try
                    'Avoid broken support for 100-continue expectation
                    ServicePointManager.Expect100Continue = False
                    Dim l_WebRequest As System.Net.WebRequest = WebRequest.Create(pURL)
                    SetProxyDetails()
                    If m_ProxyServer IsNot Nothing AndAlso m_ProxyEnabled = True Then
                        l_WebRequest.Proxy = m_ProxyServer
                    End If
                    If l_ProxyDetailsIgnored Then
                        l_WebRequest.Proxy = Nothing
                    End If
                    l_WebRequest.Method = "POST"
                    l_WebRequest.ContentType = "application/x-www-form-urlencoded"
                    ' The cast needs an http or https URL; for other schemes WebRequest.Create
                    ' returns another request type, and the cast throws into the retry path.
                    CType(l_WebRequest, HttpWebRequest).UserAgent = ".NET Application"
                    ' pData should already be URL-encoded, since ASCII encoding turns any
                    ' non-ASCII character into '?'.
                    Dim l_PostData As Byte() = Encoding.ASCII.GetBytes(pData)
                    l_WebRequest.ContentLength = l_PostData.Length
                    l_WebRequest.Timeout = 30000 ''30 second timeout
                    Dim l_PostStream As Stream = l_WebRequest.GetRequestStream()
                    l_PostStream.Write(l_PostData, 0, l_PostData.Length)
                    l_PostStream.Close()

                    ' GetResponse throws a WebException for error status codes, and that also goes
                    ' to the proxy-less retry.
                    Dim l_WebResponse As WebResponse = l_WebRequest.GetResponse()
                    Dim l_ResponseString As String = ""
                    Using l_StreamReader As New StreamReader(l_WebResponse.GetResponseStream)
                        l_ResponseString = l_StreamReader.ReadToEnd()
                        l_StreamReader.Close()
                    End Using
                    l_WebResponse.Close()
                    Return l_ResponseString
                Catch eException As Exception
                    If Not l_ProxyDetailsIgnored Then
                        l_ProxyDetailsIgnored = True
                    Else
                        ' Second failure returns the full exception text, including its stack
                        ' trace, as the result string.
                        Return eException.ToString
                    End If
                End Try
            Loop
        End Function

        ''' <summary>
        ''' Builds an OAuth2 client for a fixed token endpoint from the activation code and
        ''' fingerprint, and returns its client-credentials response; this method itself applies no
        ''' proxy settings and has no retry.
        ''' </summary>
        Public Function GetToken(ActivationCode As String, FingerPrint As String) As TokenResponse
            Dim client As New clsOAuth2Client(New Uri("https://licencing.example/OAuth/Token"), ActivationCode, FingerPrint)
            Return client.RequestClientCredentials()

        End Function

        ''' <summary>
        ''' Same proxy-then-direct flow as PostData, but the body is UTF-8 JSON.
        ''' </summary>
        Public Function PostDataJSON(ByVal pURL As String, ByVal pData As String, ActivationCode As String, FingerPrint As String) As String
            Dim l_ProxyDetailsIgnored As Boolean = False
            Do
                Try
                    'Avoid broken support for 100-continue expectation
                    ServicePointManager.Expect100Continue = False
                    Dim l_WebRequest As System.Net.WebRequest = WebRequest.Create(pURL)
                    SetProxyDetails()
                    If m_ProxyServer IsNot Nothing AndAlso m_ProxyEnabled = True Then
                        l_WebRequest.Proxy = m_ProxyServer
                    End If
                    If l_ProxyDetailsIgnored Then
                        l_WebRequest.Proxy = Nothing
                    End If
                    l_WebRequest.Method = "POST"
                    l_WebRequest.ContentType = "application/json; charset=utf-8"
                    CType(l_WebRequest, HttpWebRequest).UserAgent = ".NET Application"
                    ' UTF-8 may use several bytes per character, so ContentLength must come from
                    ' the byte array: "é" is one character but two bytes.
                    Dim l_PostData As Byte() = Encoding.UTF8.GetBytes(pData)
                    l_WebRequest.ContentLength = l_PostData.Length
                    l_WebRequest.Timeout = 30000 ''30 second timeout
                    Dim l_PostStream As Stream = l_WebRequest.GetRequestStream()
                    l_PostStream.Write(l_PostData, 0, l_PostData.Length)
                    l_PostStream.Close()

                    Dim l_WebResponse As WebResponse = l_WebRequest.GetResponse()
                    Dim l_ResponseString As String = ""
                    Using l_StreamReader As New StreamReader(l_WebResponse.GetResponseStream)
                        l_ResponseString = l_StreamReader.ReadToEnd()
                        l_StreamReader.Close()
                    End Using
                    l_WebResponse.Close()
                    Return l_ResponseString
                Catch eException As Exception
                    If Not l_ProxyDetailsIgnored Then
                        l_ProxyDetailsIgnored = True
                    Else
                        Return eException.ToString
                    End If
                End Try
            Loop
        End Function

#End Region

#Region "Private methods"


        ''' <summary>
        ''' Called before every attempt, so changes to the stored proxy settings take effect without
        ''' creating a new object.
        ''' </summary>
        Private Sub SetProxyDetails()

            Try
                'Attempt to set the proxy details from the settings first
                ClearProxyServerDetails()
                With m_ReferenceToApplicationData.TaltetraSettings.ProxySettings
                    ' If this conversion or any later read throws, the Catch clears all fields
                    ' again, so a half-loaded setting never reaches the proxy.
                    m_ProxyEnabled = CBool(.ProxyEnabled)
                    m_ProxyAddress = .ProxyAddress
                    m_ProxyPort = .ProxyPort
                    m_ProxyUsername = .ProxyUsername
                    m_ProxyPassword = .ProxyPassword
                    m_ProxyDomain = .ProxyDomain
                End With
            Catch eGeneric As Exception
                ClearProxyServerDetails()
            End Try

            'Create the proxy server to use
            Try
                If m_ProxyServer IsNot Nothing Then
                    m_ProxyServer = Nothing
                End If
                ' A WebProxy is built only when enabled. If its constructor throws, m_ProxyServer
                ' stays Nothing and the first attempt uses the client's default proxy.
                If m_ProxyEnabled Then
                    m_ProxyServer = New WebProxy(m_ProxyAddress, m_ProxyPort)
                    ' Credentials are attached only when a username is set; the password and
                    ' domain may be empty.
                    If m_ProxyUsername <> "" Then
                        m_ProxyServer.Credentials = New NetworkCredential(m_ProxyUsername, m_ProxyPassword, m_ProxyDomain)
                    End If
                End If
            Catch eGeneric As Exception
                m_ProxyServer = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Resets every cached proxy field, m_ProxyServer included; the Boolean result is always
        ''' True.
        ''' </summary>
        Private Function ClearProxyServerDetails() As Boolean
            m_ProxyAddress = ""
            m_ProxyPort = 0
            m_ProxyUsername = ""
            m_ProxyPassword = ""
            m_ProxyDomain = ""
            m_ProxyEnabled = False
            m_ProxyServer = Nothing
            Return True
        End Function

        ''' <summary>
        ''' Overload that takes an existing request: encodes data as ASCII, sets ContentLength from
        ''' the byte count and writes the body. Any exception is caught and not rethrown.
        ''' </summary>
        Private Sub PostData(ByVal webRequest As System.Net.WebRequest, ByVal data As String)
            Try
                Dim postData As Byte() = Encoding.ASCII.GetBytes(data)
                webRequest.ContentLength = postData.Length
                Dim postStream As Stream = webRequest.GetRequestStream()
                postStream.Write(postData, 0, postData.Length)
                postStream.Close()
            Catch eGeneric As Exception

            End Try
        End Sub

#End Region

#Region "Constructors && destructors"
        ''' <summary>
        ''' Stores the parent reference that every later proxy settings read goes through.
        ''' </summary>
        Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
            m_ReferenceToApplicationData = pReferenceToApplicationData
        End Sub

#End Region


    End Class
End Class
