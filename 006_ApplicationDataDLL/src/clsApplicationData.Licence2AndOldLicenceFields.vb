' Defines two licence holders nested in clsApplicationData: clsLicence2, which keeps licence
' terms, a feature list, version limits and CRC strings, and the older property-only clsLicence.
' clsLicence2 turns its fields into one concatenated string and hashes it, can pause or clear
' itself, and answers per-feature checks against its install and expiry dates. Its hardware ID
' comes from a private fingerprint class that reads WMI properties for CPU, disk, BIOS, baseboard
' and computer system, hashes them and formats the hash as eight dash-separated groups. That ID is
' cached on the owning application data only when SetReferenceToApplicationData was called before
' GenerateFingerPrint. Option Compare Text makes every string = comparison here case-insensitive.
Option Compare Text
Imports System.Xml.Serialization
Imports Newtonsoft.Json

Partial Public Class clsApplicationData

#Region "Licence Utility Functions"

    ''' <summary>
    ''' Holds one licence's terms; most members are plain accessors, and the logic sits in
    ''' addFeature, hasLicenceToUse, PauseLicence, KillLicence and the hash and fingerprint methods.
    ''' The hash, serialise and pause methods catch every exception and log it only when an
    ''' application data reference is set.
    ''' </summary>
    Public Class clsLicence2

        ''' <summary>
        ''' Stays Nothing until SetReferenceToApplicationData is called; logging and the shared
        ''' fingerprint cache depend on it, and the error paths either check for Nothing or swallow
        ''' the exception raised when it is missing.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData = Nothing 'I hate having these here but I need to access the licence data object

        ''' <summary>
        ''' Encoded as digits that the display properties below split up, so this default shows as
        ''' "4.0.00".
        ''' </summary>
        Private m_LatestServerVersionAllowed As Integer = 4000
        Private m_LatestClientVersionAllowed As Integer = 4000
        Private m_EstablishmentName As String = ""
        Private m_ActivationCode As String = ""
        Private m_MaxConsoles As Integer = 0
        Private m_MaxWorkstations As Integer = 0
        ''' <summary>
        ''' Left at the Date default of 1 January of year 1 until assigned, so a new instance fails
        ''' hasLicenceToUse and reports a large negative LicenceDaysRemaining.
        ''' </summary>
        Private m_LicenceExpirationDate As Date
        ''' <summary>
        ''' A new instance starts as NoLicence; PauseLicence changes this together with validity and
        ''' the counts.
        ''' </summary>
        Private m_LicencePauseReason As LicencePauseType = LicencePauseType.NoLicence
        ''' <summary>
        ''' These timestamps default to the UTC time at which the instance is constructed.
        ''' </summary>
        Private m_SupportDueDate As DateTime = System.DateTime.UtcNow
        Private m_LicenceType As LicenceType = LicenceType.Trial
        Private m_SupportPassword As String = ""
        Private m_ValidLicence As Boolean = False
        Private m_InstalledDate As DateTime = System.DateTime.UtcNow
        ''' <summary>
        ''' Filled only by GenerateLicenceMD5Hash; it does not follow later field changes, so it
        ''' reflects the state at the last call.
        ''' </summary>
        Private m_LicenceMD5Hash As String = ""
        ''' <summary>
        ''' Its internalKey is one of the values concatenated into the hashed licence string.
        ''' </summary>
        Public Property Product As New clsLicenceGen.clsProduct
        ''' <summary>
        ''' Set by GenerateFingerPrint or through HardwareID; it is not part of the hashed licence
        ''' string.
        ''' </summary>
        Private m_HardwareID As String = ""
        Private m_LastWebcheck As DateTime = System.DateTime.UtcNow
        Private m_LatestClientCRC As String = ""
        Private m_LatestServerCRC As String = ""
        Private m_LatestClientZipCRC As String = ""
        Private m_LatestClientMACZipCRC As String = ""
        Private m_IamServer As Boolean = False

        ''' <summary>
        ''' Public and settable, so callers can fill it without addFeature; only addFeature keeps a
        ''' single entry per internalKey.
        ''' </summary>
        Public Property features As New List(Of clsLicenceGen.clsFeature)

        ''' <summary>
        ''' Replaces any entries sharing the new feature's internalKey, so the list holds at most
        ''' one per key when filled this way. Matches are collected first and removed afterwards
        ''' because removing from a List inside a For Each over it throws.
        ''' </summary>
        Public Sub addFeature(feat As clsLicenceGen.clsFeature)
            Dim tmpList As New List(Of clsLicenceGen.clsFeature)
            For Each tmpfeat As clsLicenceGen.clsFeature In features
                If tmpfeat.internalKey = feat.internalKey Then
                    tmpList.Add(tmpfeat)
                End If
            Next
            For Each tmpfeat As clsLicenceGen.clsFeature In tmpList
                features.Remove(tmpfeat)
            Next
            ' Appended at the end, so replacing a feature moves it to the end of the list, which
            ' also changes the order used in the hashed string.
            features.Add(feat)
        End Sub

        ''' <summary>
        ''' Returns the verdict of the first feature whose internalKey matches; later duplicates are
        ''' never examined, and with no match the result is False.
        ''' </summary>
        Public Function hasLicenceToUse(feature As clsLicenceGen.featureType) As Boolean
            For Each tmpfeature As clsLicenceGen.clsFeature In features
                If tmpfeature.internalKey = feature Then
                    Dim d As Date = DateTime.UtcNow
                    Dim mindate As Date = d.AddHours(1)
                    ' The install date may lie at most one hour ahead of now: installed at 10:30
                    ' UTC and checked at 09:45 gives 10:45 > 10:30 and passes, while a check at
                    ' 09:15 gives 10:15 and fails. Now must then be strictly before the expiry
                    ' date.
                    If mindate.CompareTo(m_InstalledDate) > 0 Then
                        If DateTime.UtcNow.CompareTo(m_LicenceExpirationDate) < 0 Then
                            Return True
                        End If
                    End If
                    ' A matching feature outside the date window ends the search with False
                    ' instead of trying other entries.
                    Return False
                End If
            Next
            Return False
        End Function

        Public ReadOnly Property LicenceDaysRemaining As Double
            Get
                ' Rounds partial days up: 2.3 days left gives 3, and 1.5 days past expiry gives
                ' -1. The expiry date is compared with UTC now, so a local-time value shifts the
                ' result by the UTC offset.
                Return Math.Ceiling(m_LicenceExpirationDate.Subtract(System.DateTime.UtcNow).TotalDays)
            End Get
        End Property

        Public Property SupportDueDate As DateTime
            Get
                Return m_SupportDueDate
            End Get
            Set(value As DateTime)
                m_SupportDueDate = value
            End Set
        End Property

        Public Property ExpirationDate As DateTime
            Get
                Return m_LicenceExpirationDate
            End Get
            Set(value As DateTime)
                m_LicenceExpirationDate = value
            End Set
        End Property

        Public Property IamServer As Boolean
            Get
                Return m_IamServer
            End Get

            Set(ByVal Value As Boolean)
                m_IamServer = Value
            End Set
        End Property

        ''' <summary>
        ''' Assigned only by calling GenerateLicenceMD5Hash.
        ''' </summary>
        Public ReadOnly Property LicenceMD5Hash As String
            Get
                Return m_LicenceMD5Hash
            End Get
        End Property

        Public Property PausedReason() As LicencePauseType
            Get
                PausedReason = m_LicencePauseReason
            End Get

            Set(ByVal Value As LicencePauseType)
                m_LicencePauseReason = Value

            End Set
        End Property

        Public ReadOnly Property ReferenceToApplicationData As clsApplicationData
            Get
                ReferenceToApplicationData = m_ReferenceToApplicationData
            End Get
        End Property
        ''' <summary>
        ''' Stores the caller's reference; the parameter is only read, so ByRef has no further
        ''' effect. Call this before GenerateFingerPrint so the fingerprint is cached on the
        ''' application data.
        ''' </summary>
        Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
            m_ReferenceToApplicationData = p_Ref
        End Sub

        Public Property SupportPassword() As String
            Get
                SupportPassword = m_SupportPassword
            End Get

            Set(ByVal Value As String)
                m_SupportPassword = Value

            End Set
        End Property

        Public Property LicenceType() As LicenceType
            Get
                LicenceType = m_LicenceType
            End Get

            Set(ByVal Value As LicenceType)
                m_LicenceType = Value

            End Set
        End Property

        Public Property HardwareID As String
            Get
                Return m_HardwareID
            End Get
            Set(ByVal Value As String)
                m_HardwareID = Value
            End Set
        End Property

        Public Property EstablishmentName() As String
            Get
                EstablishmentName = m_EstablishmentName
            End Get

            Set(ByVal Value As String)
                m_EstablishmentName = Value

            End Set
        End Property

        ''' <summary>
        ''' Cleared by KillLicence, and by PauseLicence for NoLicence or InvaliedLicenceData.
        ''' </summary>
        Public Property ActivationCode() As String
            Get
                ActivationCode = m_ActivationCode
            End Get

            Set(ByVal Value As String)
                m_ActivationCode = Value

            End Set
        End Property

        ''' <summary>
        ''' Both counts are zeroed by KillLicence and by PauseLicence for any reason other than
        ''' NoProblem.
        ''' </summary>
        Public Property MaxConsoles() As Int32
            Get
                MaxConsoles = m_MaxConsoles
            End Get

            Set(ByVal Value As Int32)
                m_MaxConsoles = Value

            End Set
        End Property

        Public Property MaxWorkstations() As Int32
            Get
                MaxWorkstations = m_MaxWorkstations
            End Get

            Set(ByVal Value As Int32)
                m_MaxWorkstations = Value

            End Set
        End Property

        ''' <summary>
        ''' Compared with now plus one hour in hasLicenceToUse, and included in the hashed string
        ''' through its culture-dependent ToString.
        ''' </summary>
        Public Property InstalledDate() As DateTime
            Get
                InstalledDate = m_InstalledDate
            End Get

            Set(ByVal Value As DateTime)
                m_InstalledDate = Value

            End Set
        End Property


        Public Property LastWebCheck() As DateTime
            Get
                LastWebCheck = m_LastWebcheck
            End Get

            Set(ByVal Value As DateTime)
                m_LastWebcheck = Value

            End Set
        End Property

        Public Property LatestServerVersionAllowed() As Int32
            Get
                LatestServerVersionAllowed = m_LatestServerVersionAllowed
            End Get

            Set(ByVal Value As Int32)
                m_LatestServerVersionAllowed = Value

            End Set
        End Property

        Public Property LatestClientVersionAllowed() As Int32
            Get
                LatestClientVersionAllowed = m_LatestClientVersionAllowed
            End Get

            Set(ByVal Value As Int32)
                m_LatestClientVersionAllowed = Value

            End Set
        End Property

        ''' <summary>
        ''' Reads the first digit as major, the second as minor and the third and fourth as patch:
        ''' 4123 gives "4.1.23". A five-digit value such as 41234 also gives "4.1.23", and any value
        ''' with fewer than four characters throws inside Substring and falls back to "4.0.00".
        ''' </summary>
        Public ReadOnly Property LatestServerVersionAllowedToDisplay As String
            Get
                Try

                    Return m_LatestServerVersionAllowed.ToString.Substring(0, 1) & "." & m_LatestServerVersionAllowed.ToString.Substring(1, 1) & "." & m_LatestServerVersionAllowed.ToString.Substring(2, 2)
                Catch ex As Exception
                    Return "4.0.00"
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Same digit layout and fallback as the server display property, applied to the client
        ''' limit.
        ''' </summary>
        Public ReadOnly Property LatestClientVersionAllowedToDisplay As String
            Get
                Try

                    Return m_LatestClientVersionAllowed.ToString.Substring(0, 1) & "." & m_LatestClientVersionAllowed.ToString.Substring(1, 1) & "." & m_LatestClientVersionAllowed.ToString.Substring(2, 2)
                Catch ex As Exception
                    Return "4.0.00"
                End Try
            End Get
        End Property

        Public Property LatestServerCRC() As String
            Get
                LatestServerCRC = m_LatestServerCRC
            End Get

            Set(ByVal Value As String)
                m_LatestServerCRC = Value
            End Set
        End Property


        Public Property LatestClientCRC() As String
            Get
                LatestClientCRC = m_LatestClientCRC
            End Get

            Set(ByVal Value As String)
                m_LatestClientCRC = Value
            End Set
        End Property

        Public Property LatestClientZipCRC() As String
            Get
                Return m_LatestClientZipCRC
            End Get

            Set(ByVal Value As String)
                m_LatestClientZipCRC = Value
            End Set
        End Property

        Public Property LatestClientMACZipCRC() As String
            Get
                Return m_LatestClientMACZipCRC
            End Get

            Set(ByVal Value As String)
                m_LatestClientMACZipCRC = Value
            End Set
        End Property

        ''' <summary>
        ''' PauseLicence sets this to False for any reason other than NoProblem; nothing in this
        ''' class sets it to True.
        ''' </summary>
        Public Property ValidLicence() As Boolean
            Get
                ValidLicence = m_ValidLicence
            End Get

            Set(ByVal Value As Boolean)
                m_ValidLicence = Value
            End Set
        End Property

        ''' <summary>
        ''' Logs the removal through DebugLog, then clears the activation code and both counts;
        ''' ValidLicence, the pause reason and the features keep their values. It returns True
        ''' whether or not either step threw.
        ''' </summary>
        Public Function KillLicence() As Boolean
            Try
                ' With no application data reference this throws and is swallowed, and the fields
                ' are still cleared below.
                m_ReferenceToApplicationData.DebugLog.AddDebugLog(New Exception("Licence has been REMOVED"), "")
            Catch ex As Exception

            End Try
            Try
                m_ActivationCode = ""
                m_MaxConsoles = 0
                m_MaxWorkstations = 0
            Catch Ex As Exception

            End Try
            Return True
        End Function

        ''' <summary>
        ''' Hashes the concatenated field string with clsUtils.GetMD5 and stores it; call it after
        ''' every change the hash should reflect. If building the string fails, the returned "" is
        ''' what gets hashed, and only an exception from hashing itself keeps the old value and is
        ''' logged.
        ''' </summary>
        Public Sub GenerateLicenceMD5Hash()
            Try
                m_LicenceMD5Hash = clsUtils.GetMD5(GetLicenceAsStringNonSerialised)
            Catch ex As Exception
                Try
                    If Not m_ReferenceToApplicationData Is Nothing Then
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch ex2 As Exception

                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Hands the whole object to clsXMLSerialise.Serialise; on any exception it logs when a
        ''' reference is set and returns "", so an empty result and a failure look the same to
        ''' callers.
        ''' </summary>
        Public Function GetLicenceAsStringSerialised() As String
            Try
                Return clsXMLSerialise.Serialise(Me)
            Catch ex As Exception
                Try
                    If Not m_ReferenceToApplicationData Is Nothing Then
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch ex2 As Exception

                End Try
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Concatenates the fields without separators in a fixed order, then each feature key in
        ''' list order; changing that order, the set of fields or the feature order changes every
        ''' hash produced. Dates use ToString, which follows the current culture, so one licence can
        ''' yield different strings under different cultures. The hardware ID, the support due date
        ''' and the stored hash are not included.
        ''' </summary>
        Public Function GetLicenceAsStringNonSerialised() As String
            Try
                ' Assigning the function name sets the value returned when the Try block finishes
                ' without an explicit Return.
                GetLicenceAsStringNonSerialised = ""
                GetLicenceAsStringNonSerialised = GetLicenceAsStringNonSerialised & m_ValidLicence & m_EstablishmentName & m_ActivationCode & m_MaxConsoles & m_MaxWorkstations & m_InstalledDate.ToString & m_LicencePauseReason & m_LicenceType & m_SupportPassword & m_LatestServerVersionAllowed & m_LatestClientVersionAllowed & m_LatestClientCRC & m_LatestServerCRC & m_LatestClientZipCRC & m_LatestClientMACZipCRC & m_LicenceExpirationDate.ToString & Product.internalKey.ToString & m_LastWebcheck.ToString
                For Each tmpfeature As clsLicenceGen.clsFeature In features
                    GetLicenceAsStringNonSerialised = GetLicenceAsStringNonSerialised & tmpfeature.internalKey.ToString
                Next
            Catch ex As Exception
                Try
                    If Not m_ReferenceToApplicationData Is Nothing Then
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch ex2 As Exception

                End Try
                Return ""
            End Try
        End Function


        ''' <summary>
        ''' NoProblem only records the reason and leaves validity and counts untouched; any other
        ''' reason marks the licence invalid and zeroes both counts. The activation code is cleared
        ''' only for NoLicence and InvaliedLicenceData, so other reasons keep it. The result is True
        ''' on every path, including after a logged failure.
        ''' </summary>
        Public Function PauseLicence(ByVal pPauseReason As LicencePauseType) As Boolean

            Try
                If pPauseReason = LicencePauseType.NoProblem Then
                    m_LicencePauseReason = pPauseReason

                    Return True
                End If

                m_ValidLicence = False
                m_MaxConsoles = 0
                m_MaxWorkstations = 0
                m_LicencePauseReason = pPauseReason

                If pPauseReason = LicencePauseType.NoLicence Or pPauseReason = LicencePauseType.InvaliedLicenceData Then
                    m_ActivationCode = ""
                End If

            Catch ex As Exception
                Try
                    If Not m_ReferenceToApplicationData Is Nothing Then
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    End If
                Catch ex2 As Exception

                End Try
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Prefers the fingerprint cached on the application data and computes it only while that
        ''' cache is empty, so the WMI queries run once per application data object; with no
        ''' reference it queries WMI on every call. An empty fingerprint is stored as such, and in
        ''' the cached path it causes a fresh query next time.
        ''' </summary>
        Public Sub GenerateFingerPrint()

            'Generate a fingerprint for this computer.

            If Not m_ReferenceToApplicationData Is Nothing Then
                If m_ReferenceToApplicationData.FingerPrintCached = "" Then
                    m_ReferenceToApplicationData.FingerPrintCached = (New clsFingerPrint()).GetFingerPrint
                End If
                m_HardwareID = m_ReferenceToApplicationData.FingerPrintCached
            Else

                m_HardwareID = (New clsFingerPrint()).GetFingerPrint
            End If
        End Sub
