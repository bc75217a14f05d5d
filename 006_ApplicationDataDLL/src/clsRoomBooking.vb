' Schedules room-booking actions for one computer from a reservation list sent by the server, and
' tells the caller what to do through a message delegate. UpdateReservations loads and sorts the
' reservations, then builds a queue of timed roomEvents in one of two modes chosen at
' construction: the logon-screen mode reserves and releases the machine, and the client mode warns
' the user and logs them off. A one-shot timer is armed for the head event; when it fires,
' ProcessCurrentEvent runs that event, removes it and arms the timer for the next one. Reset
' events rebuild the queue when a later booking comes near, and a drop-in session replaces the
' queue with a single logoff. Each message is a command word, then character 1, then fields joined
' by character 2.
Imports System.Xml.Serialization

Public Class clsRoomBooking
    Private Const MINUTES_IN_A_WEEK As UInt32 = 10080
    Private Const SECONDS_IN_A_WEEK As UInt32 = 604800
    ''' <summary>
    ''' Used as the one-minute threshold below which a logoff is sent at once instead of being
    ''' warned about, and to show timeouts in minutes in the CSV report.
    ''' </summary>
    Private Const MILLISECONDS_IN_A_MINUTE As UInt32 = 60000
    Private Const MILLISECONDS_IN_A_SECOND As UInt32 = 1000
    Private Const SECONDS_IN_A_DAY As UInt32 = 86400
    Private Const SECONDS_IN_AN_HOUR As UInt32 = 3600
    Private Const SECONDS_IN_A_MINUTE As UInt32 = 60
#Region "Class Data"

    ''' <summary>
    ''' Set at construction. It selects the logon-screen event builder over the client one, and it
    ''' gates the reserve and release messages when their events fire.
    ''' </summary>
    Private AmIWinLogon As Boolean = False
    ''' <summary>
    ''' True while a drop-in session owns the event queue. PopulateReservationEventsClient does
    ''' nothing while it is set, and a dropInLogOff event clears it.
    ''' </summary>
    Private inADropIn As Boolean = False
    Private reservation As clsReservation
    Private m_previousDropInUser As String = ""

#End Region

#Region "Constructor and Destructor"
    ''' <summary>
    ''' clientMessageFunction receives every outgoing command string. The timer is one-shot
    ''' (AutoReset False), so each firing handles at most one event and the code must re-arm it
    ''' explicitly. The list and queue are created here so that later calls can clear them before
    ''' any update arrives.
    ''' </summary>
    Sub New(ByVal clientMessageFunction As SendClientMessage, Optional ByVal Winlogon As Boolean = False)
        AmIWinLogon = Winlogon
        m_eventTimer = New Timers.Timer
        m_eventTimer.AutoReset = False
        m_reservationList = New List(Of clsReservation)
        m_eventQueue = New Queue(Of roomEvent)
        MessageFunction = clientMessageFunction
    End Sub

#End Region

