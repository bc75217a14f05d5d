' Rolls per-day report figures up into report-wide totals and averages. Each aggregate property
' walks m_DailyReports once: totals add up one per-day value, and averages add up each day's own
' average and divide by the number of days, so they are a mean of daily means. RecalculateCostings
' reaches down through every day into each computer report and has each of them recalculate its
' costings. Progress text goes to the parent object only when one is set. GetNextSplitItem reads a
' delimited string one field at a time, with the caller keeping the position between calls.
Option Compare Text
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.Management
Imports System.Security.Principal

Partial Public Class clsComputerLoggingV2

    Partial Public Class clsReportsV2
        ''' <summary>
        ''' Used only by ReportProgress. While it is Nothing, progress messages and cancel requests
        ''' are dropped.
        ''' </summary>
        Private m_RefToParentObject As clsComputerLoggingV2


        ''' <summary>
        ''' Nothing is summed here. Each computer report keeps its own recalculated figures, and the
        ''' properties below read only the daily reports.
        ''' </summary>
        Public Sub RecalculateCostings()
            For loopDailyReportIndex As Integer = 0 To m_DailyReports.Count - 1
                For loopComputerReportIndex As Integer = 0 To m_DailyReports(loopDailyReportIndex).ComputerReports.Count - 1
                    m_DailyReports(loopDailyReportIndex).ComputerReports(loopComputerReportIndex).CalculateCostings()
                Next
            Next
        End Sub

#Region "Aggregated Report Totals"

        ''' <summary>
        ''' This is a mean of the per-day averages and is not weighted by how many computers each
        ''' day had. For example, a day averaging 2 idle events and another averaging 4 give 3, even
        ''' if the first day covered ten computers and the second only one.
        ''' </summary>
        Public ReadOnly Property AverageNumberOfIdleEvents() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageNumberOfIdleEvents
                Next
                ' With no daily reports this is 0 / 0 in Double arithmetic. That gives NaN rather
                ' than throwing, and the same holds for every average property in this region.
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Averages each day's average day-rate idle cost over the number of days, in the same way
        ''' as AverageNumberOfIdleEvents.
        ''' </summary>
        Public ReadOnly Property AverageComputerIdleTimeCostAtDayRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageComputerIdleTimeCostAtDayRate
                Next
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Night-rate counterpart of the day-rate average above. The two are kept separate and are
        ''' not combined anywhere in this class.
        ''' </summary>
        Public ReadOnly Property AverageComputerIdleTimeCostAtNightRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageComputerIdleTimeCostAtNightRate
                Next
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property


        ''' <summary>
        ''' Averages each day's average day-rate idle time, with each day given equal weight.
        ''' </summary>
        Public ReadOnly Property AverageComputerIdleTimeAtDayRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageComputerIdleTimeAtDayRate
                Next
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Night-rate version of the idle time average, worked out in the same way.
        ''' </summary>
        Public ReadOnly Property AverageComputerIdleTimeAtNightRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageComputerIdleTimeAtNightRate
                Next
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Counts distinct computer names across all days, so a computer reported on several days
        ''' counts once. Names are compared ignoring case.
        ''' </summary>
        Public ReadOnly Property TotalComputersUsed As Long
            Get
                Dim l_FoundComputer As Boolean
                Dim l_ComputerNames As New List(Of String)
                l_FoundComputer = False

                For loopDailyReportIndex As Integer = 0 To m_DailyReports.Count - 1
                    For loopComputerReportIndex As Integer = 0 To m_DailyReports(loopDailyReportIndex).ComputerReports.Count - 1
                        ' Reset for each computer report so that a match found for the previous
                        ' name does not carry over.
                        l_FoundComputer = False

                        ' A linear scan of the names collected so far, which makes the whole count
                        ' quadratic in the number of computer reports. The loop keeps going after
                        ' a match, which changes nothing but the time taken.
                        For loopComputerNameIndex As Integer = 0 To l_ComputerNames.Count - 1
                            If String.Compare(l_ComputerNames(loopComputerNameIndex), _
                                            m_DailyReports(loopDailyReportIndex). _
                                            ComputerReports(loopComputerReportIndex).ComputerName, _
                                            True) = 0 Then
                                l_FoundComputer = True
                            End If
                        Next
                        ' The first spelling seen is the one kept. For example, day one with A and
                        ' B and day two with b and C gives A, B, C, so the count is 3.
                        If l_FoundComputer = False Then l_ComputerNames.Add(m_DailyReports(loopDailyReportIndex).ComputerReports(loopComputerReportIndex).ComputerName)
                    Next
                Next
                ' Assigning to the property name sets the value the getter returns, since no
                ' Return statement follows.
                TotalComputersUsed = l_ComputerNames.Count
                l_ComputerNames.Clear()
            End Get
        End Property

        ''' <summary>
        ''' A plain sum over days. A user who logs on on two days counts twice, unlike the
        ''' distinct-name count above.
        ''' </summary>
        Public ReadOnly Property TotalLogons As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalLogons
                Next
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Sums the per-day logged-on time. The units are those of the daily reports, because
        ''' nothing here converts them.
        ''' </summary>
        Public ReadOnly Property TotalUsersLoggedOnTime As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalUsersLoggedOnTime
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property ComputerLoggedOnTime As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).ComputerLoggedOnTime
                Next
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Unweighted mean of the daily average logged-on times, so a quiet day counts as much as a
        ''' busy one.
        ''' </summary>
        Public ReadOnly Property AverageUserLoggedOnTime As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageUserLoggedOnTime
                Next
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Day-rate and night-rate on-times are summed separately. No combined total is worked out
        ''' in this class.
        ''' </summary>
        Public ReadOnly Property TotalTimeTurnedOnDayRate As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalTimeTurnedOnDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalTimeTurnedOnNightRate As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalTimeTurnedOnNightRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property UserIdleTime As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).UserIdleTime
                Next
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' A mean of daily means like the other averages, so it can differ from UserIdleTime
        ''' divided by the number of logons.
        ''' </summary>
        Public ReadOnly Property AverageUserIdleTime As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).AverageUserIdleTime
                Next
                l_Total = l_Total / m_DailyReports.Count
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalStandbyTimeDayRate As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalStandbyTimeDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalStandbyTimeNightRate As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalStandbyTimeNightRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalComputerIdleTimeDayRate() As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalComputerIdleTimeDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalComputerIdleTimeNightRate() As Long
            Get
                Dim l_Total As Long = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalComputerIdleTimeNightRate
                Next
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' The cost totals add up Double values from each day as they are.
        ''' CalculateIdleTimeCostSaving is the only member here that takes an input.
        ''' </summary>
        Public ReadOnly Property CostOfStandbyDayRate As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).CostOfStandbyDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property CostOfBeingOnDayRate As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).CostOfBeingOnDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property CostOfIdleTimeDayRate As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).CostOfIdleTimeDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property CostOfStandbyNightRate As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).CostOfStandbyNightRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property CostOfBeingOnNightRate As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).CostOfBeingOnNightRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property CostOfIdleTimeNightRate As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).CostOfIdleTimeNightRate
                Next
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Power totals add up the per-day values for each rate and state without any conversion,
        ''' so they keep the daily reports' units.
        ''' </summary>
        Public ReadOnly Property TotalPowerUsedBeingOnDayRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalPowerUsedBeingOnDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalPowerUsedBeingOnNightRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalPowerUsedBeingOnNightRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalPowerUsedInStandbyDayRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalPowerUsedInStandbyDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalPowerUsedInStandbyNightRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalPowerUsedInStandbyNightRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalPowerUsedWhenIdleOnDayRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalPowerUsedWhenIdleOnDayRate
                Next
                Return l_Total
            End Get
        End Property

        Public ReadOnly Property TotalPowerUsedWhenIdleNightRate() As Double
            Get
                Dim l_Total As Double = 0
                For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                    l_Total += m_DailyReports(loopIndex).TotalPowerUsedWhenIdleNightRate
                Next
                Return l_Total
            End Get
        End Property

        ''' <summary>
        ''' Passes the same idle threshold, in seconds, to every day and adds up the savings each
        ''' day reports.
        ''' </summary>
        Public Function CalculateIdleTimeCostSaving(ByVal p_IdleTimeBeforeShuttingDownPCinSeconds As Integer) As Double
            Dim l_Total As Double = 0
            For loopIndex As Integer = 0 To m_DailyReports.Count - 1
                l_Total += m_DailyReports(loopIndex).CalculateIdleTimeCostSaving(p_IdleTimeBeforeShuttingDownPCinSeconds)
            Next
            Return l_Total
        End Function

        ''' <summary>
        ''' The getter and setter share the list reference rather than copying it. A list passed in
        ''' stays linked to the caller, and changes through either side, including ClearReportData,
        ''' are seen by both.
        ''' </summary>
        Public Property DailyReports() As List(Of clsDailyReport)
            Get
                Return m_DailyReports
            End Get
            Set(ByVal value As List(Of clsDailyReport))
                m_DailyReports = value
            End Set
        End Property


