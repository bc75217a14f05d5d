''' <summary>
''' Starts the Collect Files dialog, and holds what it reads as globals: the phrase table, the named
''' pipe to the console agent, the spare port finder and the edition flag.
''' </summary>
Public Module modMain

    Public LanguageResources As clsLanguageResources
    Public myNamedPipe As clsNamedPipes
    Public gbl_IsCorporateVersion As Boolean = False

    Public Sub Main()
        LanguageResources = New clsLanguageResources
        ' The language number from the command line with slashes stripped, e.g. "/3" gives 3.
        Dim LanguageInUse$ = Command.Replace("/", "")
        If IsNumeric(LanguageInUse) Then LanguageResources.Language = Integer.Parse(LanguageInUse)
        myNamedPipe = New clsNamedPipes(Nothing, 1)
        Application.EnableVisualStyles()
        Application.Run(New frmCollectFile)
    End Sub

    ''' <summary>
    ''' The first TCP port from pFirstPort up that a listener can take.
    ''' </summary>
    Public Function GetSparePort(ByVal pFirstPort As Integer) As Integer
        For iPort As Integer = pFirstPort To 65535
            Try
                Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Any, iPort)
                oListener.Start()
                oListener.Stop()
                Return iPort
            Catch ex As Net.Sockets.SocketException
            End Try
        Next
        Return 0
    End Function

End Module
