' Turns one computer's logged events into daily report data. clsComputerLogsV2 holds log records
' and reads or writes them as ChrW(1)-separated lines, one per line, and it can sort them by date
' and time with SortEventsByStartTime. clsComputerReport takes a filled TimeLineOfEvents and
' builds TimeTurnedOn periods from it. Each period starts at a startup-type event and ends at the
' next Shutdown or StandbyEnter. TimeLineOfEvents must already be in date and time order, because
' the periods store indexes into it and the search for an end only looks forward. The helper
' functions turn the seconds in a period into kWh, money or h:m:s text.
Option Compare Text

Partial Public Class clsComputerLoggingV2

#Region "Additional Classes"

    Partial Public Class clsReportsV2

        Partial Public Class clsDailyReport

            Partial Public Class clsComputerReport

#Region "Variables"

#Region "Before Calculation"

                ''' <summary>
                ''' Plain values copied into the report. Nothing in these calculations parses or
                ''' checks them.
                ''' </summary>
                Public ComputerName As String = ""
                Public DateOfReport As String = ""


                'Time turned on is when text can be displayed on the screen, computer can be accessed by a user. Every computer startup under Windows Logo to desktop should be recorded
                Public TimeTurnedOn As New List(Of clsEventTime) '(done)
                'the time a user logins on (active or idle)
                Public UserLogons As New List(Of clsEventTime) '(done)
                'user active means a user is there using a computer (can be moving mouse much like logon)
                Public UserActives As New List(Of clsEventTime) '(done)
                'when the moblie agent connects what time logged on, starts connecting to application server.
                Public ComputerLogons As New List(Of clsEventTime) '(done)
                'computer in use where a user has logged on. (time from user login until they disconnect or log off)
                Public ComputerInUse As New List(Of clsEventTime) '(done)
                'The idle time is after X minutes. This is set in the Setup page for both day and night rate. Once a user in idle then power reduces on the monitor.
                'are used to calculate total time idle in a given day
                Public UserIdles As New List(Of clsEventTime)  '(done)
                Public ComputerIdles As New List(Of clsEventTime)
                'From active on screen to standby between 1 pound and 4 pounds watts depend on the monitor
                Public StandbyTimes As New List(Of clsEventTime) ' (done)

#End Region

#Region "Derived from Before Calculation"

                Public TotalUsersLoggedOnTime As Long = 0
                Public ComputerLoggedOnTime As Long = 0
                Public UserLogonsCount As Integer = 0
                Public AverageUserLoggedOnTime As Double = 0.0
                Public AverageUserIdleTime As Double = 0.0


                Public UserIdleTimeNightRate As Long = 0
                Public TotalStandbyTimeNightRate As Long = 0
                Public TotalComputerIdleTimeNightRate As Long = 0
                Public TotalTimeTurnedOnNightRate As Long = 0

                Public UserIdleTime As Long = 0
                Public TotalStandbyTimeDayRate As Long = 0
                Public TotalComputerIdleTimeDayRate As Long = 0
                Public TotalTimeTurnedOnDayRate As Long = 0

                Public CostOfStandbyDayRate As Double = 0.0
                Public CostOfStandbyNightRate As Double = 0.0
                Public CostOfBeingOnDayRate As Double = 0.0
                Public CostOfBeingOnNightRate As Double = 0.0

                Public CostOfIdleTimeDayRate As Double = 0.0
                Public CostOfIdleTimeNightRate As Double = 0.0

                Public TotalPowerUsedBeingOnDayRate As Double = 0.0
                Public TotalPowerUsedBeingOnNightRate As Double = 0.0

                Public TotalPowerUsedInStandbyDayRate As Double = 0.0
                Public TotalPowerUsedInStandbyNightRate As Double = 0.0

                Public TotalPowerUsedWhenIdleOnDayRate As Double = 0.0
                Public TotalPowerUsedWhenIdleNightRate As Double = 0.0

