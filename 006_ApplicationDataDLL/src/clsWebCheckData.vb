Imports Newtonsoft.Json

''' <summary>
''' Used for working with the webcheck data. Keeps the properties,value pairs
''' </summary>
''' <remarks></remarks>
Public Class clsWebCheckData

    ''' <summary>
    ''' Keeps the properties(keys) and the values (value)
    ''' </summary>
    ''' <remarks></remarks>
    Private m_webCheckData As New Dictionary(Of String, String)

    ''' <summary>
    ''' Keeps the licence key
    ''' </summary>
    ''' <remarks></remarks>
    Private m_licenceKey As String


#Region "Initialise"
    Public Sub New(ByVal LicenceKey As String)
        m_licenceKey = LicenceKey
    End Sub
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Returns the key given to the constructor; nothing in this class changes it afterwards.
    ''' </summary>
    Public ReadOnly Property licenceKey() As String
        Get
            Return m_licenceKey
        End Get
    End Property

    ''' <summary>
    ''' Newtonsoft.Json writes this dictionary under the JSON name "properties". The licence key
    ''' keeps its own property name.
    ''' </summary>
    <JsonProperty("properties")> _
    Public ReadOnly Property webCheckData() As Dictionary(Of String, String)
        Get
            Return m_webCheckData
        End Get
    End Property

    ''' <summary>
    ''' Overwrites the value of an existing key, so each key appears once and the last value wins. A
    ''' Nothing key throws from the dictionary.
    ''' </summary>
    Public Sub AddDataForWebCheck(ByVal Key As String, ByVal Value As String)
        If m_webCheckData.ContainsKey(Key) Then
            m_webCheckData.Item(Key) = Value
        Else
            m_webCheckData.Add(Key, Value)
        End If
    End Sub

#End Region
End Class
