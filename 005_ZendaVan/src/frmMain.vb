' Lets the user choose remote computers and queue an MSI package install on each of them.
' Computers come from a network browse, from manually added names, and from an Add Domain dialog.
' Two trees work together. Ticking a node in the network tree copies its leaf computers into the
' install tree, and each copy's Tag points back at its network node; unticking removes the copies.
' The installation queue and the network list are built in the Shown handler, so every handler
' that reads the queue needs the form to have been shown first. Install Now collects a package,
' credentials and optionally a server address, then hands every install-tree name to the queue.
Imports System.Net
Imports System.IO
Imports DevComponents.DotNetBar

Public Class frmMain

    Private m_NetworkEnumerated As Boolean = False
    ''' <summary>
    ''' Guards against re-entry. Setting Checked on child and parent nodes during check handling can
    ''' raise AfterCheck again, and while this flag is set those nested events return at once. Only
    ''' the user's original tick drives the copying.
    ''' </summary>
    Private m_CheckingBox As Boolean = False
    Private m_ListSelectedPCs As New List(Of String)
    ''' <summary>
    ''' Created in frmMain_Shown and bound to the install tree and tooltip. The closing, removal,
    ''' clear and install handlers all read InstallationsStillRunning from it.
    ''' </summary>
    Private m_InstallationQueue As clsInstallationQueue

    ''' <summary>
    ''' The font is set before InitializeComponent, so designer-created controls that inherit the
    ''' form font get the system message box font.
    ''' </summary>
    Public Sub New()

        'Set the SystemFont
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont
        InitializeComponent()


    End Sub
    ''' <summary>
    ''' Puts each name under one "ManuallyAdded" group node and ticks it. Copying into the install
    ''' tree is left to the tree's check handling rather than done here.
    ''' </summary>
    Public Sub AddComputersManually(ByVal p_ComputerList As List(Of String))

        ' An empty list returns before BeginUpdate, so there is never a BeginUpdate without its
        ' EndUpdate.
        If p_ComputerList.Count = 0 Then
            Exit Sub
        End If

        AdvTree_networkPCs.BeginUpdate()

        Try

            Dim NewNode As DevComponents.AdvTree.Node
            ' The group is looked up by name, so repeated manual adds share one group node; it is
            ' created and expanded only on first use.
            NewNode = AdvTree_networkPCs.FindNodeByName("ManuallyAdded")

            If NewNode Is Nothing Then
                NewNode = New DevComponents.AdvTree.Node
                NewNode.Name = "ManuallyAdded"
                NewNode.Text = "Manually Added Computers"
                NewNode.Image = My.Resources.Globe.ToBitmap.GetThumbnailImage(16, 16, Nothing, Nothing)
                NewNode.CheckBoxVisible = True
                AdvTree_networkPCs.Nodes.Add(NewNode)
            End If

            NewNode.Expanded = True 'make sure node expanded

            'Cycle thru the list of computers and add them to the tree
            For Each Item In p_ComputerList

                Dim PCNode As New DevComponents.AdvTree.Node
                ' The lookup searches the whole tree. If a name such as PC01 was already found by
                ' the network browse, that existing node is ticked and no duplicate is created
                ' under the manual group.
                PCNode = AdvTree_networkPCs.FindNodeByName(Item)


                If PCNode Is Nothing Then
                    PCNode = New DevComponents.AdvTree.Node
                    PCNode.Name = Item
                    PCNode.Text = Item
                    PCNode.CheckBoxVisible = True
                    PCNode.Image = My.Resources.computer
                    PCNode.TagString = "PC"
                    NewNode.Nodes.Add(PCNode)
                    PCNode.Checked = True

                Else
                    PCNode.Checked = True
                End If

            Next Item

        Catch ex As Exception

        End Try

        ' EndUpdate sits after the Try block, so repainting resumes even when an exception was
        ' swallowed.
        AdvTree_networkPCs.EndUpdate()

    End Sub

    ''' <summary>
    ''' While installs run, the user must confirm. Yes cancels them all and lets the close go ahead;
    ''' No sets e.Cancel and the form stays open. Any exception, including a queue that was never
    ''' created, is swallowed and the close proceeds.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If m_InstallationQueue.InstallationsStillRunning Then
                If MessageBoxEx.Show(Me, LanguageResource.GetPhrase("An installation is currently in progress. Do you wish to cancel this?") & vbNewLine & vbNewLine & _
                                     LanguageResource.GetPhrase("If you choose yes, this application may take a while to close"), "Taltetra - " & LanguageResource.GetPhrase("Remote Installer"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    m_InstallationQueue.CancelAllInstallations()
                Else
                    e.Cancel = True
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

#Region "DEFAULT EVENTS"

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            ' Only the corporate build gets the Visual Studio 2010 blue style with a dark tint.
            If gbl_IsCorporateVersion Then
                StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.VisualStudio2010Blue
                StyleManager1.ManagerColorTint = Color.FromArgb(50, 50, 50)
            End If

        Catch ex As Exception

        End Try

        'Determine what language to use
        Try

            LanguageResource = New clsLanguageResources

            ' Command returns the whole command line with every slash stripped, so "/3" becomes
            ' "3". Anything non-numeric, such as a second argument, leaves the resource's default
            ' language in place.
            Dim LanguageInUse$ = Command.Replace("/", "")

            If IsNumeric(LanguageInUse) Then
                LanguageResource.Language = Integer.Parse(LanguageInUse)
            End If

        Catch ex As Exception
            ' Reached when parsing fails after IsNumeric passed, for example "/99999999999", which
            ' overflows Integer.Parse. The language then falls back to English.
            If LanguageResource IsNot Nothing Then
                LanguageResource.Language = Languages.English
            End If
        End Try

        ' If the language resource could not be created, no caption can be translated, so the form
        ' closes before touching any control text.
        If LanguageResource Is Nothing Then
            Me.Close()
            Exit Sub
        End If

        'Turn off glass for all messagebox dialogs
        MessageBoxEx.EnableGlass = False
        MessageBoxEx.UseSystemLocalizedString = True
        MessageBoxEx.ButtonsDividerVisible = True


        'Show the please wait form
        frmPleaseWait.Show()
        ' DoEvents lets the please-wait form paint before the slow network enumeration in the
        ' Shown handler; that handler closes it.
        Application.DoEvents()

        'Set the text for the form
        Me.Text = "Taltetra - " & LanguageResource.GetPhrase("Remote Deploy MSi")

        Me.lblDescription.Text = LanguageResource.GetPhrase("Use this tool to deploy software to remote computers that do not already have Taltetra installed. Software will be deployed to the ticked computers.")
        Me.AdvTree_networkPCs.Columns(0).Text = LanguageResource.GetPhrase("Found Computers")
        Me.AdvTree_InstallPCs.Columns(0).Text = LanguageResource.GetPhrase("Install Software To")
        Me.AdvTree_InstallPCs.Columns(1).Text = LanguageResource.GetPhrase("Information")
        Me.btnManualAdd.Text = LanguageResource.GetPhrase("Manual Add")
        Me.btnAddDomain.Text = LanguageResource.GetPhrase("Add Domain")
        Me.BTNClear.Text = LanguageResource.GetPhrase("Clear")
        Me.btnInstallNow.Text = LanguageResource.GetPhrase("Install Now")
        ' The {0} placeholder receives the count; HandleTreeViewCheck refreshes it whenever the
        ' install tree changes.
        Me.LBLPCCount.Text = LanguageResource.GetPhrase("{0} computers selected", "0")

    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDomain.Click
        frmAddActiveDirectory.ShowDialog(Me)
    End Sub
#End Region

#Region "SHOWN/RESIZE EVENTS"
    ''' <summary>
    ''' Each resize event restarts the timer, pushing its next tick back by a full interval, so
    ''' column resizing waits until resizing pauses.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.tmrResizeColumns.Stop()
        Me.tmrResizeColumns.Start()
    End Sub

    ''' <summary>
    ''' Builds the installation queue, then lists every machine reported by NetApi32.GetServerList.
    ''' One child per server name goes under a single expanded "Network" group. The group is added
    ''' to the tree only after the loop completes.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If m_NetworkEnumerated Then Exit Sub 'Only run this code once

        m_InstallationQueue = New clsInstallationQueue(Me.AdvTree_InstallPCs, Me.sToolTip)
        Application.DoEvents()

        Try
            Dim lServerList As List(Of NetApi32.SERVER_INFO_101) = NetApi32.GetServerList(NetApi32.SV_101_TYPES.SV_TYPE_ALL)
            Dim PCsNode As New DevComponents.AdvTree.Node
            Dim ComputerNode As New DevComponents.AdvTree.Node

            PCsNode.Name = "Network"
            PCsNode.Text = LanguageResource.GetPhrase("Network")
            PCsNode.Image = My.Resources.drive
            PCsNode.CheckBoxVisible = True
            PCsNode.Expanded = True

            For Each PC In lServerList
                ComputerNode = New DevComponents.AdvTree.Node
                ComputerNode.Name = PC.sv101_name
                ComputerNode.Text = PC.sv101_name
                ComputerNode.Image = My.Resources.computer
                ComputerNode.CheckBoxVisible = True
                ' TagString "PC" marks computer nodes, the same marker manually added computers
                ' get.
                ComputerNode.TagString = "PC"
                PCsNode.Nodes.Add(ComputerNode)
            Next PC

            AdvTree_networkPCs.Nodes.Add(PCsNode)

        Catch ex As Exception
            ' Enumeration failures are logged to the error file and the tree is left without a
            ' Network group. The please-wait form is still closed below.
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try

        'Close the form
        frmPleaseWait.Close()
        ' Disposing the default instance means any later use of frmPleaseWait creates a new form.
        frmPleaseWait.Dispose()


    End Sub
