Imports System.IO
Imports System.Runtime.InteropServices

Public Class clsNamedPipes

#Region "Variables"
#Region "Contants"
    Public Const BUFFER_SIZE As Integer = 256 * 1024         ' 262144 bytes
    Public Const DUPLEX As UInteger = (&H2 Or &H1)
    Public Const FILE_FLAG_OVERLAPPED As UInteger = &H40000000
    Public Const GENERIC_READ As UInteger = (&H80000000UI)
    Public Const GENERIC_WRITE As UInteger = (&H40000000)
    Public Const OPEN_EXISTING As UInteger = 3
    Public Const PIPE_WAIT As UInteger = &H0
#End Region

#Region "Private Variables"
    Private m_WindowsVersion As Integer = System.Environment.OSVersion.Version.Major
    Private m_pipeName As String
    Private listenThreads() As Threading.Thread
    Private m_running As Boolean
    Private m_pipeClients As List(Of PipeClient)
    Private m_StopPipe As Boolean = False
    Private WithEvents m_TmrCheckIfClientStreamIsStuck As Timers.Timer
    Private m_ParsePipeLockObject As New Object
    Private m_PipeInstancesToCreate As Integer = 0
    Private m_AlreadyStartingPipe As Boolean = False
    Private m_SendMessageToServerLockObject As New Object
    Private WithEvents m_TMRCloseStreamIfStuck As Timers.Timer

    Private m_SendMessageToServerStream As IO.Stream
    Private m_SendMessageToServerHandle As Microsoft.Win32.SafeHandles.SafeFileHandle
    Private m_SendMessageToServerHandleReply As String = ""
#End Region

#Region "Structures"
    ' used to define the security attributes of the pipe.
    ' in this case - we want non-null DACL to allow RW access to everyone
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SECURITY_ATTRIBUTES
        Public nLength As UInt32
        Public lpSecurityDescriptor As IntPtr ' Needs to point to a SECURITY_DESCRIPTOR struct
        Public bInheritHandle As Int32 'Needs to be Int32 not bool (4 bytes, not 1 byte)
    End Structure

    Private Structure TimedLock
        Implements IDisposable
        Private target As Object

        Public Shared Function Lock(ByVal p_LockObject As Object) As TimedLock
            Return Lock(p_LockObject, 10)
        End Function

        Public Shared Function Lock(ByVal p_LockObject As Object, ByVal p_TimeoutInSeconds As Double) As TimedLock
            Dim returnVal As TimedLock

            If (p_LockObject Is Nothing) Then
            Else
                returnVal = New TimedLock(p_LockObject)

                If Threading.Monitor.TryEnter(p_LockObject, TimeSpan.FromSeconds(p_TimeoutInSeconds)) = False Then
                    Throw New LockTimeoutException
                End If

                Return returnVal
            End If
        End Function

        Private Sub New(ByVal o As Object)
            Try
                target = o
            Catch ex As Exception
            End Try

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If target IsNot Nothing Then
                    Threading.Monitor.Exit(target)
                End If

                GC.SuppressFinalize(Me)
            Catch ex As Exception

            End Try
        End Sub

    End Structure

    Private Class LockTimeoutException
        Inherits Exception

        Public Sub New()
            MyBase.New("Timeout waiting for lock")
        End Sub

    End Class
#End Region
#End Region

#Region "Events"
    Public Delegate Sub ErrorOccuredHandler(ByVal strException As String)
    Public Delegate Sub PipeStoppedListeningHandler(ByVal bPipeStoppedByApplicationExit As Boolean)

    Public Event ErrorOccured As ErrorOccuredHandler
    Public Event PipeStoppedListening As PipeStoppedListeningHandler
#End Region

#Region "Constructors / Deconstructors"
    Public Sub New(ByRef pRefTaltetraServerObject As Object, ByVal pPipeInstancesToCreate As Integer)
        'The m_TMRCloseStreamIfStuck is to check if a client ever hangs and does not
        'close the Stream after sending a message over to the Server or Clients.
        m_PipeInstancesToCreate = pPipeInstancesToCreate

        If pPipeInstancesToCreate > 0 Then
            m_PipeInstancesToCreate -= 1
        End If

        ReDim listenThreads(m_PipeInstancesToCreate)        ''If Only 1, the we have just the one PipeInstance
        m_pipeClients = New List(Of PipeClient)
        m_TMRCloseStreamIfStuck = New Timers.Timer(10000)
        m_TmrCheckIfClientStreamIsStuck = New Timers.Timer(5000)
    End Sub