#Region "Class Functions"
    ''' <summary>
    ''' update the reservation list
    ''' </summary>
    Public Sub UpdateReservations(ByVal xmlReservationString As String, ByVal isResetEvent As Boolean)
        ' With isResetEvent True the XML is ignored and the stored list is reused, so a reset
        ' event only rebuilds the queue against the new current time. Otherwise the list is
        ' replaced and sorted by date and start time. Both builders need that order because they
        ' stop at the first reservation beyond their lookahead. If deserialisation fails, the list
        ' has already been cleared, but the queue and timer stay as they were.
        Try

            If Not isResetEvent Then
                m_reservationList.Clear()

                m_reservationList = DirectCast(clsXMLSerialise.DeSerialise(xmlReservationString, GetType(List(Of clsReservation))), List(Of clsReservation))

                ''to avoid mult-threaded problems... this should be taken care of at the server level but....
                m_reservationList.Sort()
            End If

            ' The mode decides which events are built; both builders finish by arming the timer.
            If AmIWinLogon Then
                PopulateReservationEventsWinLogon()
            Else
                PopulateReservationEventsClient()
            End If

        Catch ex As Exception
            ' Errors are written to a fixed log file and not raised, so the caller never sees a
            ' failure from this method.
            clsUtils.LogToFile("update resevation = " & ex.ToString, "c:\reservations.txt")
        End Try
    End Sub

    ''' <summary>
    ''' Starts a drop-in session from the server's reply. The user is told whether the lock was
    ''' granted, and a single logoff is scheduled.
    ''' </summary>
    Public Sub SetUpDropInUserSession(ByVal dataFromServer As String)

        ' Set first, so that a client rebuild triggered meanwhile cannot replace the drop-in
        ' queue.
        inADropIn = True
        'take the data and start a logout after timeout millisecond
        Dim dataItems As String() = dataFromServer.Split(Convert.ToChar(2))

        ' A missing field or a non-numeric timeout throws here, and this method does not catch it.
        Dim timeOut As Integer = CInt(dataItems(1))

        If CBool(dataItems(0)) Then 'we have the lock from the server 
            SendDropInEvent(timeOut)
            AddDropInEvent(timeOut)
        Else
            'server is telling me we don't have the lock
            Dim logOffTime As TimeSpan = Now.TimeOfDay.Add(New TimeSpan(0, 0, 0, 0, timeOut))
            SendDropInDenied(timeOut)
            ' A denied session is still logged off, 10000 ms (ten seconds) after the denial
            ' message.
            AddDropInEvent(10000)
        End If

        ' AddDropInEvent has emptied the queue, so this arms the timer for the drop-in logoff
        ' alone.
        ProcessEventsForTimer()


    End Sub

#End Region


#Region "Start The Timer"

#Region "Adding Events"

    ''' <summary>
    ''' Queues a resetReservations event at resetAt. When it fires, ProcessCurrentEvent calls
    ''' UpdateReservations with isResetEvent True, which rebuilds the queue from the stored list.
    ''' Only the reservation's string form is read.
    ''' </summary>
    Private Sub AddResetEvent(ByRef reservation As clsReservation, ByVal resetAt As Date)
        Dim appEvent As New roomEvent
        appEvent.type = eventType.resetReservations
        appEvent.startTime = resetAt.TimeOfDay
        appEvent.startDate = resetAt.Date  'the events are rebuilt when the booking comes within the caller's cutoff
        appEvent.reservationAsString = reservation.ReservationAsString
        m_eventQueue.Enqueue(appEvent)

        ' roomEvent is a Structure, so Enqueue stored a copy; resetting the local variable does
        ' not change the queued event.
        appEvent = Nothing
    End Sub

    ''' <summary>
    ''' Replaces every pending event with one dropInLogOff at the current time plus
    ''' millisecondsLeftTillLogoff. For example, 1800000 ms requested at 10:00:00 gives 10:30:00
    ''' today. The queue is cleared first because ProcessEventsForTimer only ever arms the head of
    ''' the queue.
    ''' </summary>
    Private Sub AddDropInEvent(ByVal millisecondsLeftTillLogoff As Integer)
        Try


            Dim timeToLogOff As TimeSpan = Now.TimeOfDay
            Dim dateToLogoff As Date = Now.Date
            Dim appEvent As New roomEvent
            appEvent.type = eventType.dropInLogOff
            appEvent.startTime = timeToLogOff.Add(New TimeSpan(0, 0, 0, 0, millisecondsLeftTillLogoff))
            appEvent.startDate = dateToLogoff
            m_eventQueue.Clear()
            m_eventQueue.Enqueue(appEvent)

            appEvent = Nothing
        Catch ex As Exception
            clsUtils.LogToFile("Add dropin execptio =" & ex.ToString, "c:\reservations.txt")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Sets the timer interval for an event at bookingDate plus bookingTime but does not start the
    ''' timer; ProcessEventsForTimer starts it. If an exception occurs, it is logged and the method
    ''' still returns True, so that event stays at the head.
    ''' </summary>
    Private Function SetTimerForEvent(ByVal bookingDate As Date, ByVal bookingTime As TimeSpan) As Boolean
        'Return False if the booking time has already passed
        Try

            Dim bookingDateTime As Date = bookingDate.Add(bookingTime)
            ' False tells ProcessEventsForTimer to drop this event and try the next one, as after
            ' a resume from sleep. An event passed in the minute that is still the current one, as
            ' a booking's reserve at the instant the one before it times out, is due at once.
            If bookingDateTime < Now AndAlso Not (bookingDate = Now.Date AndAlso CInt(bookingTime.TotalMinutes) = CInt(Now.TimeOfDay.TotalMinutes)) Then Return False
            ' Example: an event at 12:30:00 checked at 12:29:40 leaves 20000 ms. A past event
            ' still in its minute gives zero or less and is set to 1 ms instead, because
            ' System.Timers.Timer rejects an interval that is not positive.
            Dim timeLeft As Double = (bookingDateTime - Now).TotalMilliseconds
            If timeLeft > 0 Then
                m_eventTimer.Interval = timeLeft
            Else
                m_eventTimer.Interval = 1
            End If

        Catch ex As Exception
            clsUtils.LogToFile("Set Timer for event = " & ex.ToString, "c:\reservations.txt")
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Builds the logon-screen events for each non-drop-in reservation whose timeout has not
    ''' passed. Each gets a reserveComputer event at its start, or an immediate RESERVE message if
    ''' it has already started, and then a reservationTimeOut event. At the first reservation more
    ''' than 14 days ahead, it queues a reset and stops. The queue is consumed head first, so the
    ''' sorted list sets the firing order.
    ''' </summary>
    Private Sub PopulateReservationEventsWinLogon()
        m_eventQueue.Clear()

        'if theres no reservations then stop the even timer
        If m_reservationList.Count = 0 Then
            ' An empty list leaves nothing to schedule; the timer is stopped so that no stale
            ' event fires.
            m_eventTimer.Stop()
            Return
        End If

        'now filter the past
        Dim currentDateTime As DateTime = Now()

        'go through each of the reservations checking: 
        'Timeout
        'Timeout Warning
        For Each localReservation As clsReservation In m_reservationList
            'for each current reservation make the two events (timeout and a warning)
            'just pick up the next one
            'exit from this loop once I've found one
            If localReservation.GetReservedDate + (localReservation.GetStartTime) > currentDateTime.AddDays(14) Then
                ' The list is sorted, so every later reservation is also outside the 14-day
                ' window, and one reset 14 days from now covers them all.
                AddResetEvent(localReservation, currentDateTime.AddDays(14))
                Exit For
            End If

            'which type - Drop-in or not
            If localReservation.GetBookingType <> clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Drop_In Then
                Dim appEvent As New roomEvent
                ' The timeout moment is the start plus GetTimeOutLength milliseconds, and the
                ' reservation is skipped once that moment has passed. For example, a 12:00 start
                ' with 900000 ms is kept until 12:15. With a timeout of 0 this moment is just the
                ' start, so such a reservation is scheduled only while it has not begun.
                If localReservation.GetReservedDate + (localReservation.GetStartTime + New TimeSpan(0, 0, 0, 0, localReservation.GetTimeOutLength)) > currentDateTime Then

                    'if running on a win logon 
                    'current time is between start time and  end
                    '12:00 - 12:30
                    'START                             END
                    '|-----------------------------------| 
                    '         Now
                    '          |
                    'remove reservations still being attended from the list - i.e. don't add them back to the reservation list

                    appEvent = New roomEvent

                    ' Already started but not yet timed out, so the machine is reserved at once. A
                    ' reserveComputer event in the past would be dropped by SetTimerForEvent
                    ' unless it were still in its start minute. The RESERVE fields are username,
                    ' password, override password and reservation string.
                    If localReservation.GetReservedDate + (localReservation.GetStartTime) < currentDateTime And _
                            localReservation.GetReservedDate + (localReservation.GetStartTime + New TimeSpan(0, 0, 0, 0, localReservation.GetTimeOutLength)) > currentDateTime Then

                        '2 machines only for paper jams - placement of this could cause a problem
                        SendReserveScreen(localReservation.GetUsername & Convert.ToChar(2) & localReservation.GetPassword & Convert.ToChar(2) & _
                                          localReservation.OverridePass & Convert.ToChar(2) & localReservation.ReservationAsString)
                    Else

                        appEvent = New roomEvent
                        appEvent.type = eventType.reserveComputer
                        appEvent.startTime = localReservation.GetStartTime
                        appEvent.startDate = localReservation.GetReservedDate
                        appEvent.bookedBy = localReservation.GetUsername
                        appEvent.reserverationPassword = localReservation.GetPassword
                        appEvent.overridePassword = localReservation.OverridePass
                        appEvent.reservationAsString = localReservation.ReservationAsString
                        m_eventQueue.Enqueue(appEvent)
                        appEvent = Nothing
                    End If

                    ' A positive timeout releases the machine at start plus timeout; otherwise the
                    ' release happens at the booking's end time. For example, a 12:00 to 13:00
                    ' booking with a timeout of 0 is released at 13:00.
                    If localReservation.GetTimeOutLength > 0 Then

                        appEvent = New roomEvent
                        appEvent.type = eventType.reservationTimeOut
                        appEvent.startDate = localReservation.GetReservedDate
                        appEvent.startTime = localReservation.GetStartTime + New TimeSpan(0, 0, 0, 0, localReservation.GetTimeOutLength)
                        appEvent.reservationAsString = localReservation.ReservationAsString
                        m_eventQueue.Enqueue(appEvent)
                        appEvent = Nothing

                    Else

                        appEvent = New roomEvent
                        appEvent.type = eventType.reservationTimeOut
                        appEvent.startDate = localReservation.GetReservedDate
                        appEvent.startTime = localReservation.GetEndTime
                        appEvent.reservationAsString = localReservation.ReservationAsString
                        m_eventQueue.Enqueue(appEvent)
                        appEvent = Nothing
                    End If

                End If
            End If
        Next

        'once populated start the event timer
        ProcessEventsForTimer()
    End Sub

    ''' <summary>
    ''' Populate the reservation events making sure they haven't passed already
    ''' </summary>
    Private Sub PopulateReservationEventsClient()
        ' Builds the events that warn the signed-in user and log them off. For a booking in
        ' progress, it schedules a logoff warning and a logoff at the end. For one starting within
        ' 5 minutes, it schedules an upcoming-booking warning and a logoff at the start. Later
        ' bookings are left to a reset event. The whole builder is skipped during a drop-in.
        If Not inADropIn Then
            m_eventQueue.Clear()

            'if theres no reservations then stop the even timer
            If m_reservationList.Count = 0 Then
                m_eventTimer.Stop()
                Return
            End If

            'now filter the past
            Dim currentDateTime As DateTime = Now()

            'go through each of the reservations checking: 
            'Timeout
            'Timeout Warning
            For Each localReservation As clsReservation In m_reservationList
                'for each current reservation make the two events (timeout and a warning)
                'just pick up the next one
                'exit from this loop once I've found one
                If localReservation.GetReservedDate + (localReservation.GetStartTime) > currentDateTime.AddMinutes(5) Then
                    ' Example: a booking at 14:00 seen at 13:00 queues a reset for 13:55, when
                    ' this builder runs again and that booking falls inside the 5-minute window.
                    ' Because the list is sorted, no later reservation needs checking.
                    AddResetEvent(localReservation, (localReservation.GetReservedDate + localReservation.GetStartTime).AddMinutes(-5))
                    Exit For
                End If

                ' Reservations that have already ended produce no events.
                If localReservation.GetReservedDate + (localReservation.GetEndTime) > currentDateTime Then

                    ' The booking is in progress right now; drop-in bookings in progress get no
                    ' events here.
                    If localReservation.GetReservedDate + (localReservation.GetStartTime) < currentDateTime And _
                        localReservation.GetReservedDate + (localReservation.GetEndTime) > currentDateTime Then

                        If localReservation.GetBookingType <> clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Drop_In Then
                            ' The warning window opens GetWarningTime minutes before the end; an
                            ' end of 13:00 with 10 minutes opens it at 12:50. If the window is
                            ' already open, the user is warned at once instead of by a queued
                            ' event.
                            If (localReservation.GetReservedDate + (localReservation.GetEndTime)).Subtract(New TimeSpan(0, localReservation.GetWarningTime, 0)) < currentDateTime Then

                                'make the create a Log off event and jump out
                                'we are already inside this appointment so must be in the warning time
                                'just do the logoff
                                If (localReservation.GetEndTime - currentDateTime.TimeOfDay).TotalMilliseconds < MILLISECONDS_IN_A_MINUTE Then
                                    SendLogOffEvent((localReservation.GetEndTime - currentDateTime.TimeOfDay).TotalMilliseconds, localReservation.ReservationAsString)
                                Else
                                    SendLogOffWarning(CInt((localReservation.GetEndTime - currentDateTime.TimeOfDay).TotalMilliseconds), localReservation.GetPassword, localReservation.OverridePass)
                                    Dim appE As New roomEvent
                                    appE.type = eventType.logOff
                                    appE.startDate = localReservation.GetReservedDate
                                    appE.startTime = localReservation.GetEndTime
                                    appE.overridePassword = localReservation.OverridePass
                                    appE.reserverationPassword = localReservation.GetPassword
                                    appE.reservationAsString = localReservation.ReservationAsString
                                    m_eventQueue.Enqueue(appE)
                                    appE = Nothing
                                End If

                            Else
                                ' The window has not opened yet. A warnBeforeLogOff event is
                                ' queued at end minus warning, with endTime kept so the message
                                ' can state the time left when it fires, followed by the logOff at
                                ' the end.
                                Dim waringEvent As New roomEvent
                                waringEvent.type = eventType.warnBeforeLogOff
                                waringEvent.startDate = localReservation.GetReservedDate
                                waringEvent.startTime = localReservation.GetEndTime.Subtract(New TimeSpan(0, localReservation.GetWarningTime, 0))
                                waringEvent.endTime = localReservation.GetEndTime
                                waringEvent.overridePassword = localReservation.OverridePass
                                waringEvent.reserverationPassword = localReservation.GetPassword
                                waringEvent.reservationAsString = localReservation.ReservationAsString
                                m_eventQueue.Enqueue(waringEvent)
                                waringEvent = Nothing


                                Dim appEvent As New roomEvent
                                appEvent.type = eventType.logOff
                                appEvent.startDate = localReservation.GetReservedDate
                                appEvent.startTime = localReservation.GetEndTime
                                appEvent.overridePassword = localReservation.OverridePass
                                appEvent.reserverationPassword = localReservation.GetPassword
                                appEvent.reservationAsString = localReservation.ReservationAsString
                                m_eventQueue.Enqueue(appEvent)
                                appEvent = Nothing
                            End If


                        End If
                    Else

                        'warn of upcoming booking before logoff

                        Dim appEvent As New roomEvent

                        ' The booking has not started yet. If its warning moment is still ahead,
                        ' warnOfUpcomingBooking is queued at start minus warning; for example,
                        ' 14:00 with 10 minutes gives 13:50. With the 5-minute lookahead, a
                        ' warning longer than 5 minutes is already due after a reset, so the else
                        ' branch handles it at once.
                        If (localReservation.GetReservedDate + (localReservation.GetStartTime)) - New TimeSpan(0, localReservation.GetWarningTime, 0) > currentDateTime Then
                            appEvent.type = eventType.warnOfUpcomingBooking
                            appEvent.startDate = localReservation.GetReservedDate
                            appEvent.startTime = localReservation.GetStartTime - New TimeSpan(0, localReservation.GetWarningTime, 0)
                            appEvent.endTime = localReservation.GetStartTime
                            appEvent.overridePassword = localReservation.OverridePass
                            appEvent.reserverationPassword = localReservation.GetPassword
                            appEvent.reservationAsString = localReservation.ReservationAsString
                            m_eventQueue.Enqueue(appEvent)
                            appEvent = Nothing
                        Else
                            ' This is the time in milliseconds from now to the start. Under one
                            ' minute, the user is logged off at once; otherwise they are warned
                            ' now. That warning sends the start time itself as milliseconds since
                            ' midnight.
                            Dim millSecondsUntilLogOff As Integer = CInt((localReservation.GetStartTime - currentDateTime.TimeOfDay).TotalMilliseconds)
                            If millSecondsUntilLogOff < MILLISECONDS_IN_A_MINUTE Then
                                SendLogOffEvent(millSecondsUntilLogOff, localReservation.ReservationAsString)
                            Else
                                SendUpcomingBookingWarning(localReservation.GetStartTime.TotalMilliseconds, localReservation.GetPassword, localReservation.OverridePass)

                            End If

                        End If

                        ' This runs after both branches above, so a logOff at the booking start is
                        ' always queued. In the first branch, appEvent's earlier copy is already
                        ' in the queue and was reset before being reused here.
                        appEvent.type = eventType.logOff
                        appEvent.startDate = localReservation.GetReservedDate
                        appEvent.startTime = localReservation.GetStartTime
                        appEvent.overridePassword = localReservation.OverridePass
                        appEvent.reserverationPassword = localReservation.GetPassword
                        appEvent.reservationAsString = localReservation.ReservationAsString
                        m_eventQueue.Enqueue(appEvent)
                        appEvent = Nothing

                    End If

                End If
            Next

            'once populated start the event timer

            ProcessEventsForTimer()
        End If

    End Sub

    ''' <summary>
    ''' picks off the first event and sets the timer
    ''' </summary>
    Private Sub ProcessEventsForTimer()

        ' Arms the timer for the first event that has not passed, dequeuing passed events from the
        ' head. An empty queue leaves the timer untouched.
        If m_eventQueue.Count > 0 Then
            Dim successfullyInit As Boolean = True
            Dim expectedDateForFirstEvent As Date = m_eventQueue.Peek.startDate
            Dim expectedTimeForEvent As TimeSpan = m_eventQueue.Peek.startTime

            'try and initialise a freture event running if it returns false then dequeue
            'if the number of events in the event queue gets down to zero then stop

            While Not (successfullyInit = SetTimerForEvent(m_eventQueue.Peek.startDate, m_eventQueue.Peek.startTime) Or m_eventQueue.Count = 0)

                m_eventQueue.Dequeue()

                If m_eventQueue.Count = 0 Then
                    Exit While
                End If

            End While

            If successfullyInit Then
                m_eventTimer.Start()
            Else
                ClearAndStop()
            End If
        End If

    End Sub

    Private Sub CreateEvent(ByRef roomevent As roomEvent, ByRef reservation As clsReservation)

    End Sub

    ''' <summary>
    ''' Runs on each timer firing and looks only at the head of the queue. A due event becomes a
    ''' message to the caller or a rebuild; it is then removed, and the timer is armed for whatever
    ''' is now first.
    ''' </summary>
    Private Sub ProcessCurrentEvent()

        Try

            ' An empty queue means nothing is scheduled, so the list is dropped and the timer
            ' stopped; a later UpdateReservations starts scheduling again.
            If m_eventQueue.Count = 0 Then
                m_reservationList.Clear()
                m_eventTimer.Stop()

                Return
            End If

            ' Peek and not Dequeue: the event is removed only after it has run, and a reset event
            ' is not removed here at all.
            Dim eventToProcess As roomEvent = m_eventQueue.Peek

            ' An event runs only when its date is today and its start minute, rounded with CInt,
            ' equals the current minute. For example, 12:30:00 is minute 750, and a firing at
            ' 12:29:40 gives 749.67, which also rounds to 750. If nothing matches, the event stays
            ' at the head and the timer is armed for it again below, or it is dropped once passed.
            If eventToProcess.startDate = Now.Date Then

                If CInt(eventToProcess.startTime.TotalMinutes) = CInt(Now.TimeOfDay.TotalMinutes) Then

                    Select Case eventToProcess.type

                        ' Reserve and release events are acted on only when AmIWinLogon is set,
                        ' but they are removed either way.
                        Case eventType.reserveComputer

                            If AmIWinLogon Then
                                SendReserveScreen(eventToProcess.bookedBy & Convert.ToChar(2) & eventToProcess.reserverationPassword _
                                                  & Convert.ToChar(2) & eventToProcess.overridePassword & Convert.ToChar(2) & eventToProcess.reservationAsString)
                            End If

                        Case eventType.reservationTimeOut
                            If AmIWinLogon Then
                                SendReleaseScreen(eventToProcess.bookedBy, eventToProcess.reservationAsString)

                            End If

                        Case eventType.warnBeforeLogOff

                            ' The time left is computed when the event fires, from the stored end
                            ' time, so a late firing still reports the real remainder; firing at
                            ' 12:50:05 for a 13:00 end gives 595000.
                            Dim commandString As String = "WARNLOGOFF" & Convert.ToChar(1) & CInt((eventToProcess.endTime - Now.TimeOfDay).TotalMilliseconds) & Convert.ToChar(2) & eventToProcess.reserverationPassword _
                                                      & Convert.ToChar(2) & eventToProcess.overridePassword & Convert.ToChar(2) & eventToProcess.reservationAsString
                            MessageFunction(commandString)

                        Case eventType.warnOfUpcomingBooking

                            ' This sends endTime, which is the booking start, as milliseconds
                            ' since midnight, and unlike WARNLOGOFF it sends no reservation
                            ' string.
                            Dim commandString As String = "WARNUPCOMINGBOOKING" & Convert.ToChar(1) & eventToProcess.endTime.TotalMilliseconds & Convert.ToChar(2) & eventToProcess.reserverationPassword _
                                                      & Convert.ToChar(2) & eventToProcess.overridePassword
                            MessageFunction(commandString)

                        Case eventType.logOff

                            ' LOGOFFNOW is sent with an empty field list, unlike SendLogOffEvent,
                            ' which adds a delay and the reservation string.
                            Dim commandString As String = "LOGOFFNOW" & Convert.ToChar(1) & Convert.ToChar(2)
                            MessageFunction(commandString)

                        Case eventType.dropInLogOff

                            ' Ending the drop-in lets the next client rebuild fill the queue
                            ' again.
                            inADropIn = False
                            Dim commandString As String = "LOGOFFNOW" & Convert.ToChar(1) & Convert.ToChar(2)
                            MessageFunction(commandString)

                        Case eventType.resetReservations

                            ' UpdateReservations rebuilds the queue from the stored list and arms
                            ' the timer itself.
                            UpdateReservations("", True)

                        Case Else
                            clsUtils.LogToFile("UNHANDLED SELECT - " & eventToProcess.type.ToString, "c:\reservations.txt")
                    End Select

                    ' A reset has already rebuilt the queue (unless a drop-in is active), so the
                    ' head is now a new event and must not be dequeued.
                    If eventToProcess.type <> eventType.resetReservations Then
                        Dim test As roomEvent = m_eventQueue.Dequeue
                    End If

                End If
            End If

            ' After a reset, this arms the same head a second time, which only sets the interval
            ' again.
            If m_eventQueue.Count > 0 Then
                ProcessEventsForTimer()
            End If

        Catch ex As Exception
            clsUtils.LogToFile("Process Current Event = " & ex.ToString, "c:\reservations.txt")
        End Try

    End Sub

#End Region

#Region "Data Types"
    ''' <summary>
    ''' The kinds of queued events. ProcessCurrentEvent maps each kind to a message or an action and
    ''' logs any kind it has no case for.
    ''' </summary>
    Public Enum eventType
        reserveComputer
        reservationTimeOut
        warnBeforeLogOff
        logOff
        dropInLogOff
        endOfBooking
        warnOfUpcomingBooking
        resetReservations

    End Enum

    ''' <summary>
    ''' A value type, so queued copies are independent of the variable that built them. startDate
    ''' plus startTime, a time of day, sets when the event fires; endTime is used only by the two
    ''' warning kinds, as the moment the warning counts toward.
    ''' </summary>
    Public Structure roomEvent
        Dim type As eventType
        Dim startTime As TimeSpan
        Dim endTime As TimeSpan
        Dim startDate As DateTime
        Dim bookedBy As String
        Dim reserverationPassword As String
        Dim overridePassword As String
        Dim reservationAsString As String

    End Structure

    ''' <summary>
    ''' Each Description attribute gives the display text for one outcome.
    ''' </summary>
    Public Enum resultType
        <System.ComponentModel.Description("Attended")>
        attended
        <System.ComponentModel.Description("Missed")>
        missed
        <System.ComponentModel.Description("Ended")>
        ended
        <System.ComponentModel.Description("Logged In")>
        loggedin
        <System.ComponentModel.Description("Logged Off")>
        loggedoff
    End Enum

    ''' <summary>
    ''' One booking: a date, start and end times of day, a timeout in milliseconds, a warning in
    ''' minutes, the booker and two passwords. Every property except ReservationAsString is
    ''' XmlIgnore, so with XmlSerializer the whole reservation travels as that one comma-joined
    ''' string, which leaves out MachineName and isRepeating. Sorting orders bookings by date and
    ''' then start time, and Equals tests for overlap.
    ''' </summary>
    Public Class clsReservation
        Implements IComparable(Of clsReservation)