#Region "FingerPrint"

        ''' <summary>
        ''' Each instance caches its hash in m_FingerPrint, but GenerateFingerPrint creates a new
        ''' instance for every query, so that cache lasts only one call.
        ''' </summary>
        Private Class clsFingerPrint
            Private m_FingerPrint As String

            Public Sub New()

            End Sub


            ''' <summary>
            ''' Joins the CPU-or-disk, BIOS, baseboard and system identifiers with carriage returns,
            ''' hashes the text, and falls back to the raw joined text when hashing gives an empty
            ''' string. Groups start every four characters and their length is one eighth of the
            ''' pre-padding length after the Integer conversion; a full 32-character hash yields
            ''' eight groups of four joined by dashes. Any exception returns "".
            ''' </summary>
            Public Function GetFingerPrint() As String
                Try

                    Dim FingerPrintLength As Integer
                    Dim sHash As String = ""
                    Dim fingerprint_offset As Integer

                    If String.IsNullOrEmpty(m_FingerPrint) Then
                        sHash = cpuAndDiskId() & vbCr & biosId() & vbCr & baseId() & vbCr & myinfo()
                        m_FingerPrint = GetHash(sHash)
                        If String.IsNullOrEmpty(m_FingerPrint) Then
                            m_FingerPrint = sHash
                        End If
                    End If

                    ' A 31-character hash gives 31 / 8 = 3.875, which converts to 4, and one "A"
                    ' is then appended to reach 32 so the group at offset 28 still has four
                    ' characters.
                    FingerPrintLength = m_FingerPrint.Length / 8 ' Take 1/8 of the fingerprint string for each group
                    If m_FingerPrint.Length < 32 Then
                        For fingerprint_offset = 0 To 32 - m_FingerPrint.Length - 1
                            m_FingerPrint = m_FingerPrint & "A"
                        Next fingerprint_offset
                    End If
                    Return m_FingerPrint.Substring(0, FingerPrintLength) & "-" & m_FingerPrint.Substring(4, FingerPrintLength) & "-" & m_FingerPrint.Substring(8, FingerPrintLength) & "-" & m_FingerPrint.Substring(12, FingerPrintLength) & "-" & m_FingerPrint.Substring(16, FingerPrintLength) & "-" & m_FingerPrint.Substring(20, FingerPrintLength) & "-" & m_FingerPrint.Substring(24, FingerPrintLength) & "-" & m_FingerPrint.Substring(28, FingerPrintLength)
                Catch ex As Exception
                    Exit Try
                End Try
                Return "" ' Return a fingerprint
            End Function

            ''' <summary>
            ''' MD5 over the ASCII bytes of s; characters outside ASCII encode as "?", so they do
            ''' not distinguish inputs. Each byte uses the "X" format without a leading zero, so
            ''' byte 0x0A becomes "A" and the result is 16 to 32 characters long. Any exception
            ''' gives "".
            ''' </summary>
            Private Function GetHash(ByVal s As String) As String
                Try
                    Dim csp As New System.Security.Cryptography.MD5CryptoServiceProvider
                    Dim mAnsi As New System.Text.ASCIIEncoding

                    Dim ba() As Byte = mAnsi.GetBytes(s)
                    Dim bHash() As Byte = csp.ComputeHash(ba)

                    Dim sb As New System.Text.StringBuilder
                    Dim i As Integer
                    For i = 0 To bHash.Length - 1
                        sb.Append(bHash(i).ToString("X"))
                    Next

                    Return sb.ToString
                Catch ex As Exception
                    Exit Try
                End Try
                Return ""
            End Function


            ''' <summary>
            ''' Returns wmiProperty from the first instance of wmiClass whose wmiMustBeTrue property
            ''' reads "True", compared case-insensitively. If reading wmiProperty throws, the next
            ''' instance is tried; if the flag property itself is Nothing, ToString throws outside
            ''' the inner Try and the search ends with the current result.
            ''' </summary>
            Private Function identifier(ByVal wmiClass As String, ByVal wmiProperty As String, ByVal wmiMustBeTrue As String) As String

                Dim result As String = ""
                Try
                    Dim mc As New System.Management.ManagementClass(wmiClass)
                    Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances
                    Dim mo As System.Management.ManagementObject
                    For Each mo In moc

                        If mo(wmiMustBeTrue).ToString = "True" Then
                            'Only get the first one
                            If result = "" Then
                                Try
                                    result = mo(wmiProperty).ToString
                                    Exit For
                                Catch ex As Exception
                                    Exit Try
                                End Try
                            End If
                        End If
                    Next
                Catch
                    Exit Try
                End Try

                Return result

            End Function


            'Just using one Or another of these is unique enough
            'but using all three would be better!
            Public Function identifier(ByVal wmiClass As String, ByVal wmiProperty As String) As String

                ' Returns the first non-empty value of wmiProperty, matched by name
                ' case-insensitively, across the instances of wmiClass; an instance where the
                ' property is absent or Nothing is passed over. Every step is wrapped so a WMI
                ' failure yields "" rather than an exception.
                Dim mc As System.Management.ManagementClass = Nothing
                Dim moc As System.Management.ManagementObject = Nothing
                Dim mcol As System.Management.ManagementObjectCollection = Nothing

                Dim result As String = ""
                Try
                    mc = New System.Management.ManagementClass(wmiClass)
                    If Not mc Is Nothing Then
                        mcol = mc.GetInstances
                        If Not mcol Is Nothing Then
                            For Each moc In mcol
                                If Not moc Is Nothing Then
                                    Try
                                        For Each propdata As System.Management.PropertyData In moc.Properties
                                            Try
                                                If Not propdata Is Nothing Then
                                                    If String.Compare(propdata.Name, wmiProperty, True) = 0 Then
                                                        If Not propdata.Value Is Nothing Then
                                                            result = propdata.Value.ToString()
                                                        End If
                                                        ' Stops scanning this instance's properties once the
                                                        ' name matches, even when its value was Nothing.
                                                        Exit For
                                                    End If
                                                End If
                                            Catch ex2 As Exception
                                                Exit Try
                                            End Try
                                        Next
                                    Catch ex3 As Exception
                                        Exit Try
                                    End Try
                                    ' An empty value lets the outer loop move on to the next
                                    ' instance.
                                    If result.Length > 0 Then
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    Exit Try
                End Try

                ' After the loop moc refers to the instance the loop ended on, so only that one is
                ' disposed here, followed by the collection and then the class.
                Try
                    If Not moc Is Nothing Then
                        moc.Dispose()
                        moc = Nothing
                    End If
                Catch ex As Exception
                    Exit Try
                End Try

                Try
                    If Not mcol Is Nothing Then
                        mcol.Dispose()
                        mcol = Nothing
                    End If
                Catch ex As Exception
                    Exit Try
                End Try
                Try
                    If Not mc Is Nothing Then
                        mc.Dispose()
                        mc = Nothing
                    End If
                Catch ex As Exception
                    Exit Try
                End Try
                Return result
            End Function

            ''' <summary>
            ''' Tries the processor UniqueId, then ProcessorId, then the disk identifiers, using the
            ''' first non-empty result; any exception gives "".
            ''' </summary>
            Private Function cpuAndDiskId() As String
                'Take CPU Id+Serial disk number
                Try
                    Dim value As String = Me.identifier("Win32_Processor", "UniqueId")
                    If value = "" Then
                        value = Me.identifier("Win32_Processor", "ProcessorId") 'Intel/AMD
                        If value = "" Then
                            value = diskId()
                        End If
                    End If
                    Return value
                Catch
                    Return ""
                End Try
            End Function

            ''' <summary>
            ''' Concatenates six BIOS properties without separators; each comes from the first BIOS
            ''' instance that reports it, and missing ones add nothing.
            ''' </summary>
            Private Function biosId() As String
                Return Me.identifier("Win32_BIOS", "Manufacturer") _
                & Me.identifier("Win32_BIOS", "SMBIOSBIOSVersion") _
                & Me.identifier("Win32_BIOS", "IdentificationCode") _
                & Me.identifier("Win32_BIOS", "SerialNumber") _
                & Me.identifier("Win32_BIOS", "ReleaseDate") _
                & Me.identifier("Win32_BIOS", "Version")
            End Function

            ''' <summary>
            ''' Model, manufacturer, signature and head count, each from the first disk drive that
            ''' reports it, concatenated.
            ''' </summary>
            Private Function diskId() As String
                Return Me.identifier("Win32_DiskDrive", "Model") _
                & Me.identifier("Win32_DiskDrive", "Manufacturer") _
                & Me.identifier("Win32_DiskDrive", "Signature") _
                & Me.identifier("Win32_DiskDrive", "TotalHeads")
            End Function

            ''' <summary>
            ''' Model, manufacturer, name and serial number, each from the first baseboard instance
            ''' that reports it, concatenated.
            ''' </summary>
            Private Function baseId() As String
                Return Me.identifier("Win32_BaseBoard", "Model") _
                & Me.identifier("Win32_BaseBoard", "Manufacturer") _
                & Me.identifier("Win32_BaseBoard", "Name") _
                & Me.identifier("Win32_BaseBoard", "SerialNumber")
            End Function

            ''' <summary>
            ''' The returned text is the computer system manufacturer followed by its model.
            ''' </summary>
            Private Function myinfo() As String
                Dim resultA As String = Me.identifier("Win32_ComputerSystem", "OEMStringArray")
                Dim resultB As String = Me.identifier("Win32_ComputerSystem", "Manufacturer")
                Return resultB + Me.identifier("Win32_ComputerSystem", "Model")
            End Function


            ''' <summary>
            ''' Driver version followed by adapter name, each from the first video controller that
            ''' reports it.
            ''' </summary>
            Private Function videoId() As String
                Return Me.identifier("Win32_VideoController", "DriverVersion") _
                & Me.identifier("Win32_VideoController", "Name")
            End Function


            ''' <summary>
            ''' MAC address of the first network adapter configuration whose IPEnabled reads True.
            ''' </summary>
            Private Function macId() As String
                Return Me.identifier("Win32_NetworkAdapterConfiguration", "MACAddress", "IPEnabled")
            End Function

        End Class
#End Region
    End Class

#Region "Old Licence Utility functions"
    Partial Public Class clsLicence

        ''' <summary>
        ''' Property bag for the older licence layout: dates are held as strings and no field has an
        ''' initialiser, so string members start as Nothing rather than "" and numbers at 0. The
        ''' accessors read and write fields without validation.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData
        Private m_ValidLicence As Boolean
        Private m_HardwareID As String
        Private m_EstablishmentName As String
        Private m_ActivationCode As String
        Private m_MaxConsoles As Integer
        Private m_MaxWorkstations As Integer
        Private m_InstalledDate As String
        Private m_LastWebcheck As String
        Private m_LicenceDaysRemaining As Int32
        Private m_LicencePauseReason As LicencePauseType
        Private m_PurchasedModules As clsPurchasedModules
        Private m_LeaseTime As Int32
        Private m_SupportDueDate As String
        Private m_LicenceType As LicenceType
        Private m_SupportPassword As String
        Private m_LatestServerVersionAllowed As Int32
        Private m_LatestClientVersionAllowed As Int32
        Private m_LatestClientCRC As String
        Private m_LatestServerCRC As String
        Private m_LatestClientZipCRC As String
        Private m_LatestClientMACZipCRC As String

        Private m_LicenceMD5Hash As String
        Private m_IamServer As Boolean
        ''' <summary>
        ''' An Integer rather than a Boolean; the accessors pass any value through unchanged.
        ''' </summary>
        Private m_IsCorporate As Integer

        ''' <summary>
        ''' Corporate counterparts of the CRC strings, stored and returned without checks.
        ''' </summary>
        Private m_LatestServerCRC_Corporate As String
        Private m_LatestClientZipCRC_Corporate As String
        Private m_LatestClientMACZipCRC_Corporate As String

        Public Property LatestServerCRC_Corporate As String
            Get
                LatestServerCRC_Corporate = m_LatestServerCRC_Corporate
            End Get

            Set(ByVal Value As String)
                m_LatestServerCRC_Corporate = Value
            End Set
        End Property

        Public Property LatestClientZipCRC_Corporate As String
            Get
                LatestClientZipCRC_Corporate = m_LatestClientZipCRC_Corporate
            End Get

            Set(ByVal Value As String)
                m_LatestClientZipCRC_Corporate = Value
            End Set
        End Property

        Public Property LatestClientMACZipCRC_Corporate As String
            Get
                LatestClientMACZipCRC_Corporate = m_LatestClientMACZipCRC_Corporate
            End Get

            Set(ByVal Value As String)
                m_LatestClientMACZipCRC_Corporate = Value
            End Set
        End Property

        Public Property IsCorporate() As Integer
            Get
                IsCorporate = m_IsCorporate
            End Get

            Set(ByVal Value As Integer)
                m_IsCorporate = Value

            End Set
        End Property

        Public Property IamServer As Boolean
            Get
                IamServer = m_IamServer
            End Get

            Set(ByVal Value As Boolean)
                m_IamServer = Value
            End Set
        End Property

        Public ReadOnly Property LicenceMD5Hash As String
            Get
                LicenceMD5Hash = m_LicenceMD5Hash
            End Get
        End Property

        Public Property PausedReason() As LicencePauseType
            Get
                PausedReason = m_LicencePauseReason
            End Get

            Set(ByVal Value As LicencePauseType)
                m_LicencePauseReason = Value

            End Set
        End Property

        Public ReadOnly Property ReferenceToApplicationData As clsApplicationData
            Get
                ReferenceToApplicationData = m_ReferenceToApplicationData
            End Get
        End Property
        ''' <summary>
        ''' Stores the reference for the ReferenceToApplicationData property; the parameter is only
        ''' read.
        ''' </summary>
        Public Sub SetReferenceToApplicationData(ByRef p_Ref As clsApplicationData)
            m_ReferenceToApplicationData = p_Ref
        End Sub
        Public Property LeaseTime() As Int32
            Get
                LeaseTime = m_LeaseTime
            End Get

            Set(ByVal Value As Int32)
                m_LeaseTime = Value

            End Set
        End Property

        Public Property SupportPassword() As String
            Get
                SupportPassword = m_SupportPassword
            End Get

            Set(ByVal Value As String)
                m_SupportPassword = Value

            End Set
        End Property

        ''' <summary>
        ''' Held as free-form text, unlike the DateTime used by clsLicence2, so assigning it
        ''' performs no date parsing or validation.
        ''' </summary>
        Public Property SupportDueDate() As String
            Get
                SupportDueDate = m_SupportDueDate
            End Get

            Set(ByVal Value As String)
                m_SupportDueDate = Value

            End Set
        End Property

        Public Property LicenceType() As LicenceType
            Get
                LicenceType = m_LicenceType
            End Get

            Set(ByVal Value As LicenceType)
                m_LicenceType = Value

            End Set
        End Property

        Public Property PurchasedModules() As clsPurchasedModules
            Get
                PurchasedModules = m_PurchasedModules
            End Get

            Set(ByVal Value As clsPurchasedModules)
                m_PurchasedModules = Value
            End Set

        End Property


        Public Property HardwareID() As String
            Get
                Return m_HardwareID
            End Get

            Set(ByVal Value As String)
                m_HardwareID = Value

            End Set
        End Property

        Public Property EstablishmentName() As String
            Get
                EstablishmentName = m_EstablishmentName
            End Get

            Set(ByVal Value As String)
                m_EstablishmentName = Value

            End Set
        End Property

        Public Property ActivationCode() As String
            Get
                ActivationCode = m_ActivationCode
            End Get

            Set(ByVal Value As String)
                m_ActivationCode = Value

            End Set
        End Property

    End Class

#End Region

#End Region
End Class
