' Holds shared application state: theme and debugging switches kept in one registry key, fixed
' data-file paths under the application folder, lookup tables of MIME types, and the settings,
' groups, policies, licence and other objects that callers reach through its properties. The
' constructor builds those objects and passes this instance to several of them, so they can reach
' each other through it. Theme and debugging values go to and from the registry as strings, and
' the Load methods fall back to fixed values when reading fails. File paths are built once, when
' the instance is created. Option Compare Text makes the string comparisons in this file ignore
' case, including the Select Case lookups.
Option Compare Text

Partial Public Class clsApplicationData

    Dim m_LockObject As New Object

    Private m_ApplicationDataDLLverion As Integer = GetApplicationVersion(True)

    ''' <summary>
    ''' Starts empty and holds whatever a caller stores through FingerPrintCached, only in memory
    ''' for the life of this instance.
    ''' </summary>
    Private m_FingerPrint As String = ""
    ''' <summary>
    ''' Kept as the theme if LoadTheme is never called, or if LoadTheme finds a non-numeric registry
    ''' value.
    ''' </summary>
    Private m_Theme As ThemeColour = ThemeColour.Blue
    ''' <summary>
    ''' Starts True and is overwritten by the constructor only after CreateDataFolders has run, so
    ''' it still reads True during that call.
    ''' </summary>
    Private m_SaveChangesToFile As Boolean = True

    Private m_ApplicationVersion As Integer = GetApplicationVersion(False)

