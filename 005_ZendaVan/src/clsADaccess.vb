' Queries Active Directory over LDAP for computer, printer and user objects and collects one text
' line per object into the public lists of the class. Each of the three Enum methods turns a
' dotted domain name into a DC= distinguished name, optionally prefixed with a server. It then
' opens a DirectoryEntry with the given credentials and runs a paged DirectorySearcher with an
' objectCategory filter. Results go into ADComputerList, ADPrinterList or ADUserList. Each method
' returns status text instead of throwing, and callers read the lists after checking that text.
Imports System
Imports System.Collections.Generic
Imports System.Security
Imports System.DirectoryServices

Public Class clsADaccess
    Public Sub New()
    End Sub
    Public Function EnumADComputers(ByVal pDomain As String, Optional ByVal pServer As String = "", Optional ByVal pusername As String = "", Optional ByVal ppassword As String = "") As String
        'returns "True" if worked or returns the error message
        Try
            ' Clearing first means that after the call ADComputerList holds only the computers
            ' from this run.
            Me.ADComputerList.Clear()
            Dim sDomainDn As String
            Dim entSearchRoot As DirectoryEntry
            Dim arrDomainParts() As String = Split(pDomain, ".")
            ' An empty domain stops before any search. The Boolean False is converted to the
            ' returned string "False", which callers can tell apart from "True".
            If pDomain = "" Then Return False
            Dim s As Integer
            For s = 0 To arrDomainParts.Length - 1
                arrDomainParts(s) = "DC=" & arrDomainParts(s)
            Next
            If pServer <> "" Then pServer = pServer & "/"
            sDomainDn = "LDAP://" & pServer & Join(arrDomainParts, ",")
            entSearchRoot = New DirectoryEntry(sDomainDn, pusername, ppassword)
            Using entSearchRoot
            Using searcher As DirectorySearcher = New DirectorySearcher(entSearchRoot)
            searcher.Filter = "(objectCategory=computer)"
            searcher.SizeLimit = 0
            ' A nonzero PageSize makes the search paged, so domains with more objects than one
            ' server reply holds are still returned in full; SizeLimit 0 sets no client-side cap.
            searcher.PageSize = 1000
            Dim name As String = ""
            Dim os As String = ""
            Using results As SearchResultCollection = searcher.FindAll()
            For Each result As SearchResult In results
                name = ""
                os = ""
                ' DirectoryEntry.Name comes back as "CN=name", so removing "CN=" leaves the bare
                ' computer name.
                name = Replace(result.GetDirectoryEntry.Name.ToString, "CN=", "")
                ' Computers with no OperatingSystem value keep os as an empty string.
                If (result.GetDirectoryEntry.Properties("OperatingSystem").Count > 0) Then
                    os = result.GetDirectoryEntry.Properties("OperatingSystem").Item(0)
                End If
                ' Each entry is LDAP path, name and OS separated by Chr(0), so readers split on
                ' that character to get the three fields.
                Me.ADComputerList.Add(result.Path & Chr(0) & name & Chr(0) & os)
            Next
            End Using
            End Using
            End Using
            Return "True"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Adds the first PrinterName value of each print queue to ADPrinterList. Unlike the computer
    ''' search, the list is not cleared here, so repeated calls append to earlier results.
    ''' </summary>
    Public Function EnumADPrinters(ByVal pDomain As String, Optional ByVal pServer As String = "", Optional ByVal pusername As String = "", Optional ByVal ppassword As String = "") As String
        'returns "True" if worked or returns the error message
        Try
            Dim sDomainDn As String
            Dim entSearchRoot As DirectoryEntry
            Dim arrDomainParts() As String = Split(pDomain, ".")
            If pDomain = "" Then Return False
            Dim s As Integer
            For s = 0 To arrDomainParts.Length - 1
                arrDomainParts(s) = "DC=" & arrDomainParts(s)
            Next
            If pServer <> "" Then pServer = pServer & "/"
            sDomainDn = "LDAP://" & pServer & Join(arrDomainParts, ",")
            entSearchRoot = New DirectoryEntry(sDomainDn, pusername, ppassword)
            Using entSearchRoot
            Using searcher As DirectorySearcher = New DirectorySearcher(entSearchRoot)
            searcher.Filter = "(objectCategory=printQueue)"
            searcher.SizeLimit = 0
            searcher.PageSize = 1000
            Using results As SearchResultCollection = searcher.FindAll()
            For Each result As SearchResult In results
                ' Each DirectoryEntry is disposed right after its printer name is read.
                Using entry As DirectoryEntry = result.GetDirectoryEntry
                Me.ADPrinterList.Add(entry.Properties("PrinterName")(0))
                End Using
            Next
            End Using
            End Using
            End Using
            Return "True"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function EnumADUsers(ByVal pDomain As String, Optional ByVal pServer As String = "", Optional ByVal pusername As String = "", Optional ByVal ppassword As String = "") As String
        'returns number of enumerated users or error text on error
        Try
            Dim sDomainDn As String
            Dim entSearchRoot As DirectoryEntry
            Dim arrDomainParts() As String = Split(pDomain, ".")
            ' Unlike the other two methods, an empty domain here returns the text "Empty Domain
            ' Name".
            If pDomain = "" Then Return "Empty Domain Name"
            Dim s As Integer
            For s = 0 To arrDomainParts.Length - 1
                arrDomainParts(s) = "DC=" & arrDomainParts(s)
            Next
            If pServer <> "" Then pServer = pServer & "/"
            sDomainDn = "LDAP://" & pServer & Join(arrDomainParts, ",")
            entSearchRoot = New DirectoryEntry(sDomainDn, pusername, ppassword)
            Using entSearchRoot
            Using searcher As DirectorySearcher = New DirectorySearcher(entSearchRoot)
            searcher.Filter = "(objectCategory=user)"
            searcher.SizeLimit = 0
            searcher.PageSize = 1000
            Dim lastname As String
            Dim firstname As String
            Dim username As String
            Dim v As String
            Dim ouname() As String
            Using results As SearchResultCollection = searcher.FindAll()
            For Each result As SearchResult In results
                lastname = "" : firstname = "" : username = "" : v = ""
                ' samaccountname is read for every user, while sn and givenname are read only when
                ' the search result has them; otherwise they stay empty.
                username = result.GetDirectoryEntry.Properties("samaccountname").Value
                If result.Properties.Contains("SN") Then
                    lastname = result.GetDirectoryEntry.Properties("sn").Value
                End If
                If result.Properties.Contains("givenname") Then
                    firstname = result.GetDirectoryEntry.Properties("givenname").Value
                End If
                ouname = Split(result.Path, ",")
                v = ""
                For e As Integer = 0 To ouname.Length - 1
                    If Left(ouname(e), 2) = "OU" Then
                        v = ouname(e)
                        Exit For
                    End If
                Next
                ' Each entry reads username|first last|OU; with both names missing, the middle
                ' field is a single space.
                Me.ADUserList.Add(username & "|" & firstname & " " & lastname & "|" & v)
            Next
            End Using
            End Using
            End Using
            ' The count covers the whole ADUserList, which this method never clears, so it
            ' includes entries from earlier calls.
            Return ADUserList.Count & " results"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Public result lists filled by the Enum methods and read directly by callers.
    ''' </summary>
    Public ADPrinterList As New List(Of String)
    Public ADUserList As New List(Of String)
    Public ADComputerList As New List(Of String)
End Class
