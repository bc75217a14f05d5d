' Holds one group's settings, members, policies and member positions, with nested types for
' members, policies with weekly schedules, positions, and the group's name and type. Each member
' derives a case-insensitive match mode from its wildcard name, and each policy decides whether it
' is in force now by comparing a minutes-into-the-week clock with its sorted, non-overlapping
' schedules. Policies are looked up by name with a case-insensitive linear search that yields a
' list index. Image files are re-encoded as quality-20 JPEG and held as Base64 text, and the group
' and its nested objects become XML text through clsXMLSerialise. Most errors are caught and sent
' to the debug log only when a reference to the application data is set, and schedule edits mark
' the groups as needing saving through that same reference.
Option Compare Text

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

Partial Public Class clsApplicationData

#Region "Groups"
    Partial Public Class clsGroups
#Region "Groups Group Definition"
        '=========================================================================================================================
        '= Groups Group definition
        '=========================================================================================================================
        Partial Public Class clsGroup
            Private m_PersonalGroup As Boolean = False
            Private m_State As GroupState = GroupState.Enabled
            Private m_Status As GroupStatus = GroupStatus.Open
            Private m_GroupNameAndType As New clsGroupNameAndType
            ''' <summary>
            ''' The colour is kept as the decimal text of an ARGB integer, so the default black is
            ''' "-16777216" rather than a colour name.
            ''' </summary>
            Private m_GroupColor As String = CStr(Color.Black.ToArgb)
            Private m_GroupMembers As New List(Of clsGroupMember)
            Private m_GroupPolicies As New List(Of clsGroupPolicy)
            Private m_GroupPriority As GroupPriorityType = GroupPriorityType.Medium

            Private m_GroupMemberPositions As New List(Of clsGroupMemberPosition)
            Private m_GroupBackgroundImage As String = ""

            Private m_pCreditDefaultCredits As Integer = -1
            Private m_pCreditRechargeAmount As Integer = 0
            Private m_pCreditRechargeOn As Integer = -1
            Private m_pCreditRechargeToMaximum As Integer = -1

            Private m_UserCountTotal As Integer = 0
            Private m_UserCountActive As Integer = 0

            ''' <summary>
            ''' This function will return the details of a Group Policy.
            ''' </summary>
            Public Function GetGroupPolicyDetails(ByVal pPolicyName As String, Optional ByVal pPolicyID As Integer = -1) As clsGroupPolicy
                Try
                    ' The name is only used when no index is given; a caller passing an index
                    ' skips the name lookup and the name is ignored.
                    If pPolicyID = -1 Then pPolicyID = GetIDofGroupPolicy(pPolicyName)
                    If pPolicyID > -1 Then
                        ' An index past the end of the list throws here, which is caught below,
                        ' logged, and turned into Nothing.
                        Return m_GroupPolicies.Item(pPolicyID)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Try
                        ' Logging needs the application-data reference, which only the constructor
                        ' taking that reference sets, so errors in groups built with the
                        ' parameterless constructor are swallowed without a trace.
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exx As Exception
                    End Try
                End Try
                Return Nothing
            End Function

            Private Function GetIDofGroupPolicy(ByVal pGroupPolicy As String) As Integer
                Try
                    ' Compares names ignoring case and returns the first match, so with duplicate
                    ' names only the earliest policy in the list can be reached by name.
                    For Counter As Integer = 0 To m_GroupPolicies.Count - 1
                        If String.Compare(m_GroupPolicies.Item(Counter).PolicyName, pGroupPolicy, True) = 0 Then Return Counter
                    Next
                    Return -1
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exx As Exception
                    End Try
                End Try
                Return -1
            End Function

            ''' <summary>
            ''' Comparison for List.Sort: Nothing sorts before any policy and the rest order by name
            ''' ignoring case; if an error is caught the function falls through and returns the
            ''' Integer default of 0, treating the pair as equal.
            ''' </summary>
            Private Function SortGroupPolicies(ByVal x As clsGroupPolicy, ByVal y As clsGroupPolicy) As Integer
                Try
                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else
                            Return String.Compare(x.PolicyName, y.PolicyName, True)
                        End If
                    End If
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exx As Exception
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Same ordering rule as SortGroupPolicies but keyed on MemberName: Nothing first, then
            ''' names ignoring case, and 0 if an error is caught.
            ''' </summary>
            Private Function SortGroupMembers(ByVal x As clsGroupMember, ByVal y As clsGroupMember) As Integer
                Try
                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else
                            Return String.Compare(x.MemberName, y.MemberName, True)
                        End If
                    End If
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch exx As Exception
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Returns "" when the file is missing or when loading or encoding throws, so callers
            ''' cannot tell a failure apart from an empty image.
            ''' </summary>
            Private Function LoadImageFromDiskIntoString(ByVal p_FileLocation As String) As String
                If File.Exists(p_FileLocation) = True Then
                    '' Load Image
                    Try
                        Dim original As Image = Image.FromFile(p_FileLocation)
                        If original Is Nothing Then Return ""

                        '' Now Save it as a low quality JPEG
                        Dim destStream As New MemoryStream()
                        Dim jgpEncoder As ImageCodecInfo = GetEncoderInfo(ImageFormat.Jpeg)
                        Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                        Dim EncodingParams As New EncoderParameters(1)
                        ' Quality 20 on the 0–100 JPEG scale trades image fidelity for much
                        ' shorter Base64 text.
                        Dim myEncoderParameter As New EncoderParameter(myEncoder, 20L)
                        EncodingParams.Param(0) = myEncoderParameter
                        original.Save(destStream, jgpEncoder, EncodingParams)

                        ' Image.FromFile keeps the file locked until the image is disposed, so it
                        ' is released here before returning.
                        original.Dispose()
                        original = Nothing

                        '' Now put the low quality jpeg into the data stream
                        Return Convert.ToBase64String(destStream.GetBuffer())
                    Catch ex As Exception
                        Return ""
                    End Try
                Else
                    Return ""
                End If
            End Function

            ''' <summary>
            ''' Inverse of LoadImageFromDiskIntoString; text that is not valid Base64, or bytes that
            ''' are not an image, yield Nothing.
            ''' </summary>
            Private Function CreateImageFromStringData(ByVal p_ImageData As String) As Image
                Try
                    ' The MemoryStream is left open because an Image built from a stream needs
                    ' that stream for as long as the image is used.
                    Return Image.FromStream(New MemoryStream(Convert.FromBase64String(p_ImageData)))
                Catch ex As Exception
                    Return Nothing
                End Try
            End Function

            Private Function GetEncoderInfo(ByVal format As ImageFormat) As ImageCodecInfo
                Dim i As Integer
                Dim j() As ImageCodecInfo

                ' Scans the installed GDI+ encoders for the one whose format GUID matches,
                ' returning Nothing when none does.
                j = ImageCodecInfo.GetImageEncoders()
                For i = 0 To j.Length - 1
                    If (j(i).FormatID = format.Guid) Then
                        Return j(i)
                    End If
                Next i
                Return Nothing
            End Function