#End Region

                ''' <summary>
                ''' Input to every calculation here. It must already be sorted by date and time. The
                ''' EventIndexInList value of each period is an index into this list, so the list
                ''' must not be reordered between building the periods and searching for their ends.
                ''' </summary>
                Public TimeLineOfEvents As New List(Of clsComputerLogsV2.clsComputerLogV2)

#End Region


                ''' <summary>
                ''' One measured period. Begin and end are "date time" strings that are read back
                ''' with CDate. TotalTime holds the seconds between them, as computed by
                ''' GetTimeElapsedForEvent.
                ''' </summary>
                Public Class clsEventTime
                    ''' <summary>
                    ''' -1 means the period is not linked to a timeline entry. CalculateTimeTurnedOn
                    ''' sets it to the index of the starting log, so the search for an end begins at
                    ''' the next entry.
                    ''' </summary>
                    Public EventIndexInList As Integer = -1
                    Public ComputerName As String = ""
                    Public Username As String = ""
                    Public DateStamp As String = ""
                    Public DateTimeStampBegin As String = ""
                    Public DateTimeStampEnd As String = ""
                    Public TotalTime As Long = 0
                    Public ExtraInformation As String = ""
                    Public Cost As Double = 0

                    Public SessionID As String = ""

                    Public Overrides Function ToString() As String
                        ' Space-joined text of the main fields, for display. It cannot be parsed
                        ' back.
                        Return Username & " " & ComputerName & " " & DateTimeStampBegin & " " & DateTimeStampEnd & " " & TotalTime & " " & SessionID & " " & EventIndexInList & " " & ExtraInformation
                    End Function

                    Public Function Clone() As clsEventTime
                        ' Shallow copy. Every field is a string or a value type, so changing the
                        ' copy never changes the original.
                        Return Me.MemberwiseClone()
                    End Function
                End Class

                Public Enum varTypes
                    heartbeatstart
                    heartbeatend
                    startup
                    standbyleave
                    logon
                    useridle
                    useractive
                    logoff
                    standbyenter
                    shutdown
                End Enum

#Region "Calculations for clsComputerReport"

                'Time Turned On
                Private Sub CalculateTimeTurnedOn()
                    ' Cleared first, so each call rebuilds the periods from the timeline instead
                    ' of adding to earlier results.
                    TimeTurnedOn.Clear()
                    Dim t_RecordAdded As Boolean
                    Dim t_Event As clsEventTime
                    Dim t_LastEndTimeDateString As String = Nothing
                    Dim t_LastStartDateIndex As Integer = -1
                    Dim CLog As Integer

                    Dim CForEndSearch As Integer

                    t_RecordAdded = False

                    For CLog = 0 To TimeLineOfEvents.Count - 1 'Sorted By Date & Time
                        t_RecordAdded = False

                        ' First pass: pick the events that can start a powered-on period. Logon
                        ' and UserWentActive count only at index 0. Startup and StandbyLeave
                        ' always count.
                        Select Case TimeLineOfEvents(CLog).LogType
                            Case ComputerLogTypeV2.Logon, ComputerLogTypeV2.UserWentActive
                                If CLog = 0 Then 'computer went standby the night before and the first log of the day is the wakeup
                                    t_RecordAdded = True
                                End If
                            Case ComputerLogTypeV2.Startup, ComputerLogTypeV2.StandbyLeave
                                t_RecordAdded = True
                        End Select

                        If t_RecordAdded = True Then
                            ' If the CLng conversion below throws, this candidate is never added.
                            ' The empty Catch simply skips that event.
                            Try

                                t_Event = New clsEventTime
                                t_Event.DateStamp = TimeLineOfEvents(CLog).DateStamp
                                t_Event.DateTimeStampBegin = TimeLineOfEvents(CLog).DateStamp & " " & TimeLineOfEvents(CLog).TimeStamp
                                t_Event.Username = ""
                                t_Event.DateTimeStampEnd = ""
                                t_Event.ExtraInformation = ""
                                t_Event.EventIndexInList = CLog

                                If TimeLineOfEvents(CLog).ExtraInformation.Length > 0 Then
                                    ' Provisional duration taken from the log's own text. The
                                    ' end-matching pass below replaces it once an end time is set.
                                    t_Event.TotalTime = CLng(TimeLineOfEvents(CLog).ExtraInformation)
                                Else
                                    t_Event.TotalTime = 0
                                End If
                                TimeTurnedOn.Add(t_Event)
                                t_Event = Nothing

                            Catch ex As Exception

                            End Try
                        End If
                    Next


                    'Remove duplicate startup times
                    Call SortEventsByStartTime(TimeTurnedOn)

                    t_LastStartDateIndex = -1

                    'need to remove any turned on overlaps etc.
                    t_LastEndTimeDateString = Nothing
                    CLog = 0
                    While CLog < TimeTurnedOn.Count

                        'Fix double and triple etc startups
                        If Not t_LastEndTimeDateString Is Nothing AndAlso CDate(TimeTurnedOn(CLog).DateTimeStampBegin) <= CDate(t_LastEndTimeDateString) Then

                            TimeTurnedOn.RemoveAt(CLog)
                        Else

                            ' The search for an end starts just after the timeline entry that
                            ' opened this period, so the opening event cannot end itself.
                            t_LastStartDateIndex = TimeTurnedOn(CLog).EventIndexInList + 1
                            For CForEndSearch = t_LastStartDateIndex To TimeLineOfEvents.Count - 1
                                Select Case TimeLineOfEvents(CForEndSearch).LogType

                                    Case ComputerLogTypeV2.Shutdown, ComputerLogTypeV2.StandbyEnter
                                        TimeTurnedOn(CLog).DateTimeStampEnd = TimeLineOfEvents(CForEndSearch).DateStamp & " " & TimeLineOfEvents(CForEndSearch).TimeStamp
                                        TimeTurnedOn(CLog).TotalTime = GetTimeElapsedForEvent(TimeTurnedOn(CLog))
                                        Exit For
                                End Select
                            Next

                            'No end time found, assume time on is until the last logged event
                            If String.IsNullOrEmpty(TimeTurnedOn(CLog).DateTimeStampEnd) AndAlso CForEndSearch >= TimeLineOfEvents.Count - 1 Then
                                CForEndSearch = TimeLineOfEvents.Count - 1
                                TimeTurnedOn(CLog).DateTimeStampEnd = TimeLineOfEvents(CForEndSearch).DateStamp & " " & TimeLineOfEvents(CForEndSearch).TimeStamp
                                TimeTurnedOn(CLog).TotalTime = GetTimeElapsedForEvent(TimeTurnedOn(CLog))
                                TimeTurnedOn(CLog).ExtraInformation = "Incomplete log time turned on maybe wrong"
                            End If

                            ' Kept as the limit for the next period's overlap check. It is never
                            ' empty here, because an end was either found or filled in by the
                            ' branch above.
                            t_LastEndTimeDateString = TimeTurnedOn(CLog).DateTimeStampEnd

                            CLog = CLog + 1
                        End If
                    End While

                End Sub


#End Region


#Region "Functions To Derive calculations for clsComputerReport"

#Region "Money and Power Used"

                ''' <summary>
                ''' kWh = watts × hours / 1000. Example: 60 W for 7200 s is 2 h, giving 0.12 kWh.
                ''' Durations under 1 second, including negative ones, return 0.
                ''' </summary>
                Private Function ConvertTimeToPowerUsed(p_PowerInWatts As Double, _
                                                        p_TimeInSeconds As Long) As Double
                    Dim t_Hours As Double
                    Dim t_KWH As Double

                    If p_TimeInSeconds < 1 Then
                        Return 0
                    End If

                    t_Hours = p_TimeInSeconds / 60 / 60
                    '(Watt x Time (Hrs)) kWh = 1000

                    t_KWH = (p_PowerInWatts * t_Hours) / 1000


                    Return t_KWH

                End Function


                ''' <summary>
                ''' Same kWh formula, then multiplied by the unit price in pounds. Example: 100 W
                ''' for 1800 s gives 0.05 kWh; at 0.15 per unit that is 0.0075.
                ''' </summary>
                Private Function ConvertTimeToMoney(p_PowerInWatts As Double, _
                                                    p_CostPerUnitInPounds As Double, _
                                                    p_TimeInSeconds As Long) As Double


                    Dim t_Hours As Double
                    Dim t_KWH As Double

                    If p_TimeInSeconds < 1 Then
                        Return 0
                    End If

                    t_Hours = p_TimeInSeconds / 60 / 60
                    '(Watt x Time (Hrs)) kWh = 1000

                    t_KWH = (p_PowerInWatts * t_Hours) / 1000


                    Return t_KWH * p_CostPerUnitInPounds

                End Function


                ''' <summary>
                ''' Overload for text output. It takes the price in pence and divides by 100, then
                ''' formats the result with FormatNumber, which uses the current culture. There is
                ''' no under-1-second guard, so negative seconds give a negative amount. Example:
                ''' 200 W, 3600 s, 25 pence gives 0.2 kWh × 0.25 = "0.05" with 2 places.
                ''' </summary>
                Private Function ConvertTimeToMoney(p_PowerInWatts As Double, _
                                                    p_CostPerUnitInPence As Double, _
                                                    p_TimeInSeconds As Long, p_DecimalPlaces As Integer) As String

                    Dim t_Hours As Double
                    Dim t_KWH As Double

                    t_Hours = p_TimeInSeconds / 60 / 60
                    '(Watt x Time (Hrs)) kWh = 1000

                    t_KWH = (p_PowerInWatts * t_Hours) / 1000
                    t_KWH = t_KWH * (p_CostPerUnitInPence / 100)


                    Return FormatNumber(t_KWH, p_DecimalPlaces)

                End Function

                ''' <summary>
                ''' -1 is the "unknown" value. Any other count is shown as hh:mm:ss, with a days
                ''' prefix once the count reaches a full day. Example: 3725 gives "01:02:05", and
                ''' 90061 gives "1 days and 01:01:01".
                ''' </summary>
                Private Function ConvertSecondsToHMS(p_Seconds As Long) As String
                    Dim t_TimeSpan As TimeSpan
                    Dim t_TimeString As String

                    If p_Seconds = -1 Then
                        Return "unknown"
                    End If

                    ' A TimeSpan counts in 100-nanosecond ticks, so one second is 10,000,000
                    ' ticks.
                    t_TimeSpan = New TimeSpan(10000000 * p_Seconds) 'ticks in a second
                    t_TimeString = ""

                    If t_TimeSpan.Ticks >= 864000000000 Then        '= 1 day: 86400 seconds, 1440 minutes and 24 hours

                        t_TimeString = t_TimeSpan.Days & " days and " & t_TimeSpan.Hours.ToString("00") & ":" & t_TimeSpan.Minutes.ToString("00") & ":" & t_TimeSpan.Seconds.ToString("00")

                    Else

                        t_TimeString = t_TimeSpan.Hours.ToString("00") & ":" & t_TimeSpan.Minutes.ToString("00") & ":" & t_TimeSpan.Seconds.ToString("00")

                    End If

                    Return t_TimeString

                End Function

