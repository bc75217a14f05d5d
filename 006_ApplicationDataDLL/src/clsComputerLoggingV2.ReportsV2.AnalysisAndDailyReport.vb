Option Compare Text
Imports ApplicationDataDLL.clsComputerLoggingV2
Imports System.IO.Compression
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.Threading

Partial Public Class clsComputerLoggingV2


    Partial Public Class clsReportsV2

        Private m_ComputerEntries As New List(Of clsComputerLogsV2)
        Private m_DailyReports As List(Of clsDailyReport) = New List(Of clsDailyReport)
        Public UseDayRateOnly As Boolean = True

        Public DayRateCostInPoundPerKW As Double = 0
        Public NightRateCostInPoundPerKW As Double = 0
        Public TypicalPcPowerWhenOnInWatts As Double = 0
        Public TypicalPcStandbyPowerInWatts As Double = 0
        Public DayRateBegin As String = "00:00:00"
        Public NighRateBegin As String = "00:00:00"

        ''' <summary>
        ''' Adds an empty daily report only when no report has this date yet. Under Option Compare
        ''' Text the = comparison ignores case, which matches the String.Compare(…, True) used when
        ''' filing entries.
        ''' </summary>
        Private Sub AddDateToReports(ByVal p_Date As String)

            '' check to see if it exists 
            For loop1 As Integer = 0 To m_DailyReports.Count - 1
                If m_DailyReports(loop1).DateOfReport = p_Date Then
                    '' exit the report has already been added 
                    Exit Sub
                End If
            Next

            '' add the extra daily report 
            Dim TempDailyReport As New clsDailyReport
            TempDailyReport.DateOfReport = p_Date
            m_DailyReports.Add(TempDailyReport)
            TempDailyReport = Nothing
        End Sub

        ''' <summary>
        ''' Decompresses the data, splits it into per-computer log entries, merges them into one
        ''' report per date and per computer, then runs the analysis on every computer report. Only
        ''' m_ComputerEntries is cleared. m_DailyReports keeps the days from earlier calls, and a
        ''' computer already on a stored day has the new logs appended to its existing timeline.
        ''' </summary>
        Public Sub AnalyseReportData(ByRef p_Data As String)

            '' split the data into an array of data entries 
            If p_Data.Length = 0 Then Return

            m_ComputerEntries.Clear()

            Dim RequiresDoEventsProcessed As Boolean = False
            ' Whenever ReportProgress hands back True in this flag, the method stops at that
            ' point. Entries and reports built so far are kept, and analysis is skipped for the
            ' rest.
            ReportProgress("Decompressing data", RequiresDoEventsProcessed)
            If RequiresDoEventsProcessed = True Then Exit Sub

            '' Decompress the string back to utf8 to get the '0x02' character
            '' we use to deliniate entries, which compress() removes as 
            '' the MS system library function doesn't handle nulls or 30's
            Dim UncompressedData As String = DecompressStringToUTF8String(p_Data)

            '' get a list of the computer entries 
            Dim TempData As String

            Dim TempDictComputerEntries As New Dictionary(Of String, Integer)
            Dim TotalSplitItems As Integer

            Dim TempInt As Integer
            Dim Position As Integer = -1
            Dim DoneProcessing As Boolean = False
            Dim CurrentItem As Integer = 0
            Dim ItemsSinceDisplayUpdate As Integer
            ItemsSinceDisplayUpdate = 0


            TempInt = 0

            ''Split the Data up into an array on Hex 0x02 it means start of text.. 
            ReportProgress("Parsing entries", RequiresDoEventsProcessed)
            If RequiresDoEventsProcessed = True Then Exit Sub
            TempData = ""
            Position = -1
            TotalSplitItems = -1
            Do
                TotalSplitItems += 1
                ' Position starts at -1 and the check sits at the bottom of the loop, so at least
                ' one item is always read. The loop ends when the helper leaves Position at -1
                ' after a call.
                TempData = GetNextSplitItem(UncompressedData, Chr(2), Position)
                ' An empty item, such as two separators in a row, is skipped without creating a
                ' computer entry.
                If TempData.Length <> 0 Then
                    CurrentItem += 1
                    ItemsSinceDisplayUpdate += 1
                    Dim TempComputerLog As clsComputerLogsV2
                    Dim Data As String() = Nothing

                    ' Progress is reported after every 41 non-empty entries, because the counter
                    ' must exceed 40 and then restarts from 0.
                    If ItemsSinceDisplayUpdate > 40 Then
                        '' there is a lot of data to be collected so update our in progress bar 
                        '' this allows the thread to keep responding to its GUI environment 
                        '' whilst appearing to be doing something 
                        ReportProgress("Parsed entry " & CurrentItem, RequiresDoEventsProcessed)
                        If RequiresDoEventsProcessed = True Then Exit Sub
                        ItemsSinceDisplayUpdate = 0
                    End If

                    If TempData.Length <> 0 Then

                        '' split up into the individual packets 
                        Data = Split(TempData, vbNewLine)

                        TempComputerLog = New clsComputerLogsV2("")
                        For Each Line As String In Data
                            If Line.Length <> 0 Then
                                TempComputerLog.AddLog(Line)
                                ' Once the entry has a name, later lines never replace it. The
                                ' name comes from the first log that carries one, and the date stamp
                                ' from the first log, so the whole entry is filed under that log's date.
                                If TempComputerLog.ComputerName.Length = 0 Then
                                    '' in rare casses the computer name isn't reported until login 
                                    TempComputerLog.ComputerName = TempComputerLog.ComputerLogs(TempComputerLog.ComputerLogs.Count - 1).ComputerName
                                    TempComputerLog.DateStamp = TempComputerLog.ComputerLogs(0).DateStamp
                                End If

                                '' count the number of computers 
                                If TempDictComputerEntries.ContainsKey(TempComputerLog.ComputerName) = True Then
                                    TempDictComputerEntries(TempComputerLog.ComputerName) += 1
                                Else
                                    TempDictComputerEntries.Add(TempComputerLog.ComputerName, 1)
                                End If
                            End If
                        Next

                        '' add the computer log to our list 
                        m_ComputerEntries.Add(TempComputerLog)
                        TempComputerLog = Nothing
                    End If

                End If


            Loop Until Position = -1

            '' add specific logs to daily reports 
            ReportProgress("Parsed entry " & CurrentItem, RequiresDoEventsProcessed)
            If RequiresDoEventsProcessed = True Then Exit Sub
            TotalSplitItems = 0

            '' add computers to our parent daily report 
            Dim FoundComputerInReports As Boolean = False
            Dim FoundDateInReports As Boolean = False

            '' old bug if this started as 1 then the UI thought the first part of the process was done before completion
            CurrentItem = 0
            Try

                ' Each entry is filed under its DateStamp and ComputerName, so several entries for
                ' one computer on one day end up in a single computer report.
                For loop1 As Integer = 0 To m_ComputerEntries.Count - 1

                    CurrentItem += 1
                    FoundComputerInReports = False
                    FoundDateInReports = False
                    TotalSplitItems += 1

                    '' check if we should update the display variable 
                    If TotalSplitItems > 40 Then
                        '' there is a lot of data to be collected so update our in progress bar 
                        '' this allows the thread to keep responding to its GUI environment 
                        '' whilst appearing to be doing something 
                        ReportProgress("Adding logs to daily reports. Completed " & CurrentItem & " of " & m_ComputerEntries.Count, RequiresDoEventsProcessed)
                        If RequiresDoEventsProcessed = True Then Exit Sub
                        TotalSplitItems = 0
                    End If


                    '' first check if the date stamp exists 
                    For loop2 As Integer = 0 To m_DailyReports.Count - 1

                        ' Dates are matched as text, ignoring case. Two spellings of the same day,
                        ' such as different separators or a missing leading zero, produce two
                        ' separate daily reports.
                        If String.Compare(m_ComputerEntries(loop1).DateStamp, m_DailyReports(loop2).DateOfReport, True) = 0 Then
                            '' found the correct date stamp 
                            '' check if the computer name already exists 
                            For loop3 As Integer = 0 To m_DailyReports(loop2).ComputerReports.Count - 1
                                ' Computer names are matched ignoring case, so names that differ
                                ' only in case merge into one report for the day.
                                If String.Compare(m_DailyReports(loop2).ComputerReports(loop3).ComputerName, m_ComputerEntries(loop1).ComputerName, True) = 0 Then
                                    '' found computer report 

                                    m_DailyReports(loop2).ComputerReports(loop3).TimeLineOfEvents.AddRange(m_ComputerEntries(loop1).ComputerLogs)


                                    FoundComputerInReports = True
                                    Exit For

                                End If
                            Next

                            '' add the computer report to our daily report if it doens't exist 
                            If FoundComputerInReports = False Then

                                ' The report keeps a reference to this object, and reads the
                                ' tariffs, wattages and rate start times from it when the saving
                                ' is calculated.
                                Dim TempComputerReport As New clsDailyReport.clsComputerReport(Me)
                                TempComputerReport.DateOfReport = m_ComputerEntries(loop1).DateStamp
                                TempComputerReport.ComputerName = m_ComputerEntries(loop1).ComputerName

                                TempComputerReport.TimeLineOfEvents.AddRange(m_ComputerEntries(loop1).ComputerLogs)


                                m_DailyReports(loop2).ComputerReports.Add(TempComputerReport)
                                TempComputerReport = Nothing
                            End If


                            '' no need to add a new date stamp as it exists 
                            FoundDateInReports = True
                            Exit For
                        End If

                    Next



                    '' add the new date stamp to our daily reports 
                    If FoundDateInReports = False Then
                        Dim TempDailyReports As New clsDailyReport
                        TempDailyReports.DateOfReport = m_ComputerEntries(loop1).DateStamp

                        Dim TempComputerReport As New clsDailyReport.clsComputerReport(Me)
                        TempComputerReport.DateOfReport = m_ComputerEntries(loop1).DateStamp
                        TempComputerReport.ComputerName = m_ComputerEntries(loop1).ComputerName
                        TempComputerReport.TimeLineOfEvents.AddRange(m_ComputerEntries(loop1).ComputerLogs)

                        TempDailyReports.ComputerReports.Add(TempComputerReport)

                        TempComputerReport = Nothing

                        '' add it to daily reports 
                        m_DailyReports.Add(TempDailyReports)

                        TempDailyReports = Nothing
                    End If

                Next

                '' fix for old bug as display info was not being reset to zero 
                ReportProgress("Adding logs to daily reports. Completed " & CurrentItem & " of " & m_ComputerEntries.Count, RequiresDoEventsProcessed)
                If RequiresDoEventsProcessed = True Then Exit Sub

                ' This runs over every stored day, including days kept from earlier calls, so
                ' those days are analysed again with their merged timelines.
                For loop1 As Integer = 0 To m_DailyReports.Count - 1
                    ReportProgress("Performing analysis for  " & m_DailyReports(loop1).DateOfReport & " (Day " & loop1 + 1 & " of " & m_DailyReports.Count & ")", RequiresDoEventsProcessed)
                    If RequiresDoEventsProcessed = True Then Exit Sub
                    For loop2 As Integer = 0 To m_DailyReports(loop1).ComputerReports.Count - 1
                        ' A failure in one computer's analysis is logged, and the loop moves on to
                        ' the next computer. That report keeps whatever values were set before the
                        ' exception.
                        Try
                            m_DailyReports(loop1).ComputerReports(loop2).PerformAnalysis()
                        Catch ex As Exception
                            clsUtils.LogToFile("error performing analysis dailyreport=" & loop1 & " compreport=" & loop2 & " error=" & ex.ToString, "C:\TaltetraCriticalErrors.txt")
                        End Try
                    Next loop2
                Next
                ReportProgress("Analysis Complete", RequiresDoEventsProcessed)
            Catch ex As Exception
                clsUtils.LogToFile("error performing analysis error=" & ex.ToString, "C:\TaltetraCriticalErrors.txt")
            End Try

        End Sub

        ''' <summary>
        ''' Turns a base64 string of gzip-compressed bytes back into UTF-8 text. Empty input returns
        ''' an empty string at once. Any failure (bad base64, a bad gzip header or a read error)
        ''' returns the input unchanged, so plain uncompressed text passes through to the parser as
        ''' if it had been decompressed.
        ''' </summary>
        Public Shared Function DecompressStringToUTF8String(ByRef pBase64String As String) As String
            If pBase64String = "" Then Return ""
            '' make the system sleep whilst we do a garbage collection 
            '' rather than responding to the GUI allowing the user to 
            '' cause memory leaks by saying quit in the middle of
            '' decompressing something big

            Dim mStream As MemoryStream = Nothing
            Dim gZipStream As GZipStream = Nothing
            Try
                ' Every call blocks the calling thread for about two seconds, even for tiny input,
                ' so calling this in a loop adds two seconds per call.
                GC.Collect()
                Thread.Sleep(2000) '' give the system a chance to quit after garbage collection 
                ' Non-base64 text throws FormatException here, which the Catch below turns into
                ' returning the input as-is.
                Dim Data() As Byte = Convert.FromBase64String(pBase64String)
                mStream = New MemoryStream(Data)
                gZipStream = New GZipStream(mStream, CompressionMode.Decompress)
                Dim sReader As New StreamReader(gZipStream, System.Text.Encoding.UTF8)
                Dim sData As String
                sData = sReader.ReadToEnd
                sReader.Close()
                sReader.Dispose()
                gZipStream.Close()
                mStream.Close()
                gZipStream.Dispose()
                mStream.Dispose()
                Return sData
            Catch ex As Exception
                ' A caller cannot tell from the return value whether decompression failed, because
                ' the raw input comes back in its place.
                Return pBase64String
            Finally
                ' The Finally block runs after either Return, so the streams are closed a second
                ' time here. The inner Try swallows any error from that second close, so the value
                ' already chosen for return stands.
                Try
                    If mStream Is Nothing = False Then
                        mStream.Close()
                        mStream.Dispose()
                    End If
                    If gZipStream Is Nothing = False Then
                        gZipStream.Close()
                        gZipStream.Dispose()
                    End If

                Catch ex As Exception

                End Try

            End Try

        End Function

        Public Sub New(ByRef p_RefToParent As clsComputerLoggingV2)
            m_RefToParentObject = p_RefToParent
        End Sub

    End Class

    Partial Public Class clsReportsV2
        Partial Public Class clsDailyReport


            Private m_ComputerReports As New List(Of clsComputerReport)
            Private m_DateOfReport As String = ""

            Public Property DateOfReport() As String
                Get
                    Return m_DateOfReport
                End Get
                Set(ByVal Value As String)
                    m_DateOfReport = Value
                End Set
            End Property

            Public Property ComputerReports() As List(Of clsComputerReport)
                Get
                    Return m_ComputerReports
                End Get
                Set(ByVal Value As List(Of clsComputerReport))
                    m_ComputerReports = Value
                End Set
            End Property

            ''' <summary>
            ''' Adds up each computer's saving for this day, using the same idle limit for every
            ''' computer.
            ''' </summary>
            Public Function CalculateIdleTimeCostSaving(ByVal p_IdleTimeBeforeShuttingDownPCinSeconds As Integer) As Double
                '' pre-v4
                Dim TotalSavingInPounds As Double = 0

                '' post v4 code  
                For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                    TotalSavingInPounds += m_ComputerReports(loop1).CalculateIdleTimeCostSaving(p_IdleTimeBeforeShuttingDownPCinSeconds)
                Next
                Return TotalSavingInPounds
            End Function


            ''' <summary>
            ''' This is a plain average over computers, so each computer counts once however many
            ''' idle events it had. With no computer reports the division is 0 / 0, which gives NaN
            ''' rather than an exception.
            ''' </summary>
            Public ReadOnly Property AverageNumberOfIdleEvents() As Double
                Get
                    Dim TotalIdleTimes As Double = 0

                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTimes += m_ComputerReports(loop1).ComputerIdles.Count
                    Next
                    TotalIdleTimes /= m_ComputerReports.Count
                    Return TotalIdleTimes
                End Get
            End Property

            ''' <summary>
            ''' With no computer reports this returns NaN, because the Double division is 0 / 0.
            ''' </summary>
            Public ReadOnly Property AverageComputerIdleTimeCostAtDayRate() As Double
                Get
                    Dim TotalIdleTimes As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTimes += m_ComputerReports(loop1).CostOfIdleTimeDayRate
                    Next

                    TotalIdleTimes /= m_ComputerReports.Count
                    Return TotalIdleTimes
                End Get
            End Property
            Public ReadOnly Property AverageComputerIdleTimeCostAtNightRate() As Double
                Get
                    Dim TotalIdleTimes As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTimes += m_ComputerReports(loop1).CostOfIdleTimeNightRate
                    Next

                    TotalIdleTimes /= m_ComputerReports.Count
                    Return TotalIdleTimes
                End Get
            End Property

            ''' <summary>
            ''' Averages each computer's idle time at day rate. An empty day gives NaN.
            ''' </summary>
            Public ReadOnly Property AverageComputerIdleTimeAtDayRate() As Double
                Get
                    '' computes the average user idle time based on the number of users default 1 day 
                    Dim TotalIdleTimes As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTimes += m_ComputerReports(loop1).TotalComputerIdleTimeDayRate
                    Next

                    TotalIdleTimes /= m_ComputerReports.Count
                    Return TotalIdleTimes
                End Get
            End Property
            Public ReadOnly Property AverageComputerIdleTimeAtNightRate() As Double
                Get
                    '' computes the average user idle time based on the number of users default 1 day 
                    Dim TotalIdleTimes As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTimes += m_ComputerReports(loop1).TotalComputerIdleTimeNightRate
                    Next

                    TotalIdleTimes /= m_ComputerReports.Count
                    Return TotalIdleTimes
                End Get
            End Property

            ''' <summary>
            ''' Each computer name appears at most once per day, because entries with the same name,
            ''' ignoring case, are merged into one report.
            ''' </summary>
            Public ReadOnly Property TotalComputersUsed() As Long
                '' Returns the total number of computers used in the day. 
                Get
                    Return m_ComputerReports.Count
                End Get
            End Property

            Public ReadOnly Property TotalLogons() As Long
                '' Returns the total number of user logins on all computers during the day 
                Get
                    Dim TotalUsers As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalUsers += m_ComputerReports(loop1).UserLogonsCount
                    Next
                    Return TotalUsers
                End Get
            End Property

            Public ReadOnly Property TotalUsersLoggedOnTime() As Long
                '' Returns the amount of time users were logged on for 
                Get
                    Dim TotalUsers As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalUsers += m_ComputerReports(loop1).TotalUsersLoggedOnTime
                    Next
                    Return TotalUsers
                End Get
            End Property

            Public ReadOnly Property ComputerLoggedOnTime() As Long
                '' Returns the total number of computers logged on time 
                '' doesn't include standby. 
                Get
                    Dim TotalComputerLoginTime As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalComputerLoginTime += m_ComputerReports(loop1).ComputerLoggedOnTime
                    Next loop1
                    Return TotalComputerLoginTime
                End Get
            End Property

            ''' <summary>
            ''' This is an average of per-computer averages, not weighted by logon count. For
            ''' example, computers averaging 600 and 1800 seconds give 1200, even if one of them had
            ''' ten logons and the other had one.
            ''' </summary>
            Public ReadOnly Property AverageUserLoggedOnTime() As Double
                '' Returns the total number of computers logged on time 
                '' doesn't include standby. 
                Get
                    Dim TotalComputerLoginTime As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalComputerLoginTime += m_ComputerReports(loop1).AverageUserLoggedOnTime
                    Next loop1
                    TotalComputerLoginTime /= m_ComputerReports.Count
                    Return TotalComputerLoginTime

                End Get
            End Property

            ''' <summary>
            ''' These totals add up the Long values that each computer report already holds. They
            ''' stay at 0 until PerformAnalysis has run for that report.
            ''' </summary>
            Public ReadOnly Property TotalTimeTurnedOnDayRate() As Long
                '' returns the total time computers were turned on during the day 
                Get
                    Dim TotalTimeOn As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalTimeOn += m_ComputerReports(loop1).TotalTimeTurnedOnDayRate
                    Next loop1
                    Return TotalTimeOn
                End Get
            End Property
            Public ReadOnly Property TotalTimeTurnedOnNightRate() As Long
                '' returns the total time computers were turned on during the day 
                Get
                    Dim TotalTimeOn As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalTimeOn += m_ComputerReports(loop1).TotalTimeTurnedOnNightRate
                    Next loop1
                    Return TotalTimeOn
                End Get
            End Property

            Public ReadOnly Property UserIdleTime() As Long
                '' returns the total time PCS have been left idle for by the user
                Get
                    Dim TotalIdleTime As Long = 0

                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTime += m_ComputerReports(loop1).UserIdleTime
                    Next loop1

                    Return TotalIdleTime
                End Get

            End Property

            ''' <summary>
            ''' This is also an unweighted average of per-computer averages. An empty day gives NaN.
            ''' </summary>
            Public ReadOnly Property AverageUserIdleTime() As Double
                '' computes the average user idle time based on the number of users default 1 day 
                Get
                    Dim TotalIdleTime As Double = 0

                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalIdleTime += m_ComputerReports(loop1).AverageUserIdleTime
                    Next loop1

                    TotalIdleTime /= m_ComputerReports.Count
                    Return TotalIdleTime
                End Get
            End Property

            Public ReadOnly Property TotalStandbyTimeDayRate() As Long
                '' returns the total time computers spent in standy 
                Get
                    Dim TotalStandby As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalStandby += m_ComputerReports(loop1).TotalStandbyTimeDayRate
                    Next loop1
                    Return TotalStandby
                End Get
            End Property
            Public ReadOnly Property TotalStandbyTimeNightRate() As Long
                '' returns the total time computers spent in standy 
                Get
                    Dim TotalStandby As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalStandby += m_ComputerReports(loop1).TotalStandbyTimeNightRate
                    Next loop1
                    Return TotalStandby
                End Get
            End Property

            Public ReadOnly Property TotalComputerIdleTimeDayRate() As Long
                Get
                    Dim TotalComputerIdleTime As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalComputerIdleTime += m_ComputerReports(loop1).TotalComputerIdleTimeDayRate
                    Next loop1
                    Return TotalComputerIdleTime

                End Get
            End Property
            Public ReadOnly Property TotalComputerIdleTimeNightRate() As Long
                Get
                    Dim TotalComputerIdleTime As Long = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalComputerIdleTime += m_ComputerReports(loop1).TotalComputerIdleTimeNightRate
                    Next loop1
                    Return TotalComputerIdleTime

                End Get
            End Property

            ''' <summary>
            ''' Adds up the costs already stored on each computer report. A report whose analysis
            ''' failed adds whatever cost it held when the failure happened.
            ''' </summary>
            Public ReadOnly Property CostOfStandbyDayRate() As Double
                '' returns the cost of time spent in standby 
                Get
                    '' POST V4 CODE 
                    Dim TotalMoneyLoss As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalMoneyLoss += m_ComputerReports(loop1).CostOfStandbyDayRate
                    Next loop1
                    Return TotalMoneyLoss
                End Get
            End Property
            Public ReadOnly Property CostOfStandbyNightRate() As Double
                '' returns the cost of time spent in standby 
                Get
                    '' POST V4 CODE 
                    Dim TotalMoneyLoss As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalMoneyLoss += m_ComputerReports(loop1).CostOfStandbyNightRate
                    Next loop1
                    Return TotalMoneyLoss
                End Get
            End Property

            Public ReadOnly Property CostOfBeingOnDayRate() As Double
                Get
                    '' POST V4 CODE 
                    Dim TotalMoneyLoss As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalMoneyLoss += m_ComputerReports(loop1).CostOfBeingOnDayRate
                    Next loop1
                    Return TotalMoneyLoss
                End Get
            End Property
            Public ReadOnly Property CostOfBeingOnNightRate() As Double
                Get
                    '' POST V4 CODE 
                    Dim TotalMoneyLoss As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalMoneyLoss += m_ComputerReports(loop1).CostOfBeingOnNightRate
                    Next loop1
                    Return TotalMoneyLoss
                End Get
            End Property

            Public ReadOnly Property CostOfIdleTimeDayRate() As Double
                Get
                    '' POST V4 CODE 
                    Dim TotalMoneyLoss As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalMoneyLoss += m_ComputerReports(loop1).CostOfIdleTimeDayRate
                    Next loop1
                    Return TotalMoneyLoss
                End Get
            End Property
            Public ReadOnly Property CostOfIdleTimeNightRate() As Double
                Get
                    '' POST V4 CODE 
                    Dim TotalMoneyLoss As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalMoneyLoss += m_ComputerReports(loop1).CostOfIdleTimeNightRate
                    Next loop1
                    Return TotalMoneyLoss
                End Get
            End Property

            Public ReadOnly Property TotalPowerUsedBeingOnDayRate() As Double
                '' returns the total power used when computers are in use for this day 
                Get
                    Dim TotalPowerUsedonDayRate As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalPowerUsedonDayRate += m_ComputerReports(loop1).TotalPowerUsedBeingOnDayRate
                    Next loop1
                    Return TotalPowerUsedonDayRate
                End Get
            End Property
            Public ReadOnly Property TotalPowerUsedBeingOnNightRate() As Double
                '' returns the total power used when computers are in use for this day 
                Get
                    Dim TotalPowerUsedonNightRate As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalPowerUsedonNightRate += m_ComputerReports(loop1).TotalPowerUsedBeingOnNightRate
                    Next loop1
                    Return TotalPowerUsedonNightRate
                End Get
            End Property

            Public ReadOnly Property TotalPowerUsedInStandbyDayRate() As Double
                '' returns the total power used when computers are in standby this day 
                Get
                    Dim TotalPowerStandbyDayRate As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalPowerStandbyDayRate += m_ComputerReports(loop1).TotalPowerUsedInStandbyDayRate
                    Next loop1
                    Return TotalPowerStandbyDayRate
                End Get
            End Property
            Public ReadOnly Property TotalPowerUsedInStandbyNightRate() As Double
                '' returns the total power used when computers are in standby this day 
                Get
                    Dim TotalPowerStandbyNightRate As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalPowerStandbyNightRate += m_ComputerReports(loop1).TotalPowerUsedInStandbyNightRate
                    Next loop1
                    Return TotalPowerStandbyNightRate
                End Get
            End Property

            Public ReadOnly Property TotalPowerUsedWhenIdleOnDayRate() As Double
                '' returns the power used by computers when idle 
                Get
                    Dim TotalPowerUsedIdleDayRate As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalPowerUsedIdleDayRate += m_ComputerReports(loop1).TotalPowerUsedWhenIdleOnDayRate
                    Next loop1
                    Return TotalPowerUsedIdleDayRate
                End Get
            End Property
            Public ReadOnly Property TotalPowerUsedWhenIdleNightRate() As Double
                '' returns the power used by computers when idle 
                Get
                    Dim TotalPowerUsedIdleNightRate As Double = 0
                    For loop1 As Integer = 0 To m_ComputerReports.Count - 1
                        TotalPowerUsedIdleNightRate += m_ComputerReports(loop1).TotalPowerUsedWhenIdleNightRate
                    Next loop1
                    Return TotalPowerUsedIdleNightRate
                End Get
            End Property

            Partial Public Class clsComputerReport


                Private m_RefToParent As clsReportsV2

                '' working section 

                '' working vars
                '' time spent idle whilst the user is logged on = UserIdleTime
                '' time spent idle whilst the pc is on and no user is logged in = PcIdleTime
                '' time in standby 

                ''' <summary>
                ''' Estimates the money saved on this computer for the day if every idle period were
                ''' cut short at the given number of seconds. It reads CostOfIdleTimeDayRate and
                ''' CostOfIdleTimeNightRate, which this function never sets, so it is meant to be
                ''' called after PerformAnalysis. Until then both are 0, and the result is zero or
                ''' negative.
                ''' </summary>
                Public Function CalculateIdleTimeCostSaving(ByVal p_IdleTimeBeforeShuttingDownPCinSeconds As Integer) As Double

                    Dim TotalMoneySavingRowDayRate As Double = 0
                    Dim TotalMoneySavingRowNightRate As Double = 0
                    Dim IdleTimesCopy As List(Of clsEventTime)
                    Dim DayRateSecondsSaved As Long = 0
                    Dim NightRateSecondsSaved As Long = 0
                    ' CDate parses the date text and the rate start time with the current culture.
                    ' A date or time it cannot read throws InvalidCastException before any idle
                    ' time is counted.
                    Dim StartOfNightRateTime As DateTime = CDate(DateOfReport & " " & m_RefToParent.NighRateBegin)
                    Dim StartOfDayRateTime As DateTime = CDate(DateOfReport & " " & m_RefToParent.DayRateBegin)

                    '' the goal is to work out the length of idle time > p_IdleTimeBeforeShuttingDownPCinSeconds
                    '' and then calculate the total number of seconds this would save and work it out in pounds assuming a certain rate of usage
                    TotalMoneySavingRowDayRate = 0
                    TotalMoneySavingRowNightRate = 0
                    IdleTimesCopy = New List(Of clsEventTime)

                    '' work on a copy of the computer idle times 
                    '' we need to change the start date and idle date of the copy 
                    For loop1 As Integer = 0 To ComputerIdles.Count - 1
                        ' A clone is used so that trimming the idle period never changes the
                        ' stored ComputerIdles.
                        Dim TempEventTime As clsEventTime = ComputerIdles(loop1).Clone

                        '' check if we exceeded the time 
                        If TempEventTime.TotalTime > p_IdleTimeBeforeShuttingDownPCinSeconds Then
                            '' yes we exceeded the time .. we need to adjust the entry
                            TempEventTime.DateTimeStampEnd = CDate(TempEventTime.DateTimeStampBegin).AddSeconds(p_IdleTimeBeforeShuttingDownPCinSeconds).ToString("yyyy-MM-dd HH:mm:ss")
                            TempEventTime.TotalTime = p_IdleTimeBeforeShuttingDownPCinSeconds
                        End If

                        '' we are working with a copy so we need to start adding the event to our idle times 
                        IdleTimesCopy.Add(TempEventTime)
                        TempEventTime = Nothing
                    Next loop1


                    '' work out the time spent in day rate and night rate 
                    For loop1 As Integer = 0 To IdleTimesCopy.Count - 1
                        ' The day-rate and night-rate second counters are passed in and added to
                        ' across all idle periods.
                        WorkOutTimeAtDayRateAndNightRate(StartOfNightRateTime, StartOfDayRateTime, IdleTimesCopy(loop1), DayRateSecondsSaved, NightRateSecondsSaved)
                    Next loop1

                    '' convert the daytime spent idle into money 
                    TotalMoneySavingRowDayRate = ConvertTimeToMoney(m_RefToParent.TypicalPcPowerWhenOnInWatts, m_RefToParent.DayRateCostInPoundPerKW, DayRateSecondsSaved)

                    '' convert the night time spent idle into money 
                    TotalMoneySavingRowNightRate = ConvertTimeToMoney(m_RefToParent.TypicalPcPowerWhenOnInWatts, m_RefToParent.NightRateCostInPoundPerKW, NightRateSecondsSaved)

                    '' the saving becomes the cost at the moment minus the new saving 
                    '' so take these away from the cost of being on and you get your saving 
                    Return ((CostOfIdleTimeDayRate + CostOfIdleTimeNightRate) - (TotalMoneySavingRowDayRate + TotalMoneySavingRowNightRate))

                End Function

                ''' <summary>
                ''' The timeline is sorted first because logs from several entries for the same
                ''' computer are appended one batch after another. The variables are then
                ''' recalculated before the costings.
                ''' </summary>
                Public Sub PerformAnalysis()

                    '' get the events into sorted order from start time to end time 
                    clsComputerLogsV2.SortEventsByStartTime(TimeLineOfEvents)

                    newCalculateAllVariables()
                    Me.CalculateCostings()
                End Sub


            End Class

        End Class
    End Class

End Class
