' Holds one policy's name, type and item lists (allow, block, white, action, setting, firewall and
' MIME), with lookups that return the position of the first item matching the given keys, or -1.
' The nested allow-list and block-list item classes each store one rule. In CalculateCompareMethod
' they derive a CompareType and an uppercased match string from the item name.
' SetRefToApplicationData runs that method, so items built or edited in other ways have stale
' compare data until it is called. Exceptions are written to the debug log when an
' application-data reference is present and are otherwise swallowed. Option Compare Text makes the
' VB string operators and Replace case-insensitive here, while each String.Compare call sets its
' own case rule.
Option Compare Text
Option Strict On
Option Explicit On
Imports Microsoft.Win32
Imports System.Xml
Imports System.Security.Cryptography
Partial Public Class clsApplicationData
    Partial Class clsPolicies

        Partial Class clsPolicy

            Private m_IsFederationPolicy As AnswerType = AnswerType.No

            ''' <summary>
            ''' Name and type stay at these defaults unless the three-argument constructor supplies
            ''' them.
            ''' </summary>
            Private m_PolicyName As String = ""
            Private m_PolicyType As PolicyType = PolicyType.Block

            ''' <summary>
            ''' The GetIDfor functions return positions in these lists as IDs, so removing an item
            ''' shifts the ID of every later item in the same list.
            ''' </summary>
            Private m_allowlist As New List(Of clsAllowListItem)
            Private m_BlockList As New List(Of clsBlockListItem)
            Private m_WhiteList As New List(Of clsWhiteListItem)
            Private m_ActionsList As New List(Of clsActionListItem)
            Private m_SettingsList As New List(Of clsSettingListItem)
            Private m_FirewallList As New List(Of clsFirewallListItem)
            Private m_MimeList As New List(Of clsMimeListItem)


            ''' <summary>
            ''' Gets the ID for an action item
            ''' </summary>
            ''' <remarks>Returns -1 if no ID is found</remarks>
            Public Function GetIDforActionItem(ByVal pItemName As PolicyActionType, ByVal pPerformActionAt As Integer, ByVal pPerformActionUntil As Integer) As Integer

                Try

                    ' Linear scan. It returns the first position whose action type, start value
                    ' and end value all match. Duplicates resolve to the lowest index, and an
                    ' empty list falls through to -1.
                    For i As Integer = 0 To m_ActionsList.Count - 1

                        If m_ActionsList(i).ActionType = pItemName And m_ActionsList(i).PerformActionAt = pPerformActionAt And m_ActionsList(i).PerformActionUntil = pPerformActionUntil Then
                            Return i
                        End If

                    Next

                    Return -1


                Catch ex As Exception

                    ' Logging is attempted only when an application-data reference is held. Any
                    ' failure while logging is discarded, so the function still returns -1.
                    Try

                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If

                    Catch ex2 As Exception

                    End Try
                End Try

                ' Reached only after an exception, which gives the same result as an unmatched
                ' search.
                Return -1

            End Function

            ''' <summary>
            ''' Gets the ID for a firewall list item
            ''' </summary>
            ''' <remarks>Returns -1 if no ID is found</remarks>
            Public Function GetIDforFirewallListItem(p_ApplicationName As String, p_WebsiteAddress As String, p_Port As String) As Integer

                Try

                    For i As Integer = 0 To m_FirewallList.Count - 1

                        ' String.Compare without an ignoreCase argument is case-sensitive whatever
                        ' Option Compare says, so "App.exe" and "app.exe" are separate entries.
                        ' Two Nothing values compare equal. All three fields must match.
                        If String.Compare(m_FirewallList(i).ApplicationName, p_ApplicationName) = 0 AndAlso
                           String.Compare(m_FirewallList(i).WebsiteAddress, p_WebsiteAddress) = 0 AndAlso
                           String.Compare(m_FirewallList(i).Port, p_Port) = 0 Then
                            Return i
                        End If

                    Next

                    Return -1


                Catch ex As Exception

                    Try

                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If

                    Catch ex2 As Exception

                    End Try
                End Try

                Return -1

            End Function

            ''' <summary>
            ''' Gets the ID for a setting item
            ''' </summary>
            ''' <remarks>Returns -1 if no ID is found</remarks>
            Public Function GetIDforSettingListItem(ByVal pItemName As GroupSettingType) As Integer

                Try

                    ' Matches on setting type alone, so only the first entry of a given type can
                    ' ever be found.
                    For i As Integer = 0 To m_SettingsList.Count - 1

                        If m_SettingsList(i).SettingType = pItemName Then
                            Return i
                        End If

                    Next

                    Return -1


                Catch ex As Exception

                    Try

                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If

                    Catch ex2 As Exception

                    End Try
                End Try

                Return -1

            End Function
            ''' <summary>
            ''' Gets the ID for a mime item string
            ''' </summary>
            ''' <remarks>Returns -1 if no ID is found BY STRING NAME</remarks>
            Public Function GetIDforMimeListItem(ByVal pItemName As String) As Integer

                Try

                    For i As Integer = 0 To m_MimeList.Count - 1

                        ' Passing True makes this match case-insensitive, e.g. "text/HTML" finds a
                        ' stored "text/html".
                        If String.Compare(m_MimeList(i).MimeType, pItemName, True) = 0 Then
                            Return i
                        End If

                    Next

                    Return -1


                Catch ex As Exception

                    Try

                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If

                    Catch ex2 As Exception

                    End Try
                End Try

                Return -1

            End Function

            ''' <summary>
            ''' Leaves the application-data reference unset, so exceptions in the lookups are
            ''' swallowed without being logged.
            ''' </summary>
            Public Sub New()

                m_allowlist.Clear()
                m_BlockList.Clear()
                m_WhiteList.Clear()
                m_ActionsList.Clear()
                m_SettingsList.Clear()
                m_MimeList.Clear()

            End Sub
            ''' <summary>
            ''' The stored reference is the one the catch blocks use for logging.
            ''' </summary>
            Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)

                m_ReferenceToApplicationData = pReferenceToApplicationData

                m_allowlist.Clear()
                m_BlockList.Clear()
                m_WhiteList.Clear()
                m_ActionsList.Clear()
                m_SettingsList.Clear()
                m_MimeList.Clear()

            End Sub
            ''' <summary>
            ''' The only constructor that sets the policy name and type. The others keep an empty
            ''' name and PolicyType.Block.
            ''' </summary>
            Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData,
                           ByVal p_PolicyName As String,
                           ByVal p_PolicyType As PolicyType)

                m_ReferenceToApplicationData = pReferenceToApplicationData
                m_PolicyName = p_PolicyName
                m_PolicyType = p_PolicyType

                m_allowlist.Clear()
                m_BlockList.Clear()
                m_WhiteList.Clear()
                m_ActionsList.Clear()
                m_SettingsList.Clear()
                m_MimeList.Clear()

            End Sub


            ''' <summary>
            ''' One allow-list entry: a name pattern, website and executable flags, who added it,
            ''' and derived compare data.
            ''' </summary>
            Class clsAllowListItem

                Private m_ItemName As String
                Private mAllowedWebsite As AnswerType = AnswerType.No
                Private mAllowedExe As AnswerType = AnswerType.No
                Private m_WhoAddedItem As String = ""
                Private m_ReferenceToApplicationData As clsApplicationData

                ''' <summary>
                ''' Derived from m_ItemName by CalculateCompareMethod. They stay at CompareNone and
                ''' "" until that runs, and the ItemName setter does not refresh them.
                ''' </summary>
                Private m_CompareType As CompareType = CompareType.CompareNone, m_ItemNameToCompare As String = ""

                ''' <summary>
                ''' XmlIgnore keeps this derived value out of XML serialization, so it has to be
                ''' recomputed after the name is restored.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> _
                Public ReadOnly Property CompareType() As CompareType
                    Get
                        Return m_CompareType
                    End Get
                End Property
                <System.Xml.Serialization.XmlIgnore()> _
                Public ReadOnly Property ItemNameToCompare() As String
                    Get
                        Return m_ItemNameToCompare
                    End Get
                End Property
                ''' <summary>
                ''' Names with [, ], ? or ! become CompareLike unchanged, e.g. "a?c" gives "A?C".
                ''' Otherwise a name that starts and ends with * becomes CompareIndexOf with the
                ''' outer stars removed, e.g. "*abc*" gives "ABC". If a * remains, as in "*a*b*" or
                ''' "abc*", it falls back to CompareLike on the whole name, giving "*A*B*" or
                ''' "ABC*". Any other name, e.g. "abc", becomes CompareEquals with "ABC".
                ''' </summary>
                Public Sub CalculateCompareMethod()

                    Dim ltmpItemName As String = m_ItemName

                    ' A Nothing name leaves both compare fields as they were.
                    If ltmpItemName Is Nothing Then
                        Exit Sub
                    End If

                    ' Reset first so a previous type cannot carry over. An empty name then throws
                    ' at the Substring call below, leaving CompareNone with the previous match
                    ' string.
                    m_CompareType = CompareType.CompareNone

                    If ltmpItemName.IndexOf("[") > -1 Or ltmpItemName.IndexOf("]") > -1 Or ltmpItemName.IndexOf("?") > -1 Or ltmpItemName.IndexOf("!") > -1 Then
                        m_CompareType = CompareType.CompareLike
                    End If

                    If m_CompareType = CompareType.CompareNone Then
                        If ltmpItemName.Substring(0, 1) = "*" And ltmpItemName.Substring(ltmpItemName.Length - 1, 1) = "*" Then
                            m_CompareType = CompareType.CompareIndexOf
                            ltmpItemName = ltmpItemName.Substring(1, ltmpItemName.Length - 2)
                        End If
                        ' Checked on the stripped name, so only inner stars force a Like match.
                        ' The name is then restored so the pattern keeps its outer stars.
                        If ltmpItemName.IndexOf("*") > -1 Then
                            m_CompareType = CompareType.CompareLike
                            ltmpItemName = m_ItemName
                        Else
                            ' Keeps CompareIndexOf from the branch above from being overwritten.
                            If m_CompareType = CompareType.CompareNone Then
                                m_CompareType = CompareType.CompareEquals
                            End If
                        End If
                    End If

                    ' The stored pattern is uppercased, so whatever is matched against it must be
                    ' uppercased too.
                    m_ItemNameToCompare = ltmpItemName.ToUpper

                End Sub
                Public ReadOnly Property ReferenceToApplicationData As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property
                Public Property WhoAddedItem As String
                    Get
                        Return m_WhoAddedItem
                    End Get
                    Set(ByVal value As String)
                        m_WhoAddedItem = value
                    End Set
                End Property
                Public Property ItemName As String
                    Get
                        Return m_ItemName
                    End Get
                    Set(ByVal value As String)
                        m_ItemName = value
                    End Set
                End Property
                Public Property AllowedWebite As AnswerType
                    Get
                        Return mAllowedWebsite
                    End Get
                    Set(ByVal value As AnswerType)
                        mAllowedWebsite = value
                    End Set
                End Property
                Public Property AllowedEXE As AnswerType
                    Get
                        Return mAllowedExe
                    End Get
                    Set(ByVal value As AnswerType)
                        mAllowedExe = value
                    End Set
                End Property
                ''' <summary>
                ''' Parses a record whose fields are separated by character code 1. Field 0 is the
                ''' name, field 1 is a two-character flag string, and field 2 is who added the item.
                ''' Extra fields are ignored, and missing ones leave current values. E.g. fields
                ''' "notepad.exe", "10" and "admin" set the website flag to the AnswerType with
                ''' value 1 and the exe flag to value 0. Compare data is not refreshed here.
                ''' </summary>
                Public Sub SetAllowedItemDetails(ByVal pAllowedItem As String)

                    Try

                        Dim lReturnString As String = ""

                        Dim larrAllowItems() As String = Split(pAllowedItem, ChrW(1))

                        Dim lintCount As Integer

                        ' A record with no separator yields one field and sets only the name.
                        For lintCount = 0 To larrAllowItems.Length - 1
                            Select Case lintCount
                                Case 0
                                    m_ItemName = larrAllowItems(0)
                                Case 1
                                    lReturnString = larrAllowItems(1)
                                Case 2
                                    m_WhoAddedItem = larrAllowItems(2)
                            End Select
                        Next

                        ' Each flag character is converted as a number. A non-numeric or missing
                        ' second character throws; the exception is logged and the website flag
                        ' already set is kept.
                        If lReturnString <> "" Then

                            mAllowedWebsite = CType(Mid(lReturnString, 1, 1), AnswerType)
                            mAllowedExe = CType(Mid(lReturnString, 2, 1), AnswerType)

                        End If

                    Catch ex As Exception

                        Try

                            If Not m_ReferenceToApplicationData Is Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If

                        Catch ex2 As Exception

                        End Try

                    End Try
                End Sub
                ''' <summary>
                ''' Returns the XML form from clsXMLSerialise, not the character-code-1 record that
                ''' SetAllowedItemDetails reads, so the two methods are not inverses.
                ''' </summary>
                Public Function GetAllowedItemAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function
                ''' <summary>
                ''' Attaching the reference also recomputes the compare data. Any exception from
                ''' that is ignored, so the item keeps whatever compare state CalculateCompareMethod
                ''' reached.
                ''' </summary>
                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)

                    m_ReferenceToApplicationData = p_Ref

                    Try

                        CalculateCompareMethod()

                    Catch ex As Exception

                    End Try

                End Sub

                ''' <summary>
                ''' Leaves the reference unset, so SetAllowedItemDetails failures are swallowed
                ''' without logging until SetRefToApplicationData is called.
                ''' </summary>
                Public Sub New()

                End Sub
                Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)

                    m_ReferenceToApplicationData = pReferenceToApplicationData

                End Sub
                ''' <summary>
                ''' Sets the stored fields only. CompareType and ItemNameToCompare stay unset until
                ''' CalculateCompareMethod or SetRefToApplicationData runs.
                ''' </summary>
                Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData,
                    ByVal pItemName As String,
                    ByVal pAllowedWebsite As AnswerType,
                    ByVal pAllowedExe As AnswerType,
                    ByVal pWhoAddedItem As String)

                    m_ReferenceToApplicationData = pReferenceToApplicationData

                    Try

                        m_ItemName = pItemName
                        Me.mAllowedWebsite = pAllowedWebsite
                        Me.mAllowedExe = pAllowedExe
                        Me.m_WhoAddedItem = pWhoAddedItem

                    Catch ex As Exception

                        Try

                            If Not m_ReferenceToApplicationData Is Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If

                        Catch ex2 As Exception

                        End Try
                    End Try
                End Sub
            End Class

            Partial Class clsBlockListItem


                ''' <summary>
                ''' One block-list rule: a name pattern, which targets it applies to, severity,
                ''' masking and alert options, follow-up actions, and derived compare data.
                ''' </summary>
                Private m_ItemName As String = ""
                Private m_BlockedCaption As AnswerType = AnswerType.No
                Private m_BlockedContent As AnswerType = AnswerType.No
                Private m_BlockedURL As AnswerType = AnswerType.No
                Private m_BlockedFile As AnswerType = AnswerType.No
                Private m_BlockedWord As AnswerType = AnswerType.No
                Private m_BlockedEmailText As AnswerType = AnswerType.No
                Private m_BlockedWindowClass As AnswerType = AnswerType.No
                Private m_BlockSeverityLevel As SeverityLevel = SeverityLevel.Minor
                Private m_MaskBlock As AnswerType = AnswerType.No
                Private m_DetectOnly As AnswerType = AnswerType.No
                Private m_MaskAllOnBlockScreen As AnswerType = AnswerType.No
                Private m_WhoAddedItem As String = ""
                ''' <summary>
                ''' Starts empty. CreatePerformActionsList replaces it wholesale, and the
                ''' PerformActions setter can swap in another list.
                ''' </summary>
                Private m_PerformActions As New List(Of clsBlockListItemAction)
                Private m_AlertConsoles As AnswerType = AnswerType.No
                Private m_AlertConsoleGroup As String = ""
                Private m_ReferenceToApplicationData As clsApplicationData

                ''' <summary>
                ''' Derived by CalculateCompareMethod and excluded from XML. Editing ItemName does
                ''' not refresh them.
                ''' </summary>
                Private m_CompareType As CompareType = CompareType.CompareNone, m_ItemNameToCompare As String = ""

                Private m_ItemDescription As String = ""
                Private m_IsMetroBlock As AnswerType = AnswerType.No

                <System.Xml.Serialization.XmlIgnore()> _
                Public ReadOnly Property CompareType() As CompareType
                    Get
                        Return m_CompareType
                    End Get
                End Property
                <System.Xml.Serialization.XmlIgnore()> _
                Public ReadOnly Property ItemNameToCompare() As String
                    Get
                        Return m_ItemNameToCompare
                    End Get
                End Property
                ''' <summary>
                ''' Same classification as the allow-list item's version, but with no Nothing check.
                ''' A Nothing or empty name throws after CompareType has been reset to CompareNone,
                ''' and SetRefToApplicationData swallows that exception.
                ''' </summary>
                Public Sub CalculateCompareMethod()

                    Dim ltmpItemName As String = m_ItemName

                    m_CompareType = CompareType.CompareNone

                    'Check for special characters
                    If ltmpItemName.IndexOf("[") > -1 Or ltmpItemName.IndexOf("]") > -1 Or ltmpItemName.IndexOf("?") > -1 Or ltmpItemName.IndexOf("!") > -1 Then
                        m_CompareType = CompareType.CompareLike
                    End If

                    If m_CompareType = CompareType.CompareNone Then
                        ' E.g. "*game*" becomes CompareIndexOf on "GAME", while "*ga*me*" keeps an
                        ' inner star and becomes CompareLike on "*GA*ME*".
                        If ltmpItemName.Substring(0, 1) = "*" And ltmpItemName.Substring(ltmpItemName.Length - 1, 1) = "*" Then
                            m_CompareType = CompareType.CompareIndexOf
                            ltmpItemName = ltmpItemName.Substring(1, ltmpItemName.Length - 2)
                        End If
                        If ltmpItemName.IndexOf("*") > -1 Then
                            m_CompareType = CompareType.CompareLike
                            ltmpItemName = m_ItemName
                        Else
                            If m_CompareType = CompareType.CompareNone Then
                                m_CompareType = CompareType.CompareEquals
                            End If
                        End If
                    End If

                    m_ItemNameToCompare = ltmpItemName.ToUpper

                End Sub
                Public ReadOnly Property ReferenceToApplicationData As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property
                ''' <summary>
                ''' Recomputes the compare data whenever the reference is attached. Errors from the
                ''' recompute are ignored.
                ''' </summary>
                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)

                    m_ReferenceToApplicationData = p_Ref

                    Try

                        CalculateCompareMethod()

                    Catch ex As Exception

                    End Try

                End Sub

                ''' <summary>
                ''' MaskAll takes precedence and gives five stars whatever the name's length.
                ''' Otherwise MaskBlock replaces vowels in the trimmed name with underscores, e.g. "
                ''' Facebook " shows as "F_c_b__k". With neither flag set, the trimmed name is
                ''' shown.
                ''' </summary>
                Public ReadOnly Property ItemNameForDisplayOnWorkstation() As String
                    Get

                        If m_MaskAllOnBlockScreen = AnswerType.Yes Then
                            Return "*****"
                        End If

                        If m_MaskBlock = AnswerType.Yes Then
                            Dim lItemName As String

                            ' Under Option Compare Text, Replace matches case-insensitively, so
                            ' uppercase vowels are masked too, e.g. "Email" becomes "_m__l".
                            lItemName = Replace(m_ItemName.Trim(), "a", "_")
                            lItemName = Replace(lItemName, "e", "_")
                            lItemName = Replace(lItemName, "i", "_")
                            lItemName = Replace(lItemName, "o", "_")
                            lItemName = Replace(lItemName, "u", "_")

                            Return lItemName
                        Else
                            Return m_ItemName.Trim()
                        End If

                    End Get
                End Property
                Public Property ItemName() As String
                    Get
                        Return m_ItemName
                    End Get
                    Set(ByVal value As String)
                        m_ItemName = value
                    End Set
                End Property
                Public Property BlockedCaption() As AnswerType
                    Get
                        Return m_BlockedCaption
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedCaption = value
                    End Set
                End Property
                Public Property BlockedContent() As AnswerType
                    Get
                        Return m_BlockedContent
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedContent = value
                    End Set
                End Property
                Public Property BlockedURL() As AnswerType
                    Get
                        Return m_BlockedURL
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedURL = value
                    End Set
                End Property
                Public Property BlockedFile() As AnswerType
                    Get
                        Return m_BlockedFile
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedFile = value
                    End Set
                End Property
                Public Property MetroAppBlock As AnswerType
                    Get
                        Return m_IsMetroBlock
                    End Get
                    Set(value As AnswerType)
                        m_IsMetroBlock = value
                    End Set
                End Property
                Public Property BlockedWord() As AnswerType
                    Get
                        Return m_BlockedWord
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedWord = value
                    End Set
                End Property
                Public Property BlockedEmailText() As AnswerType
                    Get
                        Return m_BlockedEmailText
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedEmailText = value
                    End Set
                End Property
                Public Property BlockSeverityLevel() As SeverityLevel
                    Get
                        Return m_BlockSeverityLevel
                    End Get
                    Set(ByVal value As SeverityLevel)
                        m_BlockSeverityLevel = value
                    End Set
                End Property
                Public Property BlockedWindowClass() As AnswerType
                    Get
                        Return m_BlockedWindowClass
                    End Get
                    Set(ByVal value As AnswerType)
                        m_BlockedWindowClass = value
                    End Set
                End Property
                Public Property MaskBlock() As AnswerType
                    Get
                        Return m_MaskBlock
                    End Get
                    Set(ByVal value As AnswerType)
                        m_MaskBlock = value
                    End Set
                End Property
                ''' <summary>
                ''' Both branches return the stored value unchanged; the getter has no other effect.
                ''' </summary>
                Public Property MaskAll() As AnswerType
                    Get
                        If m_MaskAllOnBlockScreen = AnswerType.No Then
                            m_MaskAllOnBlockScreen = AnswerType.No
                            Return m_MaskAllOnBlockScreen
                        Else
                            Return m_MaskAllOnBlockScreen
                        End If
                    End Get
                    Set(ByVal value As AnswerType)
                        m_MaskAllOnBlockScreen = value
                    End Set
                End Property
                Public Property DetectOnly() As AnswerType
                    Get
                        Return m_DetectOnly
                    End Get
                    Set(ByVal value As AnswerType)
                        m_DetectOnly = value
                    End Set
                End Property
                Public Property WhoAddedItem As String
                    Get
                        Return m_WhoAddedItem
                    End Get
                    Set(ByVal value As String)
                        m_WhoAddedItem = value
                    End Set
                End Property
                Public Property ItemDescription As String
                    Get
                        Return m_ItemDescription
                    End Get
                    Set(ByVal value As String)
                        m_ItemDescription = value
                    End Set
                End Property
                Public Property AlertConsoles() As AnswerType
                    Get
                        Return m_AlertConsoles
                    End Get
                    Set(ByVal value As AnswerType)
                        m_AlertConsoles = value
                    End Set
                End Property
                Public Property AlertConsoleGroup() As String
                    Get
                        Return m_AlertConsoleGroup
                    End Get
                    Set(ByVal value As String)
                        m_AlertConsoleGroup = value
                    End Set
                End Property
                Public Property PerformActions As List(Of clsBlockListItemAction)
                    Get
                        Return m_PerformActions
                    End Get
                    Set(value As List(Of clsBlockListItemAction))
                        m_PerformActions = value
                    End Set
                End Property
                ''' <summary>
                ''' Rebuilds the action list from entries separated by character code 167, each in
                ''' the form "number|text". The text is everything after the first pipe, so "2|foo"
                ''' and "5|bar|baz" yield actions (2, "foo") and (5, "bar|baz"). Empty entries and
                ''' entries without a pipe are skipped.
                ''' </summary>
                Private Sub CreatePerformActionsList(ByVal p_Data As String)

                    ' The old list is replaced before parsing. On an exception the new list holds
                    ' only the entries parsed before the failing one.
                    m_PerformActions = New List(Of clsBlockListItemAction)

                    Try

                        Dim larrString As String()

                        larrString = p_Data.Split(Chr(167))

                        Dim lintCount As Integer = 0

                        Dim lReason As clsBlockListItemAction

                        For Each lstringData As String In larrString

                            If lstringData.Length > 0 Then

                                lintCount = lstringData.IndexOf("|"c)

                                If lintCount > -1 Then

                                    ' CInt on a non-numeric prefix throws, which stops parsing at
                                    ' that entry. The number is cast straight to
                                    ' BlockedItemActionType.
                                    lReason = New clsBlockListItemAction(CType(CInt(lstringData.Substring(0, lintCount)), BlockedItemActionType), lstringData.Substring(lintCount + 1, lstringData.Length - lintCount - 1))

                                    m_PerformActions.Add(lReason)

                                    lReason = Nothing

                                End If

                            End If

                        Next

                    Catch ex As Exception

                        Try

                            If Not m_ReferenceToApplicationData Is Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If

                        Catch ex2 As Exception

                        End Try

                    End Try

                End Sub
                ''' <summary>
                ''' Returns the XML form produced by clsXMLSerialise.
                ''' </summary>
                Public Function GetBlockedItemAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function


                ''' <summary>
                ''' Leaves the logging reference unset, so CreatePerformActionsList failures are
                ''' swallowed silently until SetRefToApplicationData is called.
                ''' </summary>
                Public Sub New()

                End Sub
                Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)

                    m_ReferenceToApplicationData = pReferenceToApplicationData

                End Sub
            End Class
        End Class

    End Class
End Class
