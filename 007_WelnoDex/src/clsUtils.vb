' Gathers Windows helper routines used across the program: platform-invoke wrappers for Terminal
' Services session queries, Toolhelp process enumeration and NetAPI account lookups, plus MD5
' hashing, GZip and Base64 conversion, file writing, directory copying and file-version reading.
' Every member is Shared, so the class keeps no state between calls, and native buffers and
' handles are released inside the routine that obtained them. Most routines catch every exception
' and fall back to a default (an empty string, "0", -1, the unchanged input or an empty list), so
' callers must read those values as failure signals. Session discovery runs GetSessions through
' GetConnectionState, while per-executable discovery runs GetProcessIDsFromProcessName and then
' GetSessionOfProcessID for each match.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Class clsUtils

#Region "Win32 API Calls and Declarations"

    ''' <summary>
    ''' Called at the end of the MSI read in GetFileVersionMSIthread to release the installer
    ''' handles opened through COM automation.
    ''' </summary>
    Private Declare Function MsiCloseAllHandles Lib "msi.dll" () As UInt32

    <DllImport("psapi")>
    Private Shared Function EnumProcesses(<[In](), Out(), MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.U4)> ByVal processIds() As UInt32, ByVal arraySizeBytes As UInt32, <MarshalAs(UnmanagedType.U4)> ByRef bytesCopied As UInt32) As Boolean
    End Function

    ' STUFF FOR getting process handles
    <DllImport("kernel32.dll")>
    Private Shared Function OpenProcess(ByVal dwDesiredAccess As ProcessAccessFlags, <MarshalAs(UnmanagedType.Bool)> ByVal bInheritHandle As Boolean, ByVal dwProcessId As Integer) As IntPtr
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function CloseHandle(ByVal hHandle As IntPtr) As Boolean
    End Function

    <DllImport("psapi.dll", SetLastError:=True)>
    Public Shared Function EnumProcessModules(ByVal hProcess As IntPtr,
             <[In](), Out(), MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.U4)> ByVal lphModule() As UInteger,
             ByVal cb As UInteger,
             <MarshalAs(UnmanagedType.U4)> ByRef lpcbNeeded As UInteger) As Boolean
    End Function

    <DllImport("psapi.dll")>
    Private Shared Function GetModuleFileNameEx(ByVal hProcess As IntPtr, ByVal hModule As IntPtr, <Out()> ByVal lpBaseName As StringBuilder, <[In](), MarshalAs(UnmanagedType.U4)> ByVal nSize As Integer) As UInteger
    End Function

    ''' <summary>
    ''' Bit flags meant to be combined with Or when requesting rights from OpenProcess; All covers
    ''' every individual right listed below it.
    ''' </summary>
    <Flags()>
    Public Enum ProcessAccessFlags As UInteger
        All = &H1F0FFF
        Terminate = &H1
        CreateThread = &H2
        VMOperation = &H8
        VMRead = &H10
        VMWrite = &H20
        DupHandle = &H40
        SetInformation = &H200
        QueryInformation = &H400
        Synchronize = &H100000
    End Enum


#End Region

#Region "GetFullNameForUsername > NetUserGetInfo, NetUserGetInfoFree, USER_INFO_10"

    ''' <summary>
    ''' Looks up a local or remote account and returns its display name, falling back first to the
    ''' account name the API reports and then to the AccountName argument, so the result is never
    ''' empty unless the argument itself is empty.
    ''' </summary>
    Public Shared Function GetFullNameForUsername(ByVal MachineName As String, ByVal AccountName As String) As String


        Dim lngAPIReturn As Integer
        Dim ptrInfo As IntPtr = Nothing
        Dim usr_info_10 As USER_INFO_10
        Dim strReturn As String = ""
        Try
            usr_info_10 = New USER_INFO_10
            ' Each name is encoded as UTF-16 with a trailing null char, and passing the first
            ' array element ByRef hands the API the address of that null-terminated wide string.
            Dim bytMachinename() As Byte = System.Text.Encoding.Unicode.GetBytes(MachineName & vbNullChar)
            Dim bytAccountName() As Byte = System.Text.Encoding.Unicode.GetBytes(AccountName & vbNullChar)
            ' Level 10 selects the USER_INFO_10 layout the buffer is read as; a return of 0 means
            ' success, and ptrInfo then points at a buffer the API allocated.
            lngAPIReturn = NetUserGetInfo(bytMachinename(0), bytAccountName(0), 10, ptrInfo)
            If lngAPIReturn = 0 Then
                usr_info_10 = Marshal.PtrToStructure(ptrInfo, GetType(USER_INFO_10))
                strReturn = usr_info_10.usri10_full_name
                ' An account with no full name set yields an empty string here, so the name stored
                ' in the record is used instead.
                If strReturn = "" Then
                    strReturn = usr_info_10.usri10_name
                End If
            End If
            If strReturn = "" Then
                strReturn = AccountName
            End If
        Catch ex As Exception
        End Try
        ' The buffer is freed in a separate Try so that a failure while reading the structure
        ' still releases it.
        Try
            If ptrInfo <> IntPtr.Zero Then
                NetApiBufferFree(ptrInfo)
            End If
            ptrInfo = IntPtr.Zero
        Catch ex As Exception
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Field order must match the native level-10 record because PtrToStructure copies fields by
    ''' position; each pointer field is read as a Unicode string.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure USER_INFO_10

        <MarshalAs(UnmanagedType.LPWStr)> Public usri10_name As String
        <MarshalAs(UnmanagedType.LPWStr)> Public usri10_comment As String
        <MarshalAs(UnmanagedType.LPWStr)> Public usri10_usr_comment As String
        <MarshalAs(UnmanagedType.LPWStr)> Public usri10_full_name As String
    End Structure

    Private Declare Unicode Function NetUserGetInfo Lib "NETAPI32" (ByRef servername As Byte, _
               ByRef Username As Byte, ByVal level As Integer, ByRef buffer As IntPtr) As Integer

    Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" (ByVal buffer As IntPtr) As Integer