#Region "Readonly const"
    ''' <summary>
    ''' Const values are copied into calling code at compile time, so code in other assemblies shows
    ''' changed text only after it is rebuilt.
    ''' </summary>
    Public Const welcomeStr1 As String = "Welcome to the Confide Reporting Service."
    Public Const welcomeStr2 As String = "This is where you can tell us about an issue or concern you have about yourself, a friend or someone else."
    Public Const welcomeStr3Anon As String = "You don't have to tell us your contact details if you don't want to, if however you are telling us something that you would like us to help you with then we are more able to help if we know how to get in touch with you."
    Public Const welcomeStr4 As String = "You can select who you would like the report to go to."
    Public Const screenLockedNameStr As String = "Screens Locked"


    ''' <summary>
    ''' Matching uses Option Compare Text, so "bullying" and "BULLYING" both return True, while
    ''' "Bullying " with a trailing space returns False because spaces still count.
    ''' </summary>
    Public Function IsCategoriesDefaultText(name As String) As Boolean
        Select Case name
            Case "Bullying", "Child Protection", "Drugs", "Health", "Weapons", "Self-Harm", "Other"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Uses the same case-insensitive match as IsCategoriesDefaultText. "Other" is a default in
    ''' this list and in the category list, so the answer depends on which check the caller picks.
    ''' </summary>
    Public Function IsSubCatDefaultText(name As String) As Boolean
        Select Case name
            Case "Homophobic", "Appearance", "Cyberbullying", "Other"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns True only for the seven status names listed, compared without regard to case.
    ''' </summary>
    Public Function IsStatusDefaultText(name As String) As Boolean
        Select Case name
            Case "Unclassified", "Requires Attention", "Under Investigation", "Escalated", "Resolved", "Resolved as False Positive", "No action Required"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns True only for the four severity names listed, compared without regard to case.
    ''' </summary>
    Public Function IsSeverityDefaultText(name As String) As Boolean
        Select Case name
            Case "Urgent", "High", "Medium", "Low"
                Return True
        End Select
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Reads the Debugging registry value as up to three comma-separated integers, in this order:
    ''' disable resyncs, enable debugging menu, allow licence resyncs when resyncs are disabled.
    ''' SaveDebuggingSettings writes the same order, so both methods must change together.
    ''' </summary>
    Public Sub LoadDebuggingSettings()
        Try
            ' GetValue returns Nothing when the key itself is missing, and the "" default when
            ' only the value is missing. Both cases leave all three switches at their current
            ' values.
            Dim value As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Taltetra Solutions Ltd\TaltetraV3", "Debugging", "")
            If value IsNot Nothing Then
                If value.ToString = "" Then
                    Exit Sub
                End If
                Dim valueStr As String = value.ToString
                ' Each position is applied only if it is present. "1" sets only the first switch
                ' and leaves the other two as they were, while "1,0,1" sets all three in turn.
                Dim tmpAr() As String = valueStr.Split(","c)
                ' The CInt result is stored in an AnswerType field whether or not it matches a
                ' defined member of that enum.
                If tmpAr.Length > 0 Then m_Debugging_DisableResyncs = CInt(tmpAr(0))
                If tmpAr.Length > 1 Then m_Debugging_EnableDebuggingMenu = CInt(tmpAr(1))
                If tmpAr.Length > 2 Then m_Debugging_AllowLicenceResyncsWhenResyncsDisabled = CInt(tmpAr(2))
            End If
        Catch ex As Exception
            ' A non-numeric part makes CInt throw, and all three switches are then reset to No.
            ' This includes switches already set from earlier parts, so "1,x" ends with every
            ' switch at No.
            m_Debugging_DisableResyncs = AnswerType.No
            m_Debugging_AllowLicenceResyncsWhenResyncsDisabled = AnswerType.No
            m_Debugging_EnableDebuggingMenu = AnswerType.No
        End Try
    End Sub

    Public Sub LoadTheme()
        Try
            ' The "2" default is returned only when the key exists but has no Theme value. A
            ' missing key gives Nothing instead.
            Dim value As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Taltetra Solutions Ltd\TaltetraV3", "Theme", "2")
            If value IsNot Nothing Then
                ' A non-numeric value skips this assignment and leaves the If, so m_Theme keeps
                ' its current value instead of being reset to Blue.
                If IsNumeric(value.ToString) Then
                    ' CInt accepts any integer, so a number that matches no ThemeColour member is
                    ' still stored.
                    m_Theme = CInt(value)
                    Exit Sub
                End If
            Else
                ' Reached only when the whole key is absent.
                m_Theme = ThemeColour.Blue
            End If
        Catch ex As Exception
            m_Theme = ThemeColour.Blue
        End Try
    End Sub

    Public Sub SaveTheme()
        ' On Error Resume Next discards any write failure, such as missing rights to
        ' HKEY_LOCAL_MACHINE, so the caller gets no sign that the theme was not saved.
        On Error Resume Next
        ' Stored as a decimal string, which LoadTheme's IsNumeric check accepts on the next read.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Taltetra Solutions Ltd\TaltetraV3", "Theme", CInt(m_Theme).ToString, Microsoft.Win32.RegistryValueKind.String)
    End Sub

    Public Sub SaveDebuggingSettings()
        On Error Resume Next
        ' Joined in the same index order that LoadDebuggingSettings reads, giving a string such as
        ' "1,0,1".
        Dim valueStr As String = CInt(m_Debugging_DisableResyncs).ToString & "," & CInt(m_Debugging_EnableDebuggingMenu).ToString & "," & CInt(m_Debugging_AllowLicenceResyncsWhenResyncsDisabled).ToString
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Taltetra Solutions Ltd\TaltetraV3", "Debugging", valueStr, Microsoft.Win32.RegistryValueKind.String)
    End Sub

    ''' <summary>
    ''' Builds a new Hashtable on every read, so a caller can change its copy without affecting
    ''' later reads. Each key is one or more semicolon-separated MIME types, MIME prefixes such as
    ''' "audio/", or extensions such as ".SWF", and each value is a display label. Hashtable
    ''' enumeration does not follow insertion order, so any list shown from it needs its own
    ''' sorting.
    ''' </summary>
    Public ReadOnly Property MimeTypesCommon As Hashtable
        Get
            ' Hashtable.Add throws on a duplicate key. The catch then returns an empty table
            ' instead of a partly filled one.
            Try
                Dim returnValue As New Hashtable
                returnValue.Add("audio/", "Audio Files")
                returnValue.Add("application/octet-stream", "File Downloads")
                returnValue.Add("application/x-shockwave-flash;video/x-flv;video/mp4;video/x-m4v;video/3gpp;audio/mp4;.SWF", "Flash/Animation")
                returnValue.Add("application/zip", "ZIP Files")
                returnValue.Add("image/", "Images - All")
                returnValue.Add("image/jpeg", "Images - JPEG")
                returnValue.Add("image/gif", "Images - GIF")
                returnValue.Add("application/pdf", "PDF Documents")
                returnValue.Add("video/;.SWF", "Video and Flash - All")
                returnValue.Add("video/mpeg", "Video - MPEG")
                returnValue.Add("video/quicktime", "Video - QuickTime")
                returnValue.Add("video/x-ms-asf;video/x-msvideo", "Video - Microsoft")
                Return returnValue
            Catch ex As Exception
                Return New Hashtable
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Maps each MIME type to a comma-separated list of extensions without leading dots. "audio/"
    ''' is the one prefix key here, and its value is a label rather than extensions. Unlike
    ''' MimeTypesCommon there is no Try, so adding a duplicate key here throws to the caller.
    ''' </summary>
    Public ReadOnly Property MimeTypesAll As Hashtable
        Get
            Dim returnValue As New Hashtable
            returnValue.Add("audio/", "AudioFiles")
            returnValue.Add("application/envoy", "evy")
            returnValue.Add("application/fractals", "fif")
            returnValue.Add("application/futuresplash", "spl")
            returnValue.Add("application/hta", "hta")
            returnValue.Add("application/internet-property-stream", "acx")
            returnValue.Add("application/mac-binhex40", "hqx")
            returnValue.Add("application/msword", "doc,dot")
            returnValue.Add("application/octet-stream", "bin,class,dms,exe,lha,lzh")
            returnValue.Add("application/oda", "oda")
            returnValue.Add("application/olescript", "axs")
            returnValue.Add("application/pdf", "pdf")
            returnValue.Add("application/pics-rules", "prf")
            returnValue.Add("application/pkcs10", "p10")
            returnValue.Add("application/pkix-crl", "crl")
            returnValue.Add("application/postscript", "ai,eps,ps")
            returnValue.Add("application/rtf", "rtf")
            returnValue.Add("application/set-payment-initiation", "setpay")
            returnValue.Add("application/set-registration-initiation", "setreg")
            returnValue.Add("application/vnd.ms-excel", "xla,xlc,xlm,xls,xlt,xlw")
            returnValue.Add("application/vnd.ms-outlook", "msg")
            returnValue.Add("application/vnd.ms-pkicertstore", "sst")
            returnValue.Add("application/vnd.ms-pkiseccat", "cat")
            returnValue.Add("application/vnd.ms-pkistl", "stl")
            returnValue.Add("application/vnd.ms-powerpoint", "pot,pps,ppt")
            returnValue.Add("application/vnd.ms-project", "mpp")
            returnValue.Add("application/vnd.ms-works", "wcm,wdb,wks,wdb")
            returnValue.Add("application/winhlp", "hlp")
            returnValue.Add("application/x-bcpio", "bcpio")
            returnValue.Add("application/x-cdf", "cdf")
            returnValue.Add("application/x-compress", "z")
            returnValue.Add("application/x-compressed", "tgz")
            returnValue.Add("application/x-cpio", "cpio")
            returnValue.Add("application/x-csh", "csh")
            returnValue.Add("application/x-director", "dcr,dir,dxr")
            returnValue.Add("application/x-dvi", "dvi")
            returnValue.Add("application/x-gtar", "gtar")
            returnValue.Add("application/x-gzip", "gz")
            returnValue.Add("application/x-hdf", "hdf")
            returnValue.Add("application/x-internet-signup", "ins,isp")
            returnValue.Add("application/x-iphone", "iii")
            returnValue.Add("application/x-javascript", "js")
            returnValue.Add("application/x-latex", "latex")
            returnValue.Add("application/x-msaccess", "mdb")
            returnValue.Add("application/x-mscardfile", "crd")
            returnValue.Add("application/x-msclip", "clp")
            returnValue.Add("application/x-msdownload", "dll")
            returnValue.Add("application/x-msmediaview", "m13,m14,mvb")
            returnValue.Add("application/x-msmetafile", "wmf")
            returnValue.Add("application/x-msmoney", "mny")
            returnValue.Add("application/x-mspublisher", "pub")
            returnValue.Add("application/x-msschedule", "scd")
            returnValue.Add("application/x-msterminal", "trm")
            returnValue.Add("application/x-mswrite", "wri")
            returnValue.Add("application/x-netcdf", "cdf,nc")
            returnValue.Add("application/x-perfmon", "pma,pmc,pml,pmr,pmw")
            returnValue.Add("application/x-pkcs12", "p12,pfx")
            returnValue.Add("application/x-pkcs7-certificates", "p7b,spc")
            returnValue.Add("application/x-pkcs7-certreqresp", "p7r")
            returnValue.Add("application/x-pkcs7-mime", "p7c,p7m")
            returnValue.Add("application/x-pkcs7-signature", "p7s")
            returnValue.Add("application/x-sh", "sh")
            returnValue.Add("application/x-shar", "shar")
            returnValue.Add("application/x-shockwave-flash", "swf")
            returnValue.Add("application/x-stuffit", "sit")
            returnValue.Add("application/x-sv4cpio", "sv4cpio")
            returnValue.Add("application/x-sv4crc", "sv4crc")
            returnValue.Add("application/x-tar", "tar")
            returnValue.Add("application/x-tcl", "tcl")
            returnValue.Add("application/x-tex", "tex")
            returnValue.Add("application/x-texinfo", "texi,texinfo")
            returnValue.Add("application/x-troff", "roff,t,tr")
            returnValue.Add("application/x-troff-man", "man")
            returnValue.Add("application/x-troff-me", "me")
            returnValue.Add("application/x-troff-ms", "ms")
            returnValue.Add("application/x-ustar", "ustar")
            returnValue.Add("application/x-wais-source", "src")
            returnValue.Add("application/x-x509-ca-cert", "cer,crt,der")
            returnValue.Add("application/ynd.ms-pkipko", "pko")
            returnValue.Add("application/zip", "zip")
            returnValue.Add("audio/basic", "au,snd")
            returnValue.Add("audio/mid", "mid,rmi")
            returnValue.Add("audio/mpeg", "mp3")
            returnValue.Add("audio/x-aiff", "aif,aifc,aiff")
            returnValue.Add("audio/x-mpegurl", "m3u")
            returnValue.Add("audio/x-pn-realaudio", "ra,ram")
            returnValue.Add("audio/x-wav", "wav")
            returnValue.Add("image/bmp", "bmp")
            returnValue.Add("image/cis-cod", "cod")
            returnValue.Add("image/gif", "gif")
            returnValue.Add("image/ief", "ief")
            returnValue.Add("image/jpeg", "jpe,jpeg,jpg")
            returnValue.Add("image/pipeg", "jfif")
            returnValue.Add("image/svg+xml", "svg")
            returnValue.Add("image/tiff", "tif,tiff")
            returnValue.Add("image/x-cmu-raster", "ras")
            returnValue.Add("image/x-cmx", "cmx")
            returnValue.Add("image/x-icon", "ico")
            returnValue.Add("image/x-portable-anymap", "pnm")
            returnValue.Add("image/x-portable-bitmap", "pbm")
            returnValue.Add("image/x-portable-graymap", "pgm")
            returnValue.Add("image/x-portable-pixmap", "ppm")
            returnValue.Add("image/x-rgb", "rgb")
            returnValue.Add("image/x-xbitmap", "xbm")
            returnValue.Add("image/x-xpixmap", "xpm")
            returnValue.Add("image/x-xwindowdump", "xwd")
            returnValue.Add("message/rfc822", "mht,mhtml,nws")
            returnValue.Add("text/css", "css")
            returnValue.Add("text/h323", "323")
            returnValue.Add("text/html", "htm,html,stm")
            returnValue.Add("text/iuls", "uls")
            returnValue.Add("text/plain", "bas,c,h,txt")
            returnValue.Add("text/richtext", "rtx")
            returnValue.Add("text/scriptlet", "sct")
            returnValue.Add("text/tab-separated-values", "tsv")
            returnValue.Add("text/webviewhtml", "htt")
            returnValue.Add("text/x-component", "htc")
            returnValue.Add("text/x-setext", "etx")
            returnValue.Add("text/x-vcard", "vcf")
            returnValue.Add("video/mpeg", "mp2,mpa,mpe,mpeg,mpg,mpv2")
            returnValue.Add("video/quicktime", "mov,qt")
            returnValue.Add("video/x-la-asf", "lsf,lsx")
            returnValue.Add("video/x-ms-asf", "asf,asr,asx")
            returnValue.Add("video/x-msvideo", "avi")
            returnValue.Add("video/x-sgi-movie", "movie")
            returnValue.Add("x-world/x-vrml", "flr,vrml,wrl,wrz,xaf,xof")
            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' Keys here are extensions with a leading dot, unlike the dotless extension lists held as
    ''' values in MimeTypesAll.
    ''' </summary>
    Public ReadOnly Property MimeTypesFileExtensions As Hashtable
        Get
            Dim returnValue As New Hashtable
            returnValue.Add(".exe", "Executables")
            returnValue.Add(".mp3", "MP3")
            returnValue.Add(".zip", "ZIP")
            Return returnValue
        End Get
    End Property


    Public ReadOnly Property WakeOnLanTimes As clsWakeOnLanTimes
        Get
            ' Returns the object created at the end of the constructor. It stays Nothing if an
            ' earlier error under On Error Resume Next skipped that assignment.
            Return m_WakeOnLanTimes
        End Get
    End Property


    Public ReadOnly Property ApplicationDataDLLverion As Integer
        Get
            Return m_ApplicationDataDLLverion
        End Get
    End Property
    Public Property FingerPrintCached As String
        Get
            Return m_FingerPrint
        End Get
        Set(value As String)
            m_FingerPrint = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes only the in-memory value. SaveTheme must be called to write it to the
    ''' registry.
    ''' </summary>
    Public Property Theme As ThemeColour
        Get
            Return m_Theme
        End Get
        Set(value As ThemeColour)
            m_Theme = value
        End Set
    End Property

    ''' <summary>
    ''' Changes made through these three debugging properties stay in memory until
    ''' SaveDebuggingSettings writes them.
    ''' </summary>
    Public Property Debugging_DisableResyncs As AnswerType
        Get
            Return m_Debugging_DisableResyncs
        End Get
        Set(value As AnswerType)
            m_Debugging_DisableResyncs = value
        End Set
    End Property

    Public Property Debugging_EnableDebuggingMenu As AnswerType
        Get
            Return m_Debugging_EnableDebuggingMenu
        End Get
        Set(value As AnswerType)
            m_Debugging_EnableDebuggingMenu = value
        End Set
    End Property
    Public Property Debugging_AllowLicenceResyncsWhenResyncsDisabled As AnswerType
        Get
            Return m_Debugging_AllowLicenceResyncsWhenResyncsDisabled
        End Get
        Set(value As AnswerType)
            m_Debugging_AllowLicenceResyncsWhenResyncsDisabled = value
        End Set
    End Property
    Public Property GroupsList As String()
        Get
            ' Returns the stored array itself, so a caller that changes its elements changes the
            ' stored list. It starts as an empty array, but the setter also accepts Nothing.
            Return m_GroupsList
        End Get
        Set(value As String())
            m_GroupsList = value
        End Set
    End Property
    Public Property PolicyList As String()
        Get
            ' Shares the same array-reference behaviour as GroupsList.
            Return m_PolicyList
        End Get
        Set(value As String())
            m_PolicyList = value
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so this path is set before the data-file fields
    ''' below are built from it.
    ''' </summary>
    Private m_ApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Private m_ApplicationName As String = Windows.Forms.Application.ProductName

    Private m_EncryptApplicationData As Boolean = True 'used to encrypt the data file that is stored on the disk
    Private m_CompressApplicationData As Boolean = False 'used to compress the data file that is stored on the disk

    Private m_EncryptLicence As Boolean = True

    ''' <summary>
    ''' Each path is built once, at construction. Setting ApplicationPath later does not change
    ''' these names. The concatenation relies on the base path ending in a backslash: "C:\App\"
    ''' gives "C:\App\Data\SettingsV2.xml".
    ''' </summary>
    Private m_TaltetraSettingsFileName As String = m_ApplicationPath & "Data\SettingsV2.xml"
    Private m_TaltetraSettingsOldFileName As String = m_ApplicationPath & "Data\Settings.xml"
    Private m_TaltetraGroupsFileName As String = m_ApplicationPath & "Data\Groups.xml"
    Private m_TaltetraPoliciesFileName As String = m_ApplicationPath & "Data\Policies.xml"
    Private m_TaltetraLicenceFileName As String = m_ApplicationPath & "Data\Licence.xml"

    Private m_TaltetraSettings As clsTaltetraSettings

    Private m_DebugLog As clsDebugLog


    ''' <summary>
    ''' Created by its initializer before the constructor body runs, so it exists whether or not
    ''' pSaveChangesToFile is True.
    ''' </summary>
    Private m_TaltetraServerService As New clsServiceControl("TaltetraServerSVC")

    Private m_InternetExplorer As clsDownloadThroughHTTP

    Private m_Groups As clsGroups
    Private m_Policies As clsPolicies


    Private m_AppliedPolicies As clsAppliedPolicies
    Private m_Licence As clsLicence2
    Private m_WakeOnLanTimes As clsWakeOnLanTimes

    ''' <summary>
    ''' Empty arrays mean GroupsList and PolicyList return zero-length arrays, not Nothing, before
    ''' anything is assigned.
    ''' </summary>
    Private m_GroupsList() As String = {}
    Private m_PolicyList() As String = {}

    ''' <summary>
    ''' These defaults apply until LoadDebuggingSettings finds usable values in the registry.
    ''' </summary>
    Private m_Debugging_DisableResyncs As AnswerType = AnswerType.No
    Private m_Debugging_EnableDebuggingMenu As AnswerType = AnswerType.No
    Private m_Debugging_AllowLicenceResyncsWhenResyncsDisabled As AnswerType = AnswerType.No

    Public ReadOnly Property AppliedPolicies As clsAppliedPolicies
        Get
            Return m_AppliedPolicies
        End Get
    End Property

    Public ReadOnly Property TaltetraServerService As clsServiceControl
        Get
            Return m_TaltetraServerService
        End Get
    End Property

    Public ReadOnly Property InternetExplorer As clsDownloadThroughHTTP
        Get
            Return m_InternetExplorer
        End Get
    End Property

    Public Property TaltetraSettings As clsTaltetraSettings
        Get
            Return m_TaltetraSettings
        End Get
        Set(value As clsTaltetraSettings)
            m_TaltetraSettings = value
        End Set
    End Property

    Public Property Groups As clsGroups
        Get
            Return m_Groups
        End Get
        Set(value As clsGroups)
            m_Groups = value
        End Set
    End Property

    Public Property Policies As clsPolicies
        Get
            Return m_Policies
        End Get
        Set(value As clsPolicies)
            m_Policies = value
        End Set
    End Property
    Public Property Licence As clsLicence2
        Get
            Return m_Licence
        End Get
        Set(value As clsLicence2)
            m_Licence = value
        End Set
    End Property
    Public ReadOnly Property TaltetraGroupsFilename As String
        Get
            Return m_TaltetraGroupsFileName
        End Get
    End Property
    Public ReadOnly Property TaltetraSettingsFilename As String
        Get
            Return m_TaltetraSettingsFileName
        End Get
    End Property

    Public ReadOnly Property TaltetraSettingsOldFilename As String
        Get
            Return m_TaltetraSettingsOldFileName
        End Get
    End Property

    Public ReadOnly Property TaltetraPoliciesFilename As String
        Get
            Return m_TaltetraPoliciesFileName
        End Get
    End Property


    Public ReadOnly Property TaltetraLicenceFilename As String
        Get
            Return m_TaltetraLicenceFileName
        End Get
    End Property

    Public ReadOnly Property DebugLog As clsDebugLog
        Get
            Return m_DebugLog
        End Get
    End Property

    ''' <summary>
    ''' Reports the constructor's pSaveChangesToFile argument. AllowedToSaveChange returns the same
    ''' field.
    ''' </summary>
    Public ReadOnly Property SaveChangesToFile As Boolean
        Get
            Return m_SaveChangesToFile
        End Get
    End Property

    Public ReadOnly Property EncryptApplicationData As Boolean
        Get
            Return m_EncryptApplicationData
        End Get
    End Property
    Public ReadOnly Property EncryptLicence As Boolean
        Get
            Return m_EncryptLicence
        End Get
    End Property
    Public ReadOnly Property CompressApplicationData As Boolean
        Get
            Return m_CompressApplicationData
        End Get
    End Property


    Public ReadOnly Property ApplicationName As String
        Get
            Return m_ApplicationName
        End Get
    End Property

    ''' <summary>
    ''' Returns the same field as SaveChangesToFile, so the two properties can never disagree.
    ''' </summary>
    Public ReadOnly Property AllowedToSaveChange As Boolean
        Get
            Return m_SaveChangesToFile
        End Get
    End Property

    ''' <summary>
    ''' The InstallPath must begin with a root drive and end
    ''' with a backslash "C:\folder\"
    ''' </summary>
    Public Property ApplicationPath As String
        Get
            Return m_ApplicationPath
        End Get
        Set(value As String)
            ' Only this field changes. The data-file paths were already built from the earlier
            ' value, and this setter does not check the drive-and-backslash form required above.
            m_ApplicationPath = value
        End Set
    End Property

    Public Property ApplicationVersion As Integer
        Get
            Return m_ApplicationVersion
        End Get
        Set(value As Integer)
            ' Changing this also changes what ApplicationVersionForDisplay returns.
            m_ApplicationVersion = value
        End Set
    End Property

    Public ReadOnly Property ApplicationVersionForDisplay As String
        Get
            Try
                Dim returnValue As String
                returnValue = CStr(m_ApplicationVersion)
                ' Reads the decimal digits as one digit, one digit, then two digits. 3012 gives
                ' "3.0.12", and 30125 also gives "3.0.12" because digits after the fourth are
                ' dropped. A value with fewer than four digits makes Substring throw, and the
                ' catch returns the fixed "3.0.00".
                returnValue = returnValue.Substring(0, 1) & "." & returnValue.Substring(1, 1) & "." & returnValue.Substring(2, 2)
                Return returnValue
            Catch ex As Exception
                Return "3.0.00"
            End Try
        End Get
    End Property

    Public Sub New(pSaveChangesToFile As Boolean)
        ' With On Error Resume Next, any step that throws is skipped and construction carries on,
        ' so a property backed by a skipped step can be Nothing afterwards.
        On Error Resume Next
        ' CreateDataFolders runs only when the instance will save to disk, and it runs before the
        ' save flag is stored.
        If pSaveChangesToFile Then
            CreateDataFolders()
        End If

        m_SaveChangesToFile = pSaveChangesToFile

        ' The debug log is created first and is given this instance, so objects built after it
        ' find DebugLog already set while they are constructed.
        m_DebugLog = New clsDebugLog(Me)
        m_TaltetraSettings = New clsTaltetraSettings
        m_Groups = New clsGroups
        m_Policies = New clsPolicies
        ' This object, the applied-policies object and the object built last are given this
        ' instance in their constructors, so the fields already assigned above are in place when
        ' they run.
        m_InternetExplorer = New clsDownloadThroughHTTP(Me)
        m_AppliedPolicies = New clsAppliedPolicies(Me)
        m_Licence = New clsLicence2()
        ' Settings and licence are built without arguments and only receive this instance
        ' afterwards, so their own constructors run without it.
        m_TaltetraSettings.SetReferenceToApplicationData(Me)
        m_Licence.SetReferenceToApplicationData(Me)
        m_WakeOnLanTimes = New clsWakeOnLanTimes(Me)
    End Sub
End Class