#Region "Class Data"

        Private m_reservedDate As Date
        Private m_startTime As TimeSpan
        Private m_endTime As TimeSpan
        ''' <summary>
        ''' Stays -1 until a constructor or the string setter sets it; as milliseconds, it is added
        ''' to the start time to give the timeout moment.
        ''' </summary>
        Private m_timeOutLength As Integer = -1
        Private m_reservedType As clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes
        Private m_userRights As clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.UserTypes
        Private m_email As String
        Private m_bookedBy As String
        ''' <summary>
        ''' Measured in minutes, as the client builder uses it with New TimeSpan(0, minutes, 0).
        ''' </summary>
        Private m_warnUserBeforeLogOff As Integer
        Private m_passForBooking As String = ""
        Private m_overridePassword As String = ""
        Private m_machine As String = ""
        Private m_Guid As String = ""
        Private m_isRepeating As Boolean = False

#End Region

#Region "Constructor"
        ''' <summary>
        ''' The parameterless constructor that XmlSerializer needs to create an instance before it
        ''' sets ReservationAsString.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Sets every field except the GUID and the repeat flag, which keep their defaults until
        ''' set through their properties.
        ''' </summary>
        Public Sub New(ByVal startTime As TimeSpan, ByVal endtime As TimeSpan, _
                       ByVal reservationDate As DateTime, ByVal timeoutLength As Integer, ByVal password As String, ByVal reservedType As clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes, _
                       ByVal email As String, ByVal bookedBy As String, ByVal overridePass As String, ByVal warningTime As Integer, ByVal machine As String)
            m_startTime = startTime
            m_endTime = endtime
            m_reservedDate = reservationDate
            m_timeOutLength = timeoutLength
            m_passForBooking = password
            m_reservedType = reservedType
            m_email = email
            m_bookedBy = bookedBy
            m_overridePassword = overridePass
            m_warnUserBeforeLogOff = warningTime
            m_machine = machine

        End Sub

