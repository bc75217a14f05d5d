' Runs remote MSI installations on many computers at once and shows each computer's progress in a
' tree view row and tooltip. Callers queue jobs with AddInstall, then call BeginInstallations,
' which starts up to TotalWorkerThreads background threads. The remaining jobs go to a one-second
' timer that refills finished thread slots from the front of the queue. Each thread pings its
' target, copies the package, installs it and posts status text through UpdateUI, which marshals
' to the tree's UI thread. The caller, the timer and CancelAllInstallations all share the job and
' thread lists, and CancelAllInstallations empties both.
Imports System
Imports System.Collections.Generic
Imports System.Threading
Imports System.Timers

Public Class clsInstallationQueue

    ''' <summary>
    ''' One queued job: target computer, package location and extra installer parameters.
    ''' </summary>
    Public Class clsInstallation
        Public ComputerName As String = ""
        Public MSiLocation As String = ""
        Public MSiParams As String = ""
    End Class

    Private m_Installations As New List(Of clsInstallation)
    ''' <summary>
    ''' Cap on concurrent installation threads; the thread list never grows beyond this many slots.
    ''' </summary>
    Private m_TotalWorkerThreads As Integer = 10
    Private m_TreeView As DevComponents.AdvTree.AdvTree
    Private m_sTooltip As DevComponents.DotNetBar.SuperTooltip
    Private m_NetworkUsername As String = ""
    Private m_NetworkPassword As String = ""
    Private m_TaltetraServerIP As String = ""
    Private m_InstallationThreads As New System.Collections.Generic.List(Of System.Threading.Thread)
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread rather than the UI thread. It is
    ''' started only when BeginInstallations leaves jobs waiting.
    ''' </summary>
    Private WithEvents m_tmrCheckThreadsTimer As New System.Timers.Timer(1000)

    Public Property TaltetraServerIP() As String
        Get
            Return m_TaltetraServerIP
        End Get
        Set(ByVal value As String)
            m_TaltetraServerIP = value
        End Set
    End Property
    Public Property NetworkUsername() As String
        Get
            Return m_NetworkUsername
        End Get
        Set(ByVal value As String)
            m_NetworkUsername = value
        End Set
    End Property
    Public Property NetworkPassword() As String
        Get
            Return m_NetworkPassword
        End Get
        Set(ByVal value As String)
            m_NetworkPassword = value
        End Set
    End Property

    Public Property TotalWorkerThreads() As Integer
        Get
            Return m_TotalWorkerThreads
        End Get
        Set(ByVal value As Integer)
            m_TotalWorkerThreads = value
        End Set
    End Property

    ''' <summary>
    ''' Only queues the job; nothing runs until BeginInstallations.
    ''' </summary>
    Public Sub AddInstall(p_ComputerNameOrIP As String, p_MSiLocation As String, p_MSiParameters As String)
        Try
            Dim j As New clsInstallation
            j.ComputerName = p_ComputerNameOrIP
            j.MSiLocation = p_MSiLocation
            j.MSiParams = p_MSiParameters
            m_Installations.Add(j)
            j = Nothing
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub

    ''' <summary>
    ''' True while any started thread is alive. It is False before the first start and after
    ''' CancelAllInstallations empties the thread list.
    ''' </summary>
    Public Function InstallationsStillRunning() As Boolean
        Try
            For Each it As Thread In m_InstallationThreads
                If it.IsAlive Then Return True
            Next
            Return False
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
            Return False
        End Try
    End Function

    Public Sub CancelAllInstallations()
        Try
            ' The queue is emptied first so the timer finds nothing more to start while threads
            ' are being aborted.
            m_Installations.Clear()
            For Each it As Thread In m_InstallationThreads
                If it.IsAlive Then
                    Try
                        it.Abort()
                    Catch ex2 As Exception
                    End Try
                End If
            Next
            ' Clearing the thread list also lets BeginInstallations run again, since it does
            ' nothing while the list is non-empty.
            m_InstallationThreads.Clear()
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
            Try
                m_InstallationThreads.Clear()
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Worker body, started with an Object array of {computer, package location, parameters}. It
    ''' returns 1 on success and 0 on failure, but Thread discards the value, so the outcome shows
    ''' only through UpdateUI text.
    ''' </summary>
    Private Function InstallThread(ByVal threadObject As Object) As Integer
        Dim ComputerName As String = ""
        Dim MSiLocation As String = ""
        Dim MSiParams As String = ""
        Try
            ComputerName = threadObject(0)
            MSiLocation = threadObject(1)
            MSiParams = threadObject(2)
            ' The empty status first resets this computer's accumulated tooltip history.
            UpdateUI(ComputerName, "")
            UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Pinging...", Nothing))
            Try
                ' A ping timeout only warns and the install still goes ahead; only an exception
                ' from Ping ends the job.
                If My.Computer.Network.Ping(ComputerName, 2500) Then
                    UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("PING Reply, OK", Nothing))
                Else
                    UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("PING Timeout. Please ensure the remote computer is powered on and check firewall settings, still trying to install", Nothing))
                End If
            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    UpdateUI(ComputerName, ex.InnerException.Message.ToString)
                Else
                    UpdateUI(ComputerName, ex.Message.ToString)
                End If
                Return 0
            End Try
            Dim rRemoteInstall As New clsRemoteinstall

            UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Copying Installation Files ...", Nothing))
            Dim rResult As String = rRemoteInstall.CopyMSI(ComputerName, m_NetworkUsername, m_NetworkPassword, MSiLocation)
            If rResult <> "OK" Then
                ' The "Unknown error : 5" result from CopyMSI is replaced by a readable
                ' access-denied message before display.
                If rResult = "Unknown error : 5" Then
                    rResult = modMain.LanguageResource.GetPhrase("Access Denied. Maybe the password or username is incorrect", Nothing)
                End If
                UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Copy Error", Nothing) & ": " & rResult)
                rRemoteInstall = Nothing
                Return 0
            End If

            UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Installing now ...", Nothing))

            ' Example: parameters "/qn" with a server IP set become /qn SERVER_IP="<ip>", with the
            ' value wrapped in double quotes.
            If Me.m_TaltetraServerIP <> "" Then MSiParams = MSiParams & " SERVER_IP=""" & m_TaltetraServerIP & """"
            Dim rInstallResult As String = rRemoteInstall.InstallMSI(ComputerName, MSiLocation, MSiParams, m_NetworkUsername, m_NetworkPassword, "c:\")
            If rInstallResult <> "OK" Then
                UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Install Error", Nothing) & ": " & rInstallResult)
                rRemoteInstall = Nothing
                Return 0
            End If
            UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Installation Successful", Nothing) & ": " & rInstallResult & " (" & modMain.LanguageResource.GetPhrase("Taltetra may take up to 10 minutes to start", Nothing) & ")")
            rRemoteInstall = Nothing
            Return 1
        Catch ex As Exception
            UpdateUI(ComputerName, modMain.LanguageResource.GetPhrase("Fatal Error", Nothing) & ": " & ex.ToString)
        End Try
    End Function

    Public Sub BeginInstallations()
        Try
            ' Returns at once while the thread list holds any threads, finished ones included,
            ' until CancelAllInstallations clears it.
            If m_InstallationThreads.Count > 0 Then Exit Sub
            Dim cInstall As Integer = 0
            'begin n worker threads
            For d As Integer = 0 To m_Installations.Count - 1
                Dim t As New System.Threading.Thread(AddressOf Me.InstallThread)
                t.IsBackground = True
                t.Name = m_Installations.Item(d).ComputerName
                t.Start(New Object() {m_Installations.Item(d).ComputerName, m_Installations.Item(d).MSiLocation, m_Installations.Item(d).MSiParams})
                m_InstallationThreads.Add(t)
                t = Nothing
                ' cInstall counts the jobs started so far.
                cInstall = d + 1
                If m_InstallationThreads.Count >= m_TotalWorkerThreads Then Exit For
            Next

            'start a timer for the remaining installations.
            'the timer monitors the worker threads.  As one finishes, it begins an installation
            If cInstall < m_TotalWorkerThreads Then
                ' Reached when the loop ran out of jobs before hitting the cap, so every job has
                ' started. Example: 4 jobs with 10 workers give cInstall 4 and the queue is
                ' cleared. With 25 jobs, cInstall is 10, the first 10 are removed, 15 wait and the
                ' timer starts.
                m_Installations.Clear()
            Else
                ' With exactly as many jobs as workers this removes them all, and the timer then
                ' ticks with an empty queue.
                m_Installations.RemoveRange(0, cInstall)
                m_tmrCheckThreadsTimer.Start()
            End If
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub

    Private Delegate Sub UpdateUIDelegate(ByVal p_ComputerName As String, ByVal p_Status As String)
    ''' <summary>
    ''' Callable from worker threads. Off the UI thread it queues itself onto the tree's thread with
    ''' BeginInvoke and returns without waiting.
    ''' </summary>
    Private Sub UpdateUI(ByVal p_ComputerName As String, ByVal p_Status As String)
        Try
            If m_TreeView.InvokeRequired Then
                m_TreeView.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI), New Object() {p_ComputerName, p_Status})
            Else
                ' Finds the row whose text equals the computer name; if no row matches, the update
                ' is dropped.
                Dim rNode As DevComponents.AdvTree.Node = m_TreeView.FindNodeByText(p_ComputerName)
                If Not rNode Is Nothing Then
                    ' Cell 1 shows only the latest status, while DataKeyString keeps every status
                    ' joined by newlines for the tooltip.
                    rNode.Cells(1).Text = p_Status
                    ' An empty status clears the history, so the next status starts a fresh list.
                    If p_Status = "" Then rNode.DataKeyString = ""
                    If rNode.DataKeyString = "" Then
                        rNode.DataKeyString = p_Status
                    Else
                        rNode.DataKeyString = rNode.DataKeyString & vbNewLine & p_Status
                    End If
                    Dim sstinfo As New DevComponents.DotNetBar.SuperTooltipInfo
                    sstinfo.BodyText = rNode.DataKeyString
                    sstinfo.FooterVisible = False
                    sstinfo.HeaderVisible = False
                    m_sTooltip.SetSuperTooltip(rNode, sstinfo)
                    sstinfo = Nothing
                End If
            End If
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub

    ''' <summary>
    ''' Status appears only for nodes in this tree whose text equals the computer name given to
    ''' AddInstall.
    ''' </summary>
    Public Sub New(ByRef p_TreeView As DevComponents.AdvTree.AdvTree, ByRef p_SuperToolTip As DevComponents.DotNetBar.SuperTooltip)

        Me.m_TreeView = p_TreeView
        Me.m_sTooltip = p_SuperToolTip
    End Sub

    Private Sub m_tmrCheckThreadsTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_tmrCheckThreadsTimer.Elapsed
        Try
            ' Stopping the timer keeps the next tick from overlapping a slow pass. Finally
            ' restarts it even after Exit Sub on an empty queue, so the timer keeps ticking every
            ' second.
            m_tmrCheckThreadsTimer.Stop()
            Dim h As Integer = 0
            For h = 0 To m_InstallationThreads.Count - 1
                ' Each finished slot is reused in place for the job at the head of the queue, so
                ' the thread list keeps its length.
                If Not (m_InstallationThreads(h).IsAlive) Then
                    If m_Installations.Count = 0 Then Exit Sub
                    Dim t As New System.Threading.Thread(AddressOf Me.InstallThread)
                    t.IsBackground = True
                    t.Name = m_Installations.Item(0).ComputerName
                    t.Start(New Object() {m_Installations.Item(0).ComputerName, m_Installations.Item(0).MSiLocation, m_Installations.Item(0).MSiParams})
                    m_InstallationThreads.Item(h) = t
                    t = Nothing
                    m_Installations.RemoveAt(0)
                End If
            Next
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        Finally
            m_tmrCheckThreadsTimer.Start()
        End Try
    End Sub
End Class
