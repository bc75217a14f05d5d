''' <summary>
''' Carries up to four string results from one call in the slots FirstParameter through
''' FourthParameter; each starts as an empty string rather than Nothing, so a reader can compare a
''' slot with "" without a null check, while the meaning of each slot is left to the code that fills
''' it.
''' </summary>
Public Class clsFunctionReply

    Private m_FirstParameter As String = ""
    Private m_SecondParameter As String = ""
    Private m_ThirdParameter As String = ""
    Private m_FourthParameter As String = ""

    Public Property FirstParameter As String
        Get
            Return m_FirstParameter
        End Get
        Set(value As String)
            m_FirstParameter = value
        End Set
    End Property
    Public Property SecondParameter As String
        Get
            Return m_SecondParameter
        End Get
        Set(value As String)
            m_SecondParameter = value
        End Set
    End Property
    Public Property ThirdParameter As String
        Get
            Return m_ThirdParameter
        End Get
        Set(value As String)
            m_ThirdParameter = value
        End Set
    End Property
    Public Property FourthParameter As String
        Get
            Return m_FourthParameter
        End Get
        Set(value As String)
            m_FourthParameter = value
        End Set
    End Property

End Class