#Region "Groups Group XML Save Routines"
            Public Function GroupAsString() As String
                '' New Serialise
                Return clsXMLSerialise.Serialise(Me)
            End Function
#End Region

            Public Sub New()
                Me.m_GroupMembers.Clear()
                Me.m_GroupPolicies.Clear()
                Me.m_GroupMemberPositions.Clear()
                Me.m_GroupNameAndType = New clsGroupNameAndType
            End Sub

            ''' <summary>
            ''' Storing this reference is what enables debug logging from this group's error
            ''' handlers.
            ''' </summary>
            Public Sub New(ByRef p_RefToApplicationData As clsApplicationData)
                Me.m_ReferenceToApplicationData = p_RefToApplicationData

                Me.m_GroupMembers.Clear()
                Me.m_GroupPolicies.Clear()
                Me.m_GroupMemberPositions.Clear()
                Me.m_GroupNameAndType = New clsGroupNameAndType
            End Sub

#Region "Groups Member Definition"
            '=========================================================================================================================
            '= Groups Member definition
            '=========================================================================================================================
            Public Class clsGroupMember
                Private m_MemberName As String = ""
                Private m_MemberFilterType As FilterType = FilterType.Username
                Private m_MemberRemoveAtTime As Integer = -1
                Private m_MemberWhyAdded As String = ""
                Private m_MemberEnableDateTime As Integer = -1
                Private m_MemberAddDurationMins As Integer = -1
                ''' <summary>
                ''' The match mode and the upper-cased match text are derived by
                ''' CalculateCompareMethod and their properties are XmlIgnore, so they are not
                ''' written out; both stay CompareNone and "" until that method runs after
                ''' MemberName is set or loaded.
                ''' </summary>
                Private m_CompareType As CompareType = ApplicationDataDLL.CompareType.CompareNone
                Private m_MemberNameToCompare As String = ""

                ''' <summary>
                ''' Works on a copy of the name with one leading "!" removed, picks a match mode
                ''' from the wildcards left, and stores the text to match in upper case.
                ''' </summary>
                Public Sub CalculateCompareMethod()
                    Dim pName As String = m_MemberName
                    Try
                        ' The Try covers an empty name, where Substring throws and the name is
                        ' simply left as it is.
                        If pName.Substring(0, 1) = "!" Then pName = pName.Substring(1, pName.Length - 1)
                    Catch ex As Exception
                    End Try
                    m_CompareType = CompareType.CompareNone

                    ' A lone "*" matches everything, so it is handed to Like matching.
                    If pName = "*" And pName.Length = 1 Then m_CompareType = CompareType.CompareLike
                    ' Brackets, "?" or a further "!" need full Like pattern matching; for example
                    ' "!a?c" becomes "a?c", mode CompareLike, match text "A?C".
                    If pName.IndexOf("[") > -1 Or pName.IndexOf("]") > -1 Or pName.IndexOf("?") > -1 Or pName.IndexOf("!") > -1 Then m_CompareType = CompareType.CompareLike
                    If m_CompareType = CompareType.CompareNone Then
                        ' A name wrapped in asterisks becomes a contains-search on its inner text,
                        ' so "*bob*" gives CompareIndexOf with text "bob"; the asterisk check
                        ' below can still override this.
                        If pName.Substring(0, 1) = "*" And pName.Substring(pName.Length - 1, 1) = "*" And pName.Length > 1 Then
                            m_CompareType = CompareType.CompareIndexOf
                            pName = pName.Substring(1, pName.Length - 2)
                        End If

                        ' The first asterisk left decides the next case: "bob*" has its only
                        ' asterisk last, so it becomes a starts-with search (CompareIndexOfZero)
                        ' on "bob".
                        Dim TempAsteriskLocation As Integer = pName.IndexOf("*")
                        If TempAsteriskLocation = pName.Length - 1 Then
                            m_CompareType = CompareType.CompareIndexOfZero
                            pName = pName.Substring(0, pName.Length - 1)
                        ElseIf TempAsteriskLocation > -1 Then
                            m_CompareType = CompareType.CompareLike
                            ' Resets to the full stored name, so a leading "!" removed at the top
                            ' comes back; "!*bob" is matched with the text "!*BOB".
                            pName = m_MemberName
                        ElseIf m_CompareType = CompareType.CompareNone Then
                            m_CompareType = CompareType.CompareEquals
                        End If
                    End If
                    m_MemberNameToCompare = pName.ToUpper
                End Sub

                <System.Xml.Serialization.XmlIgnore>
                Public ReadOnly Property CompareType() As CompareType
                    Get
                        Return Me.m_CompareType
                    End Get
                End Property

                <System.Xml.Serialization.XmlIgnore>
                Public ReadOnly Property MemberNameToCompare() As String
                    Get
                        Return Me.m_MemberNameToCompare
                    End Get
                End Property

                ''' <summary>
                ''' Equality uses name and reason (both ignoring case), removal time and filter type
                ''' only, so members that differ just in the other fields count as equal; both
                ''' operands must be non-Nothing since their properties are read directly.
                ''' </summary>
                Public Shared Operator =(ByVal x As clsGroupMember, ByVal y As clsGroupMember) As Boolean
                    If (String.Compare(x.MemberName, y.MemberName, True) = 0) AndAlso (String.Compare(x.MemberWhyAdded, y.MemberWhyAdded, True) = 0) AndAlso (x.MemberRemoveAtTime = y.MemberRemoveAtTime) AndAlso (x.MemberFilterType = y.MemberFilterType) Then
                        Return True
                    Else
                        Return False
                    End If
                End Operator
                ''' <summary>
                ''' Exact negation of the = operator, with the same fields and the same non-Nothing
                ''' requirement.
                ''' </summary>
                Public Shared Operator <>(ByVal x As clsGroupMember, ByVal y As clsGroupMember) As Boolean
                    If (String.Compare(x.MemberName, y.MemberName, True) = 0) AndAlso (String.Compare(x.MemberWhyAdded, y.MemberWhyAdded, True) = 0) AndAlso (x.MemberRemoveAtTime = y.MemberRemoveAtTime) AndAlso (x.MemberFilterType = y.MemberFilterType) Then
                        Return False
                    Else
                        Return True
                    End If
                End Operator

                Public Property MemberName() As String
                    Get
                        Return Me.m_MemberName
                    End Get
                    Set(ByVal Value As String)
                        Me.m_MemberName = Value
                    End Set
                End Property

                Public Property MemberFilterType() As FilterType
                    Get
                        Return Me.m_MemberFilterType
                    End Get
                    Set(ByVal Value As FilterType)
                        Me.m_MemberFilterType = Value
                    End Set
                End Property

                Public Property MemberRemoveAtTime() As Integer
                    Get
                        Return Me.m_MemberRemoveAtTime
                    End Get
                    Set(ByVal Value As Integer)
                        Me.m_MemberRemoveAtTime = Value
                    End Set
                End Property

                Public Property MemberWhyAdded() As String
                    Get
                        Return Me.m_MemberWhyAdded
                    End Get
                    Set(ByVal Value As String)
                        Me.m_MemberWhyAdded = Value
                    End Set
                End Property

#Region "Groups Member XML Save Routines"
                Public Function GroupMemberAsString() As String
                    '' New Serialise
                    Return clsXMLSerialise.Serialise(Me)
                End Function
#End Region

                ''' <summary>
                ''' Leaves every field at its declared default, including the unset match mode.
                ''' </summary>
                Public Sub New()

                End Sub
            End Class
