Imports Newtonsoft.Json

''' <summary>
''' Holds the licence-update logic that copies a server licence response into the application's
''' licence state, plus the JSON model classes, the enums it parses into, and the service address
''' constants.
''' </summary>
Public Class clsLicenceGen

    ''' <summary>
    ''' Returns OKChanged or OKNotChanged by comparing the licence snapshot taken at entry with the
    ''' one after the update. Returns FailedError if any step throws, including an empty Products
    ''' list or an unknown LicenceType name.
    ''' </summary>
    Public Shared Function UpdateLicenceInformation(ByRef m_ReferenceToApplicationData As ApplicationDataDLL.clsApplicationData, ByVal plicence As EndUserLicenceModel) As UpdateLicenceType
        Dim iRet As UpdateLicenceType = UpdateLicenceType.OKNotChanged
        Dim originalLicence As String
        Try

            ' Taken before anything is modified so the end comparison can tell whether this
            ' response changed the stored licence.
            originalLicence = m_ReferenceToApplicationData.Licence.GetLicenceAsStringNonSerialised

            '
            ' Check if the last time checked is greater than 24 hours. If so then the Licence will expire.
            '
            Dim pTotalHrs As Long = DateDiff(DateInterval.Hour, CDate(Now().ToString("yyyy-MM-dd HH:mm:ss").Replace(".", ":")), m_ReferenceToApplicationData.Licence.LastWebCheck)
            ' DateDiff subtracts the first date from the second, so this is LastWebCheck minus now
            ' in hours. It exceeds 24 only when the stored check time lies more than a day in the
            ' future. For example, a clock set back three days gives 72, which pauses the licence.
            If pTotalHrs > 24 Then
                ' LastWebCheck is reset to the current clock before returning because this early
                ' return skips the stamp at the end of the method.
                m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.WrongDateTime)
                m_ReferenceToApplicationData.Licence.LastWebCheck = Date.Now
                Return UpdateLicenceType.FailedWrongComputerTime
            End If


            '
            ' Load the information from the SLS
            '
            m_ReferenceToApplicationData.Licence.ActivationCode = plicence.LicenceKey

            ' GetValue yields "" for absent keys, so every property read from the dictionary falls
            ' back to an empty string instead of throwing.
            m_ReferenceToApplicationData.Licence.EstablishmentName = GetValue(plicence.Properties, "EstablishmentName")

            Dim strInsalledDate As String = GetValue(plicence.Properties, "RegistrationDate")
            ' A missing RegistrationDate falls back to the current UTC time. A present but
            ' unparsable value makes CDate throw into the outer Catch.
            If strInsalledDate <> "" Then
                m_ReferenceToApplicationData.Licence.InstalledDate = CDate(strInsalledDate)
            Else
                m_ReferenceToApplicationData.Licence.InstalledDate = Date.UtcNow
            End If

            '
            ' Check for a minimum date
            '
            If plicence.ExpirationDate IsNot Nothing Then
                m_ReferenceToApplicationData.Licence.ExpirationDate = plicence.ExpirationDate
            Else
                ' With no expiration from the server, a fixed far-future date is stored so the
                ' licence is treated as not expiring.
                m_ReferenceToApplicationData.Licence.ExpirationDate = "01/01/2099" ' a very LARGE number
            End If

            m_ReferenceToApplicationData.Licence.SupportPassword = GetValue(plicence.Properties, "AccessPassword")

            m_ReferenceToApplicationData.Licence.LatestServerVersionAllowed = GetValue(plicence.Properties, "LatestServerVersionAllowed")
            m_ReferenceToApplicationData.Licence.LatestClientVersionAllowed = GetValue(plicence.Properties, "LatestClientVersionAllowed")

            m_ReferenceToApplicationData.Licence.MaxWorkstations = GetValue(plicence.Properties, "MaximumWorkstations")
            m_ReferenceToApplicationData.Licence.MaxConsoles = GetValue(plicence.Properties, "MaximumConsoles")

            ' The licence type comes only from the first product. Products(0) on an empty list, or
            ' a name not in LicenceType, throws and ends in FailedError.
            m_ReferenceToApplicationData.Licence.LicenceType = [Enum].Parse(GetType(LicenceType), plicence.Products(0).LicenceType)


            m_ReferenceToApplicationData.Licence.LatestServerCRC = GetValue(plicence.Properties, "LatestServerCRC")
            m_ReferenceToApplicationData.Licence.LatestClientCRC = GetValue(plicence.Properties, "LatestClientCRC")
            m_ReferenceToApplicationData.Licence.LatestClientZipCRC = GetValue(plicence.Properties, "LatestClientZipCRC")
            m_ReferenceToApplicationData.Licence.LatestClientMACZipCRC = GetValue(plicence.Properties, "LatestClientMACZipCRC")

            '
            ' Products
            '
            Dim newProduct As New ApplicationDataDLL.clsLicenceGen.clsProduct
            ' Starts at NoLicence (5), the highest ProductType value, so any product that parses
            ' replaces it.
            newProduct.internalKey = clsLicenceGen.ProductType.NoLicence
            For Each prod As ApplicationDataDLL.clsLicenceGen.ProductLicenceModel In plicence.Products
                Try
                    ' The Support product does not select a product. It only supplies the support
                    ' due date.
                    If prod.InternalKey = "Support" Then
                        m_ReferenceToApplicationData.Licence.SupportDueDate = prod.ExpirationDate
                    End If
                    If prod.InternalKey <> "Console" And prod.InternalKey <> "Support" Then
                        Dim pKey As clsLicenceGen.ProductType = CType([Enum].Parse(GetType(clsLicenceGen.ProductType), prod.InternalKey), clsLicenceGen.ProductType)
                        ' The lowest enum value seen wins. With PowerManager (1) then EducationPro
                        ' (2): 1 < 5 takes PowerManager, and 2 < 1 is false, so PowerManager is
                        ' kept.
                        If newProduct.internalKey > pKey Then ' Working with Enum Products and the next one up takes over
                            newProduct.name = prod.Name
                            newProduct.internalKey = pKey
                        End If
                    End If
                Catch ex As Exception
                    'old style of licences
                End Try
            Next
            ' If no product key parses, the licence keeps the NoLicence placeholder with no name.
            m_ReferenceToApplicationData.Licence.Product = newProduct

            '
            ' Features
            '
            m_ReferenceToApplicationData.Licence.features.Clear()
            ' Features are cleared first and then rebuilt from every module of every product, so
            ' features from an earlier response do not survive. An unknown feature key throws out
            ' of this loop into the outer Catch, leaving the list partly rebuilt.
            For Each prod As ProductLicenceModel In plicence.Products
                For Each modu As ModuleLicenceModel In prod.Modules
                    AddFeaturesToLicence(m_ReferenceToApplicationData, modu.Features)

                Next
            Next

            ' The licence counts as invalid only when all three are empty: zero consoles, zero
            ' workstations and no activation code. Any one of them set makes it valid.
            If m_ReferenceToApplicationData.Licence.MaxConsoles = 0 And m_ReferenceToApplicationData.Licence.MaxWorkstations = 0 And m_ReferenceToApplicationData.Licence.ActivationCode = "" Then
                m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NoLicence)
                m_ReferenceToApplicationData.Licence.ValidLicence = False
            Else
                m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NoProblem)
                m_ReferenceToApplicationData.Licence.ValidLicence = True
            End If

            '
            ' Check if we are running the correct client version
            '
            If m_ReferenceToApplicationData.Licence.IamServer Then
                ' Only the server role is version-checked here; checkLicence also checks clients.
                ' Without an activation code the version check does not block.
                If m_ReferenceToApplicationData.Licence.LatestServerVersionAllowed < m_ReferenceToApplicationData.ApplicationVersion Then
                    If m_ReferenceToApplicationData.Licence.ActivationCode <> "" Then
                        m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NotAllowedToRunNewerVersion)
                        ' Stamped here because this return skips the final LastWebCheck
                        ' assignment, the hash regeneration and the change comparison.
                        m_ReferenceToApplicationData.Licence.LastWebCheck = Date.Now
                        Return UpdateLicenceType.FailedNewClientVersionNotAllowed
                    End If

                End If

            End If


            ' Regenerated before the comparison so the final snapshot reflects the fully updated
            ' licence.
            m_ReferenceToApplicationData.Licence.GenerateLicenceMD5Hash()


            If originalLicence = m_ReferenceToApplicationData.Licence.GetLicenceAsStringNonSerialised Then
                iRet = UpdateLicenceType.OKNotChanged
            Else
                iRet = UpdateLicenceType.OKChanged
            End If

        Catch ex As Exception
            ' On any failure the hash is regenerated over whatever was already applied and the
            ' licence is paused as unlicensed.
            m_ReferenceToApplicationData.Licence.GenerateLicenceMD5Hash()
            m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NoLicence)
            iRet = UpdateLicenceType.FailedError
        End Try


        ' Reached on both success and FailedError. Each early return sets this itself, so every
        ' path leaves LastWebCheck at the current time.
        m_ReferenceToApplicationData.Licence.LastWebCheck = Date.Now
        Return iRet
    End Function

    ''' <summary>
    ''' Flattens the feature tree depth first: each feature is added before its children. For
    ''' example, A with child B, followed by C, is added in the order A, B, C.
    ''' </summary>
    Private Shared Sub AddFeaturesToLicence(ByVal appData As ApplicationDataDLL.clsApplicationData, ByVal features As List(Of FeatureLicenceModel))
        For Each feat As FeatureLicenceModel In features
            Dim f As New clsLicenceGen.clsFeature
            f.name = feat.Name
            ' Enum.Parse is case-sensitive here, so the server's InternalKey must match a
            ' featureType member name exactly or the call throws.
            f.internalKey = [Enum].Parse(GetType(clsLicenceGen.featureType), feat.InternalKey)
            appData.Licence.addFeature(f)

            If feat.Features IsNot Nothing AndAlso feat.Features.Count > 0 Then
                AddFeaturesToLicence(appData, feat.Features)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same depth-first flattening as AddFeaturesToLicence, but it takes already-built clsFeature
    ''' objects instead of parsing server models.
    ''' </summary>
    Private Shared Sub addFeaturesToAppDatalicence(ByVal appData As ApplicationDataDLL.clsApplicationData, ByVal features As List(Of ApplicationDataDLL.clsLicenceGen.clsFeature))

        For Each feat As ApplicationDataDLL.clsLicenceGen.clsFeature In features
            appData.Licence.addFeature(feat)

            If feat.features IsNot Nothing AndAlso feat.features.Count > 0 Then
                addFeaturesToAppDatalicence(appData, feat.features)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Json.NET matches JSON names to these properties without regard to case. Fields absent from
    ''' the JSON keep their defaults, so Properties and Products stay empty collections.
    ''' </summary>
    Public Shared Function DeserializeLicence(ByVal newLicence As String) As WebCheckResponseModel

        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of WebCheckResponseModel)(newLicence)

    End Function

    Public Shared Function DeserializeActivationLicence(ByVal newLicence As String) As ActivationResponseModel

        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of ActivationResponseModel)(newLicence)

    End Function

    ''' <summary>
    ''' Re-validates the stored licence without new server data. Unlike UpdateLicenceInformation, it
    ''' never changes LastWebCheck or the licence fields, only the pause state and ValidLicence.
    ''' </summary>
    Public Shared Function checkLicence(ByRef m_ReferenceToApplicationData As ApplicationDataDLL.clsApplicationData) As UpdateLicenceType
        Dim iRet As UpdateLicenceType = UpdateLicenceType.OKNotChanged
        Try

            '
            ' Check if the last time checked is greater than 24 hours. If so then the Licence will expire.
            '
            Dim pTotalHrs As Long = DateDiff(DateInterval.Hour, CDate(Now().ToString("yyyy-MM-dd HH:mm:ss")), m_ReferenceToApplicationData.Licence.LastWebCheck)
            ' Same test as the update path: the stored check time lies more than 24 hours ahead of
            ' the clock. Here LastWebCheck is left unchanged, so the licence stays paused until a
            ' successful update moves it.
            If pTotalHrs > 24 Then
                m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.WrongDateTime)
                Return UpdateLicenceType.FailedWrongComputerTime
            End If


            '
            ' Check if we are running the correct client version
            '
            Dim allowLogin As Boolean = True
            ' The server compares against LatestServerVersionAllowed and any other role against
            ' LatestClientVersionAllowed. Either way, running a higher version than allowed blocks
            ' login.
            If m_ReferenceToApplicationData.Licence.IamServer Then
                If m_ReferenceToApplicationData.Licence.LatestServerVersionAllowed < m_ReferenceToApplicationData.ApplicationVersion Then
                    allowLogin = False
                End If
            Else
                If m_ReferenceToApplicationData.Licence.LatestClientVersionAllowed < m_ReferenceToApplicationData.ApplicationVersion Then
                    allowLogin = False
                End If
            End If
            If allowLogin = False Then
                ' An empty activation code skips the block, and the method falls through to the
                ' validity test below.
                If m_ReferenceToApplicationData.Licence.ActivationCode <> "" Then
                    m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NotAllowedToRunNewerVersion)
                    Return UpdateLicenceType.FailedNewClientVersionNotAllowed
                End If
            End If


            ' Same three-way emptiness rule as in UpdateLicenceInformation.
            If m_ReferenceToApplicationData.Licence.MaxConsoles = 0 And m_ReferenceToApplicationData.Licence.MaxWorkstations = 0 And m_ReferenceToApplicationData.Licence.ActivationCode = "" Then
                m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NoLicence)
                m_ReferenceToApplicationData.Licence.ValidLicence = False
            Else
                m_ReferenceToApplicationData.Licence.PauseLicence(LicencePauseType.NoProblem)
                m_ReferenceToApplicationData.Licence.ValidLicence = True
            End If


            iRet = UpdateLicenceType.OKNotChanged


        Catch ex As Exception
            iRet = UpdateLicenceType.FailedError
        End Try


        Return iRet
    End Function

    ''' <summary>
    ''' Top-level shape of a web-check reply. Licence is the part passed to
    ''' UpdateLicenceInformation.
    ''' </summary>
    Public Class WebCheckResponseModel

        Public Property Status As String
        Public Property Licence As EndUserLicenceModel
        Public Property Failure As FailureModel

    End Class

    ''' <summary>
    ''' Activation reply: the same Status, Licence and Failure fields as a web-check reply, plus the
    ''' client identity issued on activation.
    ''' </summary>
    Public Class ActivationResponseModel
        Public Property Status As String

        Public Property Licence As EndUserLicenceModel

        Public Property Failure As FailureModel

        Public Property ClientIdentity As ClientIdentityModel

    End Class

    Public Class FailureModel

        Public Property Code As String
        Public Property Message As String

    End Class

    Public Class ClientIdentityModel

        Public Property ClientID As String
        Public Property ClientSecret As String

    End Class

    ''' <summary>
    ''' The dictionary and list are created with the object, so a reply that omits them still gives
    ''' empty collections for GetValue and the product loops.
    ''' </summary>
    Public Class EndUserLicenceModel

        Public Property LicenceKey As String
        Public Property ExpirationDate As System.Nullable(Of DateTime)
        Public Property Properties As New Dictionary(Of String, String)
        Public Property Products As New List(Of ProductLicenceModel)

    End Class

    ''' <summary>
    ''' InternalKey is matched against ProductType names, or against "Console" and "Support", which
    ''' are handled separately. LicenceType feeds the LicenceType enum for the first product only.
    ''' </summary>
    Public Class ProductLicenceModel

        Public Property Name As String
        Public Property InternalKey As String
        Public Property LicenceType As String
        Public Property LicenceSubType As String
        Public Property ExpirationDate As System.Nullable(Of DateTime)
        Public Property Properties As New Dictionary(Of String, String)
        Public Property Modules As New List(Of ModuleLicenceModel)

    End Class

    Public Class ModuleLicenceModel

        Public Property Name As String
        Public Property InternalKey As String
        Public Property Features As New List(Of FeatureLicenceModel)

    End Class

    ''' <summary>
    ''' Features nest to any depth. AddFeaturesToLicence walks the children recursively.
    ''' </summary>
    Public Class FeatureLicenceModel

        Public Property InternalKey As String
        Public Property Name As String
        Public Property Features As New List(Of FeatureLicenceModel)

    End Class

    Public Class clsSystemProperties
        Public Property LatestClientCRC As String = ""
        Public Property LatestClientMACZipCRC As String = ""
        Public Property LatestClientZipCRC As String = ""
        Public Property LatestServerCRC As String = ""
    End Class


    ''' <summary>
    ''' Returns "" for a missing key. A Nothing dictionary throws, and in UpdateLicenceInformation
    ''' that lands in the outer Catch.
    ''' </summary>
    Private Shared Function GetValue(ByRef dictionary As Dictionary(Of String, String), ByVal key As String) As String
        If dictionary.ContainsKey(key) Then
            Return dictionary(key)
        Else
            Return ""
        End If


    End Function

    Public Class clsLicenceObject
        Public Property licenceKey As String
        Public Property properties As clsProperties
        Public Property system As clsSystem
    End Class

    Public Class clsProperties
        Public Property MaxConsoles As Integer
        Public Property MaxWorkstations As Integer
        ''' <summary>
        ''' JsonProperty maps the JSON field "licenceType" onto licType during serialisation in both
        ''' directions.
        ''' </summary>
        <JsonProperty("licenceType")> Public Property licType As LicenceType
        Public Property expirationDate As System.Nullable(Of DateTime)
        Public Property establishmentName As String = ""
        Public Property establishmentPassword As String = ""
        Public Property InstalledDate As System.Nullable(Of DateTime)
        Public Property LatestServerVersionAllowed As Integer
        Public Property LatestClientVersionAllowed As Integer

    End Class

    Public Class clsSystem
        Public Property name As String
        Public Property products As New List(Of clsProduct)
        Public Property modules As New List(Of clsModule)
    End Class

    ''' <summary>
    ''' Stored as the licence's Product. internalKey holds the lowest ProductType value found, or
    ''' NoLicence when none parsed.
    ''' </summary>
    Public Class clsProduct
        Public Property name As String
        Public Property internalKey As clsLicenceGen.ProductType
    End Class
    Public Class clsModule
        Public Property name As String
        Public Property internalKey As moduleType
        Public Property features As New List(Of clsFeature)
    End Class

    Public Class clsFeature
        Public Property internalKey As featureType
        Public Property name As String
        Public Property features As New List(Of clsFeature)
    End Class

    ''' <summary>
    ''' The numeric order is what the product selection uses: a lower value takes precedence.
    ''' NoLicence must stay the largest value, or the starting placeholder would beat real products.
    ''' </summary>
    Public Enum ProductType
        ClassroomManager = 0
        PowerManager = 1
        EducationPro = 2
        WorkplacePro = 3
        Patch = 4
        NoLicence = 5
    End Enum

    Public Enum featureType
        AcceptableUsePolicy = 0
        ADLDAPControl = 1
        ''' <summary>
        ''' Members from here on take successive values 2, 3 and so on. Inserting a member shifts
        ''' the number of every later one, while Enum.Parse by name is unaffected.
        ''' </summary>
        AdminTools
        AdvancedPolicyESafety
        AdvancedPolicyFull
        AllowList
        AssignTask
        BlockList
        Broadcast
        ChangePasswords
        CollectFiles
        CommandPrompt
        ComputerAvailability
        ComputerManagement
        Confide
        CustomLockScreen
        DeploySoftware
        DisableAccounts
        DisablePrinting
        DisableUSB
        EnableAccounts
        EnhancedSecurity
        EventViewer
        FileSearch
        Forum
        Hibernate
        InventoryViewer
        KeywordList
        LockGroup
        LockInternet
        LockUser
        LockWorkStation
        LogOff
        LogOn
        LogViewerFull
        LogViewerViolation
        Mimic
        MuteSound
        NewExam
        OldExam
        Patch
        PersonnelGroups
        PowerManagementAdmin
        PowerOff
        PowerOn
        PrintCredit
        QuickQuestion
        RCAllowedToControl
        RCTalk
        RecordScreen
        Restart
        RoomBooking
        RoomLayout
        ScreenShot
        SendFile
        SendFileRunAs
        SendMessage
        SoftwareLicencing
        Standby
        TaskManager
        Thumbnails
        UnlockWorkStation
        USBTracking
        ViewConsoles
        ViewWorkstations
        WebsiteFile
        WebsiteFileRunAs
        YouID
    End Enum

    ''' <summary>
    ''' Member names are case-sensitive targets for Enum.Parse, so remotecontrol matches only that
    ''' exact spelling.
    ''' </summary>
    Public Enum moduleType
        Layout = 0
        Group = 1
        Screen = 2
        Action = 3
        Operate = 4
        RiskManagement = 5
        Admin = 6
        Server = 7
        remotecontrol = 8
    End Enum

    Public Const taltetraURL As String = "https://licencing.imperosoftware.com/api"
    Public Const taltetraOLDURL As String = "http://www.imperosoftware.com"
    ''' <summary>
    ''' Both suffixes start with a slash and the base constants have no trailing slash, so simple
    ''' concatenation yields a single separator.
    ''' </summary>
    Public Const registrationExtURL As String = "/activate"
    Public Const webcheckExtURL As String = "/webcheck"
End Class
