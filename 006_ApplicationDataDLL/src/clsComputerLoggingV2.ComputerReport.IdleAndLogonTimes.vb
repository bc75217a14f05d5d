' Turns a computer's logged events (TimeLineOfEvents) into interval records: logon sessions,
' per-user idle spans, merged in-use spans with total and average logged-on time, and spans when
' the machine was on and awake with nobody actively using it. Each of the four passes clears and
' rebuilds its own list. The logon, user-idle and in-use passes pair each opening event with the
' first later event that closes it, store begin and end as date-and-time strings, and get a
' duration from GetTimeElapsedForEvent. The logon pass fills UserLogons and UserLogonsCount, which
' the user-idle and in-use passes read; the machine-idle pass combines StandbyTimes, TimeTurnedOn,
' UserLogons and UserIdles, so it needs the logon and user-idle passes done first. Under Option
' Compare Text every =, <> and Select Case on strings here ignores case.
Option Compare Text
Option Strict On

Partial Public Class clsComputerLoggingV2

    Partial Public Class clsReportsV2

        Partial Public Class clsDailyReport

            Partial Public Class clsComputerReport

                ''' <summary>
                ''' Builds a flat list of begin and end markers, sorts them by time, then sweeps
                ''' them in order while tracking power, standby, and which sessions are logged on or
                ''' idle. A machine-idle span opens at the first marker where the machine is on and
                ''' awake and either no session is logged on or as many sessions are idle as are
                ''' logged on. It closes at the next marker where that stops holding, the machine
                ''' turns off or it enters standby. Example: turnon 08:00, logon 08:05, idle 09:00,
                ''' active 09:30 yields spans 08:00-08:05 and 09:00-09:30.
                ''' </summary>
                Private Sub CalculateTotalIdleTimesOnTimeBasedOnEvents()

                    'first build a sorted list of events based on shutdown, start of standby, and the various logons/logoffs
                    Dim m_sortedEventList As New List(Of clsEventTime)
                    Dim obj As clsEventTime

                    ' Each standby interval yields a "standby" marker at its begin and a "resume"
                    ' marker at its end. On every marker built here the time sits in
                    ' DateTimeStampBegin and the kind in ExtraInformation, and the sort and the
                    ' sweep read only those fields.
                    For intCount = 0 To (StandbyTimes.Count - 1)
                        obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                        obj.DateTimeStampBegin = StandbyTimes.Item(intCount).DateTimeStampBegin
                        obj.ExtraInformation = "standby"
                        m_sortedEventList.Add(obj)
                        obj = Nothing
                        obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                        obj.DateTimeStampBegin = StandbyTimes.Item(intCount).DateTimeStampEnd
                        obj.ExtraInformation = "resume"
                        m_sortedEventList.Add(obj)
                        obj = Nothing
                    Next

                    Dim blnTickEventFound As Boolean
                    Dim blnStartupEventFound As Boolean

                    ' Power-on intervals whose TotalTime is -1 are skipped; each other one adds a
                    ' "turnon" marker at its begin and a "turnoff" marker at its end.
                    For intCount = 0 To (TimeTurnedOn.Count - 1)
                        If TimeTurnedOn.Item(intCount).TotalTime <> -1 Then
                            blnTickEventFound = False
                            blnStartupEventFound = False
                            For intRowCount = 0 To (StandbyTimes.Count - 1)
                                If StandbyTimes.Item(intRowCount).DateTimeStampBegin = TimeTurnedOn.Item(intCount).DateTimeStampEnd Then
                                ElseIf StandbyTimes.Item(intRowCount).DateTimeStampBegin = TimeTurnedOn.Item(intCount).DateTimeStampBegin Then
                                ElseIf StandbyTimes.Item(intRowCount).DateTimeStampEnd = TimeTurnedOn.Item(intCount).DateTimeStampBegin Then
                                ElseIf StandbyTimes.Item(intRowCount).DateTimeStampEnd = TimeTurnedOn.Item(intCount).DateTimeStampEnd Then
                                End If
                            Next
                            If blnStartupEventFound = False Then
                                obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                                obj.DateTimeStampBegin = TimeTurnedOn.Item(intCount).DateTimeStampBegin
                                obj.ExtraInformation = "turnon"
                                m_sortedEventList.Add(obj)
                                obj = Nothing
                            End If
                            If blnTickEventFound = False Then
                                obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                                obj.DateTimeStampBegin = TimeTurnedOn.Item(intCount).DateTimeStampEnd
                                obj.ExtraInformation = "turnoff"
                                m_sortedEventList.Add(obj)
                                obj = Nothing
                            End If
                        End If
                    Next

                    ' Logon sessions become "logon" and "logoff" markers tagged with their
                    ' SessionID, so the sweep can add and remove the right session; entries with
                    ' TotalTime -1 are left out.
                    For intCount As Integer = 0 To UserLogons.Count - 1
                        If UserLogons.Item(intCount).TotalTime <> -1 Then
                            obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                            obj.DateTimeStampBegin = UserLogons.Item(intCount).DateTimeStampBegin
                            obj.ExtraInformation = "logon"
                            obj.SessionID = UserLogons.Item(intCount).SessionID
                            m_sortedEventList.Add(obj)
                            obj = Nothing
                            obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                            obj.DateTimeStampBegin = UserLogons.Item(intCount).DateTimeStampEnd
                            obj.ExtraInformation = "logoff"
                            obj.SessionID = UserLogons.Item(intCount).SessionID
                            m_sortedEventList.Add(obj)
                            obj = Nothing
                        End If
                    Next

                    ' Each per-user idle span adds an "idle" and an "active" marker for its
                    ' session; no TotalTime filter is applied to these.
                    For intCount As Integer = 0 To UserIdles.Count - 1
                        obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                        obj.DateTimeStampBegin = UserIdles.Item(intCount).DateTimeStampBegin
                        obj.ExtraInformation = "idle"
                        obj.SessionID = UserIdles.Item(intCount).SessionID
                        m_sortedEventList.Add(obj)
                        obj = Nothing
                        obj = New ApplicationDataDLL.clsComputerLoggingV2.clsReportsV2.clsDailyReport.clsComputerReport.clsEventTime
                        obj.DateTimeStampBegin = UserIdles.Item(intCount).DateTimeStampEnd
                        obj.ExtraInformation = "active"
                        obj.SessionID = UserIdles.Item(intCount).SessionID
                        m_sortedEventList.Add(obj)
                        obj = Nothing
                    Next

                    ' Ties are ordered inside SortEventsByStartTime, and that matters to the
                    ' sweep: a logon at the same instant as a turnon is moved ahead of it.
                    ' Otherwise the turnon would open an idle span that the logon closes at once,
                    ' adding a zero-length span.
                    SortEventsByStartTime(m_sortedEventList)

                    ' ComputerIdles is rebuilt on each call; TotalTime is filled only in the final
                    ' loop, after every collected span has both ends.
                    ComputerIdles.Clear()

                    ' objIdleTime holds the machine-idle span that is currently open, or Nothing
                    ' when none is, so at most one span is open at a time.
                    Dim objIdleTime As clsEventTime = Nothing
                    ' Power and standby both start False, so no span can open before the first
                    ' turnon marker.
                    Dim blnTurnedOn As Boolean = False
                    Dim blnStandby As Boolean = False
                    ' lstSessionsInUse is a plain List, so two logon markers with one SessionID
                    ' add it twice, and one logoff removes only the first copy. lstSessionsInIdle
                    ' is kept free of duplicates by the Contains check on idle markers.
                    Dim lstSessionsInUse As New List(Of String)
                    Dim lstSessionsInIdle As New List(Of String)

                    ' The state is updated from the current marker first and only then tested, so
                    ' a span opens or closes at exactly that marker's time.
                    For intCount = 0 To (m_sortedEventList.Count - 1)

                        Select Case m_sortedEventList.Item(intCount).ExtraInformation
                            Case "standby"
                                blnStandby = True
                            Case "resume"
                                blnStandby = False
                            Case "turnon"
                                blnTurnedOn = True
                            Case "turnoff"
                                blnTurnedOn = False
                                ' A turnoff forgets every session, because all logons and idle
                                ' states end when the machine powers down. Any open span is closed
                                ' below, since blnTurnedOn is now False.
                                lstSessionsInUse.Clear()
                                lstSessionsInIdle.Clear()
                            Case "logon"
                                lstSessionsInUse.Add(m_sortedEventList.Item(intCount).SessionID)
                            Case "logoff"
                                ' Logoff removes the session from both lists, so a session that
                                ' logs off while idle no longer counts toward the idle total.
                                lstSessionsInUse.Remove(m_sortedEventList.Item(intCount).SessionID)
                                lstSessionsInIdle.Remove(m_sortedEventList.Item(intCount).SessionID)
                            Case "idle"
                                If lstSessionsInIdle.Contains(m_sortedEventList.Item(intCount).SessionID) = False Then
                                    lstSessionsInIdle.Add(m_sortedEventList.Item(intCount).SessionID)
                                End If
                            Case "active"
                                ' Removing a session that is not in the list leaves the list
                                ' unchanged.
                                lstSessionsInIdle.Remove(m_sortedEventList.Item(intCount).SessionID)
                        End Select

                        ' Example: with sessions s1 and s2 logged on and only s1 idle, the counts
                        ' are 1 and 2, so no span opens. Once s2 also goes idle both counts are 2,
                        ' and a span begins at that marker.
                        If blnTurnedOn = True AndAlso blnStandby = False Then
                            'computer is turned on and not in standby
                            If lstSessionsInUse.Count = 0 Then
                                'no one is logged on
                                If objIdleTime Is Nothing Then
                                    'no idle time is being built
                                    objIdleTime = New clsEventTime
                                    objIdleTime.DateStamp = m_sortedEventList.Item(intCount).DateStamp
                                    objIdleTime.DateTimeStampBegin = m_sortedEventList.Item(intCount).DateTimeStampBegin
                                Else
                                    'idle time is being built (error i guess?) keep building
                                End If
                            Else
                                'at least one computer is logged on
                                If lstSessionsInIdle.Count = lstSessionsInUse.Count Then
                                    'everybody is away
                                    If objIdleTime Is Nothing Then
                                        'no idle time is being built
                                        objIdleTime = New clsEventTime
                                        objIdleTime.DateStamp = m_sortedEventList.Item(intCount).DateStamp
                                        objIdleTime.DateTimeStampBegin = m_sortedEventList.Item(intCount).DateTimeStampBegin
                                    Else
                                        'idle time is being built (error i guess?) keep building
                                    End If
                                    'if every user went idle turn the PC idle as well
                                    'the PC is never really truly idle unless everyone is logged off, or some app is running on the login screen
                                Else
                                    'at least one person is still using the PC
                                    If objIdleTime Is Nothing Then
                                        'not idle so keep going
                                    Else
                                        'idle time is being built > finalizing time
                                        objIdleTime.DateTimeStampEnd = m_sortedEventList.Item(intCount).DateTimeStampBegin
                                        ' The span ends at the time of the marker that left fewer
                                        ' idle sessions than in-use ones, such as an active marker
                                        ' or a new logon. Clearing objIdleTime lets the next idle
                                        ' condition open a fresh span instead of extending this
                                        ' one.
                                        ComputerIdles.Add(objIdleTime)
                                        objIdleTime = Nothing
                                    End If
                                End If
                            End If
                        Else
                            'computer is turned off or in standby
                            If objIdleTime Is Nothing Then
                                'computer turned off but was not idle > just go on with life
                            Else
                                'computer turned off but was idle > errror occured > clean up and move ons
                                objIdleTime.DateTimeStampEnd = m_sortedEventList.Item(intCount).DateTimeStampBegin
                                ' Powering down or entering standby cuts an open span at that
                                ' marker, so idle time never covers time the machine was off or
                                ' asleep. A span still open after the last marker is not added to
                                ' ComputerIdles.
                                ComputerIdles.Add(objIdleTime)
                                objIdleTime = Nothing
                            End If
                        End If

                    Next

                    ' Durations are computed only after the sweep, once every collected span has
                    ' an end.
                    For intCount = 0 To (ComputerIdles.Count - 1)
                        ComputerIdles(intCount).TotalTime = GetTimeElapsedForEvent(ComputerIdles(intCount))
                    Next

                End Sub

                ''' <summary>
                ''' Sorts the caller's list in place by DateTimeStampBegin with a bubble sort. Each
                ''' outer pass walks adjacent pairs up to intCounter and swaps any pair whose first
                ''' time is later, so the latest remaining marker settles at position intCounter.
                ''' Both begin strings are parsed with CDate on every comparison. An empty list runs
                ''' no passes.
                ''' </summary>
                Private Sub SortEventsByStartTime(ByRef p_EventList As List(Of clsEventTime))

                    Dim objEventSwap As clsEventTime

                    For intCounter = (p_EventList.Count - 1) To 0 Step -1
                        For intEventCounter = 1 To intCounter
                            ' DateTime.CompareTo returns -1, 0 or 1 for earlier, equal or later,
                            ' which the three cases cover.
                            Select Case CDate(p_EventList.Item(intEventCounter - 1).DateTimeStampBegin).CompareTo(CDate(p_EventList.Item(intEventCounter).DateTimeStampBegin))
                                Case -1
                                    'NOTHING
                                Case 0
                                    ' At an equal time, a "logon", "active" or "standby" marker in
                                    ' the second slot is swapped in front of a neighbour of
                                    ' another kind, so the sweep handles it first. Two markers of
                                    ' the same kind keep their order. Example: "turnon" then
                                    ' "logon" at 08:00 become "logon", "turnon".
                                    If p_EventList.Item(intEventCounter - 1).ExtraInformation <> "logon" And p_EventList.Item(intEventCounter).ExtraInformation = "logon" Then
                                        objEventSwap = p_EventList.Item(intEventCounter - 1)
                                        p_EventList.Item(intEventCounter - 1) = p_EventList.Item(intEventCounter)
                                        p_EventList.Item(intEventCounter) = objEventSwap
                                    ElseIf p_EventList.Item(intEventCounter - 1).ExtraInformation <> "active" And p_EventList.Item(intEventCounter).ExtraInformation = "active" Then
                                        objEventSwap = p_EventList.Item(intEventCounter - 1)
                                        p_EventList.Item(intEventCounter - 1) = p_EventList.Item(intEventCounter)
                                        p_EventList.Item(intEventCounter) = objEventSwap
                                    ElseIf p_EventList.Item(intEventCounter - 1).ExtraInformation <> "standby" And p_EventList.Item(intEventCounter).ExtraInformation = "standby" Then
                                        objEventSwap = p_EventList.Item(intEventCounter - 1)
                                        p_EventList.Item(intEventCounter - 1) = p_EventList.Item(intEventCounter)
                                        p_EventList.Item(intEventCounter) = objEventSwap
                                    End If
                                ' The first marker is strictly later, so swapping moves the
                                ' earlier time forward.
                                Case 1
                                    objEventSwap = p_EventList.Item(intEventCounter - 1)
                                    p_EventList.Item(intEventCounter - 1) = p_EventList.Item(intEventCounter)
                                    p_EventList.Item(intEventCounter) = objEventSwap
                            End Select
                        Next
                    Next

                End Sub

                ''' <summary>
                ''' Builds UserIdles with one span per UserWentIdle event whose user has at least
                ''' one entry in UserLogons; the span ends at the first later event that closes it.
                ''' The username test makes this pass depend on UserLogons already being filled, and
                ''' idle events of users absent from it are ignored. Spans still left without an end
                ''' are removed at the close.
                ''' </summary>
                Private Sub CalcuateUserIdles()
                    '1) Identify all users logons
                    '2) For each logon, identify next idle event (stop looking once you find your logon twice (logoff or new logon))
                    '3) If idle was found, identify first next event (stop looking once you find the next active state [logoff, idle, or 
                    '    logon for user]

                    UserIdles.Clear()

                    Dim objIdleTime As clsEventTime = Nothing
                    Dim intLogonEventIndex As Integer = -1
                    For intUserEventCounter = 0 To (TimeLineOfEvents.Count - 1)
                        If TimeLineOfEvents.Item(intUserEventCounter).LogType = ComputerLogTypeV2.UserWentIdle Then
                            'the user's ignore/idle time
                            For intLogonCounter = 0 To (UserLogons.Count - 1)
                                ' The username match ignores case. Exit For stops at the first
                                ' match, so each idle event adds one span no matter how many
                                ' logons that user has.
                                If String.Compare(UserLogons.Item(intLogonCounter).Username, TimeLineOfEvents.Item(intUserEventCounter).Username, True) = 0 Then
                                    'found user
                                    objIdleTime = New clsEventTime
                                    objIdleTime.DateStamp = TimeLineOfEvents.Item(intUserEventCounter).DateStamp
                                    ' Date and time are joined with a space into one string, which
                                    ' the sort and merge code later parse with CDate.
                                    objIdleTime.DateTimeStampBegin = TimeLineOfEvents.Item(intUserEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intUserEventCounter).TimeStamp
                                    objIdleTime.Username = TimeLineOfEvents.Item(intUserEventCounter).Username
                                    objIdleTime.SessionID = TimeLineOfEvents.Item(intUserEventCounter).SessionID
                                    ' An empty end marks the span as not yet closed; any span
                                    ' whose end is still empty after the search is removed below.
                                    objIdleTime.DateTimeStampEnd = ""
                                    objIdleTime.ExtraInformation = ""
                                    ' EventIndexInList records where the idle event sits in
                                    ' TimeLineOfEvents, so the search for its end can start at the
                                    ' following event.
                                    objIdleTime.EventIndexInList = intUserEventCounter
                                    UserIdles.Add(objIdleTime)
                                    objIdleTime = Nothing
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    ' Each span's search walks the events after its idle event in timeline order;
                    ' the first event in the case list below that applies to the span decides its
                    ' end.
                    For intUserIdleCounter = 0 To (UserIdles.Count - 1)
                        intLogonEventIndex = UserIdles.Item(intUserIdleCounter).EventIndexInList + 1
                        'you cannot just look for the next active user time state 
                        'because if the user started the computer and left it on the log in screen
                        'or some applciation was left running on the login screen this may not be the original active state
                        For intUserContinuedEventCounter = intLogonEventIndex To (TimeLineOfEvents.Count - 1)
                            Select Case TimeLineOfEvents.Item(intUserContinuedEventCounter).LogType
                                ' A logoff or active event closes the span only if both SessionID
                                ' and username match. An event with an empty username also closes
                                ' a span whose user is "No User Logged On", whatever its session.
                                ' Events of other users fall through, and the search continues.
                                Case ComputerLogTypeV2.Logoff, ComputerLogTypeV2.UserWentActive
                                    'the next logoff or active event for that user
                                    If (TimeLineOfEvents.Item(intUserContinuedEventCounter).SessionID <> UserIdles.Item(intUserIdleCounter).SessionID OrElse String.Compare(TimeLineOfEvents.Item(intUserContinuedEventCounter).Username, UserIdles.Item(intUserIdleCounter).Username, True) <> 0) AndAlso Not (TimeLineOfEvents.Item(intUserContinuedEventCounter).Username = "" And UserIdles.Item(intUserIdleCounter).Username = "No User Logged On") Then
                                        ' Exit Select leaves only the Select; the loop still runs
                                        ' the end-of-timeline check and then moves to the next
                                        ' event.
                                        Exit Select
                                    End If
                                    UserIdles.Item(intUserIdleCounter).DateTimeStampEnd = TimeLineOfEvents.Item(intUserContinuedEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intUserContinuedEventCounter).TimeStamp
                                    UserIdles.Item(intUserIdleCounter).TotalTime = GetTimeElapsedForEvent(UserIdles.Item(intUserIdleCounter))
                                    Exit For
                                ' A shutdown closes the span whoever it belongs to, with a note
                                ' that no active event arrived first.
                                Case ComputerLogTypeV2.Shutdown
                                    'the next active event for that user
                                    UserIdles.Item(intUserIdleCounter).DateTimeStampEnd = TimeLineOfEvents.Item(intUserContinuedEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intUserContinuedEventCounter).TimeStamp
                                    UserIdles.Item(intUserIdleCounter).TotalTime = GetTimeElapsedForEvent(UserIdles.Item(intUserIdleCounter))
                                    UserIdles.Item(intUserIdleCounter).ExtraInformation = "Log Not Accurate - computer was shutdown before active event was received"
                                    Exit For
                                ' A startup means the span never got an end before the machine
                                ' came back up. The empty end makes the cleanup loop below drop
                                ' it.
                                Case ComputerLogTypeV2.Startup
                                    'the next active event for that user
                                    UserIdles.Item(intUserIdleCounter).DateTimeStampEnd = ""
                                    UserIdles.Item(intUserIdleCounter).TotalTime = -1
                                    UserIdles.Item(intUserIdleCounter).ExtraInformation = "Incomplete Log - computer may be been reset"
                                    Exit For
                                ' StandbyEnter sets an end but has no Exit For, so the search
                                ' continues. A later closing event, or the end-of-timeline check,
                                ' overwrites this end.
                                Case ComputerLogTypeV2.StandbyEnter
                                    'the next active event for that user
                                    UserIdles.Item(intUserIdleCounter).DateTimeStampEnd = TimeLineOfEvents.Item(intUserContinuedEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intUserContinuedEventCounter).TimeStamp
                                    UserIdles.Item(intUserIdleCounter).TotalTime = GetTimeElapsedForEvent(UserIdles.Item(intUserIdleCounter))
                            End Select

                            ' Reaching the last timeline event without an Exit For means nothing
                            ' closed the span, so it ends at the last event's time with a warning
                            ' note. If that last event did close the span, Exit For ran first and
                            ' this check is skipped. An idle event that is itself the last event
                            ' gets no search and keeps its empty end.
                            If intUserContinuedEventCounter = (TimeLineOfEvents.Count - 1) Then
                                UserIdles.Item(intUserIdleCounter).DateTimeStampEnd = TimeLineOfEvents.Item(intUserContinuedEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intUserContinuedEventCounter).TimeStamp
                                UserIdles.Item(intUserIdleCounter).TotalTime = GetTimeElapsedForEvent(UserIdles.Item(intUserIdleCounter))
                                UserIdles.Item(intUserIdleCounter).ExtraInformation = "Log Not Accurate - no user went active alert received (idle time may be totally wrong)"
                            End If
                        Next
                    Next

                    'get rid of the Idles that are incomplete
                    For intCpunt As Integer = (UserIdles.Count - 1) To 0 Step -1
                        'incomplete times are those without enters - the exits in those cases are at startup
                        If UserIdles.Item(intCpunt).DateTimeStampEnd = "" Then
                            ' The loop runs from the end, so RemoveAt never shifts an item that
                            ' has not been checked yet.
                            UserIdles.RemoveAt(intCpunt)
                        End If
                    Next

                End Sub

                ''' <summary>
                ''' Builds ComputerInUse from spans that start at each Logon or UserWentActive
                ''' event. A span ends at the next shutdown or standby, or at a logoff or idle event
                ''' of the same session or user. Overlapping spans are then merged so that time
                ''' shared by several sessions counts once, and the merged durations sum into
                ''' ComputerLoggedOnTime. TotalUsersLoggedOnTime and AverageUserLoggedOnTime come
                ''' from UserLogons and UserLogonsCount, so the logon pass must run first.
                ''' </summary>
                Private Sub CalculateTotalLoggedOnTimeBasedOnEvents()


                    ComputerInUse.Clear()

                    Dim objInUse As clsEventTime
                    ' Every Logon and every UserWentActive begins a span, so one logon split by
                    ' idle periods yields one span per active stretch. Example: logon 08:00, idle
                    ' 09:00, active 09:30, logoff 17:00 gives 08:00-09:00 and 09:30-17:00.
                    For intCount = 0 To (TimeLineOfEvents.Count - 1)
                        If TimeLineOfEvents.Item(intCount).LogType = ComputerLogTypeV2.Logon OrElse TimeLineOfEvents.Item(intCount).LogType = ComputerLogTypeV2.UserWentActive Then
                            objInUse = New clsEventTime
                            objInUse.DateStamp = TimeLineOfEvents.Item(intCount).DateStamp
                            objInUse.DateTimeStampBegin = TimeLineOfEvents.Item(intCount).DateStamp & " " & TimeLineOfEvents.Item(intCount).TimeStamp
                            objInUse.Username = TimeLineOfEvents.Item(intCount).Username
                            objInUse.SessionID = TimeLineOfEvents.Item(intCount).SessionID
                            objInUse.DateTimeStampEnd = ""
                            objInUse.ExtraInformation = ""
                            objInUse.EventIndexInList = intCount
                            ComputerInUse.Add(objInUse)
                        End If
                    Next


                    Dim intLogonEventIndex As Integer
                    ' The loop changes only properties of the spans, never the list itself, so the
                    ' For Each enumeration stays valid.
                    For Each objUseTime In ComputerInUse

                        intLogonEventIndex = objUseTime.EventIndexInList + 1
                        ' The end defaults to the last timeline event's time, so a span with no
                        ' closing event still has an end that can be parsed; the scan below
                        ' overwrites it when it finds a closing event.
                        objUseTime.DateTimeStampEnd = TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).DateStamp & " " & TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).TimeStamp
                        For intSecondEventCounter = intLogonEventIndex To (TimeLineOfEvents.Count - 1)
                            Select Case TimeLineOfEvents.Item(intSecondEventCounter).LogType
                                ' Shutdown and StandbyEnter close the span whoever it belongs to.
                                ' A logoff or idle event closes it only when its SessionID or its
                                ' username matches; otherwise Continue For moves on to the next
                                ' event. All other event types, including another Logon, are
                                ' passed over.
                                Case ComputerLogTypeV2.Shutdown, ComputerLogTypeV2.Logoff, ComputerLogTypeV2.UserWentIdle, ComputerLogTypeV2.StandbyEnter
                                    If TimeLineOfEvents.Item(intSecondEventCounter).LogType = ComputerLogTypeV2.UserWentIdle OrElse TimeLineOfEvents.Item(intSecondEventCounter).LogType = ComputerLogTypeV2.Logoff Then
                                        If TimeLineOfEvents.Item(intSecondEventCounter).SessionID = objUseTime.SessionID OrElse TimeLineOfEvents.Item(intSecondEventCounter).Username = objUseTime.Username Then
                                            objUseTime.DateTimeStampEnd = TimeLineOfEvents.Item(intSecondEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intSecondEventCounter).TimeStamp
                                        Else
                                            Continue For
                                        End If
                                    Else
                                        objUseTime.DateTimeStampEnd = TimeLineOfEvents.Item(intSecondEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intSecondEventCounter).TimeStamp
                                    End If
                                    ' Exit For keeps the first closing event found.
                                    Exit For
                            End Select
                        Next
                    Next

                    ' The outer loop compares each remaining span with every span after it. The
                    ' For limit is read only once, at entry, so after removals the counter can
                    ' pass the list's new last index. Those extra passes do nothing, because the
                    ' While runs only while intComparisonCounter is below the current Count.
                    For intUserIdleCounter = 0 To (ComputerInUse.Count - 1) Step 0
                        'its 0 because eventually we may remove items from the list and so taht will falsely change the index

                        'see if consecuative logons by one user can be combined
                        'If you login to a computer from multiple PCs 
                        Dim intComparisonCounter As Integer = intUserIdleCounter + 1
                        While intComparisonCounter < ComputerInUse.Count
                            If intUserIdleCounter <> intComparisonCounter Then
                                'same logon time - only count one
                                Select Case CDate(ComputerInUse.Item(intUserIdleCounter).DateTimeStampBegin).CompareTo(CDate(ComputerInUse.Item(intComparisonCounter).DateTimeStampBegin))
                                    ' The first span starts earlier. Example: first 08:00-12:00
                                    ' and second 10:00-14:00 overlap, so the first becomes
                                    ' 08:00-14:00 and the second is removed. An end equal to the
                                    ' other span's begin counts as no overlap, so 08:00-09:00 and
                                    ' 09:00-10:00 stay separate.
                                    Case -1
                                        'the first event occurs first
                                        'check to see if the first event ends midway (or after) the second event
                                        If CDate(ComputerInUse.Item(intUserIdleCounter).DateTimeStampEnd).CompareTo(CDate(ComputerInUse.Item(intComparisonCounter).DateTimeStampBegin)) < 1 Then
                                            'the two session times dont overlap at all
                                            intComparisonCounter += 1
                                            Continue While
                                        End If
                                        ' The spans overlap; comparing their ends decides whether
                                        ' the first is stretched to the second's end or already
                                        ' covers it.
                                        Select Case CDate(ComputerInUse.Item(intUserIdleCounter).DateTimeStampEnd).CompareTo(CDate(ComputerInUse.Item(intComparisonCounter).DateTimeStampEnd))
                                            Case -1
                                                'the first event overlaps the second event
                                                'remove the second event, but elongate the end time of the first to match the end time icluded in the second event
                                                ComputerInUse.Item(intUserIdleCounter).DateTimeStampEnd = ComputerInUse.Item(intComparisonCounter).DateTimeStampEnd
                                                ' After RemoveAt the next span shifts into
                                                ' intComparisonCounter, so Continue While re-checks
                                                ' that index without advancing it.
                                                ComputerInUse.RemoveAt(intComparisonCounter)
                                                Continue While
                                            Case 0
                                                'the first event completely encapsolates the second
                                                ComputerInUse.RemoveAt(intComparisonCounter)
                                                Continue While
                                            Case 1
                                                'the first event completely encapsolates the second
                                                ComputerInUse.RemoveAt(intComparisonCounter)
                                                Continue While
                                        End Select
                                    ' With equal starts, whichever span ends later is kept. If the
                                    ' first span is removed, Continue For keeps the counter
                                    ' unchanged, so the span that shifted into its place is
                                    ' compared from the next index onward.
                                    Case 0
                                        'should never happen
                                        Select Case CDate(ComputerInUse.Item(intUserIdleCounter).DateTimeStampEnd).CompareTo(CDate(ComputerInUse.Item(intComparisonCounter).DateTimeStampEnd))
                                            Case -1
                                                'the second event completely encapsolates the first
                                                ComputerInUse.RemoveAt(intUserIdleCounter)
                                                Continue For
                                            Case 0
                                                'the first event completely encapsolates the second
                                                ComputerInUse.RemoveAt(intComparisonCounter)
                                                Continue While
                                            Case 1
                                                'the first event completely encapsolates the second
                                                ComputerInUse.RemoveAt(intComparisonCounter)
                                                Continue While
                                        End Select
                                    ' The first span starts later. Example: first 10:00-15:00 and
                                    ' second 08:00-12:00 overlap, so the first becomes 08:00-15:00
                                    ' and the second is removed; had the first ended at or before
                                    ' 12:00, it would have been removed instead. A first start
                                    ' equal to the second's end counts as no overlap.
                                    Case 1
                                        'the first event occurs after the second event starts
                                        'check to see if the first event starts before or at the same time as the second event
                                        If CDate(ComputerInUse.Item(intUserIdleCounter).DateTimeStampBegin).CompareTo(CDate(ComputerInUse.Item(intComparisonCounter).DateTimeStampEnd)) > -1 Then
                                            'the two session times dont overlap at all
                                            intComparisonCounter += 1
                                            Continue While
                                        End If
                                        Select Case CDate(ComputerInUse.Item(intUserIdleCounter).DateTimeStampEnd).CompareTo(CDate(ComputerInUse.Item(intComparisonCounter).DateTimeStampEnd))
                                            Case -1
                                                'the second event completely encapsolates the first
                                                ComputerInUse.RemoveAt(intUserIdleCounter)
                                                Continue For
                                            Case 0
                                                'the second event completely encapsolates the first
                                                ComputerInUse.RemoveAt(intUserIdleCounter)
                                                Continue For
                                            Case 1
                                                'the second event overlaps the first event
                                                'reduce the length of the second to no longer overlap the first
                                                ComputerInUse.Item(intUserIdleCounter).DateTimeStampBegin = ComputerInUse.Item(intComparisonCounter).DateTimeStampBegin
                                                ' Only the begin changes; the first span keeps its
                                                ' later end.
                                                ComputerInUse.RemoveAt(intComparisonCounter)
                                                Continue While
                                        End Select
                                End Select
                            End If
                            intComparisonCounter += 1

                        End While
                        ' The counter advances only here, after the current span has been compared
                        ' with every span after it.
                        intUserIdleCounter += 1
                    Next

                    ' The totals are reset before summing, so repeated calls do not accumulate.
                    ComputerLoggedOnTime = 0
                    TotalUsersLoggedOnTime = 0
                    ComputerLogons.Clear()

                    For intUserIdleCounter = 0 To (ComputerInUse.Count - 1)
                        ' Each merged span's duration is added to ComputerLoggedOnTime, and the
                        ' span's Clone is added to ComputerLogons.
                        ComputerInUse.Item(intUserIdleCounter).TotalTime = GetTimeElapsedForEvent(ComputerInUse.Item(intUserIdleCounter))
                        ComputerLoggedOnTime += ComputerInUse.Item(intUserIdleCounter).TotalTime
                        ComputerLogons.Add(ComputerInUse.Item(intUserIdleCounter).Clone)
                    Next

                    ' TotalUsersLoggedOnTime sums per-logon durations with no merging, so two
                    ' sessions open at the same time both count here, unlike in
                    ' ComputerLoggedOnTime. Entries with TotalTime -1 are skipped.
                    For intLogonCounter As Integer = 0 To (UserLogons.Count - 1)
                        If UserLogons.Item(intLogonCounter).TotalTime <> -1 Then
                            TotalUsersLoggedOnTime = TotalUsersLoggedOnTime + UserLogons.Item(intLogonCounter).TotalTime
                        End If
                    Next

                    ' The divisor is UserLogonsCount, which leaves out the placeholder entries. For
                    ' example, 60 and 30 plus one placeholder give 90 / 2 = 45. With no logons the
                    ' average is zero.
                    If UserLogonsCount > 0 Then
                        AverageUserLoggedOnTime = TotalUsersLoggedOnTime / UserLogonsCount
                    Else
                        AverageUserLoggedOnTime = 0
                    End If

                End Sub

                ''' <summary>
                ''' Builds UserLogons with one record per Logon event. Each record ends at the first
                ''' later Shutdown, or at a Logon or Logoff of the same user or session, and records
                ''' without a usable end are discarded. Afterwards UserLogonsCount counts the kept
                ''' records that do not belong to "No User Logged On";
                ''' CalculateTotalLoggedOnTimeBasedOnEvents divides by it for the average.
                ''' </summary>
                Private Sub CalculateLogons()
                    '1) Identify all users logons
                    '2) For each logon, identify next logoff and stop looking once you find your logon twice (logoff or new logons
                    '3) If logoff was found, identify first next event (stop looking once you find the next most recent logon event for the same user

                    UserLogons.Clear()

                    Dim objLogonTime As clsEventTime = Nothing
                    Dim intLogonEventIndex As Integer = -1
                    For intLogonEventCounter = 0 To (TimeLineOfEvents.Count - 1)
                        ' Every Logon event gets a record, including those whose user is "No User
                        ' Logged On"; such records get TotalTime 0 once closed.
                        If TimeLineOfEvents.Item(intLogonEventCounter).LogType = ComputerLogTypeV2.Logon Then
                            'the user's logout/login time
                            objLogonTime = New clsEventTime
                            objLogonTime.DateStamp = TimeLineOfEvents.Item(intLogonEventCounter).DateStamp
                            objLogonTime.DateTimeStampBegin = TimeLineOfEvents.Item(intLogonEventCounter).DateStamp & " " & TimeLineOfEvents.Item(intLogonEventCounter).TimeStamp
                            objLogonTime.Username = TimeLineOfEvents.Item(intLogonEventCounter).Username
                            objLogonTime.DateTimeStampEnd = ""
                            objLogonTime.ExtraInformation = ""
                            objLogonTime.EventIndexInList = intLogonEventCounter
                            objLogonTime.SessionID = TimeLineOfEvents.Item(intLogonEventCounter).SessionID
                            UserLogons.Add(objLogonTime)
                            objLogonTime = Nothing
                        End If
                    Next
                    For intLogonCounter = 0 To (UserLogons.Count - 1)
                        ' The search for the end starts at the event right after the logon itself.
                        intLogonEventIndex = UserLogons.Item(intLogonCounter).EventIndexInList + 1
                        For intLogoffCounter = intLogonEventIndex To (TimeLineOfEvents.Count - 1)
                            Select Case TimeLineOfEvents.Item(intLogoffCounter).LogType
                                ' A Logon or Logoff is skipped when its username differs (ignoring
                                ' case) and its SessionID is empty or differs (case-sensitive); a
                                ' Shutdown always closes the record. Example: user A logs on in
                                ' session 1, user B logs on in session 2, then A logs off in
                                ' session 1; B's logon is skipped and A's logoff closes A's
                                ' record. A second logon by the same user also closes the earlier
                                ' record.
                                Case ComputerLogTypeV2.Shutdown, ComputerLogTypeV2.Logon, ComputerLogTypeV2.Logoff
                                    'the next logon or logoff for that user, or the next shutdown
                                    If (TimeLineOfEvents.Item(intLogoffCounter).LogType = ComputerLogTypeV2.Logon Or TimeLineOfEvents.Item(intLogoffCounter).LogType = ComputerLogTypeV2.Logoff) AndAlso String.Compare(TimeLineOfEvents.Item(intLogoffCounter).Username, UserLogons.Item(intLogonCounter).Username, True) <> 0 AndAlso (TimeLineOfEvents.Item(intLogoffCounter).SessionID.Length <= 0 OrElse String.Compare(TimeLineOfEvents.Item(intLogoffCounter).SessionID, UserLogons.Item(intLogonCounter).SessionID) <> 0) Then
                                        Exit Select
                                    End If
                                    UserLogons.Item(intLogonCounter).DateTimeStampEnd = TimeLineOfEvents.Item(intLogoffCounter).DateStamp & " " & TimeLineOfEvents.Item(intLogoffCounter).TimeStamp
                                    ' "No User Logged On" records get zero duration instead of the
                                    ' elapsed time, so they add nothing to TotalUsersLoggedOnTime.
                                    If String.Compare(UserLogons.Item(intLogonCounter).Username, "No User Logged On", True) = 0 Then
                                        UserLogons.Item(intLogonCounter).TotalTime = 0
                                    Else
                                        UserLogons.Item(intLogonCounter).TotalTime = GetTimeElapsedForEvent(UserLogons.Item(intLogonCounter))
                                    End If
                                    Exit For
                                Case ComputerLogTypeV2.Startup
                                    'the computer started, but was not shutdown or logged off previously
                                    'or the computer crashed
                                    'this case is a (lesser-known) problem of Windows 7 machines (sometimes Vista)
                                    'some machine were found that logged on at the exact time of the next startup
                                    'this is because whenever the computer is turned back on Windows looks for the next scheduled service
                                    'to run so it can go back to sleep
                                    'this prevents a infinite loop of startup, login, service run, startup....
                                    UserLogons.Item(intLogonCounter).TotalTime = -1
                                    ' The empty end is what makes the removal loop below drop this
                                    ' record.
                                    UserLogons.Item(intLogonCounter).DateTimeStampEnd = ""
                                    UserLogons.Item(intLogonCounter).ExtraInformation = "Incomplete Log - computer wasn't shut down or logged off"
                                    Exit For
                            End Select
                            ' If the scan reaches the final event without an Exit For, the record
                            ' ends there with a note. A Logon that is itself the last event gets
                            ' no scan, keeps its empty end and is removed below.
                            If intLogoffCounter = (TimeLineOfEvents.Count - 1) Then
                                UserLogons.Item(intLogonCounter).DateTimeStampEnd = TimeLineOfEvents.Item(intLogoffCounter).DateStamp & " " & TimeLineOfEvents.Item(intLogoffCounter).TimeStamp
                                If String.Compare(UserLogons.Item(intLogonCounter).Username, "No User Logged On", True) = 0 Then
                                    UserLogons.Item(intLogonCounter).TotalTime = 0
                                Else
                                    UserLogons.Item(intLogonCounter).TotalTime = GetTimeElapsedForEvent(UserLogons.Item(intLogonCounter))
                                End If
                                UserLogons.Item(intLogonCounter).ExtraInformation = "Incomplete Log - user is proably still logged on"
                            End If
                        Next
                    Next

                    ' Backward iteration keeps RemoveAt from shifting unchecked records. It drops
                    ' the records ended by a startup and any logon that was the final event.
                    For intLogonCounter As Integer = (UserLogons.Count - 1) To 0 Step -1
                        'incomplete times are those without enters - the exits in those cases are at startup
                        If UserLogons.Item(intLogonCounter).DateTimeStampEnd = "" Then
                            UserLogons.RemoveAt(intLogonCounter)
                        End If
                    Next

                    UserLogonsCount = 0

                    ' The count is taken after removal, so only closed records of real users
                    ' count. With none, the average in CalculateTotalLoggedOnTimeBasedOnEvents
                    ' becomes 0.
                    For intLogonCounter As Integer = 0 To (UserLogons.Count - 1)
                        If String.Compare(UserLogons.Item(intLogonCounter).Username, "No User Logged On", True) <> 0 Then
                            UserLogonsCount += 1
                        End If
                    Next

                End Sub

            End Class
        End Class
    End Class
End Class