#End Region
#Region "Groups Policies Definition"
            '=========================================================================================================================
            '= Groups Policies definition
            '=========================================================================================================================
            Public Class clsGroupPolicy
                Private m_PolicyName As String
                Private m_PolicyStatus As PolicyState
                Private m_PolicySchedules As List(Of clsGroupPolicySchedule)
                ''' <summary>
                ''' Held separately from the group's reference and set only through
                ''' SetReferenceToApplicationData; without it, schedule edits neither log errors nor
                ''' mark the groups as needing saving.
                ''' </summary>
                Private m_ReferenceToApplicationData As clsApplicationData

                Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                    Get
                        Return Me.m_ReferenceToApplicationData
                    End Get
                End Property

                Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
                    Me.m_ReferenceToApplicationData = p_Ref
                End Sub

                Public Property PolicyName() As String
                    Get
                        Return Me.m_PolicyName
                    End Get
                    Set(ByVal Value As String)
                        Me.m_PolicyName = Value
                    End Set
                End Property
                Public ReadOnly Property PolicyNameForDisplay() As String
                    Get
                        Return Me.m_PolicyName
                    End Get
                End Property
                Public Property PolicyStatus() As PolicyState
                    Get
                        Return Me.m_PolicyStatus
                    End Get
                    Set(ByVal Value As PolicyState)
                        Me.m_PolicyStatus = Value
                    End Set
                End Property
                ''' <summary>
                ''' Enabled stays Enabled; Scheduled is Enabled only while the current week minute
                ''' lies in some schedule's range, start included and end excluded; every other
                ''' state gives Disabled.
                ''' </summary>
                Public ReadOnly Property PolicyStatusNOW() As PolicyState
                    Get
                        Try
                            If Me.m_PolicyStatus = ApplicationDataDLL.PolicyState.Enabled Then Return PolicyState.Enabled
                            If Me.m_PolicyStatus = ApplicationDataDLL.PolicyState.Scheduled Then
                                For Counter As Integer = 0 To Me.m_PolicySchedules.Count - 1
                                    ' For example a schedule 540–1020 covers Monday 09:00 up to
                                    ' but not including 17:00, so at Monday 12:00 (minute 720) the
                                    ' policy is Enabled.
                                    If Me.m_PolicySchedules.Item(Counter).StartTime <= TaltetraTimeNow And Me.m_PolicySchedules.Item(Counter).EndTime > TaltetraTimeNow Then
                                        Return PolicyState.Enabled
                                    End If
                                Next
                            End If
                            ' If an error is caught the getter ends without a Return and yields
                            ' the PolicyState zero value.
                            Return PolicyState.Disabled
                        Catch ex As Exception
                        End Try
                    End Get
                End Property

                Public Property PolicySchedules() As List(Of clsGroupPolicySchedule)
                    Get
                        Return Me.m_PolicySchedules
                    End Get
                    Set(ByVal Value As List(Of clsGroupPolicySchedule))
                        Me.m_PolicySchedules = Value
                    End Set
                End Property

                ''' <summary>
                ''' Computes day index times 1440 plus hours times 60 plus minutes, ignoring
                ''' seconds, in the range 0 to 10079; for example Wednesday 14:30 gives 2*1440 +
                ''' 14*60 + 30 = 3750.
                ''' </summary>
                Public ReadOnly Property TaltetraTimeNow() As Integer
                    'minutes since Monday midnight
                    Get
                        Try
                            Dim TaltetraTime As Integer = 0

                            ' The en-GB culture forces English day names, so the day checks below
                            ' match whatever the machine's own culture is.
                            Dim myDTFI As New System.Globalization.CultureInfo("en-GB")

                            ' Uses local time, so schedules follow the machine's clock and time
                            ' zone.
                            Dim TimeNow As DateTime = Now()
                            Dim pTimeNow As String = TimeNow.ToString("dddd:HH:mm:ss", myDTFI)
                            pTimeNow = UCase(pTimeNow)

                            'dddd:HH:mm:ss
                            Dim pST As String = UCase(Split(pTimeNow, ":")(0))

                            If pST = "MONDAY" Then TaltetraTime = 0
                            If pST = "TUESDAY" Then TaltetraTime = 1
                            If pST = "WEDNESDAY" Then TaltetraTime = 2
                            If pST = "THURSDAY" Then TaltetraTime = 3
                            If pST = "FRIDAY" Then TaltetraTime = 4
                            If pST = "SATURDAY" Then TaltetraTime = 5
                            If pST = "SUNDAY" Then TaltetraTime = 6

                            TaltetraTime = Int(TaltetraTime * 60 * 24)
                            ' Fields 1 and 2 of the "dddd:HH:mm:ss" text are the hours and
                            ' minutes; field 3, the seconds, is never read.
                            TaltetraTime = CInt(Int(TaltetraTime) +
                                              Int((Split(pTimeNow, ":")(1) * 60)) +
                                              Int((Split(pTimeNow, ":")(2))))

                            Return TaltetraTime
                        Catch ex As Exception
                            Try
                                If m_ReferenceToApplicationData IsNot Nothing Then
                                    m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                                End If
                            Catch exx As Exception
                            End Try
                            ' Any failure reads as minute 0, Monday midnight.
                            Return 0
                        End Try
                    End Get
                End Property
                ''' <summary>
                ''' Return codes: 0 added, 1 start after end, 2 overlaps an existing schedule, 3 an
                ''' error was caught (for example when the schedule list is Nothing).
                ''' </summary>
                Public Function AddSchedule(ByVal pStartTime As Integer, ByVal pEndTime As Integer) As Integer
                    'success add the schedule to the list
                    Try
                        Dim CreateNewSchedule As Boolean = False
                        ' A start equal to the end is accepted, and because start may not exceed
                        ' end no schedule can wrap from Sunday into Monday.
                        If pStartTime > pEndTime Then Return 1
                        For Counter As Integer = 0 To Me.m_PolicySchedules.Count - 1
                            ' Overlap test against [StartTime, EndTime): with an existing
                            ' 540–1020, a new 1000–1100 starts inside it and 480–600 straddles its
                            ' start, so both give 2, while 1020–1100 touches only the end and is
                            ' accepted.
                            If pStartTime >= Me.m_PolicySchedules.Item(Counter).StartTime And pStartTime < Me.m_PolicySchedules.Item(Counter).EndTime Then
                                CreateNewSchedule = True
                                Exit For
                            ElseIf pEndTime > Me.m_PolicySchedules.Item(Counter).StartTime And pStartTime < Me.m_PolicySchedules.Item(Counter).StartTime Then
                                CreateNewSchedule = True
                                Exit For
                            End If
                        Next

                        If CreateNewSchedule = True Then
                            Return 2
                        Else
                            '' Yes Create it
                            Dim TempGroupPolicySchedule As New clsGroupPolicySchedule
                            TempGroupPolicySchedule.StartTime = pStartTime
                            TempGroupPolicySchedule.EndTime = pEndTime

                            '' Yes Add it
                            Me.m_PolicySchedules.Add(TempGroupPolicySchedule)
                            TempGroupPolicySchedule = Nothing

                            '' Yes Sort it
                            Dim CompGroupPolicySchedule As System.Comparison(Of clsGroupPolicySchedule) = AddressOf SortGroupPolicySchedules
                            ' Keeps the list ordered by start time after each insert.
                            Me.m_PolicySchedules.Sort(CompGroupPolicySchedule)
                            CompGroupPolicySchedule = Nothing

                            '' Yes Update it
                            If Me.m_ReferenceToApplicationData IsNot Nothing Then
                                ' Flags the owning groups collection so the new schedule is saved.
                                m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                            End If
                            Return 0
                        End If
                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData IsNot Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exx As Exception
                        End Try
                    End Try
                    Return 3
                End Function
                ''' <summary>
                ''' Orders schedules by StartTime ascending with Nothing first; schedules with the
                ''' same start compare as equal.
                ''' </summary>
                Private Function SortGroupPolicySchedules(ByVal x As clsApplicationData.clsGroups.clsGroup.clsGroupPolicy.clsGroupPolicySchedule, ByVal y As clsApplicationData.clsGroups.clsGroup.clsGroupPolicy.clsGroupPolicySchedule) As Integer
                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else
                            If x.StartTime = y.StartTime Then
                                Return 0
                            ElseIf x.StartTime > y.StartTime Then
                                Return 1
                            Else
                                Return -1
                            End If
                        End If

                    End If
                End Function
                ''' <summary>
                ''' Removes the first schedule whose start matches exactly, returning True; the end
                ''' time is not checked.
                ''' </summary>
                Public Function RemoveSchedule(ByVal pStartTime As Integer) As Boolean
                    Try
                        For Counter As Integer = 0 To Me.m_PolicySchedules.Count - 1
                            If pStartTime = Me.m_PolicySchedules.Item(Counter).StartTime Then
                                ' Returning straight after RemoveAt means the loop never reads an
                                ' index shifted by the removal.
                                Me.m_PolicySchedules.RemoveAt(Counter)
                                If m_ReferenceToApplicationData IsNot Nothing Then
                                    m_ReferenceToApplicationData.m_Groups.ChangesNeedSaving = True
                                End If
                                Return True
                            End If
                        Next
                        Return False
                    Catch ex As Exception
                        Try
                            If m_ReferenceToApplicationData IsNot Nothing Then
                                m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                            End If
                        Catch exx As Exception
                        End Try
                    End Try
                    Return False
                End Function

#Region "Group Policy XML Save Routines"
                Public Function GetGroupPolicyAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function
#End Region

                ''' <summary>
                ''' A new policy is Enabled with an empty schedule list and no application-data
                ''' reference, so it logs nothing until one is set.
                ''' </summary>
                Public Sub New()
                    m_PolicyStatus = PolicyState.Enabled
                    Me.m_PolicySchedules = New List(Of clsGroupPolicySchedule)
                    Me.m_ReferenceToApplicationData = Nothing
                    Me.m_PolicySchedules.Clear()
                End Sub

                Public Class clsGroupPolicySchedule
                    Private m_StartTime As Integer
                    Private m_EndTime As Integer
                    Public Property StartTime() As Integer
                        Get
                            Return Me.m_StartTime
                        End Get
                        Set(ByVal Value As Integer)
                            Me.m_StartTime = Value
                        End Set
                    End Property
                    Public Property EndTime() As Integer
                        Get
                            Return Me.m_EndTime
                        End Get
                        Set(ByVal Value As Integer)
                            Me.m_EndTime = Value
                        End Set
                    End Property

                    Public Sub New()
                        Me.m_StartTime = 0
                        Me.m_EndTime = 0
                    End Sub

                    ''' <summary>
                    ''' Parses "start,end" text, so "540,1020" gives 540 and 1020; Split always
                    ''' yields at least one element.
                    ''' </summary>
                    Public Sub New(ByVal pScheduleDetails As String)
                        Me.m_StartTime = 0
                        Me.m_EndTime = 0
                        Try
                            Dim TempArray() As String = pScheduleDetails.Split(CChar(","))
                            If TempArray.Length > 0 Then
                                m_StartTime = CInt(TempArray(0))
                                ' Text without a comma, such as "540", throws here and is caught,
                                ' leaving StartTime 540 and EndTime 0; a non-numeric or Nothing
                                ' input leaves both at 0.
                                m_EndTime = CInt(TempArray(1))
                            End If
                        Catch ex As Exception
                        End Try
                    End Sub
                End Class
            End Class
#End Region
#Region "Groups Member Positions Definition"
            '=========================================================================================================================
            '= Groups Member Postions definition
            '=========================================================================================================================
            Public Class clsGroupMemberPosition
                Private m_MemberName As String = ""
                Private m_Xpos As Integer = 0
                Private m_Ypos As Integer = 0

                Public Property MemberName() As String
                    Get
                        Return Me.m_MemberName
                    End Get
                    Set(ByVal Value As String)
                        Me.m_MemberName = Value
                    End Set
                End Property
                Public Property Xpos() As Integer
                    Get
                        Return Me.m_Xpos
                    End Get
                    Set(ByVal Value As Integer)
                        Me.m_Xpos = Value
                    End Set
                End Property
                Public Property Ypos() As Integer
                    Get
                        Return Me.m_Ypos
                    End Get
                    Set(ByVal Value As Integer)
                        Me.m_Ypos = Value
                    End Set
                End Property

#Region "Groups Member Positions XML Save"
                Public Function GroupMemberPositionAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function
#End Region


                ''' <summary>
                ''' Stores the member name with its X and Y coordinates as given, with no range
                ''' checks.
                ''' </summary>
                Public Sub New(ByVal pMemberName As String, ByVal pXpos As Integer, ByVal pYpos As Integer)
                    Me.m_MemberName = pMemberName
                    Me.m_Xpos = pXpos
                    Me.m_Ypos = pYpos
                End Sub
                Public Sub New()
                End Sub

            End Class
#End Region
#Region "Groups Group Name and Type Definition"
            '=========================================================================================================================
            '= Groups Backend Name & Type definition
            '=========================================================================================================================
            Public Class clsGroupNameAndType
                Private m_GroupName As String
                Private m_GroupType As ApplicationDataDLL.GroupType
                ''' <summary>
                ''' A new name-and-type defaults to an empty name and the EntireNetwork type.
                ''' </summary>
                Public Sub New()
                    Me.m_GroupName = ""
                    Me.m_GroupType = ApplicationDataDLL.GroupType.EntireNetwork
                End Sub
                Public Property GroupName() As String
                    Get
                        Return Me.m_GroupName
                    End Get
                    Set(ByVal Value As String)
                        Me.m_GroupName = Value
                    End Set
                End Property
                Public Property GroupType() As ApplicationDataDLL.GroupType
                    Get
                        Return Me.m_GroupType
                    End Get
                    Set(ByVal Value As ApplicationDataDLL.GroupType)
                        Me.m_GroupType = Value
                    End Set
                End Property
            End Class