#End Region
        ''' <summary>
        ''' The cancel flag is passed ByRef so that the parent can set it and the caller sees the
        ''' change. With no parent the flag keeps whatever value the caller passed in.
        ''' </summary>
        Private Sub ReportProgress(ByVal p_StateText As String, ByRef p_CancelReport As Boolean)
            If m_RefToParentObject Is Nothing Then
            Else
                m_RefToParentObject.ReportProgress(p_StateText, p_CancelReport)
            End If
        End Sub

        ''' <summary>
        ''' p_BeginIndex holds the index of the separator before the wanted field, so start it at -1
        ''' to read the first field. After each call it points at the separator just used, or is -1
        ''' once the end of the string is reached. Because -1 means both "start" and "finished", a
        ''' caller that keeps calling after the last field starts again from the beginning.
        ''' </summary>
        Public Function GetNextSplitItem(ByRef p_Str As String, _
                               ByVal p_SplitChar As Char, _
                               ByRef p_BeginIndex As Integer) As String
            Dim l_NextTabLocation As Integer
            Dim l_Result As String = ""

            ' The search starts one past the previous separator so that the same separator is not
            ' found again.
            l_NextTabLocation = p_Str.IndexOf(p_SplitChar, p_BeginIndex + 1)
            ' With no more separators the rest of the string is the last field. For example, with
            ' "a<tab>bc" and begin -1 the first call returns "a" and sets begin to 1, and the
            ' second call returns "bc" and sets begin to -1.
            If l_NextTabLocation = -1 Then l_NextTabLocation = p_Str.Length
            ' The length excludes both separators. A trailing separator, as in "a<tab>", makes the
            ' second call return an empty string, because the substring starts at the end and has
            ' length 0.
            l_Result = p_Str.Substring(p_BeginIndex + 1, l_NextTabLocation - p_BeginIndex - 1)
            ' The end of the string is reported by resetting the position to -1, not by a separate
            ' flag.
            If l_NextTabLocation = p_Str.Length Then
                p_BeginIndex = -1
            Else
                p_BeginIndex = l_NextTabLocation
            End If
            Return l_Result
        End Function

        ''' <summary>
        ''' Empties the shared list in place, so anyone holding the list returned by DailyReports
        ''' sees it empty too.
        ''' </summary>
        Public Sub ClearReportData()

            m_DailyReports.Clear()
        End Sub
        
    End Class
End Class
