''' <summary>
''' Holds one directory item for display: flags for what kind of object it is, a short name, an LDAP
''' path and three free text slots. The three-argument constructor derives the flags, name and path
''' from a raw name, a schema class name and a path. The parameterless one leaves every flag False
''' and every string empty, and the properties simply read and write the private fields.
''' </summary>
Public Class clsAdEntry
    Public Property IsGroup() As Boolean
        Get
            Return m_IsGroup
        End Get
        Set(ByVal Value As Boolean)
            m_IsGroup = Value
        End Set
    End Property
    Public Property IsComputer() As Boolean
        Get
            Return m_IsComputer
        End Get
        Set(ByVal Value As Boolean)
            m_IsComputer = Value
        End Set
    End Property
    Public Property IsUser() As Boolean
        Get
            Return m_IsUser
        End Get
        Set(ByVal Value As Boolean)
            m_IsUser = Value
        End Set
    End Property
    Public Property IsOrganisationalUnit() As Boolean
        Get
            Return m_IsOrganisationalUnit
        End Get
        Set(ByVal Value As Boolean)
            m_IsOrganisationalUnit = Value
        End Set
    End Property
    Public Property IsDomainName() As Boolean
        Get
            Return m_IsDomainName
        End Get
        Set(ByVal Value As Boolean)
            m_IsDomainName = Value
        End Set
    End Property
    Public Property ItemName() As String
        Get
            Return m_ItemName
        End Get
        Set(ByVal Value As String)
            m_ItemName = Value
        End Set
    End Property
    Public Property LDAPpathname() As String
        Get
            Return m_LDAPpathname
        End Get
        Set(ByVal Value As String)
            m_LDAPpathname = Value
        End Set
    End Property
    ''' <summary>
    ''' Param1 to Param3 are never set by the constructors; they are free slots for callers to fill.
    ''' </summary>
    Public Property Param1() As String
        Get
            Return m_Param1
        End Get
        Set(ByVal Value As String)
            m_Param1 = Value
        End Set
    End Property
    Public Property Param2() As String
        Get
            Return m_Param2
        End Get
        Set(ByVal Value As String)
            m_Param2 = Value
        End Set
    End Property
    Public Property Param3() As String
        Get
            Return m_Param3
        End Get
        Set(ByVal Value As String)
            m_Param3 = Value
        End Set
    End Property
    Public Sub New()


    End Sub
    ''' <summary>
    ''' Nothing is set unless the raw name is longer than three characters, so shorter names leave
    ''' all the defaults in place.
    ''' </summary>
    Public Sub New(ByVal p_ItemName As String, ByVal p_SchemaClassName As String, ByVal p_LDAPpathname As String)
        ' p_ItemName is in in the format "OU=Server Operators|Global", 3 letters from the schemaClassName plus the item name
        ' p_SchemaClassName is in the format "Computer", "Organizationalunit" etc
        If p_ItemName.Length > 3 Then
            ' ToUpper makes the match ignore case. CONTAINER, ORGANIZATIONALUNIT and BUILTINDOMAIN
            ' all set the organisational-unit flag, and any other class name leaves every flag
            ' False.
            Select Case p_SchemaClassName.ToUpper
                Case "USER"
                    Me.m_IsUser = True
                Case "COMPUTER"
                    Me.m_IsComputer = True
                Case "CONTAINER", "ORGANIZATIONALUNIT"
                    Me.m_IsOrganisationalUnit = True
                Case "DOMAINDNS"
                    Me.m_IsDomainName = True
                Case "GROUP"
                    Me.m_IsGroup = True
                Case "BUILTINDOMAIN"
                    Me.m_IsOrganisationalUnit = True
            End Select
            ' Drops the first three characters, so "OU=Server Operators" becomes "Server
            ' Operators".
            Me.m_ItemName = p_ItemName.Substring(3, p_ItemName.Length - 3)
            Dim c As Integer = p_LDAPpathname.IndexOf("LDAP://")
            If c > -1 Then
                Me.m_LDAPpathname = p_LDAPpathname.Substring(c, p_LDAPpathname.Length - c)
            Else
                Me.m_LDAPpathname = p_LDAPpathname
            End If

        End If
    End Sub
    ''' <summary>
    ''' These defaults are what the parameterless constructor and the short-name case leave in
    ''' place.
    ''' </summary>
    Private m_IsOrganisationalUnit As Boolean = False
    Private m_IsDomainName As Boolean = False
    Private m_IsUser As Boolean = False
    Private m_IsComputer As Boolean = False
    Private m_IsGroup As Boolean = False
    Private m_ItemName As String = ""
    Private m_LDAPpathname As String = ""
    Private m_Param1 As String = ""
    Private m_Param2 As String = ""
    Private m_Param3 As String = ""
End Class