#End Region

#Region "IsInteger etc"

    ''' <summary>
    ''' Succeeds only when the text parses as a 32-bit Integer: "12" and " -7 " give True, while
    ''' "1.5" and "3000000000" (overflow) give False; a Nothing argument throws inside the Try and
    ''' also gives False.
    ''' </summary>
    Public Shared Function IsInteger(pValue As Object) As Boolean

        Dim success As Boolean

        Try
            Dim i As Integer = Integer.Parse(pValue.ToString)
            success = True
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Appends a single line, opening and closing the file on every call so nothing stays locked
    ''' between entries; any failure, such as missing write access to the default path, is silently
    ''' ignored.
    ''' </summary>
    Public Shared Sub LogToFile(ByVal pText As String, Optional ByVal pFileName As String = "C:\DebugLog.txt")

        Dim DebugLogFile As StreamWriter = Nothing

        Try
            DebugLogFile = New StreamWriter(pFileName, True)
            DebugLogFile.AutoFlush = True
            DebugLogFile.WriteLine(pText)
        Catch ex As Exception
        Finally
            If DebugLogFile IsNot Nothing Then
                DebugLogFile.Close()
                DebugLogFile.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text and returns 32 lowercase hex characters via
    ''' ByteArrayToString; any exception yields "" rather than a hash.
    ''' </summary>
    Public Shared Function GetMD5(ByVal pData As String) As String

        Dim MD5Encoder As MD5CryptoServiceProvider = Nothing

        Try
            MD5Encoder = New MD5CryptoServiceProvider
            Dim ByteArry() As Byte = System.Text.Encoding.UTF8.GetBytes(pData)
            Return ByteArrayToString(MD5Encoder.ComputeHash(ByteArry))
        Catch ex As Exception
            Return ""
        Finally
            If MD5Encoder IsNot Nothing Then
                MD5Encoder.Clear()
                MD5Encoder = Nothing
            End If
        End Try

    End Function

    Public Shared Function GetFileNameFromFullPath(ByVal pFullPathName As String) As String

        Try
            ' InStrRev gives the 1-based position of the last backslash: for "C:\a\b.txt" (length
            ' 10) it is 5, so Right takes 10 - 5 = 5 chars, "b.txt". Forward slashes are not
            ' treated as separators.
            Dim x As Integer = InStrRev(pFullPathName, "\")
            If x > 0 Then
                Return Right(pFullPathName, (pFullPathName.Length - x))
            Else
                Return pFullPathName
            End If
        Catch ex As Exception
            Return pFullPathName
        End Try

    End Function

#End Region

#Region "SaveStringArrayToDisk"

    ''' <summary>
    ''' Writes one string as UTF-8 bytes, either appending or replacing the file, and reports
    ''' success as a Boolean instead of throwing.
    ''' </summary>
    Public Shared Function SaveStringArrayToDisk(ByVal pFileName As String, ByVal pFileData As String, ByVal pAppend As Boolean, ByVal pAppendVBCRELFtoEnd As Boolean) As Boolean

        Try
            Dim byta() As Byte
            If pAppendVBCRELFtoEnd = True Then
                ' Environment.NewLine is added before encoding, so the line break is written in
                ' the same UTF-8 bytes as the text.
                byta = System.Text.Encoding.UTF8.GetBytes(pFileData & System.Environment.NewLine)
            Else
                byta = System.Text.Encoding.UTF8.GetBytes(pFileData)
            End If

            If pAppend = True Then
                ' Append mode creates the file when it is missing; FileShare.Read lets other
                ' readers open it during the write.
                Using fsOut As FileStream = New FileStream(pFileName, FileMode.Append, FileAccess.Write, FileShare.Read)
                    fsOut.Write(byta, 0, byta.Length)
                End Using
            Else
                ' FileMode.Create truncates an existing file, so earlier content is lost.
                Using fsCreate As FileStream = New FileStream(pFileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                    fsCreate.Write(byta, 0, byta.Length)
                End Using
            End If

            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

#End Region

#Region "Multi-Session Stuff"


#Region "Const"
    ''' <summary>
    ''' Zero as a server handle addresses the local machine.
    ''' </summary>
    Private Const WTS_CURRENT_SERVER_HANDLE As Integer = 0
    ''' <summary>
    ''' Passing -1 as the session makes WTSQuerySessionInformation describe the session this process
    ''' runs in.
    ''' </summary>
    Private Const WTS_CURRENT_SESSION As Integer = -1
#End Region

#Region "Enums"

    ''' <summary>
    ''' Toolhelp snapshot selectors; GetProcessIDsFromProcessName requests only the Process list.
    ''' </summary>
    <FlagsAttribute()> _
    Public Enum SnapshotFlags As Integer
        HeapList = &H1
        Process = &H2
        Thread = &H4
        [Module] = &H8
        Module32 = &H10
        Inherit = &H80000000
        All = &H1F
    End Enum

    ''' <summary>
    ''' Values are implicit 0 to 16 and are passed straight to the native call, so the order must
    ''' not change; for example WTSClientProtocolType must stay 16.
    ''' </summary>
    Private Enum WTS_INFO_CLASS As Integer
        WTSInitialProgram
        WTSApplicationName
        WTSWorkingDirectory
        WTSOEMId
        WTSSessionId
        WTSUserName
        WTSWinStationName
        WTSDomainName
        WTSConnectState
        WTSClientBuildNumber
        WTSClientName
        WTSClientDirectory
        WTSClientProductId
        WTSClientHardwareId
        WTSClientAddress
        WTSClientDisplay
        WTSClientProtocolType
    End Enum

    ''' <summary>
    ''' Read directly from the native session record as numbers 0 to 9, so member order decides
    ''' which text GetConnectionState returns.
    ''' </summary>
    Private Enum WTS_CONNECTSTATE_CLASS As Integer
        WTSActive
        WTSConnected
        WTSConnectQuery
        WTSShadow
        WTSDisconnected
        WTSIdle
        WTSListen
        WTSReset
        WTSDown
        WTSInit
    End Enum

#End Region

#Region "Structures"

    ''' <summary>
    ''' dwSize must hold this structure's marshalled size before Process32First is called; szExeFile
    ''' is a fixed 260-character field, and both Process32 functions use the same Auto charset so
    ''' its width matches.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure PROCESSENTRY32

        Const MAX_PATH As Integer = 260
        Friend dwSize As UInt32
        Friend cntUsage As UInt32
        Friend th32ProcessID As UInt32
        Friend th32DefaultHeapID As IntPtr
        Friend th32ModuleID As UInt32
        Friend cntThreads As UInt32
        Friend th32ParentProcessID As UInt32
        Friend pcPriClassBase As Integer
        Friend dwFlags As UInt32
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> Friend szExeFile As String

    End Structure

    ''' <summary>
    ''' Read one after another from the array WTSEnumerateSessions returns, stepping by
    ''' Marshal.SizeOf, so field order and sizes must match the native entry.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure WTS_SESSION_INFO
        Public SessionID As Integer
        Public pWinStationName As String
        Public State As WTS_CONNECTSTATE_CLASS
    End Structure

    ''' <summary>
    ''' A 4-byte family code followed by a fixed 20-byte array, read by TSClientAddress, which takes
    ''' bytes 2 to 5 as the address.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure WtsClientAddress
        Public AddressFamily As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20)> _
        Public Address As Byte()
    End Structure


    ''' <summary>
    ''' ConnectionState holds the text from GetConnectionState, which GetAllSessionIDs compares by
    ''' exact spelling.
    ''' </summary>
    Public Class clsSessionInfo
        Public SessionID As Integer
        Public StationName As String
        Public ConnectionState As String
    End Class

#End Region

#Region "Declarations"

    Private Declare Function domd5 Lib "imperotools.dll" (ByRef HWID As String) As Integer

    <DllImport("kernel32.dll", SetLastError:=True)> _
   Private Shared Function CreateToolhelp32Snapshot(ByVal dwFlags As SnapshotFlags, ByVal th32ProcessID As UInt32) As IntPtr

    End Function


    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Shared Function Process32First(ByVal hSnapshot As IntPtr, ByRef lppe As PROCESSENTRY32) As Boolean

    End Function

    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)> _
