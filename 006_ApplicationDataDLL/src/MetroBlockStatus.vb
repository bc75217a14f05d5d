''' <summary>
''' Carries a block list and a detect list of strings through read-write properties. The
''' parameterless constructor leaves both lists Nothing. The other constructor stores the caller's
''' list references, so later changes to those lists show through.
''' </summary>
Public Class MetroBlockStatus

    Private m_blockList As List(Of String)
    Private m_detectList As List(Of String)


    Public Property Blocks As List(Of String)
        Get
            Return m_blockList
        End Get
        Set(ByVal value As List(Of String))
            m_blockList = value
        End Set
    End Property

    Public Property Detect As List(Of String)
        Get
            Return m_detectList
        End Get
        Set(ByVal value As List(Of String))
            m_detectList = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(blockList As List(Of String), detectList As List(Of String))

        m_blockList = blockList
        m_detectList = detectList
    End Sub
End Class
