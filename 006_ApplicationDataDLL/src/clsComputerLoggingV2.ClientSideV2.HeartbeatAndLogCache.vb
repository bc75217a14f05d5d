Option Compare Text
Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.Management
Imports System.Security.Principal

Partial Public Class clsComputerLoggingV2

#Region "Client Side Methods/Functions"

    Partial Public Class clsClientSideV2
        ''' <summary>
        ''' Uptime in whole seconds, taken when the object is built. Each heartbeat entry logs the
        ''' difference from this reading. ToggleOnlineHearbeatTime resets it, so time before the
        ''' timer was switched on is not counted.
        ''' </summary>
        Private m_LastSystemUpTime As Long = SystemUpTime()

        Private m_CachedComputerLogs As New clsComputerLogsV2
        Private ReadOnly m_CacheLock As New Object
        Private m_ComputerName As String = Environment.MachineName
        ''' <summary>
        ''' When empty, each heartbeat is logged once, under m_ComputerName. When set, the same
        ''' seconds are also logged a second time under this name.
        ''' </summary>
        Private m_PhyicalMachine As String = "" 'this will be the network machine name if the client is a vista sp1 or higher and a virtual machine
        ''' <summary>
        ''' 600000 ms, so once started this fires about every ten minutes, and each entry covers the
        ''' uptime since the previous reading.
        ''' </summary>
        Private WithEvents m_OnlineHeartbeatTimer As New Timers.Timer(600000)

        ''' <summary>
        ''' Compared as text against the same yyyy-MM-dd format. Any difference, forward or
        ''' backward, counts as a date change.
        ''' </summary>
        Private m_CurrentDate As String = Now.ToString("yyyy-MM-dd") 'allows us to know whether to generate automatic events
        ''' <summary>
        ''' A non-empty value in this and the timestamp fields below marks a stretch still open,
        ''' which the date-change events split across days.
        ''' </summary>
        Private m_WentIntoStandbyTimeStamp As String = "" 'stores the timestamp of when the PC went into standby so that we can generate automatic standby events if the date changes
        Private m_LoggedOnTimeStamp As String = "" 'stores the timestamp of when the user logged on so that we can generate automatic log off events if the date changes
        Private m_LoggedOnUser As String = "" 'stores the name of the user who logged on
        Private m_WentIdleTimeStamp As String = "" 'stores the timestamp of when the user went idle so that we can generate automatic went active events if the date changes
        Private m_WentIdleUser As String = "" 'stores the name of the user who went idle
        Private m_LoggedOnSession As String = "" 'stores the session name of the user who logged in
        ''' <summary>
        ''' When True, a date change generates only the standby pair. The idle and logon pairs are
        ''' skipped even when their timestamps are set.
        ''' </summary>
        Private m_IsClientService As Boolean = False
        Private m_IsIdle As Boolean = False

        ''' <summary>
        ''' Generates automatic events if the date has changed.  This has the effect that the reports can be generated for each day
        ''' since the client will not have PC went into standby event on the 30th and the 22:00 PC wakeup time on the 31st.  This solves
        ''' that problem as we automatically generate a PC went into standby event at 23:59:58 on the 30th and a PC woke up event at
        ''' 00:00:00 on the 31st so that the PC is correctly shown to be on during the whole of the 30th and the whole of the 31st.
        ''' </summary>
        Public Sub GenerateAutomaticEventsIfDateHasChanged(ByVal p_MachineToLog As String)
            Dim l_NewDate As String = Now.ToString("yyyy-MM-dd")
            SyncLock m_CacheLock

            If l_NewDate <> m_CurrentDate Then
                'the date has changed so add in lines to take the log back to the start of the day

                Dim l_DateList As New List(Of String)
                ' The loop pairs entry i with entry i + 1. Three days A, B, C give the boundaries
                ' A-B and B-C, and a list of fewer than two days adds no events.
                l_DateList = GetDays(m_CurrentDate, l_NewDate)

                For loopIndex As Integer = 0 To l_DateList.Count - 2
                    If l_DateList.Count <> 0 Then
                        If m_WentIdleTimeStamp.Length > 0 And m_IsClientService = False Then
                            ' The idle stretch is closed at 23:59:58, one second before the logoff
                            ' at 23:59:59, so on the earlier day the user goes active before
                            ' logging off.
                            Dim l_ActivateLog As clsComputerLogsV2.clsComputerLogV2 = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.UserWentActive,
                                                                                                                                p_MachineToLog,
                                                                                                                                m_WentIdleUser,
                                                                                                                                "",
                                                                                                                                m_LoggedOnSession,
                                                                                                                                "")
                            l_ActivateLog.DateStamp = l_DateList(loopIndex)
                            l_ActivateLog.TimeStamp = "23:59:58" 'has been set to seconds based, as initially (using first client created) the 
                            'reports were inconsistent as you couldn't reconcile the change in minutes and seconds with the hours and minutes
                            'as seconds wasn't taken into account.  This change to seconds fixes this problem.  This change will affect all other
                            'reports bar the normal reports too
                            m_CachedComputerLogs.AddLog(l_ActivateLog)
                            l_ActivateLog = Nothing

                            Dim l_IdleLog As clsComputerLogsV2.clsComputerLogV2 = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.UserWentIdle,
                                                                                                                                p_MachineToLog,
                                                                                                                                m_WentIdleUser,
                                                                                                                                "",
                                                                                                                                m_LoggedOnSession,
                                                                                                                                "")
                            ' Reopened at 00:00:00 on the next day, so the idle stretch runs on
                            ' across the boundary.
                            l_IdleLog.DateStamp = l_DateList(loopIndex + 1)
                            l_IdleLog.TimeStamp = "00:00:00"
                            m_CachedComputerLogs.AddLog(l_IdleLog)
                            l_IdleLog = Nothing
                        End If

                        ' This pair uses m_LoggedOnUser while the idle pair uses m_WentIdleUser.
                        ' Both pairs carry m_LoggedOnSession.
                        If m_LoggedOnTimeStamp.Length > 0 And m_IsClientService = False Then

                            Dim l_LogOffLog As clsComputerLogsV2.clsComputerLogV2 = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.Logoff,
                                                                                                                            p_MachineToLog,
                                                                                                                            m_LoggedOnUser,
                                                                                                                            "",
                                                                                                                            m_LoggedOnSession,
                                                                                                                            "")
                            l_LogOffLog.DateStamp = l_DateList(loopIndex)
                            l_LogOffLog.TimeStamp = "23:59:59"
                            m_CachedComputerLogs.AddLog(l_LogOffLog)
                            l_LogOffLog = Nothing

                            Dim l_LogOnLog As clsComputerLogsV2.clsComputerLogV2 = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.Logon,
                                                                                                                            p_MachineToLog,
                                                                                                                            m_LoggedOnUser,
                                                                                                                            "",
                                                                                                                            m_LoggedOnSession,
                                                                                                                            "")
                            l_LogOnLog.DateStamp = l_DateList(loopIndex + 1)
                            l_LogOnLog.TimeStamp = "00:00:00"
                            m_CachedComputerLogs.AddLog(l_LogOnLog)
                            l_LogOnLog = Nothing
                        End If

                        ' Only in service mode. These entries carry no user name.
                        If m_WentIntoStandbyTimeStamp.Length > 0 And m_IsClientService = True Then
                            'a service person won't log on and off so we need a special case for him/her
                            Dim l_StandbyLeaveLog As clsComputerLogsV2.clsComputerLogV2 = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.StandbyLeave,
                                                                                                                                p_MachineToLog,
                                                                                                                                "",
                                                                                                                                "",
                                                                                                                                m_LoggedOnSession,
                                                                                                                                "")
                            l_StandbyLeaveLog.DateStamp = l_DateList(loopIndex)
                            l_StandbyLeaveLog.TimeStamp = "23:59:59"
                            m_CachedComputerLogs.AddLog(l_StandbyLeaveLog)
                            l_StandbyLeaveLog = Nothing

                            Dim l_StandbyEnterLog As clsComputerLogsV2.clsComputerLogV2 = New clsComputerLogsV2.clsComputerLogV2(ComputerLogTypeV2.StandbyEnter,
                                                                                                                                p_MachineToLog,
                                                                                                                                "",
                                                                                                                                "",
                                                                                                                                m_LoggedOnSession,
                                                                                                                                "")
                            l_StandbyEnterLog.DateStamp = l_DateList(loopIndex + 1)
                            l_StandbyEnterLog.TimeStamp = "00:00:00"
                            m_CachedComputerLogs.AddLog(l_StandbyEnterLog)
                            l_StandbyEnterLog = Nothing
                        End If
                    End If
                Next
            End If

            'update the current date
            If m_CurrentDate <> l_NewDate Then
                ' Updated after the loop, so each date change generates its events once. A second
                ' call on the same day finds the dates equal and adds nothing.
                m_CurrentDate = l_NewDate
            End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Splits on vbNewLine (CR LF) and caches each non-empty line as its own log. Text
        ''' separated only by LF stays a single line.
        ''' </summary>
        Public Sub AddLogToCache(ByVal p_LogAsString As String)
            Dim lines() As String
            lines = Split(p_LogAsString, vbNewLine)

            SyncLock m_CacheLock
                For loopIndex As Integer = 0 To lines.Length - 1
                    If lines(loopIndex).Length <> 0 Then m_CachedComputerLogs.AddLog(lines(loopIndex))
                Next
            End SyncLock
        End Sub

        Public Function GetAllCachedLogs(ByVal p_SortList As Boolean) As String
            SyncLock m_CacheLock
                Return m_CachedComputerLogs.Item(p_SortList)
            End SyncLock
        End Function

        ''' <summary>
        ''' Logs the whole seconds since the last reading, then moves the reading forward, so
        ''' consecutive calls never count the same second twice. Example: a last reading of 1200 and
        ''' a current reading of 1800 log 600.
        ''' </summary>
        Public Function GenerateEntryForOnlineTimeSinceLastUpdate() As Long
            Dim l_Diff As Long
            SyncLock m_CacheLock
            Dim l_CurrentTickCount As Long = SystemUpTime()

            l_Diff = l_CurrentTickCount - m_LastSystemUpTime

            'update the time so that the seconds are only counted once ;)
            m_LastSystemUpTime = l_CurrentTickCount

            AddLogToCache(ComputerLogTypeV2.OnlineHeartbeatStart, "", CStr(l_Diff), "", m_ComputerName)
            If m_PhyicalMachine <> "" Then AddLogToCache(ComputerLogTypeV2.OnlineHeartbeatStart, "", CStr(l_Diff), "", m_PhyicalMachine)
            Return l_Diff
            End SyncLock
        End Function

        ''' <summary>
        ''' Timers.Timer raises Elapsed on a thread-pool thread, so this runs alongside whatever
        ''' thread calls the other members of this class.
        ''' </summary>
        Private Sub m_OnlineHeartbeatTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_OnlineHeartbeatTimer.Elapsed
            GenerateEntryForOnlineTimeSinceLastUpdate()
        End Sub

        ''' <summary>
        ''' Stopping does not log the seconds since the last heartbeat. Turning the timer back on
        ''' resets the reading, which drops them.
        ''' </summary>
        Public Sub ToggleOnlineHearbeatTime(ByVal p_TurnOn As Boolean)
            If p_TurnOn = True Then

                'initialise the time so that we only count from when the heartbeat timer was enabled
                m_LastSystemUpTime = SystemUpTime()

                'start the timer
                m_OnlineHeartbeatTimer.Start()
            Else
                m_OnlineHeartbeatTimer.Stop()
            End If
        End Sub

        Public Sub SaveLogCache(ByVal p_SortList As Boolean, ByVal p_ClearLogsAfter As Boolean)
            SyncLock m_CacheLock
            Try
                ' With nothing cached the method returns before writing, so an earlier cache file
                ' is left as it is.
                If m_CachedComputerLogs.ComputerLogs.Count = 0 Then Return
                Dim l_ComputerLogsAsText As String = m_CachedComputerLogs.Item(p_SortList)
                ' Replaces any existing cache file rather than appending to it.
                System.IO.File.WriteAllText(AppDomain.CurrentDomain.BaseDirectory & "\ComputerLogsCache.txt", l_ComputerLogsAsText)

                ' The clear comes after the write. If the write throws, the exception is passed
                ' to the caller and the logs stay in memory.
                If p_ClearLogsAfter Then
                    m_CachedComputerLogs.ComputerLogs.Clear()
                End If
            Catch ex As Exception
                Throw
            End Try
            End SyncLock
        End Sub

        Public Sub LoadLogCache()
            SyncLock m_CacheLock
            If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\ComputerLogsCache.txt") Then
                ' Anything already cached in memory is discarded and replaced by the file's lines.
                m_CachedComputerLogs.ComputerLogs.Clear()
                Dim lines() As String
                lines = System.IO.File.ReadAllLines(AppDomain.CurrentDomain.BaseDirectory & "\ComputerLogsCache.txt")
                For loopIndex As Integer = 0 To lines.Length - 1
                    If lines(loopIndex).Length <> 0 Then
                        m_CachedComputerLogs.AddLog(lines(loopIndex))
                    End If
                Next
                ' A failed delete is ignored. The file then stays, and its lines are loaded again
                ' on the next call.
                Try
                    'delete the file as it's no longer needed
                    IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "\ComputerLogsCache.txt")
                Catch ex As Exception
                End Try
            End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Seconds since the performance counter started: counter divided by frequency, with CLng
        ''' rounding to the nearest whole number and ties going to even. For example 35,000,000 /
        ''' 10,000,000 = 3.5 gives 4, and 25,000,000 / 10,000,000 = 2.5 gives 2.
        ''' </summary>
        Private Function SystemUpTime() As Long
            Dim l_Result As Long
            Dim l_Frequency As Long
            Dim l_Counter As Long
            Try
                QueryPerformanceCounter(l_Counter)
                QueryPerformanceFrequency(l_Frequency)
                l_Result = CLng(l_Counter / l_Frequency)
            Catch ex As Exception
                ' A zero frequency makes the division Infinity or NaN. CLng then throws, and the
                ' uptime is reported as 0.
                l_Result = 0
            End Try
            Return l_Result
        End Function
    End Class

#End Region

End Class