#End Region

#Region "NamedPipe API Abstractions"
    <DllImport("advapi32.dll", EntryPoint:="ConvertStringSecurityDescriptorToSecurityDescriptor", SetLastError:=True)>
    Public Shared Function ConvertStringSecurityDescriptorToSecurityDescriptor(ByVal StringSecurityDescriptor As String, ByVal StringSDRevision As UInteger, ByRef SecurityDescriptor As IntPtr, ByRef SecurityDescriptorSize As UInteger) As Integer
    End Function

    <DllImport("advapi32.dll", EntryPoint:="InitializeSecurityDescriptor", SetLastError:=True)>
    Public Shared Function InitializeSecurityDescriptor(ByVal pSecurityDescriptor As IntPtr, ByVal dwRevision As Integer) As Integer
    End Function

    <DllImport("advapi32.dll", EntryPoint:="SetSecurityDescriptorDacl", SetLastError:=True)>
    Public Shared Function SetSecurityDescriptorDacl(ByVal pSecurityDescriptor As IntPtr, ByVal bDaclPresent As Boolean, ByVal pDacl As Integer, ByVal bDaclDefaulted As Boolean) As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GlobalAlloc", SetLastError:=True)>
    Friend Shared Function GlobalAlloc(ByVal flags As Integer, ByVal size As Integer) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GlobalFree", SetLastError:=True)>
    Friend Shared Function GlobalFree(ByVal hMem As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="CreateNamedPipe", SetLastError:=True)>
    Public Shared Function CreateNamedPipe(ByVal pipeName As String, ByVal dwOpenMode As UInteger, ByVal dwPipeMode As UInteger, ByVal nMaxInstances As UInteger, ByVal nOutBufferSize As UInteger, ByVal nInBufferSize As UInteger, ByVal nDefaultTimeOut As UInteger, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES) As Microsoft.Win32.SafeHandles.SafeFileHandle
    End Function

    <DllImport("kernel32.dll", EntryPoint:="ConnectNamedPipe", SetLastError:=True)>
    Public Shared Function ConnectNamedPipe(ByVal hNamedPipe As Microsoft.Win32.SafeHandles.SafeFileHandle, ByVal lpOverlapped As IntPtr) As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="CreateFile", SetLastError:=True)>
    Public Shared Function CreateFile(ByVal pipeName As String, ByVal dwDesiredAccess As UInteger, ByVal dwShareMode As UInteger, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As UInteger, ByVal dwFlagsAndAttributes As UInteger, ByVal hTemplate As IntPtr) As Microsoft.Win32.SafeHandles.SafeFileHandle
    End Function

#Region "Pipe Instance Structure"
    Public Class PipeClient
        Public sessionID As Integer = -1
        Public handle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing
        Public stream As Stream = Nothing
        Public connectionTime As Integer = Environment.TickCount
    End Class

#End Region
#End Region

