' Defines the room booking settings inside the Taltetra settings. It holds the booking options as
' properties, four built-in permission profiles (user, tutor, admin and banned) plus a list of
' custom profiles, and the UserSettings class for one profile's limits and name lists.
' GetUserLevel maps a username to a profile by checking the banned, tutor and admin
' authorised-user lists in that order. The private Default functions build preset profiles through
' the full UserSettings constructor. The UserSettings Add methods skip values that are already
' present.
Option Compare Text

Imports Microsoft.Win32

Partial Public Class clsApplicationData

#Region "TaltetraSettings"

    Partial Public Class clsTaltetraSettings

        Partial Public Class clsRoomBookingSettings

            ''' <summary>
            ''' No explicit values, so Banned is 0, User 1, Tutor 2, Admin 3 and Custom 4; an unset
            ''' UserTypes field therefore reads as Banned.
            ''' </summary>
            Public Enum UserTypes
                Banned
                User
                Tutor
                Admin
                Custom
            End Enum

            ''' <summary>
            ''' The first match wins: banned, then tutor, then admin, otherwise User. A name in both
            ''' the tutor and admin lists is reported as Tutor, and Custom is never returned. With
            ''' "ALICE" in the admin list, GetUserLevel("alice") returns User.
            ''' </summary>
            Public Function GetUserLevel(ByVal username As String) As UserTypes
                ' The banned check ignores case. List.Contains uses the default string equality,
                ' which is ordinal and case-sensitive. Option Compare Text does not apply to it.
                If m_BannedSettings.AuthorisedUsers.Exists(Function(u) String.Equals(u, username, StringComparison.OrdinalIgnoreCase)) Then
                    Return UserTypes.Banned
                Else
                    If m_TutorSettings.AuthorisedUsers.Contains(username) Then
                        Return UserTypes.Tutor
                    Else
                        If m_AdminSettings.AuthorisedUsers.Contains(username) Then
                            Return UserTypes.Admin
                        Else
                            Return UserTypes.User
                        End If
                    End If
                End If
            End Function

            ''' <summary>
            ''' Ordinary-user preset. It matches the defaults of the Boolean UserSettings
            ''' constructor except for session timeout (10 here, 5 there) and GroupExclusions, which
            ''' that constructor sets to an empty list.
            ''' </summary>
            Private Function DefaultUserSettings() As UserSettings
                Dim l_allowedBookingTypes As New List(Of AllowedBookingTypes)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Single_PC)

                ' Positional arguments are: user type, 1 concurrent PC booking, earliest offset
                ' 900000, no repeat booking, max period 3600000, min period 300000, Single_PC only,
                ' reservation timeout 600000, advance period 1, password protection allowed,
                ' session timeout 10. No group exclusion list is passed, so GroupExclusions is
                ' Nothing.
                Return New UserSettings(UserTypes.User, 1, 900000, False, 3600000, 300000, l_allowedBookingTypes, 600000, 1, True, 10)
            End Function

            ''' <summary>
            ''' Tutor preset. Compared with the user preset, it passes -1 for concurrent PC bookings
            ''' and for the maximum period, allows repeat booking, adds Room and raises the advance
            ''' period to 12. Earliest offset, minimum period, reservation timeout and session
            ''' timeout are unchanged.
            ''' </summary>
            Private Function DefaultTutorSettings() As UserSettings
                Dim l_allowedBookingTypes As New List(Of AllowedBookingTypes)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Single_PC)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Room)
                Return New UserSettings(UserTypes.Tutor, -1, 900000, True, -1, 300000, l_allowedBookingTypes, 600000, 12, True, 10)
            End Function

            ''' <summary>
            ''' Admin preset: like the tutor preset, but with all five booking types and -1 for the
            ''' advance period as well.
            ''' </summary>
            Private Function DefaultAdminSettings() As UserSettings
                Dim l_allowedBookingTypes As New List(Of AllowedBookingTypes)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Single_PC)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Room)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Drop_In)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Drop_In_Room)
                l_allowedBookingTypes.Add(AllowedBookingTypes.Unavailable)

                Return New UserSettings(UserTypes.Admin, -1, 900000, True, -1, 300000, l_allowedBookingTypes, 600000, -1, True, 10)
            End Function

            ''' <summary>
            ''' Banned preset: an empty booking-type list and 0 for every numeric limit except
            ''' session timeout, which stays 10. Repeat booking and password protection are both
            ''' off.
            ''' </summary>
            Private Function DefaultBannedSettings() As UserSettings
                Dim l_allowedBookingTypes As New List(Of AllowedBookingTypes)

                Return New UserSettings(UserTypes.Banned, 0, 0, False, 0, 0, l_allowedBookingTypes, 0, 0, False, 10)
            End Function

            ''' <summary>
            ''' The four profile properties replace the whole UserSettings object. GetUserLevel
            ''' reads the same backing fields, so a new assignment applies from its next call.
            ''' </summary>
            Public Property UserSetting() As UserSettings
                Get
                    Return m_UserSettings
                End Get
                Set(ByVal value As UserSettings)
                    m_UserSettings = value
                End Set
            End Property

            Public Property TutorSetting() As UserSettings
                Get
                    Return m_TutorSettings
                End Get
                Set(ByVal value As UserSettings)
                    m_TutorSettings = value
                End Set
            End Property

            Public Property AdminSetting() As UserSettings
                Get
                    Return m_AdminSettings
                End Get
                Set(ByVal value As UserSettings)
                    m_AdminSettings = value
                End Set
            End Property

            Public Property BannedSetting() As UserSettings
                Get
                    Return m_BannedSettings
                End Get
                Set(ByVal value As UserSettings)
                    m_BannedSettings = value
                End Set
            End Property

            ''' <summary>
            ''' Custom profiles live only in this list; GetUserLevel never looks at it.
            ''' </summary>
            Public Property CustomSetting() As List(Of UserSettings)
                Get
                    Return m_CustomSettings
                End Get
                Set(ByVal value As List(Of UserSettings))
                    m_CustomSettings = value
                End Set
            End Property

            Public Property RoomBookingEnabled() As Boolean
                Get
                    Return m_roomBookingEnabled
                End Get
                Set(ByVal value As Boolean)
                    m_roomBookingEnabled = value
                End Set
            End Property

            Public Property WebsiteRefreshTime() As Integer
                Get
                    Return m_websiteRefreshTime
                End Get
                Set(ByVal value As Integer)
                    m_websiteRefreshTime = value
                End Set
            End Property

            Public Property WarnUserOfLogoffTime() As Integer
                Get
                    Return m_warnUserOfLogoffTime
                End Get
                Set(ByVal value As Integer)
                    m_warnUserOfLogoffTime = value
                End Set
            End Property

            Public Property IntervalWarning() As Integer
                Get
                    Return m_intervalWarning
                End Get
                Set(ByVal value As Integer)
                    m_intervalWarning = value
                End Set
            End Property

            Public Property OverridePassword() As String
                Get
                    Return m_overridePassword
                End Get
                Set(ByVal value As String)
                    m_overridePassword = value
                End Set
            End Property

            Public Property BookingFileLocation() As String
                Get
                    Return m_bookingFileLocation
                End Get
                Set(ByVal value As String)
                    m_bookingFileLocation = value
                End Set
            End Property

            Public Property BookingCutOffDate() As DateTime
                Get
                    Return m_maxBookingDate
                End Get
                Set(ByVal value As DateTime)
                    m_maxBookingDate = value
                End Set
            End Property

            Public Property DropInSessionLength() As Integer
                Get
                    Return m_dropInSessionLength
                End Get
                Set(ByVal value As Integer)
                    m_dropInSessionLength = value
                End Set
            End Property

            Public Property TimeBetweenConsecutiveDropIns() As Integer
                Get
                    Return m_timeBetweenDropIn
                End Get
                Set(ByVal value As Integer)
                    m_timeBetweenDropIn = value
                End Set
            End Property

            Public Property EmailEnabled() As Boolean
                Get
                    Return m_emailEnabled
                End Get
                Set(ByVal value As Boolean)
                    m_emailEnabled = value
                End Set
            End Property

            Public Property DateFormat() As String
                Get
                    Return m_shortDateFormat
                End Get
                Set(ByVal value As String)
                    m_shortDateFormat = value
                End Set
            End Property

