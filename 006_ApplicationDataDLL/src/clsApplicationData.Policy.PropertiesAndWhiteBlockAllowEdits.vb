' Holds the stored properties of a single policy and the edits that keep its white, block and
' allow lists in order. Each list edit takes XML text and turns it into an item through
' clsXMLSerialise. It then looks up the item's name with the matching GetIDfor helper, where -1
' means the name is absent, changes the list, re-sorts it by name and raises ChangesNeedSaving on
' the owning application data's policies. The owning reference is shared by the policy and its
' items and is handed down by SetRefToApplicationData, so it has to be set before any add, remove
' or edit runs. Option Compare Text makes every plain = comparison of strings here, such as the
' angle-bracket checks on the policy name, ignore case.
Option Compare Text

Partial Public Class clsApplicationData
    Partial Public Class clsPolicies

        Partial Public Class clsPolicy

            ''' <summary>
            ''' Stored as an AnswerType rather than a Boolean; only AnswerType.Yes counts when
            ''' IsSystemPolicy decides whether this is a system policy.
            ''' </summary>
            Public Property IsFederationPolicy() As AnswerType
                Get
                    Return m_IsFederationPolicy
                End Get
                Set(ByVal value As AnswerType)
                    m_IsFederationPolicy = value
                End Set
            End Property

            ''' <summary>
            ''' True when the name both starts with "&lt;" and ends with "&gt;", so
            ''' "&lt;Default&gt;" and "&lt;&gt;" give True while "&lt;Default" or "Default" give
            ''' False. This is stricter than IsDefaultPolicy, which only looks at the first
            ''' character.
            ''' </summary>
            Public ReadOnly Property PolicyIsDefaultGroupPolicy() As Boolean
                Get
                    If (m_PolicyName.Length > 0) Then
                        If Left(m_PolicyName, 1) = "<" And Right(m_PolicyName, 1) = ">" Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        ' Nothing converted to Boolean is False, so an empty name gives the same
                        ' answer as a name without brackets.
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' A policy counts as a system policy when its name matches one of six fixed category
            ''' names with case ignored, so "gambling" and "Gambling" both match, or when it is
            ''' flagged as a federation policy. Any exception during the check yields False.
            ''' </summary>
            Public ReadOnly Property IsSystemPolicy() As Boolean
                Get
                    Try
                        Dim TempArray() As String = {"DRUGS", "GAMBLING", "HACKING", "PORN", "RACISM", "VIOLENCE"}
                        For n As Integer = 0 To TempArray.Length - 1
                            If String.Compare(m_PolicyName, TempArray(n), True) = 0 Then
                                Return True
                            End If
                        Next
                        ' Reached only after the name test fails, so a policy with one of the
                        ' fixed names returns True whatever its federation flag holds.
                        If m_IsFederationPolicy = AnswerType.Yes Then
                            Return True
                        End If
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try
                End Get
            End Property

            Public ReadOnly Property ReferenceToApplicationData() As ApplicationDataDLL.clsApplicationData
                Get
                    Return m_ReferenceToApplicationData
                End Get
            End Property

            ''' <summary>
            ''' Stores the owning application data and passes the same reference to every item of
            ''' the allow, block, white, actions, settings and firewall lists. Call it again after
            ''' any of those lists is replaced through its property setter, because the setters only
            ''' swap the list reference and leave the items as they were.
            ''' </summary>
            Public Sub SetRefToApplicationData(ByRef p_Ref As ApplicationDataDLL.clsApplicationData)
                m_ReferenceToApplicationData = p_Ref
                For Each itm In m_allowlist
                    itm.SetRefToApplicationData(p_Ref)
                Next
                For Each itm In m_BlockList
                    itm.SetRefToApplicationData(p_Ref)
                Next
                For Each itm In m_WhiteList
                    itm.SetRefToApplicationData(p_Ref)
                Next
                For Each itm In m_ActionsList
                    itm.SetRefToApplicationData(p_Ref)
                Next
                For Each itm In m_SettingsList
                    itm.SetRefToApplicationData(p_Ref)
                Next
                For Each itm In m_FirewallList
                    itm.SetRefToApplicationData(p_Ref)
                Next
            End Sub

            ''' <summary>
            ''' The raw stored name, brackets included: for "&lt;Default&gt;" this returns
            ''' "&lt;Default&gt;" while PolicyNameForDisplay returns "Default".
            ''' </summary>
            Public Property PolicyName() As String
                Get
                    Return m_PolicyName
                End Get
                Set(ByVal value As String)
                    m_PolicyName = value
                End Set
            End Property

            'Unsing the above policyname will return different values, thus another variable is needed for displaying
            Public ReadOnly Property PolicyNameForDisplay() As String
                Get
                    ' Whether to strip depends on IsDefaultPolicy, which only checks the first
                    ' character; the first and last characters are then removed, so "<Default>"
                    ' becomes "Default".
                    If IsDefaultPolicy() = True Then
                        Try
                            ' Substring(1, Length - 2) drops one character from each end; a name
                            ' of just "<" gives a length of -1, Substring throws, and the catch
                            ' returns the name unchanged.
                            Return m_PolicyName.Substring(1, m_PolicyName.Length - 2)
                        Catch ex As Exception
                            Return m_PolicyName
                        End Try
                    Else
                        Return PolicyName
                    End If
                End Get
            End Property

            Public Property PolicyType() As PolicyType
                Get
                    Return m_PolicyType
                End Get
                Set(ByVal value As PolicyType)
                    m_PolicyType = value
                End Set
            End Property

            ''' <summary>
            ''' Each list property hands out and replaces the live list itself, so a caller that
            ''' changes the returned list changes the policy directly, outside the duplicate checks,
            ''' sorting and ChangesNeedSaving flag applied by the Add, Remove and Edit functions
            ''' below.
            ''' </summary>
            Public Property MimeList() As List(Of clsMimeListItem)
                Get
                    Return m_MimeList
                End Get
                Set(ByVal value As List(Of clsMimeListItem))
                    m_MimeList = value
                End Set
            End Property

            Public Property FirewallList() As List(Of clsFirewallListItem)
                Get
                    Return m_FirewallList
                End Get
                Set(ByVal value As List(Of clsFirewallListItem))
                    m_FirewallList = value
                End Set
            End Property

            Public Property AllowList() As List(Of clsAllowListItem)
                Get
                    Return m_allowlist
                End Get
                Set(ByVal value As List(Of clsAllowListItem))
                    m_allowlist = value
                End Set
            End Property

            Public Property BlockList() As List(Of clsBlockListItem)
                Get
                    Return m_BlockList
                End Get
                Set(ByVal value As List(Of clsBlockListItem))
                    m_BlockList = value
                End Set
            End Property

            Public Property WhiteList() As List(Of clsWhiteListItem)
                Get
                    Return m_WhiteList
                End Get
                Set(ByVal value As List(Of clsWhiteListItem))
                    m_WhiteList = value
                End Set
            End Property

            Public Property ActionsList() As List(Of clsActionListItem)
                Get
                    Return m_ActionsList
                End Get
                Set(ByVal value As List(Of clsActionListItem))
                    m_ActionsList = value
                End Set
            End Property

            Public Property SettingsList() As List(Of clsSettingListItem)
                Get
                    Return m_SettingsList
                End Get
                Set(ByVal value As List(Of clsSettingListItem))
                    m_SettingsList = value
                End Set
            End Property

            ''' <summary>
            ''' The application data that owns this policy, set through SetRefToApplicationData; the
            ''' edit functions use it to raise ChangesNeedSaving on its policies and to reach its
            ''' debug log.
            ''' </summary>
            Private m_ReferenceToApplicationData As clsApplicationData

