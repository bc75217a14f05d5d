' Rebuilds a computer's daily report from its timeline of logs: turned-on and standby spans,
' in-use and idle spans, and user logon, active and idle periods, then counts, totals and an
' average. The timeline arrives in batches from getNextSetOfEvents. Each batch is sorted into
' buckets by log type and handled in a fixed type order, not in timestamp order. Heartbeat starts
' and ends are held as pending, and the next other event decides, usually by a 20-minute gap test,
' what they become. setComputerIdleInUse receives the current flags and session lists after most
' state changes. Anything still pending or open is closed at the last timeline log.
Option Compare Text
Imports Newtonsoft
Partial Public Class clsComputerLoggingV2
    Partial Public Class clsReportsV2
        Partial Public Class clsDailyReport
            Partial Public Class clsComputerReport

                ''' <summary>
                ''' Returns nothing; every result is written to the report's own lists and totals.
                ''' TimeLineOfEvents must hold at least one log, because the closing steps after the
                ''' main loop read its last item without checking Count. Wherever the machine is
                ''' plainly running while TimeTurnedOn is still empty, the branches below add a
                ''' startup first, so the first activity of the day opens the first turned-on span.
                ''' </summary>
                Private Sub newCalculateAllVariables()

                    ' All eight output lists are emptied first, so a second run replaces the
                    ' previous results instead of adding to them. ComputerLogons is emptied again
                    ' and refilled near the end.
                    Me.TimeTurnedOn.Clear()
                    Me.StandbyTimes.Clear()
                    Me.UserIdles.Clear()
                    Me.ComputerInUse.Clear()
                    Me.UserLogons.Clear()
                    Me.UserActives.Clear()
                    Me.ComputerLogons.Clear()
                    Me.ComputerIdles.Clear()
                    ' comTimeObject and varTimeObject are the open in-use and idle spans. This
                    ' method only hands them to setComputerIdleInUse. After the loop it closes
                    ' whichever is not Nothing at the last timeline log and appends it to
                    ' ComputerInUse or ComputerIdles.
                    Dim varTimeObject As clsEventTime = Nothing
                    Dim comTimeObject As clsEventTime = Nothing
                    ' currentIndexesOfVar holds, for the current batch, one list of batch
                    ' positions per log type. varIndexes is the number of values in varTypes and
                    ' sizes that array.
                    Dim currentIndex As Integer, currentEvent As clsEventTime, currentIndexesOfVar() As List(Of Integer), varIndexes As Integer = [Enum].GetValues(GetType(varTypes)).Length, currentSetOfEvents As List(Of clsComputerLoggingV2.clsComputerLogsV2.clsComputerLogV2)

                    ' ReDim takes an upper bound, so the array gets varIndexes + 1 lists, indexes
                    ' 0 through varIndexes. The creation loop and the per-batch clearing loop both
                    ' cover that full range.
                    ReDim currentIndexesOfVar(varIndexes)
                    For currentEventsIndex As Integer = 0 To varIndexes
                        currentIndexesOfVar(currentEventsIndex) = New List(Of Integer)
                    Next
                    ' computerOn and computerInStandby are the running machine state. Both start
                    ' False, and the branches change them just before the helper call that reports
                    ' them to setComputerIdleInUse.
                    Dim computerOn As Boolean = False
                    Dim computerInStandby As Boolean = False
                    ' A logon adds its SessionID to computerSessions, and so does an idle event
                    ' with no known logon; a logoff removes it. An idle event adds its SessionID
                    ' to userSessions; going active or logging off removes it. A shutdown empties
                    ' both lists. Contains and Remove on these lists compare exactly, because
                    ' Option Compare Text does not reach List methods. Duplicates are kept out
                    ' only by the Contains checks before each Add.
                    Dim computerSessions As New List(Of String)
                    Dim userSessions As New List(Of String)
                    varTimeObject = Nothing
                    comTimeObject = Nothing
                    currentEvent = Nothing
                    currentIndex = 0
                    ' indexMove is assigned nowhere else in this method. The loop can therefore
                    ' end only when getNextSetOfEvents moves it to the end of the timeline, or
                    ' when a batch comes back empty.
                    Dim indexMove As Integer = 0
                    ' goInStandby together with computerOnlineObject is a pending heartbeat start.
                    ' Every place that sets or clears this flag also sets or clears the object, so
                    ' the object is non-Nothing exactly when the flag is True.
                    Dim goOnline As Boolean = False
                    Dim goInStandby As Boolean = False
                    ' goOnline together with computerOfflineObject is a pending heartbeat end,
                    ' kept under the same paired rule. The gap tests below read
                    ' computerOfflineObject's DateStamp only after checking goOnline, and they
                    ' rely on that pairing.
                    Dim computerOfflineObject As clsComputerLoggingV2.clsComputerLogsV2.clsComputerLogV2 = Nothing
                    Dim computerOnlineObject As clsComputerLoggingV2.clsComputerLogsV2.clsComputerLogV2 = Nothing
                    Do While Not indexMove >= Me.TimeLineOfEvents.Count
                        currentSetOfEvents = Me.getNextSetOfEvents(indexMove)
                        'Check if  there are any logs
                        If currentSetOfEvents.Count = 0 Then
                            ' An empty batch ends the loop early. This also guarantees that
                            ' currentSetOfEvents(0), read at the end of each pass, exists.
                            Exit Do
                        End If
                        'create a list of indexes of the current variables
                        For currentEventsIndex As Integer = 0 To varIndexes
                            ' The position lists are reused for every batch, so they are cleared
                            ' here rather than recreated.
                            currentIndexesOfVar(currentEventsIndex).Clear()
                        Next
                        currentEvent = Nothing 'reset the event object
                        ' Each log's position goes into the bucket for its LogType. Logs of any
                        ' other type land in no bucket and have no effect on the results.
                        For currentIndex = 0 To currentSetOfEvents.Count - 1 'Loops through each log
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.OnlineHeartbeatStart Then
                                currentIndexesOfVar(varTypes.heartbeatstart).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.OnlineHeartbeatEnd Then
                                currentIndexesOfVar(varTypes.heartbeatend).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.Startup Then
                                currentIndexesOfVar(varTypes.Startup).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.StandbyLeave Then
                                currentIndexesOfVar(varTypes.StandbyLeave).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.Logon Then
                                currentIndexesOfVar(varTypes.Logon).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.UserWentIdle Then
                                currentIndexesOfVar(varTypes.UserIdle).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.UserWentActive Then
                                currentIndexesOfVar(varTypes.UserActive).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.Logoff Then
                                currentIndexesOfVar(varTypes.Logoff).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.StandbyEnter Then
                                currentIndexesOfVar(varTypes.StandbyEnter).Add(currentIndex)
                            End If
                            If currentSetOfEvents.Item(currentIndex).LogType = ComputerLogTypeV2.Shutdown Then
                                currentIndexesOfVar(varTypes.Shutdown).Add(currentIndex)
                            End If
                        Next

                        ' Buckets are handled in the fixed order 0 to 9, and inside a bucket in
                        ' batch order, so timestamps within a batch do not decide the order.
                        ' Example: a batch holding a Logoff at position 0 and a Logon at position
                        ' 1 is handled Logon first, because bucket 4 comes before bucket 7. Each
                        ' number selects the bucket whose varTypes value equals it, and the
                        ' trailing comment on each branch names the event it is written for.
                        For currentIndex = 0 To 9
                            With currentSetOfEvents
                                If currentIndexesOfVar(currentIndex).Count <> 0 Then
                                    For Each positionIndex As Integer In currentIndexesOfVar(currentIndex)
                                        ' A heartbeat start is never applied directly. It becomes
                                        ' the pending start, or it is absorbed into a start
                                        ' already pending, or, after a long gap, it first settles
                                        ' the earlier pending start and pending end.
                                        If currentIndex = 0 AndAlso Not (.Item(positionIndex) Is Nothing) Then    'Logging on
                                            ' A start that arrives while another start is pending,
                                            ' with no end between them, is ignored, so the earlier
                                            ' start's time is kept.
                                            If goInStandby Then
                                                If goOnline Then
                                                    ' This is the gap test used throughout. The pending
                                                    ' end's DateStamp and TimeStamp are joined with a
                                                    ' space, parsed by Convert.ToDateTime under the
                                                    ' current culture, and 20 minutes are added.
                                                    ' CompareTo returning 0 or 1 means that limit is at
                                                    ' or after this event, which counts as a short gap.
                                                    ' Example: an end at 10:00 gives a limit of 10:20,
                                                    ' so events at 10:15 or exactly 10:20 are short gaps
                                                    ' and 10:25 is a long one. A string that does not
                                                    ' parse throws and stops the method.
                                                    Dim newTime As Date = Convert.ToDateTime(computerOfflineObject.DateStamp & " " & computerOfflineObject.TimeStamp)
                                                    Dim newTime2 As Date = newTime.AddMinutes(20)
                                                    ' On a short gap, the heartbeat end and this start
                                                    ' count as one continuous session. The pending end
                                                    ' is dropped, the earlier pending start is kept, and
                                                    ' this start itself is not stored.
                                                    If newTime2.CompareTo(Convert.ToDateTime(.Item(positionIndex).DateStamp & " " & .Item(positionIndex).TimeStamp)) > -1 Then
                                                        goOnline = False
                                                        computerOfflineObject = Nothing
                                                    Else
                                                        ' On a long gap, the pending start is applied first:
                                                        ' as a startup if none is recorded yet, otherwise as
                                                        ' leaving standby. Events are then written in time
                                                        ' order: the old start, the heartbeat end, then this
                                                        ' new start.
                                                        If Me.TimeTurnedOn.Count = 0 Then
                                                            computerOn = True
                                                            Me.addStartup(computerOnlineObject)
                                                            Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                        Else
                                                            computerInStandby = False
                                                            Me.leaveStandby(computerOnlineObject)
                                                            Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                        End If
                                                        ' The pending end opens a standby span and is then
                                                        ' cleared. This heartbeat start becomes the new
                                                        ' pending start.
                                                        computerInStandby = True
                                                        Me.enterStandby(computerOfflineObject)  ' Log out if he did not close it but he went offline instead i.e forget to close
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                        goInStandby = True
                                                        computerOnlineObject = .Item(positionIndex)
                                                        goOnline = False
                                                        computerOfflineObject = Nothing
                                                    End If
                                                End If
                                            Else
                                                ' With no start pending, this one becomes pending. A
                                                ' pending end, if there is one, is left for a later
                                                ' branch to judge.
                                                goInStandby = True
                                                computerOnlineObject = .Item(positionIndex)
                                            End If
                                        End If
                                        ' A Startup log closes out any pending heartbeat pair
                                        ' before recording its own startup, so a run that went
                                        ' offline without a shutdown log ends at its last
                                        ' heartbeat end.
                                        If currentIndex = 2 Then 'Startup
                                            ' Only a pending end triggers this cleanup. A pending
                                            ' start with no pending end survives this branch and
                                            ' is settled by a later event.
                                            If goOnline Then
                                                ' When both are pending, the start is recorded as a
                                                ' startup. TimeTurnedOn is then non-empty, so the
                                                ' check below always adds the matching shutdown at
                                                ' the heartbeat end.
                                                If goInStandby Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                                ' A shutdown at the pending end is added only when a
                                                ' startup is already on record. Like any shutdown,
                                                ' it empties both session lists.
                                                If Not (Me.TimeTurnedOn.Count = 0) Then
                                                    computerOn = False
                                                    computerInStandby = False
                                                    computerSessions.Clear()
                                                    userSessions.Clear()
                                                    Me.addShutdown(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                End If
                                                goInStandby = False
                                                computerOnlineObject = Nothing
                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If

                                            ' The startup at this log is added whether or not
                                            ' anything was pending. No setComputerIdleInUse call
                                            ' follows it in this branch, so the per-batch call at
                                            ' the end of the pass is the one that reports the new
                                            ' state.
                                            computerOn = True
                                            Me.addStartup(.Item(positionIndex))

                                        End If
                                        ' Leaving standby: any pending start is settled first. A
                                        ' pending end is then written as a standby entry at the
                                        ' end's time, and finally this log closes standby.
                                        If currentIndex = 3 Then  'Standby Leave
                                            If goOnline Then
                                                ' Settling a pending start follows one rule,
                                                ' repeated in every later branch. With no startup on
                                                ' record it becomes the first startup. If the
                                                ' machine is in standby it becomes the exit from
                                                ' standby. If the machine is off it becomes a
                                                ' startup. When none of these holds, nothing is
                                                ' recorded.
                                                If goInStandby Then
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(computerOnlineObject)
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                    ElseIf computerInStandby = True Then
                                                        computerInStandby = False
                                                        Me.leaveStandby(computerOnlineObject)
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                    ElseIf computerOn = False Then
                                                        computerOn = True
                                                        Me.addStartup(computerOnlineObject)
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                    End If
                                                End If
                                                ' If TimeTurnedOn is still empty, a startup is added
                                                ' at the pending end ahead of the standby entry
                                                ' below.
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                End If
                                                ' In this branch the pending end always becomes a
                                                ' standby entry, with no gap test.
                                                computerInStandby = True
                                                Me.enterStandby(computerOfflineObject)
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If
                                            ' The pending start is cleared even when no end was
                                            ' pending. In that case it is dropped without being
                                            ' recorded.
                                            goInStandby = False
                                            computerOnlineObject = Nothing
                                            ' With no startup on record, this log opens the first
                                            ' turned-on span instead of closing a standby span.
                                            If Me.TimeTurnedOn.Count = 0 Then
                                                computerOn = True
                                                Me.addStartup(.Item(positionIndex))
                                            Else
                                                computerInStandby = False
                                                Me.leaveStandby(.Item(positionIndex))
                                            End If
                                        End If
                                        ' Logon: the pending start is settled first. A pending end
                                        ' is then judged by the 20-minute gap against this logon,
                                        ' and only after that are the user's spans updated.
                                        If currentIndex = 4 Then 'Logon
                                            If goInStandby Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerInStandby Then
                                                    computerInStandby = False
                                                    Me.leaveStandby(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerOn = False Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                            End If
                                            goInStandby = False
                                            computerOnlineObject = Nothing
                                            ' On a short gap, no standby span is written and the
                                            ' machine leaves standby at the logon time. On a long
                                            ' gap, a standby span runs from the heartbeat end to
                                            ' this logon. Example: an end at 09:00 with a logon at
                                            ' 09:12 takes the first path; a logon at 09:45 takes
                                            ' the second.
                                            If goOnline Then
                                                Dim newTime As Date = Convert.ToDateTime(computerOfflineObject.DateStamp & " " & computerOfflineObject.TimeStamp)
                                                Dim newTime2 As Date = newTime.AddMinutes(20)
                                                If newTime2.CompareTo(Convert.ToDateTime(.Item(positionIndex).DateStamp & " " & .Item(positionIndex).TimeStamp)) > -1 Then
                                                    ' Even on a short gap, a missing startup is added at
                                                    ' this logon before standby is left.
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(.Item(positionIndex))
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                    End If
                                                    computerInStandby = False
                                                    Me.leaveStandby(.Item(positionIndex))
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)

                                                Else
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(computerOfflineObject)
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                    End If
                                                    ' computerInStandby is set True for the standby
                                                    ' entry and straight back to False for the exit, so
                                                    ' setComputerIdleInUse sees both transitions in
                                                    ' order.
                                                    computerInStandby = True
                                                    Me.enterStandby(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                    computerInStandby = False

                                                    Me.leaveStandby(.Item(positionIndex))
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                End If

                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If

                                            ' This check covers a logon with nothing pending on a
                                            ' day that has no startup yet.
                                            If Me.TimeTurnedOn.Count = 0 Then
                                                computerOn = True
                                                Me.addStartup(.Item(positionIndex))
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                            End If
                                            ' Option Compare Text makes this = test ignore case,
                                            ' so any casing of the placeholder name skips the
                                            ' session updates. A Nothing Username compares as an
                                            ' empty string and does not skip them.
                                            If Not (.Item(positionIndex).Username = "No User Logged On") Then
                                                ' The SessionID is added only if it is absent.
                                                ' List.Add keeps duplicates, and a single Remove at
                                                ' logoff would then leave a copy behind.
                                                If Not computerSessions.Contains(.Item(positionIndex).SessionID) Then computerSessions.Add(.Item(positionIndex).SessionID)
                                                ' The matching active, logon and idle spans are
                                                ' ended before the new logon and active spans start,
                                                ' so the spans started on the next two lines cannot
                                                ' be closed by these end calls.
                                                Me.endUserActiveThatMatch(.Item(positionIndex))
                                                Me.endUserLogonsThatMatch(.Item(positionIndex))
                                                Me.endUserIdlesThatMatch(.Item(positionIndex))
                                                Me.startUserLogon(.Item(positionIndex))
                                                Me.startUserActives(.Item(positionIndex))
                                            End If

                                        End If
                                        ' Went idle: the pending start is settled, a pending end
                                        ' is handled by the gap rule described below, and then the
                                        ' user moves from active to idle.
                                        If currentIndex = 5 Then 'UserWentIdle
                                            If goInStandby Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerInStandby Then
                                                    computerInStandby = False
                                                    Me.leaveStandby(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerOn = False Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                                goInStandby = False
                                                computerOnlineObject = Nothing
                                            End If
                                            ' If the gap is at most 20 minutes, the heartbeat end
                                            ' stays pending but moves to this idle event's time.
                                            ' For a longer gap, standby is entered at the heartbeat
                                            ' end and left at this idle event, and the pending
                                            ' end is cleared.
                                            If goOnline Then
                                                Dim newTime As Date = Convert.ToDateTime(computerOfflineObject.DateStamp & " " & computerOfflineObject.TimeStamp)
                                                Dim newTime2 As Date = newTime.AddMinutes(20)
                                                If newTime2.CompareTo(Convert.ToDateTime(.Item(positionIndex).DateStamp & " " & .Item(positionIndex).TimeStamp)) > -1 Then
                                                    ' The pending heartbeat-end log object itself is
                                                    ' edited, so its DateStamp and TimeStamp now hold
                                                    ' this idle event's time, and later gap tests
                                                    ' measure from here. Example: an end at 14:00 and an
                                                    ' idle at 14:10 move the end to 14:10, so an event
                                                    ' at 14:28 still counts as a short gap.
                                                    computerOfflineObject.DateStamp = .Item(positionIndex).DateStamp
                                                    computerOfflineObject.TimeStamp = .Item(positionIndex).TimeStamp
                                                Else
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(computerOfflineObject)
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                    End If

                                                    ' On a long gap, a standby span runs from the
                                                    ' heartbeat end to this idle event.
                                                    computerInStandby = True
                                                    Me.enterStandby(computerOfflineObject) ' Log out if he did not close it but he went offline instead i.e forget to close
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                    computerInStandby = False
                                                    Me.leaveStandby(.Item(positionIndex))
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                    goOnline = False
                                                    computerOfflineObject = Nothing
                                                End If
                                            End If

                                            If Not (.Item(positionIndex).Username = "No User Logged On") Then
                                                ' userSessions marks the session as idle, and the
                                                ' Contains check keeps it to a single entry.
                                                If Not userSessions.Contains(.Item(positionIndex).SessionID) Then userSessions.Add(.Item(positionIndex).SessionID)
                                                Dim logonFound As Boolean = False
                                                ' An idle user with no logon on record gets one
                                                ' here. Any UserLogons entry with the same SessionID
                                                ' or the same Username counts as a match, compared
                                                ' ignoring case under Option Compare Text, and the
                                                ' loop does not check whether that entry has ended.
                                                If Me.UserLogons.Count > 0 Then
                                                    For Each logonTime As clsEventTime In Me.UserLogons
                                                        If logonTime.SessionID = .Item(positionIndex).SessionID OrElse logonTime.Username = .Item(positionIndex).Username Then
                                                            logonFound = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                                ' With no match, a startup is forced if needed, and
                                                ' the session is treated as logged on from this idle
                                                ' event, so its logon span starts here.
                                                If Not logonFound Then
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(.Item(positionIndex))
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                    End If
                                                    If Not computerSessions.Contains(.Item(positionIndex).SessionID) Then computerSessions.Add(.Item(positionIndex).SessionID)
                                                    Me.startUserLogon(.Item(positionIndex))
                                                End If
                                                ' The user's active span is ended and an idle span
                                                ' is started, both at this log's time.
                                                Me.endUserActiveThatMatch(.Item(positionIndex))
                                                Me.startUserIdles(.Item(positionIndex))
                                            End If

                                        End If
                                        ' Went active: pending heartbeats are handled as in the
                                        ' Logon branch. The session then leaves the idle list, and
                                        ' an active span replaces the idle one.
                                        If currentIndex = 6 Then 'UserWentActive
                                            If goInStandby Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerInStandby Then
                                                    computerInStandby = False
                                                    Me.leaveStandby(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerOn = False Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                                goInStandby = False
                                                computerOnlineObject = Nothing
                                            End If
                                            ' On a short gap, the machine leaves standby at this
                                            ' event and no standby span is written. On a long gap,
                                            ' a standby span from the heartbeat end to this event
                                            ' is written.
                                            If goOnline Then
                                                Dim newTime As Date = Convert.ToDateTime(computerOfflineObject.DateStamp & " " & computerOfflineObject.TimeStamp)
                                                Dim newTime2 As Date = newTime.AddMinutes(20)
                                                If newTime2.CompareTo(Convert.ToDateTime(.Item(positionIndex).DateStamp & " " & .Item(positionIndex).TimeStamp)) > -1 Then
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(.Item(positionIndex))
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                    End If
                                                    computerInStandby = False
                                                    Me.leaveStandby(.Item(positionIndex))
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                Else
                                                    If Me.TimeTurnedOn.Count = 0 Then
                                                        computerOn = True
                                                        Me.addStartup(computerOfflineObject)
                                                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                    End If

                                                    computerInStandby = True
                                                    Me.enterStandby(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                    computerInStandby = False
                                                    Me.leaveStandby(.Item(positionIndex))
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                End If
                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If
                                            ' This check covers an active event on a day with no
                                            ' startup and nothing pending.
                                            If Me.TimeTurnedOn.Count = 0 Then
                                                computerOn = True
                                                Me.addStartup(.Item(positionIndex))
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                            End If
                                            ' Only the placeholder user name, in any casing, jumps
                                            ' to sir2 and skips the session updates. A Nothing
                                            ' Username falls through to them.
                                            If .Item(positionIndex).Username IsNot Nothing Then
                                                If .Item(positionIndex).Username = "No User Logged On" Then
                                                    GoTo sir2
                                                End If
                                            ElseIf .Item(positionIndex).Username IsNot Nothing Then
                                                GoTo sir2
                                            End If

                                            ' Remove leaves the list unchanged if the SessionID is
                                            ' absent, so an active event with no earlier idle
                                            ' event still starts an active span.
                                            userSessions.Remove(.Item(positionIndex).SessionID)
                                            Me.endUserIdlesThatMatch(.Item(positionIndex))
                                            Me.startUserActives(.Item(positionIndex))
sir2:
                                        End If
                                        ' Logoff: after any pending start is settled, a pending
                                        ' end becomes a standby exit at the heartbeat end followed
                                        ' by a standby entry at this logoff. The user's session is
                                        ' then closed.
                                        If currentIndex = 7 Then 'Logoff
                                            If goInStandby Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerInStandby Then
                                                    computerInStandby = False
                                                    Me.leaveStandby(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerOn = False Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                                goInStandby = False
                                                computerOnlineObject = Nothing
                                            End If
                                            If goOnline Then
                                                Dim newTime As Date = Convert.ToDateTime(computerOfflineObject.DateStamp & " " & computerOfflineObject.TimeStamp)
                                                Dim newTime2 As Date = newTime.AddMinutes(20)
                                                ' On a short gap, the pending end log is moved to
                                                ' the logoff time, so the leaveStandby and
                                                ' enterStandby calls below both use this logoff's
                                                ' time. Example: an end at 17:55 and a logoff at
                                                ' 18:05 put both calls at 18:05. On a long gap, the
                                                ' end keeps its own time.
                                                If newTime2.CompareTo(Convert.ToDateTime(.Item(positionIndex).DateStamp & " " & .Item(positionIndex).TimeStamp)) > -1 Then
                                                    computerOfflineObject.DateStamp = .Item(positionIndex).DateStamp
                                                    computerOfflineObject.TimeStamp = .Item(positionIndex).TimeStamp
                                                End If
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                End If

                                                computerInStandby = False
                                                Me.leaveStandby(computerOfflineObject)
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                ' Here the order is leave first, then enter, so the
                                                ' machine ends up in standby at the logoff.
                                                computerInStandby = True
                                                Me.enterStandby(.Item(positionIndex)) ' Log out if he did not close it but he went offline instead i.e forget to close
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If
                                            ' As in the active branch, only the placeholder name
                                            ' jumps past the session updates, here to sir3.
                                            If .Item(positionIndex).Username IsNot Nothing Then
                                                If .Item(positionIndex).Username = "No User Logged On" Then
                                                    GoTo sir3
                                                End If
                                            ElseIf .Item(positionIndex).Username IsNot Nothing Then
                                                GoTo sir3
                                            End If
                                            ' The session leaves both lists, and its open active,
                                            ' idle and logon spans are all ended at the logoff
                                            ' time.
                                            computerSessions.Remove(.Item(positionIndex).SessionID)
                                            userSessions.Remove(.Item(positionIndex).SessionID)
                                            Me.endUserActiveThatMatch(.Item(positionIndex))
                                            Me.endUserIdlesThatMatch(.Item(positionIndex))
                                            Me.endUserLogonsThatMatch(.Item(positionIndex))
sir3:
                                        End If
                                        ' Entering standby: a pending end is written as a standby
                                        ' span from the heartbeat end to this log, and then this
                                        ' log opens a new standby span.
                                        If currentIndex = 8 Then 'Standby
                                            If goInStandby Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerInStandby Then
                                                    computerInStandby = False
                                                    Me.leaveStandby(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerOn = False Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                                goInStandby = False
                                                computerOnlineObject = Nothing
                                            End If
                                            ' This branch has no 20-minute test, so even a short
                                            ' gap between the heartbeat end and this log becomes a
                                            ' standby span of its own.
                                            If goOnline Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                End If
                                                computerInStandby = False
                                                Me.enterStandby(computerOfflineObject)
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                computerInStandby = False
                                                Me.leaveStandby(.Item(positionIndex))
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If
                                            If Me.TimeTurnedOn.Count = 0 Then
                                                computerOn = True
                                                Me.addStartup(.Item(positionIndex))
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                            End If
                                            ' This log opens standby last, so computerInStandby is
                                            ' True when the next event is handled.
                                            computerInStandby = True
                                            Me.enterStandby(.Item(positionIndex))

                                        End If
                                        ' Shutdown: pending heartbeats are handled as in the
                                        ' standby branch, and then the turned-on span closes at
                                        ' this log.
                                        If currentIndex = 9 Then 'Shutdown
                                            If goInStandby Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerInStandby Then
                                                    computerInStandby = False
                                                    Me.leaveStandby(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                ElseIf computerOn = False Then
                                                    computerOn = True
                                                    Me.addStartup(computerOnlineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                                                End If
                                                goInStandby = False
                                                computerOnlineObject = Nothing
                                            End If
                                            If goOnline Then
                                                If Me.TimeTurnedOn.Count = 0 Then
                                                    computerOn = True
                                                    Me.addStartup(computerOfflineObject)
                                                    Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                End If
                                                computerInStandby = False
                                                Me.enterStandby(computerOfflineObject)
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOfflineObject, comTimeObject, varTimeObject)
                                                computerInStandby = False
                                                Me.leaveStandby(.Item(positionIndex))
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                                goOnline = False
                                                computerOfflineObject = Nothing
                                            End If
                                            If Me.TimeTurnedOn.Count = 0 Then
                                                computerOn = True
                                                Me.addStartup(.Item(positionIndex))
                                                Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, .Item(positionIndex), comTimeObject, varTimeObject)
                                            End If
                                            ' No user span is ended in this branch. Any that are
                                            ' still open are closed after the loop by the
                                            ' endUnclosed calls, at the last timeline log's time.
                                            computerOn = False
                                            computerSessions.Clear()
                                            userSessions.Clear()
                                            Me.addShutdown(.Item(positionIndex))
                                        End If
                                        ' A heartbeat end only becomes pending. A second end
                                        ' before any other event replaces the first, so later gap
                                        ' tests measure from the latest end. Bucket 1 runs right
                                        ' after bucket 0, so every other event type in the same
                                        ' batch sees this end as pending.
                                        If currentIndex = 1 AndAlso Not (.Item(positionIndex) Is Nothing) Then    'Logging off
                                            goOnline = True
                                            computerOfflineObject = .Item(positionIndex)

                                        End If
                                    Next
                                End If
                            End With
                        Next
                        ' Once per batch, setComputerIdleInUse is called again with the batch's
                        ' first log. This reports state changes that made no call of their own,
                        ' such as the startup in the Startup branch.
                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, currentSetOfEvents(0), comTimeObject, varTimeObject)
                    Loop
                    ' After the last batch, a start that is still pending is settled by the same
                    ' three-way rule used inside the loop.
                    If goInStandby Then
                        If Me.TimeTurnedOn.Count = 0 Then
                            computerOn = True
                            Me.addStartup(computerOnlineObject)
                            Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                        ElseIf computerInStandby Then
                            computerInStandby = False
                            Me.leaveStandby(computerOnlineObject)
                            Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                        ElseIf computerOn = False Then
                            computerOn = True
                            Me.addStartup(computerOnlineObject)
                            Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, computerOnlineObject, comTimeObject, varTimeObject)
                        End If
                        goInStandby = False
                        computerOnlineObject = Nothing
                    End If
                    ' A pending end left when the timeline runs out opens standby at the
                    ' timeline's last log, not at the heartbeat end's own time.
                    If goOnline Then
                        computerInStandby = True
                        Me.enterStandby(Me.TimeLineOfEvents.Item(Me.TimeLineOfEvents.Count - 1))
                        Me.setComputerIdleInUse(computerOn, computerInStandby, computerSessions, userSessions, Me.TimeLineOfEvents.Item(Me.TimeLineOfEvents.Count - 1), comTimeObject, varTimeObject)
                        goOnline = False
                        computerOfflineObject = Nothing
                    End If
                    ' Every user idle, logon and active span that is still open is closed at the
                    ' last log of the timeline.
                    Me.endUnclosedUserIdles(TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1))
                    Me.endUnclosedUserLogons(Me.TimeLineOfEvents.Item(Me.TimeLineOfEvents.Count - 1))

                    Me.endUnclosedUserActiveSessions(Me.TimeLineOfEvents.Item(Me.TimeLineOfEvents.Count - 1))
                    ' Only the last standby span is checked. If its end is empty, it is closed at
                    ' the last log, given a TotalTime from GetTimeElapsedForEvent, and marked as
                    ' inaccurate. Under Option Compare Text, the = "" test also holds for an end
                    ' that is Nothing.
                    If StandbyTimes.Count > 0 Then
                        If StandbyTimes.Item(StandbyTimes.Count - 1).DateTimeStampEnd = "" Then
                            StandbyTimes.Item(Me.StandbyTimes.Count - 1).DateTimeStampEnd = Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).DateStamp & " " & Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).TimeStamp
                            Me.StandbyTimes.Item(Me.StandbyTimes.Count - 1).TotalTime = Me.GetTimeElapsedForEvent(Me.StandbyTimes.Item(Me.StandbyTimes.Count - 1))
                            Me.StandbyTimes.Item(Me.StandbyTimes.Count - 1).ExtraInformation = "Log Not Accurate - no out of standby alert (time may not be accurate)"
                        End If
                    End If

                    ' The last turned-on span is closed the same way and gets its own note when
                    ' its end is still empty.
                    If TimeTurnedOn.Count > 0 Then
                        If TimeTurnedOn.Item(TimeTurnedOn.Count - 1).DateTimeStampEnd = "" Then
                            TimeTurnedOn.Item(TimeTurnedOn.Count - 1).DateTimeStampEnd = Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).DateStamp & " " & Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).TimeStamp
                            Me.TimeTurnedOn.Item(TimeTurnedOn.Count - 1).TotalTime = Me.GetTimeElapsedForEvent(Me.TimeTurnedOn.Item(Me.TimeTurnedOn.Count - 1))
                            Me.TimeTurnedOn.Item(TimeTurnedOn.Count - 1).ExtraInformation = "Incomplete log - time turned on maybe wrong 2"
                        End If
                    End If

                    ' Open in-use and idle spans take the last log's time as their end and join
                    ' their lists. Their TotalTime is set by the loops below.
                    If Not (comTimeObject Is Nothing) Then
                        comTimeObject.DateTimeStampEnd = Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).DateStamp & " " & Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).TimeStamp
                        Me.ComputerInUse.Add(comTimeObject)
                        comTimeObject = Nothing
                    End If
                    If Not (varTimeObject Is Nothing) Then
                        varTimeObject.DateTimeStampEnd = Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).DateStamp & " " & Me.TimeLineOfEvents.Item(TimeLineOfEvents.Count - 1).TimeStamp
                        Me.ComputerIdles.Add(varTimeObject)
                        varTimeObject = Nothing
                    End If
                    ' UserLogonsCount counts logon entries whose Username is not the placeholder,
                    ' in any casing. It can differ from the divisor of the average, which filters
                    ' on TotalTime instead.
                    Me.UserLogonsCount = 0
                    For currentIndex = 0 To Me.UserLogons.Count - 1
                        If Not Me.UserLogons.Item(currentIndex).Username = "No User Logged On" Then
                            Me.UserLogonsCount += 1
                        End If

                    Next
                    ' TotalTime is recomputed for every idle span, including any added during the
                    ' loop, so all of them follow GetTimeElapsedForEvent.
                    For currentIndex = 0 To Me.ComputerIdles.Count - 1
                        Me.ComputerIdles.Item(currentIndex).TotalTime = GetTimeElapsedForEvent(Me.ComputerIdles.Item(currentIndex))
                    Next

                    ' Both totals are reset before summing, so repeated runs do not accumulate.
                    Me.ComputerLoggedOnTime = 0
                    Me.TotalUsersLoggedOnTime = 0
                    Me.ComputerLogons.Clear()
                    ' Each in-use span gets its TotalTime, which is added to ComputerLoggedOnTime.
                    ' ComputerLogons is rebuilt from the Clone of each entry.
                    For currentIndex = 0 To Me.ComputerInUse.Count - 1
                        Me.ComputerInUse.Item(currentIndex).TotalTime = GetTimeElapsedForEvent(Me.ComputerInUse.Item(currentIndex))
                        Me.ComputerLoggedOnTime += Me.ComputerInUse.Item(currentIndex).TotalTime
                        Me.ComputerLogons.Add(Me.ComputerInUse.Item(currentIndex).Clone)
                    Next
                    ' countedLogons counts only entries whose TotalTime is not -1, the same
                    ' entries that go into the sum.
                    Dim countedLogons As Integer = 0
                    For currentIndex = 0 To Me.UserLogons.Count - 1
                        If Not Me.UserLogons.Item(currentIndex).TotalTime = -1 Then
                            Me.TotalUsersLoggedOnTime += Me.UserLogons.Item(currentIndex).TotalTime
                            countedLogons += 1
                        End If
                    Next
                    ' The divisor is the number of entries in the sum, so entries with
                    ' TotalTime -1 are left out. Example: times of 30 and 60 plus one entry at
                    ' -1 give 90 / 2 = 45. With no entries in the sum, the average is zero.
                    If countedLogons > 0 Then
                        Me.AverageUserLoggedOnTime = Me.TotalUsersLoggedOnTime / countedLogons
                    Else
                        Me.AverageUserLoggedOnTime = 0
                    End If

                End Sub

            End Class
        End Class
    End Class
End Class
