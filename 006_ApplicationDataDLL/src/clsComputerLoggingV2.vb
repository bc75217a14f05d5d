' Collects per-computer activity logs and reads them back for reports. The server side groups
' incoming log lines by computer name and date stamp and appends changed groups to text files
' under one folder per date. For a report, it scans the date-named folders in range, filters the
' files by include and exclude patterns and by group members, and returns the joined logs
' gzip-compressed as Base64. The client side records events into a cache under a lock, and when
' the calendar day changes it inserts closing and reopening events so that open logon, idle or
' standby spans are split at midnight. Option Compare Text makes every `=` and `Like` comparison
' on strings in this file case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Convert
Imports System.IO.Compression
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Environment

Imports System.ComponentModel
Imports System.Threading
Imports System.ServiceProcess
Imports System.Text

Partial Public Class clsComputerLoggingV2

  Public ServerSide As New clsServerSideV2
  Public ClientSide As New clsClientSideV2
  ''' <summary>
  ''' Assigned in the constructor rather than at declaration because it takes the owning instance.
  ''' </summary>
  Public Reports As clsReportsV2

  Public Sub New()
    Reports = New clsReportsV2(Me)
  End Sub

  Public Event ReportProgressCallback As ReportProgressCallbackEventHandler

  ''' <summary>
  ''' p_CancelReport is passed ByRef through the event, so a handler that sets it to True changes
  ''' the caller's variable.
  ''' </summary>
  Public Sub ReportProgress(p_StateText As String, ByRef p_CancelReport As Boolean)
    RaiseEvent ReportProgressCallback(p_StateText, p_CancelReport)
  End Sub

  Public Class clsServerSideV2
#Region "Member Variables"
    ''' <summary>
    ''' Kept without a trailing backslash, because every path below is built by appending "\".
    ''' </summary>
    Private m_LogFileLocation As String = ""
    Private m_ComputerList As New Generic.List(Of clsComputerLogsV2)
    ''' <summary>
    ''' Separates one computer's block from the next in report output.
    ''' </summary>
    Private m_SplitString As String = ChrW(2)

#End Region

#Region "Computer Logging Server Side Properites"
    Public ReadOnly Property ComputerList() As Generic.List(Of clsComputerLogsV2)
      Get
        Return m_ComputerList
      End Get
    End Property

    ''' <summary>
    ''' The setter strips one trailing backslash. For example, "C:\Logs\" is stored as "C:\Logs",
    ''' while "C:\Logs\\" only loses the last one. An empty value is kept as is.
    ''' </summary>
    Public Property LogFileLocation() As String
      Get
        Return m_LogFileLocation

      End Get
      Set(value As String)
        m_LogFileLocation = value
        If m_LogFileLocation.Length > 0 Then
          If m_LogFileLocation.Substring(m_LogFileLocation.Length - 1, 1) = "\" Then
            m_LogFileLocation = m_LogFileLocation.Substring(0, m_LogFileLocation.Length - 1)
          End If
        End If
      End Set
    End Property
#End Region

#Region "Computer Logging Server Side Functions"

    ''' <summary>
    ''' Appends each changed group's text (Item(False)) to
    ''' &lt;base&gt;\&lt;DateStamp&gt;\&lt;ComputerName&gt;.txt. A failure on one entry is swallowed
    ''' and the loop moves on to the next entry.
    ''' </summary>
    Public Sub SaveLogs()
      Try
        Dim Directories As New Generic.List(Of String)
        Dim Directory As String = ""
        Dim HasBeenCreated As Boolean = False
        For LoopX As Integer = 0 To m_ComputerList.Count - 1
          Try
            If m_ComputerList(LoopX).HasChanges = True Then
              Directory = m_LogFileLocation & "\" & m_ComputerList(LoopX).DateStamp
              Dim LogFilePath As String = Directory & "\" & m_ComputerList(LoopX).ComputerName & ".txt"
              ' A computer name or date stamp that resolves outside the log folder is not written.
              ' It is still dropped below.
              If IsInsideLogFolder(Directory) = False OrElse IsInsideLogFolder(LogFilePath) = False Then
                m_ComputerList(LoopX).HasChanges = False
                Continue For
              End If
              HasBeenCreated = False
              ' Records which date folders were already checked in this pass, so Directory.Exists
              ' runs once per date rather than once per computer.
              For LoopZ As Integer = 0 To Directories.Count - 1
                If Directories(LoopZ) = Directory Then HasBeenCreated = True
              Next

              If HasBeenCreated = False Then
                Directories.Add(Directory)
                If Not IO.Directory.Exists(Directory) Then
                  IO.Directory.CreateDirectory(Directory)
                End If

              End If
              Try
                ' AppendAllText creates the file when it is missing. HasChanges is cleared only
                ' after the append succeeds.
                File.AppendAllText(LogFilePath, m_ComputerList(LoopX).Item(False))
                m_ComputerList(LoopX).HasChanges = False
              Catch ex As Exception

              End Try
            End If
          Catch ex As Exception

          End Try
        Next

        ' Entries without pending changes are removed after every pass. Those whose append
        ' failed stay in the list for the next pass.
        m_ComputerList.RemoveAll(Function(c) c.HasChanges = False)
      Catch ex As Exception

      End Try

    End Sub

    ''' <summary>
    ''' GetFullPath resolves ".." segments, so a date stamp such as "..\x" resolves above the base
    ''' folder and fails the prefix test.
    ''' </summary>
    Private Function IsInsideLogFolder(p_Path As String) As Boolean
      ' The trailing separator keeps a sibling folder from matching by prefix. Without it, a base
      ' of "Logs" would accept "Logs2\x.txt".
      ' A path that cannot be resolved counts as outside.
      Try
        Dim BaseFolder As String = Path.GetFullPath(m_LogFileLocation & "\")
        Dim FullPath As String = Path.GetFullPath(p_Path)
        Return FullPath.StartsWith(BaseFolder, StringComparison.OrdinalIgnoreCase)
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Splits the batch on CRLF, skips blank lines and parses each line into a log. Each log joins
    ''' the group with the same computer name and date stamp, or starts a new group. Lines whose
    ''' parsed ComputerName is empty are dropped. An exception ends the rest of the batch silently.
    ''' </summary>
    Public Sub AddLogs(p_LogData As String)
      Try
        Dim Logs() As String = Split(p_LogData, vbNewLine)
        Dim Log As clsComputerLogsV2.clsComputerLogV2
        Dim AlreadyInList As Boolean
        For LoopX As Integer = 0 To Logs.Length - 1
          If Logs(LoopX).Length = 0 Then
            Continue For
          End If
          Log = New clsComputerLogsV2.clsComputerLogV2(Logs(LoopX))
          AlreadyInList = False
          If String.IsNullOrEmpty(Log.ComputerName) = False Then
            For LoopZ As Integer = 0 To m_ComputerList.Count - 1
              ' Both comparisons ignore case, and both are evaluated because And does not
              ' short-circuit.
              If String.Compare(m_ComputerList(LoopZ).ComputerName, Log.ComputerName, True) = 0 And String.Compare(m_ComputerList(LoopZ).DateStamp, Log.DateStamp, True) = 0 Then
                AlreadyInList = True
                m_ComputerList(LoopZ).AddLog(Log)
                Log = Nothing
                Exit For
              End If
            Next

            If AlreadyInList = False Then
              ' A new group takes its date stamp from the first log, which fixes the folder that
              ' SaveLogs later writes it to.
              Dim ComputerLogs As New clsComputerLogsV2(Log.ComputerName)
              ComputerLogs.DateStamp = Log.DateStamp
              m_ComputerList.Add(ComputerLogs)
              ComputerLogs.AddLog(Log)
              Log = Nothing
              ComputerLogs = Nothing
            End If
          End If
        Next

      Catch ex As Exception

      End Try

    End Sub


    ''' <summary>
    ''' p_ReportParams holds five ChrW(1)-separated fields: start date, end date, include patterns,
    ''' exclude patterns, and the XML-serialised group. Too few fields, or a failed deserialise,
    ''' throws inside the Try and yields "".
    ''' </summary>
    Public Function GetDataForReport(p_ReportParams As String) As String
      Dim ReportArray() As String = p_ReportParams.Split(ChrW(1))
      Dim RetString As String
      Try
        RetString = CompressStringToBase64String(GetAvailableComputerLogsAsString(ReportArray(0), ReportArray(1), ReportArray(2), ReportArray(3), CType(clsXMLSerialise.DeSerialise(ReportArray(4), GetType(clsApplicationData.clsGroups.clsGroup)), clsApplicationData.clsGroups.clsGroup)))
      Catch ex As Exception
        RetString = ""
      End Try
      Return RetString
    End Function

    ''' <summary>
    ''' For each date folder in range, loads the matching files and appends each group's text
    ''' followed by CRLF and ChrW(2). Two computers on one date give "A-text CRLF ChrW(2) B-text
    ''' CRLF ChrW(2)".
    ''' </summary>
    Private Function GetAvailableComputerLogsAsString(p_StartDate As String, p_EndDate As String, p_ComputerNamesToIncludeCommaSeperated As String, p_ComputerNamesToExcludeCommaSeperated As String, p_GroupToImport As clsApplicationData.clsGroups.clsGroup) As String
      Try
        Dim RetString As New StringBuilder
        Dim AvailableDates As Generic.List(Of String) = GetListOfAvailableDatesInRange(p_StartDate, p_EndDate)
        Dim CompList As Generic.List(Of clsComputerLogsV2)
        For LoopXX As Integer = 0 To AvailableDates.Count - 1
          Try
            ' A fresh list per date keeps only one day's groups in memory at a time.
            CompList = New Generic.List(Of clsComputerLogsV2)
            LoadLogsForDate(AvailableDates(LoopXX), CompList, p_ComputerNamesToIncludeCommaSeperated, p_ComputerNamesToExcludeCommaSeperated, p_GroupToImport)
            Try
              For LoopX As Integer = 0 To CompList.Count - 1
                RetString.Append(CompList(LoopX).Item(False) & vbNewLine & m_SplitString)
              Next
            Catch ex As Exception

            End Try
            CompList = Nothing
          Catch ex As Exception

          End Try
        Next
        Return RetString.ToString
      Catch ex As Exception

      End Try
      Return ""
    End Function

    ''' <summary>
    ''' Decides per file whether to import it. A file is imported when it passes the include and
    ''' exclude patterns, or when it matches a member of the group. Each file is wrapped in its own
    ''' Try, so one unreadable file does not stop the rest.
    ''' </summary>
    Private Sub LoadLogsForDate(p_DateStamp As String, ByRef p_RetListOfComputers As Generic.List(Of clsComputerLogsV2), p_IncludedComputersCommaSeperated As String, p_ExcludedComputersCommaSeperated As String, p_GroupToImport As clsApplicationData.clsGroups.clsGroup)
      Try
        Dim FileLocationToSearch As String = m_LogFileLocation & "\" & p_DateStamp
        If Directory.Exists(FileLocationToSearch) = True Then

          Dim di As New IO.DirectoryInfo(FileLocationToSearch)
          Dim Files() As IO.FileInfo = di.GetFiles()
          Dim ComputerName As String = ""
          Dim ShouldImportName As Boolean = False
          Dim ShouldImportNameExclude As Boolean = False
          Dim IncludedComputersList() As String = p_IncludedComputersCommaSeperated.Split(CChar(","))
          Dim ExcludeComputersList() As String = p_ExcludedComputersCommaSeperated.Split(CChar(","))

          For Each File As IO.FileInfo In Files
            ' The test runs on the uppercased full path. The last four characters of the file name
            ' are then dropped, so "PC01.txt" gives "PC01".
            If File.FullName.ToUpper.Contains(".TXT") = True Then
              Try
                ComputerName = File.Name.Remove(File.Name.Length - 4, 4)

                ShouldImportName = False
                ShouldImportNameExclude = False


                'Test Exclude Groups First
                If String.IsNullOrEmpty(p_ExcludedComputersCommaSeperated) = True And p_GroupToImport.GroupNameAndType.GroupName.ToLower.Contains("entire network") = True Then
                  ShouldImportNameExclude = False
                Else
                  For LoopXX As Integer = 0 To ExcludeComputersList.Length - 1
                    If ExcludeComputersList(LoopXX).Length = 0 Then Continue For
                    If ComputerName Like ExcludeComputersList(LoopXX) = True Then
                      ShouldImportNameExclude = True
                      Exit For
                    Else
                      ShouldImportNameExclude = False
                    End If
                  Next
                End If


                ' With no include patterns and an "entire network" group, every name is included.
                ' Otherwise a name is included only if it was not excluded and some non-empty
                ' pattern matches it.
                If String.IsNullOrEmpty(p_IncludedComputersCommaSeperated) = True And p_GroupToImport.GroupNameAndType.GroupName.ToLower.Contains("entire network") = True Then
                  ShouldImportName = True
                Else
                  If ShouldImportNameExclude = False Then
                    For LoopXX As Integer = 0 To IncludedComputersList.Length - 1
                      If IncludedComputersList(LoopXX).Length = 0 Then Continue For
                      If ComputerName Like IncludedComputersList(LoopXX) = True Then
                        ShouldImportName = True
                        Exit For
                      Else
                        ShouldImportName = False

                      End If
                    Next
                  End If
                End If


                ' Each member prepares its own comparison value and method. A match on a member
                ' whose name does not begin with "!" stops the loop with MatchGroupName True. A
                ' match on a "!" member leaves it False and scanning continues. An empty
                ' MemberName makes Substring throw, and the per-file Catch then skips that file.
                Dim MatchGroupName As Boolean = False
                For LoopXX As Integer = 0 To p_GroupToImport.GroupMembers.Count - 1
                  p_GroupToImport.GroupMembers(LoopXX).CalculateCompareMethod()
                  Select Case p_GroupToImport.GroupMembers(LoopXX).CompareType
                    Case Is = CompareType.CompareEquals
                      ' The computer name is uppercased and then compared case-sensitively against
                      ' MemberNameToCompare.
                      If String.Compare(ComputerName.ToUpper(), p_GroupToImport.GroupMembers(LoopXX).MemberNameToCompare, False) = 0 Then
                        MatchGroupName = True
                        If p_GroupToImport.GroupMembers(LoopXX).MemberName.Substring(0, 1) <> "!" Then
                          Exit For
                        End If
                        MatchGroupName = False
                      End If

                    Case Is = CompareType.CompareIndexOf
                      ' Matches when the member text occurs anywhere in the uppercased name,
                      ' compared ordinally.
                      If ComputerName.ToUpper.IndexOf(p_GroupToImport.GroupMembers(LoopXX).MemberNameToCompare, System.StringComparison.Ordinal) > -1 Then
                        MatchGroupName = True
                        If p_GroupToImport.GroupMembers(LoopXX).MemberName.Substring(0, 1) <> "!" Then
                          Exit For
                        End If
                        MatchGroupName = False
                      End If

                    Case Is = CompareType.CompareLike
                      ' Like follows Option Compare Text here, so the pattern match ignores case.
                      If ComputerName.ToUpper Like p_GroupToImport.GroupMembers(LoopXX).MemberNameToCompare Then
                        MatchGroupName = True
                        If p_GroupToImport.GroupMembers(LoopXX).MemberName.Substring(0, 1) <> "!" Then
                          Exit For
                        End If
                        MatchGroupName = False
                      End If

                    Case Is = CompareType.CompareIndexOfZero
                      ' An index of 0 means the name starts with the member text, ignoring case.
                      If ComputerName.ToUpper.IndexOf(p_GroupToImport.GroupMembers(LoopXX).MemberNameToCompare, System.StringComparison.OrdinalIgnoreCase) = 0 Then
                        MatchGroupName = True
                        If p_GroupToImport.GroupMembers(LoopXX).MemberName.Substring(0, 1) <> "!" Then
                          Exit For
                        End If
                        MatchGroupName = False
                      End If

                  End Select
                Next


                ' And binds tighter than Or, so this reads as (included And not excluded) Or group
                ' match. A group match therefore imports a name even when an exclude pattern
                ' matched it.
                If ShouldImportName = True And ShouldImportNameExclude = False Or MatchGroupName = True Then
                  Dim ComputerLogs As New clsComputerLogsV2(ComputerName)
                  ComputerLogs.DateStamp = p_DateStamp
                  ' Reads the whole file, splits it on CRLF and skips blank lines. HasChanges is
                  ' then cleared, so the loaded group counts as already matching the disk.
                  Dim st() As String = Split(IO.File.ReadAllText(File.FullName), vbNewLine)
                  For LoopXX As Integer = 0 To st.Length - 1
                    If String.IsNullOrEmpty(st(LoopXX)) = True Then Continue For
                    ComputerLogs.AddLog(New clsComputerLogsV2.clsComputerLogV2(st(LoopXX)))
                  Next
                  ComputerLogs.HasChanges = False
                  p_RetListOfComputers.Add(ComputerLogs)
                  ComputerLogs = Nothing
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
    ''' Returns the names of subfolders that parse as dates and fall within the start and end days,
    ''' both inclusive. A folder named for the start day gives a DateDiff of 0 and is included.
    ''' Unparseable start or end values make CDate throw for each folder, and the list comes back
    ''' empty.
    ''' </summary>
    Private Function GetListOfAvailableDatesInRange(p_StartDate As String, p_EndDate As String) As Generic.List(Of String)
      Dim RetList As New Generic.List(Of String)
      Try
        Dim Directories() As DirectoryInfo
        Dim FileList As New DirectoryInfo(m_LogFileLocation)
        Directories = FileList.GetDirectories()

        For Each Directory As IO.DirectoryInfo In Directories
          Try
            If IsDate(Directory.Name) = True AndAlso _
               (DateDiff(DateInterval.Day, CDate(p_StartDate), CDate(Directory.Name)) >= 0 And _
               DateDiff(DateInterval.Day, CDate(p_EndDate), CDate(Directory.Name)) <= 0) Then
              RetList.Add(Directory.Name)
            End If

          Catch ex As Exception

          End Try

        Next

      Catch ex As Exception

      End Try

      Return RetList
    End Function


#End Region

    ''' <summary>
    ''' Goes through the property, so the application base directory is stored without its trailing
    ''' backslash.
    ''' </summary>
    Public Sub New()
      LogFileLocation = System.AppDomain.CurrentDomain.BaseDirectory
    End Sub


    ''' <summary>
    ''' Encodes the text as UTF-8, gzips it into memory and returns Base64. An empty input returns
    ''' "". If any step fails, the original string is returned uncompressed.
    ''' </summary>
    Public Function CompressStringToBase64String(ByVal pString As String) As String
      Dim oMemoryStream As System.IO.MemoryStream = Nothing
      Dim oGZipStream As System.IO.Compression.GZipStream = Nothing

      Try
        If pString = "" Then
          CompressStringToBase64String = ""
          Exit Function
        End If

        'Write the String to the stream.
        Dim oByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(pString)

        oMemoryStream = New System.IO.MemoryStream

        'Compress the data.
        oGZipStream = New System.IO.Compression.GZipStream(oMemoryStream, IO.Compression.CompressionMode.Compress)
        oGZipStream.Write(oByteArray, 0, oByteArray.Length)
        ' Closing the GZipStream flushes the compressed tail into the memory stream. ToArray must
        ' come after this to get complete data.
        oGZipStream.Close()

        CompressStringToBase64String = System.Convert.ToBase64String(oMemoryStream.ToArray)

      Catch ex As Exception
        CompressStringToBase64String = pString  'Just incase it fails return original string.
      Finally
        Try
          If oMemoryStream Is Nothing = False Then
            oMemoryStream.Close()
            oMemoryStream.Dispose()
            oMemoryStream = Nothing
          End If
          If oGZipStream Is Nothing = False Then
            oGZipStream.Close()
            oGZipStream.Dispose()
            oGZipStream = Nothing
          End If
        Catch ex As Exception
        End Try
      End Try

    End Function

  End Class

#Region "COMPUTER LOGGING CLIENT SIDE CODE"

  Partial Public Class clsClientSideV2

#Region "Member Variables"

    ''' <summary>
    ''' Win32 high-resolution counter functions. Each fills its ByRef argument.
    ''' </summary>
    Private Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Integer
    Private Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Integer

#End Region

#Region "Computer Logging Client Side Properites"
    Public Property PhysicalMachineName() As String
      Get
        Return m_PhyicalMachine
      End Get
      Set(value As String)
        m_PhyicalMachine = value
      End Set
    End Property


    ''' <summary>
    ''' Mirrors the Enabled state of the heartbeat timer.
    ''' </summary>
    Public ReadOnly Property HeartbeatTimerActive() As Boolean
      Get
        Return m_OnlineHeartbeatTimer.Enabled
      End Get
    End Property

    Public ReadOnly Property IsIdle() As Boolean
      Get
        Return m_IsIdle
      End Get

    End Property

    ''' <summary>
    ''' Returns True only when the idle state actually changes. Setting idle while already idle
    ''' returns False and changes nothing.
    ''' </summary>
    Public Function SetIsIdle(ByVal p_IsIdle As Boolean) As Boolean
      If p_IsIdle = True Then
        If m_IsIdle = True Then
          Return False
        Else
          m_IsIdle = True
          Return True
        End If
      Else
        'Must be active
        If m_IsIdle = True Then
          m_IsIdle = False
          Return True
        Else
          Return False
        End If
      End If
    End Function


    ''' <summary>
    ''' Returns the live cache object, not a copy.
    ''' </summary>
    Public ReadOnly Property CachedComputerLogs() As clsComputerLogsV2
      Get
        Return m_CachedComputerLogs
      End Get
    End Property

    Public Property IsClientService() As Boolean
      Get
        Return m_IsClientService
      End Get
      Set(value As Boolean)
        m_IsClientService = value
      End Set
    End Property
#End Region

#Region "Computer Logging Client Side Functions"
    ''' <summary>
    ''' The in-memory cache is cleared under m_CacheLock. Deleting ComputerLogsCache.txt in the base
    ''' directory is optional, and file errors there are swallowed.
    ''' </summary>
    Public Sub ClearLogCache(p_DeleteCacheFileToo As Boolean)
      SyncLock m_CacheLock
        m_CachedComputerLogs.ComputerLogs.Clear()
      End SyncLock
      Try
        If p_DeleteCacheFileToo = True Then
          If File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "\ComputerLogsCache.txt") = True Then
            File.Delete(System.AppDomain.CurrentDomain.BaseDirectory & "\ComputerLogsCache.txt")
          End If
        End If
      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' Compares today's "yyyy-MM-dd" date with m_CurrentDate. On a change it hands back the old
    ''' date and walks each pair of consecutive days. For every span still open, it logs a closing
    ''' event late on the earlier day and a reopening event at 00:00:00 on the later day. For
    ''' example, with old date D and today D+2, GetDays gives [D, D+1, D+2] and the pairs (D,D+1)
    ''' and (D+1,D+2) are handled.
    ''' </summary>
    Public Sub GenerateAutomaticEventsIfDateHasChanged(ByRef p_OldDateIfDateChanged As String, p_MachineToLog As String)
      Dim DifferentDate As String = Now().ToString("yyyy-MM-dd")
      If DifferentDate <> m_CurrentDate Then
        'WE ARE IN A NEW DAY.
        p_OldDateIfDateChanged = m_CurrentDate

        Dim ListOfDays As New Generic.List(Of String)
        ListOfDays = GetDays(m_CurrentDate, DifferentDate)
        Dim Log As clsComputerLogsV2.clsComputerLogV2
        For LoopX As Integer = 0 To ListOfDays.Count - 2
          If ListOfDays.Count <> 0 Then


            ' Idle spans are split only in non-service mode. The closing UserWentActive at
            ' 23:59:58 is one second earlier than the Logoff at 23:59:59, so the idle span ends
            ' before the session on the same day.
            If m_WentIdleTimeStamp.Length > 0 And m_IsClientService = False Then
              'End of previous day
              Log = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.UserWentActive, p_MachineToLog, m_WentIdleUser, "", m_LoggedOnSession, "")
              Log.DateStamp = ListOfDays(LoopX)
              Log.TimeStamp = "23:59:58"
              m_CachedComputerLogs.AddLog(Log)
              Log = Nothing

              Log = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.UserWentIdle, p_MachineToLog, m_WentIdleUser, "", m_LoggedOnSession, "")
              Log.DateStamp = ListOfDays(LoopX + 1)
              Log.TimeStamp = "00:00:00"
              m_CachedComputerLogs.AddLog(Log)
              Log = Nothing
            End If


            If m_LoggedOnTimeStamp.Length > 0 And m_IsClientService = False Then
              'End of previous day
              Log = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.Logoff, p_MachineToLog, m_LoggedOnUser, "", m_LoggedOnSession, "")
              Log.DateStamp = ListOfDays(LoopX)
              Log.TimeStamp = "23:59:59"
              m_CachedComputerLogs.AddLog(Log)
              Log = Nothing

              Log = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.Logon, p_MachineToLog, m_LoggedOnUser, "", m_LoggedOnSession, "")
              Log.DateStamp = ListOfDays(LoopX + 1)
              Log.TimeStamp = "00:00:00"
              m_CachedComputerLogs.AddLog(Log)
              Log = Nothing
            End If

            ' Standby spans are tracked only in service mode and carry no user names.
            If m_WentIntoStandbyTimeStamp.Length > 0 And m_IsClientService = True Then
              'End of previous day
              Log = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.StandbyLeave, p_MachineToLog, "", "", m_LoggedOnSession, "")
              Log.DateStamp = ListOfDays(LoopX)
              Log.TimeStamp = "23:59:59"
              m_CachedComputerLogs.AddLog(Log)
              Log = Nothing

              Log = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.StandbyEnter, p_MachineToLog, "", "", m_LoggedOnSession, "")
              Log.DateStamp = ListOfDays(LoopX + 1)
              Log.TimeStamp = "00:00:00"
              m_CachedComputerLogs.AddLog(Log)
              Log = Nothing
            End If
          End If
        Next

      End If
      ' Updated after the split events are generated, so GetDays above still sees the previous
      ' date.
      If m_CurrentDate <> DifferentDate Then
        'New day
        m_CurrentDate = DifferentDate
      End If

    End Sub

    ''' <summary>
    ''' Everything runs inside m_CacheLock, so the day-change events and the new event enter the
    ''' cache together. StolenLine receives the previous date when the day changed and is passed to
    ''' the log constructor.
    ''' </summary>
    Public Sub AddLogToCache(p_ComputerLogTypeV2 As ComputerLogTypeV2, p_Username As String, p_ExtraInformation As String, p_SessionID As String, p_MachineToLog As String)
      SyncLock m_CacheLock
      Dim StolenLine As String = ""
      GenerateAutomaticEventsIfDateHasChanged(StolenLine, p_MachineToLog)

      Dim TempLog As clsComputerLogsV2.clsComputerLogV2 = Nothing
      TempLog = New clsComputerLogsV2.clsComputerLogV2(p_ComputerLogTypeV2, p_MachineToLog, p_Username, p_ExtraInformation, p_SessionID, StolenLine)
      ' If the constructor changed ExtraInformation for a heartbeat start, the constructed log is
      ' cached as is. A second log then carries the caller's value minus the constructed value
      ' minus one. For example, "10" and "7" give 2. A non-numeric value makes CInt throw out of
      ' the method, and SyncLock still releases the lock.
      If TempLog.LogType = ComputerLogTypeV2.OnlineHeartbeatStart Then
        If TempLog.ExtraInformation <> p_ExtraInformation Then
          m_CachedComputerLogs.AddLog(TempLog)
          Dim BadIndex As Integer = (CInt(p_ExtraInformation) - CInt(TempLog.ExtraInformation)) - 1
          TempLog = Nothing
          TempLog = New clsComputerLogsV2.clsComputerLogV2(p_ComputerLogTypeV2, p_MachineToLog, p_Username, CStr(BadIndex), p_SessionID, "")
        End If
      End If

      ' Taken from the constructed log so that the tracked state matches the timestamp that was
      ' actually logged.
      Dim TimeStamp As String = TempLog.TimeStamp

      ' Records which spans are open: logon and idle in non-service mode, standby in service mode.
      ' These fields drive the midnight split above.
      Select Case p_ComputerLogTypeV2

        Case Is = ComputerLogTypeV2.Logon
          If m_IsClientService = False Then
            m_LoggedOnTimeStamp = TimeStamp
            m_LoggedOnUser = p_Username
            m_LoggedOnSession = p_SessionID
          End If

        Case Is = ComputerLogTypeV2.Logoff
          If m_IsClientService = False Then
            m_LoggedOnTimeStamp = ""
            m_LoggedOnUser = ""
            m_LoggedOnSession = ""

          End If

        Case Is = ComputerLogTypeV2.StandbyEnter
          If m_IsClientService = True Then
            m_WentIntoStandbyTimeStamp = TimeStamp
          End If

        Case Is = ComputerLogTypeV2.StandbyLeave
          If m_IsClientService = True Then
            m_WentIntoStandbyTimeStamp = ""
          End If

        Case Is = ComputerLogTypeV2.UserWentIdle
          If m_IsClientService = False Then
            m_WentIdleTimeStamp = TimeStamp
            m_WentIdleUser = p_Username
            m_LoggedOnSession = p_SessionID
          End If

        Case Is = ComputerLogTypeV2.UserWentActive
          If m_IsClientService = False Then
            m_WentIdleTimeStamp = ""
            m_WentIdleUser = ""
            ' Keeps the session ID while the user is still logged on.
            If m_LoggedOnTimeStamp.Length = 0 Then m_LoggedOnSession = ""
          End If


      End Select
      m_CachedComputerLogs.AddLog(TempLog)
      End SyncLock

    End Sub

    ''' <summary>
    ''' Lists consecutive "yyyy-MM-dd" days from the start to the end, both inclusive. If the start
    ''' is not before the end, the list is empty. For example, start D and end D+2 add D and D+1,
    ''' the loop stops when tmpDate reaches D+2, and p_EndDate is appended. If the start and end are
    ''' 30 or more days apart, the guard empties the list, so no split events are made.
    ''' </summary>
    Private Function GetDays(p_StartDate As String, p_EndDate As String) As Generic.List(Of String)
      Dim RetList As New Generic.List(Of String)
      Dim tmpDate As DateTime = CDate(p_StartDate)
      Dim endDate As DateTime = CDate(p_EndDate)

      If tmpDate >= endDate Then Return RetList
      Do
        If RetList.Count > 28 Then RetList.Clear() : Exit Do 'Something has gone horribly wrong DateTime is Stuffed. 
        RetList.Add(tmpDate.ToString("yyyy-MM-dd"))
        tmpDate = tmpDate.AddDays(1)
      Loop Until tmpDate = endDate

      ' The end date is appended as the string passed in, not reformatted.
      If RetList.Count > 0 Then RetList.Add(p_EndDate)
      Return RetList
    End Function
#End Region

  End Class

#End Region

End Class