#End Region

#Region "Properties"

        <XmlIgnore()>
        Public ReadOnly Property GetReservedDate() As DateTime
            Get
                Return m_reservedDate
            End Get

        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetStartTime() As TimeSpan
            Get
                Return m_startTime
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetEndTime() As TimeSpan
            Get
                Return m_endTime
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetBookingType() As clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes
            Get
                Return m_reservedType
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetEmail() As String
            Get
                Return m_email
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetUsername() As String
            Get
                Return m_bookedBy
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetPassword() As String
            Get
                Return m_passForBooking
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetTimeOutLength() As Integer
            Get
                Return m_timeOutLength
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property OverridePass() As String
            Get
                Return m_overridePassword
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property GetWarningTime() As Integer
            Get
                Return m_warnUserBeforeLogOff
            End Get
        End Property

        <XmlIgnore()>
        Public Property GUID() As String
            Get
                Return m_Guid
            End Get
            Set(ByVal value As String)
                m_Guid = value
            End Set
        End Property

        <XmlIgnore()>
        Public Property isRepeating() As Boolean
            Get
                Return m_isRepeating
            End Get
            Set(ByVal value As Boolean)
                m_isRepeating = value
            End Set
        End Property


        <XmlIgnore()>
        Public Property MachineName() As String
            Get
                Return m_machine
            End Get
            Set(ByVal value As String)
                m_machine = value
            End Set
        End Property

        ''' <summary>
        ''' Eleven comma-separated fields: start and end as whole milliseconds since midnight, the
        ''' date as yyyy/MM/dd, the timeout, the booking password, the type as its integer value,
        ''' email, booker, override password, warning minutes and GUID. For example, a 09:00 start
        ''' is written as 32400000.
        ''' </summary>
        Public Property ReservationAsString() As String
            Get
                Return Math.Round(m_startTime.TotalMilliseconds, 0) & "," & Math.Round(m_endTime.TotalMilliseconds, 0) & "," & m_reservedDate.ToString("yyyy/MM/dd") & "," & _
                                       m_timeOutLength & "," & m_passForBooking & "," & m_reservedType & "," & _
                                       m_email & "," & m_bookedBy & "," & m_overridePassword & "," & m_warnUserBeforeLogOff & "," & m_Guid
            End Get

            Set(ByVal value As String)
                ' The setter reads the fields by position, so no field may contain a comma. Fewer
                ' than eleven fields throws IndexOutOfRangeException, and non-numeric text in a
                ' numeric position throws on conversion.
                Dim reservationArray() As String = value.Split(Convert.ToChar(","))
                m_startTime = TimeSpan.FromMilliseconds(CDbl(reservationArray(0)))
                m_endTime = TimeSpan.FromMilliseconds(CDbl(reservationArray(1)))
                m_reservedDate = CDate(reservationArray(2))
                m_timeOutLength = CInt(reservationArray(3))
                m_passForBooking = reservationArray(4)
                m_reservedType = CType(CInt(reservationArray(5)), clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes)
                m_email = reservationArray(6)
                m_bookedBy = reservationArray(7)
                m_overridePassword = reservationArray(8)
                m_warnUserBeforeLogOff = CInt(reservationArray(9))
                m_Guid = reservationArray(10)
            End Set

        End Property

        ''' <summary>
        ''' Reservation details formatted for an e-mail
        ''' </summary>
        ''' <returns>A String</returns>
        <XmlIgnore()>
        Public ReadOnly Property ReservationAsEmailString() As String
            Get
                ' The timeout moment is the start plus the timeout in milliseconds; 09:00 with
                ' 900000 gives 09:15.
                Dim newDateTimeForTimeOut As TimeSpan = (m_startTime + New TimeSpan(0, 0, 0, 0, m_timeOutLength))
                Dim timeoutString As String = ""
                ' A type outside these five cases leaves the label empty.
                Select Case m_reservedType
                    Case clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Drop_In
                        timeoutString = "Drop-in Booking"
                    Case clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Room
                        timeoutString = "Room Booking"
                    Case clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Single_PC
                        timeoutString = "Single Pc Booking"
                    Case clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Drop_In_Room
                        timeoutString = "Room Drop-in Booking"
                    Case clsApplicationData.clsTaltetraSettings.clsRoomBookingSettings.AllowedBookingTypes.Unavailable
                        timeoutString = "Unavailable Booking"
                End Select
                ' Lines are joined with HTML line-break tags, and times show hours and minutes
                ' only, with seconds dropped.
                Return "Reservation Start - " & m_startTime.Hours.ToString("00") & ":" & m_startTime.Minutes.ToString("00") & _
                    "<br>Reservation End - " & m_endTime.Hours.ToString("00") & ":" & m_endTime.Minutes.ToString("00") & _
                "<br>Reservation Date - " & m_reservedDate.ToString("yyyy/MM/dd") & _
                "<br>Reservation will timeout at - " & newDateTimeForTimeOut.Hours.ToString("00") & ":" & newDateTimeForTimeOut.Minutes.ToString("00") & _
                "<br>The password to unlock this booking is - " & m_passForBooking & "<br>Reservation Type - " & timeoutString & _
                   "<br>User that made the reservation - " & m_bookedBy & "<br>Reserved Machine - " & m_machine
            End Get
        End Property

        ''' <summary>
        ''' Admin Reseration String for Webserver
        ''' </summary>
        ''' <value>Used in the reservation binder function</value>
        ''' <returns>A String</returns>
        <XmlIgnore()>
        Public ReadOnly Property ReservationAsWebServerString(ByVal username As String) As String
            Get
                ' The type is written as its integer value.
                Dim reservationAsString As String = m_startTime.Hours.ToString("00") & ":" & m_startTime.Minutes.ToString("00") & "," & _
                                       m_endTime.Hours.ToString("00") & ":" & m_endTime.Minutes.ToString("00") & "," & _
                                       m_reservedType & ","

                ''we only want one guy... the person who booked... people with view permissions can't see the booking username in admin
                If username = "" Or m_bookedBy = username Then
                    reservationAsString &= m_bookedBy & "," & m_email
                Else
                    reservationAsString &= " , "
                End If
                ' The date is appended with its default ToString, so its format follows the
                ' current culture, unlike the fixed yyyy/MM/dd used elsewhere here.
                reservationAsString = reservationAsString & "," & m_Guid & "," & m_isRepeating.ToString() & "," & m_reservedDate

                Return reservationAsString
            End Get
        End Property

        ''' <summary>
        ''' Csv reservation report string
        ''' </summary>
        ''' <returns>A String</returns>
        <XmlIgnore()>
        Public ReadOnly Property ReservationAsCSVString() As String
            Get
                ' The date is written as a quoted ="yyyy/MM/dd" formula so a spreadsheet keeps it
                ' as text. The timeout is shown in minutes, and / gives a Double, so 900000
                ' becomes 15 and 90000 becomes 1.5.
                Return m_startTime.Hours.ToString("00") & ":" & m_startTime.Minutes.ToString("00") & "," & _
                    m_endTime.Hours.ToString("00") & ":" & m_endTime.Minutes.ToString("00") & ",""=""""" & m_reservedDate.ToString("yyyy/MM/dd") & _
                    """""""," & m_timeOutLength / MILLISECONDS_IN_A_MINUTE & "," & m_passForBooking & "," & m_reservedType & "," & _
                    m_email & "," & m_bookedBy & "," & m_Guid & "," & m_isRepeating
            End Get
        End Property

#End Region
#Region "IComparable"

        ''' <summary>
        ''' Orders by date, then start time. End time is ignored, so two bookings with the same date
        ''' and start compare equal. Both populate methods depend on this ascending order.
        ''' </summary>
        Public Function CompareTo(ByVal other As clsReservation) As Integer Implements System.IComparable(Of clsReservation).CompareTo

            If m_reservedDate = other.m_reservedDate Then
                If m_startTime = other.m_startTime Then
                    Return 0
                ElseIf m_startTime < other.m_startTime Then
                    Return -1
                Else
                    Return 1
                End If

            ElseIf m_reservedDate < other.m_reservedDate Then
                Return -1
            Else
                Return 1
            End If

        End Function

#End Region
#Region "Identify Conflicts"

        ''' <summary>
        ''' An overlap test, not identity. It is true when both bookings are on the same date and
        ''' either starts or ends strictly inside the other, or they start together. For example,
        ''' 10:00 to 11:00 and 10:30 to 11:30 overlap, while 10:00 to 11:00 and 11:00 to 12:00 only
        ''' touch and do not. This overloads Object.Equals rather than overriding it, so only calls
        ''' typed as clsReservation reach it.
        ''' </summary>
        Public Function Equals(ByVal res2 As clsReservation) As Boolean
            'starts in another reservation or ends in another reservation
            If res2.GetReservedDate = Me.GetReservedDate Then
                If res2.GetStartTime > Me.GetStartTime And res2.GetStartTime < Me.GetEndTime Then
                    Return True
                ElseIf res2.GetStartTime = Me.GetStartTime Then
                    Return True
                ElseIf Me.GetStartTime > res2.GetStartTime And Me.GetStartTime < res2.GetEndTime Then
                    Return True
                ElseIf res2.GetEndTime > Me.GetStartTime And res2.GetEndTime < Me.GetEndTime Then
                    Return True
                ElseIf Me.GetEndTime > res2.GetStartTime And Me.GetEndTime < res2.GetEndTime Then
                    Return True

                End If
            End If

            Return False
        End Function

