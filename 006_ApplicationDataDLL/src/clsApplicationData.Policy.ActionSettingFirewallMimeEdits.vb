' Edits a policy's action, setting, firewall and MIME lists using XML-serialised items, and looks
' up block, allow and white list entries by name. Each Add, Remove and Edit method deserialises
' its argument with clsXMLSerialise and finds the matching position with a GetIDfor lookup, which
' the code treats as reporting -1 for no match. It then changes the list and sets
' ChangesNeedSaving on the policies object reached through m_ReferenceToApplicationData. The
' firewall and MIME lists are re-sorted with the private comparers after every add or edit, while
' the action and setting lists keep insertion order. Every method catches its own exceptions and
' logs them when the application data reference is set; it then falls through to its type's
' default (False or 0) unless it returns -1 explicitly.
Option Compare Text

Imports Newtonsoft.Json
Partial Public Class clsApplicationData



    Partial Public Class clsPolicies

        Partial Public Class clsPolicy

            ''' <summary>
            ''' Has the Comparison(Of clsAllowListItem) shape that List.Sort accepts. A null item
            ''' sorts before any non-null item. Two non-null items are ordered by ItemName ignoring
            ''' case, so "Chat" and "chat" compare as 0 and "apple" sorts before "Banana".
            ''' </summary>
            Private Function SortAllowListItem(x As clsAllowListItem, y As clsAllowListItem) As Integer

                Try

                    If x Is Nothing Then
                        If y Is Nothing Then
                            ' If x is null and y is null, they're
                            ' equal. 
                            Return 0
                        Else
                            ' If x is null and y is not null, y
                            ' is greater. 
                            Return -1
                        End If
                    Else
                        ' If x is not null...
                        '
                        If y Is Nothing Then
                            ' ...and y is null, x is greater.
                            Return 1
                        Else
                            ' ...and y is not null, compare the 
                            ' item names (not case sensitive).
                            Return String.Compare(x.ItemName, y.ItemName, True)
                        End If
                    End If

                Catch ex As Exception
                    ' The inner Try stops a failure while logging from escaping the comparer. The
                    ' function then ends without a Return, so a throwing comparison yields 0 and
                    ' the two items are treated as equal.
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Adds an action unless a stored action already has the same ActionType,
            ''' PerformActionAt and PerformActionUntil. Returns True after adding. Returns False on
            ''' a duplicate or on any exception, including a pSerialisedItem that cannot be
            ''' deserialised.
            ''' </summary>
            Public Function AddActionItem(pSerialisedItem As String) As Boolean
                Try
                    Dim NewActionItem As New clsActionListItem
                    ' The New instance only supplies the target type for deserialisation, and the
                    ' variable is then replaced by the deserialised object.
                    NewActionItem = clsXMLSerialise.DeSerialise(pSerialisedItem, NewActionItem.GetType())
                    ' The reference is set before the item is stored, so the stored object already
                    ' points at the same application data as the policy.
                    NewActionItem.SetRefToApplicationData(m_ReferenceToApplicationData)

                    Dim intCount As Integer = GetIDforActionItem(NewActionItem.ActionType, NewActionItem.PerformActionAt, NewActionItem.PerformActionUntil)

                    ' Return Nothing in a Boolean function yields False, so a duplicate key leaves
                    ' the list and the save flag unchanged.
                    If intCount > -1 Then
                        'Action item already exists
                        Return Nothing
                    End If

                    ' Appended at the end; the action list is not re-sorted by this method.
                    m_ActionsList.Add(NewActionItem)
                    NewActionItem = Nothing
                    ' The dirty flag lives on the shared policies object, not on this policy, so
                    ' any change to any policy sets the same flag.
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Only ActionType, PerformActionAt and PerformActionUntil of the deserialised argument
            ''' are used to find the stored action. Other fields may differ from the stored copy and
            ''' the removal still happens. Returns False when nothing matches or on any exception.
            ''' </summary>
            Public Function RemoveActionItem(pSerialisedItem As String) As Boolean
                Try
                    Dim RemoveNewActionItem As New clsActionListItem
                    RemoveNewActionItem = clsXMLSerialise.DeSerialise(pSerialisedItem, RemoveNewActionItem.GetType())

                    Dim intCount As Integer = GetIDforActionItem(RemoveNewActionItem.ActionType, RemoveNewActionItem.PerformActionAt, RemoveNewActionItem.PerformActionUntil)

                    If intCount = -1 Then
                        'Action item doesn't exist or unable to get Action Item
                        Return Nothing
                    End If

                    ' The index from the lookup is used directly, which relies on the list not
                    ' changing between the lookup and this call.
                    m_ActionsList.RemoveAt(intCount)
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Replaces a stored action, found by the old item's three key fields, with the new
            ''' item. The new key must be either absent from the list or resolve to the same index
            ''' as the old one. That allows edits to fields outside the key, and key changes that do
            ''' not collide with another entry, but never creates two entries with one key.
            ''' </summary>
            Public Function EditActionItem(pSerialisedOldItem As String, pSerialisedNewItem As String) As Boolean
                Try
                    Dim OldItem As New clsActionListItem
                    OldItem = clsXMLSerialise.DeSerialise(pSerialisedOldItem, OldItem.GetType)
                    Dim NewItem As New clsActionListItem
                    NewItem = clsXMLSerialise.DeSerialise(pSerialisedNewItem, NewItem.GetType)

                    Dim intCountOld As Integer = GetIDforActionItem(OldItem.ActionType, OldItem.PerformActionAt, OldItem.PerformActionUntil)

                    Dim intCountNew As Integer = GetIDforActionItem(NewItem.ActionType, NewItem.PerformActionAt, NewItem.PerformActionUntil)

                    ' And binds tighter than Or, so this reads (old found And new absent) Or (old
                    ' found And new at the same index). Example: old at 2 and new -1 replaces; old
                    ' 2 and new 2 replaces in place; old 2 and new 5 returns False; old -1 always
                    ' returns False. Both sides of each And are evaluated, which only compares
                    ' integers here.
                    If intCountOld > -1 And intCountNew = -1 Or intCountOld > -1 And intCountNew = intCountOld Then
                        'Replace the old item with the new item
                        m_ActionsList.Item(intCountOld) = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_ActionsList.Item(intCountOld).GetType)
                        ' The stored replacement is a second deserialisation of
                        ' pSerialisedNewItem, using the stored item's runtime type, so it is a
                        ' different object from NewItem and needs its own application data
                        ' reference.
                        m_ActionsList.Item(intCountOld).SetRefToApplicationData(m_ReferenceToApplicationData)
                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Orders action items by PerformActionAt ascending, with nulls first. Example:
            ''' PerformActionAt 5 against 3 returns 1, and 3 against 5 returns -1. Items with equal
            ''' PerformActionAt compare as 0 whatever their ActionType or PerformActionUntil.
            ''' </summary>
            Private Function SortActionListItem(x As clsActionListItem, y As clsActionListItem) As Integer
                Try

                    If x Is Nothing Then
                        If y Is Nothing Then
                            ' If x is null and y is null, they're
                            ' equal. 
                            Return 0
                        Else
                            ' If x is null and y is not null, y
                            ' is greater. 
                            Return -1
                        End If
                    Else
                        ' If x is not null...
                        '
                        If y Is Nothing Then
                            ' ...and y is null, x is greater.
                            Return 1
                        Else
                            ' Equality is checked first so that the > test below only has to
                            ' separate the two unequal cases.
                            If x.PerformActionAt = y.PerformActionAt Then
                                'Action Items are equal
                                Return 0
                            Else
                                If x.PerformActionAt > y.PerformActionAt Then
                                    'Action Item 1 is greater
                                    Return 1
                                Else
                                    'Action Item 2 is greater
                                    Return -1
                                End If
                            End If

                        End If
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Adds a setting only when no stored setting has the same SettingType, so this path
            ''' keeps at most one entry per SettingType. Returns False on a duplicate or on any
            ''' exception; the list is not re-sorted.
            ''' </summary>
            Public Function AddSettingItem(pSerialisedItem As String) As Boolean
                Try
                    Dim NewSettingItem As New clsSettingListItem
                    NewSettingItem = clsXMLSerialise.DeSerialise(pSerialisedItem, NewSettingItem.GetType())
                    NewSettingItem.SetRefToApplicationData(m_ReferenceToApplicationData)

                    ' SettingType alone is the key, so two settings of the same type but different
                    ' values count as duplicates.
                    Dim intCount As Integer = GetIDforSettingListItem(NewSettingItem.SettingType)

                    If intCount > -1 Then
                        'Setting item already exists
                        Return Nothing
                    End If

                    m_SettingsList.Add(NewSettingItem)
                    NewSettingItem = Nothing
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Finds the stored setting by the deserialised argument's SettingType only, so the
            ''' argument's value need not match the stored one. Returns False when no setting of
            ''' that type exists or on any exception.
            ''' </summary>
            Public Function RemoveSettingItem(pSerialisedItem As String) As Boolean
                Try
                    Dim SettingItemToRemove As New clsSettingListItem
                    SettingItemToRemove = clsXMLSerialise.DeSerialise(pSerialisedItem, SettingItemToRemove.GetType())

                    Dim intCount As Integer = GetIDforSettingListItem(SettingItemToRemove.SettingType)

                    If intCount = -1 Then
                        'Setting item doesn't exist or unable to get Setting Item
                        Return Nothing
                    End If

                    ' Removes the single entry at the looked-up index; Add keeps SettingType
                    ' unique, so no other entry of that type is left behind.
                    m_SettingsList.RemoveAt(intCount)
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Replaces the stored setting whose SettingType matches the old item. Example: old
            ''' type A at index 0 and new type B not stored, replace; new type A again, replace in
            ''' place; new type B already at index 3, return False so two entries never share a
            ''' type.
            ''' </summary>
            Public Function EditSettingItem(pSerialisedOldItem As String, pSerialisedNewItem As String) As Boolean
                Try
                    Dim OldItem As New clsSettingListItem
                    OldItem = clsXMLSerialise.DeSerialise(pSerialisedOldItem, OldItem.GetType)
                    Dim NewItem As New clsSettingListItem
                    NewItem = clsXMLSerialise.DeSerialise(pSerialisedNewItem, NewItem.GetType)

                    Dim intCountOld As Integer = GetIDforSettingListItem(OldItem.SettingType)

                    Dim intCountNew As Integer = GetIDforSettingListItem(NewItem.SettingType)

                    If intCountOld > -1 And intCountNew = -1 Or intCountOld > -1 And intCountNew = intCountOld Then
                        'Replace the old item with the new item
                        m_SettingsList.Item(intCountOld) = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_SettingsList.Item(intCountOld).GetType)
                        ' The replacement is deserialised again from pSerialisedNewItem, so it is
                        ' a new object that needs the application data reference set on it.
                        m_SettingsList.Item(intCountOld).SetRefToApplicationData(m_ReferenceToApplicationData)
                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Adds a firewall item unless one with the same ApplicationName, WebsiteAddress and
            ''' Port is stored. Returns True after adding and sorting, and False on a duplicate or
            ''' on any exception.
            ''' </summary>
            Public Function AddFirewallItem(pSerialisedItem As String) As Boolean
                Try
                    Dim NewActionItem As New clsFirewallListItem
                    NewActionItem = clsXMLSerialise.DeSerialise(pSerialisedItem, NewActionItem.GetType())
                    NewActionItem.SetRefToApplicationData(m_ReferenceToApplicationData)

                    ' Two items for the same application differing only in Port or WebsiteAddress
                    ' are separate keys and can both be stored.
                    Dim intCount As Integer = GetIDforFirewallListItem(NewActionItem.ApplicationName, NewActionItem.WebsiteAddress, NewActionItem.Port)

                    If intCount > -1 Then
                        'Firewall item already exists
                        Return Nothing
                    End If

                    m_FirewallList.Add(NewActionItem)
                    NewActionItem = Nothing

                    'Sort the list by application name
                    Dim Firewallcomparison As Comparison(Of clsFirewallListItem) = AddressOf SortFirewallListItem
                    ' Sorting after every add keeps the list ordered by ApplicationName. List.Sort
                    ' is not stable, so entries sharing an application name can change their
                    ' relative order on each sort.
                    m_FirewallList.Sort(Firewallcomparison)
                    Firewallcomparison = Nothing

                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Finds the stored item by ApplicationName, WebsiteAddress and Port of the
            ''' deserialised argument. Returns False when none matches or on any exception.
            ''' </summary>
            Public Function RemoveFirewallItem(pSerialisedItem As String) As Boolean
                Try
                    Dim RemoveNewFirewallItem As New clsFirewallListItem
                    RemoveNewFirewallItem = clsXMLSerialise.DeSerialise(pSerialisedItem, RemoveNewFirewallItem.GetType())

                    Dim intCount As Integer = GetIDforFirewallListItem(RemoveNewFirewallItem.ApplicationName, RemoveNewFirewallItem.WebsiteAddress, RemoveNewFirewallItem.Port)

                    If intCount = -1 Then
                        'Firewall item doesn't exist

                        Return Nothing
                    End If

                    ' No sort happens between lookup and removal, so the index is still valid.
                    ' Removing one entry leaves the rest in sorted order, so no re-sort is needed.
                    m_FirewallList.RemoveAt(intCount)
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function


            ''' <summary>
            ''' Same replacement rule as the other Edit methods, keyed by ApplicationName,
            ''' WebsiteAddress and Port. Example: changing only the Port to one not yet stored for
            ''' that application and address passes, because the new key looks up as -1.
            ''' </summary>
            Public Function EditFirewallItem(pSerialisedOldItem As String, pSerialisedNewItem As String) As Boolean
                Try
                    Dim OldItem As New clsFirewallListItem
                    OldItem = clsXMLSerialise.DeSerialise(pSerialisedOldItem, OldItem.GetType)
                    Dim NewItem As New clsFirewallListItem
                    NewItem = clsXMLSerialise.DeSerialise(pSerialisedNewItem, NewItem.GetType)

                    Dim intCountOld As Integer = GetIDforFirewallListItem(OldItem.ApplicationName, OldItem.WebsiteAddress, OldItem.Port)

                    ' This lookup runs on the list before replacement, so a new key equal to the
                    ' old key returns intCountOld and is allowed.
                    Dim intCountNew As Integer = GetIDforFirewallListItem(NewItem.ApplicationName, NewItem.WebsiteAddress, NewItem.Port)

                    If intCountOld > -1 And intCountNew = -1 Or intCountOld > -1 And intCountNew = intCountOld Then
                        'Replace the old item with the new item
                        m_FirewallList.Item(intCountOld) = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_FirewallList.Item(intCountOld).GetType)
                        ' The replacement is a fresh deserialisation of pSerialisedNewItem, so it
                        ' must be given the application data reference here.
                        m_FirewallList.Item(intCountOld).SetRefToApplicationData(m_ReferenceToApplicationData)

                        'Sort the list by application name
                        Dim Firewallcomparison As Comparison(Of clsFirewallListItem) = AddressOf SortFirewallListItem
                        ' A re-sort is needed because the replacement may carry a different
                        ' ApplicationName and would otherwise stay at the old item's position.
                        m_FirewallList.Sort(Firewallcomparison)
                        Firewallcomparison = Nothing

                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Orders firewall items by ApplicationName with nulls first. The = and &gt; operators
            ''' ignore case only because of Option Compare Text at the top of the file. Example:
            ''' under text comparison "alpha" sorts before "Zeta". Under binary comparison "Zeta"
            ''' would come first, because "Z" has a lower character code than "a".
            ''' </summary>
            Private Function SortFirewallListItem(x As clsFirewallListItem, y As clsFirewallListItem) As Integer
                Try

                    If x Is Nothing Then
                        If y Is Nothing Then
                            ' If x is null and y is null, they're
                            ' equal. 
                            Return 0
                        Else
                            ' If x is null and y is not null, y
                            ' is greater. 
                            Return -1
                        End If
                    Else
                        ' If x is not null...
                        '
                        If y Is Nothing Then
                            ' ...and y is null, x is greater.
                            Return 1
                        Else
                            ' ...and y is not null, so we compare the Application Names
                            ' (not case sensitive)

                            If x.ApplicationName = y.ApplicationName Then
                                ' Equal names, such as "Browser" and "browser" under text
                                ' comparison, give 0 and leave the order between those entries to
                                ' List.Sort.
                                Return 0
                            Else
                                ' Reached only with unequal names, so the result is strictly 1 or
                                ' -1.
                                If (x.ApplicationName > y.ApplicationName) Then
                                    Return 1
                                Else
                                    Return -1
                                End If
                            End If

                        End If
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Adds a MIME item unless one with the same MimeType, found by GetIDforMimeListItem,
            ''' is stored. It then re-sorts the list by MimeType. Returns False on a duplicate or on
            ''' any exception.
            ''' </summary>
            Public Function AddMimeItem(pSerialisedItem As String) As Boolean
                Try
                    Dim NewActionItem As New clsMimeListItem
                    NewActionItem = clsXMLSerialise.DeSerialise(pSerialisedItem, NewActionItem.GetType())
                    NewActionItem.SetRefToApplicationData(m_ReferenceToApplicationData)

                    Dim intCount As Integer = GetIDforMimeListItem(NewActionItem.MimeType)

                    If intCount > -1 Then
                        'MIME item already exists
                        Return Nothing
                    End If

                    m_MimeList.Add(NewActionItem)
                    NewActionItem = Nothing

                    'Sort the list by MIME type
                    Dim Mimecomparison As Comparison(Of clsMimeListItem) = AddressOf SortMimeListItem
                    ' Keeps the MIME list ordered after every addition, so the new item does not
                    ' stay at the end.
                    m_MimeList.Sort(Mimecomparison)
                    Mimecomparison = Nothing

                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Finds the stored entry by the argument's MimeType only. Returns False when none
            ''' matches or on any exception.
            ''' </summary>
            Public Function RemoveMimeItem(pSerialisedItem As String) As Boolean
                Try
                    Dim RemoveNewMimeItem As New clsMimeListItem
                    RemoveNewMimeItem = clsXMLSerialise.DeSerialise(pSerialisedItem, RemoveNewMimeItem.GetType())

                    Dim intCount As Integer = GetIDforMimeListItem(RemoveNewMimeItem.MimeType)

                    If intCount = -1 Then
                        'MIME item doesn't exist

                        Return Nothing
                    End If

                    ' Removing one entry from a sorted list leaves it sorted, so no re-sort
                    ' follows.
                    m_MimeList.RemoveAt(intCount)
                    m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True

                    Return True
                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Same replacement rule as the other Edit methods, keyed by MimeType. Example:
            ''' renaming one stored type to a type that no other entry has passes; renaming it to a
            ''' type held by another entry returns False.
            ''' </summary>
            Public Function EditMimeItem(pSerialisedOldItem As String, pSerialisedNewItem As String) As Boolean
                Try
                    Dim OldItem As New clsMimeListItem
                    OldItem = clsXMLSerialise.DeSerialise(pSerialisedOldItem, OldItem.GetType)
                    Dim NewItem As New clsMimeListItem
                    NewItem = clsXMLSerialise.DeSerialise(pSerialisedNewItem, NewItem.GetType)

                    Dim intCountOld As Integer = GetIDforMimeListItem(OldItem.MimeType)

                    Dim intCountNew As Integer = GetIDforMimeListItem(NewItem.MimeType)

                    If intCountOld > -1 And intCountNew = -1 Or intCountOld > -1 And intCountNew = intCountOld Then
                        'Replace the old item with the new item
                        m_MimeList.Item(intCountOld) = clsXMLSerialise.DeSerialise(pSerialisedNewItem, m_MimeList.Item(intCountOld).GetType)
                        ' The stored replacement is a second deserialisation of
                        ' pSerialisedNewItem, so it needs its own application data reference.
                        m_MimeList.Item(intCountOld).SetRefToApplicationData(m_ReferenceToApplicationData)

                        'Sort the list by MIME type
                        Dim Firewallcomparison As Comparison(Of clsMimeListItem) = AddressOf SortMimeListItem
                        ' Re-sorted because a changed MimeType may belong at a different position.
                        m_MimeList.Sort(Firewallcomparison)
                        Firewallcomparison = Nothing

                        m_ReferenceToApplicationData.m_Policies.ChangesNeedSaving = True
                        Return True
                    Else
                        Return False
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Orders MIME items by MimeType with nulls first. String.Compare with ignoreCase True
            ''' uses the current culture, so "text/HTML" and "text/html" compare as 0.
            ''' </summary>
            Private Function SortMimeListItem(x As clsMimeListItem, y As clsMimeListItem) As Integer
                Try

                    If x Is Nothing Then
                        If y Is Nothing Then
                            ' If x is null and y is null, they're
                            ' equal. 
                            Return 0
                        Else
                            ' If x is null and y is not null, y
                            ' is greater. 
                            Return -1
                        End If
                    Else
                        ' If x is not null...
                        '
                        If y Is Nothing Then
                            ' ...and y is null, x is greater.
                            Return 1
                        Else

                            'MIME type (not case sensitive)
                            Return String.Compare(x.MimeType, y.MimeType, True)

                        End If
                    End If

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                End Try

            End Function

            ''' <summary>
            ''' Scans m_BlockList from the start and returns the index of the first entry whose
            ''' ItemName equals pItemName ignoring case. Example: with names "Game" and "Chat",
            ''' passing "chat" returns 1. Returns -1 when nothing matches, when the list is empty,
            ''' or when an exception occurs.
            ''' </summary>
            Public Function GetIDforBlockedItem(pItemName As String) As Integer
                Try
                    Dim intIndexId As Integer
                    ' With an empty list the bounds run from 0 to -1, so the loop body never runs
                    ' and -1 is returned.
                    For intIndexId = 0 To m_BlockList.Count - 1
                        If String.Compare(m_BlockList(intIndexId).ItemName, pItemName, True) = 0 Then
                            Return intIndexId
                        End If
                    Next
                    Return -1

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                    ' Returns -1 after an exception, so callers get the same value as for "not
                    ' found".
                    Return -1
                End Try
            End Function

            ''' <summary>
            ''' Same first-match, case-insensitive scan as GetIDforBlockedItem, applied to
            ''' m_allowlist. Returns -1 for no match, an empty list or an exception.
            ''' </summary>
            Public Function GetIDforAllowedItem(pItemName As String) As Integer
                Try
                    Dim intIndexId As Integer
                    For intIndexId = 0 To m_allowlist.Count - 1
                        If String.Compare(m_allowlist(intIndexId).ItemName, pItemName, True) = 0 Then
                            Return intIndexId
                        End If
                    Next
                    Return -1

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                    Return -1
                End Try
            End Function

            ''' <summary>
            ''' Same first-match, case-insensitive scan applied to m_WhiteList. Returns -1 when
            ''' nothing matches, when the list is empty, or on any exception.
            ''' </summary>
            Public Function GetIDforWhiteListItem(pItemName As String) As Integer
                Try
                    Dim intIndexId As Integer
                    For intIndexId = 0 To m_WhiteList.Count - 1
                        If String.Compare(m_WhiteList(intIndexId).ItemName, pItemName, True) = 0 Then
                            Return intIndexId
                        End If
                    Next
                    Return -1

                Catch ex As Exception
                    Try
                        If Not m_ReferenceToApplicationData Is Nothing Then
                            m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                        End If
                    Catch ex2 As Exception

                    End Try

                    Return -1
                End Try
            End Function

        End Class

    End Class


End Class
