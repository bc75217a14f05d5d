Imports System.Runtime.InteropServices

''' <summary>
''' Connects to and disconnects from a network share (e.g. \\machine\c$) with given credentials,
''' through mpr.dll's WNetAddConnection2 / WNetCancelConnection2. ConnectToComputer reports its
''' outcome as text: "OK", or the error the callers show to the user.
''' </summary>
Public Class clsConnectToComp2

    Private Const RESOURCETYPE_DISK As Integer = &H1
    Private Const CONNECT_UPDATE_PROFILE As Integer = &H1

    Private Const NO_ERROR As Integer = 0
    Private Const ERROR_BAD_NETPATH As Integer = 53
    Private Const ERROR_BAD_DEV_TYPE As Integer = 66
    Private Const ERROR_BAD_NET_NAME As Integer = 67
    Private Const ERROR_ALREADY_ASSIGNED As Integer = 85
    Private Const ERROR_INVALID_PASSWORD As Integer = 86
    Private Const ERROR_BAD_DEVICE As Integer = 1200
    Private Const ERROR_DEVICE_ALREADY_REMEMBERED As Integer = 1202
    Private Const ERROR_NO_NET_OR_BAD_PATH As Integer = 1203
    Private Const ERROR_BAD_PROVIDER As Integer = 1204
    Private Const ERROR_CANCELLED As Integer = 1223
    Private Const ERROR_EXTENDED_ERROR As Integer = 1208
    Private Const ERROR_SESSION_CREDENTIAL_CONFLICT As Integer = 1219
    Private Const ERROR_NO_NETWORK As Integer = 1222
    Private Const ERROR_LOGON_FAILURE As Integer = 1326

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure

    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetAddConnection2(ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
    End Function

    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetCancelConnection2(ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Integer) As Integer
    End Function

    ''' <summary>
    ''' Connects the share pRemoteName (e.g. \\machine\c$) as pUsername, mapped to the drive pLocalName,
    ''' or to no drive when pLocalName is empty. Returns "OK", or the reason it failed; a code with
    ''' no text of its own comes back as "Unknown error : CODE".
    ''' </summary>
    Public Shared Function ConnectToComputer(ByVal pLocalName As String, ByVal pRemoteName As String, ByVal pUsername As String, ByVal pPassword As String) As String
        Dim nr As New NETRESOURCE
        nr.dwType = RESOURCETYPE_DISK
        nr.lpLocalName = IIf(String.IsNullOrEmpty(pLocalName), Nothing, pLocalName)
        nr.lpRemoteName = pRemoteName
        nr.lpProvider = Nothing

        ' An empty user name connects with the credentials of the running user.
        Dim result As Integer = WNetAddConnection2(nr, IIf(String.IsNullOrEmpty(pPassword), Nothing, pPassword), IIf(String.IsNullOrEmpty(pUsername), Nothing, pUsername), 0)

        Select Case result
            Case NO_ERROR : Return "OK"
            Case ERROR_BAD_NETPATH : Return "The network path " & pRemoteName & " was not found"
            Case ERROR_BAD_NET_NAME : Return "The network name " & pRemoteName & " cannot be found"
            Case ERROR_BAD_DEV_TYPE : Return "The network resource type is not correct"
            Case ERROR_ALREADY_ASSIGNED : Return "The local device name " & pLocalName & " is already in use"
            Case ERROR_INVALID_PASSWORD : Return "The specified network password is not correct"
            Case ERROR_BAD_DEVICE : Return "The local device name " & pLocalName & " is not valid"
            Case ERROR_DEVICE_ALREADY_REMEMBERED : Return "The local device name " & pLocalName & " is already remembered"
            Case ERROR_NO_NET_OR_BAD_PATH : Return "No network provider accepted the given network path"
            Case ERROR_BAD_PROVIDER : Return "The network provider name is not valid"
            Case ERROR_CANCELLED : Return "The operation was cancelled by the user"
            Case ERROR_EXTENDED_ERROR : Return "An extended network error has occurred"
            Case ERROR_SESSION_CREDENTIAL_CONFLICT : Return "Multiple connections to " & pRemoteName & " by the same user, using more than one user name, are not allowed"
            Case ERROR_NO_NETWORK : Return "The network is not present or not started"
            Case ERROR_LOGON_FAILURE : Return "Logon failure: unknown user name or bad password"
            Case Else : Return "Unknown error : " & result
        End Select
    End Function

    ''' <summary>
    ''' Drops the connection to pRemoteName even when files are open on it. True when it was dropped,
    ''' False when there was none or it could not be.
    ''' </summary>
    Public Shared Function DisconnectFromComputer(ByVal pRemoteName As String) As Boolean
        Return WNetCancelConnection2(pRemoteName, CONNECT_UPDATE_PROFILE, 1) = NO_ERROR
    End Function
End Class
