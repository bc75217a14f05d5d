' Holds configuration values as properties and keeps a cached XML form of the whole object, plus a
' compressed Base64 copy and an MD5 of the XML. GenerateSettingsMD5Hash builds all three, and
' AllTaltetraSettingsAsString serves a cached copy, rebuilding it on request or when the plain
' copy is empty. After SetApplicationIsTaltetraClientApplication, the two text caches are blanked
' after each build, so only the hash remains. SetReferenceToApplicationData gives this object, and
' its access-rights, proxy and e-mail children, the owning clsApplicationData; until then, errors
' during hashing are not logged. Usage-policy texts are kept as a list of clsAUP, with a legacy
' single-text field, a conversion from it and a delimited string form for transfer.
Option Compare Text

Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class clsApplicationData
    Partial Public Class clsTaltetraSettings
        ''' <summary>
        ''' Owner reference, Nothing until SetReferenceToApplicationData; used only to log errors
        ''' from GenerateSettingsMD5Hash.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData




        'Dont send taltetra window or any dlls that live in the same dir as taltetra

        'If the application is the client then make sure that we dont parse to XML the big AUP texts etc



        'timetable veriables


        Private _sharpWelcome As String


        Public Property TTEnabled As Boolean
            Get
                Return m_TTEnabled
            End Get
            Set(value As Boolean)
                m_TTEnabled = value
            End Set
        End Property

        Public Property TTUsernameSeparator As String
            Get
                Return m_TTUsernameSeparator
            End Get
            Set(value As String)
                m_TTUsernameSeparator = value
            End Set
        End Property

        Public Property TTFirstLineHeaders As Boolean
            Get
                Return m_TTFirstLineHeaders
            End Get
            Set(value As Boolean)
                m_TTFirstLineHeaders = value
            End Set
        End Property

        ''' <summary>
        ''' Times are held as plain strings with no parsing or validation here; consumers decide the
        ''' format.
        ''' </summary>
        Public Property TTStartTime As String
            Get
                Return m_TTStartTime
            End Get
            Set(value As String)
                m_TTStartTime = value
            End Set
        End Property

        Public Property TTEndTime As String
            Get
                Return m_TTEndTime
            End Get
            Set(value As String)
                m_TTEndTime = value
            End Set
        End Property

        Public Property TTGroupMembers As String
            Get
                Return m_TTGroupMembers
            End Get
            Set(value As String)
                m_TTGroupMembers = value
            End Set
        End Property

        Public Property TTConsoleUsername As String
            Get
                Return m_TTConsoleUsername
            End Get
            Set(value As String)
                m_TTConsoleUsername = value
            End Set
        End Property

        Public Property TTFileLocation As String
            Get
                Return m_TTFileLocation
            End Get
            Set(value As String)
                m_TTFileLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; nothing in this class computes or checks it against the timetable file.
        ''' </summary>
        Public Property TTFileMD5 As String
            Get
                Return m_TTFileMD5
            End Get
            Set(value As String)
                m_TTFileMD5 = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only here, so the value comes only from code that writes the field directly.
        ''' </summary>
        Public ReadOnly Property lockMessagePolicy As String
            Get
                Return m_lockMessagePolicy
            End Get
        End Property

        Public ReadOnly Property lockMessageNetwork As String
            Get
                Return m_lockMessageNetwork
            End Get
        End Property


        'Sharp Settings

        Public Property Sharpcontacts As List(Of clsSharpContact)
            Get
                Return Sharpcons
            End Get
            Set(ByVal value As List(Of clsSharpContact))
                Sharpcons = value
            End Set
        End Property

        Public Property sharpWelcome As String
            Get
                Return _sharpWelcome
            End Get
            Set(ByVal value As String)
                _sharpWelcome = value
            End Set
        End Property

        ''' <summary>
        ''' Same sharing as the contacts list: callers get the live list, and a Nothing assigned
        ''' here makes the AUP methods below throw.
        ''' </summary>
        Public Property AUPs As List(Of clsAUP)
            Get
                Return m_AUPs
            End Get
            Set(ByVal value As List(Of clsAUP))
                m_AUPs = value
            End Set
        End Property

        ''' <summary>
        ''' Moves legacy single AUP text into the list as one entry named "Default", only when there
        ''' is text and the list is empty. E.g. AUPText "x" with no AUPs gives [Default: "x"],
        ''' blanks AUPText and returns True; a second call then returns False, so the conversion
        ''' happens once.
        ''' </summary>
        Public Function ConvertAUPtoNewVersion() As Boolean
            If m_AUPText.Length > 0 And m_AUPs.Count = 0 Then
                m_AUPs.Add(New clsAUP("Default", m_AUPText))
                m_AUPText = ""
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Reverses GetAUPSasText: entries are split on ChrW(3), then name and text on ChrW(2);
        ''' pieces after the second ChrW(2) are dropped.
        ''' </summary>
        Public Sub SetAUPfromText(ByVal p_strAUPS As String)
            Try
                Dim l_aupsSepIt() As String = p_strAUPS.Split(ChrW(3))
                ' The list is cleared before parsing, so an entry without ChrW(2) throws at index
                ' 1 and leaves only the entries parsed before it.
                m_AUPs.Clear()
                For l_intLooper As Integer = 0 To l_aupsSepIt.Length - 1
                    ' Skips the empty piece left after the trailing ChrW(3) that GetAUPSasText
                    ' always writes.
                    If l_aupsSepIt(l_intLooper).Length = 0 Then
                    Else
                        Dim l_aupSepIt() As String = l_aupsSepIt(l_intLooper).Split(ChrW(2))
                        m_AUPs.Add(New clsAUP(l_aupSepIt(0), l_aupSepIt(1)))
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Writes name, ChrW(2), text and ChrW(3) for each AUP, e.g. ("A","x"),("B","y") gives
        ''' A·x¦B·y¦ with those two characters. Names or texts that contain ChrW(2) or ChrW(3) will
        ''' not split back the same way. An empty list gives "".
        ''' </summary>
        Public Function GetAUPSasText() As String
            Dim l_sbr As New StringBuilder
            Try
                For l_intLooper As Integer = 0 To m_AUPs.Count - 1
                    l_sbr.Append(m_AUPs(l_intLooper).FriendlyName & ChrW(2) & m_AUPs(l_intLooper).AUPText & ChrW(3))
                Next
            Catch ex As Exception

            End Try
            Return l_sbr.ToString
        End Function

        ''' <summary>
        ''' One-way switch; nothing here clears it. From then on, GenerateSettingsMD5Hash keeps only
        ''' the hash and blanks the cached strings.
        ''' </summary>
        Public Sub SetApplicationIsTaltetraClientApplication()
            m_ApplicationIsTaltetraClientApplication = True
        End Sub

        ''' <summary>
        ''' Raw '|'-separated entries, each with comma-separated fields;
        ''' ExcludeFromInjectionDLLSetting below derives a reduced view from it.
        ''' </summary>
        Public Property ExcludeFromInjection() As String
            Get
                Return m_ExcludeFromInjection
            End Get
            Set(value As String)
                m_ExcludeFromInjection = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps only the first comma field of each '|' entry, e.g. "a.exe,1|b.dll,2" gives
        ''' "a.exe|b.dll". Empty entries are skipped, but the separator check uses the index, so
        ''' "a,1|" gives "a|". Nothing input throws inside the Try and yields "".
        ''' </summary>
        Public ReadOnly Property ExcludeFromInjectionDLLSetting As String
            Get
                Dim str As String = ""
                Try
                    Dim st() As String = m_ExcludeFromInjection.Split("|"c)
                    For i As Integer = 0 To st.Length - 1
                        If String.IsNullOrEmpty(st(i)) Then
                            Continue For
                        End If
                        str = str & st(i).Split(","c)(0)
                        If i <> st.Length - 1 Then
                            str = str & "|"
                        End If
                    Next
                Catch ex As Exception

                End Try

                Return str

            End Get
        End Property

        Public Property LogFileLocation As String
            Get
                Return m_LogFileLocation
            End Get
            Set(ByVal value As String)
                m_LogFileLocation = value
            End Set
        End Property

        Public Property PersonalGroupsLocation As String
            Get
                Return m_PersonalGroupsLocation
            End Get
            Set(ByVal value As String)
                m_PersonalGroupsLocation = value
            End Set
        End Property

        Public Property AUPState As AUPStateType
            Get
                Return m_AUPState
            End Get
            Set(ByVal value As AUPStateType)
                m_AUPState = value
            End Set
        End Property

        Public Property AUPText As String
            Get
                Return m_AUPText
            End Get
            Set(ByVal value As String)
                m_AUPText = value
            End Set
        End Property

        Public Property PCreditDefaultColourCost As Double
            Get
                Return m_PCreditDefaultColourCost
            End Get
            Set(ByVal value As Double)
                m_PCreditDefaultColourCost = value
            End Set
        End Property

        Public Property PCreditDefaultMonoCost As Double
            Get
                Return m_PCreditDefaultMonoCost
            End Get
            Set(ByVal value As Double)
                m_PCreditDefaultMonoCost = value
            End Set
        End Property

        ''' <summary>
        ''' Integer with no range check; its unit is set by the code that reads it.
        ''' </summary>
        Public Property PCreditDefaultFloodProtectTime As Integer
            Get
                Return m_PCreditDefaultFloodProtectTime
            End Get
            Set(ByVal value As Integer)
                m_PCreditDefaultFloodProtectTime = value
            End Set
        End Property
        Public Property YouIdConfiguration As clsYouIDConfig
            Get
                Return m_YouidConfig
            End Get
            Set(value As clsYouIDConfig)
                m_YouidConfig = value
            End Set
        End Property

        Public ReadOnly Property ReferenceToApplicationData As clsApplicationData
            Get
                Return m_ReferenceToApplicationData
            End Get
        End Property

        ''' <summary>
        ''' Set only by GenerateSettingsMD5Hash; read-only, so no setter exists to restore it from
        ''' XML.
        ''' </summary>
        Public ReadOnly Property SettingsMD5Hash As String
            Get
                Return m_SettingsMD5Hash
            End Get
        End Property

        Public Property EnhancedSecurity As clsEnhancedSecurity
            Get
                Return m_EnhancedSecurity
            End Get
            Set(ByVal value As clsEnhancedSecurity)
                m_EnhancedSecurity = value
            End Set
        End Property

        Public Property EmailsServerSettings As clsEmailSettings
            Get
                Return m_EmailSettings
            End Get
            Set(value As clsEmailSettings)
                m_EmailSettings = value
            End Set
        End Property

        Public Property ConsoleAccessRights As clsConsoleAccessRights
            Get
                Return m_ConsoleAccessRights
            End Get
            Set(value As clsConsoleAccessRights)
                m_ConsoleAccessRights = value
            End Set
        End Property

        Public Property ProxySettings As clsProxySettings
            Get
                Return m_ProxySettings
            End Get
            Set(value As clsProxySettings)
                m_ProxySettings = value
            End Set
        End Property

        Public Property LanguageToUse As Language
            Get
                Return m_LanguageToUse
            End Get
            Set(value As Language)
                m_LanguageToUse = value
            End Set
        End Property

        Public Property ActiveDirectoryDomain As String
            Get
                Return m_ActiveDirectoryDomain
            End Get
            Set(value As String)
                m_ActiveDirectoryDomain = value
            End Set
        End Property
        Public Property ActiveDirectoryComputer As String
            Get
                Return m_ActiveDirectoryComputer
            End Get
            Set(value As String)
                m_ActiveDirectoryComputer = value
            End Set
        End Property

        Public Property ActiveDirectoryUsername As String
            Get
                Return m_ActiveDirectoryUsername
            End Get
            Set(value As String)
                m_ActiveDirectoryUsername = value
            End Set
        End Property

        Public Property ActiveDirectoryPassword As String
            Get
                Return m_ActiveDirectoryPassword
            End Get
            Set(value As String)
                m_ActiveDirectoryPassword = value
            End Set
        End Property

        Public Property MobileDevicesSyncWithActiveDirectory As Boolean
            Get
                Return m_MobileDevicesSyncWithActiveDirectory
            End Get
            Set(value As Boolean)
                m_MobileDevicesSyncWithActiveDirectory = value
            End Set
        End Property

        ''' <summary>
        ''' Stored and returned as given; no hashing or encryption is applied in this class.
        ''' </summary>
        Public Property ConsolePassword As String
            Get
                Return m_ConsolePassword
            End Get
            Set(value As String)
                m_ConsolePassword = value
            End Set
        End Property

        Public Property ExamStoreLocation As String
            Get
                Return m_ExamStoreLocation
            End Get
            Set(value As String)
                m_ExamStoreLocation = value
            End Set
        End Property

        Public Property DefaultTimeToAddToGroup As String
            Get
                Return m_DefaultTimeToAddToGroup
            End Get
            Set(value As String)
                m_DefaultTimeToAddToGroup = value
            End Set
        End Property


        ''' <summary>
        ''' Holds a Date, unlike the string-typed times elsewhere in this class.
        ''' </summary>
        Public Property CustomBackImageTimeChanged As Date
            Get
                Return m_CustomBackImageTimeChanged
            End Get
            Set(value As Date)
                m_CustomBackImageTimeChanged = value
            End Set
        End Property

        Public Property CustomBackImage As String
            Get
                Return m_CustomBackImage
            End Get
            Set(value As String)
                m_CustomBackImage = value
            End Set
        End Property

        Public Property UseCustomLockImage As Boolean
            Get
                Return m_UseCustomLockImage
            End Get
            Set(value As Boolean)
                m_UseCustomLockImage = value
            End Set
        End Property

        Public Property CustomLockScreenTxtColor As String
            Get
                Return m_CustomLockScreenTxtColor
            End Get
            Set(value As String)
                m_CustomLockScreenTxtColor = value
            End Set
        End Property


        Public Property LogAllWindowCaptions As Boolean
            Get
                Return m_LogAllWindowCaptions
            End Get
            Set(value As Boolean)
                m_LogAllWindowCaptions = value
            End Set
        End Property

        Public Property LogAllApplications As Boolean
            Get
                Return m_LogAllApplications
            End Get
            Set(value As Boolean)
                m_LogAllApplications = value
            End Set
        End Property

        Public Property LogAllWebsites As Boolean
            Get
                Return m_LogAllWebsites
            End Get
            Set(value As Boolean)
                m_LogAllWebsites = value
            End Set
        End Property

        Public Property LogAllPrintedDocuments As Boolean
            Get
                Return m_LogAllPrintedDocuments
            End Get
            Set(value As Boolean)
                m_LogAllPrintedDocuments = value
            End Set
        End Property

        Public Property LogAllDeletedFiles As Boolean
            Get
                Return m_LogAllDeletedFiles
            End Get
            Set(value As Boolean)
                m_LogAllDeletedFiles = value
            End Set
        End Property

        Public Property LogImagesOfViolations As Boolean
            Get
                Return m_LogImagesOfViolations
            End Get
            Set(value As Boolean)
                m_LogImagesOfViolations = value
            End Set
        End Property

        Public Property UpdateTaltetraEndTime As String
            Get
                Return m_UpdateTaltetraEndTime
            End Get
            Set(value As String)
                m_UpdateTaltetraEndTime = value
            End Set
        End Property


        Public Property UpdateTaltetraStartTime As String
            Get
                Return m_UpdateTaltetraStartTime
            End Get
            Set(value As String)
                m_UpdateTaltetraStartTime = value
            End Set
        End Property


        Public Property UpdateTaltetraAutomatically As Boolean
            Get
                Return m_UpdateTaltetraAutomatically
            End Get
            Set(value As Boolean)
                m_UpdateTaltetraAutomatically = value
            End Set
        End Property


        ''' <summary>
        ''' No range check; zero and negative values are accepted as they are.
        ''' </summary>
        Public Property LogRemovalAfterXDays As Integer
            Get
                Return m_LogRemovalAfterXDays
            End Get
            Set(value As Integer)
                m_LogRemovalAfterXDays = value
            End Set
        End Property

        ''' <summary>
        ''' The backing field's name differs from the property name, so search for
        ''' m_LogDeletedFileExclusions when tracing uses.
        ''' </summary>
        Public Property DeletedFileExclusions As String
            Get
                Return m_LogDeletedFileExclusions
            End Get
            Set(value As String)
                m_LogDeletedFileExclusions = value
            End Set
        End Property

        Public Property RoomBookingSettings As clsRoomBookingSettings
            Get
                Return m_RoomBookingSettings
            End Get
            Set(value As clsRoomBookingSettings)
                m_RoomBookingSettings = value
            End Set
        End Property
        Public Property KnownMetroApps As clsKnownMetroApps
            Get
                Return m_knownMetroApps
            End Get
            Set(value As clsKnownMetroApps)
                m_knownMetroApps = value
            End Set
        End Property

        Public Property ScheduledReportExportLocation As String
            Get
                Return m_scheduledReportsExportLocation
            End Get
            Set(ByVal value As String)
                m_scheduledReportsExportLocation = value
            End Set
        End Property

        Public Property PatchIdent As String
            Get
                Return m_PatchIdent
            End Get
            Set(ByVal value As String)
                m_PatchIdent = value
            End Set
        End Property

        ''' <summary>
        ''' The backing field's name differs from the property name, so search for
        ''' m_sendPowerLogsToTaltetra when tracing uses.
        ''' </summary>
        Public Property SendDataToTaltetra As Boolean
            Get
                Return m_sendPowerLogsToTaltetra
            End Get
            Set(ByVal value As Boolean)
                m_sendPowerLogsToTaltetra = value
            End Set
        End Property

        ''' <summary>
        ''' The access-rights, proxy and e-mail objects must already exist: a Nothing child throws
        ''' here, and children after it keep their old owner.
        ''' </summary>
        Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
            m_ReferenceToApplicationData = p_Ref

            m_ConsoleAccessRights.SetReferenceToApplicationData(p_Ref)
            m_ProxySettings.SetReferenceToApplicationData(p_Ref)
            m_EmailSettings.SetReferenceToApplicationData(p_Ref)
        End Sub

        ''' <summary>
        ''' With p_ResetSettingsCache False, a rebuild happens only when the plain cache is empty,
        ''' even when the compressed form is asked for. In client mode, both caches are blanked
        ''' after each build, so every call rebuilds and returns "", and only the hash is refreshed.
        ''' </summary>
        Public Function AllTaltetraSettingsAsString(ByVal p_Compress As Boolean, ByVal p_ResetSettingsCache As Boolean) As String
            If p_ResetSettingsCache Then
                GenerateSettingsMD5Hash()
            Else
                If m_SettingsCacheAsString = "" Then GenerateSettingsMD5Hash()
            End If

            If p_Compress Then
                Return m_SettingsCacheCompressedAsString
            Else
                Return m_SettingsCacheAsString
            End If

        End Function

        Public Sub GenerateSettingsMD5Hash()
            Try
                ' Each step assigns as soon as it succeeds. If Serialise throws, all three values
                ' keep their old contents; if compression throws, the XML is new while the
                ' compressed text and hash are stale.
                m_SettingsCacheAsString = clsXMLSerialise.Serialise(Me)
                m_SettingsCacheCompressedAsString = clsUtils.CompressStringToBase64String(m_SettingsCacheAsString)
                ' Hashes the plain XML, not the compressed text, so the hash does not depend on
                ' the compression output; it is taken before client-mode blanking, so it survives.
                m_SettingsMD5Hash = clsUtils.GetMD5(m_SettingsCacheAsString)

                If m_ApplicationIsTaltetraClientApplication Then
                    m_SettingsCacheAsString = ""
                    m_SettingsCacheCompressedAsString = ""
                End If
            Catch ex As Exception
                Try
                    If Not m_ReferenceToApplicationData Is Nothing Then
                        ' Errors go to the owner's debug log only when an owner is set; otherwise
                        ' they are dropped.
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex)
                    End If
                Catch ex2 As Exception

                End Try

            End Try
        End Sub

        ''' <summary>
        ''' Remove All No Access Groups
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RemoveAllNoAccessGroups() As Boolean
            ' Calls RemoveAllGroupsSetToNoAccess on every access-right entry, even after one
            ' returns True, and returns True if any did. An exception stops the loop, and the
            ' result gathered so far is returned.
            RemoveAllNoAccessGroups = False
            Try
                For i As Integer = 0 To m_ConsoleAccessRights.ConsoleAccessRightsList2.Count - 1
                    Dim l_AccessRight2 As clsConsoleAccessRights.clsAccessRight2 = m_ConsoleAccessRights.ConsoleAccessRightsList2(i)
                    If l_AccessRight2.RemoveAllGroupsSetToNoAccess Then
                        RemoveAllNoAccessGroups = True
                    End If

                Next
            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Remove All No Access Policies
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RemoveAllNoAccessPolicies() As Boolean
            ' Same pattern for policies: every entry's RemoveAllPoliciesSetToNoAccess runs, and
            ' True means at least one reported a removal before any exception ended the loop.
            RemoveAllNoAccessPolicies = False
            Try
                For i As Integer = 0 To m_ConsoleAccessRights.ConsoleAccessRightsList2.Count - 1
                    Dim l_AccessRight2 As clsConsoleAccessRights.clsAccessRight2 = m_ConsoleAccessRights.ConsoleAccessRightsList2(i)
                    If l_AccessRight2.RemoveAllPoliciesSetToNoAccess Then
                        RemoveAllNoAccessPolicies = True
                    End If

                Next
            Catch ex As Exception

            End Try

        End Function
    End Class
End Class
