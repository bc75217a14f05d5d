' Holds the licence state for the application and the helpers that act on it. A new object starts
' as a trial licence with zero limits and default module flags. GenerateFingerPrint fills the
' hardware ID from WMI data, reusing a fingerprint cached on the application data object when one
' is attached. GetLicenceAsStringNonSerialised flattens the licence into one string, and
' GenerateLicenceMD5Hash stores an MD5 of that string. PauseLicence and KillLicence reset parts of
' the state. Option Compare Text makes every = and <> string comparison in this file
' case-insensitive, including the "True" test in the WMI lookup.
Option Compare Text

Imports System.Xml
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates

Partial Public Class clsApplicationData

#Region "Licence"

    Partial Public Class clsLicence


#Region "Constructors"
        ''' <summary>
        ''' This creates a Default Trial Licence Object, then it creates a new clsPurchasedModules
        ''' </summary>
        ''' <remarks>This creates a Default Trial Licence Object, then it creates a new clsPurchasedModules</remarks>
        Public Sub New()
            ' While this stays Nothing, GenerateFingerPrint builds a fresh fingerprint on every
            ' call, KillLicence's log call throws and is swallowed, and the catch blocks elsewhere
            ' skip logging.
            m_ReferenceToApplicationData = Nothing
            m_ValidLicence = False
            m_HardwareID = ""
            m_EstablishmentName = "" 'Name of the School or Organisation, didn't want to call it a schoolname
            m_ActivationCode = "" 'Licence
            m_MaxConsoles = 0 'Max number of consoles allowed, (0=> Unlimited)
            m_MaxWorkstations = 0 'Max Number of workstations allowed (0 => Unlimited)
            ' The ":" in a custom .NET format is the culture's time separator, so on cultures that
            ' use "." the result would be "2024-01-02 10.30.00"; the Replace turns that back into
            ' colons so the stored text always uses ":" between time parts.
            m_InstalledDate = Now.ToString("yyyy-MM-dd HH:mm:ss").Replace(".", ":") 'DATE INSTALLED or TRIAL DAYS AVAILABLE
            m_LastWebcheck = Now.ToString("yyyy-MM-dd HH:mm:ss").Replace(".", ":") 'Last time the Licence was checked on Activation Portal
            ' A new licence reports no remaining days; only code that sets LicenceDaysRemaining
            ' changes this, and PauseLicence zeroes it again.
            m_LicenceDaysRemaining = 0 'USED in Trial Licences Only [Days Remaining]
            m_LicencePauseReason = LicencePauseType.NoLicence 'Reason licence is Paused
            ' The module holder starts from its own defaults, with every module No except
            ' SoftwareLicencing and AdvancedLicence, which start as Yes.
            m_PurchasedModules = New clsApplicationData.clsLicence.clsPurchasedModules 'Flags to determine which modules have been purchased
            m_LeaseTime = 30
            m_SupportDueDate = Now.ToString("yyyy-MM-dd HH:mm:ss").Replace(".", ":") 'Date agreed to next contact
            m_LicenceType = ApplicationDataDLL.LicenceType.Trial
            m_SupportPassword = ""
            ' Version numbers are held as four-digit integers; 4000 shows as "4.0.00" through the
            ' ...ToDisplay properties.
            m_LatestServerVersionAllowed = 4000
            m_LatestClientVersionAllowed = 4000
            m_LatestClientCRC = ""
            m_LatestServerCRC = ""
            m_LatestClientZipCRC = ""
            m_LatestClientMACZipCRC = ""
            m_LicenceMD5Hash = ""
            m_IamServer = False
            ' Kept as an integer rather than a Boolean, so the hash string carries "0" or "1" for
            ' it.
            m_IsCorporate = 0 '1 == Corporate
            m_LatestServerCRC_Corporate = ""
            m_LatestClientZipCRC_Corporate = ""
            m_LatestClientMACZipCRC_Corporate = ""
        End Sub

        ''' <summary>
        ''' Sets m_HardwareID. When an application data object is attached, the WMI queries run only
        ''' for the first licence that asks, and the result is shared through FingerPrintCached.
        ''' Without one, every call repeats the full WMI scan.
        ''' </summary>
        Public Sub GenerateFingerPrint()
            If m_ReferenceToApplicationData IsNot Nothing Then
                ' The empty string marks "not yet computed". If GetFingerPrint itself returns ""
                ' after a failure, the cache stays empty and the next call tries again.
                If m_ReferenceToApplicationData.FingerPrintCached = "" Then
                    m_ReferenceToApplicationData.FingerPrintCached = New clsFingerPrint().GetFingerPrint()
                End If
                m_HardwareID = m_ReferenceToApplicationData.FingerPrintCached
            Else
                m_HardwareID = New clsFingerPrint().GetFingerPrint()
            End If
        End Sub
#End Region

#Region "Licence Data"
#End Region

#Region "Properties"
        Public Property MaxConsoles() As Integer
            Get
                Return m_MaxConsoles
            End Get
            Set(ByVal Value As Integer)
                m_MaxConsoles = Value
            End Set
        End Property
        Public Property MaxWorkstations() As Integer
            Get
                Return m_MaxWorkstations
            End Get
            Set(ByVal Value As Integer)
                m_MaxWorkstations = Value
            End Set
        End Property
        Public Property InstalledDate() As String
            Get
                Return m_InstalledDate
            End Get
            Set(ByVal Value As String)
                m_InstalledDate = Value
            End Set
        End Property
        Public Property LastWebCheck As String
            Get
                Return m_LastWebcheck
            End Get
            Set(value As String)
                m_LastWebcheck = value
            End Set
        End Property
        Public Property LatestServerVersionAllowed() As Integer
            Get
                Return m_LatestServerVersionAllowed
            End Get
            Set(ByVal Value As Integer)
                m_LatestServerVersionAllowed = Value
            End Set
        End Property
        Public Property LatestClientVersionAllowed() As Integer
            Get
                Return m_LatestClientVersionAllowed
            End Get
            Set(ByVal Value As Integer)
                m_LatestClientVersionAllowed = Value
            End Set
        End Property
        Public Property LicenceDaysRemaining() As Integer
            Get
                Return m_LicenceDaysRemaining
            End Get
            Set(ByVal Value As Integer)
                m_LicenceDaysRemaining = Value
            End Set
        End Property
        Public ReadOnly Property LatestServerVersionAllowedToDisplay() As String
            Get
                Try
                    ' Splits the digits as 1.1.2. For example, 4123 becomes "4.1.23", and 41234
                    ' also becomes "4.1.23" because digits past the fourth are dropped. A value
                    ' with fewer than four digits, such as 999, makes Substring(2, 2) throw.
                    Return m_LatestServerVersionAllowed.ToString.Substring(0, 1) & "." & m_LatestServerVersionAllowed.ToString.Substring(1, 1) & "." & m_LatestServerVersionAllowed.ToString.Substring(2, 2)
                Catch ex As Exception
                    ' Reached when the number has fewer than four digits, or is negative with too
                    ' few characters. The text shown is then the same as the constructor's default
                    ' of 4000.
                    Return "4.0.00"
                End Try
            End Get
        End Property
        Public ReadOnly Property LatestClientVersionAllowedToDisplay() As String
            Get
                Try
                    ' Same 1.1.2 digit split as the server version. For example, 4210 shows as
                    ' "4.2.10".
                    Return m_LatestClientVersionAllowed.ToString.Substring(0, 1) & "." & m_LatestClientVersionAllowed.ToString.Substring(1, 1) & "." & m_LatestClientVersionAllowed.ToString.Substring(2, 2)
                Catch ex As Exception
                    Return "4.0.00"
                End Try
            End Get
        End Property
        Public Property LatestServerCRC() As String
            Get
                Return m_LatestServerCRC
            End Get
            Set(ByVal Value As String)
                m_LatestServerCRC = Value
            End Set
        End Property
        Public Property LatestClientCRC() As String
            Get
                Return m_LatestClientCRC
            End Get
            Set(ByVal Value As String)
                m_LatestClientCRC = Value
            End Set
        End Property
        Public Property LatestClientZipCRC As String
            Get
                Return m_LatestClientZipCRC
            End Get
            Set(value As String)
                m_LatestClientZipCRC = value
            End Set
        End Property
        Public Property LatestClientMACZipCRC As String
            Get
                Return m_LatestClientMACZipCRC
            End Get
            Set(value As String)
                m_LatestClientMACZipCRC = value
            End Set
        End Property

        Public Property ValidLicence() As Boolean
            Get
                Return m_ValidLicence
            End Get
            Set(ByVal Value As Boolean)
                m_ValidLicence = Value
            End Set
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' Clears only the activation code and the two limits. Unlike PauseLicence, it leaves
        ''' m_ValidLicence, the pause reason and the days remaining untouched.
        ''' </summary>
        Public Function KillLicence() As Boolean
            Try
                ' The log entry is wrapped in its own Try, so a missing application data reference
                ' or a failing logger never stops the licence from being cleared.
                m_ReferenceToApplicationData.DebugLog.AddDebugLog(New Exception("Licence has been REMOVED"), "")
            Catch ex As Exception
            End Try

            Try
                m_ActivationCode = ""
                m_MaxConsoles = 0
                m_MaxWorkstations = 0
            Catch ex As Exception

            End Try
            ' Returns True whether or not any step threw, so callers cannot use the result to
            ' detect failure.
            Return True
        End Function

        ''' <summary>
        ''' The stored hash depends on the exact text and order produced by
        ''' GetLicenceAsStringNonSerialised, so reordering or adding fields there changes every hash
        ''' computed afterwards.
        ''' </summary>
        Public Sub GenerateLicenceMD5Hash()
            Try
                ' If building the string fails, GetLicenceAsStringNonSerialised returns "", and
                ' the hash is then taken over that empty text rather than skipped.
                m_LicenceMD5Hash = clsUtils.GetMD5(Me.GetLicenceAsStringNonSerialised)
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch exx As Exception
                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Hands the whole object to clsXMLSerialise.Serialise. Any exception is logged when
        ''' possible and turned into "", so callers must treat "" as failure.
        ''' </summary>
        Public Function GetLicenceAsStringSerialised() As String
            Try
                Return clsXMLSerialise.Serialise(Me)
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch exx As Exception
                End Try
                Return ""
            End Try
        End Function
        ''' <summary>
        ''' Concatenates the licence fields with no separators. Adjacent values can run together, so
        ''' "12" followed by "3" reads the same as "1" followed by "23". The hardware ID, last web
        ''' check, days remaining, m_IamServer and the stored hash are not included, so changing
        ''' them leaves the hash unchanged.
        ''' </summary>
        Public Function GetLicenceAsStringNonSerialised() As String
            Dim ssAns As String
            Try
                ssAns = ""
                ' String concatenation turns Booleans into "True" or "False" and numbers into
                ' their decimal text.
                ssAns &= m_ValidLicence
                ssAns &= m_EstablishmentName
                ssAns &= m_ActivationCode
                ssAns &= m_MaxConsoles
                ssAns &= m_MaxWorkstations
                ssAns &= m_InstalledDate
                ssAns &= m_LicencePauseReason
                ssAns &= m_LeaseTime
                ssAns &= m_SupportDueDate
                ssAns &= m_LicenceType
                ssAns &= m_SupportPassword
                ssAns &= m_LatestServerVersionAllowed
                ssAns &= m_LatestClientVersionAllowed
                ssAns &= m_LatestClientCRC
                ssAns &= m_LatestServerCRC
                ssAns &= m_LatestClientZipCRC
                ssAns &= m_LatestClientMACZipCRC
                ssAns &= m_IsCorporate
                ssAns &= m_LatestServerCRC_Corporate
                ssAns &= m_LatestClientZipCRC_Corporate
                ssAns &= m_LatestClientMACZipCRC_Corporate
                ' The module flags are appended in this order, which differs from the positional
                ' order that SetPurchasedModules reads. Only this order affects the hash.
                With m_PurchasedModules
                    ssAns &= .AdminTools
                    ssAns &= .AudioConferencing
                    ssAns &= .BlockingSystem
                    ssAns &= .CentralLogViewer
                    ssAns &= .ExamModule
                    ssAns &= .InventoryManagement
                    ssAns &= .PowerManagement
                    ssAns &= .PrinterCreditsManagement
                    ssAns &= .RemoteControlBroadcastingRecording
                    ssAns &= .SendFilesHostForums
                    ssAns &= .SoftwareLicencing
                    ssAns &= .PatchManagement
                    ssAns &= .AdvancedLicence
                End With
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch
                End Try
                ' Any failure, such as m_PurchasedModules being Nothing, yields "" instead of a
                ' partial string.
                Return ""
            End Try
            Return ssAns
        End Function


        ''' <summary>
        ''' Puts the licence into a paused state for the given reason. It always returns True, even
        ''' when an exception was swallowed.
        ''' </summary>
        Public Function PauseLicence(pPauseReason As LicencePauseType) As Boolean
            Try
                ' NoProblem only records the reason and returns early. The validity flag, limits
                ' and days are left as they were, so a later check can keep using them.
                If pPauseReason = LicencePauseType.NoProblem Then
                    m_LicencePauseReason = pPauseReason
                    Return True
                End If

                ' Every other reason invalidates the licence and zeroes both limits and the
                ' remaining days, all before the reason is stored.
                m_ValidLicence = False
                m_MaxConsoles = 0
                m_MaxWorkstations = 0
                m_LicenceDaysRemaining = 0
                m_LicencePauseReason = pPauseReason
                ' The activation code is wiped only for these two reasons. Any other pause reason
                ' keeps the code.
                If pPauseReason = LicencePauseType.NoLicence Or pPauseReason = LicencePauseType.InvaliedLicenceData Then
                    m_ActivationCode = ""
                End If
            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        If m_ReferenceToApplicationData IsNot Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch exx As Exception
                End Try
            End Try
            Return True
        End Function
