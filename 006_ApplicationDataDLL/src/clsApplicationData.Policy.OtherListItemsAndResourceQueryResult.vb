' Holds the item types that make up a policy's lists, plus the result object returned when a
' resource is checked against policies. Block-list items carry detection flags and an ordered list
' of clsBlockListItemAction entries. Legacy white-list items turn their name pattern into a
' comparison mode and an uppercase comparison string. Action, setting, firewall and MIME items are
' plain holders that keep a reference to the shared clsApplicationData, which their full
' constructors use to send any exception to its debug log instead of throwing; each item has a
' method that turns it into a string through clsXMLSerialise. clsResourceQueryResult starts as
' Allowed and is reset to its defaults whenever Result is set to Allowed, and Option Compare Text
' makes the string = tests below case-insensitive.
Option Compare Text

Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Management


Partial Public Class clsApplicationData

    Partial Public Class clsPolicies
        Partial Public Class clsPolicy

#Region "Block List classes/enums/subs"


            Partial Public Class clsBlockListItem


                ''' <summary>
                ''' Full constructor: it stores the shared reference first, so the catch block can
                ''' log through it, then copies the match flags, severity, masking, detect-only and
                ''' console-alert answers. Any exception is written to the debug log and swallowed,
                ''' so the caller always gets an object back, even if it is partly filled.
                ''' </summary>
                Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData, ByVal pItemName As String,
                                                                                         ByVal pBlockedCaption As AnswerType,
                                                                                         ByVal pBlockedContent As AnswerType,
                                                                                         ByVal pBlockedURL As AnswerType,
                                                                                         ByVal pBlockedFile As AnswerType,
                                                                                         ByVal pBlockedWord As AnswerType,
                                                                                         ByVal pBlockedEmailText As AnswerType,
                                                                                         ByVal pBlockedWindowClass As AnswerType,
                                                                                         ByVal pBlockSeverityLevel As SeverityLevel,
                                                                                         ByVal pMaskBlock As AnswerType,
                                                                                         ByVal pDetectOnly As AnswerType,
                                                                                         ByVal pAlertConsoles As AnswerType,
                                                                                         ByVal pPerformActions As String,
                                                                                         ByVal pWhoAddedItem As String,
                                                                                         ByVal pItemDescription As String)


                    Try

                        Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                        Me.m_ItemName = pItemName

                        Me.m_BlockedCaption = pBlockedCaption
                        Me.m_BlockedContent = pBlockedContent
                        Me.m_BlockedURL = pBlockedURL
                        Me.m_BlockedFile = pBlockedFile
                        Me.m_BlockedWord = pBlockedWord
                        Me.m_BlockedEmailText = pBlockedEmailText
                        Me.m_BlockedWindowClass = pBlockedWindowClass

                        Me.m_BlockSeverityLevel = pBlockSeverityLevel
                        Me.m_MaskBlock = pMaskBlock
                        Me.m_DetectOnly = pDetectOnly
                        Me.m_WhoAddedItem = pWhoAddedItem

                        Me.m_AlertConsoles = pAlertConsoles

                        Me.m_ItemDescription = pItemDescription

                        ' The action list is built from the raw pPerformActions string as the last
                        ' step, so an exception raised inside CreatePerformActionsList leaves
                        ' every other field already assigned.
                        Me.CreatePerformActionsList(pPerformActions)

                    Catch ex As Exception
                        ' Logging is wrapped in its own Try, so a missing debug log or a failure
                        ' while writing to it is also swallowed; without it, that error would
                        ' escape the constructor.
                        Try
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                Me.m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exEvent As Exception
                        End Try
                    End Try

                End Sub



                ''' <summary>
                ''' One entry of the action list that a block-list item carries and that
                ''' clsResourceQueryResult hands back in PerformTheFollowingActions: an action type
                ''' plus a free-form parameter string. Until they are set, the type is Not_Set and
                ''' the parameters are "".
                ''' </summary>
                Public Class clsBlockListItemAction
                    Private m_ActionType As BlockedItemActionType = BlockedItemActionType.Not_Set
                    Private m_ActionParameters As String = ""

                    Public Property ActionType() As BlockedItemActionType
                        Get
                            Return Me.m_ActionType
                        End Get
                        Set(ByVal Value As BlockedItemActionType)
                            Me.m_ActionType = Value
                        End Set
                    End Property

                    Public Property ActionParameters() As String
                        Get
                            Return Me.m_ActionParameters
                        End Get
                        Set(ByVal Value As String)
                            Me.m_ActionParameters = Value
                        End Set
                    End Property

                    ''' <summary>
                    ''' XmlSerializer requires a public parameterless constructor like this one; it
                    ''' keeps the Not_Set and empty-string defaults.
                    ''' </summary>
                    Public Sub New()
                    End Sub

                    ''' <summary>
                    ''' Both values are stored as given, so passing Nothing for the parameters
                    ''' leaves Nothing instead of the "" default.
                    ''' </summary>
                    Public Sub New(ByVal p_ActionType As BlockedItemActionType, ByVal p_ActionParams As String)
                        m_ActionType = p_ActionType
                        m_ActionParameters = p_ActionParams
                    End Sub

                End Class


            End Class