Private Shared Function Process32Next(ByVal hSnapshot As IntPtr, ByRef lppe As PROCESSENTRY32) As Boolean

    End Function

    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function ProcessIdToSessionId(ByVal ProcessId As Integer, ByRef SessionId As Integer) As Boolean

    End Function

    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function GetCurrentProcessId() As Integer

    End Function

#End Region




#End Region


#Region "Win32 Calls for getting Current Session Info"

    ''' <summary>
    ''' The existing WARNING applies: a service process reports 0. The Boolean returned by
    ''' ProcessIdToSessionId is not checked, and -1 appears only when the call throws.
    ''' </summary>
    Public Shared Function GetSessionIDOfApplication() As Integer
        'imperomgr.dll will not know if its running in a User or Session0
        'Only way to retrieve this info is by using win32 calls
        'WARNING: When using this function in the Service, it will return "0" as the service is running in Session0
        Try

            Dim ProcessID As Integer = GetCurrentProcessId()
            Dim SessionID As Integer
            ProcessIdToSessionId(ProcessID, SessionID)
            Return SessionID

        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns each distinct session that hosts at least one process with a fixed executable name,
    ''' as text, with an empty list when nothing matches or an exception occurs.
    ''' </summary>
    Public Shared Function GetAllSessionIDsOfClientApps() As List(Of String)
        Dim CurrentActiveSessionIDs As New List(Of String)
        Try
            Dim SessionID As Integer
            'Get all Process ID's
            Dim lstProcessIDs As List(Of Integer) = clsUtils.GetProcessIDsFromProcessName("imperoclient")
            Dim bFound As Boolean
            For i As Integer = 0 To lstProcessIDs.Count - 1
                'Get Session Id for process id
                SessionID = clsUtils.GetSessionOfProcessID(lstProcessIDs(i))
                ' A linear scan keeps each session once; PIDs found in sessions 1, 2 and 1 produce
                ' the list "1", "2".
                bFound = False
                For ix As Integer = 0 To CurrentActiveSessionIDs.Count - 1
                    If CurrentActiveSessionIDs(ix) = SessionID Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    ' Adding the Integer to a List(Of String) converts it to its decimal text.
                    CurrentActiveSessionIDs.Add(SessionID)
                End If
            Next
        Catch ex As Exception
        End Try
        Return CurrentActiveSessionIDs
    End Function

    ''' <summary>
    ''' Collects the IDs of local sessions whose state is Active or Connected, as text.
    ''' </summary>
    Public Shared Function GetAllSessionIDs() As List(Of String)
        Dim CurrentActiveSessionIDs As New List(Of String)
        Try
            Dim lstSessions As List(Of clsSessionInfo) = clsUtils.GetSessions("")
            For i As Integer = 0 To lstSessions.Count - 1
                ' Exact matches against GetConnectionState's wording; Disconnected, Idle, Listen
                ' and the other states are left out.
                If lstSessions(i).ConnectionState = "Active" Or lstSessions(i).ConnectionState = "Connected" Then
                    CurrentActiveSessionIDs.Add(lstSessions(i).SessionID)
                End If
            Next
        Catch ex As Exception
        End Try
        Return CurrentActiveSessionIDs
    End Function

    ''' <summary>
    ''' Opens the named server, copies each native session record into a clsSessionInfo with a
    ''' readable state, then frees the native array and closes the handle, in that order.
    ''' </summary>
    Private Shared Function GetSessions(ByVal ServerName As String) As List(Of clsSessionInfo)
        Dim MyList As New List(Of clsSessionInfo)
        Dim hServer As IntPtr
        Dim SessionInfo As WTS_SESSION_INFO

        Try
            hServer = WTSOpenServer(ServerName)
            Dim ppSessionInfo As IntPtr = IntPtr.Zero
            Dim pCount As Integer = 0
            Try
                ' Reserved must be 0 and the version 1; a nonzero return means success, with
                ' ppSessionInfo pointing at pCount contiguous entries.
                Dim ret As Integer = WTSEnumerateSessions(hServer, _
                                                          0, _
                                                          1, _
                                                          ppSessionInfo, _
                                                          pCount)
                If ret <> 0 Then
                    ' Use the structures passed back to get at the data we actually want
                    Dim oSessionInfo() As WTS_SESSION_INFO = New WTS_SESSION_INFO(pCount) {}

                    Dim dw As New Integer
                    dw = Marshal.SizeOf(SessionInfo)
                    ' The pointer is walked as a 64-bit integer advanced by the marshalled size,
                    ' so entries are read at base, base + dw, base + 2 * dw and so on.
                    Dim lngSessionInfo As Int64 = ppSessionInfo.ToInt64
                    For i As Integer = 0 To pCount - 1

                        oSessionInfo(i) = Marshal.PtrToStructure(New IntPtr(lngSessionInfo), GetType(WTS_SESSION_INFO))
                        lngSessionInfo += dw
                    Next
                    For Each t As WTS_SESSION_INFO In oSessionInfo
                        Dim _sessioninfo As New clsSessionInfo
                        _sessioninfo.SessionID = t.SessionID
                        _sessioninfo.StationName = t.pWinStationName
                        _sessioninfo.ConnectionState = GetConnectionState(t.State)
                        ' Entries without a station name are not added, including the unfilled
                        ' final slot.
                        If _sessioninfo.StationName IsNot Nothing Then
                            MyList.Add(_sessioninfo)
                        End If
                        _sessioninfo = Nothing
                    Next

                Else
                    ' When enumeration fails the list still reports session 0 as Active, so
                    ' GetAllSessionIDs then returns "0" rather than an empty list.
                    Dim _sessioninfo As New clsSessionInfo

                    _sessioninfo.SessionID = 0
                    _sessioninfo.ConnectionState = "Active"

                    MyList.Add(_sessioninfo)

                    _sessioninfo = Nothing
                End If
            Catch ex As Exception

            Finally
                ' The inner Finally releases the session array before the outer Finally closes the
                ' server handle.
                If ppSessionInfo <> IntPtr.Zero Then
                    WTSFreeMemory(ppSessionInfo)
                End If
            End Try
        Catch ex As Exception
        Finally
            If hServer <> IntPtr.Zero Then
                WTSCloseServer(hServer)
            End If
        End Try
        Return MyList

    End Function

    ''' <summary>
    ''' Turns the native state number into the words stored in clsSessionInfo; the spellings
    ''' "Active" and "Connected" are relied on by GetAllSessionIDs, so they must not change.
    ''' </summary>
    Private Shared Function GetConnectionState(ByVal State As WTS_CONNECTSTATE_CLASS) As String
        Select Case State
            Case WTS_CONNECTSTATE_CLASS.WTSActive
                Return "Active"
            Case WTS_CONNECTSTATE_CLASS.WTSConnected
                Return "Connected"
            Case WTS_CONNECTSTATE_CLASS.WTSConnectQuery
                Return "Query"
            Case WTS_CONNECTSTATE_CLASS.WTSDisconnected
                Return "Disconnected"
            Case WTS_CONNECTSTATE_CLASS.WTSDown
                Return "Down"
            Case WTS_CONNECTSTATE_CLASS.WTSIdle
                Return "Idle"
            Case WTS_CONNECTSTATE_CLASS.WTSInit
                Return "Initializing."
            Case WTS_CONNECTSTATE_CLASS.WTSListen
                Return "Listen"
            Case WTS_CONNECTSTATE_CLASS.WTSReset
                Return "reset"
            Case WTS_CONNECTSTATE_CLASS.WTSShadow
                Return "Shadowing"
            Case Else
                Return "Unknown connect state"
        End Select
    End Function

#Region "functions to get Session ID"
    ''' <summary>
    ''' Each property wraps a private query about the current session; callers only ever see the
    ''' fallback value when that query fails.
    ''' </summary>
    Public Shared ReadOnly Property GetTSClientType() As Integer
        Get
            Return TSClientType()
        End Get
    End Property

    Public Shared ReadOnly Property GetTSClientAddress() As String
        Get
            Return TSClientAddress()
        End Get
    End Property

    Public Shared ReadOnly Property GetTSClientUsername() As String
        Get
            Return TSClientUserName()
        End Get
    End Property

    Public Shared ReadOnly Property GetTSClientHostname() As String
        Get
            Return TSClientHostName()
        End Get
    End Property

    Public Shared ReadOnly Property GetTSClientSessionID() As Integer
        Get
            Return TSClientSessionID()
        End Get
    End Property

    ''' <summary>
    ''' Starts with the local machine name, so a failed query returns that; on success the client
    ''' name reported for the session replaces it.
    ''' </summary>
    Private Shared Function TSClientHostName() As String
        Dim HostName As String = System.Environment.MachineName
        Dim nodeBuffer As IntPtr
        Dim nodeBufferSize As Integer = IntPtr.Zero
        Try
            ' A nonzero return means the API allocated nodeBuffer, which must be released with
            ' WTSFreeMemory; that happens after the Try for both outcomes.
            If WTSQuerySessionInformation(IntPtr.Zero, WTS_CURRENT_SESSION, WTS_INFO_CLASS.WTSClientName, nodeBuffer, nodeBufferSize) > 0 Then
                HostName = Marshal.PtrToStringAuto(nodeBuffer)
                Exit Try
            End If
        Catch ex As Exception

        End Try
        If nodeBuffer <> IntPtr.Zero Then WTSFreeMemory(nodeBuffer)
        Return HostName
    End Function

    ''' <summary>
    ''' Returns the user name of the current session, or "" when the query fails.
    ''' </summary>
    Private Shared Function TSClientUserName() As String
        Dim UserName As String = ""
        Dim nodeBuffer As IntPtr
        Dim nodeBufferSize As Integer = IntPtr.Zero
        Try
            If WTSQuerySessionInformation(IntPtr.Zero, WTS_CURRENT_SESSION, WTS_INFO_CLASS.WTSUserName, nodeBuffer, nodeBufferSize) > 0 Then
                UserName = Marshal.PtrToStringAuto(nodeBuffer)
                Exit Try
            End If
        Catch ex As Exception

        End Try
        If nodeBuffer <> IntPtr.Zero Then WTSFreeMemory(nodeBuffer)
        Return UserName
    End Function

    ''' <summary>
    ''' Returns the client address as dotted decimal text, or "" when the query fails or the buffer
    ''' cannot be read.
    ''' </summary>
    Private Shared Function TSClientAddress() As String
        Dim Address As String = ""
        Dim nodeBuffer As IntPtr
        Dim nodeBufferSize As Integer = IntPtr.Zero
        Try
            If WTSQuerySessionInformation(IntPtr.Zero, WTS_CURRENT_SESSION, WTS_INFO_CLASS.WTSClientAddress, nodeBuffer, nodeBufferSize) > 0 Then

                Dim TSHostAddress As WtsClientAddress = Marshal.PtrToStructure(nodeBuffer, GetType(WtsClientAddress))
                Address = CStr(TSHostAddress.Address(2)) & "." & CStr(TSHostAddress.Address(3)) & "." & CStr(TSHostAddress.Address(4)) & "." & CStr(TSHostAddress.Address(5))
                Exit Try
            End If
        Catch ex As Exception

        End Try
        If nodeBuffer <> IntPtr.Zero Then WTSFreeMemory(nodeBuffer)
        Return Address
    End Function

    ''' <summary>
    ''' Returns the protocol type reported for the current session, read as an Integer from the
    ''' start of the buffer, or -1 when the query fails.
    ''' </summary>
    Private Shared Function TSClientType() As Integer
        Dim _Type As Integer = -1
        Dim nodeBuffer As IntPtr
        Dim nodeBufferSize As Integer = IntPtr.Zero
        Try
            If WTSQuerySessionInformation(IntPtr.Zero, WTS_CURRENT_SESSION, WTS_INFO_CLASS.WTSClientProtocolType, nodeBuffer, nodeBufferSize) > 0 Then
                _Type = Marshal.PtrToStructure(nodeBuffer, GetType(Integer))
                Exit Try
            End If
        Catch ex As Exception

        End Try
        If nodeBuffer <> IntPtr.Zero Then WTSFreeMemory(nodeBuffer)
        Return _Type
    End Function

    Private Shared Function TSClientSessionID() As Integer
        Dim _Type As Integer = -1
        Dim nodeBuffer As IntPtr = IntPtr.Zero
        Dim nodeBufferSize As Integer
        Try
            ' Starts as the active console session (-1 when none), which is returned when the query fails.
            _Type = WTSGetActiveConsoleSessionId()
            If WTSQuerySessionInformation(IntPtr.Zero, WTS_CURRENT_SESSION, WTS_INFO_CLASS.WTSSessionId, nodeBuffer, nodeBufferSize) > 0 Then
                ' On success the first Integer in the buffer replaces the console session value.
                _Type = Marshal.PtrToStructure(nodeBuffer, GetType(Integer))
                Exit Try
            End If
        Catch ex As Exception

        End Try
        If nodeBuffer <> IntPtr.Zero Then WTSFreeMemory(nodeBuffer)
        Return _Type
    End Function
