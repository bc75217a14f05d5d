' Records a state string, a last-update time and a machine name as plain read-write properties.
' The empty constructor leaves the strings Nothing and the time at DateTime.MinValue, so an
' instance can exist before its properties are set.
Imports Newtonsoft.Json

Public Class clsPatchStatus
    Private m_machineName As String
    Private m_state As String
    Private m_lastUpdate As DateTime

    ''' <summary>
    ''' The arguments come in the order state, time, machine name, which differs from the field
    ''' order.
    ''' </summary>
    Sub New(ByVal state As String, ByVal updateTime As DateTime, ByVal machinename As String)
        Me.m_state = state
        Me.m_lastUpdate = updateTime
        Me.m_machineName = machinename
    End Sub

    Sub New()
        'Empty constructor
    End Sub

    Public Property State As String
        Get
            Return m_state
        End Get
        Set(ByVal value As String)
            m_state = value
        End Set
    End Property

    Public Property LastUpdate As DateTime
        Get
            Return m_lastUpdate
        End Get
        Set(ByVal value As DateTime)
            m_lastUpdate = value
        End Set
    End Property

    Public Property Machine As String
        Get
            Return m_machineName
        End Get
        Set(ByVal value As String)
            m_machineName = value
        End Set
    End Property

End Class
