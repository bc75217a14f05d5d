Imports System.Runtime.InteropServices

''' <summary>
''' netapi32's NetServerEnum: the computers the network browser lists (frmMain's "Network" group).
''' </summary>
Public Class NetApi32

    Private Const NERR_Success As Integer = 0
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const MAX_PREFERRED_LENGTH As Integer = -1

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure SERVER_INFO_101
        Public sv101_platform_id As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv101_name As String
        Public sv101_version_major As Integer
        Public sv101_version_minor As Integer
        Public sv101_type As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv101_comment As String
    End Structure

    <Flags()> _
    Public Enum SV_101_TYPES As UInteger
        SV_TYPE_WORKSTATION = &H1UI
        SV_TYPE_SERVER = &H2UI
        SV_TYPE_ALL = &HFFFFFFFFUI
    End Enum

    <DllImport("netapi32.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function NetServerEnum(ByVal servername As String, ByVal level As Integer, ByRef bufptr As IntPtr, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByVal servertype As SV_101_TYPES, ByVal domain As String, ByVal resume_handle As IntPtr) As Integer
    End Function

    <DllImport("netapi32.dll")> _
    Private Shared Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The computers of this machine's domain or workgroup of the given types. A failed call throws
    ''' a Win32Exception with its code.
    ''' </summary>
    Public Shared Function GetServerList(ByVal ServerType As SV_101_TYPES) As List(Of SERVER_INFO_101)
        Dim lServers As New List(Of SERVER_INFO_101)
        Dim lBuffer As IntPtr = IntPtr.Zero
        Dim lEntriesRead As Integer = 0
        Dim lTotalEntries As Integer = 0

        Try
            Dim lResult As Integer = NetServerEnum(Nothing, 101, lBuffer, MAX_PREFERRED_LENGTH, lEntriesRead, lTotalEntries, ServerType, Nothing, IntPtr.Zero)
            If lResult <> NERR_Success AndAlso lResult <> ERROR_MORE_DATA Then
                Throw New System.ComponentModel.Win32Exception(lResult)
            End If

            Dim lSize As Integer = Marshal.SizeOf(GetType(SERVER_INFO_101))
            For i As Integer = 0 To lEntriesRead - 1
                lServers.Add(CType(Marshal.PtrToStructure(New IntPtr(lBuffer.ToInt64 + i * lSize), GetType(SERVER_INFO_101)), SERVER_INFO_101))
            Next
        Finally
            If lBuffer <> IntPtr.Zero Then NetApiBufferFree(lBuffer)
        End Try

        Return lServers
    End Function

End Class