#Region "Server Functions"
#Region "Utility Functions"
    Private Function ParsePipeCommand(ByVal pPipeData As String) As String
        Select Case pPipeData
            Case "Test"
                Return "yep got it"
        End Select

        Return "hahaha"
    End Function

    Private Sub ListenForClients()
        'Main Function where the pipe gets created in the Server

        Dim nextClientHandle As Microsoft.Win32.SafeHandles.SafeFileHandle
        Dim dacl, sacl As String
        Dim pSecurityDescriptor As IntPtr = IntPtr.Zero
        Dim pAcl As IntPtr = IntPtr.Zero
        Dim sa As SECURITY_ATTRIBUTES = New SECURITY_ATTRIBUTES()
        Dim retVal As Integer

        Dim secIntTest As Integer = 1
        Dim secIntpSD As Integer = 20

        Dim handleCounter As Integer
        nextClientHandle = Nothing
        sacl = "S:(ML;;NW;;;LW)"
        dacl = "D:(A;;GA;;;S-1-1-0)"
        sa = New SECURITY_ATTRIBUTES

        Try
            ' main listener
            While True
                'Original nMaxInstances was 1
                'Original Buffer Size 256 * 1024         ' 262144 bytes if less than 262144 the buffer is increased automatically
                '(this buffer just influence if the message is successfully sent - if we are larger
                ' than 262144 then the .net code will send message then send another packet of 0 bytes to the
                ' pipe client so it can recognize we are all done sending
                'Max Instances is 255
                'Pipe mode: byte (the only mode Mono has); the framing above marks the end of a message

                Dim oServerStream As New Pipes.NamedPipeServerStream(m_pipeName.Substring(9), Pipes.PipeDirection.InOut, Pipes.NamedPipeServerStream.MaxAllowedServerInstances, Pipes.PipeTransmissionMode.Byte, Pipes.PipeOptions.None, BUFFER_SIZE, BUFFER_SIZE)

                'Wait for a Client to contact the Created Pipe
                oServerStream.WaitForConnection()

                If m_StopPipe = True Then
                    'This should never be hit but appears sometimes when .net is being overly aggressive
                    oServerStream.Dispose()
                    Exit While
                End If

                'Create a Pipe Client Object and Set the Handle
                Dim client As New PipeClient()
                client.stream = oServerStream

                'Add Pipe Client Object to the List that Handles the Various Client Handles
                'So we can close them when the application closes
                Using pipeClientsLock As TimedLock = TimedLock.Lock(m_pipeClients)
                    m_TmrCheckIfClientStreamIsStuck.Start()
                    m_pipeClients.Add(client)
                End Using

                'Create a New Thread that will Accept The Loop Back to the Client
                'This allows us to have multiple communications with the Client 1 to 1
                ' verse everyone being attached to the Named Pipe name, a client could if he knows the name send any
                ' one a message and our loop back messaging system would collide
                'This setup avoids that identity problem
                Dim oNewInstanceThread As New Threading.Thread(AddressOf ReadPipeData)
                oNewInstanceThread.IsBackground = True
                oNewInstanceThread.Start(client)
            End While
        Catch ex As Exception
            LogError(ex)
        End Try

        '
        ' Close any client handles created
        '
        Try
            'If client handle is/was created but no longer needed after a error release it
            If nextClientHandle IsNot Nothing AndAlso nextClientHandle.IsInvalid = False Then
                nextClientHandle.Close()
            End If
        Catch ex As Exception

        End Try

        '
        ' Free security handles
        '
        Try
            If pSecurityDescriptor <> IntPtr.Zero Then
                Marshal.FreeHGlobal(pSecurityDescriptor)
                pSecurityDescriptor = IntPtr.Zero
            End If
        Catch ex As Exception
            LogError(ex)
        End Try

        Try
            ' Indicate the server has stopped listening
            RaiseEvent PipeStoppedListening(m_StopPipe)
        Catch
        End Try

    End Sub

    Private Sub m_TmrCheckIfClientStreamIsStuck_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles m_TmrCheckIfClientStreamIsStuck.Elapsed
        Try
            Dim iCurrentTickCount As Integer = Environment.TickCount

            Using pipeClientsLock As TimedLock = TimedLock.Lock(m_pipeClients)
                '
                ' Check "stream"
                '
                If m_pipeClients.Count = 0 Then
                    ' No more clients = No more entry = Stop the timer
                    m_TmrCheckIfClientStreamIsStuck.Stop()
                    Exit Sub
                End If

                For intIndex As Integer = (m_pipeClients.Count - 1) To 0 Step -1
                    If (iCurrentTickCount - m_pipeClients(intIndex).connectionTime) > 15000 Then

                        'Try to close streams
                        Try
                            m_pipeClients(intIndex).stream.Close()
                        Catch ex As Exception

                        End Try

                        Try
                            m_pipeClients(intIndex).handle.Close()
                        Catch ex As Exception

                        End Try

                        Try
                            m_pipeClients.RemoveAt(intIndex)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End Using

        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "Properties"
    Public ReadOnly Property PipeThreadAlive() As Boolean
        Get
            If NumberOfThreadsListening() > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Private Function NumberOfThreadsListening() As Integer
        Dim iCount As Integer = 0
        For ThreadCounter As Integer = 0 To listenThreads.Length - 1
            If listenThreads(ThreadCounter) IsNot Nothing Then
                If listenThreads(ThreadCounter).IsAlive = True Then
                    iCount += 1
                End If
            End If
        Next

        Return iCount
    End Function


    Public ReadOnly Property PipeThreadActive() As String
        Get
            If NumberOfThreadsListening() > 0 Then
                Return "Active: True"
            End If
            Return "Active: False"
        End Get
    End Property

    Public ReadOnly Property Running() As Boolean
        Get
            Running = m_running
        End Get
    End Property


    Private Sub LogError(ByVal pException As Exception)
        Try
            RaiseEvent ErrorOccured(pException.ToString)
        Catch
        End Try

    End Sub