#End Region


    <DllImport("kernel32.dll")> _
    Private Shared Function WTSGetActiveConsoleSessionId() As Integer

    End Function


    ''' <summary>
    ''' Callers pass zero for hServer, the same value WTS_CURRENT_SERVER_HANDLE holds, which means
    ''' the local server.
    ''' </summary>
    <DllImport("wtsapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
Private Shared Function WTSQuerySessionInformation( _
ByVal hServer As Integer, _
ByVal SessionId As Integer, _
ByVal InfoClass As WTS_INFO_CLASS, _
ByRef ppBuffer As IntPtr, _
ByRef pCount As Integer) As Integer

    End Function

    <DllImport("wtsapi32.dll", SetLastError:=True, CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall, BestFitMapping:=True, ThrowOnUnmappableChar:=True)> _
    Private Shared Function WTSEnumerateSessions(ByVal hServer As IntPtr, <MarshalAs(UnmanagedType.U4)> ByVal Reserved As Int32, <MarshalAs(UnmanagedType.U4)> ByVal Vesrion As Int32, ByRef ppSessionInfo As IntPtr, <MarshalAs(UnmanagedType.U4)> ByRef pCount As Int32) As Int32
    End Function

    <DllImportAttribute("wtsapi32.dll")> _
    Private Shared Sub WTSFreeMemory(pMemory As IntPtr)
    End Sub

    <DllImportAttribute("wtsapi32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Shared Function WTSOpenServer(pServerName As String) As IntPtr
    End Function

    <DllImportAttribute("wtsapi32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Private Shared Sub WTSCloseServer(ByVal hServer As IntPtr)
    End Sub

    ' There are many Win32 calls that work with a session ID

#End Region


#Region "Win32 Process API"

    ''' <summary>
    ''' Walks a Toolhelp process snapshot and collects the ID of every process whose executable name
    ''' matches, comparing only the first 15 characters, without case, on both sides.
    ''' </summary>
    Public Shared Function GetProcessIDsFromProcessName(ByVal p_ProcessName As String) As List(Of Integer)
        Try
            ' ".exe" is appended only if it appears nowhere in the name, so "client" becomes
            ' "client.exe" while "client.exe" stays as is.
            If p_ProcessName.IndexOf(".exe", StringComparison.OrdinalIgnoreCase) = -1 Then
                p_ProcessName &= ".exe"
            End If
        Catch ex As Exception
        End Try

        ' Long names are cut to 15 characters: "averylongclientname" becomes
        ' "averylongclientname.exe" and then "averylongclient", which also matches any other
        ' process sharing those first 15 characters.
        If p_ProcessName.Length > 15 Then p_ProcessName = p_ProcessName.Substring(0, 15)
        Dim MyList As New List(Of Integer)

        Dim handleToSnapShot As IntPtr = IntPtr.Zero

        Try
            Dim procEntry As New PROCESSENTRY32
            ' Process32First rejects the structure unless dwSize is set first.
            procEntry.dwSize = CType(Marshal.SizeOf(GetType(PROCESSENTRY32)), UInt32)
            handleToSnapShot = CreateToolhelp32Snapshot(SnapshotFlags.Process, 0)
            If Process32First(handleToSnapShot, procEntry) Then
                Dim filenameTemp As String
                Do
                    filenameTemp = procEntry.szExeFile
                    If filenameTemp.Length > 15 Then filenameTemp = filenameTemp.Substring(0, 15)
                    If String.Compare(filenameTemp, p_ProcessName, True) = 0 Then
                        MyList.Add(procEntry.th32ProcessID)
                    End If
                    ' The loop ends when Process32Next reports no more entries; each call
                    ' overwrites procEntry in place.
                    If (Not Process32Next(handleToSnapShot, procEntry)) Then
                        Exit Do
                    End If
                Loop
            End If
        Catch ex As Exception
        Finally
            ' The snapshot handle is closed whether or not the walk succeeded.
            CloseHandle(handleToSnapShot)
        End Try
        Return MyList
    End Function

    ''' <summary>
    ''' SessionID starts at -1, which is returned when the native call throws.
    ''' </summary>
    Public Shared Function GetSessionOfProcessID(ByVal p_processID As Integer) As Integer
        Dim SessionID As Integer = -1
        Try
            ProcessIdToSessionId(p_processID, SessionID)
        Catch ex As Exception

        End Try
        Return SessionID
    End Function

#End Region

    Public Shared Function GetMyDocumentsLocation() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Function

#Region "Compress Bytes, Decompress Bytes, Compress String, Decompress String"

    ''' <summary>
    ''' GZip-compresses a byte array; on any failure it returns the input unchanged, so callers
    ''' cannot tell compressed output from a passed-through original by the return alone.
    ''' </summary>
    Public Shared Function CompressBytes(ByVal pBytes() As Byte) As Byte()
        Dim CompressedData As MemoryStream = Nothing
        Dim compress As GZipStream = Nothing
        Try
            CompressedData = New MemoryStream
            compress = New GZipStream(CompressedData, CompressionMode.Compress)
            compress.Write(pBytes, 0, pBytes.Length)
            ' Closing the GZipStream flushes the last block and the footer; reading CompressedData
            ' before this would give truncated output.
            compress.Close()
            Dim xdata() As Byte = CompressedData.ToArray
            CompressedData.Close()
            compress.Dispose()
            Return xdata
        Catch ex As Exception
            Try
                If CompressedData IsNot Nothing Then CompressedData.Close()
                If compress IsNot Nothing Then
                    compress.Close()
                    compress.Dispose()
                End If
            Catch ex1 As Exception
            End Try
            Return pBytes
        End Try
    End Function

    ''' <summary>
    ''' Inflates GZip data in 4096-byte reads into a growing array; input that is not valid GZip is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function DecompressBytes(ByVal pBytes() As Byte) As Byte()
        Dim compress As GZipStream = Nothing
        Dim CompressedStream As MemoryStream = Nothing

        Try
            CompressedStream = New MemoryStream(pBytes)
            compress = New GZipStream(CompressedStream, CompressionMode.Decompress)
            Dim i As Integer = -1
            ' ReadBytes(-1) declares an empty array with upper bound -1, so the first growth step
            ' starts it at index 0.
            Dim ReadBytes(-1) As Byte, Buffer(4095) As Byte
            Do Until i = 0
                i = compress.Read(Buffer, 0, Buffer.Length)
                If i > 0 Then
                    ' Growth and copy offset follow from UBound: after a first read of 4096 bytes
                    ' the bound is 4095 and the copy starts at 0; a second read of 100 raises it
                    ' to 4195 and copies at 4195 - 100 + 1 = 4096.
                    ReDim Preserve ReadBytes(UBound(ReadBytes) + i)
                    Array.ConstrainedCopy(Buffer, 0, ReadBytes, UBound(ReadBytes) - i + 1, i)
                End If
            Loop
            Return ReadBytes
        Catch ex As Exception
            ' Assigning the function name sets the return value; the Finally then still closes
            ' both streams.
            DecompressBytes = pBytes
        Finally
            Try
                If compress IsNot Nothing Then
                    compress.Close()
                    compress.Dispose()
                End If
                If CompressedStream IsNot Nothing Then
                    CompressedStream.Close()
                    CompressedStream.Dispose()
                End If
            Catch ex As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' UTF-8 encodes the text, GZip-compresses it and returns Base64, the inverse of
    ''' DecompressStringToUTF8String; empty input gives "" and any failure returns the original
    ''' text.
    ''' </summary>
    Public Shared Function CompressStringToBase64String(ByVal pString As String) As String
        Dim compress As GZipStream = Nothing
        Dim memStream As MemoryStream = Nothing
        Dim byteRet() As Byte
        Try
            If pString = "" Then Return ""
            byteRet = System.Text.Encoding.UTF8.GetBytes(pString)
            memStream = New MemoryStream
            compress = New GZipStream(memStream, CompressionMode.Compress)
            compress.Write(byteRet, 0, byteRet.Length)
            compress.Close()
            ' MemoryStream.ToArray still works after closing the GZipStream has closed the
            ' underlying memory stream, so the footer is included.
            Return System.Convert.ToBase64String(memStream.ToArray())
        Catch ex As Exception
            Return pString
        Finally
            Try
                If memStream IsNot Nothing Then
                    memStream.Close()
                    memStream.Dispose()
                    memStream = Nothing
                End If
                If compress IsNot Nothing Then
                    compress.Close()
                    compress.Dispose()
                    compress = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try

    End Function
    ''' <summary>
    ''' Reverses CompressStringToBase64String: Base64 decode, GZip inflate, UTF-8 decode.
    ''' </summary>
    Public Shared Function DecompressStringToUTF8String(ByVal pBase64String As String) As String
        Dim compress As GZipStream = Nothing
        Dim memStream As MemoryStream = Nothing
        If pBase64String = "" Then Return ""
        Try
            Dim byteRet() As Byte = System.Convert.FromBase64String(pBase64String)
            memStream = New MemoryStream(byteRet)
            compress = New GZipStream(memStream, CompressionMode.Decompress)
            Dim decompress As StreamReader = New StreamReader(compress, System.Text.Encoding.UTF8)
            Dim s As String = decompress.ReadToEnd
            decompress.Close()
            decompress.Dispose()
            compress.Close()
            memStream.Close()
            compress.Dispose()
            memStream.Dispose()
            Return s
        Catch ex As Exception
            ' Text that is not Base64 or not GZip comes back unchanged, so plain strings pass
            ' through this routine untouched.
            Return pBase64String
        Finally
            Try
                If memStream IsNot Nothing Then
                    memStream.Close()
                    memStream.Dispose()
                End If
                If compress IsNot Nothing Then
                    compress.Close()
                    compress.Dispose()
                End If
            Catch ex As Exception
            End Try

        End Try

    End Function

    ''' <summary>
    ''' Plain Base64 (no compression) back to its UTF-8 text. Nothing or empty input gives "".
    ''' </summary>
    Public Shared Function DecodeFromBase64(ByVal pBase64String As String) As String
        ' No Try surrounds this, so malformed Base64 raises a FormatException to the caller,
        ' unlike the decompress routines.
        If pBase64String = "" Then Return ""
        Return System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(pBase64String))
    End Function

#End Region

#Region "copy directory"
    ''' <summary>
    ''' Recursively copies a folder tree, creating destination folders as needed; nothing happens
    ''' when the source folder does not exist.
    ''' </summary>
    Public Shared Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)
        Try
            Dim SourceDir As DirectoryInfo = New DirectoryInfo(SourcePath)
            Dim DestDir As DirectoryInfo = New DirectoryInfo(DestPath)
            ' the source directory must exist
            If SourceDir.Exists Then

                If Not DestDir.Parent.Exists Then
                End If

                If Not DestDir.Exists Then
                    DestDir.Create()
                End If

                ' copy all the files into the new destination
                For Each SourceFile As FileInfo In SourceDir.GetFiles()
                    ' With Overwrite False, existing destination files are left untouched and only
                    ' missing ones are copied.
                    If Overwrite Then
                        SourceFile.CopyTo(Path.Combine(DestDir.FullName, SourceFile.Name), True)
                    Else
                        If Not File.Exists(Path.Combine(DestDir.FullName, SourceFile.Name)) Then
                            SourceFile.CopyTo(Path.Combine(DestDir.FullName, SourceFile.Name), False)
                        End If
                    End If
                Next

                ' copy all the sub-directories by recursively calling this same routine
                For Each dir As DirectoryInfo In SourceDir.GetDirectories()
                    ' Each subfolder is copied into a same-named folder under the destination with
                    ' the same Overwrite setting.
                    CopyDirectory(dir.FullName, Path.Combine(DestDir.FullName, dir.Name), Overwrite)
                Next
                Exit Sub
            End If
        Catch ex As Exception
            ' Any exception stops the copy where it is, leaving already copied files in place, and
            ' is not reported to the caller.
            Exit Sub
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Streams the file through MD5 and returns 32 lowercase hex characters via ByteArrayToString;
    ''' a missing or locked file gives "".
    ''' </summary>
    Public Shared Function GetMD5ForFile(ByVal strPath As String) As String

        Dim ourHashStream As Stream = Nothing
        Dim ourMD5Encoder As MD5CryptoServiceProvider = Nothing

        Try
            ourMD5Encoder = New MD5CryptoServiceProvider
            ourHashStream = New FileStream(strPath, FileMode.Open, FileAccess.Read)

            Dim ourhash() As Byte = ourMD5Encoder.ComputeHash(ourHashStream)

            Return (ByteArrayToString(ourhash))

        Catch ex As Exception
            Return ""
        Finally
            ' Make sure we close the stream regardless of error
            Try

                If ourHashStream IsNot Nothing Then
                    ourHashStream.Close()
                    ourHashStream = Nothing
                    ourMD5Encoder = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try

    End Function

#Region "Get File Version get MSIVersionNumber etc"

    ''' <summary>
    ''' Returns a digit-only version string: for ".msi" files the ProductVersion property read on a
    ''' worker thread, otherwise the file's version resource; short names, missing files and errors
    ''' give "0".
    ''' </summary>
    Public Shared Function GetFileVersion(ByVal pFilename As String) As String

        If pFilename.Length < 4 Then Return "0"
        Dim returnedFileVersion As String
        Try
            ' The extension check ignores case, so "SETUP.MSI" and "setup.msi" both take the
            ' installer path.
            If pFilename.Substring(pFilename.Length - 4, 4).ToUpper = ".MSI" Then
                Dim t1 As New System.Threading.Thread(AddressOf GetFileVersionMSIthread)
                Dim Params As New List(Of String)
                Params.Add("")
                Params.Add(pFilename)
                t1.IsBackground = True
                t1.Start(Params)
                ' Waits at most 3000 ms; the thread is a background thread, so a hung read cannot
                ' keep the process alive.
                t1.Join(3000)
                ' Params(0) starts as "" and is filled in by the worker; if the worker is still
                ' running after the wait, the caller receives "".
                Return Params(0)
            Else
                If File.Exists(pFilename) Then
                    Dim fileversioninfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(pFilename)
                    returnedFileVersion = fileversioninfo.FileMajorPart.ToString & _
                                          fileversioninfo.FileMinorPart.ToString() & _
                                          fileversioninfo.FilePrivatePart.ToString()
                    Return returnedFileVersion
                Else
                    Return "0"
                End If
            End If
        Catch ex As Exception
            Return "0"
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads ProductVersion from the MSI's Property table through installer COM automation and
    ''' writes the result into pObj(0); pObj(1) holds the file path.
    ''' </summary>
    Private Shared Sub GetFileVersionMSIthread(ByVal pObj As List(Of String))

        Dim MSIInstaller As Object
        Dim MSIDatabase As Object
        Dim MSIsql As Object
        Dim MSIView As Object    'View object
        Dim MSIRecord As Object

        Try
            ' A missing file sets "0" so the waiting caller gets a definite answer.
            If File.Exists(pObj(1)) = False Then pObj(0) = "0" : Exit Sub
            MSIInstaller = CreateObject("WindowsInstaller.Installer")
            MSIDatabase = MSIInstaller.OpenDatabase(pObj(1), 0)
            MSIsql = "SELECT * FROM Property WHERE Property = 'ProductVersion'"
            MSIView = MSIDatabase.OpenView(MSIsql)    'Open view with passed in SQL query
            MSIView.Execute()                    'Execute - never forget to do this!
            MSIRecord = MSIView.Fetch()            'Need to call Fetch method

            ' Column 2 of the Property row holds the value; the dots are removed to match
            ' GetFileVersion's digit-only format, so "5.2.1" becomes "521".
            pObj(0) = MSIRecord.StringData(2).ToString().Replace(".", "")

            MSIView.close()
            Try
                MsiCloseAllHandles()
                MSIView = Nothing
                MSIDatabase = Nothing
                MSIInstaller = Nothing
            Catch ex As Exception
            End Try

        Catch ex As Exception
            pObj(0) = "0"
        Finally
        End Try

    End Sub

#End Region

#Region "ByteArrayToString"

    ''' <summary>
    ''' Each byte becomes two uppercase hex digits, then the whole string is lowercased, so bytes
    ''' 0x0A, 0xFF give "0aff"; a Nothing array gives "".
    ''' </summary>
    Private Shared Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Try
            Dim sb As New System.Text.StringBuilder(arrInput.Length)
            For i As Integer = 0 To arrInput.Length - 1
                sb.Append(arrInput(i).ToString("X2"))
            Next
            Return sb.ToString().ToLower
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region

End Class
