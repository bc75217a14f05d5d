' Records which USB drives have been seen, by whom and on which computer, and keeps a list of
' allowed drive identifiers; both are persisted as XML in a file under the application's Data
' folder. The outer class owns one clsUSBServerSide instance. It loads that instance from the file
' or from a supplied string, and writes it back whenever a dirty flag is set, either on demand or
' from a repeating 30-second timer. The server object changes its lists under its own lock object
' through TimedLock, which waits a set number of seconds for the monitor and throws if it cannot
' get it. After deserialisation the server's parent reference must be restored, because logging
' and clearing write the parent's flag and timer.
Imports System.Threading
Imports System.Security
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Timers
Public Class clsUSBStickTracking
    ''' <summary>
    ''' Raised through RaiseEvent_ErrorOccured by the load, save and serialise paths, which catch
    ''' their own exceptions instead of letting them reach the caller.
    ''' </summary>
    Public Event ErrorOccured(ByVal p_Ex As Exception)
    Private m_SaveFileLocation As String = AppDomain.CurrentDomain.BaseDirectory & "Data\USBStickTracking.xml"
    ''' <summary>
    ''' Dirty flag: SaveConfiguration returns at once while it is False, and clears it after a write
    ''' attempt.
    ''' </summary>
    Private m_ChangesNeedSaving As Boolean = False
    ''' <summary>
    ''' The timer is not started here. Once started it repeats, because AutoReset defaults to True.
    ''' Its Elapsed handler runs on a thread-pool thread, at the same time as other callers, which
    ''' is why saving takes the server lock.
    ''' </summary>
    Private WithEvents m_tmrSaveChanges As System.Timers.Timer = New Timers.Timer(30000)

    Public Sub SetChangesNeedSaving()
        m_ChangesNeedSaving = True
    End Sub
    ''' <summary>
    ''' Swallows any exception thrown by a handler, so reporting an error can never itself throw
    ''' into code that is already handling one.
    ''' </summary>
    Public Sub RaiseEvent_ErrorOccured(ByVal p_Ex As Exception)
        Try
            RaiseEvent ErrorOccured(p_Ex)
        Catch ex As Exception : End Try
    End Sub

    Private m_Server As clsUSBServerSide
    Public ReadOnly Property Server() As clsUSBServerSide
        Get
            Return m_Server
        End Get
    End Property


    ''' <summary>
    ''' A non-empty argument is used directly as the XML; otherwise the save file is read if it
    ''' exists. An empty result leaves the current server untouched. Code that kept the Server
    ''' reference from before a successful load still sees the old instance and its lists.
    ''' </summary>
    Public Sub LoadConfiguration(ByVal p_SerialisedData_EmptyToLoadFromFile As String)
        Try
            Using TimedLock.Lock(m_Server.ServerLockObject, 5)
                Dim serialised As String = ""

                'locad from file if load from file is selected
                If (String.IsNullOrEmpty(p_SerialisedData_EmptyToLoadFromFile) = True) Then
                    If (IO.File.Exists(m_SaveFileLocation) = True) Then
                        serialised = ReadToOrWriteToTextFile(m_SaveFileLocation, "", ReadOrWrite.Read, False)
                    Else
                        serialised = ""
                    End If
                Else
                    serialised = p_SerialisedData_EmptyToLoadFromFile
                End If

                'desearilse into public varabale
                Try
                    If (serialised.Length > 0) Then
                        ' The new instance comes back from the deserialiser without a parent, so
                        ' SetReferenceToParent must follow before LogUSBSerial or ClearSerials
                        ' touch the parent's flag and timer.
                        m_Server = clsXMLSerialise.DeSerialise(serialised, m_Server.GetType)
                        m_Server.SetReferenceToParent(Me)
                    End If
                Catch ex As Exception
                    ' Unreadable data is replaced by an empty server, and forcing the flag makes
                    ' SaveConfiguration overwrite the bad file with that empty state.
                    m_Server = New clsUSBServerSide(Me)
                    m_ChangesNeedSaving = True
                    SaveConfiguration()
                End Try

            End Using
        Catch ex As Exception
            Try
                RaiseEvent_ErrorOccured(ex)
            Catch ex2 As Exception : End Try
        End Try
    End Sub
    Public Sub SaveConfiguration()
        If (m_ChangesNeedSaving = False) Then Exit Sub

        Try
            Using TimedLock.Lock(m_Server.ServerLockObject, 5)
                ' Stopping and then starting resets the 30-second countdown, so the next timed
                ' save comes a full interval after this one.
                m_tmrSaveChanges.Stop()
                m_tmrSaveChanges.Start()

                Dim serialised As String = m_Server.Serialise
                If (serialised.Length > 0) Then
                    ReadToOrWriteToTextFile(m_SaveFileLocation, serialised, ReadOrWrite.WriteNew, False)
                End If
                m_ChangesNeedSaving = False

            End Using
        Catch ex As Exception
            Try
                RaiseEvent_ErrorOccured(ex)
            Catch ex2 As Exception : End Try
        End Try
    End Sub

    'this is where it stores the long term sticks as well
    Public Sub New()
        m_Server = New clsUSBServerSide(Me)
    End Sub

    ''' <summary>
    ''' Fires every 30 seconds once the timer has been started; when nothing has changed,
    ''' SaveConfiguration returns without writing.
    ''' </summary>
    Private Sub m_tmrSaveChanges_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_tmrSaveChanges.Elapsed
        SaveConfiguration()
    End Sub


    'implimentation of a thread safe lock object
    Private Structure TimedLock
        Implements IDisposable
        Private target As Object
        Public Shared Function Lock(ByVal p_LockObject As Object) As TimedLock
            Return Lock(p_LockObject, 10) ' default timeout value
        End Function
        Public Shared Function Lock(ByVal p_LockObject As Object, ByVal p_TimeoutInSeconds As Double) As TimedLock
            ' A Nothing lock object yields the default structure, whose target is Nothing, so
            ' Dispose releases nothing and the caller's block runs without a lock.
            If p_LockObject Is Nothing Then Return Nothing

            ' The TimedLock is created before TryEnter but returned only after it succeeds. A
            ' timed-out attempt therefore never reaches Dispose, and never calls Monitor.Exit on a
            ' monitor it does not hold.
            Dim tl As New TimedLock(p_LockObject)

            If Not Monitor.TryEnter(p_LockObject, TimeSpan.FromSeconds(p_TimeoutInSeconds)) Then
                Throw New LockTimeoutException()
            End If

            Return tl
        End Function
        Private Sub New(ByVal o As Object)
            Try
                target = o
            Catch ex As Exception : End Try
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                ' Releases the monitor taken in Lock; a Using block calls this on every exit path,
                ' including Return and exceptions.
                If (target Is Nothing = False) Then Monitor.Exit(target)
                GC.SuppressFinalize(Me)
            Catch ex As Exception : End Try
        End Sub
    End Structure
    Private Class LockTimeoutException
        Inherits Exception

        Public Sub New()
            MyBase.New("Timeout waiting for lock")

        End Sub
    End Class



    Public Class clsUSBServerSide

        Private m_RefToParent As clsUSBStickTracking

        'this will have a known collection of sticks
        'and an known list of who used them plus who didnt (who is allows to use it)
        Private m_ServerLockObject As New Object
        ''' <summary>
        ''' Every stick ever logged, looked up by serial number through GetIndexOfSerial.
        ''' </summary>
        Private m_KnownUSBSticks As New List(Of clsKnownUSBstick)
        Private m_AllowedUSBSticks As New List(Of String)

        ''' <summary>
        ''' Refreshed by the one-shot seraliseTimer about one second after an add or remove. When
        ''' the cache is empty, it is built on first read instead.
        ''' </summary>
        Private m_AllowedUSBSerialisedCache As String = "" 'used to cache allowed USB devices that have been deserialised
        Private WithEvents seraliseTimer As New Timers.Timer(1000)
        ''' <summary>
        ''' Runs on a thread-pool thread and replaces the cached XML wholesale with a fresh
        ''' serialisation of the current list.
        ''' </summary>
        Private Sub RecacheUSBData() Handles seraliseTimer.Elapsed
            m_AllowedUSBSerialisedCache = clsXMLSerialise.Serialise(m_AllowedUSBSticks)
        End Sub

        Public ReadOnly Property ServerLockObject() As Object
            Get
                Return m_ServerLockObject
            End Get
        End Property

        ''' <summary>
        ''' Assigning a new list here does not refresh the cache; AllowedSticksSerialised keeps
        ''' returning the old XML until an add or remove triggers seraliseTimer.
        ''' </summary>
        Public Property AllowedUSBSticks() As List(Of String) 'can store serial or VID_ or PID+VID
            Get
                Return m_AllowedUSBSticks
            End Get
            Set(ByVal value As List(Of String))
                m_AllowedUSBSticks = value
            End Set
        End Property
        Public Property KnownUSBSticks() As List(Of clsKnownUSBstick)
            Get
                Return m_KnownUSBSticks
            End Get
            Set(ByVal value As List(Of clsKnownUSBstick))
                m_KnownUSBSticks = value
            End Set
        End Property

        Public ReadOnly Property AllowedSticksSerialised() As String 'used to cache allowed USB devices that have been serialised
            Get
                If (m_AllowedUSBSerialisedCache = "") Then
                    m_AllowedUSBSerialisedCache = clsXMLSerialise.Serialise(m_AllowedUSBSticks)
                End If
                Return m_AllowedUSBSerialisedCache
            End Get
        End Property

        ''' <summary>
        ''' Exact, case-sensitive duplicates are skipped. For example, after "ABC" is added,
        ''' AllowedSticksSerialised still returns the previous XML until the timer fires, and then
        ''' includes "ABC". Neither this method nor RemoveAllowedStick sets the parent's save flag,
        ''' so the list reaches the file only with the next save that runs while that flag is set.
        ''' </summary>
        Public Sub AddAllowedStick(ByVal p_SerialNumber As String)
            If (m_AllowedUSBSticks.Contains(p_SerialNumber) = False) Then
                m_AllowedUSBSticks.Add(p_SerialNumber)
                ' Enabling an idle timer makes it fire once. While a recache is already pending,
                ' further changes within that second are folded into it.
                If (seraliseTimer.Enabled = False) Then
                    seraliseTimer.Enabled = True
                    seraliseTimer.AutoReset = False
                End If

            End If
        End Sub
        Public Sub RemoveAllowedStick(ByVal p_SerialNumber As String)
            If (m_AllowedUSBSticks.Contains(p_SerialNumber) = True) Then
                m_AllowedUSBSticks.Remove(p_SerialNumber)
                If (seraliseTimer.Enabled = False) Then
                    seraliseTimer.Enabled = True
                    seraliseTimer.AutoReset = False
                End If
            End If
        End Sub

        'Do we send the serialise data to be de-serialise on the server side
        Public Sub LogUSBSerial(ByVal p_SerialisedDriveInfo As String, ByVal p_Username As String, ByVal p_ComputerName As String)
            ' Expects XML for a List of DriveData. Starting the parent timer here ensures that a
            ' timed save follows the flag set below.
            Using TimedLock.Lock(m_ServerLockObject, 5)
                m_RefToParent.m_tmrSaveChanges.Start()
                Dim driveInfo As New List(Of clsKnownUSBstick.DriveData)
                driveInfo = clsXMLSerialise.DeSerialise(p_SerialisedDriveInfo, driveInfo.GetType())

                For i As Integer = 0 To driveInfo.Count - 1
                    ' The serial number is the identity. A new serial creates an entry with one
                    ' user record. For a known serial, the stored drive letter, volume name,
                    ' encryption state and size are overwritten by the latest report.
                    Dim index As Integer = GetIndexOfSerial(driveInfo(i).serialNumber)
                    If (index = -1) Then
                        Dim TempClass As New clsKnownUSBstick(driveInfo(i))
                        TempClass.Users.Add(New clsKnownUSBstick.clsUSBUser(p_Username, p_ComputerName))
                        m_KnownUSBSticks.Add(TempClass)
                        TempClass = Nothing
                        m_RefToParent.m_ChangesNeedSaving = True
                    Else
                        With m_KnownUSBSticks(index)
                            Dim userFound As Boolean = False
                            m_KnownUSBSticks(index).DriveLetter = driveInfo(i).driveLetter
                            m_KnownUSBSticks(index).FriendlyName = driveInfo(i).volumeName
                            m_KnownUSBSticks(index).isEncrypted = driveInfo(i).isEncrypted
                            m_KnownUSBSticks(index).Size = driveInfo(i).size
                            ' A user record stamped with the current time is appended on every
                            ' report, so one user inserting the same stick three times leaves
                            ' three records.
                            m_KnownUSBSticks(index).Users.Add(New clsKnownUSBstick.clsUSBUser(p_Username, p_ComputerName))
                            m_RefToParent.m_ChangesNeedSaving = True
                        End With
                    End If
                Next
            End Using
        End Sub
        ''' <summary>
        ''' Empties only the known-stick history; the allowed list and its cache stay as they are.
        ''' </summary>
        Public Sub ClearSerials()
            Using TimedLock.Lock(m_ServerLockObject, 5)
                m_KnownUSBSticks.Clear()
                m_RefToParent.m_ChangesNeedSaving = True
                m_RefToParent.m_tmrSaveChanges.Start()
            End Using
        End Sub
        ''' <summary>
        ''' A linear scan that returns the first match, or -1 when there is none. VB string = treats
        ''' Nothing and an empty string as equal, so a drive reported without a serial matches a
        ''' stored entry whose serial is empty.
        ''' </summary>
        Private Function GetIndexOfSerial(ByVal p_Serial As String) As Integer
            For i As Integer = 0 To m_KnownUSBSticks.Count - 1
                If (m_KnownUSBSticks(i).SerialNumber = p_Serial) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Leaves m_RefToParent empty, so SetReferenceToParent must be called before LogUSBSerial
        ''' or ClearSerials.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByRef p_RefToParent As clsUSBStickTracking)
            m_RefToParent = p_RefToParent
        End Sub
        Public Sub SetReferenceToParent(ByRef p_RefToParent As clsUSBStickTracking)
            m_RefToParent = p_RefToParent
        End Sub
        Public ReadOnly Property Serialise() As String
            Get

                Try
                    Using TimedLock.Lock(m_ServerLockObject, 5)
                        ' Serialises the whole server, both lists included; the lock is released
                        ' as the Return leaves the Using block.
                        Return clsXMLSerialise.Serialise(Me)
                    End Using
                Catch ex As Exception
                    Try
                        m_RefToParent.RaiseEvent_ErrorOccured(ex)
                    Catch ex2 As Exception : End Try
                End Try
                ' On failure the result is an empty string, and SaveConfiguration then leaves the
                ' file as it is. LoadConfiguration treats an empty file as no data and keeps
                ' the current server.
                Return ""
            End Get
        End Property
        Public ReadOnly Property SerialiseKnownSticks() As String
            Get

                Try
                    Using TimedLock.Lock(m_ServerLockObject, 5)
                        ' Follows the same pattern as Serialise but covers only the known-stick
                        ' list, and also yields an empty string on failure.
                        Return clsXMLSerialise.Serialise(KnownUSBSticks)
                    End Using
                Catch ex As Exception
                    Try
                        m_RefToParent.RaiseEvent_ErrorOccured(ex)
                    Catch ex2 As Exception : End Try
                End Try
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Writes each byte as two hex digits and lowercases the result; for example, bytes
        ''' &amp;H0A and &amp;HFF give "0aff". A Nothing array makes Length throw, which is caught
        ''' and gives an empty string.
        ''' </summary>
        Private Function ByteArrayToString(ByVal arrInput As Byte()) As String
            Try
                Dim sb As New System.Text.StringBuilder(arrInput.Length)
                For i As Integer = 0 To arrInput.Length - 1
                    sb.Append(arrInput(i).ToString("X2"))
                Next
                Return sb.ToString().ToLower
            Catch ex As Exception
                Return ""
            End Try

        End Function
    End Class

    Public Class clsKnownUSBstick

        Private m_Users As New List(Of clsUSBUser)
        Private m_driveInfo As New clsKnownUSBstick.DriveData

        ''' <summary>
        ''' The XmlIgnore properties are views onto m_driveInfo. Under XmlSerializer, the drive
        ''' fields are therefore written once, through UsbDriveInfo, alongside Users.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> Public Property SerialNumber() As String 'used as a unique ID
            Get
                Return m_driveInfo.serialNumber
            End Get
            Set(ByVal value As String)
                m_driveInfo.serialNumber = value
            End Set
        End Property

        Public Property Users() As List(Of clsUSBUser) 'a list of users and computernames that this device has been used with
            Get
                Return m_Users
            End Get
            Set(ByVal value As List(Of clsUSBUser))
                m_Users = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()> Public Property isEncrypted() As Boolean
            Get
                Return m_driveInfo.isEncrypted
            End Get
            Set(ByVal value As Boolean)
                m_driveInfo.isEncrypted = value
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> Public Property DriveLetter() As String
            Get
                Return m_driveInfo.driveLetter
            End Get
            Set(ByVal value As String)
                m_driveInfo.driveLetter = value
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> Public Property Size() As String
            Get
                Return m_driveInfo.size
            End Get
            Set(ByVal value As String)
                m_driveInfo.size = value
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore()> Public Property FriendlyName() As String
            Get
                Return m_driveInfo.volumeName
            End Get
            Set(ByVal value As String)
                m_driveInfo.volumeName = value
            End Set
        End Property


        Public Structure DriveData
            Public driveLetter As String
            Public serialNumber As String
            Public volumeName As String
            Public size As String
            Public isEncrypted As Boolean
        End Structure

        ''' <summary>
        ''' DriveData is a structure, so the getter returns a copy, and changing a field on that
        ''' copy leaves the stick unchanged. The setter replaces every field, serial number
        ''' included.
        ''' </summary>
        Public Property UsbDriveInfo() As DriveData
            Get
                Return m_driveInfo
            End Get
            Set(ByVal value As DriveData)
                m_driveInfo = value
            End Set
        End Property
        Public Sub New()
        End Sub
        Public Sub New(p_driveInfo As DriveData)
            m_driveInfo = p_driveInfo
        End Sub


        Public Class clsUSBUser
            Private m_Username As String = ""
            Public Property Username() As String
                Get
                    Return m_Username
                End Get
                Set(ByVal value As String)
                    m_Username = value
                End Set
            End Property
            Private m_ComputerName As String = ""
            Public Property ComputerName() As String
                Get
                    Return m_ComputerName
                End Get
                Set(ByVal value As String)
                    m_ComputerName = value
                End Set
            End Property
            Private m_LastInserted As String = ""
            Public Property LastInserted() As String
                Get
                    Return m_LastInserted
                End Get
                Set(ByVal value As String)
                    m_LastInserted = value
                End Set
            End Property

            Public Sub New()
            End Sub
            ''' <summary>
            ''' Stamps LastInserted with the local time as text in yyyy-MM-dd HH:mm:ss form; the
            ''' parameterless constructor leaves all three values empty.
            ''' </summary>
            Public Sub New(ByVal p_Username As String, ByVal p_Computername As String)
                m_Username = p_Username
                m_ComputerName = p_Computername
                m_LastInserted = Now.ToString("yyyy-MM-dd HH:mm:ss")
            End Sub
        End Class

        ''' <summary>
        ''' Returns True when any user record matches the argument exactly, by username or by
        ''' computer name, and False when there are no records.
        ''' </summary>
        Public Function HasUserOrMachineInteractedWith(p_UsernameOrMachine As String) As Boolean
            For Each user As clsUSBUser In Users
                If (user.Username = p_UsernameOrMachine Or user.ComputerName = p_UsernameOrMachine) Then Return True
            Next
            Return False

        End Function
    End Class

End Class