#End Region

    End Class

#End Region

#Region "Timer Data"

    ''' <summary>
    ''' Kept sorted by UpdateReservations; reset events rebuild the queue from this list without a
    ''' new server message.
    ''' </summary>
    Private m_reservationList As List(Of clsReservation)
    ''' <summary>
    ''' The head is the next event to fire; ProcessEventsForTimer arms the timer for it, and
    ''' ProcessCurrentEvent removes it once it has run.
    ''' </summary>
    Private m_eventQueue As Queue(Of roomEvent)
    ''' <summary>
    ''' Elapsed is raised on a thread-pool thread, because no SynchronizingObject is set here, so
    ''' ProcessCurrentEvent runs apart from the thread that calls UpdateReservations.
    ''' </summary>
    Private WithEvents m_eventTimer As Timers.Timer
    ''' <summary>
    ''' Set once in the constructor; every command leaves the class through it.
    ''' </summary>
    Private MessageFunction As SendClientMessage
    Public Delegate Sub SendClientMessage(ByVal data As String)


#End Region

#Region "Timer Time Up"

    ''' <summary>
    ''' unreserve computer logoff - clsReservation
    ''' </summary>
    Private Sub m_eventTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_eventTimer.Elapsed

        'if the event is in the future because of the way the server populates the event queue.
        ProcessCurrentEvent()
    End Sub