#End Region
#Region "White list classes/enums - Old Do Not Use"


            ''' <summary>
            ''' White-list entry: a name pattern, allow answers for each kind of match (all default
            ''' No), and answers for screenshot, logging and alert. CompareType and
            ''' ItemNameToCompare are derived from ItemName by CalculateCompareMethod. Neither the
            ''' ItemName setter nor any constructor refreshes them, so they read CompareNone and ""
            ''' until that method or SetRefToApplicationData runs.
            ''' </summary>
            Public Class clsWhiteListItem
                Private m_ItemName As String
                Private mAllowedCaption As AnswerType = AnswerType.No
                Private mAllowedContent As AnswerType = AnswerType.No
                Private mAllowedURL As AnswerType = AnswerType.No
                Private mAllowedFile As AnswerType = AnswerType.No
                Private mAllowedWord As AnswerType = AnswerType.No
                Private mAllowedWindowClass As AnswerType = AnswerType.No
                Private m_WhoAddedItem As String = ""
                Private mTakeScreenshot As AnswerType = AnswerType.No
                Private mLog As AnswerType = AnswerType.No
                Private mAlert As AnswerType = AnswerType.No

                ''' <summary>
                ''' The derived compare values are kept out of the XML form; they come from ItemName
                ''' through CalculateCompareMethod, not from stored data.
                ''' </summary>
                <XmlIgnore()> _
                Public ReadOnly Property CompareType() As CompareType
                    Get
                        CompareType = m_CompareType
                    End Get
                End Property
                <XmlIgnore()> _
                Public ReadOnly Property ItemNameToCompare() As String
                    Get
                        ItemNameToCompare = m_ItemNameToCompare
                    End Get
                End Property

                ''' <summary>
                ''' CompareNone with an empty compare string is the state before
                ''' CalculateCompareMethod has run.
                ''' </summary>
                Private m_CompareType As CompareType = CompareType.CompareNone
                Private m_ItemNameToCompare As String = ""

                ''' <summary>
                ''' Chooses how the name is matched and what text to match against. Worked cases:
                ''' "ab[cd]" or "a?b" become CompareLike with "AB[CD]" or "A?B". "*foo*" becomes
                ''' CompareIndexOf with "FOO". "*fo*o*" strips to "fo*o", which still has a star, so
                ''' it falls back to CompareLike with the full "*FO*O*". "foo*" becomes CompareLike
                ''' with "FOO*", and "foo" becomes CompareEquals with "FOO".
                ''' </summary>
                Public Sub CalculateCompareMethod()
                    Try
                        Dim sItemName As String = Me.m_ItemName
                        ' The mode is reset at the start, so a recomputation after ItemName
                        ' changes cannot keep an earlier mode. A Nothing ItemName throws at the
                        ' first IndexOf below; the catch then leaves CompareNone and the previous
                        ' compare string.
                        Me.m_CompareType = CompareType.CompareNone

                        ' Any of [, ], ? or ! marks a Like-style pattern. Or evaluates all four
                        ' tests, so their order does not matter.
                        If sItemName.IndexOf("[") > -1 Or sItemName.IndexOf("]") > -1 Or sItemName.IndexOf("?") > -1 Or sItemName.IndexOf("!") > -1 Then
                            Me.m_CompareType = CompareType.CompareLike
                        End If

                        ' Star handling runs only when no Like character was found; a name such as
                        ' "[a]*" keeps CompareLike with its stars untouched.
                        If Me.m_CompareType = CompareType.CompareNone Then
                            ' A leading and a trailing star together mean a substring search, so
                            ' both stars are removed. And evaluates both sides, so an empty name
                            ' throws on Substring(0, 1), leaving CompareNone. A lone "*" passes
                            ' the test, sets CompareIndexOf, then throws on Substring(1, -1). In
                            ' both cases the catch keeps the previous compare string. "**" yields
                            ' CompareIndexOf with an empty compare string.
                            If sItemName.Substring(0, 1) = "*" And sItemName.Substring(sItemName.Length - 1, 1) = "*" Then
                                Me.m_CompareType = CompareType.CompareIndexOf
                                sItemName = sItemName.Substring(1, sItemName.Length - 2)
                            End If

                            ' A star anywhere else, including one left inside a stripped "*x*y*",
                            ' needs wildcard matching, so the original unstripped name is
                            ' restored. The ElseIf fires only when no earlier rule chose a mode,
                            ' giving exact equality.
                            If sItemName.IndexOf("*") > -1 Then
                                Me.m_CompareType = CompareType.CompareLike
                                sItemName = Me.m_ItemName
                            ElseIf Me.m_CompareType = CompareType.CompareNone Then
                                Me.m_CompareType = CompareType.CompareEquals
                            End If
                        End If

                        ' The compare text is stored uppercase; for CompareLike it is the whole
                        ' pattern, wildcard characters included.
                        Me.m_ItemNameToCompare = sItemName.ToUpper()
                    Catch ex As Exception
                    End Try
                End Sub

                ''' <summary>
                ''' Besides storing the shared reference, this recomputes the compare fields from
                ''' the current ItemName. Calling it after ItemName has been set or changed brings
                ''' CompareType and ItemNameToCompare up to date.
                ''' </summary>
                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)
                    Me.m_ReferenceToApplicationData = p_Ref
                    Try
                        Me.CalculateCompareMethod()
                    Catch ex As Exception
                    End Try
                End Sub

                Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property

                ''' <summary>
                ''' Setting ItemName does not recompute CompareType or ItemNameToCompare; call
                ''' CalculateCompareMethod or SetRefToApplicationData afterwards.
                ''' </summary>
                Public Property ItemName() As String
                    Get
                        Return Me.m_ItemName
                    End Get
                    Set(ByVal Value As String)
                        Me.m_ItemName = Value
                    End Set
                End Property

                Public Property WhoAddedItem() As String
                    Get
                        Return Me.m_WhoAddedItem
                    End Get
                    Set(ByVal Value As String)
                        Me.m_WhoAddedItem = Value
                    End Set
                End Property

                Public Property AllowedCaption() As AnswerType
                    Get
                        Return mAllowedCaption
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAllowedCaption = Value
                    End Set
                End Property

                Public Property AllowedContent() As AnswerType
                    Get
                        Return mAllowedContent
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAllowedContent = Value
                    End Set
                End Property

                Public Property AllowedURL() As AnswerType
                    Get
                        Return mAllowedURL
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAllowedURL = Value
                    End Set
                End Property

                Public Property AllowedFile() As AnswerType
                    Get
                        Return mAllowedFile
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAllowedFile = Value
                    End Set
                End Property

                Public Property AllowedWord() As AnswerType
                    Get
                        Return mAllowedWord
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAllowedWord = Value
                    End Set
                End Property

                Public Property AllowedWindowClass() As AnswerType
                    Get
                        Return mAllowedWindowClass
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAllowedWindowClass = Value
                    End Set
                End Property

                Public Property TakeScreenShot() As AnswerType
                    Get
                        Return mTakeScreenshot
                    End Get
                    Set(ByVal Value As AnswerType)
                        mTakeScreenshot = Value
                    End Set
                End Property

                Public Property LogActivation() As AnswerType
                    Get
                        Return mLog
                    End Get
                    Set(ByVal Value As AnswerType)
                        mLog = Value
                    End Set
                End Property

                Public Property Alert() As AnswerType
                    Get
                        Return mAlert
                    End Get
                    Set(ByVal Value As AnswerType)
                        mAlert = Value
                    End Set
                End Property

                ''' <summary>
                ''' Returns the item as the string produced by clsXMLSerialise.Serialise.
                ''' </summary>
                Public Function GetWhiteListItemAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function

                ''' <summary>
                ''' Leaves the shared reference and ItemName as Nothing; running
                ''' CalculateCompareMethod before ItemName is set ends in the Nothing case described
                ''' there.
                ''' </summary>
                Sub New()

                End Sub

                Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                End Sub

                ''' <summary>
                ''' Full constructor: the reference is stored before the Try so it is available for
                ''' logging, then the name and every answer are copied. CalculateCompareMethod is
                ''' not called, so the compare fields stay CompareNone and "" until it or
                ''' SetRefToApplicationData runs.
                ''' </summary>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData, ByVal pItemName As String, ByVal pAllowedCaption As AnswerType,
                                                                                                             ByVal pAllowedContent As AnswerType,
                                                                                                             ByVal pAllowedURL As AnswerType,
                                                                                                             ByVal pAllowedFile As AnswerType,
                                                                                                             ByVal pAllowedWord As AnswerType,
                                                                                                             ByVal pAllowedWindowClass As AnswerType,
                                                                                                             ByVal pWhoAddedItem As String,
                                                                                                             ByVal pScreenshot As AnswerType,
                                                                                                             ByVal pLog As AnswerType,
                                                                                                             ByVal pAlert As AnswerType)

                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                    Try

                        Me.m_ItemName = pItemName
                        Me.mAllowedCaption = pAllowedCaption
                        Me.mAllowedContent = pAllowedContent
                        Me.mAllowedURL = pAllowedURL
                        Me.mAllowedFile = pAllowedFile
                        Me.mAllowedWord = pAllowedWord
                        Me.mAllowedWindowClass = pAllowedWindowClass
                        Me.m_WhoAddedItem = pWhoAddedItem
                        Me.mTakeScreenshot = pScreenshot
                        mAlert = pAlert
                        mLog = pLog

                    Catch ex As Exception
                        Try
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                Me.m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exEvent As Exception
                        End Try
                    End Try

                End Sub

                ''' <summary>
                ''' Set only through the constructors or SetRefToApplicationData, and exposed
                ''' through a read-only property.
                ''' </summary>
                Private m_ReferenceToApplicationData As clsApplicationData
            End Class

#End Region
#Region "Group classes - Action List"

            ''' <summary>
            ''' Policy action entry: a type, integer start and end values, a parameter string and
            ''' who added it. PerformActionAt and PerformActionUntil stay at -1 unless set by the
            ''' full constructor or their setters.
            ''' </summary>
            Public Class clsActionListItem
                Private mActionType As PolicyActionType
                Private m_PerformActionAt As Integer = -1
                Private m_PerformActionUntil As Integer = -1
                ''' <summary>
                ''' This field has no initialiser, so ActionParameters returns Nothing rather than
                ''' "" for items built with the parameterless or reference-only constructor.
                ''' </summary>
                Private mActionParamaters As String
                Private m_WhoAddedItem As String = ""
                Private m_ReferenceToApplicationData As clsApplicationData

                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)
                    Me.m_ReferenceToApplicationData = p_Ref
                End Sub

                Public Property PerformActionAt() As Integer
                    Get
                        Return Me.m_PerformActionAt
                    End Get
                    Set(ByVal Value As Integer)
                        Me.m_PerformActionAt = Value
                    End Set
                End Property

                Public Property PerformActionUntil() As Integer
                    Get
                        Return Me.m_PerformActionUntil
                    End Get
                    Set(ByVal Value As Integer)
                        Me.m_PerformActionUntil = Value
                    End Set
                End Property

                Public Property WhoAddedItem() As String
                    Get
                        Return Me.m_WhoAddedItem
                    End Get
                    Set(ByVal Value As String)
                        Me.m_WhoAddedItem = Value
                    End Set
                End Property

                Public Property ActionType() As PolicyActionType
                    Get
                        Return mActionType
                    End Get
                    Set(ByVal Value As PolicyActionType)
                        mActionType = Value
                    End Set
                End Property

                Public Property ActionParameters() As String
                    Get
                        Return mActionParamaters
                    End Get
                    Set(ByVal Value As String)
                        mActionParamaters = Value
                    End Set
                End Property

                ''' <summary>
                ''' Returns the action as the string produced by clsXMLSerialise.Serialise.
                ''' </summary>
                Public Function GetPolicyActionAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function

                ''' <summary>
                ''' Every other field keeps its default: -1 for both timing values, the enum's zero
                ''' value for the action type, Nothing for the parameters and "" for who added it.
                ''' </summary>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                End Sub

                ''' <summary>
                ''' All values are stored as given, without comparing PerformActionAt to
                ''' PerformActionUntil; failures go to the debug log instead of being thrown.
                ''' </summary>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData, ByVal pActionType As PolicyActionType, ByVal pPerformActionAt As Integer, ByVal pPerformActionUntil As Integer, ByVal pActionParameters As String, ByVal pWhoAddedItem As String)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                    Try
                        m_PerformActionAt = pPerformActionAt
                        m_PerformActionUntil = pPerformActionUntil
                        mActionType = pActionType
                        mActionParamaters = pActionParameters
                        Me.m_WhoAddedItem = pWhoAddedItem
                    Catch ex As Exception
                        Try
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                Me.m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exEvent As Exception
                        End Try
                    End Try

                End Sub

                ''' <summary>
                ''' Parameterless constructor; the shared reference stays Nothing until
                ''' SetRefToApplicationData is called.
                ''' </summary>
                Sub New()
                End Sub

            End Class

#End Region

#Region "Group classes - Setting List"


            ''' <summary>
            ''' Group setting entry: a GroupSettingType, its parameter string and who added it. The
            ''' shared reference is used only by the full constructor, to log an exception.
            ''' </summary>
            Public Class clsSettingListItem

                Private m_SettingType As GroupSettingType
                ''' <summary>
                ''' This field has no initialiser, so SettingParamaters is Nothing, not "", until it
                ''' is set.
                ''' </summary>
                Private m_SettingParamaters As String
                Private m_WhoAddedItem As String = ""
                Private m_ReferenceToApplicationData As clsApplicationData

                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)
                    Me.m_ReferenceToApplicationData = p_Ref
                End Sub

                Public Property WhoAddedItem() As String
                    Get
                        Return Me.m_WhoAddedItem
                    End Get
                    Set(ByVal Value As String)
                        Me.m_WhoAddedItem = Value
                    End Set
                End Property

                Public Property SettingType() As GroupSettingType
                    Get
                        Return Me.m_SettingType
                    End Get
                    Set(ByVal Value As GroupSettingType)
                        Me.m_SettingType = Value
                    End Set
                End Property

                Public Property SettingParamaters() As String
                    Get
                        Return m_SettingParamaters
                    End Get
                    Set(ByVal Value As String)
                        m_SettingParamaters = Value
                    End Set
                End Property

                Public Function GetPolicySettingsAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function

                Sub New()

                End Sub

                Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                End Sub

                ''' <summary>
                ''' Values are copied as given; an exception goes to the debug log when the
                ''' reference is present and is otherwise dropped.
                ''' </summary>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData, ByVal p_SettingType As GroupSettingType, ByVal p_SettingParameters As String, ByVal p_WhoAddedItem As String)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData

                    Try
                        Me.m_SettingType = p_SettingType
                        m_SettingParamaters = p_SettingParameters
                        Me.m_WhoAddedItem = p_WhoAddedItem
                    Catch ex As Exception
                        Try
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                Me.m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If

                        Catch exEvent As Exception
                        End Try
                    End Try

                End Sub
            End Class

#End Region

#Region "other List classes"
            ''' <summary>
            ''' Firewall entry. The application name, website address and port all default to "*",
            ''' so an item built with the parameterless or reference-only constructor holds "*" in
            ''' all three. Port is a string, which lets it hold "*" like the other two.
            ''' </summary>
            Public Class clsFirewallListItem
                Private m_ApplicationName As String = "*"
                Private m_WebsiteAddress As String = "*"
                Private m_Port As String = "*"
                Private m_WhoAddedItem As String = ""

                Private m_ReferenceToApplicationData As clsApplicationData
                Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property

                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)
                    Me.m_ReferenceToApplicationData = p_Ref
                End Sub

                Public Property WhoAddedItem() As String
                    Get
                        Return Me.m_WhoAddedItem
                    End Get
                    Set(ByVal Value As String)
                        Me.m_WhoAddedItem = Value
                    End Set
                End Property

                Public Property ApplicationName() As String
                    Get
                        Return Me.m_ApplicationName
                    End Get
                    Set(ByVal Value As String)
                        Me.m_ApplicationName = Value
                    End Set
                End Property

                Public Property WebsiteAddress() As String
                    Get
                        Return Me.m_WebsiteAddress
                    End Get
                    Set(ByVal Value As String)
                        Me.m_WebsiteAddress = Value
                    End Set
                End Property

                Public Property Port() As String
                    Get
                        Return Me.m_Port
                    End Get
                    Set(ByVal Value As String)
                        Me.m_Port = Value
                    End Set
                End Property

                ''' <summary>
                ''' Returns the firewall entry as the string produced by clsXMLSerialise.Serialise.
                ''' </summary>
                Public Function GetFirewallItemAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function

                Sub New()

                End Sub

                Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                End Sub

                ''' <summary>
                ''' Values are stored as given, so passing Nothing replaces the "*" default with
                ''' Nothing rather than keeping it.
                ''' </summary>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData, ByVal p_ApplicationName As String, ByVal p_WebsiteAddress As String, ByVal p_Port As String, ByVal p_WhoAddedItem As String)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData

                    Try
                        Me.m_ApplicationName = p_ApplicationName
                        Me.m_WebsiteAddress = p_WebsiteAddress
                        Me.m_Port = p_Port
                        Me.m_WhoAddedItem = p_WhoAddedItem
                    Catch ex As Exception
                        Try
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                Me.m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exEvent As Exception
                        End Try
                    End Try

                End Sub

            End Class

            ''' <summary>
            ''' MIME list entry: one MIME type string, "" by default, plus who added it.
            ''' </summary>
            Public Class clsMimeListItem
                Private m_MimeType As String = ""
                Private m_WhoAddedItem As String = ""

                Private m_ReferenceToApplicationData As clsApplicationData
                Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property

                Public Sub SetRefToApplicationData(ByRef p_Ref As clsApplicationData)
                    Me.m_ReferenceToApplicationData = p_Ref
                End Sub

                Public Property WhoAddedItem() As String
                    Get
                        Return Me.m_WhoAddedItem
                    End Get
                    Set(ByVal Value As String)
                        Me.m_WhoAddedItem = Value
                    End Set
                End Property

                Public Property MimeType() As String
                    Get
                        Return Me.m_MimeType
                    End Get
                    Set(ByVal Value As String)
                        Me.m_MimeType = Value
                    End Set
                End Property

                Public Function GetMimeItemAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function

                Sub New()

                End Sub

                Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData
                End Sub

                ''' <summary>
                ''' Copies both strings as given and logs any exception through the shared
                ''' reference, without rethrowing.
                ''' </summary>
                Sub New(ByRef pReferenceToApplicationData As clsApplicationData, ByVal p_MimeType As String, ByVal p_WhoAddedItem As String)
                    Me.m_ReferenceToApplicationData = pReferenceToApplicationData

                    Try
                        Me.m_MimeType = p_MimeType
                        Me.m_WhoAddedItem = p_WhoAddedItem
                    Catch ex As Exception
                        Try
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                Me.m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exEvent As Exception
                        End Try
                    End Try

                End Sub

            End Class
