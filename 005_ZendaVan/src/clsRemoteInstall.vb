Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.IO
Imports System.Management
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' Remote deployment helpers. Each method reports its outcome as a returned string rather than
''' throwing, and callers compare that string against "OK" or show it to the user.
''' </summary>
Public Class clsRemoteinstall
    ''' <summary>
    ''' Copies pFile to the root of the target's administrative C$ share using the given
    ''' credentials. Returns "OK" on success. Otherwise it returns the connect result, or an
    ''' exception message prefixed with the stage that failed.
    ''' </summary>
    Function CopyMSI(ByVal strComputerName As String, ByVal strUsername As String, ByVal strPassword As String, ByVal pFile As String) As String
        Dim fsrc, resp As String
        Dim WMI As Object
        Dim tmpArr As String()

        fsrc = pFile
        ' Only the part after the last backslash or slash is kept. For example, "D:\Pkg\setup.msi" is
        ' copied to \\machine\c$\setup.msi. A name with neither is used whole.
        tmpArr = pFile.Split("\"c, "/"c)
        pFile = tmpArr(tmpArr.Length - 1)

        Try
            ' Any connection left from an earlier call is dropped first so that the credentials
            ' given here are the ones used. The result of this disconnect is ignored.
            clsConnectToComp2.DisconnectFromComputer("\\" & strComputerName & "\c$")
            resp = clsConnectToComp2.ConnectToComputer("", "\\" & strComputerName & "\c$", strUsername, strPassword)
            ' A connect result other than "OK" is passed back unchanged, and nothing is copied.
            If resp <> "OK" Then
                Return resp
            End If
        Catch exp As Exception
            clsConnectToComp2.DisconnectFromComputer("\\" & strComputerName & "\c$")
            Return "Remote Logon Failure: " & exp.Message
        End Try

        Try
            ' File.Copy will not overwrite an existing file, so a file of the same name is removed
            ' first.
            If File.Exists("\\" & strComputerName & "\c$\" & pFile) Then
                File.Delete("\\" & strComputerName & "\c$\" & pFile)
            End If
            File.Copy(fsrc, "\\" & strComputerName & "\c$\" & pFile)
        Catch exp As Exception
            resp = "(Copy Exception) " & exp.Message

            ' The share is released even when the copy fails. A disconnect failure is appended to
            ' the copy error instead of replacing it.
            Try
                clsConnectToComp2.DisconnectFromComputer("\\" & strComputerName & "\c$")
            Catch exp2 As Exception
                Return resp & " + (Disconnect) " & exp2.Message
            End Try

            Return resp
        End Try

        ' The success path also releases the share before reporting "OK".
        clsConnectToComp2.DisconnectFromComputer("\\" & strComputerName & "\c$")

        Return "OK"
    End Function
    ''' <summary>
    ''' Copies the log files in the Payroll directory on the machine to the operation logs folder and deletes them.
    ''' </summary>
    ''' <param name="strcomputer">Name of machine</param>
    Public Function CopyFileToPC(ByVal strcomputer As String) As String
        Dim wmi As Object
        Dim files As Object
        Dim file As Object
        Dim strFile As String

        Try

            ' No user name or password is given to this moniker, so the connection uses the
            ' credentials of the running process.
            wmi = GetObject("winmgmts:\\" & strcomputer & "\root\cimv2")
            files = wmi.ExecQuery("ASSOCIATORS OF {Win32_Directory.Name='C:\Payroll'} Where ResultClass = CIM_DataFile")

            ' Only files whose Extension property equals "log" are moved. Each one is copied and,
            ' once the copy succeeds, deleted at its source.
            For Each file In files
                If file.Extension = "log" Then
                    strFile = "D:\Operation Logs\" & file.FileName & "." & file.Extension
                    If file.Copy(strFile) = 0 Then
                        file.Delete()
                    End If
                End If

            Next
        Catch ex As Exception
            ' Errors are logged and not rethrown; the message is returned, so an empty string means success.
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
            Return ex.Message
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Function to copy a directory and its contents to a computer on the network using WMI Win32_Directory copy
    ''' </summary>
    ''' <param name="machine">Name of machine</param>
    ''' <param name="fsrc">Full directory path to copy e.g. C:\To Be Copied , make sure there is no trailing "\"</param>
    ''' <param name="fdest">Destination full directory</param>
    ''' <param name="username">Username of machine e.g. DOMAIN\Administrator</param>
    ''' <param name="password">Password</param>
    ''' <param name="domain">Domain</param>
    Public Shared Function CopyToComputer(ByVal machine As String, ByVal fsrc As String, ByVal fdest As String, ByVal username As String, ByVal password As String, ByVal domain As String)
        Try
            Dim cimv2 As Management.ManagementScope
            Dim objBaseInstance As Management.ManagementBaseObject
            Dim objGet As Management.ObjectGetOptions
            Dim objPath As Management.ManagementPath
            Dim objWMIService As Management.ManagementObject
            Dim inParams As Management.ManagementBaseObject
            Dim op As Management.ConnectionOptions

            op = New Management.ConnectionOptions
            op.Username = username
            op.Password = password

            ' The explicit credentials travel in the connection options. Connect throws if logon
            ' or the namespace fails, which lands in the catch below.
            cimv2 = New Management.ManagementScope("\\" & machine & "\root\CIMV2", op)

            cimv2.Connect()

            Dim strDirectory As String
            Dim strDirectoryTo As String

            strDirectory = fsrc
            strDirectoryTo = fdest

            objPath = New Management.ManagementPath("\\" & machine & "\root\cimv2:Win32_Directory.name=" & "'" & strDirectory.Replace("\", "\\") & "'")

            objGet = New Management.ObjectGetOptions
            objWMIService = New Management.ManagementObject(cimv2, objPath, objGet)

            inParams = objWMIService.GetMethodParameters("Copy")

            inParams.Item("FileName") = strDirectoryTo

            objBaseInstance = objWMIService.InvokeMethod("CopyEx", inParams, Nothing)

            ' A ReturnValue of 0 is reported as success. Any other value is included in the
            ' returned text.
            If CInt((objBaseInstance.Properties("ReturnValue").Value.ToString)) = 0 Then
                Return "Directory copy was successfull!"
            End If

            Return String.Format("Error {0} occured when copying", objBaseInstance.Properties("ReturnValue").Value)

        Catch exp As Exception
            ' On any exception the details are logged and an empty string is returned.
            clsUtils.LogToFile(exp.ToString, "C:\ZendaVanErrors.txt")

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Installs a MSI package on the specified remote machine
    ''' In the case when the device already has Taltetra Client installed it will return Error 1603, so an uninstall then reinstall of Taltetra is required
    ''' If the machine does not have Taltetra already installed then the machine is just installed using MSI install
    ''' </summary>
    ''' <param name="machine">The remote computer to install the MSI installer on</param>
    ''' <param name="msi">the name of the MSI installer (or a network path to the file</param>
    ''' <param name="commandline">If any commandlines for the MSI installer</param>
    ''' <param name="username">the username of a local or domain administrator to connec to the remote computer</param>
    ''' <param name="password">the password of a local or domain administrator to connect to the remote computer</param>
    ''' <param name="pPackageLocation">If the MSI installer is found to be installed on the local root of the C:\ drive then use this to update the pathname</param>
    ''' <returns>"OK" if successful or additional error text if something goes wrong</returns>
    Public Function InstallMSI(ByVal machine As String, ByVal msi As String, ByVal commandline As String, ByVal username As String, ByVal password As String, Optional ByVal pPackageLocation As String = "c:\") As String
        Dim cimv2 As Management.ManagementScope
        Dim objProductObject As Management.ManagementObject
        Dim objGet As Management.ObjectGetOptions
        Dim objPath As Management.ManagementPath
        Dim objProdClass As Management.ManagementClass = Nothing

        Dim objWMIService As Management.ManagementObject
        Dim objBaseInstance As Management.ManagementBaseObject
        Dim inParams As Management.ManagementBaseObject

        Dim op As Management.ConnectionOptions
        Dim returnvalue As String

        'This is set to true after an uninstall then reinstall is tried
        Dim hasTriedToUninstallThenReinstall As Boolean = False

        ' The install runs at most twice. A second pass happens only after a 1603 result for a
        ' package whose name contains the product name checked below, and only once the installed
        ' copy has been uninstalled.
        Try
            While True

                objProdClass = Nothing

                'the MSI file must be referenced with a UNC path unless a PackageLocation is specified. Checked elsewhere
                Dim msiIsPath As Boolean = False
                ' A UNC path is passed through whole. Anything else is cut to its file name and
                ' joined to pPackageLocation, so "D:\Pkg\a.msi" with the default becomes
                ' "c:\a.msi" on the remote machine. On a retry msi already holds just the file
                ' name.
                If Left(msi, 2) = "\\" Then
                    msiIsPath = True
                Else
                    'If the MSI is not a UNC path then only its file name is kept and used with the PackageLocation
                    Dim tmpMSI As String() = msi.Split("\"c, "/"c)
                    msi = tmpMSI(tmpMSI.Length - 1)
                End If

                op = New Management.ConnectionOptions
                op.Username = username
                op.Password = password

                ' A new scope is built on each pass, so the retry reconnects with the same
                ' credentials.
                cimv2 = New Management.ManagementScope("\\" & machine & "\root\CIMV2", op)
                cimv2.Connect()

                'objGet defines a set of additional options to use when getting WMI components,
                'in this case we specify that we want the w2 win32_product to be returned
                objPath = New Management.ManagementPath("Win32_Product")
                objProdClass = New Management.ManagementClass(cimv2, objPath, Nothing)

                'Use the InStall method in the Win32_Product WMI object 
                inParams = objProdClass.GetMethodParameters("Install")
                ' AllUsers requests a per-machine install. Options carries the caller's command
                ' line to the installer unchanged.
                inParams("AllUsers") = True
                inParams("Options") = commandline

                'The PackageLocation property must be a UNC path. If not then it is assumed the local C drive on the computer its being installed on is used
                inParams("PackageLocation") = IIf(msiIsPath, msi, pPackageLocation & msi)

                'Invoke returns with a return code in the "ReturnValue" property of objBaseInstance
                objBaseInstance = objProdClass.InvokeMethod("Install", inParams, Nothing)
                ' The code is kept as a string because the checks and the Select below compare
                ' text.
                returnvalue = objBaseInstance("ReturnValue").ToString()

                'Uninstall Win32_Product if Taltetra was already installed because the "ReturnValue" on the remote computer will now be 1603

                'Test with a version of Taltetra that already exists - and get error code 1603, meaning product is already installed, so uninstall using below then reinstall using this reoutine again

                If returnvalue = "1603" AndAlso msi.ToLower.Contains("taltetra") AndAlso hasTriedToUninstallThenReinstall = False Then
                    ' The flag is set before uninstalling, so a second 1603 ends the loop instead
                    ' of repeating it.
                    hasTriedToUninstallThenReinstall = True
                    Try
                        ' The match is on the exact product name. Every matching instance is
                        ' uninstalled before the retry.
                        Dim query As New Management.SelectQuery("Win32_Product", "Name='Taltetra Client'")

                        Dim opts As New Management.EnumerationOptions

                        ' The results are walked only once, so a forward-only enumeration that
                        ' returns immediately is enough.
                        opts.ReturnImmediately = True
                        opts.Rewindable = False

                        Dim searcher As New Management.ManagementObjectSearcher(cimv2, query, opts)
                        For Each o As Management.ManagementObject In searcher.Get
                            o.InvokeMethod("Uninstall", Nothing)
                        Next
                        'should now have uninstalled Taltetra client
                        'Retry using above code
                        Continue While
                    Catch exp As Exception
                        Throw
                    End Try
                Else
                    ' Any other code, or a repeated 1603, leaves the loop with returnvalue holding
                    ' the last install result.
                    Exit While
                End If
            End While

            ' The class object is disposed on every exit path; each catch below does the same.
            If objProdClass IsNot Nothing Then
                objProdClass.Dispose()
            End If

            objProdClass = Nothing

            Dim errorPopupText As String = ""
            ' Callers test for "OK", so "0" must map to exactly that text. Unlisted codes are
            ' returned with the raw number.
            Select Case returnvalue
                Case "0" : errorPopupText = "OK"
                Case "2" : errorPopupText = "The system cannot find the specified file. " & msi
                Case "3" : errorPopupText = "The system cannot find the path specified. " & msi
                Case "1619" : errorPopupText = "This installation package  " & msi & " could not be opened, please verify that it is accessible."
                Case "1620" : errorPopupText = "This installation package " & msi & " could not be opened, please verify that it is a valid MSI package."
                Case "1638" : errorPopupText = "Another version of this product is already installed" '- this also happens if switches are invalid - this case would help identify it
                Case Else : errorPopupText = "Please see <a href='http://www.softwarevendor.example/MsiErrorCodes.asp'>MSDN Error Codes</a> for Error code: " & returnvalue
            End Select

            Return errorPopupText

        Catch wmiexcp As Management.ManagementException
            If objProdClass IsNot Nothing Then
                objProdClass.Dispose()
            End If
            ' NotFound is reported as a missing installer provider on the remote machine. Every
            ' other WMI error passes its own message through.
            If wmiexcp.ErrorCode = Management.ManagementStatus.NotFound Then
                Return "(Management Exception) The remote WMI Installer Providor may not be installed."
            Else
                Return "(Management Exception) " & wmiexcp.Message
            End If
        Catch exp As Exception
            If objProdClass IsNot Nothing Then
                objProdClass.Dispose()
            End If
            Return exp.Message
        End Try
    End Function
End Class
