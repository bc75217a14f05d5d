' Holds per-group and per-policy console access settings as XML-serialisable objects, each pairing
' a name with an AccessType and a nested set of AnswerType rights. clsGroupsAccess and
' clsPolicyAccess each own their nested rights object. Their Clone methods copy the outer object
' shallowly, then give the copy its own clone of the rights, so edits to a copy do not reach the
' original. GetDefaultGroupPolicies builds group default policy names in angle brackets, and
' PolicyIsDefaultGroupPolicy recognises such names. clsAccessRight2 adds add-group and add-policy
' permissions that full access overrides.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography

Partial Public Class clsApplicationData

    Partial Public Class clsTaltetraSettings

        Partial Public Class clsConsoleAccessRights
            ''' <summary>
            ''' Access entry for one console group: the group name, its AccessType and the finer
            ''' rights in ExtendedAccessRights. The public parameterless constructor and read-write
            ''' properties let XmlSerializer rebuild it from XML.
            ''' </summary>
            Public Class clsGroupsAccess

                Dim m_GroupName As String
                Dim m_AccessType As AccessType
                ''' <summary>
                ''' The field initialiser creates this for every instance, so ExtendedAccessRights
                ''' is set after either constructor unless a caller or deserialisation later assigns
                ''' Nothing. Clone depends on it being set.
                ''' </summary>
                Dim m_ExtendedAccessRights As New clsExtendedGroupAccessRights

                ''' <summary>
                ''' Eight permissions for managing a group, each an AnswerType that starts as Yes
                ''' from its field initialiser. Because it holds only these value fields,
                ''' MemberwiseClone in Clone yields a fully independent copy.
                ''' </summary>
                Public Class clsExtendedGroupAccessRights

                    Dim m_ManageGroupMembers As AnswerType = AnswerType.Yes
                    Dim m_ManageGroupPolicies As AnswerType = AnswerType.Yes
                    Dim m_ManageClassRoomLayout As AnswerType = AnswerType.Yes
                    Dim m_DeleteGroup As AnswerType = AnswerType.Yes
                    Dim m_ManageGroupName As AnswerType = AnswerType.Yes
                    Dim m_ManageGroupColour As AnswerType = AnswerType.Yes
                    Dim m_ManageGroupAccessRights As AnswerType = AnswerType.Yes
                    Dim m_ManageGroupSettings As AnswerType = AnswerType.Yes

                    Public Function Clone() As clsExtendedGroupAccessRights
                        Return DirectCast(Me.MemberwiseClone, clsExtendedGroupAccessRights)
                    End Function


                    ''' <summary>
                    ''' The XmlElement letters are the names written to XML and do not follow field
                    ''' declaration order. Changing a letter stops XML written with the old letter
                    ''' from mapping back to this property.
                    ''' </summary>
                    <System.Xml.Serialization.XmlElement("A")> Public Property ManageGroupSettings() As AnswerType
                        Get
                            Return (m_ManageGroupSettings)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageGroupSettings = value
                        End Set
                    End Property

                    <System.Xml.Serialization.XmlElement("B")> Public Property ManageGroupAccessRights() As AnswerType
                        Get
                            Return (m_ManageGroupAccessRights)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageGroupAccessRights = value
                        End Set
                    End Property


                    <System.Xml.Serialization.XmlElement("C")> Public Property ManageGroupMembers() As AnswerType
                        Get
                            Return (m_ManageGroupMembers)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageGroupMembers = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("D")> Public Property ManageGroupPolicies() As AnswerType
                        Get
                            Return (m_ManageGroupPolicies)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageGroupPolicies = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("E")> Public Property ManageClassRoomLayout() As AnswerType
                        Get
                            Return (m_ManageClassRoomLayout)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageClassRoomLayout = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("F")> Public Property DeleteGroup() As AnswerType
                        Get
                            Return (m_DeleteGroup)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_DeleteGroup = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("G")> Public Property ManageGroupName() As AnswerType
                        Get
                            Return (m_ManageGroupName)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageGroupName = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("H")> Public Property ManageGroupColour() As AnswerType
                        Get
                            Return (m_ManageGroupColour)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManageGroupColour = value
                        End Set
                    End Property

                    ''' <summary>
                    ''' Passes the whole rights object to clsXMLSerialise.Serialise and returns the
                    ''' string it produces, with the eight rights under elements A to H.
                    ''' </summary>
                    Public Function GetExtendedGroupAccessRightsAsString() As String
                        Return clsXMLSerialise.Serialise(Me)
                    End Function
                    ''' <summary>
                    ''' Leaves every right at its Yes default. XmlSerializer needs this constructor
                    ''' to create the object before filling properties from XML.
                    ''' </summary>
                    Public Sub New()


                    End Sub

                    ''' <summary>
                    ''' The parameter order differs from both the XML letter order and the
                    ''' assignment order below. Callers must pass values in this signature's order:
                    ''' members, policies, classroom layout, delete, name, colour, access rights,
                    ''' settings.
                    ''' </summary>
                    Public Sub New(ByVal pManageGroupMembers As AnswerType, ByVal pManageGroupPolicies As AnswerType, ByVal pManageClassRoomLayout As AnswerType, ByVal pDeleteGroup As AnswerType, ByVal pManageGroupName As AnswerType, ByVal pManageGroupColour As AnswerType, ByVal pManageGroupAccessRights As AnswerType, ByVal pManageGroupSettings As AnswerType)
                        m_DeleteGroup = pDeleteGroup
                        m_ManageClassRoomLayout = pManageClassRoomLayout
                        m_ManageGroupColour = pManageGroupColour
                        m_ManageGroupMembers = pManageGroupMembers
                        m_ManageGroupName = pManageGroupName
                        m_ManageGroupPolicies = pManageGroupPolicies
                        m_ManageGroupSettings = pManageGroupSettings
                        m_ManageGroupAccessRights = pManageGroupAccessRights

                    End Sub
                End Class

                ''' <summary>
                ''' Builds the five default policy names for this group by wrapping the group name
                ''' and a list kind in angle brackets. For a group named Year7, the first entry is
                ''' &lt;Year7 Action List&gt;. A Nothing name concatenates as an empty string,
                ''' giving &lt; Action List&gt;. clsPolicyAccess.PolicyIsDefaultGroupPolicy detects
                ''' these bracketed names.
                ''' </summary>
                Public Function GetDefaultGroupPolicies() As List(Of String)

                    Dim lstDefaulPolicies As New List(Of String)
                    lstDefaulPolicies.Add("<" & m_GroupName & " Action List>")
                    lstDefaulPolicies.Add("<" & m_GroupName & " Settings List>")
                    lstDefaulPolicies.Add("<" & m_GroupName & " Allow List>")
                    lstDefaulPolicies.Add("<" & m_GroupName & " Block List>")
                    lstDefaulPolicies.Add("<" & m_GroupName & " White List>")

                    Return lstDefaulPolicies

                End Function

                ''' <summary>
                ''' MemberwiseClone copies GroupName and AccessType, but the copy would still share
                ''' the original's rights object. The final assignment replaces it with a separate
                ''' clone, so changing rights on the copy leaves the original untouched. This needs
                ''' ExtendedAccessRights to be non-Nothing, because Clone is called on it.
                ''' </summary>
                Public Function Clone() As clsGroupsAccess
                    Dim cloned As clsGroupsAccess = DirectCast(Me.MemberwiseClone, clsGroupsAccess)
                    cloned.ExtendedAccessRights = Nothing
                    cloned.ExtendedAccessRights = New clsExtendedGroupAccessRights
                    cloned.ExtendedAccessRights = Me.ExtendedAccessRights.Clone
                    Return cloned

                End Function


                <System.Xml.Serialization.XmlElement("A")> Public Property GroupName() As String
                    Get
                        Return m_GroupName
                    End Get
                    Set(ByVal value As String)
                        m_GroupName = value
                    End Set
                End Property

                <System.Xml.Serialization.XmlElement("Z")> Public Property AccessType() As AccessType
                    Get
                        Return (m_AccessType)
                    End Get
                    Set(ByVal value As AccessType)
                        m_AccessType = value
                    End Set
                End Property

                ''' <summary>
                ''' Element Y holds the nested rights as a child element. Assigning Nothing here
                ''' makes a later Clone call fail.
                ''' </summary>
                <System.Xml.Serialization.XmlElement("Y")> Public Property ExtendedAccessRights() As clsExtendedGroupAccessRights
                    Get
                        Return (m_ExtendedAccessRights)
                    End Get
                    Set(ByVal value As clsExtendedGroupAccessRights)
                        m_ExtendedAccessRights = value
                    End Set
                End Property


                ''' <summary>
                ''' Serialises this entry through clsXMLSerialise.Serialise, including the nested
                ''' rights under element Y.
                ''' </summary>
                Public Function GetGroupsAccessAsString() As String
                    Return clsXMLSerialise.Serialise(Me)
                End Function


                Public Sub New()


                End Sub
                ''' <summary>
                ''' Only ModifyAccess rebuilds the rights explicitly, with all eight set to Yes. For
                ''' any other AccessType the object from the field initialiser stays, and its rights
                ''' are also all Yes, so both paths start fully granted.
                ''' </summary>
                Public Sub New(ByVal p_GroupName As String, ByVal p_Access As AccessType)
                    m_GroupName = p_GroupName
                    m_AccessType = p_Access

                    ' The Try covers only this construction. If it fails, the rights object from
                    ' the field initialiser remains in place.
                    If p_Access = AccessType.ModifyAccess Then
                        Try
                            m_ExtendedAccessRights = New clsExtendedGroupAccessRights( _
                            AnswerType.Yes, _
                            AnswerType.Yes, _
                            AnswerType.Yes, _
                            AnswerType.Yes, _
                            AnswerType.Yes, _
                            AnswerType.Yes, _
                        AnswerType.Yes, _
                        AnswerType.Yes _
                        )
                        Catch ex As Exception

                        End Try
                    End If
                End Sub
            End Class
            ''' <summary>
            ''' Access entry for one policy: its name, a separate list-box display name, its
            ''' AccessType and three extended rights. It follows the same clone and serialisation
            ''' pattern as clsGroupsAccess.
            ''' </summary>
            Public Class clsPolicyAccess

                ''' <summary>
                ''' Starts as an empty string, so PolicyIsDefaultGroupPolicy can read Length on an
                ''' object made by the parameterless constructor.
                ''' </summary>
                Dim m_PolicyName As String = ""
                Dim mAccessType As AccessType
                Dim mExtendedAccessRights As New clsExtendedAccessRights

                Dim m_PolicyNameListBox As String = ""



                ''' <summary>
                ''' Makes a shallow copy, then a separate clone of the nested rights, as in
                ''' clsGroupsAccess.Clone, so the two entries never share a clsExtendedAccessRights.
                ''' ExtendedAccessRights must be set before calling.
                ''' </summary>
                Public Function Clone() As clsPolicyAccess
                    Dim cloned As clsPolicyAccess = DirectCast(Me.MemberwiseClone, clsPolicyAccess)
                    cloned.ExtendedAccessRights = Nothing
                    cloned.ExtendedAccessRights = New clsExtendedAccessRights
                    cloned.ExtendedAccessRights = Me.ExtendedAccessRights.Clone
                    Return cloned

                End Function

                ''' <summary>
                ''' True when the name both starts with &lt; and ends with &gt;, the form produced
                ''' by GetDefaultGroupPolicies. For example, &lt;Year7 Block List&gt; gives True and
                ''' Block List gives False. A lone &lt; gives False, since its last character is
                ''' also &lt;. An empty name skips both Returns, so the property yields the Boolean
                ''' default False. As a read-only property, XmlSerializer does not write it despite
                ''' its element name.
                ''' </summary>
                <System.Xml.Serialization.XmlElement("A")> Public ReadOnly Property PolicyIsDefaultGroupPolicy() As Boolean
                    Get
                        If m_PolicyName.Length > 0 Then
                            If Strings.Left(m_PolicyName, 1) = "<" And Strings.Right(m_PolicyName, 1) = ">" Then
                                Return True
                            Else
                                Return False
                            End If
                        End If

                    End Get

                End Property

                ''' <summary>
                ''' Display text kept alongside PolicyName for a list box. Nothing in this class
                ''' derives it from PolicyName, so callers set it separately.
                ''' </summary>
                <System.Xml.Serialization.XmlElement("B")> Public Property PolicyNameListBox() As String
                    Get
                        Return (m_PolicyNameListBox)
                    End Get
                    Set(ByVal value As String)
                        m_PolicyNameListBox = value
                    End Set
                End Property

                <System.Xml.Serialization.XmlElement("C")> Public Property PolicyName() As String
                    Get
                        Return (m_PolicyName)
                    End Get
                    Set(ByVal value As String)
                        m_PolicyName = value
                    End Set
                End Property
                <System.Xml.Serialization.XmlElement("Z")> Public Property AccessType() As AccessType
                    Get
                        Return (mAccessType)
                    End Get
                    Set(ByVal value As AccessType)
                        mAccessType = value
                    End Set
                End Property

                <System.Xml.Serialization.XmlElement("Y")> Public Property ExtendedAccessRights() As clsExtendedAccessRights
                    Get
                        Return (mExtendedAccessRights)
                    End Get
                    Set(ByVal value As clsExtendedAccessRights)
                        mExtendedAccessRights = value
                    End Set
                End Property


                ''' <summary>
                ''' For ModifyAccess, the rights object from the field initialiser is replaced by
                ''' one with all three rights Yes. Other access types keep the initialiser's object,
                ''' whose rights are also Yes.
                ''' </summary>
                Public Sub New(ByVal p_PolicyName As String, ByVal p_Access As AccessType)

                    m_PolicyName = p_PolicyName
                    mAccessType = p_Access

                    If p_Access = AccessType.ModifyAccess Then
                        mExtendedAccessRights = Nothing
                        mExtendedAccessRights = New clsExtendedAccessRights( _
                      AnswerType.Yes, _
                      AnswerType.Yes, _
                      AnswerType.Yes _
                      )
                    End If
                End Sub

                ''' <summary>
                ''' XmlSerializer needs this constructor. It leaves PolicyName empty and all rights
                ''' at Yes.
                ''' </summary>
                Public Sub New()


                End Sub
                ''' <summary>
                ''' Three permissions for a single policy, each defaulting to Yes. It holds only
                ''' value fields, so its MemberwiseClone copy is independent.
                ''' </summary>
                Public Class clsExtendedAccessRights

                    Dim m_ManagePolicyItems As AnswerType = AnswerType.Yes
                    Dim m_ManagePolicyName As AnswerType = AnswerType.Yes
                    Dim m_DeletePolicy As AnswerType = AnswerType.Yes



                    Public Function Clone() As clsExtendedAccessRights
                        Return DirectCast(Me.MemberwiseClone, clsExtendedAccessRights)
                    End Function

                    <System.Xml.Serialization.XmlElement("A")> Public Property ManagePolicyItems() As AnswerType
                        Get
                            Return (m_ManagePolicyItems)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManagePolicyItems = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("B")> Public Property ManagePolicyName() As AnswerType
                        Get
                            Return (m_ManagePolicyName)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_ManagePolicyName = value
                        End Set
                    End Property
                    <System.Xml.Serialization.XmlElement("C")> Public Property DeletePolicy() As AnswerType
                        Get
                            Return (m_DeletePolicy)
                        End Get
                        Set(ByVal value As AnswerType)
                            m_DeletePolicy = value
                        End Set
                    End Property

                    ''' <summary>
                    ''' Returns clsXMLSerialise.Serialise's string for this object, with the three
                    ''' rights under elements A to C.
                    ''' </summary>
                    Public Function GetExtendedPolicyAccessRightsAsString() As String
                        Return clsXMLSerialise.Serialise(Me)
                    End Function
                    Public Sub New()


                    End Sub
                    Public Sub New(ByVal pManagePolicyItems As AnswerType, ByVal pManagePolicyName As AnswerType, ByVal pDeletePolicy As AnswerType)
                        m_ManagePolicyItems = pManagePolicyItems
                        m_ManagePolicyName = pManagePolicyName
                        m_DeletePolicy = pDeletePolicy
                    End Sub

                End Class
            End Class

            Partial Public Class clsAccessRight2

                ''' <summary>
                ''' Set only through SetReferenceToApplicationData, and stays Nothing until that
                ''' call.
                ''' </summary>
                Private m_ReferenceToApplicationData As clsApplicationData






                ''' <summary>
                '''Creates a copy of this object
                '''</summary>
                Public Function Clone() As clsAccessRight2
                    ' Shallow copy: the copy points at the same clsApplicationData as the
                    ' original, not at a copy of it.
                    Return DirectCast(Me.MemberwiseClone, clsAccessRight2)

                End Function
                ''' <summary>
                ''' Gives this class a reference to the parent clsapplicationdata
                ''' </summary>
                Public Sub SetReferenceToApplicationData(ByRef pApplicationData As clsApplicationData)
                    ' Only stores the reference. Passing ByRef has no extra effect, because the
                    ' parameter is never reassigned.
                    Try
                        m_ReferenceToApplicationData = pApplicationData

                    Catch ex As Exception

                    End Try
                End Sub

                ''' <summary>
                ''' Gets a reference to the parent clsApplicationData object
                ''' </summary>
                Public ReadOnly Property ReferenceToApplicationData() As clsApplicationData
                    Get
                        Return m_ReferenceToApplicationData
                    End Get
                End Property


                ''' <summary>
                ''' Full access wins: while mFullAccess is set, the getter returns True whatever was
                ''' stored. The setter still records the value, and that value is returned again
                ''' once full access is cleared. XmlIgnore keeps this computed value out of
                ''' serialised XML.
                ''' </summary>
                <System.Xml.Serialization.XmlIgnore()> Public Property AllowedToAddGroups() As Boolean
                    Get
                        If mFullAccess Then Return True

                        Return mAllowedToAddGroups
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAddGroups = value
                    End Set
                End Property

                <System.Xml.Serialization.XmlIgnore()> Public Property AllowedToAddPolicies() As Boolean
                    Get
                        ' Same override as AllowedToAddGroups: full access forces True, otherwise
                        ' the stored flag is returned.
                        If mFullAccess Then Return True
                        Return mAllowedToAddPolicies
                    End Get
                    Set(ByVal value As Boolean)
                        mAllowedToAddPolicies = value
                    End Set
                End Property



            End Class
        End Class
    End Class


End Class