#End Region

        End Class

    End Class

    ''' <summary>
    ''' Outcome of checking a resource against the policies. A new instance reads Allowed, with
    ''' Minor severity, Low priority, an empty action list and empty strings. Setting Result to
    ''' Allowed wipes the blocking details, so Result has to be assigned before those details, not
    ''' after.
    ''' </summary>
    Public Class clsResourceQueryResult
        Private m_Result As ResourceQueryResult = ResourceQueryResult.Allowed
        Private m_BlockSeverityLevel As SeverityLevel = SeverityLevel.Minor
        Private m_DetectOnly As Boolean = False
        Private m_PolicyBlockedForViolation As String = ""
        Private m_PolicyBlockedForDisplay As String = ""
        ''' <summary>
        ''' Starts as an empty list, so PerformTheFollowingActions is Nothing only if a caller
        ''' assigns Nothing through its setter.
        ''' </summary>
        Private m_PerformTheFollowingActions As New List(Of clsPolicies.clsPolicy.clsBlockListItem.clsBlockListItemAction)
        Private m_PolicyPriorityOfBlockingPolicy As GroupPriorityType = GroupPriorityType.Low
        Private m_ReasonBlockedForViolation As String = ""
        Private m_ReasonBlockedForDisplay As String = ""
        Private m_DescriptionOfBlock As String = ""
        Private m_AlertConsolesGroup As String = ""

        ''' <summary>
        ''' Nothing by default; the Allowed reset in Result does not touch it.
        ''' </summary>
        Private m_WhiteListedItem As clsPolicies.clsPolicy.clsWhiteListItem = Nothing

        Public Property WhiteListedItem() As clsPolicies.clsPolicy.clsWhiteListItem
            Get
                Return Me.m_WhiteListedItem
            End Get
            Set(ByVal Value As clsPolicies.clsPolicy.clsWhiteListItem)
                Me.m_WhiteListedItem = Value
            End Set
        End Property

        Public Property ReasonBlockedForViolation() As String
            Get
                Return Me.m_ReasonBlockedForViolation
            End Get
            Set(ByVal Value As String)
                Me.m_ReasonBlockedForViolation = Value
            End Set
        End Property
        ''' <summary>
        ''' Setting this to "*****" also masks the value returned by PolicyBlockedForDisplay.
        ''' </summary>
        Public Property ReasonBlockedForDisplay() As String
            Get
                Return Me.m_ReasonBlockedForDisplay
            End Get
            Set(ByVal value As String)
                Me.m_ReasonBlockedForDisplay = value
            End Set
        End Property

        Public Property BlockItemDescription() As String
            Get
                Return Me.m_DescriptionOfBlock
            End Get
            Set(ByVal Value As String)
                Me.m_DescriptionOfBlock = Value
            End Set
        End Property

        ''' <summary>
        ''' Result doubles as a reset: assigning Allowed restores the blocking fields to their
        ''' defaults.
        ''' </summary>
        Public Property Result() As ResourceQueryResult
            Get
                Return Me.m_Result
            End Get
            Set(ByVal Value As ResourceQueryResult)
                Me.m_Result = Value
                ' Any value other than Allowed is stored without touching the other fields.
                ' Assigning Allowed again on an allowed result repeats the reset.
                If Me.m_Result = ResourceQueryResult.Allowed Then
                    Me.m_BlockSeverityLevel = SeverityLevel.Minor
                    Me.m_DetectOnly = False
                    Me.m_PolicyBlockedForViolation = ""
                    Me.m_PolicyBlockedForDisplay = ""
                    ' A new list instance is created instead of clearing the old one, so code
                    ' still holding the previous list keeps its entries.
                    Me.m_PerformTheFollowingActions = New List(Of clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem.clsBlockListItemAction)
                    Me.m_PolicyPriorityOfBlockingPolicy = GroupPriorityType.Low
                    Me.m_ReasonBlockedForViolation = ""
                    Me.m_ReasonBlockedForDisplay = ""
                    Me.m_DescriptionOfBlock = ""
                    ' The field starts as "", but the reset sets "NONE", so an untouched result
                    ' and one explicitly set to Allowed differ here.
                    Me.m_AlertConsolesGroup = "NONE"
                End If
            End Set
        End Property
        Public Property AlertConsolesGroup() As String
            Get
                Return Me.m_AlertConsolesGroup
            End Get
            Set(ByVal Value As String)
                Me.m_AlertConsolesGroup = Value
            End Set
        End Property

        Public Property BlockSeverityLevel() As SeverityLevel
            Get
                Return Me.m_BlockSeverityLevel
            End Get
            Set(ByVal Value As SeverityLevel)
                Me.m_BlockSeverityLevel = Value
            End Set
        End Property

        Public Property DetectOnly() As Boolean
            Get
                Return Me.m_DetectOnly
            End Get
            Set(ByVal Value As Boolean)
                Me.m_DetectOnly = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike PolicyBlockedForDisplay, this getter returns the stored value even when the
        ''' display reason is masked.
        ''' </summary>
        Public Property PolicyBlockedForViolation() As String
            Get
                Return Me.m_PolicyBlockedForViolation
            End Get
            Set(ByVal Value As String)
                Me.m_PolicyBlockedForViolation = Value
            End Set
        End Property

        Public Property PolicyBlockedForDisplay() As String
            Get
                ' When the display reason is exactly "*****", the getter returns that same masked
                ' string instead of the stored policy name. The stored value is kept and shows
                ' again once the reason changes; the setter always stores what it is given.
                If Me.m_ReasonBlockedForDisplay = "*****" Then
                    Return "*****"
                End If
                Return Me.m_PolicyBlockedForDisplay
            End Get
            Set(ByVal Value As String)
                Me.m_PolicyBlockedForDisplay = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the live list, so changes a caller makes to it change this result.
        ''' </summary>
        Public Property PerformTheFollowingActions() As List(Of clsPolicies.clsPolicy.clsBlockListItem.clsBlockListItemAction)
            Get
                Return Me.m_PerformTheFollowingActions
            End Get
            Set(ByVal Value As List(Of clsPolicies.clsPolicy.clsBlockListItem.clsBlockListItemAction))
                Me.m_PerformTheFollowingActions = Value
            End Set
        End Property

        Public Property PolicyPriorityOfBlockingPolicy() As GroupPriorityType
            Get
                Return Me.m_PolicyPriorityOfBlockingPolicy
            End Get
            Set(ByVal Value As GroupPriorityType)
                Me.m_PolicyPriorityOfBlockingPolicy = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the result as the string produced by clsXMLSerialise.Serialise.
        ''' </summary>
        Public Function GetQueryResultAsString() As String
            Return clsXMLSerialise.Serialise(Me)
        End Function
    End Class

End Class
