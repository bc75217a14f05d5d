Public Class clsScheduledReports

    Public Enum IntervalType
        Daily = 0
        Weekly = 1
        Monthly = 2
    End Enum

    'Our list of scheduled reports
    Private m_scheduledReports As New List(Of StuScheduledQuery)

    'Our xml file location (or the location where our serialized scheduled reports list should be stored)
    Private m_xmlFileLocation As String = ""

    'Our report export location
    Private m_exportLocation As String = ""

    'Our save timer. Is used to batch save on triggers. (This is a very costly function)
    Private WithEvents m_saveTimer As Timers.Timer

    ''' <summary>
    ''' The list starts empty and stays so until LoadCurrentScheduledReports reads the file.
    ''' </summary>
    Public Sub New(ByVal exportPath As String, ByVal xmlPath As String)
        m_exportLocation = exportPath 'Set our export location
        m_xmlFileLocation = xmlPath   'Set our xml file location (or serialization location)        
        m_scheduledReports = New List(Of StuScheduledQuery) 'Setup our report list
    End Sub

    Public Sub LoadCurrentScheduledReports()
        'Check to see if our xml file directory exists
        If System.IO.Directory.Exists(m_xmlFileLocation) Then
            'Check to see if our xml file exists.
            If System.IO.File.Exists(m_xmlFileLocation & "\ScheduledReports.srepdat") Then
                ' If the folder or the file is missing, the current list is kept as it is.
                Using s As New System.IO.StreamReader(m_xmlFileLocation & "\ScheduledReports.srepdat")
                    'Configure to store our file contents
                    Dim tmp As String = s.ReadToEnd

                    m_scheduledReports = CType(clsXMLSerialise.DeSerialise(tmp, m_scheduledReports.GetType()), List(Of StuScheduledQuery))
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each call resets the ten second count, so a burst of changes leads to one write ten seconds
    ''' after the last call.
    ''' </summary>
    Public Sub BeginSave()
        If m_saveTimer Is Nothing Then
            m_saveTimer = New Timers.Timer
        End If

        'We set this to store to disk after a 10 seconds.
        m_saveTimer.Interval = 10000
        ' With AutoReset off, the timer fires once per BeginSave and does not repeat.
        m_saveTimer.AutoReset = False
        m_saveTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' The folder in m_xmlFileLocation must already exist, because StreamWriter does not create it.
    ''' The existing file is replaced, not appended to.
    ''' </summary>
    Public Sub SaveCurrentScheduledReports()
        'Serialize our current report list and save to disk

        'Open a file to write to. We don't use append as we want to overwrite the current file.
        Using s As New System.IO.StreamWriter(m_xmlFileLocation & "\ScheduledReports.srepdat")

            Dim tmp As String = clsXMLSerialise.Serialise(m_scheduledReports)

            'Now, we write our file to disk, 1 char at a time.
            Dim c As Char
            For Each c In tmp
                s.Write(c)
            Next

            s.Flush()
        End Using
    End Sub

    Public Property XMLFileLocation() As String
        Get
            Return m_xmlFileLocation
        End Get
        Set(ByVal value As String)
            m_xmlFileLocation = value
        End Set
    End Property

    Public Property ExportLocation() As String
        Get
            Return m_exportLocation
        End Get
        Set(ByVal value As String)
            m_exportLocation = value
        End Set
    End Property

    Public Property ScheduledReports() As List(Of StuScheduledQuery)
        Get
            ' This returns the live list, so changes made through it are what the next save
            ' writes.
            Return m_scheduledReports
        End Get
        Set(ByVal value As List(Of StuScheduledQuery))
            m_scheduledReports = value
        End Set
    End Property

    Public Function SerialiseScheduledReports() As String
        Return (clsXMLSerialise.Serialise(m_scheduledReports))
    End Function

    ''' <summary>
    ''' This only returns the parsed list and leaves m_scheduledReports unchanged.
    ''' </summary>
    Public Function DeserialiseScheduledReports(ByVal serialisedContainer As String) As List(Of StuScheduledQuery)
        Return CType(clsXMLSerialise.DeSerialise(serialisedContainer, GetType(List(Of StuScheduledQuery))), List(Of StuScheduledQuery))
    End Function

    'Our save timer
    Private Sub m_saveTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_saveTimer.Elapsed
        SaveCurrentScheduledReports()
    End Sub
End Class

Public Structure StuScheduledQuery
    Public reportName As String 'Our named report
    Public reportType As LogViewerReportType 'Our report type
    Public exportDate As String 'Our last exported date 
    Public reportParams As List(Of String) 'Our report parameters (they will vary per report. see exportqueryform for more)
    Public exportInterval As Integer 'Our export interval (the amount of days either daily/weekly/monthly that we export our query)
    Public exportIntervalType As clsScheduledReports.IntervalType 'Our interval type.

    ''' <summary>
    ''' reportParams must not be Nothing, because Count is read without a check. An empty list gives
    ''' source(-1), a zero-length array, so the copy gets an empty list. The copy gets its own list,
    ''' so changing its parameters leaves this one's unchanged.
    ''' </summary>
    Public Sub Copy(ByRef copyMeTo As StuScheduledQuery)        'Handles simple copying of stuscheduledquery struct (think of this as a option for assigning without by ref)
        copyMeTo.reportName = Me.reportName
        copyMeTo.reportType = Me.reportType
        copyMeTo.exportDate = Me.exportDate


        'We need to "deep copy" our params. Our params are a object (list), so when we try to assign 
        'a other object list another reference gets created in memory, which is pointless to us.
        'We need to copy all objects in the list to the other object list

        'First, setup the bounds of our array to what we need.
        'Then, copy the items to our array
        Dim source(reportParams.Count - 1) As String
        reportParams.CopyTo(source)

        'Now, setup our object constructor
        copyMeTo.reportParams = New List(Of String)

        'Now, copy our array items to the object constructor.
        copyMeTo.reportParams.AddRange(source)

        copyMeTo.exportInterval = Me.exportInterval
        copyMeTo.exportIntervalType = Me.exportIntervalType
    End Sub
End Structure
