' Collects computer names and IPv4 address ranges typed by the user and hands them to the main
' form as one list of host strings. OK builds that list from the comma-separated name box and then
' from the two range boxes, passes it on and closes the dialog. Pressing Enter in the name box
' runs the same path. Load replaces the window, label and button captions with translated phrases.
Imports DevComponents.DotNetBar

Public Class frmManualAdd
    Sub New()

        ' Setting the font before InitializeComponent lets controls created there that don't set
        ' their own font inherit the system message box font.
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Names are added first and range addresses after them, so the 4000-host cap below
            ' counts both.
            Dim HostsTobeAdded As List(Of String) = New List(Of String)

            'Check for input in the computer name textbox
            If Me.TXTComputerName.Text <> "" Then
                ' Split the input on commas so we can add each host in a loop
                If Me.TXTComputerName.Text.Contains(",") Then
                    ' Each piece is trimmed and blank pieces are dropped, so "a, ,b," yields just
                    ' "a" and "b"; a single name without commas is passed as typed.
                    Dim MultiHosts() As String = Me.TXTComputerName.Text.Split(","c)
                    For index As Integer = 0 To MultiHosts.Length - 1
                        If Not String.IsNullOrEmpty(MultiHosts(index).Trim()) Then
                            HostsTobeAdded.Add(MultiHosts(index).Trim())
                        End If
                    Next
                Else
                    HostsTobeAdded.Add(Me.TXTComputerName.Text)
                End If
            End If

            ' The range is read only when the start box has a value; the end box is then split the
            ' same way.
            If txtIP1.Value <> "" Then
                Try
                    Dim IPRange(0 To 3) As String
                    Dim start, start2, start3, start4, stop1, stop2, stop3, stop4, finale As String
                    Dim x, y As Long
                    Dim strIP As String
                    'Create IP range start and finish octets
                    start = String.Format("{0:000}", CInt(txtIP1.Value.Split("."c)(0)))
                    start2 = String.Format("{0:000}", CInt(txtIP1.Value.Split("."c)(1)))
                    start3 = String.Format("{0:000}", CInt(txtIP1.Value.Split("."c)(2)))
                    start4 = String.Format("{0:000}", CInt(txtIP1.Value.Split("."c)(3)))
                    stop1 = String.Format("{0:000}", CInt(TXTIP2.Value.Split("."c)(0)))
                    stop2 = String.Format("{0:000}", CInt(TXTIP2.Value.Split("."c)(1)))
                    stop3 = String.Format("{0:000}", CInt(TXTIP2.Value.Split("."c)(2)))
                    stop4 = String.Format("{0:000}", CInt(TXTIP2.Value.Split("."c)(3)))
                    'Turn IP ranges into a single number
                    start = start + start2 + start3 + start4
                    finale = stop1 + stop2 + stop3 + stop4
                    'Convert to long
                    x = CType(start, Long)
                    y = CType(finale, Long)

                    Dim cnt As Long = 0
                    'Loop over the range and add each IP
                    For cnt = x To y
                        ' Re-padding to 12 digits keeps the four three-digit slices on octet
                        ' boundaries even when the first octet is below 100.
                        strIP = cnt.ToString("000000000000")
                        'Converting to int and back to string removes the padded zeros, i.e. 002 -> 2
                        IPRange(3) = CStr(CInt(strIP.Substring(strIP.Length - 3, 3)))
                        IPRange(2) = CStr(CInt(strIP.Substring(strIP.Length - 6, 3)))
                        IPRange(1) = CStr(CInt(strIP.Substring(strIP.Length - 9, 3)))
                        IPRange(0) = CStr(CInt(strIP.Substring(strIP.Length - 12, 3)))

                        'Carry over into the next octet when an octet passes 255
                        If CInt(IPRange(1)) > 255 Then
                            cnt += 743999999
                            Continue For
                        End If

                        ' A third octet of 256 gets 743999 added, landing on x.y+1.0.0, and Next
                        ' moves it on to .0.1.
                        If CInt(IPRange(2)) > 255 Then
                            cnt += 743999
                            Continue For
                        End If

                        If CInt(IPRange(3)) > 254 Then
                            cnt += 745
                            Continue For
                        End If

                        ' Once 4000 hosts are held, the warning is shown once and the jump skips
                        ' the rest of the range and the clearing of the range boxes.
                        If HostsTobeAdded.Count < 4000 Then
                            HostsTobeAdded.Add(Join(IPRange, "."))
                        Else
                            MessageBoxEx.Show(Me, LanguageResource.GetPhrase("The range has more than 4000 computers, only the first 4000 will be added"), "Taltetra - " & LanguageResource.GetPhrase("Add IP Range"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            GoTo addComputersManually
                        End If
                    Next

                    txtIP1.Value = ""
                    TXTIP2.Value = ""
                Catch ex As Exception

                    ' Bad octets, a missing end address or fewer than four parts end up here.
                    MessageBoxEx.Show(Me, LanguageResource.GetPhrase("The IP range you tried to enter threw an error, please review the range you have entered and try again"), "Taltetra - " & LanguageResource.GetPhrase("Add IP Range"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Leaves the dialog open and adds nothing; the typed names stay in their box.
                    Exit Sub
                End Try
            End If
addComputersManually:
            Me.TXTComputerName.Clear()
            frmMain.AddComputersManually(HostsTobeAdded)
        Catch ex As Exception
            ' Any other failure is logged to a file, nothing is handed to the main form, and the
            ' dialog still closes.
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
        Me.Close()
    End Sub

    Private Sub frmManualAdd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Taltetra - " & LanguageResource.GetPhrase("Manually Add Computers")
        lblIPAddress.Text = LanguageResource.GetPhrase("Enter a computer name or IP Address:")
        lblOR.Text = LanguageResource.GetPhrase("or")
        lblIPRange.Text = LanguageResource.GetPhrase("Enter an IP Address Range:")
        lblTo.Text = LanguageResource.GetPhrase("to")
        btnOK.Text = LanguageResource.GetPhrase("OK")
        btnCancel.Text = LanguageResource.GetPhrase("Cancel")
    End Sub

    Private Sub TXTComputerName_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXTComputerName.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' The handler ignores its sender and event arguments, so passing Nothing works.
            btnOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub TXTComputerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXTComputerName.TextChanged

    End Sub
End Class
