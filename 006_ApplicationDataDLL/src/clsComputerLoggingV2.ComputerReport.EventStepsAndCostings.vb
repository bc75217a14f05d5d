' Turns a day's timeline of computer log events into intervals (time powered on, standby, per-user
' logons, activity and idles, and whole-computer in-use and idle spans), then into day-rate and
' night-rate time totals, energy used and cost. Each interval is a clsEventTime whose empty
' DateTimeStampEnd marks it open. Start helpers append open entries, and end helpers stamp the end
' and compute TotalTime. Handlers such as addStartup, addShutdown, enterStandby and leaveStandby
' combine these helpers, and getNextSetOfEvents hands out the timeline in groups of same-timestamp
' events. CalculateCostings prices the lists only after it has recomputed the totals. Option
' Compare Text makes the = and <> string tests in this file ignore case.
Option Compare Text

Partial Public Class clsComputerLoggingV2

    Partial Public Class clsReportsV2
        Partial Public Class clsDailyReport
            Partial Public Class clsComputerReport

                'day totals

                Private Sub setComputerIdleInUse(ByVal turnedOn As Boolean, ByVal standby As Boolean, ByRef loggedin As List(Of String), ByRef idle As List(Of String), ByRef evts As clsComputerLogsV2.clsComputerLogV2, ByRef computerInUseEvent As clsEventTime, ByRef computeridleEvent As clsEventTime)
                    ' Keeps the whole-computer in-use and idle spans in step with the current
                    ' event. The caller holds the two open spans and passes them ByRef so they
                    ' survive between calls; a span that closes is filed in ComputerInUse or
                    ' ComputerIdles and reset to Nothing. With the machine on and not in standby,
                    ' it counts as idle if no user is logged in or if the idle list is as long as
                    ' the logged-in list (for example one logged in and one idle). Otherwise it
                    ' counts as in use.
                    If turnedOn = True And standby = False Then
                        ' With no one logged in, any open in-use span closes and an idle span
                        ' opens. If an idle span is already running it is kept, so repeated calls
                        ' keep its original begin time.
                        If loggedin.Count = 0 Then
                            'end computer in use
                            If computerInUseEvent IsNot Nothing Then
                                computerInUseEvent.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                ComputerInUse.Add(computerInUseEvent)
                                computerInUseEvent = Nothing
                            End If
                            'start idle
                            If computeridleEvent Is Nothing Then
                                computeridleEvent = New clsEventTime
                                computeridleEvent.DateStamp = evts.DateStamp
                                computeridleEvent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                            End If
                        ElseIf idle.Count = loggedin.Count Then
                            'end computer in use
                            If computerInUseEvent IsNot Nothing Then
                                computerInUseEvent.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                ComputerInUse.Add(computerInUseEvent)
                                computerInUseEvent = Nothing
                            End If
                            'start idle
                            If computeridleEvent Is Nothing Then
                                computeridleEvent = New clsEventTime
                                computeridleEvent.DateStamp = evts.DateStamp
                                computeridleEvent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                            End If
                        Else
                            ' At least one logged-in user is not idle, for example two logged in
                            ' and one idle. An in-use span opens if none is running and the idle
                            ' span closes, both stamped with this same event time, so the two
                            ' spans meet without a gap.
                            If computerInUseEvent Is Nothing Then
                                computerInUseEvent = New clsEventTime
                                computerInUseEvent.DateStamp = evts.DateStamp
                                computerInUseEvent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                            End If
                            If computeridleEvent IsNot Nothing Then
                                computeridleEvent.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                ComputerIdles.Add(computeridleEvent)
                                computeridleEvent = Nothing
                            End If
                        End If
                    Else
                        ' When the machine is turned off or in standby, neither span may stay
                        ' open, so whichever is running is closed and filed. A later
                        ' on-and-not-standby call opens a fresh one.
                        If computerInUseEvent IsNot Nothing Then
                            computerInUseEvent.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                            ComputerInUse.Add(computerInUseEvent)
                            computerInUseEvent = Nothing
                        End If
                        If computeridleEvent IsNot Nothing Then
                            computeridleEvent.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                            ComputerIdles.Add(computeridleEvent)
                            computeridleEvent = Nothing
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' A turned-on interval opens only when none is open, so a second startup with no
                ''' shutdown in between keeps the running interval rather than adding another. Any
                ''' user idles, logons and active sessions still open are treated as left over from
                ''' before the restart, so they are closed at the startup time with an inaccuracy
                ''' note.
                ''' </summary>
                Private Sub addStartup(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    'if last computer startup in computerday did not have a shutdown following,
                    '   then this is the shutdown corresponding to that startup
                    If TimeTurnedOn.Count = 0 OrElse TimeTurnedOn(TimeTurnedOn.Count - 1).DateTimeStampEnd <> "" Then
                        startTimeTurnedOn(evts)
                    End If
                    'if any user idle time was left on the system when it was shutdown, end it
                    endUnclosedUserIdles(evts)
                    endUnclosedUserLogons(evts)
                    endUnclosedUserActiveSessions(evts)
                End Sub

                ''' <summary>
                ''' The turned-on interval is closed only if the last one is open, because
                ''' endLastTimeTurnedOn always stamps the last entry and would otherwise overwrite a
                ''' finished interval's end. After that, every still-open user active, logon and
                ''' idle entry ends at the shutdown time with an inaccuracy note.
                ''' </summary>
                Private Sub addShutdown(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    'as soon as computer is shutdown, it is no longer on, so if time turned on, then end it
                    If TimeTurnedOn.Count > 0 AndAlso TimeTurnedOn(TimeTurnedOn.Count - 1).DateTimeStampEnd = "" Then
                        endLastTimeTurnedOn(evts)
                    End If
                    'if any user active time was on when the system was shutdow, end it
                    endUnclosedUserActiveSessions(evts)
                    endUnclosedUserLogons(evts)

                    'if any user idle time was left on the system when it was shutdown, end it
                    endUnclosedUserIdles(evts)
                End Sub

                ''' <summary>
                ''' Only the user actives and idles that match this event's session or username are
                ''' closed; other users' entries stay open. A standby interval opens unless one is
                ''' already open, and the turned-on interval closes at the same stamp, so time on
                ''' and time in standby are split at this point.
                ''' </summary>
                Private Sub enterStandby(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    'stop all user idles that match
                    endUserActiveThatMatch(evts)
                    endUserIdlesThatMatch(evts)

                    'if there was no start of standby event, create on fake one
                    If StandbyTimes.Count = 0 OrElse StandbyTimes(StandbyTimes.Count - 1).DateTimeStampEnd <> "" Then
                        startStandbyEvent(evts)
                    End If
                    If TimeTurnedOn.Count > 0 AndAlso TimeTurnedOn(TimeTurnedOn.Count - 1).DateTimeStampEnd = "" Then
                        endLastTimeTurnedOn(evts)
                    End If
                End Sub

                ''' <summary>
                ''' When there is no standby on record, a standby is started at the leave event
                ''' itself, and endStandbyTime then closes it at that same stamp. Only an empty list
                ''' triggers this: if the last standby is already closed, nothing new opens and
                ''' endStandbyTime leaves it untouched. The computer then counts as on again unless
                ''' a turned-on interval is already open.
                ''' </summary>
                Private Sub leaveStandby(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    'need to create a fake one if no start was found in raw data
                    If StandbyTimes.Count = 0 Then
                        startStandbyEvent(evts)
                    End If

                    'end standby event
                    endStandbyTime(evts)

                    'turn on computer
                    If TimeTurnedOn.Count = 0 OrElse TimeTurnedOn(TimeTurnedOn.Count - 1).DateTimeStampEnd <> "" Then
                        startTimeTurnedOn(evts)
                    End If
                End Sub

                ''' <summary>
                ''' Closes every open active entry at the given event's time, whatever its user or
                ''' session. Entries already closed are skipped, so a second call changes nothing
                ''' more. TotalTime comes from GetTimeElapsedForEvent, using the begin and the end
                ''' just set.
                ''' </summary>
                Private Sub endUnclosedUserActiveSessions(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If UserActives.Count > 0 Then
                        For Each tevt As clsEventTime In UserActives
                            If tevt.DateTimeStampEnd = "" Then
                                tevt.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                tevt.TotalTime = GetTimeElapsedForEvent(tevt)
                                tevt.ExtraInformation = "Log Not Accurate - computer was shutdown before active event was received"
                            End If
                        Next
                    End If
                End Sub
                ''' <summary>
                ''' Does the same sweep as for active sessions, applied to logons, and writes the
                ''' same shutdown note on each entry it closes.
                ''' </summary>
                Private Sub endUnclosedUserLogons(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If UserLogons.Count > 0 Then
                        For Each tevt As clsEventTime In UserLogons
                            If tevt.DateTimeStampEnd = "" Then
                                tevt.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                tevt.TotalTime = GetTimeElapsedForEvent(tevt)
                                tevt.ExtraInformation = "Log Not Accurate - computer was shutdown before active event was received"
                            End If
                        Next
                    End If
                End Sub

                ''' <summary>
                ''' Open idles closed here never saw a matching return to activity, so the note
                ''' warns that their duration runs to this event instead.
                ''' </summary>
                Private Sub endUnclosedUserIdles(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If UserIdles.Count > 0 Then
                        For Each tevt As clsEventTime In UserIdles
                            If tevt.DateTimeStampEnd = "" Then
                                tevt.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                tevt.TotalTime = GetTimeElapsedForEvent(tevt)
                                tevt.ExtraInformation = "Log Not Accurate - no user went active alert received (idle time may be totally wrong)"
                            End If
                        Next
                    End If
                End Sub

                ''' <summary>
                ''' An open logon matches when its session ID is equal or its username is equal
                ''' ignoring case. One event can therefore close several entries, including the same
                ''' user's logons on other sessions.
                ''' </summary>
                Private Sub endUserLogonsThatMatch(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If UserLogons.Count > 0 Then
                        For Each tevt As clsEventTime In UserLogons
                            If tevt.DateTimeStampEnd = "" Then
                                If evts.SessionID = tevt.SessionID OrElse String.Compare(evts.Username, tevt.Username, True) = 0 Then
                                    tevt.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                    tevt.TotalTime = GetTimeElapsedForEvent(tevt)
                                End If
                            End If
                        Next
                    End If
                End Sub

                ''' <summary>
                ''' Uses the same matching rule as for logons. enterStandby relies on it so that a
                ''' standby ends only the matching user's activity.
                ''' </summary>
                Private Sub endUserActiveThatMatch(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If UserActives.Count > 0 Then
                        For Each tevt As clsEventTime In UserActives
                            If tevt.DateTimeStampEnd = "" Then
                                If evts.SessionID = tevt.SessionID OrElse String.Compare(evts.Username, tevt.Username, True) = 0 Then
                                    tevt.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                    tevt.TotalTime = GetTimeElapsedForEvent(tevt)
                                End If
                            End If
                        Next
                    End If
                End Sub

                ''' <summary>
                ''' Uses the same session-or-username rule. Entries that do not match keep running,
                ''' and so do entries already closed.
                ''' </summary>
                Private Sub endUserIdlesThatMatch(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If UserIdles.Count > 0 Then
                        For Each tevt As clsEventTime In UserIdles
                            If tevt.DateTimeStampEnd = "" Then
                                If evts.SessionID = tevt.SessionID OrElse String.Compare(evts.Username, tevt.Username, True) = 0 Then
                                    tevt.DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                                    tevt.TotalTime = GetTimeElapsedForEvent(tevt)
                                End If
                            End If
                        Next
                    End If
                End Sub

                ''' <summary>
                ''' Opens a logon entry with an empty end, which marks it as open for the end
                ''' helpers. EventIndexInList records where in TimeLineOfEvents the start came from,
                ''' as set by getNextSetOfEvents. Clearing the local afterwards does not touch the
                ''' entry already in the list.
                ''' </summary>
                Private Sub startUserLogon(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    Dim tevent As New clsEventTime
                    tevent.DateStamp = evts.DateStamp
                    tevent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                    tevent.Username = evts.Username
                    tevent.DateTimeStampEnd = ""
                    tevent.ExtraInformation = ""
                    tevent.EventIndexInList = evts.indexIntoTimeLine
                    tevent.SessionID = evts.SessionID
                    UserLogons.Add(tevent)
                    tevent = Nothing
                End Sub

                ''' <summary>
                ''' Idle entries carry SessionID as well as Username so that endUserIdlesThatMatch
                ''' can match on either.
                ''' </summary>
                Private Sub startUserIdles(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    Dim tevent As New clsEventTime
                    tevent.DateStamp = evts.DateStamp
                    tevent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                    tevent.Username = evts.Username
                    tevent.SessionID = evts.SessionID
                    tevent.DateTimeStampEnd = ""
                    tevent.ExtraInformation = ""
                    tevent.EventIndexInList = evts.indexIntoTimeLine
                    UserIdles.Add(tevent)
                End Sub

                ''' <summary>
                ''' Active entries are built the same way, and several may be open at once, for
                ''' different users or sessions.
                ''' </summary>
                Private Sub startUserActives(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    Dim tevent As New clsEventTime
                    tevent.DateStamp = evts.DateStamp
                    tevent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                    tevent.Username = evts.Username
                    tevent.SessionID = evts.SessionID
                    tevent.DateTimeStampEnd = ""
                    tevent.ExtraInformation = ""
                    tevent.EventIndexInList = evts.indexIntoTimeLine
                    UserActives.Add(tevent)
                End Sub

                ''' <summary>
                ''' Standby entries keep the triggering username but no session ID. endStandbyTime
                ''' always works on the last one in the list, not on a matched entry.
                ''' </summary>
                Private Sub startStandbyEvent(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    Dim tevent As New clsEventTime
                    tevent.DateStamp = evts.DateStamp
                    tevent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                    tevent.Username = evts.Username
                    tevent.DateTimeStampEnd = ""
                    tevent.ExtraInformation = ""
                    tevent.EventIndexInList = evts.indexIntoTimeLine
                    StandbyTimes.Add(tevent)
                    tevent = Nothing
                End Sub
                ''' <summary>
                ''' Needs at least one standby entry, because it indexes the last element;
                ''' leaveStandby makes sure of this. Only an open last entry is closed, so a second
                ''' leave cannot move an end already recorded.
                ''' </summary>
                Private Sub endStandbyTime(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    If StandbyTimes(StandbyTimes.Count - 1).DateTimeStampEnd = "" Then
                        StandbyTimes(StandbyTimes.Count - 1).DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                        StandbyTimes(StandbyTimes.Count - 1).TotalTime = GetTimeElapsedForEvent(StandbyTimes(StandbyTimes.Count - 1))
                    End If
                End Sub

                ''' <summary>
                ''' A new turned-on interval gets an initial TotalTime parsed from the event's
                ''' ExtraInformation, or 0 when that is empty; CLng throws on text that is not
                ''' numeric. endLastTimeTurnedOn replaces this value with the measured elapsed time,
                ''' so the seed only reaches the totals for an interval that stays open.
                ''' </summary>
                Private Sub startTimeTurnedOn(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    Dim tevent As New clsEventTime
                    tevent.DateStamp = evts.DateStamp
                    tevent.DateTimeStampBegin = evts.DateStamp & " " & evts.TimeStamp
                    tevent.Username = ""
                    tevent.DateTimeStampEnd = ""
                    tevent.ExtraInformation = ""
                    tevent.EventIndexInList = evts.indexIntoTimeLine
                    If evts.ExtraInformation.Length > 0 Then
                        tevent.TotalTime = CLng(evts.ExtraInformation)
                    Else
                        tevent.TotalTime = 0
                    End If
                    TimeTurnedOn.Add(tevent)
                    tevent = Nothing
                End Sub
                ''' <summary>
                ''' Callers must make sure the list is non-empty and check that the last entry is
                ''' open. This stamps the last entry unconditionally and recomputes its TotalTime
                ''' from begin and end.
                ''' </summary>
                Private Sub endLastTimeTurnedOn(ByVal evts As clsComputerLogsV2.clsComputerLogV2)
                    TimeTurnedOn(TimeTurnedOn.Count - 1).DateTimeStampEnd = evts.DateStamp & " " & evts.TimeStamp
                    TimeTurnedOn(TimeTurnedOn.Count - 1).TotalTime = GetTimeElapsedForEvent(TimeTurnedOn(TimeTurnedOn.Count - 1))
                End Sub

                ''' <summary>
                ''' Returns the run of consecutive timeline events that share the same date and
                ''' time, starting at startIndex, and leaves startIndex just past that run for the
                ''' next call. Example: events 3 and 4 are at 10:00:00 and event 5 is at 10:00:05;
                ''' called with startIndex 3, it returns events 3 and 4 and sets startIndex to 5.
                ''' Past the end of the timeline the list is empty, but startIndex still grows by
                ''' one.
                ''' </summary>
                Private Function getNextSetOfEvents(Optional ByRef startIndex As Integer = 0) As List(Of clsComputerLogsV2.clsComputerLogV2)
                    ' Assigning Nothing gives DateTime's default value, which serves as the "no
                    ' previous time" marker. The first event taken is therefore always added
                    ' without a comparison.
                    Dim prevDate As DateTime = Nothing
                    Dim returnList As New List(Of clsComputerLogsV2.clsComputerLogV2)
                    For intLoop As Integer = startIndex To TimeLineOfEvents.Count - 1
                        If prevDate <> Nothing Then
                            ' A later event ends the run if it lacks a date or time, or if its
                            ' combined stamp differs. CDate parses the text by the current
                            ' culture's rules and throws if it cannot.
                            If String.IsNullOrEmpty(TimeLineOfEvents(intLoop).DateStamp) OrElse String.IsNullOrEmpty(TimeLineOfEvents(intLoop).TimeStamp) OrElse Not prevDate.Equals(CDate(TimeLineOfEvents(intLoop).DateStamp & " " & TimeLineOfEvents(intLoop).TimeStamp)) Then
                                Exit For
                            End If
                        End If
                        ' Each returned event learns its own timeline position here, and the start
                        ' helpers copy it into EventIndexInList.
                        TimeLineOfEvents(intLoop).indexIntoTimeLine = intLoop
                        startIndex = intLoop
                        returnList.Add(TimeLineOfEvents(intLoop))
                        ' Only a stamped event updates prevDate. If the run starts with an
                        ' unstamped event, prevDate stays at the default, so the next event is
                        ' also taken without a comparison.
                        If Not String.IsNullOrEmpty(TimeLineOfEvents(intLoop).DateStamp) AndAlso Not String.IsNullOrEmpty(TimeLineOfEvents(intLoop).TimeStamp) Then
                            prevDate = CDate(TimeLineOfEvents(intLoop).DateStamp & " " & TimeLineOfEvents(intLoop).TimeStamp)
                        End If
                    Next
                    ' startIndex holds the last index added, so stepping it once moves it to the
                    ' first event not yet returned.
                    startIndex += 1
                    Return returnList
                End Function

                ''' <summary>
                ''' Rebuilds every time total from zero, so it can run repeatedly. The rate
                ''' boundaries are clock times from the parent, placed on the report's date.
                ''' </summary>
                Private Sub CalculateTotals()
                    'turn day rate begin and night begin into date time
                    Dim d_NightRateBegin As DateTime = CDate(DateOfReport & " " & m_RefToParent.NighRateBegin)
                    Dim d_DayRateBegin As DateTime = CDate(DateOfReport & " " & m_RefToParent.DayRateBegin)

                    'sort the standby times into day rate and night rate
                    TotalStandbyTimeDayRate = 0
                    TotalStandbyTimeNightRate = 0
                    For intLoop As Integer = 0 To StandbyTimes.Count - 1
                        ' Standby entries whose TotalTime is -1 are left out of both rate totals.
                        If StandbyTimes(intLoop).TotalTime <> -1 Then
                            WorkOutTimeAtDayRateAndNightRate(d_NightRateBegin, d_DayRateBegin, StandbyTimes(intLoop), TotalStandbyTimeDayRate, TotalStandbyTimeNightRate)
                        End If
                    Next

                    'total the user idle time
                    UserIdleTime = 0
                    For intLoop As Integer = 0 To UserIdles.Count - 1
                        If UserIdles(intLoop).TotalTime <> -1 Then
                            ' The idle sum skips the same -1 value as the standby loop, and the
                            ' average below divides by the full count of idle entries, including
                            ' any that were skipped.
                            UserIdleTime += UserIdles(intLoop).TotalTime
                        End If
                    Next
                    ' This is Double division, so with no idle entries it is 0/0, which gives NaN
                    ' rather than an exception.
                    AverageUserIdleTime = CDbl(UserIdleTime) / CDbl(UserIdles.Count)


                    'compute the computer idle time
                    TotalComputerIdleTimeDayRate = 0
                    TotalComputerIdleTimeNightRate = 0
                    For intLoop As Integer = 0 To ComputerIdles.Count - 1
                        ' Computer idle and turned-on spans are split without the -1 check that
                        ' standby entries get.
                        WorkOutTimeAtDayRateAndNightRate(d_NightRateBegin, d_DayRateBegin, ComputerIdles(intLoop), TotalComputerIdleTimeDayRate, TotalComputerIdleTimeNightRate)
                    Next

                    'sort the time turned on into day rate and night rate
                    TotalTimeTurnedOnDayRate = 0
                    TotalTimeTurnedOnNightRate = 0
                    For intLoop As Integer = 0 To TimeTurnedOn.Count - 1
                        WorkOutTimeAtDayRateAndNightRate(d_NightRateBegin, d_DayRateBegin, TimeTurnedOn(intLoop), TotalTimeTurnedOnDayRate, TotalTimeTurnedOnNightRate)
                    Next

                End Sub
                ''' <summary>
                ''' Adds one event's TotalTime to the day or night total passed ByRef, splitting it
                ''' at whichever boundary it crosses. The split uses DateDiff in seconds, so
                ''' TotalTime is taken to be in seconds. With day-only pricing, everything goes to
                ''' the day total.
                ''' </summary>
                Private Sub WorkOutTimeAtDayRateAndNightRate(ByVal p_NightRateBegin As DateTime, ByVal p_DayRateBegin As DateTime, ByVal p_Event As clsEventTime, ByRef p_TotalDayTime As Long, ByRef p_TotalNightTime As Long)
                    If m_RefToParent.UseDayRateOnly = True Then
                        p_TotalDayTime += p_Event.TotalTime
                    Else

                        ' An open event has no end to split at, so its whole TotalTime goes to one
                        ' rate chosen by its start. It goes to night if it starts before day-rate
                        ' begin or at or after night-rate begin, and to day in between.
                        If p_Event.DateTimeStampEnd.Length = 0 Then
                            If CDate(p_Event.DateTimeStampBegin) < p_DayRateBegin Then
                                p_TotalNightTime += p_Event.TotalTime
                            ElseIf CDate(p_Event.DateTimeStampBegin) >= p_NightRateBegin Then
                                p_TotalNightTime += p_Event.TotalTime
                            Else
                                p_TotalDayTime += p_Event.TotalTime
                            End If
                        Else

                            'standby starts before day rate begins
                            If CDate(p_Event.DateTimeStampBegin) < p_DayRateBegin Then
                                'if it ends before day rate begins, then it is all at night rate
                                If CDate(p_Event.DateTimeStampEnd) <= p_DayRateBegin Then
                                    p_TotalNightTime += p_Event.TotalTime
                                Else
                                    ' Example with the day rate from 07:00 and the night rate from
                                    ' 23:00: an event from 06:30 to 08:00 with TotalTime 5400 puts
                                    ' 1800 seconds at night rate and the remaining 3600 at day
                                    ' rate. On this path, everything after day-rate begin goes to
                                    ' the day total, even if the event also runs past night-rate
                                    ' begin.
                                    Dim nightintervel As Long = DateDiff(DateInterval.Second, CDate(p_Event.DateTimeStampBegin), p_DayRateBegin)
                                    p_TotalNightTime += nightintervel
                                    p_TotalDayTime += p_Event.TotalTime - nightintervel
                                End If

                                'standby starts after day rate begin and before end of day rate
                            ElseIf CDate(p_Event.DateTimeStampBegin) < p_NightRateBegin Then
                                If CDate(p_Event.DateTimeStampEnd) <= p_NightRateBegin Then
                                    p_TotalDayTime += p_Event.TotalTime
                                Else
                                    ' Example with the same boundaries: 22:00 to 23:30 with
                                    ' TotalTime 5400 gives 3600 seconds at day rate up to 23:00
                                    ' and 1800 at night rate. Everything after night-rate begin
                                    ' counts as night time, even past midnight.
                                    Dim dayinterval As Long = DateDiff(DateInterval.Second, CDate(p_Event.DateTimeStampBegin), p_NightRateBegin)
                                    p_TotalDayTime += dayinterval
                                    p_TotalNightTime += p_Event.TotalTime - dayinterval
                                End If

                                'standby starts after day rate end (night rate)
                            Else
                                ' An event that starts at or after night-rate begin counts wholly
                                ' at night rate, however long it runs.
                                p_TotalNightTime += p_Event.TotalTime
                            End If
                        End If
                    End If
                End Sub
                ''' <summary>
                ''' Recomputes the totals first, so the costs reflect the current interval lists.
                ''' Standby time is priced at the parent's standby wattage, and turned-on and
                ''' computer-idle time both at the when-on wattage. Each is split by the day and
                ''' night unit costs.
                ''' </summary>
                Public Sub CalculateCostings()
                    'calculate total time onnline, run in standby, being idle by: day rate, night rate
                    Call CalculateTotals()

                    'work out costs day and night rate: time online, time in standby, time idle
                    CostOfStandbyDayRate = ConvertTimeToMoney(m_RefToParent.TypicalPcStandbyPowerInWatts, m_RefToParent.DayRateCostInPoundPerKW, TotalStandbyTimeDayRate)
                    CostOfStandbyNightRate = ConvertTimeToMoney(m_RefToParent.TypicalPcStandbyPowerInWatts, m_RefToParent.NightRateCostInPoundPerKW, TotalStandbyTimeNightRate)

                    CostOfBeingOnDayRate = ConvertTimeToMoney(m_RefToParent.TypicalPcPowerWhenOnInWatts, m_RefToParent.DayRateCostInPoundPerKW, TotalTimeTurnedOnDayRate)
                    CostOfBeingOnNightRate = ConvertTimeToMoney(m_RefToParent.TypicalPcPowerWhenOnInWatts, m_RefToParent.NightRateCostInPoundPerKW, TotalTimeTurnedOnNightRate)

                    'work out total power used day and night rate: time online, time standby, time is idle
                    TotalPowerUsedBeingOnDayRate = ConvertTimeToPowerUsed(m_RefToParent.TypicalPcPowerWhenOnInWatts, TotalTimeTurnedOnDayRate)
                    TotalPowerUsedBeingOnNightRate = ConvertTimeToPowerUsed(m_RefToParent.TypicalPcPowerWhenOnInWatts, TotalTimeTurnedOnNightRate)
                    TotalPowerUsedInStandbyDayRate = ConvertTimeToPowerUsed(m_RefToParent.TypicalPcStandbyPowerInWatts, TotalStandbyTimeDayRate)
                    TotalPowerUsedInStandbyNightRate = ConvertTimeToPowerUsed(m_RefToParent.TypicalPcStandbyPowerInWatts, TotalStandbyTimeNightRate)


                    ' Idle time is priced at the when-on wattage because setComputerIdleInUse
                    ' opens idle spans only while the computer is on and not in standby.
                    CostOfIdleTimeDayRate = ConvertTimeToMoney(m_RefToParent.TypicalPcPowerWhenOnInWatts, m_RefToParent.DayRateCostInPoundPerKW, TotalComputerIdleTimeDayRate)
                    CostOfIdleTimeNightRate = ConvertTimeToMoney(m_RefToParent.TypicalPcPowerWhenOnInWatts, m_RefToParent.NightRateCostInPoundPerKW, TotalComputerIdleTimeNightRate)

                    TotalPowerUsedWhenIdleOnDayRate = ConvertTimeToPowerUsed(m_RefToParent.TypicalPcPowerWhenOnInWatts, TotalComputerIdleTimeDayRate)
                    TotalPowerUsedWhenIdleNightRate = ConvertTimeToPowerUsed(m_RefToParent.TypicalPcPowerWhenOnInWatts, TotalComputerIdleTimeNightRate)

                End Sub

                ''' <summary>
                ''' Rebuilds StandbyTimes from the raw timeline rather than from the event handlers,
                ''' discarding any entries already there. The first pass opens one entry per
                ''' StandbyEnter and remembers its timeline position. The second pass scans forward
                ''' from the event after each enter to the first StandbyLeave.
                ''' </summary>
                Private Sub CalculateStandbyTimes()
                    StandbyTimes.Clear()
                    Dim tevent As clsEventTime = Nothing
                    Dim lastStandbyIndex As Integer = -1

                    For intLoop As Integer = 0 To TimeLineOfEvents.Count - 1
                        If TimeLineOfEvents(intLoop).LogType = ComputerLogTypeV2.StandbyEnter Then
                            tevent = New clsEventTime
                            tevent.DateStamp = TimeLineOfEvents(intLoop).DateStamp
                            tevent.DateTimeStampBegin = TimeLineOfEvents(intLoop).DateStamp & " " & TimeLineOfEvents(intLoop).TimeStamp
                            tevent.Username = TimeLineOfEvents(intLoop).Username
                            tevent.DateTimeStampEnd = ""
                            tevent.ExtraInformation = ""
                            tevent.EventIndexInList = intLoop
                            StandbyTimes.Add(tevent)
                            tevent = Nothing
                        End If
                    Next

                    For intLoop As Integer = 0 To StandbyTimes.Count - 1
                        ' Scanning starts just after each enter event, so two enters before one
                        ' leave both end at that same leave.
                        lastStandbyIndex = StandbyTimes(intLoop).EventIndexInList + 1
                        For intLoop2 As Integer = lastStandbyIndex To TimeLineOfEvents.Count - 1
                            Select Case TimeLineOfEvents(intLoop2).LogType
                                ' Heartbeats pass through, and so does every other type not
                                ' listed, since there is no Case Else; only a StandbyLeave ends
                                ' the scan early.
                                Case ComputerLogTypeV2.OnlineHeartbeatEnd, ComputerLogTypeV2.OnlineHeartbeatStart
                                    'just ignore
                                Case ComputerLogTypeV2.StandbyLeave
                                    StandbyTimes(intLoop).DateTimeStampEnd = TimeLineOfEvents(intLoop2).DateStamp & " " & TimeLineOfEvents(intLoop2).TimeStamp
                                    StandbyTimes(intLoop).TotalTime = GetTimeElapsedForEvent(StandbyTimes(intLoop))
                                    Exit For
                            End Select
                            ' If no leave is found up to the last timeline event, the standby is
                            ' closed at that event's stamp and noted as inaccurate. A leave found
                            ' on the last event exits before this check, so it gets no note. An
                            ' enter that is itself the last event never runs this loop and stays
                            ' open.
                            If intLoop2 = TimeLineOfEvents.Count - 1 Then
                                StandbyTimes(intLoop).DateTimeStampEnd = TimeLineOfEvents(intLoop2).DateStamp & " " & TimeLineOfEvents(intLoop2).TimeStamp
                                StandbyTimes(intLoop).TotalTime = GetTimeElapsedForEvent(StandbyTimes(intLoop))
                                StandbyTimes(intLoop).ExtraInformation = "Log Not Accurate - no out of standby alert (time may not be accurate)"
                            End If
                        Next
                    Next
                End Sub


            End Class
        End Class
    End Class
End Class