#End Region

#Region "Sub Classes"
        ''' <summary>
        ''' Builds a hardware fingerprint by reading CPU or disk, BIOS, baseboard and
        ''' computer-system values through WMI, hashing them with MD5, and formatting the hex digest
        ''' as eight hyphen-separated groups.
        ''' </summary>
        Private Class clsFingerPrint
            Private m_FingerPrint As String
            ''' <summary>
            ''' Computes the fingerprint once per instance, stores the padded value in
            ''' m_FingerPrint, and returns "" if anything in the formatting throws.
            ''' </summary>
            Public Function GetFingerPrint() As String
                Try
                    Dim ssCPU As String = ""
                    If String.IsNullOrEmpty(m_FingerPrint) Then
                        ' The four sources are joined with carriage returns before hashing, so a
                        ' value that moves from one source to the next still changes the input
                        ' text.
                        ssCPU = cpuAndDiskId() & vbCr & biosId() & vbCr & baseId() & vbCr & myinfo()
                        m_FingerPrint = GetHash(ssCPU)
                        ' If MD5 fails, the raw WMI text itself is used as the fingerprint.
                        If String.IsNullOrEmpty(m_FingerPrint) Then
                            m_FingerPrint = ssCPU
                        End If
                    End If
                    ' Integer assignment rounds to nearest even on .5. A 32-character digest gives
                    ' 4, a 28-character digest gives 4 (3.5 rounds to 4), and a 26-character
                    ' digest gives 3 (3.25). The value comes from the length before padding.
                    Dim i As Integer = m_FingerPrint.Length / 8
                    ' Pads the stored fingerprint to at least 32 characters with "A", so the fixed
                    ' start offsets up to 28 stay in range.
                    If (m_FingerPrint.Length < 32) Then
                        Dim x As Integer
                        For x = 0 To (32 - m_FingerPrint.Length - 1)
                            m_FingerPrint = m_FingerPrint & "A"
                        Next
                    End If
                    ' Takes i characters at each start of 0, 4, 8 through 28. With i = 4 and the
                    ' digest "0123456789ABCDEF0123456789ABCDEF", the result is
                    ' "0123-4567-89AB-CDEF-0123-4567-89AB-CDEF".
                    Return m_FingerPrint.Substring(0, i) & "-" & m_FingerPrint.Substring(4, i) & "-" & m_FingerPrint.Substring(8, i) & "-" & m_FingerPrint.Substring(12, i) & "-" & m_FingerPrint.Substring(16, i) & "-" & m_FingerPrint.Substring(20, i) & "-" & m_FingerPrint.Substring(24, i) & "-" & m_FingerPrint.Substring(28, i)
                Catch ex As Exception

                End Try
                Return ""
            End Function
            ''' <summary>
            ''' Returns the MD5 of the text as uppercase hex, or "" if hashing throws.
            ''' </summary>
            Private Function GetHash(ByVal s As String) As String
                Try
                    Dim sec As New MD5CryptoServiceProvider()
                    ' ASCII encoding replaces any non-ASCII character with "?", so WMI values that
                    ' differ only in such characters hash the same.
                    Dim ssb As New System.Text.ASCIIEncoding()
                    Dim bb() As Byte = ssb.GetBytes(s)
                    Dim hash() As Byte = sec.ComputeHash(bb)
                    Dim sb As New System.Text.StringBuilder()
                    Dim b As Integer
                    For b = 0 To hash.Length - 1
                        ' "X" has no width, so a byte 0x0A becomes "A" while 0xFF becomes "FF".
                        ' The digest is therefore 16 to 32 characters long, and GetFingerPrint
                        ' pads short ones.
                        sb.Append(hash(b).ToString("X"))
                    Next
                    Return sb.ToString()
                Catch ex As Exception
                End Try

                Return ""
            End Function
            ''' <summary>
            ''' Returns the wmiProperty value of the first instance whose wmiMustBeTrue property
            ''' reads as "True", compared without regard to case. If reading the flag throws, for
            ''' example because it is null, the outer Try ends the whole search and whatever was
            ''' found so far is returned.
            ''' </summary>
            Private Function identifier(ByVal wmiClass As String, ByVal wmiProperty As String, ByVal wmiMustBeTrue As String) As String
                Dim result As String = ""
                Try
                    Dim mc As New System.Management.ManagementClass(wmiClass)
                    Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances
                    For Each mo As System.Management.ManagementObject In moc
                        'Only get the first one
                        If mo(wmiMustBeTrue).ToString() = "True" AndAlso result = "" Then
                            Try
                                result = mo(wmiProperty).ToString()
                                Exit For
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    Exit Try
                Catch ex As Exception
                End Try
                Return result
            End Function
            ''' <summary>
            ''' Scans every instance of the WMI class and, within each one, looks for a property
            ''' whose name matches wmiProperty without regard to case. It returns the first
            ''' non-empty value found, or "" if no instance yields one.
            ''' </summary>
            Public Function identifier(ByVal wmiClass As String, ByVal wmiProperty As String) As String
                Dim mc As System.Management.ManagementClass = Nothing
                Dim moc As System.Management.ManagementObjectCollection = Nothing
                Dim mo As System.Management.ManagementObject = Nothing
                Dim pd As System.Management.PropertyData = Nothing
                Dim result As String = ""
                Try
                    mc = New System.Management.ManagementClass(wmiClass)
                    ' Each level is null-checked, and every failure is swallowed, so a missing
                    ' class or an access error simply leaves result as "".
                    If Not mc Is Nothing Then
                        moc = mc.GetInstances()
                        If Not moc Is Nothing Then
                            For Each mo In moc
                                If Not mo Is Nothing Then
                                    Try
                                        For Each pd In mo.Properties
                                            Try
                                                ' A matching property with a Nothing value stops
                                                ' this instance's property loop but leaves result
                                                ' empty, so the search moves on to the next
                                                ' instance.
                                                If Not pd Is Nothing AndAlso 0 = String.Compare(pd.Name, wmiProperty, True) Then
                                                    If Not pd.Value Is Nothing Then
                                                        result = pd.Value.ToString()
                                                    End If
                                                    ' Leaves only the property loop. The check below
                                                    ' decides whether to stop scanning instances.
                                                    Exit For
                                                End If
                                            Catch exc As Exception
                                            End Try
                                        Next
                                    Catch ex1 As Exception
                                    End Try
                                    ' An empty string counts as not found, so instances that
                                    ' report "" are passed over in favour of later ones.
                                    If result.Length > 0 Then
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Catch ex0 As Exception
                End Try
                ' Disposal runs after the search whether or not it threw. Only the instance the
                ' loop stopped on is still held in mo, and it is released along with the
                ' collection and the class.
                Try
                    If Not mo Is Nothing Then
                        mo.Dispose()
                        mo = Nothing
                    End If
                Catch ex2 As Exception
                End Try
                Try
                    If Not moc Is Nothing Then
                        moc.Dispose()
                        moc = Nothing
                    End If
                Catch ex3 As Exception
                End Try
                Try
                    If Not mc Is Nothing Then
                        mc.Dispose()
                        mc = Nothing
                    End If
                Catch ex4 As Exception
                End Try
                Return result
            End Function
            ''' <summary>
            ''' Uses the processor's UniqueId when present, then ProcessorId, then the disk
            ''' description. Only the first non-empty source contributes, so the fingerprint input
            ''' differs by machine type.
            ''' </summary>
            Private Function cpuAndDiskId() As String
                Try
                    Dim i As String
                    i = identifier("Win32_Processor", "UniqueId")
                    If i = "" Then
                        i = identifier("Win32_Processor", "ProcessorId")
                        If i = "" Then
                            i = diskId()
                        End If
                    End If
                    Return i
                Catch ex As Exception
                End Try

                Return ""
            End Function
            ''' <summary>
            ''' Concatenates six BIOS properties with no separators. A property that cannot be read
            ''' adds nothing.
            ''' </summary>
            Private Function biosId() As String
                Return identifier("Win32_BIOS", "Manufacturer") & identifier("Win32_BIOS", "SMBIOSBIOSVersion") & identifier("Win32_BIOS", "IdentificationCode") & identifier("Win32_BIOS", "SerialNumber") & identifier("Win32_BIOS", "ReleaseDate") & identifier("Win32_BIOS", "Version")
            End Function
            ''' <summary>
            ''' Describes the first disk that has a non-empty value for each property. Each property
            ''' is looked up separately, so the values may come from different disks.
            ''' </summary>
            Private Function diskId() As String
                Return identifier("Win32_DiskDrive", "Model") & identifier("Win32_DiskDrive", "Manufacturer") & identifier("Win32_DiskDrive", "Signature") & identifier("Win32_DiskDrive", "TotalHeads")
            End Function
            ''' <summary>
            ''' Concatenates the baseboard model, manufacturer, name and serial number, in that
            ''' order.
            ''' </summary>
            Private Function baseId() As String
                Return identifier("Win32_BaseBoard", "Model") & identifier("Win32_BaseBoard", "Manufacturer") & identifier("Win32_BaseBoard", "Name") & identifier("Win32_BaseBoard", "SerialNumber")
            End Function
            ''' <summary>
            ''' The return value contains only the manufacturer and the model. The OEM string lookup
            ''' still triggers its own WMI scan.
            ''' </summary>
            Private Function myinfo() As String
                Dim oemInfo As String = identifier("Win32_ComputerSystem", "OEMStringArray")
                Return identifier("Win32_ComputerSystem", "Manufacturer") & identifier("Win32_ComputerSystem", "Model")
            End Function
            ''' <summary>
            ''' Returns the driver version and the name of the first video controller that reports
            ''' each of them.
            ''' </summary>
            Private Function videoId() As String
                Return identifier("Win32_VideoController", "DriverVersion") & identifier("Win32_VideoController", "Name")
            End Function
            ''' <summary>
            ''' Uses the three-argument overload, so only an adapter whose IPEnabled reads as "True"
            ''' supplies the MAC address.
            ''' </summary>
            Private Function macId() As String
                Return identifier("Win32_NetworkAdapterConfiguration", "MACAddress", "IPEnabled")
            End Function
        End Class

        ''' <summary>
        ''' Holds one AnswerType flag per licensable module, filled either from the constructor
        ''' defaults or from a comma-separated list passed to SetPurchasedModules.
        ''' </summary>
        Public Class clsPurchasedModules
            Private m_RemoteControlBroadcastingRecording As AnswerType
            Private m_PowerManagement As AnswerType
            Private m_SendFilesHostForums As AnswerType
            Private m_AdminTools As AnswerType
            Private m_CentralLogViewer As AnswerType
            Private m_InventoryManagement As AnswerType
            Private m_PrinterCreditsManagement As AnswerType
            Private m_AudioConferencing As AnswerType
            Private m_ExamModule As AnswerType
            Private m_BlockingSystem As AnswerType
            Private m_SoftwareLicencing As AnswerType
            Private m_PatchManagement As AnswerType
            Private m_AdvancedLicence As AnswerType
            ''' <summary>
            ''' Keeps the raw list text exactly as last passed to SetPurchasedModules, including "".
            ''' </summary>
            Private m_PurchasedModules As String


            Public Property AdvancedLicence As AnswerType
                Get
                    Return m_AdvancedLicence
                End Get
                Set(value As AnswerType)
                    m_AdvancedLicence = value
                End Set
            End Property
            Public Property PatchManagement As AnswerType
                Get
                    Return m_PatchManagement
                End Get
                Set(value As AnswerType)
                    m_PatchManagement = value
                End Set
            End Property

            Public Property SoftwareLicencing As AnswerType
                Get
                    Return m_SoftwareLicencing
                End Get
                Set(value As AnswerType)
                    m_SoftwareLicencing = value
                End Set
            End Property
            Public Property BlockingSystem As AnswerType
                Get
                    Return m_BlockingSystem
                End Get
                Set(value As AnswerType)
                    m_BlockingSystem = value
                End Set
            End Property
            Public Property RemoteControlBroadcastingRecording() As AnswerType
                Get
                    Return m_RemoteControlBroadcastingRecording
                End Get
                Set(ByVal Value As AnswerType)
                    m_RemoteControlBroadcastingRecording = Value
                End Set
            End Property

            Public Property PowerManagement() As AnswerType
                Get
                    Return m_PowerManagement
                End Get
                Set(ByVal Value As AnswerType)
                    m_PowerManagement = Value
                End Set
            End Property

            Public Property SendFilesHostForums() As AnswerType
                Get
                    Return m_SendFilesHostForums
                End Get
                Set(ByVal Value As AnswerType)
                    m_SendFilesHostForums = Value
                End Set
            End Property

            Public Property AdminTools() As AnswerType
                Get
                    Return m_AdminTools
                End Get
                Set(ByVal Value As AnswerType)
                    m_AdminTools = Value
                End Set
            End Property

            Public Property CentralLogViewer() As AnswerType
                Get
                    Return m_CentralLogViewer
                End Get
                Set(ByVal Value As AnswerType)
                    m_CentralLogViewer = Value
                End Set
            End Property

            Public Property InventoryManagement() As AnswerType
                Get
                    Return m_InventoryManagement
                End Get
                Set(ByVal Value As AnswerType)
                    m_InventoryManagement = Value
                End Set
            End Property

            Public Property PrinterCreditsManagement() As AnswerType
                Get
                    Return m_PrinterCreditsManagement
                End Get
                Set(ByVal Value As AnswerType)
                    m_PrinterCreditsManagement = Value
                End Set
            End Property

            Public Property AudioConferencing() As AnswerType
                Get
                    Return m_AudioConferencing
                End Get
                Set(ByVal Value As AnswerType)
                    m_AudioConferencing = Value
                End Set
            End Property
            Public Property ExamModule() As AnswerType
                Get
                    Return m_ExamModule
                End Get
                Set(ByVal Value As AnswerType)
                    m_ExamModule = Value
                End Set
            End Property
            ''' <summary>
            ''' Reads the list by position. Index 0 is RemoteControlBroadcastingRecording, 1
            ''' PowerManagement, 2 SendFilesHostForums, 3 AdminTools, 4 CentralLogViewer, 5
            ''' InventoryManagement, 6 PrinterCreditsManagement, 7 AudioConferencing, 8 ExamModule,
            ''' 9 BlockingSystem, 10 SoftwareLicencing, 11 PatchManagement and 12 AdvancedLicence.
            ''' For example, "1,0,1" sets only the first three flags and leaves the rest as they
            ''' were.
            ''' </summary>
            Public Function SetPurchasedModules(pPurchasedModulesAsString As String) As Boolean
                Dim sChar() As String
                Dim i As Integer
                ' With Resume Next, an entry that CInt cannot convert, such as "x" or an empty
                ' item from ",,", is skipped and parsing continues with the next position.
                On Error Resume Next

                m_PurchasedModules = pPurchasedModulesAsString
                ' An empty list stores "" and keeps every current flag. It does not reset them to
                ' No.
                If pPurchasedModulesAsString = "" Then
                    Return True
                End If
                sChar = m_PurchasedModules.Split(","c)
                ' Entries beyond index 12 fall into Case Else and are ignored. A shorter list
                ' leaves the later flags unchanged.
                For i = 0 To UBound(sChar)
                    Select Case i
                        Case 0
                            m_RemoteControlBroadcastingRecording = CInt(sChar(i))
                        Case 1
                            m_PowerManagement = CInt(sChar(i))
                        Case 2
                            m_SendFilesHostForums = CInt(sChar(i))
                        Case 3
                            m_AdminTools = CInt(sChar(i))
                        Case 4
                            m_CentralLogViewer = CInt(sChar(i))
                        Case 5
                            m_InventoryManagement = CInt(sChar(i))
                        Case 6
                            m_PrinterCreditsManagement = CInt(sChar(i))
                        Case 7
                            m_AudioConferencing = CInt(sChar(i))
                        Case 8
                            m_ExamModule = CInt(sChar(i))
                        Case 9
                            m_BlockingSystem = CInt(sChar(i))
                        Case 10
                            m_SoftwareLicencing = CInt(sChar(i))
                        Case 11
                            m_PatchManagement = CInt(sChar(i))
                        Case 12
                            m_AdvancedLicence = CInt(sChar(i))
                        Case Else

                    End Select
                Next
                ' Always returns True, even when some entries failed to convert.
                Return True

            End Function

            ''' <summary>
            ''' Every module defaults to No except the two set to Yes below, which the empty-list
            ''' path of SetPurchasedModules also leaves in place.
            ''' </summary>
            Public Sub New()
                m_RemoteControlBroadcastingRecording = AnswerType.No
                m_PowerManagement = AnswerType.No
                m_SendFilesHostForums = AnswerType.No
                m_AdminTools = AnswerType.No
                m_CentralLogViewer = AnswerType.No
                m_InventoryManagement = AnswerType.No
                m_PrinterCreditsManagement = AnswerType.No
                m_AudioConferencing = AnswerType.No
                m_ExamModule = AnswerType.No
                m_BlockingSystem = AnswerType.No
                m_SoftwareLicencing = AnswerType.Yes
                m_PatchManagement = AnswerType.No
                m_AdvancedLicence = AnswerType.Yes
                m_PurchasedModules = ""
            End Sub
        End Class
#End Region
    End Class

#End Region

#Region "Debug Log"


    Partial Public Class clsDebugLog
        ''' <summary>
        ''' Holds a reference of the same clsApplicationData type that the licence uses to reach its
        ''' DebugLog.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData
    End Class
#End Region
End Class