#End Region

#Region "PCs TO BE INSTALLED EVENTS"


    Private Sub AdvTree_networkPCs_AfterCheck(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeCellEventArgs) Handles AdvTree_networkPCs.AfterCheck
        Try
            ' The changed cell's parent is the node whose checkbox was toggled.
            Dim selectedNode As DevComponents.AdvTree.Node = e.Cell.Parent

            If m_CheckingBox Then Exit Sub
            m_CheckingBox = True


            HandleTreeViewCheck(selectedNode)

            m_CheckingBox = False
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub

    ''' <summary>
    ''' Calls GetPCNodes, which pushes the new check state down to every descendant and returns the
    ''' leaf computers. Ticking adds one install node per leaf not already listed. Unticking removes
    ''' install nodes whose text equals a leaf's text. The count label is refreshed at the end. A
    ''' Nothing result from GetPCNodes means it failed and logged, so nothing changes.
    ''' </summary>
    Public Sub HandleTreeViewCheck(ByVal selectedNode As DevComponents.AdvTree.Node)

        Dim PCNodes As List(Of DevComponents.AdvTree.Node)
        Try
            PCNodes = GetPCNodes(selectedNode, selectedNode.Checked)

            If PCNodes Is Nothing Then
                Exit Sub
            End If

            If selectedNode.Checked = True Then
                For Each item In PCNodes

                    Dim bAddNode As Boolean = True

                    For Each installNode In AdvTree_InstallPCs.Nodes
                        ' Comparison is by reference to the network node kept in Tag. Ticking a
                        ' group after one of its computers was already ticked adds only the
                        ' others.
                        If installNode.tag Is item Then
                            'already in the list
                            bAddNode = False
                            Exit For
                        End If
                    Next

                    If bAddNode Then
                        Dim newNode = New DevComponents.AdvTree.Node
                        newNode.Text = item.Text
                        newNode.Image = My.Resources.computer
                        newNode.Tag = item
                        ' The second cell fills the Information column, starting as "Ready".
                        newNode.Cells.Add(New DevComponents.AdvTree.Cell(LanguageResource.GetPhrase("Ready")))
                        AdvTree_InstallPCs.Nodes.Add(newNode)
                    End If

                Next

            Else
                'remove the PC from the PCs to be installed treeview
                For Each PC In PCNodes
                    ' The loop runs backwards so RemoveAt does not shift entries still to be
                    ' visited.
                    For t = AdvTree_InstallPCs.Nodes.Count - 1 To 0 Step -1
                        If AdvTree_InstallPCs.Nodes(t).Text = PC.Text Then
                            AdvTree_InstallPCs.Nodes.RemoveAt(t)
                        End If

                    Next t
                Next
            End If

            LBLPCCount.Text = LanguageResource.GetPhrase("{0} computers selected", AdvTree_InstallPCs.Nodes.Count.ToString)

        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try

    End Sub

    ''' <summary>
    ''' Recursive walk. Every descendant's Checked is set to bChecking, and the computers collected
    ''' are the nodes with no children. For example, a Network group holding PC1 and PC2 returns
    ''' [PC1, PC2], and a lone PC1 returns [PC1]. When unticking, each ancestor is also unticked, so
    ''' a group never stays ticked with an unticked member. Returns Nothing on any exception after
    ''' logging it.
    ''' </summary>
    Private Function GetPCNodes(ByVal parentNode As DevComponents.AdvTree.Node, ByVal bChecking As Boolean) As List(Of DevComponents.AdvTree.Node)

        Try
            Dim PCNodes As New List(Of DevComponents.AdvTree.Node)

            Dim bAnyNode As Boolean = False

            For Each item As DevComponents.AdvTree.Node In parentNode.Nodes
                item.Checked = bChecking
                bAnyNode = True

                PCNodes.AddRange(GetPCNodes(item, bChecking))
            Next

            If Not bChecking Then
                Dim parentNodeC As DevComponents.AdvTree.Node = parentNode
                Do
                    parentNodeC = parentNodeC.Parent

                    If parentNodeC Is Nothing Then
                        Exit Do
                    End If

                    parentNodeC.Checked = False

                Loop
            End If


            ' No children means this node is itself a computer, so it is returned as a leaf.
            If Not bAnyNode Then
                PCNodes.Add(parentNode)
            End If

            Return PCNodes

        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
            Return Nothing
        End Try

    End Function


    Private Sub AdvTree_InstallPCs_ColumnHeaderMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AdvTree_InstallPCs.ColumnHeaderMouseDown
        ' Sorts by the first column whose header is currently pressed.
        For Each col As DevComponents.AdvTree.ColumnHeader In AdvTree_InstallPCs.Columns
            If col.IsMouseDown Then
                'clicked a column
                col.Sort()
                Exit For
            End If
        Next
    End Sub

    Private Sub AdvTree_InstallPCs_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AdvTree_InstallPCs.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.mnuPopup.Popup(MousePosition)
        End If
    End Sub

    Private Sub AdvTree_InstallPCs_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AdvTree_InstallPCs.MouseDoubleClick
        RemoveSelectedInstallToNodes()
    End Sub


    Private Sub btnRemoveComputers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveComputers.Click
        RemoveSelectedInstallToNodes()
    End Sub

    ''' <summary>
    ''' Refused while installs run. The selected nodes' Tag and Text are copied into detached nodes
    ''' first, because the removal below changes the install tree while the selection is being
    ''' processed.
    ''' </summary>
    Private Sub RemoveSelectedInstallToNodes()
        Try

            If m_InstallationQueue.InstallationsStillRunning Then
                MessageBoxEx.Show(Me, LanguageResource.GetPhrase("You can't remove computers when installations are still in progress"), "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim lIndexes As New List(Of DevComponents.AdvTree.Node)
            For Each item As DevComponents.AdvTree.Node In AdvTree_InstallPCs.SelectedNodes
                Dim newNode As New DevComponents.AdvTree.Node
                newNode.Tag = item.Tag
                newNode.Text = item.Text
                lIndexes.Add(newNode)
            Next

            For t = lIndexes.Count - 1 To 0 Step -1
                Dim networkNode As DevComponents.AdvTree.Node = lIndexes.Item(t).Tag

                ' Tagged nodes are removed by unticking their network node, which keeps both trees
                ' in step through the check handling. Untagged nodes are found by text and removed
                ' directly.
                If networkNode IsNot Nothing Then
                    networkNode.Checked = False
                Else
                    AdvTree_InstallPCs.Nodes.Remove(AdvTree_InstallPCs.FindNodeByText(lIndexes.Item(t).Text))
                End If
            Next

        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub
#End Region

#Region "BUTTONS"

    Private Sub ButtonX2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManualAdd.Click
        frmManualAdd.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Order matters. The in-progress check comes first, then package choice, server-package
    ''' refusal and credentials, which abort before anything is queued. The optional server address
    ''' follows, then one queue entry per install-tree node. Installs start only after all entries
    ''' are added.
    ''' </summary>
    Private Sub ButtonX3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstallNow.Click

        Try
            If m_InstallationQueue.InstallationsStillRunning Then
                MessageBoxEx.Show(Me, LanguageResource.GetPhrase("An installation is already in progress, please wait until all installations have finished"), "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            m_InstallationQueue.CancelAllInstallations()

            'Get the MSi package
            If frmChoosePackage.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            Dim foundMSi$ = frmChoosePackage.MSiLocation
            Dim msiParameters$ = frmChoosePackage.MSiParameters

            Dim bValid As Boolean = True

            If File.Exists(foundMSi) Then
                ' Path checks are made on the upper-cased path, so the markers match in any letter
                ' case.
                If foundMSi.ToUpper.Contains("TALTETRACLIENT") Then
                    MessageBoxEx.Show(Me, LanguageResource.GetPhrase("Important Notice") & vbNewLine & vbNewLine & LanguageResource.GetPhrase("Taltetra uses the Microsoft .NET 2 Framework, if the remote computer doesn't have this installed then please install .NET 2 SP2 or Taltetra will not function"), "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                If foundMSi.ToUpper.Contains("TALTETRASERVER") Then
                    MessageBoxEx.Show(Me, LanguageResource.GetPhrase("Important Notice") & vbNewLine & vbNewLine & _
                                      LanguageResource.GetPhrase("You are trying to remotely install Taltetra Server which is not allowed. You have probably chosen this by mistake, please try again"), _
                                      "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' Cancelling the credentials dialog aborts the whole install; the queue keeps
                ' whatever credentials it had before.
                If frmGenericPassword.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    m_InstallationQueue.NetworkPassword = frmGenericPassword.Password
                    m_InstallationQueue.NetworkUsername = frmGenericPassword.Username
                Else
                    MessageBoxEx.Show(Me, LanguageResource.GetPhrase("You must supply a username and password to continue the installation process, aborting installation"), "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                If foundMSi.ToUpper.Contains("TALTETRACLIENT") Then
                    'Get the Taltetra server IP address
                    frmEnterServerIP.ShowDialog(Me)

                    ' A dialog that returns no address gives the queue an empty string rather than
                    ' Nothing.
                    If frmEnterServerIP.IPAddress Is Nothing Then
                        m_InstallationQueue.TaltetraServerIP = ""
                    Else
                        m_InstallationQueue.TaltetraServerIP = frmEnterServerIP.IPAddress
                    End If
                End If

                ' Every node in the install tree is queued by its text, whether or not it is
                ' selected.
                For t = 0 To AdvTree_InstallPCs.Nodes.Count - 1
                    m_InstallationQueue.AddInstall(AdvTree_InstallPCs.Nodes(t).Text, foundMSi, msiParameters)
                Next

                m_InstallationQueue.BeginInstallations()

            Else
                ' The message names the application's base directory as the place the client setup
                ' file is expected.
                MessageBoxEx.Show(Me, LanguageResource.GetPhrase("The MSi package you specified cannot be found") & vbNewLine & vbNewLine & LanguageResource.GetPhrase("Note: If you have chosen to install the Taltetra Client, please make sure that a file called TaltetraClientSetup.msi exists in the following location, {0}", AppDomain.CurrentDomain.BaseDirectory), "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub
#End Region

    Private Sub tmrResizeColumns_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrResizeColumns.Tick
        ' Column 1 takes the tree width minus column 0's width and a further 30 pixels. For
        ' example, a tree 600 wide with column 0 at 200 gives 600 − (200 + 30) = 370.
        AdvTree_InstallPCs.Columns(1).Width.Absolute = AdvTree_InstallPCs.Width - (AdvTree_InstallPCs.Columns(0).Width.Absolute + 30)
    End Sub

    ''' <summary>
    ''' Same removal as RemoveSelectedInstallToNodes, applied to every install node rather than only
    ''' the selected ones.
    ''' </summary>
    Private Sub BTNClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNClear.Click
        Try

            If m_InstallationQueue.InstallationsStillRunning Then
                MessageBoxEx.Show(Me, LanguageResource.GetPhrase("You cannot remove computers when installations are still in progress"), "Taltetra - " & LanguageResource.GetPhrase("Install MSi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim lIndexes As New List(Of DevComponents.AdvTree.Node)
            For Each item As DevComponents.AdvTree.Node In AdvTree_InstallPCs.Nodes
                Dim newNode As New DevComponents.AdvTree.Node
                newNode.Tag = item.Tag
                newNode.Text = item.Text
                lIndexes.Add(newNode)
            Next

            For t = lIndexes.Count - 1 To 0 Step -1
                Dim networkNode As DevComponents.AdvTree.Node = lIndexes.Item(t).Tag

                If networkNode IsNot Nothing Then
                    networkNode.Checked = False
                Else
                    AdvTree_InstallPCs.Nodes.Remove(AdvTree_InstallPCs.FindNodeByText(lIndexes.Item(t).Text))
                End If
            Next

        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
    End Sub

    Private Sub AdvTree_networkPCs_BeforeExpand(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeNodeCancelEventArgs) Handles AdvTree_networkPCs.BeforeExpand
        ' Children are sorted each time a node is about to expand, so names added since the last
        ' expand take their sorted place.
        e.Node.Nodes.Sort()
    End Sub

    Private Sub AdvTree_networkPCs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvTree_networkPCs.Click

    End Sub

    Private Sub AdvTree_InstallPCs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvTree_InstallPCs.Click

    End Sub

    ''' <summary>
    ''' If the clicked cell under the mouse contains "http" in any letter case, a fixed error-codes
    ''' web page opens in a new Explorer window whatever the link text says. Errors are swallowed.
    ''' </summary>
    Private Sub AdvTree_InstallPCs_NodeClick(ByVal sender As System.Object, ByVal e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles AdvTree_InstallPCs.NodeClick

        Try
            For Each cell As DevComponents.AdvTree.Cell In e.Node.Cells
                If cell.IsMouseOver Then
                    If cell.Text.IndexOf("http", StringComparison.OrdinalIgnoreCase) > -1 Then
                        Shell("explorer.exe /n,""http://www.imperov3.example/MsiErrorCodes.asp""")
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

End Class