#End Region

#Region "Stopping The timer"

    ''' <summary>
    ''' Kill timer and empty lists
    ''' </summary>
    Public Sub ClearAndStop()
        ' The timer is disposed and set to Nothing, so after this call the instance cannot arm
        ' events again; the list and queue are emptied but remain usable.
        m_eventTimer.Stop()
        m_eventTimer.Dispose()
        m_eventTimer = Nothing
        m_reservationList.Clear()
        m_eventQueue.Clear()
    End Sub

#End Region

#Region "Send Message to server"


    ''' <summary>
    ''' The fields after RESERVE arrive already joined by character 2.
    ''' </summary>
    Private Sub SendReserveScreen(ByVal data As String)
        MessageFunction("RESERVE" & Convert.ToChar(1) & data)
    End Sub

    ''' <summary>
    ''' Sends the booker and the reservation string as two fields.
    ''' </summary>
    Private Sub SendReleaseScreen(ByVal data As String, ByVal reservationString As String)
        MessageFunction("RELEASE" & Convert.ToChar(1) & data & Convert.ToChar(2) & reservationString)
    End Sub

    Private Sub SendLogOffWarning(ByVal millisecondsTillLogoff As Integer, ByVal ReservationPassWord As String, ByVal OverridePassword As String)
        MessageFunction("WARNLOGOFF" & Convert.ToChar(1) & millisecondsTillLogoff & Convert.ToChar(2) & ReservationPassWord _
                        & Convert.ToChar(2) & OverridePassword)
    End Sub

    ''' <summary>
    ''' millisecondsToWait is a Double, so any fractional part is written as it stands.
    ''' </summary>
    Private Sub SendLogOffEvent(ByVal millisecondsToWait As Double, ByVal reservationString As String)
        MessageFunction("LOGOFFNOW" & Convert.ToChar(1) & millisecondsToWait & Convert.ToChar(2) & reservationString)
    End Sub

    Private Sub SendUpcomingBookingWarning(ByVal millisecondsTillLogoff As Double, ByVal ReservationPassWord As String, ByVal OverridePassword As String)
        MessageFunction("WARNUPCOMINGBOOKING" & Convert.ToChar(1) & millisecondsTillLogoff & Convert.ToChar(2) & ReservationPassWord _
                      & Convert.ToChar(2) & OverridePassword)
    End Sub

    ''' <summary>
    ''' Both drop-in replies end with a character-2 separator after the timeout.
    ''' </summary>
    Private Sub SendDropInEvent(ByVal millisecondsTillLogoff As Double)
        MessageFunction("DROPIN" & Convert.ToChar(1) & millisecondsTillLogoff & Convert.ToChar(2))
    End Sub

    Private Sub SendDropInDenied(ByVal millisecondsTillLogoff As Double)
        MessageFunction("DROPINDENIED" & Convert.ToChar(1) & millisecondsTillLogoff & Convert.ToChar(2))
    End Sub

#End Region

End Class
