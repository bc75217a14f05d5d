' Loads the group and policy settings held by the application data object, works out a packed
' version number, creates the data folders, and defines patch message structures and a wake-on-LAN
' schedule. Both loaders take a timed lock on the shared lock object. Each uses the downloaded
' text or, when that is empty, the settings file, decompresses when compression is on, then
' deserialises the XML. The result is kept and then hashed or saved, the earlier data is kept, or
' defaults are built. clsWakeOnLanTimes reads Policies and Groups through the reference passed to
' its constructor, so both should be loaded before RefreshWakeOnLanTimes runs.
Option Compare Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Management
Imports System.ComponentModel
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.IO
Imports System.ServiceProcess
Partial Public Class clsApplicationData

    ''' <summary>
    ''' Fills m_Groups from XML text. Empty text means the groups file on disk is read instead, and
    ''' lDataProtectionNeeded records that, so disk data is only hashed while downloaded data is
    ''' saved. A Nothing argument throws on its Length and ends in the outer catch, which builds
    ''' defaults.
    ''' </summary>
    Public Sub LoadGroups(p_DownloadedData As String, p_ApplicationIsTaltetraClientApplication As Boolean)
        Dim lDataProtectionNeeded As Boolean
        Try
            ' Anything escaping this block is handled by the outer catch, which rebuilds and
            ' saves defaults. A lock held elsewhere leaves the groups as they are.
            Using _TimedLock As TimedLock = TimedLock.Lock(m_LockObject, 10)
                lDataProtectionNeeded = False
                If p_DownloadedData.Length = 0 Then
                    'Groups settings not provisioned, so load from disk
                    lDataProtectionNeeded = True
                    Try
                        If System.IO.File.Exists(m_TaltetraGroupsFileName) Then
                            ' Read mode with empty content returns the file's text; an empty file
                            ' leads to the default branch below, the same as a missing file.
                            p_DownloadedData = ReadToOrWriteToTextFile(m_TaltetraGroupsFileName, "", ReadOrWrite.Read, False)
                        Else
                            ' A missing file sends control to the branch that creates and saves
                            ' default groups.
                            p_DownloadedData = ""
                        End If
                    Catch ex As Exception
                        ' A groups file that exists but can't be read is left as it is, with the
                        ' groups loaded before, rather than replaced by the defaults.
                        m_DebugLog.AddDebugLog(ex, "")
                        Exit Sub
                    End Try
                End If
                If p_DownloadedData.Length > 0 Then
                    Try
                        ' A failed decompression is logged and the text is passed on unchanged, so
                        ' compressed text then usually fails to parse and gives an empty list.
                        If m_CompressApplicationData Then p_DownloadedData = clsUtils.DecompressStringToUTF8String(p_DownloadedData)
                    Catch ex As Exception
                        m_DebugLog.AddDebugLog(ex, "")
                    End Try
                    ' Keeps the current groups so they can be put back when the new data holds
                    ' none.
                    Dim lGroups As clsGroups = m_Groups
                    Try
                        ' GetType needs an existing m_Groups instance. Data that does not parse
                        ' gives an empty group list.
                        m_Groups = CType(clsXMLSerialise.DeSerialise(p_DownloadedData, m_Groups.GetType), clsGroups)
                    Catch ex As Exception
                        m_Groups = New clsGroups
                        m_DebugLog.AddDebugLog(ex, "")
                    End Try
                    ' With no groups read, the groups loaded before stay, and nothing is saved or
                    ' hashed.
                    If m_Groups.GroupsList.Count = 0 Then m_Groups = lGroups : Exit Sub
                    ' Duplicates and null users are removed before the back reference and save
                    ' flag are set, so the hash or the saved file reflects the cleaned list.
                    m_Groups.RemoveDuplicateGroupsAndNullUsers()
                    If p_ApplicationIsTaltetraClientApplication Then m_Groups.SetApplicationIsTaltetraClientApplication()
                    m_Groups.SetReferenceToApplicationData(Me)
                    m_Groups.ChangesNeedSaving = True
                    ' Groups read from disk already match that file, so only the hash is
                    ' refreshed; downloaded groups are written out through SaveChanges.
                    If lDataProtectionNeeded = True Then
                        'First groups settings load, so do not save the settings, just generate the hash 
                        m_Groups.GenerateGroupMD5Hash()
                    Else
                        'Save the settings
                        m_Groups.SaveChanges()
                    End If
                Else
                    'Create new blank groups list
                    m_Groups = New clsGroups
                    m_Groups.SetReferenceToApplicationData(Me)
                    If p_ApplicationIsTaltetraClientApplication Then m_Groups.SetApplicationIsTaltetraClientApplication()
                    m_Groups.ChangesNeedSaving = True
                    m_Groups.CreateDefaultGroupsAndSave()
                End If
            End Using  'Lock Released
        Catch ex As modTimeLock.LockTimeoutException
            m_DebugLog.AddDebugLog(ex, "")
        Catch ex As Exception
            Try
                m_DebugLog.AddDebugLog(ex, "")
            Catch
            End Try
            Try
                m_Groups = New clsGroups
                m_Groups.SetReferenceToApplicationData(Me)
                If p_ApplicationIsTaltetraClientApplication Then m_Groups.SetApplicationIsTaltetraClientApplication()
                m_Groups.ChangesNeedSaving = True
                m_Groups.CreateDefaultGroupsAndSave()
            Catch ex2 As Exception
                m_DebugLog.AddDebugLog(ex, "")
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_Policies from XML text in the same way as LoadGroups, with one difference: when the
    ''' first parse yields nothing, it rewrites the numeric allow flags and parses again. After the
    ''' lock is released, it sets the compare method on every list item.
    ''' </summary>
    Public Sub LoadPolicies(p_DownloadedData As String, p_ApplicationIsTaltetraClientApplication As Boolean)
        Dim lDataProtectionNeeded As Boolean
        Dim lPolicy As clsPolicies.clsPolicy
        Dim lBlockListItem As clsPolicies.clsPolicy.clsBlockListItem
        Dim lAllowListItem As clsPolicies.clsPolicy.clsAllowListItem
        Dim lWhiteListItem As clsPolicies.clsPolicy.clsWhiteListItem
        Try
            Using _TimedLock As TimedLock = TimedLock.Lock(m_LockObject, 10)
                lDataProtectionNeeded = False
                ' Same flow as LoadGroups, except decompression failures here are not logged.
                If p_DownloadedData.Length = 0 Then
                    'Policies settings not provisioned, so load from disk
                    lDataProtectionNeeded = True
                    Try
                        If System.IO.File.Exists(m_TaltetraPoliciesFileName) Then
                            ' As with groups, empty file text is treated like a missing file and
                            ' leads to default policies.
                            p_DownloadedData = ReadToOrWriteToTextFile(m_TaltetraPoliciesFileName, "", ReadOrWrite.Read, False)
                        Else
                            p_DownloadedData = ""
                        End If
                    Catch ex As Exception
                        m_DebugLog.AddDebugLog(ex, "")
                        Exit Sub
                    End Try
                End If
                If p_DownloadedData.Length > 0 Then
                    Try
                        If m_CompressApplicationData Then p_DownloadedData = clsUtils.DecompressStringToUTF8String(p_DownloadedData)
                    Catch ex As Exception
                    End Try
                    ' Holds the current policies so they can be restored if neither parse produces
                    ' any.
                    Dim lPolicies As clsPolicies = m_Policies
                    Try
                        m_Policies = CType(clsXMLSerialise.DeSerialise(p_DownloadedData, m_Policies.GetType), clsPolicies)
                        ' Data that does not parse gives empty policies or Nothing, and is tried
                        ' again in the older format; an exception skips the retry.
                        If m_Policies Is Nothing OrElse m_Policies.PolicyList.Count = 0 Then
                            'Older settings store the allowed flags as numbers, so convert them and try again
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedCaption>0</AllowedCaption>", "<AllowedCaption>No</AllowedCaption>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedCaption>1</AllowedCaption>", "<AllowedCaption>Yes</AllowedCaption>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedContent>0</AllowedContent>", "<AllowedContent>No</AllowedContent>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedContent>1</AllowedContent>", "<AllowedContent>Yes</AllowedContent>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedURL>0</AllowedURL>", "<AllowedURL>No</AllowedURL>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedURL>1</AllowedURL>", "<AllowedURL>Yes</AllowedURL>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedFile>0</AllowedFile>", "<AllowedFile>No</AllowedFile>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedFile>1</AllowedFile>", "<AllowedFile>Yes</AllowedFile>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedWord>0</AllowedWord>", "<AllowedWord>No</AllowedWord>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedWord>1</AllowedWord>", "<AllowedWord>Yes</AllowedWord>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedWindowClass>0</AllowedWindowClass>", "<AllowedWindowClass>No</AllowedWindowClass>")
                            p_DownloadedData = Replace(p_DownloadedData, "<AllowedWindowClass>1</AllowedWindowClass>", "<AllowedWindowClass>Yes</AllowedWindowClass>")
                            ' A fresh instance is needed here because m_Policies may be Nothing
                            ' after the first parse, and GetType would then throw.
                            m_Policies = New clsPolicies
                            m_Policies = CType(clsXMLSerialise.DeSerialise(p_DownloadedData, m_Policies.GetType), clsPolicies)
                        End If
                    Catch ex As Exception
                        m_Policies = New clsPolicies
                        m_DebugLog.AddDebugLog(ex, "")
                    End Try
                    ' The retry can also return Nothing, so an empty instance is put in place
                    ' before Count is read.
                    If m_Policies Is Nothing Then m_Policies = New clsPolicies
                    ' With no policies read, the policies loaded before stay, and nothing is
                    ' saved or hashed.
                    If m_Policies.PolicyList.Count = 0 Then m_Policies = lPolicies : Exit Sub
                    If p_ApplicationIsTaltetraClientApplication Then m_Policies.SetApplicationIsTaltetraClientApplication()
                    m_Policies.SetReferenceToApplicationData(Me)
                    m_Policies.ChangesNeedSaving = True
                    ' Policies read from disk are only hashed, while downloaded policies are saved
                    ' to disk.
                    If lDataProtectionNeeded = True Then
                        'First policies settings load, so do not save the settings, just generate the hash 
                        m_Policies.GeneratePoliciesMD5Hash()
                    Else
                        'Save the settings
                        m_Policies.SaveChanges()
                    End If
                Else
                    'Create new blank policies list
                    m_Policies = New clsPolicies
                    m_Policies.SetReferenceToApplicationData(Me)
                    If p_ApplicationIsTaltetraClientApplication Then m_Policies.SetApplicationIsTaltetraClientApplication()
                    m_Policies.ChangesNeedSaving = True
                    m_Policies.CreateDefaultPoliciesAndSave()
                End If
            End Using  'Lock Released
        Catch ex As modTimeLock.LockTimeoutException
            m_DebugLog.AddDebugLog(ex, "")
        Catch ex As Exception
            Try
                m_DebugLog.AddDebugLog(ex, "")
            Catch
            End Try
            Try
                ' On any other failure, default policies are created and saved, and the
                ' compare-method pass below runs over these defaults.
                m_Policies = New clsPolicies
                m_Policies.SetReferenceToApplicationData(Me)
                If p_ApplicationIsTaltetraClientApplication Then m_Policies.SetApplicationIsTaltetraClientApplication()
                m_Policies.ChangesNeedSaving = True
                m_Policies.CreateDefaultPoliciesAndSave()
            Catch ex2 As Exception
                m_DebugLog.AddDebugLog(ex, "")
            End Try
        End Try
        ' Runs after the lock is released and on every path but unreadable or unparsed data,
        ' including defaults. An exception from any item stops the remaining items without being logged.
        Try
            ' Each block, allow and white list item of every policy has CalculateCompareMethod
            ' called on it, whether the policies came from the data, were kept from before or were
            ' just created as defaults.
            For Each lPolicy In m_Policies.PolicyList
                For Each lBlockListItem In lPolicy.BlockList
                    lBlockListItem.CalculateCompareMethod()
                Next
                For Each lAllowListItem In lPolicy.AllowList
                    lAllowListItem.CalculateCompareMethod()
                Next
                For Each lWhiteListItem In lPolicy.WhiteList
                    lWhiteListItem.CalculateCompareMethod()
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Packs a version into one integer by joining major, minor and a two-digit build as text. For
    ''' example, 3.1.5 gives "3" &amp; "1" &amp; "05" = 3105, and 3.12.5 gives 31205. A build of 100
    ''' or more adds a third digit. Any failure, including a joined value too large for Integer,
    ''' returns 3000.
    ''' </summary>
    Private Function GetApplicationVersion(p_GetVersionOfCallingDLL As Boolean) As Integer
        Try
            ' False reads the file version of the executable named after the assembly in the
            ' application folder. When that file is missing or its version can't be read, it uses
            ' the assembly version from My.Application.Info.
            If p_GetVersionOfCallingDLL = False Then
                Try
                    If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe") Then
                        Try
                            Dim lFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe")
                            Return CInt(CStr(lFileVersionInfo.FileMajorPart) & CStr(lFileVersionInfo.FileMinorPart) & String.Format("{0:00}", lFileVersionInfo.FileBuildPart))
                        Catch ex As Exception
                            With My.Application.Info.Version
                                Return CInt(.Major.ToString & .Minor.ToString & String.Format("{0:00}", .Build))
                            End With
                        End Try
                    Else
                        With My.Application.Info.Version
                            Return CInt(.Major.ToString & .Minor.ToString & String.Format("{0:00}", .Build))
                        End With
                    End If
                Catch ex As Exception
                    Return 3000
                End Try
            Else
                Try
                    ' True reads the file version of the assembly running this code, found through
                    ' its Location.
                    Dim lFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
                    Return CInt(CStr(lFileVersionInfo.FileMajorPart) & CStr(lFileVersionInfo.FileMinorPart) & String.Format("{0:00}", lFileVersionInfo.FileBuildPart))
                Catch ex As Exception
                    Return 3000
                End Try
            End If
        Catch ex As Exception
            Return 3000
        End Try
    End Function

    ''' <summary>
    ''' Creates the Data and Inventory folders under m_ApplicationPath. The names are appended with
    ''' no separator, so m_ApplicationPath must end with one. Each folder is tried on its own, and
    ''' failures are silently ignored.
    ''' </summary>
    Private Sub CreateDataFolders()
        Try
            If Not System.IO.Directory.Exists(m_ApplicationPath & "Data") Then System.IO.Directory.CreateDirectory(m_ApplicationPath & "Data")
        Catch ex As Exception
        End Try
        Try
            If Not System.IO.Directory.Exists(m_ApplicationPath & "Data") Then System.IO.Directory.CreateDirectory(m_ApplicationPath & "Data")
        Catch ex As Exception
        End Try
        Try
            If Not System.IO.Directory.Exists(m_ApplicationPath & "Inventory") Then System.IO.Directory.CreateDirectory(m_ApplicationPath & "Inventory")
        Catch ex As Exception
        End Try
    End Sub

