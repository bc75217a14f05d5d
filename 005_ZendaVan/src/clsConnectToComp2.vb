''' <summary>
''' Connects to and disconnects from a remote computer's share (used by clsRemoteinstall.CopyMSI).
''' Placeholder until issue 11 writes its body.
''' </summary>
Public Class clsConnectToComp2

    Public Shared Function ConnectToComputer(ByVal pLocalName As String, ByVal pRemoteName As String, ByVal pUsername As String, ByVal pPassword As String) As String
        Throw New NotImplementedException()
    End Function

    Public Shared Function DisconnectFromComputer(ByVal pRemoteName As String) As Boolean
        Throw New NotImplementedException()
    End Function

End Class