#End Region

#Region "Client Functions"
    Public Sub StopPipe()

        If m_running = False Then
            Exit Sub
        End If

        Dim PipeClient As PipeClient
        m_StopPipe = True

        Try
            '
            ' Loop until shutdown
            '
            Do While NumberOfThreadsListening <> 0
                SendMessageToPipeServer(m_pipeName, "", False)
                System.Threading.Thread.Sleep(10)
            Loop

        Catch ex As Exception
        End Try

        Try
            Using pipeClientsLock As TimedLock = TimedLock.Lock(m_pipeClients, 3)
                ' lock down the pipeClients list and terminate the thread so we don't accidentially have a thread still be connected
                ' after the stopPipe gets executed
                For Each PipeClient In m_pipeClients
                    ' Attempt a close of handle
                    Try
                        If PipeClient.stream IsNot Nothing Then
                            PipeClient.stream.Close()
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        PipeClient.handle.Close()
                    Catch ex As Exception

                    End Try
                Next

                m_running = False
            End Using

        Catch ex As Exception
        End Try

    End Sub

    Public Sub StartPipe(pPipeName As String)
        Dim ThreadIsAlive As Boolean
        Dim ThreadCount As Integer

        Try
            '
            ' If they keep calling there is a bug on something, so lets prevent
            ' this recursive call so we don't run out of stack or PC into a infinite
            ' call causing deadlock on PC
            '

            If m_AlreadyStartingPipe = True Then Exit Sub
            m_AlreadyStartingPipe = True

            If InStr(pPipeName, "\\.\pipe") = 0 Then
                pPipeName = "\\.\pipe\" + pPipeName
            End If

            m_pipeName = pPipeName

            If NumberOfThreadsListening() = listenThreads.Length Then
                '
                ' Exit the sub, no need to restart
                '
                m_AlreadyStartingPipe = False
                Exit Sub
            End If

            m_StopPipe = False

            ThreadIsAlive = True
            For ThreadCount = 0 To listenThreads.Length - 1
                '
                ' Turn on all the thread instances that will allow listener of client
                ' messages
                '
                ThreadIsAlive = True

                If listenThreads(ThreadCount) Is Nothing Then
                    ThreadIsAlive = False
                Else
                    If listenThreads(ThreadCount).IsAlive = False Then
                        ThreadIsAlive = False
                    End If
                End If

                If ThreadIsAlive = False Then
                    listenThreads(ThreadCount) = New Threading.Thread(AddressOf ListenForClients)
                    listenThreads(ThreadCount).IsBackground = True
                    listenThreads(ThreadCount).Start()
                    m_running = True
                End If
            Next

        Catch ex As Exception
            LogError(ex)
        End Try

        m_AlreadyStartingPipe = False
    End Sub

    Private Sub ReadPipeData(ByVal clientObj As Object)
        '
        ' This is where we receive information from the pipe and process it
        '
        Dim client As PipeClient = Nothing

        Try
            client = CType(clientObj, PipeClient)
            'Allow the client stream to be mutiple blocks of 256k's

            Dim msg As String = ""
            Dim intPipeDataLen As Integer = -1
            Dim strPipeReturnVal As String = ""
            Dim bIsEnd As Boolean = False
            Dim arsPipeContent As New List(Of Byte)
            Dim ipipeData(BUFFER_SIZE - 1) As Byte
            Dim arsPipeData() As Byte
            While True
                'Loop until we find a 0 length buffer
                Dim ibytesRead As Integer = 0

                Try
                    ibytesRead = client.stream.Read(ipipeData, 0, BUFFER_SIZE)
                Catch ioEx As IOException
                    ibytesRead = BUFFER_SIZE
                Catch excEx As Exception
                    ibytesRead = 0
                End Try

                If ibytesRead = 0 Then
                    Exit While
                End If

                If ibytesRead = 1 Then                   'Cannot be sure that all is complete here wait for zero length packet to end
                    If ipipeData(0) <> 0 Then
                        Continue While
                    End If
                    Exit While
                End If

                ReDim arsPipeData(ibytesRead - 1)
                Array.Copy(ipipeData, arsPipeData, ibytesRead)
                arsPipeContent.AddRange(arsPipeData)

                If ibytesRead < BUFFER_SIZE Then        ' small packet received assume we are done taking any more data from normal clients
                    '                                   ' if problems with lost data when using horde or multiple pipes then remove this
                    Exit While
                End If
            End While

            If arsPipeContent.Count > 0 Then
                strPipeReturnVal = ParsePipeCommand(System.Text.Encoding.UTF8.GetString(arsPipeContent.ToArray()))
                If strPipeReturnVal.Length > 0 Then
                    'if ever no return value just assume all ok, this is to support older api and not
                    'expect them to always return a value
                    SendMessageBackToClient(strPipeReturnVal, client)
                Else
                    SendMessageBackToClient("True", client)
                End If
                arsPipeContent.Clear()
            End If

        Catch ex As Exception
            LogError(ex)
        End Try

        '
        ' Release Resources
        '
        Try
            ' Connection to "stream" open
            If client IsNot Nothing AndAlso client.stream IsNot Nothing Then
                client.stream.Close()
                client.stream.Dispose()
                client.stream = Nothing
            End If
        Catch
        End Try

        Try
            ' Close handle "handle" Release memory
            If client IsNot Nothing Then
                client.handle.Close()
            End If
        Catch
        End Try

        Try
            '
            ' Remove the client object from the list, it no longer exists
            '
            Using pipeClientsLock As TimedLock = TimedLock.Lock(m_pipeClients)
                m_pipeClients.Remove(client)
            End Using
        Catch ex As Exception
        End Try

    End Sub

    Private Sub SendMessageBackToClient(ByVal message As String, ByVal Client As PipeClient)
        '
        ' Send the message back to the client
        '
        Try

            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(message)
            Dim BuffSizeMult As Double = bytes.Length / BUFFER_SIZE
            Client.stream.Write(bytes, 0, bytes.Length)
            Client.stream.Flush()
            Dim iBuffMult As Integer = 0
            Integer.TryParse(BuffSizeMult.ToString, iBuffMult)
            If iBuffMult <> 0 Then
                'if we had to send more than 1 buffer worth then send a packet of length zero so the client knows we are done
                Threading.Thread.Sleep(200)
                ReDim bytes(0)
                bytes(0) = 0
                Client.stream.Write(bytes, 0, bytes.Length)
            End If

        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub

    Public Function SendMessageToPipeServer(ByVal pPipeName As String, ByVal pMessage As String, ByVal pWaitForResponse As Boolean) As String
        Dim strReturnVal As String = ""

        Try

            Dim lstPipeParams As New List(Of Object)

            'Limited the Critical Sections to just the Portion that Starts the Thread and Sets the
            'ReturnResult variable as this should be a lot faster
            ' This fixes a developers error that ended up causing hangs because 2 threads talked
            'at the same time through the pipe and corrupted the buffer
            'Now this sub is not only thread safe but cross thread safe as well
            Using pipeResponseLock As TimedLock = TimedLock.Lock(m_SendMessageToServerLockObject, 10)
                lstPipeParams.Add(pPipeName)
                lstPipeParams.Add(pMessage)
                lstPipeParams.Add(pWaitForResponse)
                '
                ' Create the thread that establishes the connection to the pipe
                ' we set this up in a separate thread to timeout the create connection so we don't hang here
                '
                Dim oClientHandleThread As New System.Threading.Thread(AddressOf Me.SendMessageToPipeServerThread)

                oClientHandleThread.Name = "SendMessageToPipeServerThread"
                oClientHandleThread.IsBackground = True
                oClientHandleThread.Start(lstPipeParams)
                If oClientHandleThread.Join(10000) = True Then
                    'wait for a response from the client handle in a 10 second period before messing with this pipe handle, else we might
                    'corrupt communication for that pipe
                    strReturnVal = m_SendMessageToServerHandleReply
                End If
            End Using

        Catch ex As Exception
            LogError(ex)
        End Try


        Return strReturnVal
    End Function

    Private Sub SendMessageToPipeServerThread(ByVal pThreadObject As Object)

        Try
            '
            ' Used if u want to send and receive a message from the pipe
            ' in making this function be async such as having this thread we can still send a message
            ' while scanning for messages being passed from the pipe server through the use of the listening
            ' events. This is mainly for the Client
            '
            Dim ThreadParams As List(Of Object) = pThreadObject
            Dim strPipeName As String = ThreadParams(0)
            Dim strPipeMessage As String = ThreadParams(1)
            Dim bWaitForResponse As Boolean = ThreadParams(2)
            Dim iRetryCount As Integer = 0

            If InStr(strPipeName, "\\.\pipe") = 0 Then
                strPipeName = "\\.\pipe\" + strPipeName
            End If

            Do
                m_SendMessageToServerHandleReply = ""
                m_TMRCloseStreamIfStuck.Start()                  'in case we hang on setting up the stream

                'If the pipe is busy wait some amount of time for a pipe to free up
                ' Open the existing pipe and assing it to the pHandle variable
                ' we wait the longest since if the server can be slammed with request we are waiting for it to be free
                Dim oPipe As New Pipes.NamedPipeClientStream(".", strPipeName.Substring(9), Pipes.PipeDirection.InOut)
                Try
                    oPipe.Connect(100)
                    m_SendMessageToServerStream = oPipe
                    Exit Do
                Catch ex As Exception
                    oPipe.Dispose()
                End Try

                Dim errorId As Integer = Marshal.GetLastWin32Error()

                If iRetryCount >= 4 Then
                    Exit Sub
                End If
                iRetryCount += 1

                m_TMRCloseStreamIfStuck.Stop()
                System.Threading.Thread.Sleep(iRetryCount * 10)
            Loop

            If strPipeMessage.Length <> 0 Then

                ' if there is a message written by the client
                Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(strPipeMessage)
                Dim BuffSizeMult As Double = bytes.Length / BUFFER_SIZE
                Dim iBuffMult As Integer = 0

                m_SendMessageToServerStream.Write(bytes, 0, bytes.Length)
                m_SendMessageToServerStream.Flush()
                Integer.TryParse(BuffSizeMult.ToString, iBuffMult)

                'If the message is bigger then the Buffer Size send an empty message of zero lengh back to the client
                'So the other side knows we are done talking
                If iBuffMult <> 0 Then
                    ReDim bytes(0)
                    bytes(0) = 0
                    Threading.Thread.Sleep(200)
                    m_SendMessageToServerStream.Write(bytes, 0, bytes.Length)
                    m_SendMessageToServerStream.Flush()
                End If

                'If the we are waiting for Response
                If bWaitForResponse = True Then

                    Dim arsPipeContent As New List(Of Byte)
                    Dim ipipeData(BUFFER_SIZE - 1) As Byte
                    Dim arsPipeData() As Byte

                    While True
                        'Loop until we find a 0 length buffer
                        Dim ibytesRead As Integer = 0

                        Try
                            ibytesRead = m_SendMessageToServerStream.Read(ipipeData, 0, BUFFER_SIZE)
                        Catch ioEx As IOException
                            ibytesRead = BUFFER_SIZE
                        Catch excEx As Exception
                            ibytesRead = 0
                        End Try

                        If ibytesRead = 0 Then
                            Exit While
                        End If

                        If ibytesRead = 1 Then                   'Cannot be sure that all is complete here wait for zero length packet to end
                            If ipipeData(0) <> 0 Then
                                Continue While
                            End If
                            Exit While
                        End If

                        ReDim arsPipeData(ibytesRead - 1)
                        Array.Copy(ipipeData, arsPipeData, ibytesRead)
                        arsPipeContent.AddRange(arsPipeData)

                        If ibytesRead < BUFFER_SIZE Then        ' small packet received assume we are done if problems
                            '                                 ' with losing content using multiple pipes with horde, then remove this
                            Exit While
                        End If
                    End While

                    If arsPipeContent.Count > 0 Then
                        m_SendMessageToServerHandleReply = System.Text.Encoding.UTF8.GetString(arsPipeContent.ToArray())
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        End Try

        Try
            CloseSendMessageToServerStream()
        Catch ex As Exception

        End Try

        Try
            m_TMRCloseStreamIfStuck.Stop()
        Catch ex As Exception

        End Try

    End Sub


    Private Sub CloseSendMessageToServerStream()
        '
        ' Release Resources
        '
        Try
            '
            ' Connection to "pstream" open
            '
            If Me.m_SendMessageToServerStream IsNot Nothing Then
                Me.m_SendMessageToServerStream.Close()
                Me.m_SendMessageToServerStream.Dispose()
                Me.m_SendMessageToServerStream = Nothing
            End If
        Catch ex As Exception
        End Try

        Try
            ' Close handle "handle" Release memory
            Me.m_SendMessageToServerHandle.Close()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub m_TMRCloseStreamIfStuck_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles m_TMRCloseStreamIfStuck.Elapsed
        Try
            m_TMRCloseStreamIfStuck.Stop()
            CloseSendMessageToServerStream()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region


End Class