#End Region

                ''' <summary>
                ''' Returns the seconds from begin to end, which is negative if end is earlier. A
                ''' missing end (shorter than 3 characters) is overwritten on the event itself with
                ''' the begin stamp, so the result is 0. Stamps that cannot be parsed also give 0.
                ''' </summary>
                Private Function GetTimeElapsedForEvent(p_Event As clsEventTime) As Long

                    If p_Event.DateTimeStampEnd.Length < 3 Then
                        p_Event.DateTimeStampEnd = p_Event.DateTimeStampBegin
                    End If

                    Try
                        Return DateDiff(DateInterval.Second, CDate(p_Event.DateTimeStampBegin), CDate(p_Event.DateTimeStampEnd))
                    Catch ex As Exception
                        Return 0
                    End Try

                End Function

#End Region

                ''' <summary>
                ''' Keeps a reference to the owning reports object, passed ByRef.
                ''' </summary>
                Public Sub New(ByRef p_Parent As clsReportsV2)
                    MyBase.New()
                    m_RefToParent = p_Parent

                End Sub


            End Class

        End Class

    End Class


    ''' <summary>
    ''' List of log records for one computer. AddLog sets HasChanges, and the Item property writes
    ''' every record out as text, one per line.
    ''' </summary>
    Public Class clsComputerLogsV2