#End Region
        End Class
#End Region
    End Class
#End Region
#Region "Policies"
    Partial Public Class clsPolicies
        Private m_ReferenceToApplicationData As clsApplicationData
        Private m_PoliciesMD5Hash As String
        Private m_PoliciesCacheAsString As String


        ''' <summary>
        ''' One-way switch: it can only set the client-application flag to True.
        ''' </summary>
        Public Sub SetApplicationIsTaltetraClientApplication()
            m_ApplicationIsTaltetraClientApplication = True
        End Sub

        ''' <summary>
        ''' A name is a system policy when it equals an entry of m_SystemPolices ignoring case, or
        ''' when IsFederationPolicy accepts it.
        ''' </summary>
        Private Function IsSystemPolicy(ByVal p_PolicyName As String) As Boolean
            Try
                For Counter As Integer = 0 To m_SystemPolices.Length - 1
                    If String.Compare(p_PolicyName, m_SystemPolices(Counter), True) = 0 Then Return True
                Next
                '' Now Check if Federation Policy
                If IsFederationPolicy(p_PolicyName) = True Then Return True
                Return False
            Catch ex As Exception
                ' Any error, such as the system policy list being Nothing, is treated as not a
                ' system policy.
                Return False
            End Try

        End Function
    End Class
#End Region
End Class