#Region "Class Definitions"


#Region "UserSettings"

            ''' <summary>
            ''' One permission profile: numeric booking limits, permitted booking types, the names
            ''' it applies to, excluded group ids and the action on a duplicate logon. Both list
            ''' fields are held by reference, so lists passed in or read out are shared with the
            ''' caller.
            ''' </summary>
            Public Class UserSettings
                Private m_userTypes As UserTypes
                Private m_concurrentPCBooking As Integer
                Private m_earlistBookingOffset As Integer
                Private m_isAllowedToRepeatBook As Boolean
                Private m_maxBookingPeriod As Integer
                Private m_minBookingPeriod As Integer
                Private m_allowedBookingTypes As List(Of AllowedBookingTypes)
                Private m_maxReservationTimeout As Integer
                Private m_maxAdvancedBookingPeriod As Integer
                Private m_isAllowedToPasswordProtect As Boolean
                Private m_customName As String
                Private m_authorisedUsers As List(Of String)
                Private m_groupExclusions As List(Of Integer)
                Private m_timeOut As Integer
                Private m_ActionOnDupLogon As ActionTypeOnDupLogon

                ''' <summary>
                ''' Leaves every field at its type default: the lists and the name are Nothing, the
                ''' numbers 0, userType Banned (0) and the duplicate-logon action DoNothing (0). The
                ''' lists must therefore be assigned before the Add and Remove methods are used.
                ''' </summary>
                Public Sub New()

                End Sub

                ''' <summary>
                ''' Fills the standard user-level defaults with empty, non-Nothing lists; the result
                ''' is the same whichever Boolean is passed.
                ''' </summary>
                Public Sub New(ByVal xmlBreaker As Boolean)
                    m_userTypes = UserTypes.User
                    m_concurrentPCBooking = 1
                    m_earlistBookingOffset = 900000
                    m_isAllowedToRepeatBook = False
                    m_maxBookingPeriod = 3600000
                    m_minBookingPeriod = 300000
                    m_allowedBookingTypes = New List(Of AllowedBookingTypes)
                    m_allowedBookingTypes.Add(clsRoomBookingSettings.AllowedBookingTypes.Single_PC)
                    m_maxReservationTimeout = 600000
                    m_maxAdvancedBookingPeriod = 1
                    m_isAllowedToPasswordProtect = True
                    m_customName = String.Empty
                    m_authorisedUsers = New List(Of String)
                    m_groupExclusions = New List(Of Integer)
                    ' Session timeout is 5 here, while every Default preset passes 10.
                    m_timeOut = 5
                    m_ActionOnDupLogon = ActionTypeOnDupLogon.DoNothing
                End Sub


                ''' <summary>
                ''' allowedBookingTypes and groupIdsCantAccess are stored as passed, not copied, so
                ''' AddBookingType and AddGroupExclusion change the caller's list. AuthorisedUsers
                ''' always starts as a new empty list.
                ''' </summary>
                Public Sub New(ByVal userType As UserTypes,
                               ByVal concurrentPCBooking As Integer,
                               ByVal earlistBookingOffset As Integer,
                               ByVal isAllowedToRepeatBook As Boolean,
                               ByVal maxBookingPeriod As Integer,
                               ByVal minBookingPeriod As Integer,
                               ByVal allowedBookingTypes As List(Of AllowedBookingTypes),
                               ByVal maxReservationTimeout As Integer,
                               ByVal maxAdvancedBookingPeriod As Integer,
                               ByVal isAllowedToPasswordProtect As Boolean,
                               ByVal sessionTimeout As Integer,
                               Optional ByVal groupIdsCantAccess As List(Of Integer) = Nothing,
                               Optional ByVal customName As String = "",
                               Optional ByVal actionOnDuplicateLogon As ActionTypeOnDupLogon = ActionTypeOnDupLogon.DoNothing)
                    m_userTypes = userType
                    m_concurrentPCBooking = concurrentPCBooking
                    m_earlistBookingOffset = earlistBookingOffset
                    m_isAllowedToRepeatBook = isAllowedToRepeatBook
                    m_maxBookingPeriod = maxBookingPeriod
                    m_minBookingPeriod = minBookingPeriod
                    m_allowedBookingTypes = allowedBookingTypes
                    m_maxReservationTimeout = maxReservationTimeout
                    m_maxAdvancedBookingPeriod = maxAdvancedBookingPeriod
                    m_isAllowedToPasswordProtect = isAllowedToPasswordProtect
                    m_customName = customName
                    ' Stays Nothing unless a list is passed; in that case GroupExclusions must be
                    ' assigned before AddGroupExclusion or RemoveGroupExclusion is called.
                    m_groupExclusions = groupIdsCantAccess
                    m_authorisedUsers = New List(Of String)
                    m_timeOut = sessionTimeout
                    m_ActionOnDupLogon = actionOnDuplicateLogon
                End Sub

                Property userType() As UserTypes
                    Get
                        Return m_userTypes
                    End Get
                    Set(ByVal value As UserTypes)
                        m_userTypes = value
                    End Set
                End Property

                Property GroupExclusions() As List(Of Integer)
                    Get
                        Return m_groupExclusions
                    End Get
                    Set(ByVal value As List(Of Integer))
                        m_groupExclusions = value
                    End Set
                End Property

                Property concurrentPCBooking() As Integer
                    Get
                        Return m_concurrentPCBooking
                    End Get
                    Set(ByVal value As Integer)
                        m_concurrentPCBooking = value
                    End Set
                End Property

                Property earlistBookingOffset() As Integer
                    Get
                        Return m_earlistBookingOffset
                    End Get
                    Set(ByVal value As Integer)
                        m_earlistBookingOffset = value
                    End Set
                End Property

                Property isAllowedToRepeatBook() As Boolean
                    Get
                        Return m_isAllowedToRepeatBook
                    End Get
                    Set(ByVal value As Boolean)
                        m_isAllowedToRepeatBook = value
                    End Set
                End Property

                Property maxBookingPeriod() As Integer
                    Get
                        Return m_maxBookingPeriod
                    End Get
                    Set(ByVal value As Integer)
                        m_maxBookingPeriod = value
                    End Set
                End Property

                Property minBookingPeriod() As Integer
                    Get
                        Return m_minBookingPeriod
                    End Get
                    Set(ByVal value As Integer)
                        m_minBookingPeriod = value
                    End Set
                End Property

                Property allowedBookingTypes() As List(Of AllowedBookingTypes)
                    Get
                        Return m_allowedBookingTypes
                    End Get
                    Set(ByVal value As List(Of AllowedBookingTypes))
                        m_allowedBookingTypes = value
                    End Set
                End Property

                Property maxReservationTimeout() As Integer
                    Get
                        Return m_maxReservationTimeout
                    End Get
                    Set(ByVal value As Integer)
                        m_maxReservationTimeout = value
                    End Set
                End Property

                Property maxAdvancedBookingPeriod() As Integer
                    Get
                        Return m_maxAdvancedBookingPeriod
                    End Get
                    Set(ByVal value As Integer)
                        m_maxAdvancedBookingPeriod = value
                    End Set
                End Property

                Property isAllowedToPasswordProtect() As Boolean
                    Get
                        Return m_isAllowedToPasswordProtect
                    End Get
                    Set(ByVal value As Boolean)
                        m_isAllowedToPasswordProtect = value
                    End Set
                End Property

                Property customName() As String
                    Get
                        Return m_customName
                    End Get
                    Set(ByVal value As String)
                        m_customName = value
                    End Set
                End Property

                ''' <summary>
                ''' Assigning a list here bypasses the duplicate check in AddAuthorisedUser, so the
                ''' list may then hold repeats.
                ''' </summary>
                Property AuthorisedUsers() As List(Of String)
                    Get
                        Return m_authorisedUsers
                    End Get
                    Set(ByVal value As List(Of String))
                        m_authorisedUsers = value
                    End Set
                End Property

                Public Property SessionTimeout() As Integer
                    Get
                        Return m_timeOut
                    End Get
                    Set(ByVal value As Integer)
                        m_timeOut = value
                    End Set
                End Property

                Public Property ActionOnDuplicateLogin() As ActionTypeOnDupLogon
                    Get
                        Return m_ActionOnDupLogon
                    End Get
                    Set(ByVal value As ActionTypeOnDupLogon)
                        m_ActionOnDupLogon = value
                    End Set
                End Property


                ''' <summary>
                ''' Skips names already present, using the default case-sensitive comparison,
                ''' so "Bob" and "bob" are both kept.
                ''' </summary>
                Public Sub AddAuthorisedUser(ByVal value As String)
                    If Not m_authorisedUsers.Contains(value) Then
                        m_authorisedUsers.Add(value)
                    End If
                End Sub


                ''' <summary>
                ''' List.Remove deletes only the first case-sensitive match. Names added through
                ''' AddAuthorisedUser are unique, but a list set through AuthorisedUsers may keep a
                ''' second copy.
                ''' </summary>
                Public Sub RemoveAuthorisedUser(ByVal value As String)
                    If m_authorisedUsers.Contains(value) Then
                        m_authorisedUsers.Remove(value)
                    End If
                End Sub


                ''' <summary>
                ''' Enum values compare by number, so each booking type appears at most once when
                ''' added through this method.
                ''' </summary>
                Public Sub AddBookingType(ByVal value As AllowedBookingTypes)
                    If Not m_allowedBookingTypes.Contains(value) Then
                        m_allowedBookingTypes.Add(value)
                    End If
                End Sub


                ''' <summary>
                ''' Removes the first occurrence only, which is the only one if the type was added
                ''' through AddBookingType.
                ''' </summary>
                Public Sub RemoveBookingType(ByVal value As AllowedBookingTypes)
                    If m_allowedBookingTypes.Contains(value) Then
                        m_allowedBookingTypes.Remove(value)
                    End If
                End Sub


                ''' <summary>
                ''' Ignores an id that is already excluded.
                ''' </summary>
                Public Sub AddGroupExclusion(ByVal value As Integer)
                    If Not m_groupExclusions.Contains(value) Then
                        m_groupExclusions.Add(value)
                    End If
                End Sub


                Public Sub RemoveGroupExclusion(ByVal value As Integer)
                    If m_groupExclusions.Contains(value) Then
                        m_groupExclusions.Remove(value)
                    End If
                End Sub


            End Class

#End Region

            ''' <summary>
            ''' The explicit values make DoNothing (0) the value of an unset field, which is what
            ''' the parameterless constructor gives.
            ''' </summary>
            Public Enum ActionTypeOnDupLogon
                DoNothing = 0
                DropExisting = 1
                PreventNew = 2
            End Enum

            ''' <summary>
            ''' Numbered 0 to 4; Single_PC is the only type in the user presets and is also the
            ''' value of an unset field.
            ''' </summary>
            Public Enum AllowedBookingTypes
                Single_PC = 0
                Room = 1
                Drop_In = 2
                Drop_In_Room = 3
                Unavailable = 4
            End Enum

#End Region

        End Class

    End Class

#End Region

End Class
