Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

' A8: the HTTP jobs against a listener on 127.0.0.1 on a free port that the test starts.
Public Class ApplicationDataHttpTests
    Implements IDisposable

    Private ReadOnly m_Listener As New HttpListener
    Private ReadOnly m_Port As Integer = FreePort()
    Private ReadOnly m_Seen As New List(Of String)

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Private ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & m_Port & "/"
        End Get
    End Property

    Public Sub New()
        m_Listener.Prefixes.Add(Url)
        m_Listener.Start()
        Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    ' Refuses every /token request, as a stand-in for the licence server does, and echoes every other request.
    Private Sub Serve()
        Try
            While m_Listener.IsListening
                Dim ctx = m_Listener.GetContext()
                Dim body = New IO.StreamReader(ctx.Request.InputStream).ReadToEnd()
                SyncLock m_Seen
                    m_Seen.Add(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " " & ctx.Request.ContentType & " " & body)
                End SyncLock
                Dim answer As String
                If ctx.Request.Url.AbsolutePath = "/token" Then
                    ctx.Response.StatusCode = 400
                    answer = "{""error"":""invalid_client""}"
                Else
                    answer = "echo " & ctx.Request.HttpMethod & " " & body
                End If
                Dim bytes = Encoding.UTF8.GetBytes(answer)
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
            End While
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Close()
    End Sub

    <Fact>
    Public Sub A8_GetPostAndDownload()
        Dim http = New clsApplicationData(False).InternetExplorer
        Assert.Equal("echo GET ", http.GetWebpage(Url & "page"))
        Assert.Equal("echo POST a=1&b=2", http.PostData(Url & "form", "a=1&b=2"))
        Assert.Equal("echo POST {""x"":""é""}", http.PostDataJSON(Url & "json", "{""x"":""é""}", "code", "print"))
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Assert.True(http.DownloadFileWithNoFeedback(Url & "file", file))
        Assert.Equal("echo GET ", IO.File.ReadAllText(file))
        IO.File.Delete(file)
        SyncLock m_Seen
            Assert.Contains("POST /json application/json; charset=utf-8 {""x"":""é""}", m_Seen)
        End SyncLock
    End Sub

    <Fact>
    Public Sub A8_TokenRequest_RefusalAndNoServer()
        Dim refused = New clsOAuth2Client(New Uri(Url & "token"), "id", "secret").RequestClientCredentials()
        Assert.True(refused.IsError)
        Assert.Equal(HttpStatusCode.BadRequest, refused.HttpErrorStatusCode)
        Assert.Contains("invalid_client", refused.Raw)

        Dim nobody = New clsOAuth2Client(New Uri("http://127.0.0.1:" & FreePort() & "/token"), "id", "secret").RequestClientCredentials()
        Assert.True(nobody.IsError)
    End Sub
End Class
