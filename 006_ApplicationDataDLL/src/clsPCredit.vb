' Keeps print-credit balances for users and per-page costs for printers in memory, loads them from
' and saves them to XML files under one folder, and answers requests to check or charge a print
' job. clsPCredit owns one clsUsers and one clsPrinters, passes the save folder and the
' application-data reference down to them, and re-raises their ErrorOccured events as its own. The
' expected order is construction, SetRefToApplicationData, LoadUsers and LoadPrinters, then
' GetMyCredits and PrintDocument calls, with SaveChanges writing back whichever list is marked
' dirty. A user's default credits, group list and weekly recharges come from the application
' data's groups, resolved by group priority. Errors are caught, turned into text and raised as
' events rather than thrown to callers. Option Compare Text makes the = and <> string comparisons
' in this file ignore case, so a colour mode of "Color" matches "COLOR" in PrintDocument.
Option Compare Text

Public Class clsPCredit

    ''' <summary>
    ''' Carries the full exception text. It is raised by LogError and also forwarded from both child
    ''' lists, so one handler on this object sees every error the credit system logs.
    ''' </summary>
    Public Event ErrorOccured(ByVal pEx As String)

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new list through a Load method or a
    ''' property setter moves the Handles wiring to the new object, and the old one stops forwarding
    ''' errors.
    ''' </summary>
    Private WithEvents m_Users As clsPCredit.clsUsers
    Private WithEvents m_Printers As clsPCredit.clsPrinters

    ''' <summary>
    ''' Used as a plain prefix: file paths are built as this value followed by Data\ and a file
    ''' name, so it must end with a path separator or be empty.
    ''' </summary>
    Private m_SaveFilesToFolder As String = ""
    Private m_RefToApplicationData As ApplicationDataDLL.clsApplicationData = Nothing

    ''' <summary>
    ''' The reference is passed on to the users list only, because printer pricing never reads group
    ''' data. Any exception is dropped without logging.
    ''' </summary>
    Public Sub SetRefToApplicationData(ByRef p_RefToApplicationData As ApplicationDataDLL.clsApplicationData)
        Try
            m_RefToApplicationData = p_RefToApplicationData
            If m_Users IsNot Nothing Then
                m_Users.SetRefToApplicationData(p_RefToApplicationData)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Setting either list here does not push this object's folder or application-data reference
    ''' into it, so the new list keeps whatever values it already had.
    ''' </summary>
    Public Property Printers() As clsPCredit.clsPrinters
        Get
            Return m_Printers
        End Get
        Set(ByVal Value As clsPCredit.clsPrinters)
            m_Printers = Value
        End Set
    End Property
    Public Property Users() As clsPCredit.clsUsers
        Get
            Return m_Users
        End Get
        Set(ByVal Value As clsPCredit.clsUsers)
            m_Users = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter passes the folder to both lists at once, so later saves from either list write
    ''' under the new folder.
    ''' </summary>
    Public Property SaveFilesToFolder() As String
        Get
            Return m_SaveFilesToFolder
        End Get
        Set(ByVal Value As String)
            m_SaveFilesToFolder = Value
            If m_Users IsNot Nothing Then
                m_Users.SaveFilesToFolder = Value
            End If
            If m_Printers IsNot Nothing Then
                m_Printers.SaveFilesToFolder = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each Save writes only when its own dirty flag is set. Users are saved before printers; an
    ''' exception in between is logged and skips the printers save for this call.
    ''' </summary>
    Public Sub SaveChanges()
        Try
            m_Users.Save()
            m_Printers.Save()
        Catch ex As Exception
            Try
                LogError(ex)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' An empty argument means read the users file from disk; a non-empty one is treated as XML
    ''' text already fetched. Passing Nothing throws on Length, and the error is logged with the
    ''' list left as it was.
    ''' </summary>
    Public Sub LoadUsers(ByVal p_DownloadedData As String)
        Try
            If p_DownloadedData.Length = 0 Then
                Try
                    If IO.File.Exists(m_SaveFilesToFolder & "Data\PCreditUsers.xml") = True Then
                        p_DownloadedData = ReadToOrWriteToTextFile(m_SaveFilesToFolder & "Data\PCreditUsers.xml", "", ReadOrWrite.Read, False)
                    Else
                        p_DownloadedData = ""
                    End If
                Catch ex As Exception
                    ' Rethrows to the outer handler, which logs it and stops the load.
                    Throw
                End Try
            End If

            ' The list is replaced with a fresh empty one before any parsing, so a missing file
            ' gives an empty list, and a parse failure on the next step also leaves the empty list
            ' in place of the previous users.
            m_Users = New clsPCredit.clsUsers(m_SaveFilesToFolder, m_RefToApplicationData)
            If p_DownloadedData.Length > 0 Then
                m_Users = CType(clsXMLSerialise.DeSerialise(p_DownloadedData, m_Users.GetType), clsPCredit.clsUsers)
            End If
            ' Whatever the XML held, the folder and application-data reference are set again from
            ' this object's fields, because later saves and group lookups read them from the list.
            m_Users.SetRefToApplicationData(m_RefToApplicationData)
            m_Users.SaveFilesToFolder = m_SaveFilesToFolder


        Catch ex As Exception
            Try
                LogError(ex)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as LoadUsers, with the printers file and no application-data reference.
    ''' An empty argument reads from disk, a missing file gives an empty list, and a parse failure
    ''' leaves the fresh empty list.
    ''' </summary>
    Public Sub LoadPrinters(ByVal p_DownloadedData As String)
        Try

            If p_DownloadedData.Length = 0 Then
                Try
                    If IO.File.Exists(m_SaveFilesToFolder & "Data\PCreditPrinters.xml") = True Then
                        p_DownloadedData = ReadToOrWriteToTextFile(m_SaveFilesToFolder & "Data\PCreditPrinters.xml", "", ReadOrWrite.Read, False)
                    Else
                        p_DownloadedData = ""
                    End If
                Catch ex As Exception
                    Throw
                End Try
            End If

            m_Printers = New clsPCredit.clsPrinters(m_SaveFilesToFolder)
            If p_DownloadedData.Length > 0 Then
                m_Printers = CType(clsXMLSerialise.DeSerialise(p_DownloadedData, m_Printers.GetType), clsPCredit.clsPrinters)
            End If
            m_Printers.SaveFilesToFolder = m_SaveFilesToFolder


        Catch ex As Exception
            Try
                LogError(ex)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Returns the user's balance, where -1 means unlimited, but also returns -1 for a blank name,
    ''' the SYSTEM account, the no-user marker text, and any error. An unknown user is added first,
    ''' which computes that user's groups and default credits. A known user only gets a group
    ''' refresh, when the comma-separated AD group string has changed.
    ''' </summary>
    Public Function GetMyCredits(ByVal p_Username As String, ByVal p_ADGroupsUserIsIn As String) As Integer
        Try
            If String.IsNullOrEmpty(p_Username) Then Return -1
            ' The SYSTEM check ignores case, while IndexOf for the marker text is case-sensitive.
            If String.Compare(p_Username, "SYSTEM", True) = 0 Or p_Username.IndexOf("No User Logged On") > -1 Then Return -1
            Dim l_Userdets As clsPCredit.clsUsers.clsUser = m_Users.GetUser(p_Username)
            If l_Userdets Is Nothing Then
                m_Users.AddOrUpdate(p_Username, p_ADGroupsUserIsIn)
                l_Userdets = m_Users.GetUser(p_Username)
                ' GetUser returns the object stored in the list, so reading Credits after
                ' AddOrUpdate gives the balance set by the default-credit step.
                Return l_Userdets.Credits
            Else
                m_Users.AddOrUpdate(p_Username, p_ADGroupsUserIsIn)
                Return l_Userdets.Credits
            End If
        Catch ex As Exception
            Try
                LogError(ex)
            Catch ex2 As Exception
            End Try
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Fields are joined with Chr(1) in the order flag, balance, cost, message, and a successful
    ''' reply ends with an empty message. For example, 50 credits with mono cost 2, 3 pages and 2
    ''' copies costs 12 and returns T, 38, 12. With p_QueryIfCanPrint set, the balance is not
    ''' charged and the reply reads T, 50, 12.
    ''' </summary>
    Public Function PrintDocument(ByVal p_Username As String, ByVal p_ComputerName As String, ByVal p_PrinterName As String, ByVal p_PrinterPath As String, ByVal p_Copies As Integer, ByVal p_Pages As Integer, ByVal p_DocumentName As String, ByVal p_ApplicationFrom As String, ByVal p_ColorOrMono As String, ByVal p_QueryIfCanPrint As Boolean) As String
        'Returns FALSE\1\1 - If can print, then 1st is TRUE, then Users existing credits, then the cost to print.
        'Returns FALSE\0\1\Message, if user dosen't exist, or printer can't be created.
        Try

            Dim l_UserDetails As clsPCredit.clsUsers.clsUser = m_Users.GetUser(p_Username)

            Dim l_PrinterNumber As Integer = -1
            If l_UserDetails Is Nothing Then
                ' An unknown user is refused here rather than added; only GetMyCredits creates
                ' user records.
                Return "F" & Chr(1) & "0" & Chr(1) & "0" & Chr(1) & "User doesn't exist on the Taltetra pCredit system. Please log back onto the computer."
            End If
            ' Zero pages or copies pass this check and cost nothing.
            If p_Pages < 0 Or p_Copies < 0 Then
                Return "F" & Chr(1) & l_UserDetails.Credits & Chr(1) & "0" & Chr(1) & "The number of pages or copies is not valid"
            End If
            ' Printers are matched by path, ignoring case. An unseen path is added with the
            ' default costs, so the first job on any new printer is priced at those defaults.
            Dim l_PrinterDetails As clsPCredit.clsPrinters.clsPrinter = m_Printers.GetPrinter(p_PrinterPath)
            If l_PrinterDetails Is Nothing Then
                ' Add returns the printer's index after the list has been re-sorted, so it can be
                ' used directly to index PrinterList.
                l_PrinterNumber = m_Printers.Add(p_PrinterName, p_PrinterPath)
                If l_PrinterNumber = -1 Then Return "F" & Chr(1) & "0" & Chr(1) & "0" & Chr(1) & "Printer doesn't exist and can't be created"
                l_PrinterDetails = m_Printers.PrinterList(l_PrinterNumber)
            End If
            Dim l_CostToPrint As Integer = 0
            Dim l_CanPrint As Boolean = True
            ' Any value other than COLOR, in any letter case, is priced and checked as mono.
            If p_ColorOrMono = "COLOR" Then
                ' A cost of -1 turns that mode off. This check comes before the unlimited-credit
                ' test, so even users with -1 credits are refused.
                If l_PrinterDetails.ColourCost = -1 Then
                    Return "F" & Chr(1) & l_UserDetails.Credits & Chr(1) & "0" & Chr(1) & "Colour printing is disabled on this printer"
                End If
            Else
                If l_PrinterDetails.MonoCost = -1 Then
                    Return "F" & Chr(1) & l_UserDetails.Credits & Chr(1) & "0" & Chr(1) & "Mono printing is disabled on this printer"
                End If
            End If

            ' For unlimited users the cost stays 0, so the reply reports cost 0 and the balance
            ' stays -1.
            If l_UserDetails.Credits = -1 Then
                l_CanPrint = True
            Else
                If p_ColorOrMono = "COLOR" Then
                    l_CostToPrint = p_Pages * p_Copies * l_PrinterDetails.ColourCost
                Else
                    l_CostToPrint = p_Pages * p_Copies * l_PrinterDetails.MonoCost
                End If

                ' An exact balance is enough: 12 credits against a cost of 12 leaves 0, which is
                ' not below 0, so the job is allowed.
                If ((l_UserDetails.Credits - l_CostToPrint) < 0) Then l_CanPrint = False
            End If
            If l_CanPrint Then
                If p_QueryIfCanPrint = False Then
                    ' The charge changes the stored user object directly. It reaches disk only
                    ' when a later save sees the dirty flag set on the next line.
                    l_UserDetails.Credits -= l_CostToPrint
                    m_Users.UsersNeedSaving = True
                End If
                Return "T" & Chr(1) & l_UserDetails.Credits & Chr(1) & l_CostToPrint & Chr(1)
            Else
                Return "F" & Chr(1) & l_UserDetails.Credits & Chr(1) & l_CostToPrint & Chr(1) & "You don't have enough credits to print"
            End If
        Catch ex As Exception
            Try
                LogError(ex)
            Catch ex2 As Exception
            End Try
        End Try
        ' Reached only after an exception has been caught and logged.
        Return "F" & Chr(1) & "0" & Chr(1) & "0" & Chr(1) & "An unknown error occured"
    End Function

    ''' <summary>
    ''' Any exception thrown by an event handler is swallowed, so logging can never fail a caller.
    ''' </summary>
    Public Sub LogError(ByVal ex As Exception)
        Try
            RaiseEvent ErrorOccured(ex.ToString)
        Catch ex2 As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds empty lists for the given folder. LoadUsers and LoadPrinters later replace them with
    ''' the saved data.
    ''' </summary>
    Public Sub New(ByVal p_SaveFileLocation As String, ByRef p_RefToApplicationData As clsApplicationData)
        m_RefToApplicationData = p_RefToApplicationData
        m_SaveFilesToFolder = p_SaveFileLocation
        m_Users = New clsPCredit.clsUsers(p_SaveFileLocation, m_RefToApplicationData)
        m_Printers = New clsPCredit.clsPrinters(p_SaveFileLocation)
    End Sub

    ''' <summary>
    ''' Both child handlers only re-raise, so listeners attach to this object alone.
    ''' </summary>
    Private Sub m_Users_ErrorOccured(ByVal pEx As String) Handles m_Users.ErrorOccured
        RaiseEvent ErrorOccured(pEx)
    End Sub

    Private Sub m_Printers_ErrorOccured(ByVal pEx As String) Handles m_Printers.ErrorOccured
        RaiseEvent ErrorOccured(pEx)
    End Sub

    ''' <summary>
    ''' Holds every user record and guards edits with a shared timed lock. It tracks unsaved changes
    ''' in a dirty flag and works out group membership, default credits, manual grants and scheduled
    ''' recharges from the application data's groups.
    ''' </summary>
    Public Class clsUsers

        Public Event ErrorOccured(ByVal pEx As String)
        ''' <summary>
        ''' Lookups scan the list linearly and ignore case, so they work in any order. The list is
        ''' sorted by name only when Save runs.
        ''' </summary>
        Private m_UserList As New List(Of clsPCredit.clsUsers.clsUser)
        Private m_UsersNeedSaving As Boolean = False

        Private m_SaveFilesToFolder As String = ""
        Private m_RefToApplicationData As ApplicationDataDLL.clsApplicationData = Nothing

        Public Property SaveFilesToFolder() As String
            Get
                Return m_SaveFilesToFolder
            End Get
            Set(ByVal Value As String)
                m_SaveFilesToFolder = Value
            End Set
        End Property

        Private Sub LogError(ByVal pEx As Exception)
            Try
                RaiseEvent ErrorOccured(pEx.ToString)
            Catch ex2 As Exception
            End Try
        End Sub

        Public Property UsersNeedSaving() As Boolean
            Get
                Return m_UsersNeedSaving
            End Get
            Set(ByVal Value As Boolean)
                m_UsersNeedSaving = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the live list, so edits made through it skip both the lock and the
        ''' dirty flag.
        ''' </summary>
        Public Property UsersList() As List(Of clsPCredit.clsUsers.clsUser)
            Get
                Return m_UserList
            End Get
            Set(ByVal Value As List(Of clsPCredit.clsUsers.clsUser))
                m_UserList = Value
            End Set
        End Property

        ''' <summary>
        ''' Group sync, default credits and recharges all read groups through this reference. Group
        ''' sync does nothing without it; the other two throw, log and fail.
        ''' </summary>
        Public Sub SetRefToApplicationData(ByRef p_RefToApplicationData As ApplicationDataDLL.clsApplicationData)
            m_RefToApplicationData = p_RefToApplicationData
        End Sub


        ''' <summary>
        ''' Each method that edits or walks the list takes this object through modTimeLock.TimedLock
        ''' inside a Using block, which releases it on exit. AddOrUpdate calls the group and
        ''' default-credit methods while holding it, and they take it again, so the lock must allow
        ''' the same thread to re-enter.
        ''' </summary>
        Private m_UserLockObject As Object = New Object()
        ''' <summary>
        ''' A new name gets a record, its group list and its default credits. An existing name only
        ''' has its AD groups replaced and its group list rebuilt, and only when the new string is
        ''' non-empty and differs ignoring case; its credits are never reset here. Returns False for
        ''' a blank name or an error.
        ''' </summary>
        Public Function AddOrUpdate(ByVal p_Username As String, ByVal p_ADGroups As String) As Boolean
            Try
                If String.IsNullOrEmpty(p_Username) Then Return False
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    Dim l_UserLocation As Integer = FindUser(p_Username)
                    If l_UserLocation = -1 Then
                        Dim l_Userdets As New clsPCredit.clsUsers.clsUser
                        l_Userdets.Username = p_Username
                        l_Userdets.ADGroupsIn = p_ADGroups
                        m_UsersNeedSaving = True
                        m_UserList.Add(l_Userdets)
                        ' Both helpers locate the user by name, which is why the record is added
                        ' to the list before they run.
                        SynchroniseWithTaltetraGroups(p_Username)
                        SetDefaultCreditsForUser(p_Username)
                        l_Userdets = Nothing
                        m_UsersNeedSaving = True
                    Else
                        ' An empty group string leaves the stored groups untouched, so callers
                        ' without group data cannot wipe a user's membership.
                        If p_ADGroups.Length <> 0 Then
                            If String.Compare(m_UserList(l_UserLocation).ADGroupsIn, p_ADGroups, True) <> 0 Then
                                'This next line sets the new user-groups for the user
                                m_UserList(l_UserLocation).ADGroupsIn = p_ADGroups
                                SynchroniseWithTaltetraGroups(p_Username)
                                m_UsersNeedSaving = True
                            End If
                        End If
                    End If
                End Using
                Return True
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns True and marks the list dirty even when the name is not found. Errors return
        ''' False without being logged.
        ''' </summary>
        Public Function Remove(ByVal p_Username As String) As Boolean
            Try
                If String.IsNullOrEmpty(p_Username) Then Return False
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    Dim l_UserLocation As Integer = FindUser(p_Username)
                    If l_UserLocation <> -1 Then m_UserList.RemoveAt(l_UserLocation)
                    m_UsersNeedSaving = True
                    Return True
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Compares names ignoring case and puts Nothing entries first. Any exception counts as
        ''' equal, so sorting never fails because of one bad record.
        ''' </summary>
        Private Function SortUsers(ByVal x As clsPCredit.clsUsers.clsUser, ByVal y As clsPCredit.clsUsers.clsUser) As Integer
            Try
                If x Is Nothing Then
                    If y Is Nothing Then
                        ' If x is Nothing and y is Nothing, they're
                        ' equal. 
                        Return 0
                    Else
                        ' If x is Nothing and y is not Nothing, y
                        'is greater. 
                        Return -1
                    End If
                Else
                    ' If x is not Nothing...
                    '
                    If y Is Nothing Then
                        ' ...and y is Nothing, x is greater.
                        Return 1
                    Else
                        ' ...and y is not Nothing, compare the 
                        ' user names of the two users.
                        '
                        Return String.Compare(x.Username, y.Username, True)
                    End If
                End If
            Catch
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Serialises the whole object, including the list. An empty string means failure, and Save
        ''' uses this to avoid writing an empty file.
        ''' </summary>
        Public Function GetUsersAsStringSerialised() As String
            Try
                Return clsXMLSerialise.Serialise(Me)
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Unsaved changes are written first, and the list is sorted as part of that save, so
        ''' records come out in name order rather than request order. Each match is the name,
        ''' Chr(2), the credits, then Chr(1). A non-empty name list takes precedence over the group
        ''' name; when both are empty the result is empty.
        ''' </summary>
        Public Function GetUsersAsStringNonSerialised(ByVal p_ForGroupName As String, ByVal p_ForWhichUsersSplitByChr1 As String) As String
            Try
                If m_UsersNeedSaving Then Save()

                Dim l_StrBack As New Text.StringBuilder

                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    If p_ForWhichUsersSplitByChr1.Length > 0 Then
                        ' A name given twice in the request is output twice, because every
                        ' requested name is tested against every user.
                        Dim l_UserNamesSplit() As String = p_ForWhichUsersSplitByChr1.Split(Chr(1))
                        For l_upcount = 0 To m_UserList.Count - 1
                            For l_Counter = 0 To l_UserNamesSplit.Length - 1
                                If String.Compare(l_UserNamesSplit(l_Counter), m_UserList(l_upcount).Username, True) = 0 Then
                                    l_StrBack.Append(m_UserList(l_upcount).UserDetailsAsStringNonSerialised(Chr(2)))
                                    l_StrBack.Append(Chr(1))
                                End If
                            Next
                        Next
                    ElseIf p_ForGroupName.Length > 0 Then
                        For l_upcount = 0 To m_UserList.Count - 1
                            ' Matches against the stored group list, so the result is only as
                            ' current as the last group sync.
                            For l_Counter = 0 To m_UserList(l_upcount).TaltetraGroupsIn.Count - 1
                                If String.Compare(p_ForGroupName, m_UserList(l_upcount).TaltetraGroupsIn(l_Counter), True) = 0 Then
                                    l_StrBack.Append(m_UserList(l_upcount).UserDetailsAsStringNonSerialised(Chr(2)))
                                    l_StrBack.Append(Chr(1))
                                End If
                            Next
                        Next
                    End If
                End Using
                Return l_StrBack.ToString()
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the index of the first name match ignoring case, or -1. It takes no lock itself;
        ''' its callers already hold it.
        ''' </summary>
        Private Function FindUser(ByVal p_Username As String) As Integer
            Try
                For l_Counter = 0 To m_UserList.Count - 1
                    If String.Compare(p_Username, m_UserList.Item(l_Counter).Username, True) = 0 Then Return l_Counter
                Next
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
            Return -1
        End Function
        ''' <summary>
        ''' Returns the stored object itself, not a copy, so changes made to it, such as the charge
        ''' in PrintDocument, change the list directly. It takes no lock.
        ''' </summary>
        Public Function GetUser(ByVal p_Username As String) As clsPCredit.clsUsers.clsUser
            Try
                For l_Counter = 0 To m_UserList.Count - 1
                    If String.Compare(p_Username, m_UserList.Item(l_Counter).Username, True) = 0 Then Return m_UserList.Item(l_Counter)
                Next
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' A failed sort is ignored and the write still runs, with the records in their existing
        ''' order.
        ''' </summary>
        Public Sub Save()
            If m_UsersNeedSaving = False Then Exit Sub
            ' The flag is cleared before writing, and set again if the write fails.
            m_UsersNeedSaving = False

            Try
                'Sort the users here
                Dim myComparison2 As System.Comparison(Of clsPCredit.clsUsers.clsUser) = AddressOf SortUsers
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    m_UserList.Sort(myComparison2)
                End Using
                myComparison2 = Nothing
            Catch

            End Try
            Try
                ' Serialising and writing under one lock means the file matches a single
                ' consistent state of the list.
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    ' A failed serialise gives an empty string, which is not written over the file.
                    Dim serialised As String = GetUsersAsStringSerialised()
                    If (serialised.Length > 0) Then
                        ReadToOrWriteToTextFile(m_SaveFilesToFolder & "Data\PCreditUsers.xml", serialised, ReadOrWrite.WriteNew, False)
                    End If
                End Using
            Catch ex As Exception
                ' Setting the flag again makes the next Save retry the write.
                m_UsersNeedSaving = True
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Leaves the folder empty and no reference set; LoadUsers sets both right after
        ''' deserialising.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal p_SaveFilesToFolder As String, ByRef p_RefToApplicationData As clsApplicationData)
            m_SaveFilesToFolder = p_SaveFilesToFolder
            m_RefToApplicationData = p_RefToApplicationData
        End Sub

        ''' <summary>
        ''' Rebuilds the group-name list for one user or, with an empty name, for all users. Each
        ''' list is cleared first, then refilled with the name of every non-personal group of the
        ''' three user-facing types that reports the user as a member. Membership is tested from the
        ''' user's comma-separated AD groups. The list is always marked dirty afterwards.
        ''' </summary>
        Public Sub SynchroniseWithTaltetraGroups(Optional ByVal p_OnlySynchroniseTheFollowingUser As String = "")
            Try
                If m_RefToApplicationData Is Nothing Then Exit Sub
                Dim l_GroupCount As Integer = 0
                Dim l_UserGroupLoopCount As Integer = 0
                Dim l_SynchroniseThisUser As Boolean = False
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    For l_userCount As Integer = 0 To m_UserList.Count - 1
                        l_SynchroniseThisUser = False
                        If p_OnlySynchroniseTheFollowingUser.Length = 0 Then
                            l_SynchroniseThisUser = True
                        ElseIf String.Compare(p_OnlySynchroniseTheFollowingUser, m_UserList(l_userCount).Username, True) = 0 Then
                            l_SynchroniseThisUser = True
                        End If

                        If l_SynchroniseThisUser Then
                            m_UserList(l_userCount).TaltetraGroupsIn.Clear()
                            ' In single-user mode the scan stops at the first name match, since
                            ' AddOrUpdate never stores two records for one name.
                            If p_OnlySynchroniseTheFollowingUser.Length > 0 Then Exit For
                        End If
                    Next
                    For l_GroupCount = 0 To m_RefToApplicationData.Groups.GroupsList.Count - 1
                        Dim l_GroupObject As clsApplicationData.clsGroups.clsGroup = m_RefToApplicationData.Groups.GroupsList(l_GroupCount)
                        Dim l_GroupType As GroupType = l_GroupObject.GroupNameAndType.GroupType
                        If l_GroupObject.PersonalGroup Then
                            'We do nothing as this group is for the specific person only.
                            'This means the PCredit system manages the 'GROUP- Username of user' and you have to go into the groups and specify which user has this which cols seen etc.
                            'Same with logon group.
                        Else
                            ' Only these three group types are treated as user groups; any other
                            ' type is never added to a user's list.
                            If l_GroupType = GroupType.EntireNetwork Or l_GroupType = GroupType.BuiltinUserGroup Or l_GroupType = GroupType.UserGroup Then
                                For l_userCount As Integer = 0 To m_UserList.Count - 1
                                    l_SynchroniseThisUser = False
                                    If p_OnlySynchroniseTheFollowingUser.Length = 0 Then
                                        l_SynchroniseThisUser = True
                                    ElseIf String.Compare(p_OnlySynchroniseTheFollowingUser, m_UserList(l_userCount).Username, True) = 0 Then
                                        l_SynchroniseThisUser = True
                                    End If

                                    If l_SynchroniseThisUser Then
                                        ' ADGroupsIn is split on commas, so an empty string gives
                                        ' one empty entry rather than an empty list.
                                        If l_GroupObject.isUserInGroup("", m_UserList(l_userCount).Username, New List(Of String)(m_UserList(l_userCount).ADGroupsIn.Split(Chr(44))), Nothing, Nothing, "", "", "", "", "", "", "") Then
                                            m_UserList(l_userCount).TaltetraGroupsIn.Add(l_GroupObject.GroupNameAndType.GroupName)
                                            ' This leaves only the user loop, so the same user is
                                            ' still tested against the remaining groups.
                                            If p_OnlySynchroniseTheFollowingUser.Length > 0 Then Exit For
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    Next

                    m_UsersNeedSaving = True
                End Using
            Catch ex As Exception
                Me.LogError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites the balance of each chosen user with a default taken from every group that
        ''' applies. A higher group priority wins, and a tie keeps the larger value. For example,
        ''' Low groups of 50 and 100 and a High group of 20 give 20. A default of -1 is treated as
        ''' 99999999, so unlimited beats any number at the same priority, and it becomes -1 again at
        ''' the end.
        ''' </summary>
        Public Function SetDefaultCreditsForUser(Optional ByVal p_Username_Blank_For_All_Users As String = "") As Boolean
            Try
                Dim l_TempCredit As Integer = -2
                Dim l_UserGroupsTests As Boolean = False
                Dim l_CurrentGroupPriority As GroupPriorityType = GroupPriorityType.Low
                Dim l_CurrentCredits As Integer = 0
                Dim l_CreditGroupAppliesToUser As Boolean = False

                Dim l_UserLoopCount As Integer = 0
                Dim l_GroupLoopCount As Integer = 0

                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    For l_UserLoopCount = 0 To m_UserList.Count - 1
                        l_UserGroupsTests = False
                        If p_Username_Blank_For_All_Users.Length = 0 Then
                            l_UserGroupsTests = True
                        Else
                            If String.Compare(m_UserList(l_UserLoopCount).Username, p_Username_Blank_For_All_Users, True) = 0 Then l_UserGroupsTests = True
                        End If
                        If l_UserGroupsTests Then
                            l_TempCredit = -2
                            l_CurrentGroupPriority = GroupPriorityType.Low
                            ' Personal groups are not skipped here, unlike in
                            ' SynchroniseWithTaltetraGroups. If no application data reference is
                            ' set, this access throws, the error is logged and False is returned.
                            For l_CountGroups As Integer = 0 To m_RefToApplicationData.Groups.GroupsList.Count - 1
                                Dim l_GroupObject As clsApplicationData.clsGroups.clsGroup = m_RefToApplicationData.Groups.GroupsList(l_CountGroups)
                                Dim l_GroupType As GroupType = l_GroupObject.GroupNameAndType.GroupType
                                l_GroupType = l_GroupObject.GroupNameAndType.GroupType

                                l_CreditGroupAppliesToUser = False


                                ' EntireNetwork groups apply to everyone without a membership
                                ' test.
                                If l_GroupType = GroupType.EntireNetwork Then
                                    l_CreditGroupAppliesToUser = True
                                ElseIf l_GroupType = GroupType.BuiltinUserGroup Or l_GroupType = GroupType.UserGroup Then
                                    If l_GroupObject.isUserInGroup("", m_UserList(l_UserLoopCount).Username, New List(Of String)(m_UserList(l_UserLoopCount).ADGroupsIn.Split(Chr(44))), Nothing, Nothing, "", "", "", "", "", "", "") Then
                                        l_CreditGroupAppliesToUser = True
                                    End If
                                End If

                                If l_CreditGroupAppliesToUser Then

                                    l_CurrentCredits = l_GroupObject.pCreditDefaultCredits
                                    ' The sentinel lets unlimited win the numeric comparison
                                    ' below. Any finite default at least this large would also
                                    ' come out as -1.
                                    If l_CurrentCredits = -1 Then l_CurrentCredits = 99999999

                                    ' The running priority starts at Low and -2 is below any real
                                    ' default, so the first applicable group at Low or above is
                                    ' always taken.
                                    If l_GroupObject.GroupPriority = l_CurrentGroupPriority Then
                                        If l_TempCredit < l_CurrentCredits Then
                                            l_CurrentGroupPriority = l_GroupObject.GroupPriority
                                            l_TempCredit = l_CurrentCredits
                                        End If
                                    ElseIf l_GroupObject.GroupPriority > l_CurrentGroupPriority Then
                                        l_CurrentGroupPriority = l_GroupObject.GroupPriority
                                        l_TempCredit = l_CurrentCredits
                                    End If

                                End If
                            Next

                            If l_TempCredit = 99999999 Then l_TempCredit = -1
                            ' -2 means no group applied, so such users get 0 credits.
                            If l_TempCredit = -2 Then l_TempCredit = 0
                            ' The Credits setter caps values above 99999, while -1 passes through
                            ' unchanged.
                            m_UserList(l_UserLoopCount).Credits = l_TempCredit
                            m_UsersNeedSaving = True
                        End If
                    Next
                End Using
                Return True
            Catch ex As Exception
                Me.LogError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Matches users through their stored group list. With append set, an unlimited user is
        ''' first turned into 0 and then credited, so 10 plus 5 gives 15 and -1 plus 5 gives 5.
        ''' Without append, the value replaces the balance, so -1 grants unlimited credits.
        ''' Appending -1 is refused with False. Returns True even when no user matched.
        ''' </summary>
        Public Function GiveCreditsToGroup(ByVal p_Group As String, ByVal p_NumOfCredits As Integer, ByVal p_AppendToExistingCredits As Boolean) As Boolean
            Try
                If p_NumOfCredits = -1 And p_AppendToExistingCredits = True Then Return False
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    For l_UserCounter = 0 To m_UserList.Count - 1
                        For l_GroupCounter As Integer = 0 To m_UserList(l_UserCounter).TaltetraGroupsIn.Count - 1
                            If String.Compare(m_UserList(l_UserCounter).TaltetraGroupsIn(l_GroupCounter), p_Group, True) = 0 Then
                                If p_AppendToExistingCredits Then
                                    If m_UserList(l_UserCounter).Credits = -1 Then m_UserList(l_UserCounter).Credits = 0
                                    m_UserList(l_UserCounter).Credits += p_NumOfCredits
                                Else
                                    m_UserList(l_UserCounter).Credits = p_NumOfCredits
                                End If
                                m_UsersNeedSaving = True
                                ' Stops after the first matching entry, so a group listed twice
                                ' for one user is only credited once.
                                Exit For
                            End If
                        Next
                    Next
                End Using
                Return True
            Catch ex As Exception
                Me.LogError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Grants credits to one named user or, with an empty name, to all users, following the
        ''' same append rules as the group version. Returns the new balance of the last user
        ''' matched, or -2 when appending -1 is refused, when no user matches, or on error.
        ''' Appending 20 to 99990 gives 99999 because of the Credits cap.
        ''' </summary>
        Public Function GiveCreditsToUser(ByVal p_User_Blank_For_All_Users As String, ByVal p_NumOfCredits As Integer, ByVal p_AppendToExistingCredits As Boolean) As Integer
            Try
                ' Assigning to the function name sets the value returned by the later Return
                ' statements.
                GiveCreditsToUser = -2
                If p_NumOfCredits = -1 And p_AppendToExistingCredits = True Then Return GiveCreditsToUser
                Dim l_UserGroupsTests As Boolean = False
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    For l_UserCounter = 0 To m_UserList.Count - 1

                        l_UserGroupsTests = False
                        If p_User_Blank_For_All_Users.Length = 0 Then
                            l_UserGroupsTests = True
                        Else
                            If String.Compare(m_UserList(l_UserCounter).Username, p_User_Blank_For_All_Users, True) = 0 Then l_UserGroupsTests = True
                        End If
                        If l_UserGroupsTests Then

                            If p_AppendToExistingCredits Then
                                If m_UserList(l_UserCounter).Credits = -1 Then m_UserList(l_UserCounter).Credits = 0
                                m_UserList(l_UserCounter).Credits += p_NumOfCredits
                            Else
                                m_UserList(l_UserCounter).Credits = p_NumOfCredits
                            End If
                            m_UsersNeedSaving = True
                            GiveCreditsToUser = m_UserList(l_UserCounter).Credits

                        End If
                    Next
                    Return GiveCreditsToUser
                End Using
            Catch ex As Exception
                Me.LogError(ex)
                Return -2
            End Try
        End Function

        ''' <summary>
        ''' For each user with a limited balance, works out today's recharge amount and the highest
        ''' balance allowed from the groups, then applies both. Returns a short trail of progress
        ''' text; on error, the trail shows how far the method got before the exception was logged.
        ''' </summary>
        Public Function AutoRechargeCreditsNow() As String

            Dim l_Debug As String = "AutoRechargeCreditsNow, "

            Dim l_Amount As Integer = 0
            Dim l_MaximumCredits As Integer = 0
            Dim l_Group As clsApplicationData.clsGroups.clsGroup
            Dim l_GroupsUserIsntFoundIn As Integer = 0
            Dim l_GroupType As GroupType
            Dim l_UserGroupsTests As Boolean = False
            Dim l_ForUserCounterCount As Integer = 0
            Dim l_GroupLoopCount As Integer = 0

            Try
                ' DayOfWeek counts Sunday as 0, so this gives 1 for Sunday through 7 for Saturday.
                ' Monday gives 2, and it matches a group whose recharge day is 2.
                Dim l_DayOfTheWeek As Integer = Now.DayOfWeek + 1

                ' Plain assignment restarts the trail, so the returned text begins with the day
                ' number.
                l_Debug = "Day of week is " & l_DayOfTheWeek & ", "

                Dim l_CurrentAmount As Integer = 0
                Dim l_CurrentMaximumCredits As Integer = 0

                Dim l_EntireNetworkAmount As Integer = 0
                Dim l_EntireNetworkMaximumCredits As Integer = 0

                Dim l_CurrentGroupPriorityForAmount As GroupPriorityType = GroupPriorityType.Low
                Dim l_CurrentGroupPriorityForMaxCreds As GroupPriorityType = GroupPriorityType.Low
                Dim l_EntireNetworkCurrentGroupPriority As GroupPriorityType = GroupPriorityType.Low

                Dim l_SetToDefault As Boolean = False
                Dim l_GroupIsActive As Boolean = False


                l_Debug &= "Attempting to get lock, "
                Using l_TimedLock As modTimeLock.TimedLock = modTimeLock.TimedLock.Lock(m_UserLockObject, 20)
                    l_Debug &= "Got Lock, "
                    For l_UserCounter As Integer = 0 To m_UserList.Count - 1
                        l_CurrentAmount = 0
                        l_EntireNetworkAmount = 0
                        l_MaximumCredits = 0
                        l_EntireNetworkMaximumCredits = 0
                        l_CurrentGroupPriorityForAmount = GroupPriorityType.Low
                        l_CurrentGroupPriorityForMaxCreds = GroupPriorityType.Low
                        ' Unlimited users never receive recharges and are left at -1.
                        If m_UserList(l_UserCounter).Credits = -1 Then Continue For

                        For l_CheckUserAgainstGroups As Integer = 0 To m_RefToApplicationData.Groups.GroupsList.Count - 1
                            l_GroupIsActive = True
                            l_Group = m_RefToApplicationData.Groups.GroupsList(l_CheckUserAgainstGroups)
                            l_GroupType = l_Group.GroupNameAndType.GroupType

                            'Is the group active?
                            If l_Group.pCreditRechargeOn = -1 Then
                                l_GroupIsActive = False
                            Else
                                If l_Group.pCreditRechargeOn <> 0 Then
                                    If l_Group.pCreditRechargeOn <> l_DayOfTheWeek Then
                                        l_GroupIsActive = False
                                    End If
                                End If
                            End If

                            'Whats the highest amount and is this group active
                            If l_GroupType = GroupType.EntireNetwork Then
                                ' When several EntireNetwork groups are active, the last one in
                                ' the group list sets the amount, the cap and the priority.
                                If l_GroupIsActive Then
                                    l_EntireNetworkAmount = l_Group.pCreditRechargeAmount
                                    l_EntireNetworkMaximumCredits = l_Group.pCreditRechargeToMaximum
                                    l_EntireNetworkCurrentGroupPriority = l_Group.GroupPriority
                                    If l_EntireNetworkMaximumCredits = -1 Then l_EntireNetworkMaximumCredits = 99999999
                                End If
                            ElseIf l_GroupType = GroupType.BuiltinUserGroup Or l_GroupType = GroupType.UserGroup Then
                                'Is the user in this group
                                If l_Group.isUserInGroup("", m_UserList(l_UserCounter).Username, New List(Of String)(m_UserList(l_UserCounter).ADGroupsIn.Split(Chr(44))), Nothing, Nothing, "", "", "", "", "", "", "") Then
                                    'Get the amount
                                    If l_GroupIsActive Then
                                        ' Same priority keeps the larger amount and higher
                                        ' priority replaces it, just as in
                                        ' SetDefaultCreditsForUser, but only active groups count
                                        ' toward the amount.
                                        If l_Group.GroupPriority = l_CurrentGroupPriorityForAmount Then
                                            If l_CurrentAmount < l_Group.pCreditRechargeAmount Then
                                                l_CurrentAmount = l_Group.pCreditRechargeAmount
                                                l_CurrentGroupPriorityForAmount = l_Group.GroupPriority
                                            End If
                                        ElseIf l_Group.GroupPriority > l_CurrentGroupPriorityForAmount Then
                                            l_CurrentAmount = l_Group.pCreditRechargeAmount
                                            l_CurrentGroupPriorityForAmount = l_Group.GroupPriority
                                        End If
                                    End If


                                    'Regardless if group is active now or not, check if this group allows the most. Set to 99999999 is set to unlimited
                                    l_CurrentMaximumCredits = l_Group.pCreditRechargeToMaximum
                                    ' Caps use the same unlimited sentinel as default credits, so
                                    ' a -1 cap wins ties and is turned back into -1 after the
                                    ' merge.
                                    If l_CurrentMaximumCredits = -1 Then l_CurrentMaximumCredits = 99999999
                                    If l_Group.GroupPriority = l_CurrentGroupPriorityForMaxCreds Then
                                        If l_MaximumCredits < l_CurrentMaximumCredits Then
                                            l_MaximumCredits = l_CurrentMaximumCredits
                                            l_CurrentGroupPriorityForMaxCreds = l_Group.GroupPriority
                                        End If
                                    ElseIf l_Group.GroupPriority > l_CurrentGroupPriorityForMaxCreds Then
                                        l_MaximumCredits = l_CurrentMaximumCredits
                                        l_CurrentGroupPriorityForMaxCreds = l_Group.GroupPriority
                                    End If

                                End If
                            End If
                        Next

                        'We know the users highest amount
                        'We have to know if the entire network group applys and overrides this.
                        If l_EntireNetworkCurrentGroupPriority > l_CurrentGroupPriorityForAmount Then
                            l_CurrentAmount = l_EntireNetworkAmount
                        ElseIf l_EntireNetworkCurrentGroupPriority = l_CurrentGroupPriorityForAmount Then
                            If l_EntireNetworkAmount > l_CurrentAmount Then l_CurrentAmount = l_EntireNetworkAmount
                        End If

                        'We know the users biggest credits
                        'Now compare it with if the entire network group applys and overrides the max allowed again
                        If l_EntireNetworkCurrentGroupPriority > l_CurrentGroupPriorityForMaxCreds Then
                            l_MaximumCredits = l_EntireNetworkMaximumCredits
                        ElseIf l_EntireNetworkCurrentGroupPriority = l_CurrentGroupPriorityForMaxCreds Then
                            If l_EntireNetworkMaximumCredits > l_MaximumCredits Then l_MaximumCredits = l_EntireNetworkMaximumCredits
                        End If

                        'We have the user, he wants x amount of credits, is he already with or over his max allowed?
                        If l_MaximumCredits = 99999999 Then l_MaximumCredits = -1

                        If l_MaximumCredits = -1 Then
                            'Unlimited
                            m_UserList(l_UserCounter).Credits += l_CurrentAmount
                        ElseIf (m_UserList(l_UserCounter).Credits + l_CurrentAmount) <= l_MaximumCredits Then
                            'Add them
                            m_UserList(l_UserCounter).Credits += l_CurrentAmount
                        Else
                            If m_UserList(l_UserCounter).Credits < l_MaximumCredits Then m_UserList(l_UserCounter).Credits = l_MaximumCredits
                        End If

                        ' The list is marked dirty for every limited user, even when the balance
                        ' did not change.
                        m_UsersNeedSaving = True

                    Next
                End Using
                Return l_Debug
            Catch ex As Exception
                Me.LogError(ex)
                Return l_Debug
            End Try
        End Function

        ''' <summary>
        ''' One user's record. Credits of -1 means unlimited. ADGroupsIn holds the comma-separated
        ''' directory groups, and the group-name list holds the results of the last sync.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1034:NestedTypesShouldNotBeVisible")> _
        Public Class clsUser
            Private m_Username As String = ""
            Private m_Credits As Integer = 0
            Private m_ADGroupsIn As String = ""
            Private m_TaltetraGroupsIn As New List(Of String)

            Public Sub New()
            End Sub

            Public Property ADGroupsIn() As String
                Get
                    Return m_ADGroupsIn
                End Get
                Set(ByVal Value As String)
                    m_ADGroupsIn = Value
                End Set
            End Property
            Public Property TaltetraGroupsIn() As List(Of String)
                Get
                    Return m_TaltetraGroupsIn
                End Get
                Set(ByVal Value As List(Of String))
                    m_TaltetraGroupsIn = Value
                End Set
            End Property
            Public Property Username() As String
                Get
                    Return m_Username
                End Get
                Set(ByVal Value As String)
                    m_Username = Value
                End Set
            End Property
            Public Property Credits() As Integer
                Get
                    Return m_Credits
                End Get
                Set(ByVal Value As Integer)
                    m_Credits = Value
                    ' Only the upper end is capped: 120000 is stored as 99999, while -1 and other
                    ' negatives are stored as given.
                    If m_Credits > 99999 Then m_Credits = 99999
                End Set
            End Property

            ''' <summary>
            ''' Joins name and credits with the given separator, for example bob, then the
            ''' separator, then 10.
            ''' </summary>
            Public ReadOnly Property UserDetailsAsStringNonSerialised(ByVal p_SplitChar As String) As String
                Get
                    Return m_Username & p_SplitChar & m_Credits
                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Holds the known printers, matched by path ignoring case and sorted by name whenever one is
    ''' added. A cost of -1 turns a mode off. Both costs at -2 mark a placeholder that a later add
    ''' may fill, or that ModifyPrinter removes when asked to. Each printer carries a modified mark,
    ''' so only changed entries need to be exported.
    ''' </summary>
    Public Class clsPrinters

        Public Event ErrorOccured(ByVal pEx As String)

        Private m_SaveFilesToFolder As String = ""
        Public Property SaveFilesToFolder() As String
            Get
                Return m_SaveFilesToFolder
            End Get
            Set(ByVal Value As String)
                m_SaveFilesToFolder = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the users list, exceptions thrown by handlers escape here; each caller wraps this
        ''' call in its own empty catch.
        ''' </summary>
        Private Sub LogError(ByVal pEx As Exception)
            RaiseEvent ErrorOccured(pEx.ToString)
        End Sub

        Public Sub New()

        End Sub

        Public Sub New(ByVal p_SaveFilesToFolder As String)
            m_SaveFilesToFolder = p_SaveFilesToFolder
        End Sub

        Private m_PrinterList As New List(Of clsPrinters.clsPrinter)
        Private m_PrintersNeedSaving As Boolean = False

        ''' <summary>
        ''' These defaults fill in any -1 argument passed to the Add overload that takes a name and
        ''' path.
        ''' </summary>
        Private m_DefaultFloodProtectTime As Integer = 10
        Private m_DefaultMonoCost As Integer = 1
        Private m_DefaultColourCost As Integer = 1

        Public ReadOnly Property PrintersNeedSaving() As Boolean
            Get
                Return m_PrintersNeedSaving
            End Get
        End Property

        Public Property DefaultFloodProtectTime() As Integer
            Get
                Return m_DefaultFloodProtectTime
            End Get
            Set(ByVal Value As Integer)
                m_DefaultFloodProtectTime = Value
            End Set
        End Property
        Public Property DefaultMonoCost() As Integer
            Get
                Return m_DefaultMonoCost
            End Get
            Set(ByVal Value As Integer)
                m_DefaultMonoCost = Value
            End Set
        End Property
        Public Property DefaultColourCost() As Integer
            Get
                Return m_DefaultColourCost
            End Get
            Set(ByVal Value As Integer)
                m_DefaultColourCost = Value
            End Set
        End Property
        Public Property PrinterList() As List(Of clsPrinters.clsPrinter)
            Get
                Return m_PrinterList
            End Get
            Set(ByVal Value As List(Of clsPrinters.clsPrinter))
                m_PrinterList = Value
            End Set
        End Property
        ''' <summary>
        ''' A -1 argument means use the default, so this overload cannot create a printer with a
        ''' mode turned off. With the defaults 1, 1 and 10, a new path gets mono 1, colour 1 and
        ''' flood 10. Returns the path's index after sorting, or -1 on error. When the path already
        ''' exists and is not a placeholder, nothing changes and its current index is returned.
        ''' </summary>
        Public Function Add(ByVal p_PrinterName As String, ByVal p_PrinterPath As String, Optional ByVal p_MonoCost As Integer = -1, Optional ByVal p_ColourCost As Integer = -1, Optional ByVal p_FloodProtectTime As Integer = -1) As Integer
            Try
                Dim l_Printer As New clsPrinters.clsPrinter
                l_Printer.PrinterName = p_PrinterName
                l_Printer.PrinterPath = p_PrinterPath
                l_Printer.MonoCost = p_MonoCost
                l_Printer.ColourCost = p_ColourCost
                l_Printer.FloodProtect = p_FloodProtectTime

                If l_Printer.MonoCost = -1 Then l_Printer.MonoCost = m_DefaultMonoCost
                If l_Printer.ColourCost = -1 Then l_Printer.ColourCost = m_DefaultColourCost
                If l_Printer.FloodProtect = -1 Then l_Printer.FloodProtect = m_DefaultFloodProtectTime
                Add(l_Printer)
                l_Printer = Nothing
                ' The index is looked up again because adding re-sorts the list by name.
                Return FindPrinter(p_PrinterPath)


            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception

                End Try
                Return -1

            End Try
        End Function
        ''' <summary>
        ''' The object passed in is stored itself. A new path is marked modified, added, and the
        ''' list re-sorted by name. An existing placeholder with both costs at -2 is overwritten
        ''' through ModifyPrinter; any other existing path is left alone and False is returned.
        ''' </summary>
        Public Function Add(ByVal p_Printer As clsPrinters.clsPrinter) As Boolean
            Try
                Dim l_Printer As New clsPrinters.clsPrinter
                Dim l_PrinterLocation As Integer = FindPrinter(p_Printer.PrinterPath)
                If l_PrinterLocation = -1 Then
                    p_Printer.SetPrinterModified()
                    m_PrinterList.Add(p_Printer)
                    m_PrintersNeedSaving = True
                    Dim myComparison2 As System.Comparison(Of clsPrinters.clsPrinter) = AddressOf SortedPrinters
                    m_PrinterList.Sort(myComparison2)
                    myComparison2 = Nothing
                    Return True
                Else
                    If m_PrinterList(l_PrinterLocation).MonoCost = -2 And m_PrinterList(l_PrinterLocation).ColourCost = -2 Then
                        m_PrintersNeedSaving = True
                        ' Removal is not allowed here, so a placeholder filled with -2 costs stays
                        ' a placeholder.
                        Return ModifyPrinter(p_Printer.PrinterName, p_Printer.PrinterPath, p_Printer.MonoCost, p_Printer.ColourCost, p_Printer.FloodProtect, False)
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Printers are found by path, and the path itself is never changed. An unknown path with
        ''' both costs at -2 returns False; otherwise it is added, with any -1 cost taking the
        ''' default, and True is returned. For a known path, both costs at -2 remove it when removal
        ''' is allowed. Otherwise name, costs and flood value are overwritten, the printer is marked
        ''' modified, and the list is not re-sorted.
        ''' </summary>
        Public Function ModifyPrinter(ByVal p_PrinterName As String, ByVal p_PrinterPath As String, ByVal p_MonoCost As Integer, ByVal p_ColourCost As Integer, ByVal p_FloodProtectTime As Integer, Optional ByVal p_RemoveIfCostIsMinueTwo As Boolean = False) As Boolean
            Try
                Dim m_PrinterLocation As Integer = FindPrinter(p_PrinterPath)
                If m_PrinterLocation = -1 Then
                    If p_MonoCost = -2 And p_ColourCost = -2 Then
                        Return False
                    Else
                        Add(p_PrinterName, p_PrinterPath, p_MonoCost, p_ColourCost, p_FloodProtectTime)
                        Return True
                    End If
                End If
                ' Without removal allowed, -2 costs fall through and are stored, which makes the
                ' printer a placeholder.
                If p_MonoCost = -2 And p_ColourCost = -2 Then
                    If p_RemoveIfCostIsMinueTwo Then
                        m_PrinterList.RemoveAt(m_PrinterLocation)
                        m_PrintersNeedSaving = True
                        Return True
                    End If
                End If
                m_PrinterList(m_PrinterLocation).PrinterName = p_PrinterName
                m_PrinterList(m_PrinterLocation).MonoCost = p_MonoCost
                m_PrinterList(m_PrinterLocation).ColourCost = p_ColourCost
                m_PrinterList(m_PrinterLocation).FloodProtect = p_FloodProtectTime
                m_PrinterList(m_PrinterLocation).SetPrinterModified()
                m_PrintersNeedSaving = True
                Return True
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Applies a serialised printers object entry by entry, with removal allowed. An empty
        ''' string leaves through Exit Function, so the result is False without any error being
        ''' logged.
        ''' </summary>
        Public Function ModifyPrinter(ByVal p_SerialisedData As String) As Boolean
            Try
                Dim l_Temp As New clsPrinters(m_SaveFilesToFolder)
                If p_SerialisedData = "" Then Exit Function
                l_Temp = CType(clsXMLSerialise.DeSerialise(p_SerialisedData, l_Temp.GetType), clsPCredit.clsPrinters)
                ' Each entry is applied on its own and ModifyPrinter catches its own errors, so
                ' one bad entry does not stop the rest.
                For Each l_pr As clsPCredit.clsPrinters.clsPrinter In l_Temp.PrinterList
                    ModifyPrinter(l_pr.PrinterName, l_pr.PrinterPath, l_pr.MonoCost, l_pr.ColourCost, l_pr.FloodProtect, True)
                Next
                Return True
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Orders printers by name ignoring case, with Nothing first. Any exception counts as
        ''' equal.
        ''' </summary>
        Private Function SortedPrinters(ByVal x As clsPCredit.clsPrinters.clsPrinter, ByVal y As clsPCredit.clsPrinters.clsPrinter) As Integer
            Try
                If x Is Nothing Then
                    If y Is Nothing Then
                        ' ...and y is Nothing, they're
                        ' equal. 
                        Return 0
                    Else
                        ' ...and y is not Nothing, y
                        'is greater. 
                        Return -1
                    End If
                Else
                    ' If x is not Nothing...
                    '
                    If y Is Nothing Then
                        ' ...and y is Nothing, x is
                        ' greater.
                        Return 1
                    Else
                        ' ...and y is not Nothing, compare the 
                        ' names of the two printers.
                        '
                        ' Names are compared ignoring case; Nothing entries sort first.
                        Return String.Compare(x.PrinterName, y.PrinterName, True)
                    End If
                End If
            Catch
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Copies every printer marked modified into a temporary list under the same folder and
        ''' serialises it. An empty string means nothing was modified or an error happened. The
        ''' marks stay set afterwards, so repeated calls export the same printers again.
        ''' </summary>
        Public Function GetModifiedPrintersAsString() As String
            Try
                Dim l_Savinglist As New clsPCredit.clsPrinters(m_SaveFilesToFolder)

                For Each l_pr As clsPCredit.clsPrinters.clsPrinter In m_PrinterList
                    If l_pr.PrinterModified Then l_Savinglist.Add(l_pr)
                Next

                If l_Savinglist.PrinterList.Count > 0 Then
                    Return clsXMLSerialise.Serialise(l_Savinglist)
                Else
                    Return ""
                End If
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return ""
            End Try
        End Function

        Public Function GetPrintersAsString() As String
            Try
                Return clsXMLSerialise.Serialise(Me)
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Returns the index of the first path match ignoring case, or -1 when there is none or the
        ''' scan fails.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Private Function FindPrinter(ByVal p_PrinterPath As String) As Integer
            Try
                For l_Counter = 0 To m_PrinterList.Count - 1
                    If String.Compare(p_PrinterPath, m_PrinterList.Item(l_Counter).PrinterPath, True) = 0 Then Return l_Counter
                Next
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
            Return -1
        End Function

        ''' <summary>
        ''' Returns the stored printer object itself, so changes to it affect the list directly.
        ''' </summary>
        Public Function GetPrinter(ByVal p_PrinterPath As String) As clsPrinters.clsPrinter
            Try
                For l_Counter = 0 To m_PrinterList.Count - 1
                    If String.Compare(p_PrinterPath, m_PrinterList.Item(l_Counter).PrinterPath, True) = 0 Then Return m_PrinterList.Item(l_Counter)
                Next
            Catch ex As Exception
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' The list is written in its current order without another sort, since Add keeps it
        ''' sorted.
        ''' </summary>
        Public Sub Save()
            Try

                If m_PrintersNeedSaving = False Then Exit Sub
                ' The flag is cleared before writing, and set again if the write fails, as in the
                ' users' Save. A failed serialise gives an empty string, which is not written.
                m_PrintersNeedSaving = False
                Dim serialised As String = GetPrintersAsString()
                If (serialised.Length > 0) Then
                    ReadToOrWriteToTextFile(m_SaveFilesToFolder & "Data\PCreditPrinters.xml", serialised, ReadOrWrite.WriteNew, False)
                End If
            Catch ex As Exception
                m_PrintersNeedSaving = True
                Try
                    LogError(ex)
                Catch ex2 As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' One printer's settings. Costs are charged per page per copy. -1 turns a mode off, and
        ''' both costs at -2 mark a placeholder. FloodProtect is stored and copied along, but
        ''' nothing here uses it for pricing.
        ''' </summary>
        Public Class clsPrinter
            Private m_PrinterName As String = ""
            Private m_PrinterPath As String = ""
            Private m_MonoCost As Integer = 0
            Private m_ColourCost As Integer = 0
            Private m_FloodProtect As Integer = 0

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Set by Add and ModifyPrinter and read by GetModifiedPrintersAsString; nothing here
            ''' clears it.
            ''' </summary>
            Private m_PrinterModified As Boolean = False
            Public ReadOnly Property PrinterModified() As Boolean
                Get
                    Return m_PrinterModified
                End Get
            End Property
            Public Sub SetPrinterModified()
                m_PrinterModified = True
            End Sub

            Public Property PrinterName() As String
                Get
                    Return m_PrinterName
                End Get
                Set(ByVal Value As String)
                    m_PrinterName = Value
                End Set
            End Property

            Public Property PrinterPath() As String
                Get
                    Return m_PrinterPath
                End Get
                Set(ByVal Value As String)
                    m_PrinterPath = Value
                End Set
            End Property
            Public Property MonoCost() As Integer
                Get
                    Return m_MonoCost
                End Get
                Set(ByVal Value As Integer)
                    m_MonoCost = Value
                End Set
            End Property
            Public Property ColourCost() As Integer
                Get
                    Return m_ColourCost
                End Get
                Set(ByVal Value As Integer)
                    m_ColourCost = Value
                End Set
            End Property
            Public Property FloodProtect() As Integer
                Get
                    Return m_FloodProtect
                End Get
                Set(ByVal Value As Integer)
                    m_FloodProtect = Value
                End Set
            End Property
        End Class


    End Class

End Class
