Imports System.DirectoryServices
Imports System.Threading
Imports DevComponents.DotNetBar

''' <summary>
''' Called once a directory enumeration has finished, from the enumerating thread.
''' </summary>
Public Delegate Sub DoneDelegate()

''' <summary>
''' Adds the computers of a directory domain to a tree: one node for the domain, a node for each
''' organisational unit or container on the way, and a "PC" node for each computer (found through
''' clsADaccess, described by clsAdEntry in the node's Tag).
''' </summary>
Public Class ADEnumerator

    Private m_Tree As DevComponents.AdvTree.AdvTree
    Private m_Done As DoneDelegate

    Private Delegate Sub AddComputersDelegate(ByVal p_Domain As String, ByVal p_ComputerList As List(Of String))

    Public Sub New(ByVal p_Tree As DevComponents.AdvTree.AdvTree, ByVal p_Done As DoneDelegate)
        m_Tree = p_Tree
        m_Done = p_Done
    End Sub

    ''' <summary>
    ''' Binds to the domain with the credentials given. On failure it tells the user why over
    ''' p_Owner and returns False.
    ''' </summary>
    Public Function TestDirectorySettings(ByVal p_Domain As String, ByVal p_Server As String, ByVal p_Username As String, ByVal p_Password As String, ByVal p_Owner As IWin32Window) As Boolean
        If p_Domain.Trim = "" Then
            MessageBoxEx.Show(p_Owner, LanguageResource.GetPhrase("Please enter the domain name"), "Taltetra - " & LanguageResource.GetPhrase("Add Directory"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Try
            Dim lEntry As New DirectoryEntry(LDAPPath(p_Domain, p_Server), p_Username, p_Password)
            lEntry.RefreshCache()
            lEntry.Dispose()
            Return True
        Catch ex As Exception
            MessageBoxEx.Show(p_Owner, LanguageResource.GetPhrase("Unable to connect to the directory, please check the settings you have entered") & vbNewLine & vbNewLine & ex.Message, "Taltetra - " & LanguageResource.GetPhrase("Add Directory"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Enumerates the domain's computers into the tree, then calls the done delegate. With
    ''' p_WaitForCompletion the work runs on the calling thread; otherwise in the background.
    ''' </summary>
    Public Sub RefreshADTreeView(ByVal p_WaitForCompletion As Boolean, ByVal p_Domain As String, ByVal p_Server As String, ByVal p_Username As String, ByVal p_Password As String)
        If p_WaitForCompletion Then
            Enumerate(p_Domain, p_Server, p_Username, p_Password)
        Else
            Dim t As New Thread(Sub() Enumerate(p_Domain, p_Server, p_Username, p_Password))
            t.IsBackground = True
            t.Name = "ADEnumerator " & p_Domain
            t.Start()
        End If
    End Sub

    Private Sub Enumerate(ByVal p_Domain As String, ByVal p_Server As String, ByVal p_Username As String, ByVal p_Password As String)
        Try
            Dim lAD As New clsADaccess
            Dim lResult As String = lAD.EnumADComputers(p_Domain, p_Server, p_Username, p_Password)
            If lResult = "True" Then
                AddComputers(p_Domain, lAD.ADComputerList)
            Else
                clsUtils.LogToFile("EnumADComputers: " & lResult, "C:\ZendaVanErrors.txt")
            End If
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        Finally
            If m_Done IsNot Nothing Then m_Done.Invoke()
        End Try
    End Sub

    ''' <summary>
    ''' p_ComputerList holds clsADaccess' entries: LDAP path, name and operating system, split by
    ''' Chr(0); the name is taken from the path through clsAdEntry. A computer already under its unit
    ''' is not added twice.
    ''' </summary>
    Private Sub AddComputers(ByVal p_Domain As String, ByVal p_ComputerList As List(Of String))
        If m_Tree.InvokeRequired Then
            m_Tree.Invoke(New AddComputersDelegate(AddressOf AddComputers), New Object() {p_Domain, p_ComputerList})
            Exit Sub
        End If

        m_Tree.BeginUpdate()
        Try
            Dim lDomainNode As DevComponents.AdvTree.Node = FindOrAddNode(m_Tree.Nodes, "Domain:" & p_Domain.ToUpper, p_Domain)
            lDomainNode.Image = My.Resources.Globe.ToBitmap.GetThumbnailImage(16, 16, Nothing, Nothing)
            lDomainNode.Expanded = True

            For Each lItem In p_ComputerList
                Dim lParts() As String = Split(lItem, Chr(0))
                Dim lPath As String = lParts(0)
                Dim lDN As String = lPath.Substring(lPath.LastIndexOf("/") + 1)
                Dim lRDNs() As String = Split(lDN, ",")

                ' The computer's name from its "CN=" part, whatever case the server writes it in.
                Dim lEntry As New clsAdEntry(lRDNs(0), "computer", lPath)
                lEntry.Param1 = lParts(2)
                Dim lName As String = lEntry.ItemName

                ' The units between the computer and the domain, outermost first.
                Dim lParent As DevComponents.AdvTree.Node = lDomainNode
                For r As Integer = lRDNs.Length - 1 To 1 Step -1
                    If lRDNs(r).ToUpper.StartsWith("DC=") Then Continue For
                    Dim lUnitDN As String = String.Join(",", lRDNs, r, lRDNs.Length - r)
                    Dim lUnit As New clsAdEntry(lRDNs(r), If(lRDNs(r).ToUpper.StartsWith("OU="), "organizationalUnit", "container"), lUnitDN)
                    lParent = FindOrAddNode(lParent.Nodes, lUnitDN, lUnit.ItemName)
                    lParent.Tag = lUnit
                Next

                Dim lExisting As DevComponents.AdvTree.Node = Nothing
                For Each lNode As DevComponents.AdvTree.Node In lParent.Nodes
                    If lNode.Name = lName Then lExisting = lNode
                Next
                If lExisting Is Nothing Then
                    Dim lPC As New DevComponents.AdvTree.Node
                    lPC.Name = lName
                    lPC.Text = lName
                    lPC.Image = My.Resources.computer
                    lPC.CheckBoxVisible = True
                    lPC.TagString = "PC"
                    lPC.Tag = lEntry
                    lParent.Nodes.Add(lPC)
                End If
            Next
        Catch ex As Exception
            clsUtils.LogToFile(ex.ToString, "C:\ZendaVanErrors.txt")
        End Try
        m_Tree.EndUpdate()
    End Sub

    Private Function FindOrAddNode(ByVal p_Nodes As DevComponents.AdvTree.NodeCollection, ByVal p_Name As String, ByVal p_Text As String) As DevComponents.AdvTree.Node
        For Each lNode As DevComponents.AdvTree.Node In p_Nodes
            If lNode.Name = p_Name Then Return lNode
        Next
        Dim lNew As New DevComponents.AdvTree.Node
        lNew.Name = p_Name
        lNew.Text = p_Text
        lNew.CheckBoxVisible = True
        lNew.Expanded = True
        p_Nodes.Add(lNew)
        Return lNew
    End Function

    ''' <summary>
    ''' "LDAP://server/DC=part,DC=part" as clsADaccess builds it; no server binds to this computer.
    ''' </summary>
    Private Function LDAPPath(ByVal p_Domain As String, ByVal p_Server As String) As String
        Dim lParts() As String = Split(p_Domain, ".")
        For s As Integer = 0 To lParts.Length - 1
            lParts(s) = "DC=" & lParts(s)
        Next
        If p_Server <> "" Then p_Server = p_Server & "/"
        Return "LDAP://" & p_Server & Join(lParts, ",")
    End Function

End Class
