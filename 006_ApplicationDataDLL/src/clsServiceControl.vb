' Queries, starts, stops and restarts one Windows service named by ServiceName, through
' System.ServiceProcess.ServiceController. Each method creates its own controller for the current
' name, so nothing is cached between calls and changing ServiceName retargets later calls.
' Failures come back as False rather than as exceptions.
Option Compare Text

Partial Public Class clsApplicationData
    Public Class clsServiceControl
#Region "Private Attributes"
        Private m_ServiceName As String = ""
#End Region

#Region "Public Properties"
        Public Property ServiceName() As String
            Get
                Return (m_ServiceName)
            End Get
            Set(ByVal Value As String)
                m_ServiceName = Value
            End Set
        End Property
#End Region

#Region "Public Methods"
        'Returns true if service is running or start pending.
        'Use to poll to see if runner is running
        Public Function Started() As Boolean
            ' The constructor does not check that the service exists, but reading Status does, so
            ' a missing name ends in the Catch.
            Dim objService As System.ServiceProcess.ServiceController = Nothing
            Try
                objService = New System.ServiceProcess.ServiceController(m_ServiceName)
                If (objService.Status = ServiceProcess.ServiceControllerStatus.Running) Then
                    objService.Close()
                    Return (True)
                ElseIf (objService.Status = ServiceProcess.ServiceControllerStatus.StartPending) Then
                    objService.Close()
                    Return (True)
                Else
                    objService.Close()
                    Return (False)
                End If
            Catch e As Exception
                ' If the controller was never created, or Close throws here, the function ends
                ' without a Return, and a VB Function then yields its default, False.
                Try
                    If (objService IsNot Nothing) Then
                        objService.Close()
                        Return (False)
                    End If
                Catch e2 As Exception
                    'Purposely swallow error
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Without pWait, True only means Start was issued without error. With pWait, a service
        ''' that is not Running within 10 seconds makes WaitForStatus throw, and the Catch turns
        ''' that into False.
        ''' </summary>
        Public Function StartService(ByVal pWait As Boolean) As Boolean
            Dim objService As System.ServiceProcess.ServiceController = Nothing
            Try
                objService = New System.ServiceProcess.ServiceController(m_ServiceName)
                objService.Start()
                If pWait Then
                    objService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 0, 10))
                    If objService.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                        Return (False)
                    End If
                End If
                objService.Close()
            Catch e As Exception
                If objService IsNot Nothing Then
                    objService.Close()
                End If
                Return (False)
            End Try
            Return (True)
        End Function

        ''' <summary>
        ''' A service already stopped returns True. A missing service, or one still running after
        ''' the 10-second wait, returns False.
        ''' </summary>
        Public Function StopService(ByVal pWait As Boolean) As Boolean
            Dim objService As System.ServiceProcess.ServiceController = Nothing
            Try
                objService = New System.ServiceProcess.ServiceController(m_ServiceName)
                objService.Stop()
                If pWait Then
                    objService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 10))
                    If objService.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                        Return (False)
                    End If
                End If
                objService.Close()
            Catch e As Exception
                If objService IsNot Nothing Then
                    objService.Close()
                End If
                ' Status is read again after the failure, so an error such as the service already
                ' being stopped still counts as success.
                Try
                    Return (objService.Status = ServiceProcess.ServiceControllerStatus.Stopped)
                Catch e2 As Exception
                    Return (False)
                End Try
            End Try
            Return (True)
        End Function

        Public Function RestartService() As Boolean
            ' AndAlso skips the start when the stop fails; with both waits, the call can block for
            ' about 20 seconds.
            If (StopService(True) = True AndAlso StartService(True) = True) Then
                Return (True)
            End If
            Return (False)
        End Function
#End Region

#Region "Constructors && destructors"
        Public Sub New(pServiceName As String)
            m_ServiceName = pServiceName
        End Sub

#End Region


    End Class
End Class
