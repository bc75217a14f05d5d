' Keeps per-computer activity logs (startups, shutdowns, logons, logoffs, idle and active changes,
' plus running idle and online totals) and turns them into a logon and wasted-energy report. On
' the server side, incoming record strings go through clsServerSide.AddLog into one
' clsComputerLogs per computer; SaveTodaysLogs writes them as one text file per computer inside a
' folder named for the date, and LoadTodaysLogs reads them back. On the client side, a ten-minute
' timer samples idle and online seconds since the previous sample and raises them as an event. A
' report raises ReportDataNeeded with a start date, end date and computer filter, and expects back
' the gzip-plus-Base64 text that GetDataForReport builds; it then parses, merges and draws that
' text in an AdvTree. Records use Chr(1) between fields, CRLF between records and Chr(2) between
' computer blocks, and Option Compare Text makes the string "=" and Like comparisons below
' case-insensitive.
Option Compare Text

Imports System.Drawing.Imaging
Imports System.Timers
Imports System.IO.Compression
Imports System.Threading
Imports System.Net.Mail
Imports DevComponents.AdvTree
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Front object that owns one server-side store, one client-side sampler and one report builder,
''' and relays their events to the host.
''' </summary>
Public Class clsComputerLogging
    ''' <summary>
    ''' Relayed from Reports; the host handler must fill returnedData, because it is passed ByRef
    ''' back into clsReports.GetReportData and an empty string there means no report data.
    ''' </summary>
    Public Event ReportDataNeeded(ByVal dataToSend As String, ByRef returnedData As String)
    ''' <summary>
    ''' Both values are seconds since the previous sample, taken from clsClientSide.
    ''' </summary>
    Public Event IdleTimeAndOnlineTime(ByVal p_IdleTime As Long, ByVal p_OnlineTime As Long)

    ''' <summary>
    ''' DoReport acts only on Report_ComputerLogons; NotSet and any other value leave the tree
    ''' untouched.
    ''' </summary>
    Public Enum ComputerReportType
        NotSet
        Report_ComputerLogons

    End Enum

    ''' <summary>
    ''' Holds the in-memory logs for the current date and does all file reading and writing.
    ''' </summary>
    Public ServerSide As New clsServerSide
    ''' <summary>
    ''' Shared by the timer thread and manual calls, so it is also used as the lock object in
    ''' ReportIdleAndOnlineTimeTimer_Elapsed.
    ''' </summary>
    Public ClientSide As New clsClientSide
    ''' <summary>
    ''' Given this instance so it can be constructed as a field; its ReportDataNeeded is relayed by
    ''' Reports_ReportDataNeeded.
    ''' </summary>
    Public WithEvents Reports As New clsReports(Me)
    ''' <summary>
    ''' 600000 ms is ten minutes. A Timers.Timer built this way starts disabled, and the only Start
    ''' in this class is in InvokeOnlineTimeAndIdleTimeNow; its Elapsed handler runs on a
    ''' thread-pool thread.
    ''' </summary>
    Public WithEvents ReportIdleAndOnlineTimeTimer As New Timers.Timer(600000) '10 minute intervals...

    ''' <summary>
    ''' Reports a sample immediately. Stop then Start restarts the countdown, so the next timed
    ''' sample comes a full ten minutes after this one instead of soon after, which would give a
    ''' tiny delta. The handler ignores its arguments, so Nothing is passed.
    ''' </summary>
    Public Sub InvokeOnlineTimeAndIdleTimeNow()
        Try
            ReportIdleAndOnlineTimeTimer.Stop()
            ReportIdleAndOnlineTimeTimer.Start()
            ReportIdleAndOnlineTimeTimer_Elapsed(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passes the request up unchanged; since returnedData is ByRef on both events, whatever the
    ''' host assigns flows straight back to clsReports.
    ''' </summary>
    Private Sub Reports_ReportDataNeeded(ByVal dataToSend As String, ByRef returnedData As String) Handles Reports.ReportDataNeeded
        RaiseEvent ReportDataNeeded(dataToSend, returnedData)
    End Sub

    ''' <summary>
    ''' Each ClientSide getter resets its own baseline, so every call reports only the seconds since
    ''' the last call. The lock keeps the two reads together when the timer thread and
    ''' InvokeOnlineTimeAndIdleTimeNow run at once; the event is raised after the lock is released
    ''' so a slow handler does not hold it. Any exception is swallowed and no event is raised.
    ''' </summary>
    Private Sub ReportIdleAndOnlineTimeTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles ReportIdleAndOnlineTimeTimer.Elapsed
        Try
            Dim l_Idle, l_Online As Long
            SyncLock ClientSide
                l_Idle = ClientSide.GetIdleTimeSinceLastUpdate
                l_Online = ClientSide.GetSystemOnlineTimeSinceLastUpdate
            End SyncLock
            RaiseEvent IdleTimeAndOnlineTime(l_Idle, l_Online)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores logs under LogFileLocation\&lt;date&gt;\&lt;computer&gt;.txt, keeping only the
    ''' current date in m_ComputerList and reading other dates from disk on demand.
    ''' </summary>
    Public Class clsServerSide
        ''' <summary>
        ''' Captured once when the object is created; it only changes through the TodaysDate setter.
        ''' </summary>
        Private m_TodaysDate As String = Now.ToString("yyyy-MM-dd")
        ''' <summary>
        ''' Defaults to the application's base folder, which is also where
        ''' GetListOfAvailableDatesInRange looks for date folders.
        ''' </summary>
        Private m_LogFileLocation As String = System.AppDomain.CurrentDomain.BaseDirectory
        Private m_ComputerList As New List(Of clsComputerLogs)

        Public Property TodaysDate As String
            Get
                Return m_TodaysDate
            End Get
            Set(ByVal value As String)
                ' A new date first flushes and clears the list. SaveTodaysLogs reads m_TodaysDate,
                ' and the assignment below comes after it, so the flushed logs land in the old
                ' date's folder. Setting the same date (compared as text) does nothing.
                If value = m_TodaysDate Then
                    '...all good...
                Else
                    '...it's change so save whatever we have...
                    SaveTodaysLogs(True)
                End If
                m_TodaysDate = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the live list, so changes made by callers are what SaveTodaysLogs later writes.
        ''' </summary>
        Public ReadOnly Property ComputerList As List(Of clsComputerLogs)
            Get
                Return m_ComputerList
            End Get
        End Property

        Public Property LogFileLocation As String
            Get
                Return m_LogFileLocation
            End Get
            Set(ByVal value As String)
                m_LogFileLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Reads every matching computer file in one date folder. An empty date means the current
        ''' date; an empty computer name means all files. Results go into p_UseThisListOfComputers,
        ''' or into m_ComputerList when that is Nothing, and are appended without checking for
        ''' computers already present. A missing folder adds nothing, and a file that fails to read
        ''' is skipped.
        ''' </summary>
        Public Sub LoadTodaysLogs(ByVal p_UseThisDate As String, ByRef p_UseThisListOfComputers As List(Of clsComputerLogs), ByVal p_UseThisComputerName As String)
            Try
                If String.IsNullOrEmpty(p_UseThisDate) Then p_UseThisDate = m_TodaysDate
                '...load up any todays logs into memory...
                Dim l_String As String = Path.Combine(m_LogFileLocation, p_UseThisDate)

                If System.IO.Directory.Exists(l_String) Then

                    Dim l_DirectoryInfo As New DirectoryInfo(l_String)
                    Dim l_fi As System.IO.FileInfo() = l_DirectoryInfo.GetFiles()

                    Dim l_FileData() As String
                    Dim l_ComputerLogs As clsComputerLogs = Nothing
                    Dim l_ComputerName As String = ""
                    Dim l_GotThisComputer As Boolean = False

                    For Each l_Inner_fi As System.IO.FileInfo In l_fi
                        ' The test looks for ".TXT" anywhere in the upper-cased full path; the
                        ' name then loses its last four characters, which turns "PC01.txt" into
                        ' "PC01".
                        If l_Inner_fi.FullName.ToUpper.Contains(".TXT") Then
                            Try
                                l_ComputerName = l_Inner_fi.Name.Remove(l_Inner_fi.Name.Length - 4, 4)
                                l_GotThisComputer = False
                                If String.IsNullOrEmpty(p_UseThisComputerName) Then
                                    l_GotThisComputer = True
                                ElseIf l_ComputerName Like p_UseThisComputerName Then
                                    l_GotThisComputer = True
                                Else
                                    l_GotThisComputer = False
                                End If

                                If l_GotThisComputer Then
                                    l_ComputerLogs = New clsComputerLogs(l_ComputerName, p_UseThisDate)
                                    ' The file is split on CRLF; the CRLF that ends the last
                                    ' record leaves an empty final element, which the next check
                                    ' skips.
                                    l_FileData = Split(System.IO.File.ReadAllText(l_Inner_fi.FullName), Chr(13) & Chr(10))
                                    For l_Looper As Integer = 0 To l_FileData.Length - 1
                                        If String.IsNullOrEmpty(l_FileData(l_Looper)) Then
                                            '...empty line so ignore...
                                        Else
                                            ' AddLog folds IdleTime and TimeOnline records into
                                            ' the running totals and appends every other record,
                                            ' so loading rebuilds the object as it was saved.
                                            l_ComputerLogs.AddLog(New clsComputerLogs.clsComputerLog(l_FileData(l_Looper)))
                                        End If
                                    Next
                                    ' AddLog marked the object changed; clearing the flag stops
                                    ' SaveTodaysLogs rewriting a file that was only read.
                                    l_ComputerLogs.HasChanges = False

                                    If p_UseThisListOfComputers Is Nothing Then
                                        m_ComputerList.Add(l_ComputerLogs)
                                    Else
                                        p_UseThisListOfComputers.Add(l_ComputerLogs)
                                    End If
                                    l_ComputerLogs = Nothing
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Writes each changed computer to &lt;LogFileLocation&gt;\&lt;current
        ''' date&gt;\&lt;name&gt;.txt, creating the folder first. The indexer is called with False
        ''' so no date line goes into the file, keeping every line a record that LoadTodaysLogs can
        ''' parse. With p_ClearAllData the list is emptied afterwards.
        ''' </summary>
        Public Sub SaveTodaysLogs(ByVal p_ClearAllData As Boolean)
            Try
                '...this is where we save logs...
                Dim l_StringToSaveTo As String = Path.Combine(m_LogFileLocation, m_TodaysDate)
                If Not System.IO.Directory.Exists(l_StringToSaveTo) Then System.IO.Directory.CreateDirectory(l_StringToSaveTo)

                For Looper As Integer = 0 To m_ComputerList.Count - 1
                    If m_ComputerList(Looper).HasChanges Then
                        Try
                            Dim l_FileToSaveTo As String = Path.Combine(l_StringToSaveTo, m_ComputerList(Looper).ComputerName & ".txt")
                            ' A computer name that contains folder separators or ".." would
                            ' resolve outside the date folder; such entries are skipped and keep
                            ' HasChanges set.
                            If Not IsFileDirectlyInFolder(l_StringToSaveTo, l_FileToSaveTo) Then Continue For
                            System.IO.File.WriteAllText(l_FileToSaveTo, m_ComputerList(Looper)(False))
                            ' The flag is cleared only after WriteAllText returns, so an entry
                            ' whose write threw stays marked and is written again on the next
                            ' save.
                            m_ComputerList(Looper).HasChanges = False
                        Catch ex As Exception

                        End Try
                    End If
                Next

                ' Clearing runs after the loop whatever the outcome of each write, so with True
                ' the list is empty afterwards in every case.
                If p_ClearAllData Then
                    m_ComputerList.Clear()
                End If
            Catch ex As Exception
                '...error sending...
            End Try
        End Sub

        ''' <summary>
        ''' Both paths are made absolute and stripped of trailing separators, then compared
        ''' ordinally without case. For folder C:\Logs\D and file C:\Logs\D\..\x.txt the parent
        ''' resolves to C:\Logs, so the result is False. A file path with no parent gives Nothing
        ''' and also False.
        ''' </summary>
        Private Function IsFileDirectlyInFolder(ByVal p_Folder As String, ByVal p_File As String) As Boolean
            Dim l_Folder As String = Path.GetFullPath(p_Folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Dim l_Parent As String = Path.GetDirectoryName(Path.GetFullPath(p_File))
            If l_Parent Is Nothing Then Return False
            l_Parent = l_Parent.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Return String.Compare(l_Folder, l_Parent, StringComparison.OrdinalIgnoreCase) = 0
        End Function

        ''' <summary>
        ''' Parses one Chr(1)-delimited record and adds it to the computer it names, matched without
        ''' case. A record with no computer name is dropped, and an unseen name gets a new entry
        ''' with an empty date, which does not matter because saving uses the current date folder.
        ''' </summary>
        Public Sub AddLog(ByVal p_LogData As String)
            Try
                '...add data to computer list, but will need to know which computer it's for...
                Dim l_Log As New clsComputerLogs.clsComputerLog(p_LogData)
                Dim l_FoundComputer As Boolean = False

                '...invalid packet so bin it...
                If String.IsNullOrEmpty(l_Log.ComputerName) Then Exit Sub

                For Looper As Integer = 0 To m_ComputerList.Count - 1
                    If String.Compare(m_ComputerList(Looper).ComputerName, l_Log.ComputerName, True) = 0 Then
                        '...got it...
                        l_FoundComputer = True
                        m_ComputerList(Looper).AddLog(l_Log)
                        l_Log = Nothing
                        Exit For
                    End If
                Next

                If Not l_FoundComputer Then ' new computer added...
                    Dim l_NewComputer As New clsComputerLogs(l_Log.ComputerName, "")
                    m_ComputerList.Add(l_NewComputer)
                    l_NewComputer.AddLog(l_Log)
                    l_Log = Nothing
                    l_NewComputer = Nothing
                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Answers the request string built by clsReports.GetReportData: start date, end date and
        ''' computer filter separated by Chr(1). Fewer than three fields makes the indexing throw,
        ''' which returns an empty string, the same answer as no data.
        ''' </summary>
        Public Function GetDataForReport(ByVal p_Data As String) As String
            Try
                Dim l_SplitIncData() As String = p_Data.Split(Chr(1))
                Return CompressString(GetAvailableComputerLogsAsString(l_SplitIncData(0), l_SplitIncData(1), l_SplitIncData(2)))
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Builds the report text from disk only: each date folder in range is loaded into a fresh
        ''' list, so m_ComputerList and its unsaved records are not included. Each computer block
        ''' comes from the indexer with True, so its first line is the date, and ends with Chr(2).
        ''' </summary>
        Private Function GetAvailableComputerLogsAsString(ByVal p_StartDate As String, ByVal p_EndDate As String, ByVal p_ComputerName As String) As String
            Try
                Dim l_ComputerLogs As New StringBuilder
                Dim l_ListOfDates As List(Of String) = Me.GetListOfAvailableDatesInRange(p_StartDate, p_EndDate)
                Dim l_ListOfComputerLogs As List(Of clsComputerLogs)

                For Looper As Integer = 0 To l_ListOfDates.Count - 1
                    Try
                        l_ListOfComputerLogs = New List(Of clsComputerLogs)
                        Me.LoadTodaysLogs(l_ListOfDates(Looper), l_ListOfComputerLogs, p_ComputerName)
                        Try
                            For Looper2 As Integer = 0 To l_ListOfComputerLogs.Count - 1
                                ' Every block, including the last, is followed by Chr(2); the
                                ' empty piece this leaves at the end is skipped by GetReportData.
                                l_ComputerLogs.Append(l_ListOfComputerLogs(Looper2)(True) & Chr(2))
                            Next
                        Catch ex As Exception

                        End Try
                        l_ListOfComputerLogs = Nothing
                    Catch ex As Exception

                    End Try
                Next
                Return l_ComputerLogs.ToString
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Same walk over dates as GetAvailableComputerLogsAsString, but it returns the parsed
        ''' objects, one per computer per date, rather than text.
        ''' </summary>
        Private Function GetAvailableComputerLogs(ByVal p_StartDate As String, ByVal p_EndDate As String, ByVal p_ComputerName As String) As List(Of clsComputerLogs)
            Dim l_ReturnList As New List(Of clsComputerLogs)

            Try
                Dim l_ListOfDates As List(Of String) = Me.GetListOfAvailableDatesInRange(p_StartDate, p_EndDate)
                Dim l_ListOfComputerLogs As List(Of clsComputerLogs)

                For Looper As Integer = 0 To l_ListOfDates.Count - 1
                    Try
                        l_ListOfComputerLogs = New List(Of clsComputerLogs)
                        Me.LoadTodaysLogs(l_ListOfDates(Looper), l_ListOfComputerLogs, p_ComputerName)
                        l_ReturnList.AddRange(l_ListOfComputerLogs)
                    Catch ex As Exception

                    End Try
                    l_ListOfComputerLogs = Nothing
                Next
            Catch ex As Exception

            End Try

            Return l_ReturnList
        End Function

        ''' <summary>
        ''' Returns names of the immediate subfolders of m_LogFileLocation that parse as dates and
        ''' fall within the range, both ends inclusive at day level. For a range from day 1 to day
        ''' 3, a folder for day 2 gives DateDiff from start &gt;= 0 and DateDiff from end &lt;= 0,
        ''' so it is kept. If either bound cannot be converted by CDate, each folder's test throws
        ''' and is skipped, giving an empty list. The order is that of GetDirectories.
        ''' </summary>
        Private Function GetListOfAvailableDatesInRange(ByVal p_StartDate As String, ByVal p_EndDate As String) As List(Of String)
            Dim l_ReturnList As New List(Of String)
            Try
                '...return a list of available dates for which there are logs in...
                Dim l_FolderObject As New DirectoryInfo(m_LogFileLocation)
                Dim l_ListOfDirectoryInfos() As DirectoryInfo = l_FolderObject.GetDirectories

                For Each l_DirectoryInfo As DirectoryInfo In l_ListOfDirectoryInfos
                    Try
                        If IsDate(l_DirectoryInfo.Name) Then
                            If DateDiff(DateInterval.Day, CDate(p_StartDate), CDate(l_DirectoryInfo.Name)) >= 0 And DateDiff(DateInterval.Day, CDate(p_EndDate), CDate(l_DirectoryInfo.Name)) <= 0 Then
                                l_ReturnList.Add(l_DirectoryInfo.Name)
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
            Return l_ReturnList
        End Function

        ''' <summary>
        ''' Turns the text into UTF-8 bytes, gzips them in memory and returns the result as Base64
        ''' so it can travel as a string. Empty input returns empty. If anything fails the original
        ''' text is returned, and DecompressString likewise hands back text it cannot decode, so
        ''' uncompressed replies still get through.
        ''' </summary>
        Private Function CompressString(ByVal pString As String) As String
            '...compress string for passing over the network...

            Dim l_memoryStream As MemoryStream = Nothing
            Dim l_gzipStream As GZipStream = Nothing

            Try
                If pString = "" Then
                    Return ""
                End If

                Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(pString)
                l_memoryStream = New MemoryStream()


                l_gzipStream = New GZipStream(l_memoryStream, CompressionMode.Compress)
                l_gzipStream.Write(buffer, 0, buffer.Length)

                ' The gzip stream must be closed before reading the buffer so its final block and
                ' footer are written; closing it also closes the MemoryStream, and ToArray still
                ' works on a closed MemoryStream.
                l_gzipStream.Close()

                Dim l_CompressedString As String = Convert.ToBase64String(l_memoryStream.ToArray)

                Return l_CompressedString
            Catch e As Exception
                '...failed so just send uncompressed...
                Return pString
            Finally
                ' Runs after either return; a second Close or Dispose on these streams has no
                ' further effect, and any error here is ignored.
                Try
                    If Not l_memoryStream Is Nothing Then
                        l_memoryStream.Close()
                        l_memoryStream.Dispose()
                        l_memoryStream = Nothing
                    End If
                    If Not l_gzipStream Is Nothing Then
                        l_gzipStream.Close()
                        l_gzipStream.Dispose()
                        l_gzipStream = Nothing
                    End If
                Catch ex2 As Exception

                End Try
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Measures idle and powered-on seconds for this machine using the high-resolution performance
    ''' counter, returning them as deltas since the previous read.
    ''' </summary>
    Public Class clsClientSide
        '...find system idle time for this windows session...
        Private m_LastIdleAt As Long = 0
        '...find last time the system was kicked into life...
        Private m_LastSystemUpTime As Long
        '...how long before we declare the PC is idle - 10 minutes...
        Private m_HowLongBeforePCgoesIdle As Long = 600

        ''' <summary>
        ''' A ByRef Long matches the 64-bit value these Windows functions write through their
        ''' pointer argument.
        ''' </summary>
        Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Integer
        Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Integer


        ''' <summary>
        ''' Sets the online baseline so the first GetSystemOnlineTimeSinceLastUpdate measures from
        ''' construction.
        ''' </summary>
        Public Sub New()
            m_LastSystemUpTime = SystemUpTime()
        End Sub

        ''' <summary>
        ''' m_LastIdleAt doubles as the state flag: zero means active, any positive value is the
        ''' uptime second from which idle time is counted.
        ''' </summary>
        Public ReadOnly Property IsIdle As Boolean
            Get
                If m_LastIdleAt > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns True only when the state actually changes. Going idle backdates the start by the
        ''' 600-second threshold, because the machine has already been idle that long when this is
        ''' called; at uptime 5000 the start becomes 4400. Before 600 seconds of uptime the result
        ''' would be negative, so it is forced to 1 to keep it non-zero. Calling idle again leaves
        ''' the start alone and returns False.
        ''' </summary>
        Public Function SetIsIdle(ByVal p_IsIdle As Boolean) As Boolean
            If p_IsIdle Then
                '...if at 0 then change...
                If m_LastIdleAt = 0 Then
                    m_LastIdleAt = SystemUpTime() - m_HowLongBeforePCgoesIdle '...so we don't need to wait for next 10 minute update...
                    If m_LastIdleAt < 0 Then m_LastIdleAt = 1
                    Return True
                End If
                Return False
            Else
                If m_LastIdleAt = 0 Then Return False
                m_LastIdleAt = 0
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns 0 while active. While idle it returns seconds since the idle start or the
        ''' previous sample and moves the baseline to now, so idle at 4400 sampled at 5000 gives
        ''' 600, and a sample at 5600 gives another 600.
        ''' </summary>
        Public Function GetIdleTimeSinceLastUpdate() As Long
            If m_LastIdleAt = 0 Then Return 0
            Dim l_CurrentIdleTime As Long = SystemUpTime()
            Dim l_ReturnValue As Long = l_CurrentIdleTime - m_LastIdleAt
            m_LastIdleAt = l_CurrentIdleTime
            Return l_ReturnValue
        End Function

        ''' <summary>
        ''' Same delta-and-reset approach as idle time, but always counted: the result is the
        ''' seconds since construction or the previous call.
        ''' </summary>
        Public Function GetSystemOnlineTimeSinceLastUpdate() As Long
            Dim l_CurrentTime As Long = SystemUpTime()
            Dim l_ReturnValue As Long = l_CurrentTime - m_LastSystemUpTime
            m_LastSystemUpTime = l_CurrentTime
            Return l_ReturnValue
        End Function

        ''' <summary>
        ''' Counter ticks divided by ticks per second gives seconds since the counter started. The
        ''' Double quotient is converted to Long by rounding, so a quotient of 2.5 becomes 2. A
        ''' frequency of zero gives a quotient that cannot convert to Long, which throws and returns
        ''' 0.
        ''' </summary>
        Private Function SystemUpTime() As Long
            '...returns number of seconds windows has been up.
            Dim freq, ct As Long

            Try
                QueryPerformanceCounter(ct)
                QueryPerformanceFrequency(freq)

                Return ct / freq
            Catch ex As Exception
                Return 0
            End Try

        End Function
    End Class

    ''' <summary>
    ''' Fetches stored logs through the ReportDataNeeded event, aggregates them and fills a
    ''' DevComponents AdvTree.
    ''' </summary>
    Public Class clsReports
        Public Event ReportDataNeeded(dataToSend As String, ByRef returnedData As String)
        Private m_RefToParent As clsComputerLogging = Nothing

        Public Sub New(ByRef p_RefToParent As clsComputerLogging)
            m_RefToParent = p_RefToParent
        End Sub

        ''' <summary>
        ''' Dispatches on the report type. p_MoneyWasted is passed as the seconds accumulator of
        ''' Report_ComputerLogons, so it receives seconds added to whatever the caller passed in,
        ''' not an amount of money.
        ''' </summary>
        Public Sub DoReport(ByRef p_Treeview As AdvTree, ByRef p_MoneyWasted As Long, ByVal p_ReportType As ComputerReportType, ByVal p_StartDate As String, ByVal p_EndDate As String, ByVal p_ComputerName As String, ByVal p_Username As String, ByVal p_CostPerUnitEnergyInPence As Integer, ByVal p_AveragePowerConsumptionInWatts As Integer)
            '...this will ask for the report we want for the range specified...
            Select Case p_ReportType
                Case ComputerReportType.Report_ComputerLogons
                    Report_ComputerLogons(p_Treeview, p_MoneyWasted, p_StartDate, p_EndDate, p_ComputerName, p_Username, p_CostPerUnitEnergyInPence, p_AveragePowerConsumptionInWatts)

                Case Else

            End Select
        End Sub

        ''' <summary>
        ''' Gets one clsComputerLogs per computer per date, records per-date totals and per-user
        ''' figures in a clsReport_ComputerLogons, merges each computer's dates into one entry, then
        ''' rebuilds the tree columns and rows. The money column and p_TimeWasted count either the
        ''' whole powered-on time of an unused computer or the idle time of a used one.
        ''' </summary>
        Private Sub Report_ComputerLogons(ByRef p_Treeview As AdvTree, ByRef p_TimeWasted As Long, ByVal p_StartDate As String, ByVal p_EndDate As String, ByVal p_ComputerName As String, ByVal p_Username As String, ByVal p_CostPerUnitEnergyInPence As Integer, p_AveragePowerConsumptionInWatts As Integer)
            Dim l_ListOfComputers As List(Of clsComputerLogs) = GetReportData(p_StartDate, p_EndDate, p_ComputerName)
            Dim l_ReportEngine As New clsReports.clsReport_ComputerLogons
            Dim l_Node As Node
            Dim l_UserNode As Node
            Dim l_NodeCell As Cell
            Dim l_UserCell As Cell

            For Looper As Integer = 0 To l_ListOfComputers.Count - 1
                With l_ListOfComputers(Looper)
                    ' Keyed by computer and date, so a computer seen on three dates produces three
                    ' entries here, merged further down.
                    l_ReportEngine.AddComputerToLogons(.DateOfLog, .ComputerName, .TimeOnline, .IdleTime)
                    Dim l_LogonsWithThisComputer As List(Of String) = .GetLogons
                    Dim l_NumberOfLogons As Integer = 0
                    Dim l_LoggedOnTimeInSeconds As Long = 0
                    Dim l_IdleTimeInSeconds As Long = 0
                    Dim l_IdleTimeEstimated As Boolean = False
                    Dim l_LoggedOnTimeEstimated As Boolean = False

                    ' GetIdleAndLoggedOnTime adds into its ByRef arguments, so they are zeroed for
                    ' every user, otherwise one user's totals would carry into the next.
                    For Looper2 As Integer = 0 To l_LogonsWithThisComputer.Count - 1
                        l_NumberOfLogons = 0
                        l_LoggedOnTimeInSeconds = 0
                        l_IdleTimeInSeconds = 0
                        l_IdleTimeEstimated = False
                        l_LoggedOnTimeEstimated = False
                        l_ListOfComputers(Looper).GetIdleAndLoggedOnTime(l_LogonsWithThisComputer(Looper2), l_IdleTimeInSeconds, l_LoggedOnTimeInSeconds, l_NumberOfLogons, l_IdleTimeEstimated, l_LoggedOnTimeEstimated)
                        '...for each user add to total logons for this computer...
                        l_ReportEngine.AddUserToLogons(.DateOfLog, .ComputerName, l_LogonsWithThisComputer(Looper2), l_NumberOfLogons, l_LoggedOnTimeInSeconds, l_IdleTimeInSeconds, l_LoggedOnTimeEstimated, l_IdleTimeEstimated)
                    Next
                End With
            Next

            '...but this report combines totals per computer whereas some computers appear on two dates etc so will have multiple entries - but we only want one entry per computer, 
            '   not one entry per computer per day...

            For Looper As Integer = 0 To l_ReportEngine.ComputerList.Count - 1
                ' Folds every later entry with the same computer name (ignoring case) into the
                ' first and sets it to Nothing, so each computer ends up with one entry. PC01 with
                ' 3600 online seconds on one date and 1800 on another becomes one entry with 5400.
                ' User lists are appended, not merged, so a user seen on two dates becomes two
                ' child rows.
                If l_ReportEngine.ComputerList(Looper) Is Nothing Then Continue For

                For Looper2 As Integer = 0 To l_ReportEngine.ComputerList.Count - 1
                    If l_ReportEngine.ComputerList(Looper2) Is Nothing Then Continue For

                    If Not Looper = Looper2 AndAlso String.Compare(l_ReportEngine.ComputerList(Looper).ComputerName, l_ReportEngine.ComputerList(Looper2).ComputerName, True) = 0 Then
                        With l_ReportEngine.ComputerList(Looper)
                            .OnlineTime += l_ReportEngine.ComputerList(Looper2).OnlineTime
                            .TimeIdle += l_ReportEngine.ComputerList(Looper2).TimeIdle
                            .TotalLogons += l_ReportEngine.ComputerList(Looper2).TotalLogons
                            l_ReportEngine.ComputerList(Looper).UserList.AddRange(l_ReportEngine.ComputerList(Looper2).UserList)
                        End With
                        l_ReportEngine.ComputerList(Looper2) = Nothing
                    End If
                Next

            Next

            '...report time...
            p_Treeview.BeginUpdate()
            ' The tree is rebuilt from scratch on every run, columns included, between BeginUpdate
            ' and EndUpdate to avoid a redraw per change.
            p_Treeview.Nodes.Clear()
            p_Treeview.Columns.Clear()

            ' Six columns, matching the cells each computer row adds after its text: logons, time
            ' used, idle, powered on, wasted.
            Dim l_Column As New ColumnHeader
            l_Column.Text = "Computer (Username)"
            l_Column.Width.Absolute = 150
            p_Treeview.Columns.Add(l_Column)
            l_Column = Nothing

            l_Column = New ColumnHeader
            l_Column.Text = "Logons"
            l_Column.Width.Absolute = 150
            p_Treeview.Columns.Add(l_Column)
            l_Column = Nothing

            l_Column = New ColumnHeader
            l_Column.Text = "Time Logged On"
            l_Column.Width.Absolute = 150
            p_Treeview.Columns.Add(l_Column)
            l_Column = Nothing

            l_Column = New ColumnHeader
            l_Column.Text = "Time Idle"
            l_Column.Width.Absolute = 150
            p_Treeview.Columns.Add(l_Column)
            l_Column = Nothing

            l_Column = New ColumnHeader
            l_Column.Text = "Time Turned On"
            l_Column.Width.Absolute = 150
            p_Treeview.Columns.Add(l_Column)
            l_Column = Nothing

            l_Column = New ColumnHeader
            l_Column.Text = "Wasted £/$"
            l_Column.Width.Absolute = 150
            p_Treeview.Columns.Add(l_Column)
            l_Column = Nothing

            ' All columns were created 150 wide; the four time and count columns are then narrowed
            ' to 100, leaving the first and last at 150.
            p_Treeview.Columns(1).Width.Absolute = 100
            p_Treeview.Columns(2).Width.Absolute = 100
            p_Treeview.Columns(3).Width.Absolute = 100
            p_Treeview.Columns(4).Width.Absolute = 100

            For Each l_reportComputerlogon As clsReport_ComputerLogons.clsReport_ComputerLogon In l_ReportEngine.ComputerList
                ' Entries emptied during the merge are skipped. The next step caps idle time at
                ' online time so the wasted figure never exceeds the powered-on time.
                If l_reportComputerlogon Is Nothing Then Continue For

                '...this is the holy grail, we know all about the specified computer for all users over all dates...
                If l_reportComputerlogon.TimeIdle > l_reportComputerlogon.OnlineTime Then
                    '...this is no good so change to online time...
                    l_reportComputerlogon.TimeIdle = l_reportComputerlogon.OnlineTime
                End If

                l_Node = New Node
                l_Node.Text = l_reportComputerlogon.ComputerName
                l_Node.Tag = l_reportComputerlogon
                ' Tag keeps the whole aggregate so a host can read it back from the node. TimeUsed
                ' is the sum of the users' logged-on seconds, computed on each read.
                l_NodeCell = New Cell(CStr(l_reportComputerlogon.TotalLogons))
                l_Node.Cells.Add(l_NodeCell)
                l_NodeCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.TimeUsed))
                l_Node.Cells.Add(l_NodeCell)
                l_NodeCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.TimeIdle))
                l_Node.Cells.Add(l_NodeCell)
                l_NodeCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.OnlineTime))
                l_Node.Cells.Add(l_NodeCell)
                ' A computer with no logons counts its entire powered-on time as waste; one with
                ' logons but no idle shows a blank cell; otherwise its idle time counts. Only the
                ' first and third cases add to p_TimeWasted.
                If l_reportComputerlogon.TotalLogons = 0 Then
                    '...was not used at all...
                    p_TimeWasted += l_reportComputerlogon.OnlineTime
                    l_NodeCell = New Cell(ConvertTimeToMoney(p_AveragePowerConsumptionInWatts, p_CostPerUnitEnergyInPence, l_reportComputerlogon.OnlineTime) & " (due to not being used)")
                ElseIf l_reportComputerlogon.TimeIdle = 0 Then
                    '...usage perfect..
                    l_NodeCell = New Cell("")
                Else
                    p_TimeWasted += l_reportComputerlogon.TimeIdle
                    l_NodeCell = New Cell(ConvertTimeToMoney(p_AveragePowerConsumptionInWatts, p_CostPerUnitEnergyInPence, l_reportComputerlogon.TimeIdle) & " (due to PC being idle)")
                End If

                l_Node.Cells.Add(l_NodeCell)
                '...for each user found...
                For Looper As Integer = 0 To l_reportComputerlogon.UserList.Count - 1
                    ' Each user row shows logons, logged-on time and idle time, then a blank cell
                    ' under the powered-on column and nothing under the wasted column.
                    l_UserNode = New Node
                    l_UserNode.Text = l_reportComputerlogon.UserList(Looper).UserName
                    l_UserCell = New Cell(CStr(l_reportComputerlogon.UserList(Looper).TotalLogons))
                    l_UserNode.Cells.Add(l_UserCell)

                    ' Logons with zero logged-on seconds mean no session was closed by a logoff,
                    ' shutdown or startup, so the time is shown as unknown instead of 00:00:00.
                    If l_reportComputerlogon.UserList(Looper).TimeUsed = 0 And l_reportComputerlogon.UserList(Looper).TotalLogons > 0 Then
                        '...if it is zero then there is no logon logged for some date this app was not running, hence can use startup log instead...
                        l_UserCell = New Cell("Unknown (or still logged on)")
                    Else
                        If l_reportComputerlogon.UserList(Looper).LoggedOnTimeIsEstimate Then
                            l_UserCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.UserList(Looper).TimeUsed) & " (estimate)")
                        Else
                            l_UserCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.UserList(Looper).TimeUsed))
                        End If
                    End If

                    l_UserNode.Cells.Add(l_UserCell)
                    ' The estimate flags come from GetIdleAndLoggedOnTime, set when a period was
                    ' closed by a logoff, shutdown or startup record instead of a direct return to
                    ' activity.
                    If l_reportComputerlogon.UserList(Looper).IdleTimeIsEstimate Then
                        '...because it's used a time that the pc was shutdown and pause from when the PC was shutdown until now, when it was turned on again...
                        l_UserCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.UserList(Looper).TimeIdle) & " (estimate)")
                    Else
                        l_UserCell = New Cell(ConvertSecondsToHMS(l_reportComputerlogon.UserList(Looper).TimeIdle))
                    End If

                    l_UserNode.Cells.Add(l_UserCell)
                    ' Blank cell under "Time Turned On", which is only filled for computer rows.
                    l_UserCell = New Cell("")
                    l_UserNode.Cells.Add(l_UserCell)
                    l_Node.Nodes.Add(l_UserNode)
                    l_UserNode = Nothing
                Next

                p_Treeview.Nodes.Add(l_Node)
                l_Node = Nothing
            Next

            p_Treeview.EndUpdate()
        End Sub

        ''' <summary>
        ''' Watts times hours over 1000 gives kWh, times the unit price in pence over 100 gives
        ''' pounds. For 100 W, 15p and 7200 s: 2 h, 0.2 kWh, 0.2 x 0.15 = 0.03, formatted as
        ''' "0.030".
        ''' </summary>
        Private Function ConvertTimeToMoney(ByVal p_PowerInWatts As Integer, p_CostPerUnitInPence As Integer, ByVal p_TimeInSeconds As Long) As String
            Dim l_TimeInHours As Double = (p_TimeInSeconds / 60) / 60
            Dim l_CostInPounds As Double = ((p_PowerInWatts * l_TimeInHours) / 1000) * (p_CostPerUnitInPence / 100)
            Return FormatNumber(l_CostInPounds, 3)
        End Function

        ''' <summary>
        ''' -1 is the "unknown" marker that GetIdleAndLoggedOnTime returns for unfinished idle time.
        ''' From one day upwards the day count is spelled out, so 90061 seconds gives "1 days and
        ''' 01:01:01"; shorter spans give "hh:mm:ss".
        ''' </summary>
        Private Function ConvertSecondsToHMS(ByVal p_Seconds As Long) As String
            If p_Seconds = -1 Then Return "unknown"
            Dim l_TimeSpan As New TimeSpan(TimeSpan.TicksPerSecond * p_Seconds)
            Dim l_ReturnString As String = ""
            If l_TimeSpan.Ticks >= TimeSpan.TicksPerDay Then
                l_ReturnString = l_TimeSpan.Days & " days and " & l_TimeSpan.Hours.ToString("00") & ":" & l_TimeSpan.Minutes.ToString("00") & ":" & l_TimeSpan.Seconds.ToString("00")
            Else
                l_ReturnString = l_TimeSpan.Hours.ToString("00") & ":" & l_TimeSpan.Minutes.ToString("00") & ":" & l_TimeSpan.Seconds.ToString("00")
            End If
            Return l_ReturnString
        End Function

        ''' <summary>
        ''' Sends start, end and computer filter joined by Chr(1) and waits for the event handler to
        ''' fill l_ReportData synchronously. With no handler, or one that leaves it empty, the
        ''' report is empty. Otherwise the reply is decompressed, split on Chr(2), and each
        ''' non-empty block is parsed by the clsComputerLogs string constructor.
        ''' </summary>
        Private Function GetReportData(ByVal p_StartDate As String, ByVal p_EndDate As String, ByVal p_ComputerName As String) As List(Of clsComputerLogs)
            Dim l_ReturnList As New List(Of clsComputerLogs)
            Dim l_SendString As String = p_StartDate & Chr(1) & p_EndDate & Chr(1) & p_ComputerName
            Dim l_ReportData As String = ""
            RaiseEvent ReportDataNeeded(l_SendString, l_ReportData)
            If l_ReportData.Length = 0 Then
                '...empty...
                Return l_ReturnList
            End If
            '...this has been sent across the network as compressed...
            l_ReportData = Me.DecompressString(l_ReportData)
            Dim l_SplitData() As String = l_ReportData.Split(Chr(2))

            For Looper As Integer = 0 To l_SplitData.Length - 1
                If String.IsNullOrEmpty(l_SplitData(Looper)) Then Continue For
                l_ReturnList.Add(New clsComputerLogs(l_SplitData(Looper)))
            Next

            Return l_ReturnList
        End Function

        ''' <summary>
        ''' Reverses CompressString: Base64 to bytes, gunzip, read as UTF-8. Empty input returns
        ''' empty, and input that is not valid Base64 or gzip comes back unchanged.
        ''' </summary>
        Public Function DecompressString(ByVal pString As String) As String
            If pString = "" Then
                Return ""
            End If

            Dim l_memoryStream As MemoryStream = Nothing
            Dim l_gzipStream As GZipStream = Nothing

            Try

                Dim buffer As Byte() = Convert.FromBase64String(pString)
                l_memoryStream = New MemoryStream(buffer)


                l_gzipStream = New GZipStream(l_memoryStream, CompressionMode.Decompress)

                Dim l_Streamreader As New System.IO.StreamReader(l_gzipStream, System.Text.Encoding.UTF8)
                Dim uncompressedString As String = l_Streamreader.ReadToEnd()
                l_Streamreader.Close()
                l_Streamreader.Dispose()

                l_gzipStream.Close()
                l_memoryStream.Close()
                l_gzipStream.Dispose()
                l_memoryStream.Dispose()

                Return uncompressedString
            Catch e As Exception
                '...failed so just send uncompressed...
                Return pString
            Finally
                ' Repeats the cleanup for the failure path; on success the streams are already
                ' closed and closing them again has no effect.
                Try
                    If Not l_memoryStream Is Nothing Then
                        l_memoryStream.Close()
                        l_memoryStream.Dispose()
                    End If
                    If Not l_gzipStream Is Nothing Then
                        l_gzipStream.Close()
                        l_gzipStream.Dispose()
                    End If
                Catch ex2 As Exception
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Collects report rows, one per computer per date until Report_ComputerLogons merges them
        ''' by computer.
        ''' </summary>
        Public Class clsReport_ComputerLogons
            Public ComputerList As New List(Of clsReport_ComputerLogon)

            ''' <summary>
            ''' An existing computer-and-date pair has its online and idle totals replaced, not
            ''' added to; otherwise a new entry is created with no users and no logons. Both
            ''' comparisons ignore case and are always both evaluated.
            ''' </summary>
            Public Sub AddComputerToLogons(ByVal p_DateUsed As String, ByVal p_ComputerName As String, ByVal p_OnlineTime As Long, ByVal p_IdleTime As Long)
                For Looper As Integer = 0 To ComputerList.Count - 1
                    If String.Compare(ComputerList(Looper).ComputerName, p_ComputerName, True) = 0 And String.Compare(ComputerList(Looper).DateUsed, p_DateUsed, True) = 0 Then
                        '...got Computer and date combination already so update it...
                        ComputerList(Looper).OnlineTime = p_OnlineTime
                        ComputerList(Looper).TimeIdle = p_IdleTime
                        ComputerList(Looper).ComputerName = p_ComputerName
                        ComputerList(Looper).DateUsed = p_DateUsed
                        Exit Sub
                    End If
                Next

                '...didn't find so add it...
                Dim l_ComputerLogon As New clsReport_ComputerLogon
                l_ComputerLogon.DateUsed = p_DateUsed
                l_ComputerLogon.ComputerName = p_ComputerName
                l_ComputerLogon.OnlineTime = p_OnlineTime
                l_ComputerLogon.TimeIdle = p_IdleTime
                ComputerList.Add(l_ComputerLogon)
                l_ComputerLogon = Nothing
            End Sub

            ''' <summary>
            ''' Adds the user's figures to the matching computer-and-date entry and raises that
            ''' entry's TotalLogons. If no entry exists one is created with zero online and idle
            ''' time; in Report_ComputerLogons AddComputerToLogons runs first for the same pair, so
            ''' the existing entry is found.
            ''' </summary>
            Public Sub AddUserToLogons(ByVal p_DateUsed As String, ByVal p_ComputerName As String, ByVal p_Username As String, ByVal p_TotalLogons As Integer, ByVal p_TimeUsed As Long, ByVal p_TimeIdle As Long, ByVal p_LoggedOnTimeIsEstimate As Boolean, ByVal p_IdleTimeIsEstimate As Boolean)
                For Looper As Integer = 0 To ComputerList.Count - 1
                    If String.Compare(ComputerList(Looper).ComputerName, p_ComputerName, True) = 0 And String.Compare(ComputerList(Looper).DateUsed, p_DateUsed, True) = 0 Then
                        '...got computer already so add user info onto it...
                        ComputerList(Looper).AddUserToLogons(p_Username, p_TotalLogons, p_TimeUsed, p_TimeIdle, p_LoggedOnTimeIsEstimate, p_IdleTimeIsEstimate)
                        '...add logons switch per computer...
                        ComputerList(Looper).TotalLogons += p_TotalLogons
                        Exit Sub
                    End If
                Next

                '...didn't find so add it...
                Dim l_ComputerLogon As New clsReport_ComputerLogon
                l_ComputerLogon.DateUsed = p_DateUsed
                l_ComputerLogon.ComputerName = p_ComputerName
                '...add logons switch per computer...
                l_ComputerLogon.TotalLogons += p_TotalLogons
                l_ComputerLogon.AddUserToLogons(p_Username, p_TotalLogons, p_TimeUsed, p_TimeIdle, p_LoggedOnTimeIsEstimate, p_IdleTimeIsEstimate)
                ComputerList.Add(l_ComputerLogon)
                l_ComputerLogon = Nothing
            End Sub

            ''' <summary>
            ''' One report row for a computer; OnlineTime and TimeIdle come from the stored totals,
            ''' while logon counts and time used come from the users.
            ''' </summary>
            Public Class clsReport_ComputerLogon
                Public ComputerName As String = ""
                Public TotalLogons As Integer = 0
                Public TimeIdle As Long = 0
                Public DateUsed As String = ""
                Public OnlineTime As Long = 0
                Public UserList As New List(Of clsReport_ComputerLogonUser)

                ''' <summary>
                ''' Recomputed on every read by summing the users' logged-on seconds, so it follows
                ''' any change to UserList.
                ''' </summary>
                Public ReadOnly Property TimeUsed As Long
                    Get
                        Dim l_TimeUsed As Long
                        For Looper As Integer = 0 To UserList.Count - 1
                            l_TimeUsed += UserList(Looper).TimeUsed
                        Next
                        Return l_TimeUsed
                    End Get
                End Property

                ''' <summary>
                ''' A user already listed (ignoring case) has counts and times added, while the two
                ''' estimate flags are replaced by the latest call's values rather than combined.
                ''' </summary>
                Public Sub AddUserToLogons(ByVal p_Username As String, ByVal p_TotalLogons As Integer, ByVal p_TimeUsed As Long, ByVal p_TimeIdle As Long, ByVal p_LoggedOnTimeIsEstimate As Boolean, ByVal p_IdleTimeIsEstimate As Boolean)
                    For Looper As Integer = 0 To UserList.Count - 1
                        If String.Compare(UserList(Looper).UserName, p_Username, True) = 0 Then
                            '...got it already so add...
                            UserList(Looper).TotalLogons += p_TotalLogons
                            UserList(Looper).TimeIdle += p_TimeIdle
                            UserList(Looper).TimeUsed += p_TimeUsed
                            UserList(Looper).LoggedOnTimeIsEstimate = p_LoggedOnTimeIsEstimate
                            UserList(Looper).IdleTimeIsEstimate = p_IdleTimeIsEstimate
                            Exit Sub
                        End If
                    Next

                    UserList.Add(New clsReport_ComputerLogonUser(p_Username, p_TotalLogons, p_TimeUsed, p_TimeIdle, p_LoggedOnTimeIsEstimate, p_IdleTimeIsEstimate))
                End Sub

                Public Sub New()
                    '...default constructor...
                End Sub

                Public Sub New(ByVal p_Computername As String, ByVal p_Date As String)
                    ComputerName = p_Computername
                    DateUsed = p_Date
                End Sub

                ''' <summary>
                ''' Per-user figures for one computer row; TimeUsed and TimeIdle are seconds.
                ''' </summary>
                Public Class clsReport_ComputerLogonUser
                    Public UserName As String = ""
                    Public TotalLogons As Integer = 0
                    Public TimeUsed As Long = 0
                    Public TimeIdle As Long = 0
                    Public LoggedOnTimeIsEstimate As Boolean = False
                    Public IdleTimeIsEstimate As Boolean = False

                    Public Sub New()
                        '...default constructor...
                    End Sub

                    Public Sub New(ByVal p_Username As String, ByVal p_TotalLogons As Integer, ByVal p_TimeUsed As Long, ByVal p_TimeIdle As Long, ByVal p_LoggedOnTimeIsEstimate As Boolean, ByVal p_IdleTimeIsEstimate As Boolean)
                        UserName = p_Username
                        TotalLogons = p_TotalLogons
                        TimeUsed = p_TimeUsed
                        TimeIdle = p_TimeIdle
                        LoggedOnTimeIsEstimate = p_LoggedOnTimeIsEstimate
                        IdleTimeIsEstimate = p_IdleTimeIsEstimate
                    End Sub
                End Class

            End Class
        End Class

    End Class

    ''' <summary>
    ''' List of five-field text rows with a text form of one Chr(1)-delimited line per row, each
    ''' ending in CRLF.
    ''' </summary>
    Public Class clsReportResults
        Private m_Results As List(Of clsReportResult)

        Public ReadOnly Property Results As List(Of clsReportResult)
            Get
                Return m_Results
            End Get
        End Property

        ''' <summary>
        ''' Every row, including the last, is followed by CRLF; the parsing constructor skips the
        ''' resulting empty piece.
        ''' </summary>
        Public Function GetResultsAsString() As String
            Dim l_ReturnString As New StringBuilder
            For Looper As Integer = 0 To m_Results.Count - 1
                l_ReturnString.Append(m_Results(Looper).GetResultAsString & vbCrLf)
            Next

            Return l_ReturnString.ToString
        End Function

        Public Sub AddResult(ByVal p_Element1 As String, p_Element2 As String, ByVal p_Element3 As String, ByVal p_Element4 As String, ByVal p_Element5 As String)
            Dim l_Result As New clsReportResult
            l_Result.Element1 = p_Element1
            l_Result.Element2 = p_Element2
            l_Result.Element3 = p_Element3
            l_Result.Element4 = p_Element4
            l_Result.Element5 = p_Element5
            m_Results.Add(l_Result)
            l_Result = Nothing
        End Sub

        Public Sub New()
            '...default constructor...
            m_Results = New List(Of clsReportResult)
        End Sub

        ''' <summary>
        ''' Rebuilds rows from GetResultsAsString text, skipping empty lines. A line with fewer than
        ''' five fields makes the clsReportResult constructor throw, and that exception is not
        ''' caught here.
        ''' </summary>
        Public Sub New(ByVal p_ResultsAsString As String)
            '...creates for a results as string data...
            m_Results = New List(Of clsReportResult)
            Dim l_ResultsSplit() As String = Split(p_ResultsAsString, vbCrLf)
            For Looper As Integer = 0 To l_ResultsSplit.Length - 1
                If String.IsNullOrEmpty(l_ResultsSplit(Looper)) Then Continue For
                Dim l_Result As New clsReportResult(l_ResultsSplit(Looper))
                m_Results.Add(l_Result)
                l_Result = Nothing
            Next
        End Sub

        Public Class clsReportResult
            Private m_Element1 As String = ""
            Private m_Element2 As String = ""
            Private m_Element3 As String = ""
            Private m_Element4 As String = ""
            Private m_Element5 As String = ""

            Public Property Element1 As String
                Get
                    Return m_Element1
                End Get
                Set(value As String)
                    m_Element1 = value
                End Set
            End Property
            Public Property Element2 As String
                Get
                    Return m_Element2
                End Get
                Set(value As String)
                    m_Element2 = value
                End Set
            End Property
            Public Property Element3 As String
                Get
                    Return m_Element3
                End Get
                Set(value As String)
                    m_Element3 = value
                End Set
            End Property
            Public Property Element4 As String
                Get
                    Return m_Element4
                End Get
                Set(value As String)
                    m_Element4 = value
                End Set
            End Property
            Public Property Element5 As String
                Get
                    Return m_Element5
                End Get
                Set(value As String)
                    m_Element5 = value
                End Set
            End Property

            ''' <summary>
            ''' Field values containing Chr(1) would shift the fields when read back, since the same
            ''' character separates them.
            ''' </summary>
            Public Function GetResultAsString() As String
                Return m_Element1 & Chr(1) & m_Element2 & Chr(1) & m_Element3 & Chr(1) & m_Element4 & Chr(1) & m_Element5
            End Function

            Public Sub New()
                '...default constructor...
            End Sub

            ''' <summary>
            ''' Needs at least five Chr(1)-separated fields; any after the fifth are ignored.
            ''' </summary>
            Public Sub New(ByVal p_ResultAsString As String)
                '...this will create a result from a split...
                Dim l_SplitData() As String = p_ResultAsString.Split(Chr(1))
                m_Element1 = l_SplitData(0)
                m_Element2 = l_SplitData(1)
                m_Element3 = l_SplitData(2)
                m_Element4 = l_SplitData(3)
                m_Element5 = l_SplitData(4)
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' Logs for one computer on one date: two running totals in seconds plus the ordered list of
    ''' event records that the session and idle calculations walk.
    ''' </summary>
    Public Class clsComputerLogs
        Private m_ComputerName As String = ""
        Private m_TimeOnline As Long = 0
        Private m_IdleTime As Long = 0
        Private m_ComputerLogs As New List(Of clsComputerLog)
        Private m_HasChanges As Boolean = False
        Private m_DateOfLog As String = ""