#Region "MessageStructure"
    ''' <summary>
    ''' Carries a machine name with four lists of patch names. Only the named constructor creates
    ''' the lists; a default-initialised value has Nothing in all four. Copying the structure copies
    ''' the list references, so copies share the same lists.
    ''' </summary>
    Public Structure ActiMachineStructMsg
        Private m_machineName As String
        Private m_unallo As List(Of String)
        Private m_req As List(Of String)
        Private m_avail As List(Of String)
        Private m_deploy As List(Of String)
        Sub New(ByVal machineName As String)
            m_machineName = machineName
            m_unallo = New List(Of String)
            m_avail = New List(Of String)
            m_req = New List(Of String)
            m_deploy = New List(Of String)
        End Sub
        Public Property MachineName As String
            Get
                Return m_machineName
            End Get
            Set(value As String)
                m_machineName = value
            End Set
        End Property
        Public Property UnalloPatches As List(Of String)
            Get
                Return m_unallo
            End Get
            Set(value As List(Of String))
                m_unallo = value
            End Set
        End Property
        Public Property ReqPatches As List(Of String)
            Get
                Return m_req
            End Get
            Set(value As List(Of String))
                m_req = value
            End Set
        End Property
        Public Property AvailPatches As List(Of String)
            Get
                Return m_avail
            End Get
            Set(value As List(Of String))
                m_avail = value
            End Set
        End Property
        Public Property DeployPatches As List(Of String)
            Get
                Return m_deploy
            End Get
            Set(value As List(Of String))
                m_deploy = value
            End Set
        End Property
    End Structure
    ''' <summary>
    ''' Carries a named list of patches. Items in PatchList are structure copies, so changing an
    ''' item's PatchName means replacing the element, while adding to an item's Machines changes the
    ''' shared list.
    ''' </summary>
    Public Structure ActiStateStructMsg
        Private m_ListName As String
        Private m_patchList As List(Of PatchStructMsg)
        Sub New(ByVal ListName As String)
            m_ListName = ListName
            m_patchList = New List(Of PatchStructMsg)
        End Sub
        Public Property ListName As String
            Get
                Return m_ListName
            End Get
            Set(value As String)
                m_ListName = value
            End Set
        End Property
        Public Property PatchList As List(Of PatchStructMsg)
            Get
                Return m_patchList
            End Get
            Set(value As List(Of PatchStructMsg))
                m_patchList = value
            End Set
        End Property
    End Structure
    ''' <summary>
    ''' Carries a patch name with the names of the machines it relates to. The Machines list exists
    ''' only when the named constructor was used.
    ''' </summary>
    Public Structure PatchStructMsg
        Private m_PatchName As String
        Private m_machines As List(Of String)
        Sub New(ByVal patchName As String)
            m_PatchName = patchName
            m_machines = New List(Of String)
        End Sub
        Public Property PatchName As String
            Get
                Return m_PatchName
            End Get
            Set(value As String)
                m_PatchName = value
            End Set
        End Property
        Public Property Machines As List(Of String)
            Get
                Return m_machines
            End Get
            Set(value As List(Of String))
                m_machines = value
            End Set
        End Property
    End Structure