#Region "Variables"

        ''' <summary>
        ''' Defaults to the local machine name. New(p_ComputerName) or the property can replace it.
        ''' </summary>
        Private m_ComputerName As String = Environment.MachineName
        Private m_ComputerLogs As New List(Of clsComputerLogV2)
        ''' <summary>
        ''' Only AddLog sets this. The code here never clears it except through the property setter.
        ''' </summary>
        Private m_HasChanges As Boolean = False
        Private m_DateStamp As String = ""

#End Region

        Public Property DateStamp() As String
            Get
                Return m_DateStamp
            End Get
            Set(ByVal value As String)
                m_DateStamp = value
            End Set
        End Property

        Public Property ComputerName() As String
            Get
                Return m_ComputerName
            End Get
            Set(ByVal value As String)
                m_ComputerName = value
            End Set
        End Property

        Public Property HasChanges() As Boolean
            Get
                Return m_HasChanges
            End Get
            Set(ByVal value As Boolean)
                m_HasChanges = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list, not a copy. Changes made through it do not set HasChanges.
        ''' </summary>
        Public ReadOnly Property ComputerLogs() As List(Of clsComputerLogV2)
            Get
                Return m_ComputerLogs
            End Get
        End Property

        Public Sub AddLog(ByVal p_Log As clsComputerLogV2)

            m_ComputerLogs.Add(p_Log)
            ' This only clears the local parameter. The list still holds the same object.
            p_Log = Nothing

            ' Marks the collection as needing to be saved. Sorting through Item
            ' reorders the list without setting this flag.
            m_HasChanges = True

        End Sub


        ''' <summary>
        ''' Parses one ChrW(1)-separated line with the string constructor. A malformed line is still
        ''' added, with whatever fields could be read.
        ''' </summary>
        Public Sub AddLog(ByVal p_Log As String)

            Dim t_Log As clsComputerLogV2

            t_Log = New clsComputerLogV2(p_Log)

            m_ComputerLogs.Add(t_Log)

            m_HasChanges = True

            t_Log = Nothing

        End Sub


        ''' <summary>
        ''' Default property. Passing True sorts the stored list in place before writing it out, so
        ''' the saved order changes too. Each record is written as its GetLogAsString text followed
        ''' by a new line.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal p_SortList As Boolean) As String
            Get

                Dim t_String As New System.Text.StringBuilder
                Dim CLog As Integer

                If p_SortList = True Then
                    Call SortEventsByStartTime(m_ComputerLogs)
                End If

                For CLog = 0 To m_ComputerLogs.Count - 1
                    t_String.Append(m_ComputerLogs(CLog).GetLogAsString & vbNewLine)
                Next

                Return t_String.ToString
            End Get
        End Property

        ''' <summary>
        ''' Bubble sort by date plus time. It swaps only when the earlier entry is strictly later,
        ''' so entries with equal stamps keep their order. A pair is skipped when either entry has
        ''' an empty stamp or one starting with "-", so such entries stay in place and can keep
        ''' others from moving past them.
        ''' </summary>
        Public Shared Sub SortEventsByStartTime(ByRef p_EventList As List(Of clsComputerLogV2))

            Dim t_Temp As clsComputerLogV2
            Dim CSort As Integer
            Dim CForSort As Integer
            Dim CList As Integer

            ' Each outer pass moves the latest comparable entry toward position CSort. The inner
            ' range then shrinks by one.
            For CSort = p_EventList.Count - 1 To 0 Step -1
                For CList = 1 To CSort

                    If _
                        Not String.IsNullOrEmpty(p_EventList(CList - 1).DateStamp) AndAlso Not p_EventList(CList - 1).DateStamp.StartsWith("-") AndAlso _
                        Not String.IsNullOrEmpty(p_EventList(CList - 1).TimeStamp) AndAlso Not p_EventList(CList - 1).TimeStamp.StartsWith("-") AndAlso _
                        Not String.IsNullOrEmpty(p_EventList(CList).DateStamp) AndAlso Not p_EventList(CList).DateStamp.StartsWith("-") AndAlso _
                        Not String.IsNullOrEmpty(p_EventList(CList).TimeStamp) AndAlso Not p_EventList(CList).TimeStamp.StartsWith("-") Then


                        CForSort = System.DateTime.Compare(CDate(p_EventList(CList - 1).DateStamp & " " & p_EventList(CList - 1).TimeStamp), _
                                                           CDate(p_EventList(CList).DateStamp & " " & p_EventList(CList).TimeStamp))
                        If CForSort = 1 Then

                            t_Temp = p_EventList(CList - 1)
                            p_EventList(CList - 1) = p_EventList(CList)
                            p_EventList(CList) = t_Temp
                        End If
                    End If
                Next
            Next

        End Sub

        Public Sub New()
            MyBase.New()

        End Sub

        Public Sub New(p_ComputerName As String)
            MyBase.New()

            m_ComputerName = p_ComputerName

        End Sub


        ''' <summary>
        ''' One logged event. In its text form the fields are the numeric type, computer, date,
        ''' time, user, extra information and session ID, joined by ChrW(1).
        ''' </summary>
        Public Class clsComputerLogV2
            Private m_LogType As ComputerLogTypeV2 = ComputerLogTypeV2.NotSet
            Private m_ComputerName As String = ""
            Private m_TimeStamp As String = ""
            Private m_DateStamp As String = ""
            Private m_Username As String = ""
            Private m_ExtraInformation As String = ""
            Private m_SessionID As String = ""

            ''' <summary>
            ''' Not included in GetLogAsString, so it is lost when a record is written out and read
            ''' back.
            ''' </summary>
            Public Property indexIntoTimeLine As Integer

            Public Property SessionID() As String
                Get
                    Return m_SessionID
                End Get
                Set(ByVal value As String)
                    m_SessionID = value
                End Set
            End Property

            Public Property LogType() As ComputerLogTypeV2
                Get
                    Return m_LogType
                End Get
                Set(ByVal value As ComputerLogTypeV2)
                    m_LogType = value
                End Set
            End Property

            Public Property ComputerName() As String
                Get
                    Return m_ComputerName
                End Get
                Set(ByVal value As String)
                    m_ComputerName = value
                End Set
            End Property

            Public Property DateStamp() As String
                Get
                    Return m_DateStamp
                End Get
                Set(ByVal value As String)
                    m_DateStamp = value
                End Set
            End Property

            Public Property TimeStamp() As String
                Get
                    Return m_TimeStamp
                End Get
                Set(ByVal value As String)
                    m_TimeStamp = value
                End Set
            End Property

            Public Property Username() As String
                Get
                    Return m_Username
                End Get
                Set(ByVal value As String)
                    m_Username = value
                End Set
            End Property

            Public Property ExtraInformation() As String
                Get
                    Return m_ExtraInformation
                End Get
                Set(ByVal value As String)
                    m_ExtraInformation = value
                End Set
            End Property

            Public ReadOnly Property GetLogAsString() As String
                Get
                    ' Writes the type as a number, so this string can be read back by
                    ' New(p_LogString).
                    Return CInt(m_LogType) & ChrW(1) & m_ComputerName & ChrW(1) & m_DateStamp & ChrW(1) & m_TimeStamp & ChrW(1) & m_Username & ChrW(1) & m_ExtraInformation & ChrW(1) & m_SessionID
                End Get
            End Property

            Public Overrides Function ToString() As String
                ' Uses the enum name instead of its number. New(p_LogString) cannot convert that
                ' first field with CInt, so this text does not round-trip.
                Return m_LogType.ToString & ChrW(1) & m_ComputerName & ChrW(1) & m_DateStamp & ChrW(1) & m_TimeStamp & ChrW(1) & m_Username & ChrW(1) & m_ExtraInformation & ChrW(1) & m_SessionID
            End Function


            Public Sub New()
                MyBase.New()



            End Sub

            ''' <summary>
            ''' Fields are read in order inside one Try. If a line has fewer than six fields, the
            ''' fields before the missing one are kept and the rest stay at their defaults. Example:
            ''' with four fields, type, name, date and time are set, then index 4 throws and user
            ''' and extra information stay "". A seventh field, the session ID, is optional.
            ''' </summary>
            Public Sub New(p_LogString As String)
                MyBase.New()

                Dim p_Strings() As String
                Dim t_Error As Exception

                p_Strings = p_LogString.Split(ChrW(1))

                Try
                    ' If the first field is not numeric, CInt throws here and every field keeps
                    ' its default.
                    m_LogType = CInt(p_Strings(0))
                    m_ComputerName = p_Strings(1)
                    m_DateStamp = p_Strings(2)
                    m_TimeStamp = p_Strings(3)
                    m_Username = p_Strings(4)
                    m_ExtraInformation = p_Strings(5)
                    If p_Strings.Length > 6 Then
                        m_SessionID = p_Strings(6)
                    Else
                        m_SessionID = ""
                    End If
                Catch ex As Exception
                    t_Error = ex
                End Try

            End Sub

            ''' <summary>
            ''' Stamps the record with the current local date and time. The only exception is
            ''' OnlineHeartbeatStart with a date given: then the time is fixed to 23:59:59, and a
            ''' numeric ExtraInformation is raised by the seconds from now until that moment.
            ''' Example: created 60 s before 23:59:59 on that date with "100", it stores "160". A
            ''' past date gives a negative difference, which lowers the value.
            ''' </summary>
            Public Sub New(ByVal p_LogType As ComputerLogTypeV2, ByVal p_ComputerName As String, ByVal p_Username As String, ByVal p_ExtraInformation As String, ByVal p_SessionID As String, Optional p_DateIfDifferentToNow As String = "")
                MyBase.New()

                Dim t_DateDiffs As Long
                Dim t_TimeElapased As DateTime
                Dim t_Error As Exception

                m_LogType = p_LogType
                m_ComputerName = p_ComputerName

                If m_LogType <> ComputerLogTypeV2.OnlineHeartbeatStart Then
                    m_DateStamp = Now.ToString("yyyy-MM-dd")
                    ' In custom .NET formats ":" stands for the culture's time separator, which
                    ' can be ".". This replacement keeps stored times colon-separated.
                    m_TimeStamp = Now.ToString("HH:mm:ss").Replace(".", ":")
                Else
                    If p_DateIfDifferentToNow.Length = 0 Then
                        m_DateStamp = Now.ToString("yyyy-MM-dd")
                        m_TimeStamp = Now.ToString("HH:mm:ss").Replace(".", ":")
                    Else
                        m_DateStamp = p_DateIfDifferentToNow
                        m_TimeStamp = "23:59:59"

                        Try
                            t_TimeElapased = CDate(m_DateStamp & " " & m_TimeStamp)
                            t_DateDiffs = DateDiff(DateInterval.Second, DateAndTime.Now, t_TimeElapased)

                            If IsNumeric(p_ExtraInformation) = True Then
                                p_ExtraInformation = CLng(p_ExtraInformation) + t_DateDiffs
                            End If


                        Catch ex As Exception
                            ' If the date cannot be parsed, the exception is swallowed and
                            ' ExtraInformation is stored unchanged.
                            t_Error = ex
                        End Try
                    End If

                End If

                m_Username = p_Username
                m_SessionID = p_SessionID

                m_ExtraInformation = p_ExtraInformation
            End Sub

        End Class

    End Class

#End Region

    ''' <summary>
    ''' Members are numbered implicitly from 0 upward, from NotSet to OnlineHeartbeatEnd = 10.
    ''' GetLogAsString stores these numbers, so reordering or inserting members changes what
    ''' existing log lines mean when they are read back.
    ''' </summary>
    Public Enum ComputerLogTypeV2
        NotSet '= 0
        Startup '= 1
        Shutdown '= 2
        Logon '= 3
        Logoff '= 4
        UserWentIdle '= 5
        UserWentActive '= 6
        StandbyEnter
        StandbyLeave
        OnlineHeartbeatStart
        OnlineHeartbeatEnd
    End Enum

    ''' <summary>
    ''' The handler gets the progress text. Because p_CancelReport is ByRef, a value the handler
    ''' sets is seen by the caller.
    ''' </summary>
    Public Delegate Sub ReportProgressCallbackEventHandler(p_StateText As String, ByRef p_CancelReport As Boolean)

End Class