#Region "Properties..."

        Public Property ComputerName As String
            Get
                Return m_ComputerName
            End Get
            Set(ByVal value As String)
                m_ComputerName = value
            End Set
        End Property
        Public Property TimeOnline As Long
            Get
                Return m_TimeOnline
            End Get
            Set(ByVal value As Long)
                m_TimeOnline = value
            End Set
        End Property
        Public Property IdleTime As Long
            Get
                Return m_IdleTime
            End Get
            Set(ByVal value As Long)
                m_IdleTime = value
            End Set
        End Property
        Public Property HasChanges As Boolean
            Get
                Return m_HasChanges
            End Get
            Set(ByVal value As Boolean)
                m_HasChanges = value
            End Set
        End Property
        Public ReadOnly Property DateOfLog As String
            Get
                Return m_DateOfLog
            End Get
        End Property
        Public ReadOnly Property ComputerLogs As List(Of clsComputerLog)
            Get
                Return m_ComputerLogs
            End Get
        End Property
#End Region

#Region "Important Functions..."

        ''' <summary>
        ''' IdleTime and TimeOnline records add their Data1 seconds to the totals and are not kept;
        ''' any other record is appended in arrival order, which GetIdleAndLoggedOnTime relies on. A
        ''' non-numeric Data1 on a total record makes CInt throw to the caller. Every call marks the
        ''' object changed.
        ''' </summary>
        Public Sub AddLog(ByVal p_Log As clsComputerLog)
            Select Case p_Log.LogType
                Case ComputerLogType.IdleTime
                    '...cumulative...
                    m_IdleTime += CInt(p_Log.Data1)
                Case ComputerLogType.TimeOnline
                    '...cumulative...
                    m_TimeOnline += CInt(p_Log.Data1)
                Case Else
                    m_ComputerLogs.Add(p_Log)
            End Select
            p_Log = Nothing
            m_HasChanges = True
        End Sub

        ''' <summary>
        ''' Distinct user names (Data2) from Logon records, compared without case and kept in
        ''' first-seen order and casing.
        ''' </summary>
        Public Function GetLogons() As List(Of String)
            Dim l_ReturnList As New List(Of String)
            Dim l_AlreadyGotUser As Boolean = False
            For Looper As Integer = 0 To m_ComputerLogs.Count - 1
                l_AlreadyGotUser = False
                If m_ComputerLogs(Looper).LogType = ComputerLogType.Logon Then
                    '...add user that logged in if not already got the specific user id...
                    For Looper2 As Integer = 0 To l_ReturnList.Count - 1
                        If String.Compare(m_ComputerLogs(Looper).Data2, l_ReturnList(Looper2), True) = 0 Then
                            '...already got it so ignore...
                            l_AlreadyGotUser = True
                            Exit For
                        End If
                    Next
                    If Not l_AlreadyGotUser Then l_ReturnList.Add(m_ComputerLogs(Looper).Data2)
                End If
            Next
            Return l_ReturnList
        End Function

        ''' <summary>
        ''' Adds into the ByRef arguments, so callers must zero them first. The first pass pairs
        ''' each Logon of the user with the next LogOff of the same user, or with any Shutdown or
        ''' Startup record, which also sets the logged-on estimate flag. Data1 must be a date string
        ''' for CDate. A second Logon before a close replaces the start but still counts. Logon at
        ''' 09:00 then LogOff at 10:30 adds 5400.
        ''' </summary>
        Public Sub GetIdleAndLoggedOnTime(ByVal p_Username As String, ByRef p_IdleTime As Long, ByRef p_LoggedOnTime As Long, ByRef p_NumberOfTimesLoggedOn As Integer, ByRef p_IdleTimeEstimated As Boolean, ByRef p_LogonTimeEstimated As Boolean)
            '...this will trawl logs to find the idle time and the logged on time for the specified user...
            Dim l_LoggedInAt As String = ""

            For Looper As Integer = 0 To m_ComputerLogs.Count - 1
                If m_ComputerLogs(Looper).LogType = ComputerLogType.Logon And String.Compare(m_ComputerLogs(Looper).Data2, p_Username, True) = 0 Then
                    '...they've logged in so record the date...
                    l_LoggedInAt = m_ComputerLogs(Looper).Data1
                    p_NumberOfTimesLoggedOn += 1
                ElseIf Not String.IsNullOrEmpty(l_LoggedInAt) Then
                    If m_ComputerLogs(Looper).LogType = ComputerLogType.LogOff And String.Compare(m_ComputerLogs(Looper).Data2, p_Username, True) = 0 Then
                        Dim l_LoggedOnTimeInSeconds As Long = DateDiff(DateInterval.Second, CDate(l_LoggedInAt), CDate(m_ComputerLogs(Looper).Data1))
                        '...have gone from logged in to logged out so add the difference to p_LoggedOnTime...
                        p_LoggedOnTime += l_LoggedOnTimeInSeconds
                        l_LoggedInAt = ""
                    ElseIf m_ComputerLogs(Looper).LogType = ComputerLogType.Shutdown Or m_ComputerLogs(Looper).LogType = ComputerLogType.Startup Then
                        Dim l_LoggedOnTimeInSeconds As Long = DateDiff(DateInterval.Second, CDate(l_LoggedInAt), CDate(m_ComputerLogs(Looper).Data1))
                        '...have gone from logged in to shutdown or startup so add the difference to p_LoggedOnTime...
                        p_LoggedOnTime += l_LoggedOnTimeInSeconds
                        l_LoggedInAt = ""
                        '...because it's used a time that the pc was shutdown and pause from when the PC was shutdown until now, when it was turned on again...
                        p_LogonTimeEstimated = True
                    End If
                End If
            Next

            ' A session still open when the records end adds nothing, so a user with logons but no
            ' closing record ends up with zero logged-on time, which the report shows as unknown.
            If Not String.IsNullOrEmpty(l_LoggedInAt) AndAlso p_LoggedOnTime = 0 Then p_LoggedOnTime = 0

            ' The second pass reuses the same variable to hold the start of the current idle
            ' period.
            l_LoggedInAt = "" 'reset when idle occurred...
            '...now time is gone onto idle so find out the idle time...
            For Looper As Integer = 0 To m_ComputerLogs.Count - 1
                ' A WentIdle record for the user starts a period only when none is open. While
                ' open, a further WentIdle adds the time so far and restarts from itself, and
                ' WentActive adds the remainder and closes. WentIdle at 10:00, WentIdle at 10:10
                ' and WentActive at 10:15 add 600 and then 300, so 900. A LogOff for the user or
                ' any Shutdown or Startup also closes the period and sets the idle estimate flag.
                If m_ComputerLogs(Looper).LogType = ComputerLogType.WentIdle And String.Compare(m_ComputerLogs(Looper).Data2, p_Username, True) = 0 And String.IsNullOrEmpty(l_LoggedInAt) Then
                    '...they've started going idle so record the date...
                    l_LoggedInAt = m_ComputerLogs(Looper).Data1
                ElseIf Not String.IsNullOrEmpty(l_LoggedInAt) Then
                    If m_ComputerLogs(Looper).LogType = ComputerLogType.WentIdle And (String.Compare(m_ComputerLogs(Looper).Data2, p_Username, True) = 0) Then
                        Dim l_IdleTimeInSeconds As Long = DateDiff(DateInterval.Second, CDate(l_LoggedInAt), CDate(m_ComputerLogs(Looper).Data1))
                        '...still idle so add the difference to p_IdleTime...
                        p_IdleTime += l_IdleTimeInSeconds
                        '...next time there will be an active...
                        l_LoggedInAt = m_ComputerLogs(Looper).Data1
                    ElseIf m_ComputerLogs(Looper).LogType = ComputerLogType.WentActive And String.Compare(m_ComputerLogs(Looper).Data2, p_Username, True) = 0 Then
                        '...computer was being used so add idle delta...
                        Dim l_IdleTimeInSeconds As Long = DateDiff(DateInterval.Second, CDate(l_LoggedInAt), CDate(m_ComputerLogs(Looper).Data1))
                        p_IdleTime += l_IdleTimeInSeconds
                        l_LoggedInAt = ""
                    ElseIf m_ComputerLogs(Looper).LogType = ComputerLogType.LogOff And String.Compare(m_ComputerLogs(Looper).Data2, p_Username, True) = 0 Then
                        '...logged in but not active... yet at time of logoff...
                        Dim l_IdleTimeInSeconds As Long = DateDiff(DateInterval.Second, CDate(l_LoggedInAt), CDate(m_ComputerLogs(Looper).Data1))
                        '...user logged off so time from last known idle to logoff is idle time...
                        p_IdleTime += l_IdleTimeInSeconds
                        l_LoggedInAt = ""
                        '... because it's used a time that the pc was shutdown and pause from when the PC was shutdown until now, when it was turned on again...
                        p_IdleTimeEstimated = True
                    ElseIf m_ComputerLogs(Looper).LogType = ComputerLogType.Shutdown Or m_ComputerLogs(Looper).LogType = ComputerLogType.Startup Then
                        Dim l_IdleTimeInSeconds As Integer = DateDiff(DateInterval.Second, CDate(l_LoggedInAt), CDate(m_ComputerLogs(Looper).Data1))
                        '...computer was turned on so time from last known idle to switch off is idle time...
                        p_IdleTime += l_IdleTimeInSeconds
                        l_LoggedInAt = ""
                        '... because it's used a time that the pc was shutdown and pause from when the PC was shutdown until now, when it was turned on again...
                        p_IdleTimeEstimated = True
                    End If
                End If
            Next

            ' An idle period left open with nothing yet added gives -1, which ConvertSecondsToHMS
            ' shows as "unknown". If some idle time was already added, the open tail is dropped
            ' and the total is kept.
            If Not String.IsNullOrEmpty(l_LoggedInAt) AndAlso p_IdleTime = 0 Then
                '...found no logout...
                p_IdleTime = -1 '...unknown...
            End If
        End Sub

        ''' <summary>
        ''' Serialises the object as CRLF-terminated lines: an optional date line, then an IdleTime
        ''' record and a TimeOnline record holding the totals in Data1, then every event record. For
        ''' PC01 with 300 idle seconds the second line is 4, Chr(1), PC01, Chr(1), 300, then two
        ''' more Chr(1) with empty fields. Because totals are written as records, AddLog and the
        ''' string constructor can rebuild them.
        ''' </summary>
        Default Public ReadOnly Property GetAllLogAsString(ByVal p_IncludeDate As Boolean) As String
            Get
                Dim l_IdleLog As New clsComputerLog(ComputerLogType.IdleTime, m_ComputerName, m_IdleTime, "", "")
                Dim l_TimeOnlineLog As New clsComputerLog(ComputerLogType.TimeOnline, m_ComputerName, m_TimeOnline, "", "")
                Dim l_ReturnString As New StringBuilder
                If p_IncludeDate Then
                    l_ReturnString.Append(m_DateOfLog & vbCrLf)
                End If
                l_ReturnString.Append(l_IdleLog.GetLogAsString & vbCrLf)
                l_ReturnString.Append(l_TimeOnlineLog.GetLogAsString & vbCrLf)
                For Looper As Integer = 0 To m_ComputerLogs.Count - 1
                    l_ReturnString.Append(m_ComputerLogs(Looper).GetLogAsString & vbCrLf)
                Next
                Return l_ReturnString.ToString
            End Get
        End Property

        ''' <summary>
        ''' Used both for loading files and for new computers seen by clsServerSide.AddLog, which
        ''' passes an empty date.
        ''' </summary>
        Public Sub New(ByVal p_ComputerName As String, ByVal p_DateOfLog As String)
            '...default constructor...
            m_ComputerName = p_ComputerName
            m_DateOfLog = p_DateOfLog
        End Sub

        ''' <summary>
        ''' Parses one block from the report text. Only the first line is tried as a date; later
        ''' lines are records. Totals records set the totals outright rather than adding, and set
        ''' the computer name. If no totals record came first, the name falls back to the first
        ''' event's computer. Any line that throws while parsing is skipped.
        ''' </summary>
        Public Sub New(ByVal p_ReportLogData As String)
            '...this initialises from an ALL LOG report server sent us...
            Dim p_SplitData() As String = Split(p_ReportLogData, vbCrLf)
            For Looper As Integer = 0 To p_SplitData.Length - 1
                If String.IsNullOrEmpty(p_SplitData(Looper)) Then Continue For
                Try
                    If Looper = 0 AndAlso IsDate(p_SplitData(Looper)) Then
                        m_DateOfLog = p_SplitData(Looper)
                        Continue For
                    Else
                        Dim l_ComputerLog As New clsComputerLog(p_SplitData(Looper))
                        If l_ComputerLog.LogType = ComputerLogType.IdleTime Then
                            m_IdleTime = CInt(l_ComputerLog.Data1)
                            m_ComputerName = l_ComputerLog.ComputerName
                            Continue For
                        ElseIf l_ComputerLog.LogType = ComputerLogType.TimeOnline Then
                            m_TimeOnline = CInt(l_ComputerLog.Data1)
                            m_ComputerName = l_ComputerLog.ComputerName
                            Continue For
                        End If

                        m_ComputerLogs.Add(l_ComputerLog)
                        l_ComputerLog = Nothing

                        If String.IsNullOrEmpty(m_ComputerName) Then m_ComputerName = m_ComputerLogs(0).ComputerName
                    End If

                Catch ex As Exception

                End Try
            Next
        End Sub