#End Region
#Region "ActionWakeOnLanClass"
    ''' <summary>
    ''' Holds the wake-on-LAN schedule worked out from the loaded policies and groups. It keeps one
    ''' entry per distinct time, each entry with the group names to wake, and the port to send to.
    ''' </summary>
    Public Class clsWakeOnLanTimes
        Private m_ReferenceToApplicationData As clsApplicationData = Nothing
        Private m_WakeOnLanTimes As New List(Of clsWakeOnLanTime)
        ''' <summary>
        ''' Starts at 7 and is replaced by a numeric action parameter during RefreshWakeOnLanTimes.
        ''' </summary>
        Private m_WakeOnLanPort As Integer = 7
        Public Property WakeOnLanPort As Integer
            Get
                Return m_WakeOnLanPort
            End Get
            Set(value As Integer)
                m_WakeOnLanPort = value
            End Set
        End Property
        Public ReadOnly Property WakeOnLanTimesList As List(Of clsWakeOnLanTime)
            Get
                Return m_WakeOnLanTimes
            End Get
        End Property
        ''' <summary>
        ''' Gives the current minute of the week, from Monday 00:00 = 0 up to Sunday 23:59 = 10079;
        ''' seconds are ignored. For example, Tuesday 13:45:10 gives 1*1440 + 13*60 + 45 = 2265. On
        ''' failure it returns 0, which is the same value as Monday midnight.
        ''' </summary>
        Public ReadOnly Property TaltetraTimeNow() As Integer
            Get
                Dim lCultureInfo As CultureInfo
                Dim lTimeNow As Integer
                Dim lDateTimeString As String
                Try
                    lTimeNow = 0
                    ' A fixed en-GB culture keeps the day names in English whatever the machine's
                    ' culture, so the Select Case below can match them.
                    lCultureInfo = New CultureInfo("en-GB")
                    ' Produces text such as "TUESDAY:13:45:10"; the parts are day, hour, minute
                    ' and second.
                    lDateTimeString = UCase(Now.ToString("dddd:HH:mm:ss", lCultureInfo))
                    Select Case UCase(Split(lDateTimeString, ":")(0))
                        Case "MONDAY"
                            lTimeNow = 0
                        Case "TUESDAY"
                            lTimeNow = 1
                        Case "WEDNESDAY"
                            lTimeNow = 2
                        Case "THURSDAY"
                            lTimeNow = 3
                        Case "FRIDAY"
                            lTimeNow = 4
                        Case "SATURDAY"
                            lTimeNow = 5
                        Case "SUNDAY"
                            lTimeNow = 6
                    End Select
                    lTimeNow = Int(lTimeNow * 1440)
                    ' Part 1 is the hour, scaled to minutes, and part 2 is the minute; part 3, the
                    ' seconds, is not used.
                    lTimeNow = CInt(Int(lTimeNow) + Int(CDbl(Split(lDateTimeString, ":")(1)) * 60) + Int(CDbl(Split(lDateTimeString, ":")(2))))
                    Return lTimeNow
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    Catch
                    End Try
                End Try
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Rebuilds the schedule from scratch. For every Action policy, each Wake_On_Lan action
        ''' adds every group for which that policy is active at the current minute, at the action's
        ''' PerformActionAt time. Because the list is cleared first, an exception part way through
        ''' leaves a partial schedule.
        ''' </summary>
        Public Sub RefreshWakeOnLanTimes()
            Try
                m_WakeOnLanTimes.Clear()
                ' One snapshot of the time is used for all groups, so every activity check in this
                ' pass sees the same minute.
                Dim lTaltetraTimeNow As Integer = TaltetraTimeNow
                ' With no application data reference, the first member access throws; the
                ' exception is caught below and nothing is logged.
                With m_ReferenceToApplicationData

                    For PolicyNumber As Integer = 0 To .Policies.PolicyList.Count - 1  'for each Action policy
                        If .Policies.PolicyList(PolicyNumber).PolicyType = PolicyType.Action Then
                            For Each lActionListItem In .Policies.PolicyList(PolicyNumber).ActionsList
                                If lActionListItem.ActionType = PolicyActionType.Wake_On_Lan Then

                                    For Each lGroup In .Groups.GroupsList
                                        If lGroup.isGroupPolicyActiveNow(.Policies.PolicyList(PolicyNumber).PolicyName, lTaltetraTimeNow) = True Then
                                            AddGroupToWakeOnLan(lActionListItem.PerformActionAt, lGroup.GroupNameAndType.GroupName)
                                            ' Each matching action overwrites the port, so the
                                            ' last match wins. An empty or non-numeric parameter
                                            ' leaves the port as it is.
                                            If IsNumeric(lActionListItem.ActionParameters) Then m_WakeOnLanPort = CInt(lActionListItem.ActionParameters)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End With
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                Catch
                End Try
            End Try
        End Sub


        ''' <summary>
        ''' Keeps one entry per time and compares group names without regard to case, keeping the
        ''' first spelling. For example, adding (480, "Lab") and then (480, "LAB") leaves one entry
        ''' holding "Lab", while (600, "Lab") creates a second entry.
        ''' </summary>
        Private Sub AddGroupToWakeOnLan(p_Time As Integer, p_Group As String)
            Dim lWakeOnLanTime As clsWakeOnLanTime
            For Each lWakeOnLanTime In m_WakeOnLanTimes
                If lWakeOnLanTime.TimeToWakeUp = p_Time Then
                    'Time exists in list
                    'Check if group already added
                    For Each lGroup As String In lWakeOnLanTime.GroupsToWakeUp
                        If String.Compare(lGroup, p_Group, True) = 0 Then
                            'found group already exists in list so return as no need to continue
                            Return
                        End If
                    Next
                    'Add group at this time
                    lWakeOnLanTime.GroupsToWakeUp.Add(p_Group)
                    Return
                End If
            Next
            'Time does not exist in list
            'So add it and add the group (No need to check if group exists as it will not have been added yet previously)
            m_WakeOnLanTimes.Add(New clsWakeOnLanTime(p_Time, p_Group))
        End Sub
        ''' <summary>
        ''' The stored reference is the only link to Policies, Groups and the debug log used by the
        ''' other members.
        ''' </summary>
        Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
            m_ReferenceToApplicationData = pReferenceToApplicationData
        End Sub

        ''' <summary>
        ''' One scheduled time, in the same minute-of-week units as PerformActionAt is compared in,
        ''' with the groups to wake at that time.
        ''' </summary>
        Public Class clsWakeOnLanTime
            Private m_TimeToWakeUp As Integer = 0
            Private m_GroupsToWakeUp As New List(Of String)

            Public Property TimeToWakeUp As Integer
                Get
                    Return m_TimeToWakeUp
                End Get
                Set(value As Integer)
                    m_TimeToWakeUp = value
                End Set
            End Property
            Public Property GroupsToWakeUp As List(Of String)
                Get
                    Return m_GroupsToWakeUp
                End Get
                Set(value As List(Of String))
                    m_GroupsToWakeUp = value
                End Set
            End Property

            ''' <summary>
            ''' Starts the group list with the first group, which is why AddGroupToWakeOnLan skips
            ''' the duplicate check for new times.
            ''' </summary>
            Public Sub New(p_Time As Integer, p_Group As String)
                m_TimeToWakeUp = p_Time
                m_GroupsToWakeUp.Add(p_Group)
            End Sub
            ''' <summary>
            ''' Leaves the time at 0 and the group list empty.
            ''' </summary>
            Public Sub New()
            End Sub
        End Class
    End Class
#End Region

End Class