#Region "functions"
            ''' <summary>
            ''' Looks only at the first character, so "&lt;Default" counts as a default policy here
            ''' even though PolicyIsDefaultGroupPolicy gives False for it. An empty or Nothing name
            ''' makes Substring(0, 1) throw; the exception is caught and the function gives False.
            ''' </summary>
            Public Function IsDefaultPolicy() As Boolean
                Try
                    If (m_PolicyName.Substring(0, 1) = "<") Then
                        Return True
                    End If
                Catch ex As Exception
                End Try
                Return False
            End Function

            ''' <summary>
            ''' Returns the policy object as XML text from clsXMLSerialise, the counterpart of the
            ''' DeSerialise calls used on single items below.
            ''' </summary>
            Public Function GetPolicyAsString() As String
                Return clsXMLSerialise.Serialise(Me)
            End Function
#End Region

#Region "Whitelist"
            ''' <summary>
            ''' Adds a whitelist item given as XML text and returns True only when it was added. A
            ''' name already in the list returns False with no change. Any exception is written to
            ''' the debug log and the function falls through to its default return of False.
            ''' </summary>
            Public Function AddWhiteListItem(ByVal pSerialisedWhiteListItem As String) As Boolean
                Try
                    ' The new instance only supplies the type for DeSerialise and is replaced by
                    ' the deserialised item on the next line.
                    Dim m_temp As New clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem
                    m_temp = clsXMLSerialise.DeSerialise(pSerialisedWhiteListItem, m_temp.GetType)
                    ' The reference is attached before the item enters the list, so the item
                    ' already carries the shared application data when it is stored.
                    m_temp.SetRefToApplicationData(m_ReferenceToApplicationData)

                    ' Duplicates are judged by ItemName alone: any index above -1 means an item of
                    ' that name is already present.
                    Dim m_ID As Integer = GetIDforWhiteListItem(m_temp.ItemName)
                    If m_ID > -1 Then
                        Return False
                    End If

                    m_WhiteList.Add(m_temp)
                    ' Appending and then sorting keeps the list in name order. For example, adding
                    ' "beta" to ["Alpha", "Gamma"] gives ["Alpha", "beta", "Gamma"], because the
                    ' comparison ignores case.
                    Dim FoldersComparison As Comparison(Of clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem) = AddressOf SortWhitelistItem
                    m_WhiteList.Sort(FoldersComparison)
                    FoldersComparison = Nothing
                    m_temp = Nothing

                    ' Flags the owner's policies as having unsaved changes, which requires
                    ' SetRefToApplicationData to have run first.
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    ' Logging is skipped when there is no owner and is wrapped in its own Try, so
                    ' a failure while logging cannot escape the function.
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Removes a whitelist item identified either by full XML text or by its bare name,
            ''' returning True only when a matching name was found and removed.
            ''' </summary>
            Public Function RemoveWhiteListItem(ByVal pSerialisedItem As String) As Boolean
                Try
                    Dim m_Temp As New clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem
                    Dim TempItemName As String = String.Empty
                    Try
                        ' Input containing an XML declaration, matched with case ignored, is
                        ' deserialised to read ItemName; anything else, such as "Reports", is
                        ' taken as the name itself.
                        If pSerialisedItem.IndexOf("<?xml version=", StringComparison.OrdinalIgnoreCase) > -1 Then
                            m_Temp = clsXMLSerialise.DeSerialise(pSerialisedItem, m_Temp.GetType)
                            TempItemName = m_Temp.ItemName
                        Else
                            TempItemName = pSerialisedItem
                        End If
                    Catch ex As Exception
                        ' If the XML cannot be read, the whole input string is tried as the name
                        ' instead.
                        TempItemName = pSerialisedItem
                    End Try

                    ' -1 from the lookup means no item has this name, so nothing is removed and
                    ' False is returned.
                    Dim m_ID As Integer = GetIDforWhiteListItem(TempItemName)
                    If m_ID = -1 Then
                        Return False
                    End If
                    ' RemoveAt leaves the remaining entries in their sorted order, so no re-sort
                    ' follows.
                    m_WhiteList.RemoveAt(m_ID)

                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Replaces an existing whitelist item with a new version, both given as XML text, and
            ''' returns True on success. The old item's name locates the entry to replace, and the
            ''' new item's name must not belong to a different entry.
            ''' </summary>
            Public Function EditWhitelistItem(ByVal pSerialisedOldWhitelistItem As String, ByVal pSerialisedNewWhitelistItem As String) As Boolean
                Try
                    Dim m_oldItem As New clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem
                    m_oldItem = clsXMLSerialise.DeSerialise(pSerialisedOldWhitelistItem, m_oldItem.GetType)
                    Dim m_newItem As New clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem
                    m_newItem = clsXMLSerialise.DeSerialise(pSerialisedNewWhitelistItem, m_newItem.GetType)
                    ' Both names are looked up in the current list before anything changes, so
                    ' both indexes refer to the same state.
                    Dim m_OldID As Integer = GetIDforWhiteListItem(m_oldItem.ItemName)
                    Dim m_NewID As Integer = GetIDforWhiteListItem(m_newItem.ItemName)

                    ' Allowed when the old name exists and the new name is either absent (a
                    ' rename) or points at the same entry (same name, other fields changed). With
                    ' ["Alpha", "Beta"], editing Alpha into "Gamma" gives 0 and -1 and proceeds,
                    ' and Alpha into Alpha gives 0 and 0 and proceeds. Alpha into Beta gives 0 and
                    ' 1 and returns False, so no two entries end up sharing a name.
                    If (m_OldID > -1 And m_NewID = -1) Or (m_OldID > -1 And m_NewID = m_OldID) Then
                        ' The new XML is deserialised again, with the type taken from the entry
                        ' being replaced, and the result overwrites that slot; m_newItem above
                        ' only served for the name check.
                        m_WhiteList(m_OldID) = clsXMLSerialise.DeSerialise(pSerialisedNewWhitelistItem, m_WhiteList(m_OldID).GetType)
                        ' The freshly deserialised object has no owner reference yet, so it is
                        ' attached here before sorting.
                        m_WhiteList(m_OldID).SetRefToApplicationData(m_ReferenceToApplicationData)

                        ' A renamed item may belong elsewhere in name order, so the list is sorted
                        ' again.
                        Dim FoldersComparison As Comparison(Of clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem) = AddressOf SortWhitelistItem
                        m_WhiteList.Sort(FoldersComparison)
                        FoldersComparison = Nothing

                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    End If
                    Return False
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Comparison used by List.Sort for the whitelist. Nothing entries sort before any item
            ''' and two Nothing entries are equal; otherwise names are compared with case ignored,
            ''' so "alpha" and "Alpha" compare as 0. If anything throws, the error is logged and the
            ''' function returns its default of 0.
            ''' </summary>
            Private Function SortWhitelistItem(x As clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem, y As clsApplicationData.clsPolicies.clsPolicy.clsWhiteListItem) As Integer
                Try
                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else
                            Return String.Compare(x.ItemName, y.ItemName, True)
                        End If
                    End If
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function
#End Region

#Region "BlockList"
            ''' <summary>
            ''' Adds a blocked item from XML text by the same steps as AddWhiteListItem:
            ''' deserialise, attach the owner, reject a name already present with False, append,
            ''' re-sort by name and flag unsaved changes. Exceptions are logged and give False.
            ''' </summary>
            Public Function AddBlockedItem(ByVal pSerialisedBlockedItem As String) As Boolean
                Try

                    Dim m_temp As New clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem
                    m_temp = clsXMLSerialise.DeSerialise(pSerialisedBlockedItem, m_temp.GetType)
                    m_temp.SetRefToApplicationData(m_ReferenceToApplicationData)

                    Dim m_ID As Integer = GetIDforBlockedItem(m_temp.ItemName)
                    If m_ID > -1 Then
                        Return False
                    End If

                    m_BlockList.Add(m_temp)
                    Dim FoldersComparison As Comparison(Of clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem) = AddressOf SortBlockListItem
                    m_BlockList.Sort(FoldersComparison)
                    FoldersComparison = Nothing
                    m_temp = Nothing

                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Removes a blocked item by full XML text or bare name, on the same rules as
            ''' RemoveWhiteListItem, and returns True only when an item of that name was removed.
            ''' </summary>
            Public Function RemoveBlockedItem(ByVal pSerialisedItem As String) As Boolean
                Try
                    Dim m_Temp As New clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem
                    Dim TempItemName As String = String.Empty
                    Try
                        ' XML is recognised by its declaration; text without one, or XML that
                        ' fails to deserialise, is used directly as the item name.
                        If pSerialisedItem.IndexOf("<?xml version=", StringComparison.OrdinalIgnoreCase) > -1 Then
                            m_Temp = clsXMLSerialise.DeSerialise(pSerialisedItem, m_Temp.GetType)
                            TempItemName = m_Temp.ItemName
                        Else
                            TempItemName = pSerialisedItem
                        End If
                    Catch ex As Exception
                        TempItemName = pSerialisedItem
                    End Try

                    Dim m_ID As Integer = GetIDforBlockedItem(TempItemName)
                    If m_ID = -1 Then
                        Return False
                    End If
                    m_BlockList.RemoveAt(m_ID)

                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Edits a blocked item by the same rule as EditWhitelistItem: the old name must exist,
            ''' and the new name must be unused or belong to that same entry.
            ''' </summary>
            Public Function EditBlockedItem(ByVal pSerialisedOldItem As String, ByVal pSerialisedNewItem As String) As Boolean
                Try
                    Dim m_oldItem As New clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem
                    m_oldItem = clsXMLSerialise.DeSerialise(pSerialisedOldItem, m_oldItem.GetType)
                    Dim m_newItem As New clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem
                    m_newItem = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_newItem.GetType)
                    Dim m_OldID As Integer = GetIDforBlockedItem(m_oldItem.ItemName)
                    Dim m_NewID As Integer = GetIDforBlockedItem(m_newItem.ItemName)

                    ' With ["Ads", "Games"], renaming Ads to "Chat" passes with 0 and -1, while
                    ' renaming Ads to "Games" gives 0 and 1 and leaves the list unchanged.
                    If (m_OldID > -1 And m_NewID = -1) Or (m_OldID > -1 And m_NewID = m_OldID) Then
                        m_BlockList(m_OldID) = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_BlockList(m_OldID).GetType)
                        m_BlockList(m_OldID).SetRefToApplicationData(m_ReferenceToApplicationData)

                        Dim FoldersComparison As Comparison(Of clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem) = AddressOf SortBlockListItem
                        m_BlockList.Sort(FoldersComparison)
                        FoldersComparison = Nothing

                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    End If
                    Return False
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Replaces the whole block list from text decoded by clsUtils.DecodeFromBase64; an
            ''' empty decoded string returns False and keeps the current list. There is no Try here,
            ''' so exceptions from decoding or deserialising reach the caller. The new items keep
            ''' the order found in the text and carry no owner reference until
            ''' SetRefToApplicationData runs.
            ''' </summary>
            Public Function ReplaceBlockList(ByVal compressedAndSerialisedList As String) As Boolean
                Dim MySerialisedBlockList As String = ApplicationDataDLL.clsUtils.DecodeFromBase64(compressedAndSerialisedList)
                If MySerialisedBlockList.Length = 0 Then
                    Return False
                End If
                ' The target type is read from the current BlockList, so the existing list must
                ' not be Nothing when this runs; the setter then swaps in the deserialised list.
                BlockList = clsXMLSerialise.DeSerialise(MySerialisedBlockList, BlockList.GetType)
                Return True
            End Function

            ''' <summary>
            ''' Same ordering as SortWhitelistItem, for block-list items: Nothing first, then names
            ''' compared with case ignored, and 0 if an exception is caught.
            ''' </summary>
            Private Function SortBlockListItem(x As clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem, y As clsApplicationData.clsPolicies.clsPolicy.clsBlockListItem) As Integer
                Try
                    If x Is Nothing Then
                        If y Is Nothing Then
                            Return 0
                        Else
                            Return -1
                        End If
                    Else
                        If y Is Nothing Then
                            Return 1
                        Else
                            Return String.Compare(x.ItemName, y.ItemName, True)
                        End If
                    End If
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function
#End Region

#Region "AllowList"
            ''' <summary>
            ''' Adds an allowed item from XML text by the same steps as the other Add functions. A
            ''' name already in the allow list returns False, and any exception is logged and gives
            ''' False.
            ''' </summary>
            Public Function AddAllowedItem(ByVal pSerialisedItem As String) As Boolean
                Try

                    Dim m_temp As New clsApplicationData.clsPolicies.clsPolicy.clsAllowListItem
                    m_temp = clsXMLSerialise.DeSerialise(pSerialisedItem, m_temp.GetType)
                    m_temp.SetRefToApplicationData(m_ReferenceToApplicationData)

                    ' Only a result of -1, meaning no item has this name, lets the item be
                    ' appended.
                    Dim m_ID As Integer = GetIDforAllowedItem(m_temp.ItemName)
                    If m_ID > -1 Then
                        Return False
                    End If

                    m_allowlist.Add(m_temp)
                    ' The list is re-sorted with SortAllowListItem after each add, as the white
                    ' and block lists are with their own comparisons.
                    Dim FoldersComparison As Comparison(Of clsApplicationData.clsPolicies.clsPolicy.clsAllowListItem) = AddressOf SortAllowListItem
                    m_allowlist.Sort(FoldersComparison)
                    FoldersComparison = Nothing
                    m_temp = Nothing

                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Removes an allowed item given either as XML text or as a bare name, and returns True
            ''' only when an item of that name existed and was removed.
            ''' </summary>
            Public Function RemoveAlloweditem(ByVal pSerialisedItem As String) As Boolean
                Try

                    Dim m_Temp As New clsApplicationData.clsPolicies.clsPolicy.clsAllowListItem
                    Dim TempItemName As String = String.Empty
                    Try
                        ' Same detection as the other Remove functions: a case-insensitive search
                        ' for the XML declaration decides whether to deserialise or to use the
                        ' text as the name.
                        If pSerialisedItem.IndexOf("<?xml version=", StringComparison.OrdinalIgnoreCase) > -1 Then
                            m_Temp = clsXMLSerialise.DeSerialise(pSerialisedItem, m_Temp.GetType)
                            TempItemName = m_Temp.ItemName
                        Else
                            TempItemName = pSerialisedItem
                        End If
                    Catch ex As Exception
                        TempItemName = pSerialisedItem
                    End Try

                    Dim m_ID As Integer = GetIDforAllowedItem(TempItemName)
                    If m_ID = -1 Then
                        Return False
                    End If
                    m_allowlist.RemoveAt(m_ID)

                    ' The flag is raised only after a successful removal; a missing name returns
                    ' False above without touching it.
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True

                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function

            ''' <summary>
            ''' Edits an allowed item by the shared rule: the old name must exist, and the new name
            ''' must either be unused or match the entry being edited. Otherwise False is returned
            ''' and the list is unchanged.
            ''' </summary>
            Public Function EditAllowedItem(ByVal pSerialisedOldItem As String, ByVal pSerialisedNewItem As String) As Boolean
                Try
                    Dim m_oldItem As New clsApplicationData.clsPolicies.clsPolicy.clsAllowListItem
                    m_oldItem = clsXMLSerialise.DeSerialise(pSerialisedOldItem, m_oldItem.GetType)
                    Dim m_newItem As New clsApplicationData.clsPolicies.clsPolicy.clsAllowListItem
                    m_newItem = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_newItem.GetType)
                    Dim m_OldID As Integer = GetIDforAllowedItem(m_oldItem.ItemName)
                    Dim m_NewID As Integer = GetIDforAllowedItem(m_newItem.ItemName)

                    ' For example, with ["Mail", "News"], changing Mail's other fields while
                    ' keeping its name gives 0 and 0 and goes ahead, whereas renaming Mail to
                    ' "News" gives 0 and 1 and is refused.
                    If (m_OldID > -1 And m_NewID = -1) Or (m_OldID > -1 And m_NewID = m_OldID) Then
                        ' The stored entry is a fresh object deserialised from the new XML, not
                        ' m_newItem, and it gets the owner reference on the next line before the
                        ' list is re-sorted.
                        m_allowlist(m_OldID) = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_allowlist(m_OldID).GetType)
                        m_allowlist(m_OldID).SetRefToApplicationData(m_ReferenceToApplicationData)

                        Dim FoldersComparison As Comparison(Of clsApplicationData.clsPolicies.clsPolicy.clsAllowListItem) = AddressOf SortAllowListItem
                        m_allowlist.Sort(FoldersComparison)
                        FoldersComparison = Nothing

                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    End If
                    Return False
                Catch ex As Exception
                    Try
                        If m_ReferenceToApplicationData Is Nothing = False Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch
                    End Try
                End Try
            End Function
#End Region

        End Class

    End Class

End Class