#End Region

#Region "Sub-Class..."

        ''' <summary>
        ''' One log record of five text fields. For the event types Data1 holds the time the event
        ''' happened and Data2 the user name; for IdleTime and TimeOnline, Data1 holds the seconds
        ''' total.
        ''' </summary>
        Public Class clsComputerLog
            Private m_LogType As ComputerLogType = ComputerLogType.NotSet
            Private m_ComputerName As String = ""
            Private m_Data1 As String = ""
            Private m_Data2 As String = ""
            Private m_Data3 As String = ""

            Public Property LogType As ComputerLogType
                Get
                    Return m_LogType
                End Get
                Set(ByVal value As ComputerLogType)
                    m_LogType = value
                End Set
            End Property

            Public Property ComputerName As String
                Get
                    Return m_ComputerName
                End Get
                Set(ByVal value As String)
                    m_ComputerName = value
                End Set
            End Property

            Public Property Data1 As String
                Get
                    Return m_Data1
                End Get
                Set(ByVal value As String)
                    m_Data1 = value
                End Set
            End Property

            Public Property Data2 As String
                Get
                    Return m_Data2
                End Get
                Set(ByVal value As String)
                    m_Data2 = value
                End Set
            End Property

            Public Property Data3 As String
                Get
                    Return m_Data3
                End Get
                Set(ByVal value As String)
                    m_Data3 = value
                End Set
            End Property

            ''' <summary>
            ''' The type is written as its integer value, so saved files depend on the order of
            ''' ComputerLogType.
            ''' </summary>
            Public ReadOnly Property GetLogAsString As String
                Get
                    Return CInt(m_LogType) & Chr(1) & m_ComputerName & Chr(1) & m_Data1 & Chr(1) & m_Data2 & Chr(1) & m_Data3
                End Get
            End Property

            Public Sub New()
                '...this is a default constructor...
            End Sub

            ''' <summary>
            ''' Fields are read in order until one fails. A non-numeric type leaves the whole record
            ''' at defaults with LogType NotSet, and a line with fewer than five fields keeps those
            ''' read before the missing one.
            ''' </summary>
            Public Sub New(ByVal p_LogString As String)
                '...initialises with a log string which uses chr(1) as a delimiter...
                Dim l_SplitData() As String = p_LogString.Split(Chr(1))

                Try
                    m_LogType = CInt(l_SplitData(0))
                    m_ComputerName = l_SplitData(1)
                    m_Data1 = l_SplitData(2)
                    m_Data2 = l_SplitData(3)
                    m_Data3 = l_SplitData(4)
                Catch ex As Exception

                End Try
            End Sub

            ''' <summary>
            ''' For a logon, for example, the computer name is set here, Data1 is the time and Data2
            ''' the user name.
            ''' </summary>
            Public Sub New(ByVal p_LogType As ComputerLogType, ByVal p_ComputerName As String, ByVal p_Data1 As String, ByVal p_Data2 As String, ByVal p_Data3 As String)
                '...initialises with certain data e.g. for a logon the computer name, the username, the date is data1...
                m_LogType = p_LogType
                m_ComputerName = p_ComputerName
                m_Data1 = p_Data1
                m_Data2 = p_Data2
                m_Data3 = p_Data3
            End Sub
        End Class

#End Region

    End Class

    ''' <summary>
    ''' These integer values are stored in log files and sent in reports, so inserting or reordering
    ''' members would change how existing files are read. WentIntoStandby is not treated specially
    ''' by the session and idle calculations.
    ''' </summary>
    Public Enum ComputerLogType
        NotSet
        Startup
        Shutdown
        Logon
        IdleTime
        TimeOnline
        WentIdle
        WentActive
        LogOff
        WentIntoStandby
    End Enum

End Class
