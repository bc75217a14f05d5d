' Decides whether a named resource (window caption, content, URL, file name, word, window class or
' MIME type) may be used under the policies applied to the current session, writing the verdict
' into a clsResourceQueryResult passed ByRef so every check reads and updates the same object. A
' block-list match fills the result with the blocking item's details, then asks the white-list
' policies, which can turn it back to Allowed when their priority is at least the blocking
' policy's. An allow-list check turns a default Allowed result into NotOnAllowList once any
' relevant allow entry exists, restores Allowed on a match, and otherwise falls back to the white
' list. Each list entry is matched by equality, substring or Like, and Option Compare Text makes
' Like and plain string = compare without regard to case. Exceptions are logged through the parent
' object and leave the result holding whatever was written before the error.
Option Compare Text

Imports System.Collections.Generic

Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.IO
Imports System.Management


Partial Public Class clsApplicationData

    Partial Public Class clsAppliedPolicies

#Region " Private variables "

        ''' <summary>
        ''' Parent object through which every check reaches the policy store (m_Policies), the debug
        ''' log and the MIME name table; it must be assigned before any check runs, because the main
        ''' paths use it without a Nothing test, and if it is Nothing the first lookup throws, the
        ''' catch finds no log to write to, and the result is left unchanged.
        ''' </summary>
        Private m_ReferenceToApplicationData As clsApplicationData                                  'Pointer back to the property object

#End Region

#Region " Private functions "

        ''' <summary>
        ''' Returns True when a timed setting applies at pTimeElapsedSincePolicyBecameActive, with
        ''' all three values in the same unit. The pair -1/-1 means no limit, equal bounds name one
        ''' exact moment, and otherwise the bounds form a window that includes its start and
        ''' excludes its end.
        ''' </summary>
        Private Function IsSettingEnabledNow(ByVal pTimeElapsedSincePolicyBecameActive As Integer, ByVal pPerformActionAt As Integer, _
                                             ByVal pPerformActionUntil As Integer) As Boolean
            'See if this setting is enabled now
            'added 030810
            Try
                ' Both bounds at -1 means the setting has no time limit and is always on, whatever
                ' the elapsed time.
                If pPerformActionAt = -1 And pPerformActionUntil = -1 Then
                    Return True
                End If

                ' Equal bounds mean a single moment: with At = Until = 5 the setting is on only
                ' when exactly 5 has elapsed, and off at 4 or 6.
                If pPerformActionAt = pPerformActionUntil Then
                    If pPerformActionAt = pTimeElapsedSincePolicyBecameActive Then
                        Return True
                    End If
                Else
                    ' Half-open window: with At = 10 and Until = 20, elapsed values 10 through 19
                    ' return True and 20 returns False; if Until is below At, no elapsed value
                    ' passes both tests.
                    If pTimeElapsedSincePolicyBecameActive >= pPerformActionAt And pTimeElapsedSincePolicyBecameActive < pPerformActionUntil Then
                        Return True
                    End If
                End If

            Catch ex As Exception
                ' The logging call has its own Try so that a failure while logging cannot escape
                ' the function.
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch exc As Exception

                End Try
            End Try
            ' Reached on every path that did not return True, including after a logged exception,
            ' so an error always counts as not enabled.
            Return False
        End Function

        ''' <summary>
        ''' Checks an allow-listed resource (URL or file name) against the applied allow-list
        ''' policies in list order. The first allow entry of the relevant kind changes a default
        ''' Allowed result to NotOnAllowList at Low priority; a matching entry sets it back to
        ''' Allowed and ends the scan. If no entry matched, the white list is consulted with every
        ''' category flag the caller passed.
        ''' </summary>
        Private Sub CheckAllowListPolicies(ByRef pResult As clsApplicationData.clsResourceQueryResult, ByVal pIamConsoleAndCanBypassLowAndMediumGroupPolicies As Boolean, _
                                        ByVal pResourceName As String, ByVal pCheckCaption As Boolean, ByVal pCheckContent As Boolean, _
                                        ByVal pCheckURL As Boolean, ByVal pCheckFileName As Boolean, ByVal pCheckWords As Boolean, ByVal pCheckWindowClass As Boolean)
            'The caller will have already checked this policy to see if it is blocking the resource
            'This will be called recursively, then go back up and check the matching policy priority
            'For example a resource was blocked but there may be a policy with a higher priority that allows the user to access it
            'added 031110

            Dim I As Integer
            Dim x As Integer
            Dim pPolicy As clsApplicationData.clsPolicies.clsPolicy
            ' Starts False and becomes True the first time an entry of the requested kind is seen
            ' in any policy; it makes sure the result is changed to NotOnAllowList at most once
            ' per call.
            Dim lNoRecordsOn_AllowList As Boolean
            Dim lIsMatch As Boolean

            Try
                lNoRecordsOn_AllowList = False
                lIsMatch = False

                lIsMatch = False
                ' Policies are checked in the order of m_AppliedAllowListPolicies, and the first
                ' matching entry decides, so changing that order can change which policy is
                ' credited.
                For I = 0 To m_AppliedAllowListPolicies.Count - 1

                    ' The full policy is looked up by its ID; a policy that can no longer be found
                    ' is skipped rather than treated as an error.
                    pPolicy = m_ReferenceToApplicationData.m_Policies.GetPolicyDetails("", m_AppliedAllowListPolicies.Item(I).PolicyID)

                    If pPolicy Is Nothing Then
                        'Just ignore this one, should not happen, just for safety
                        GoTo NextPolicy
                    End If
                    ' With the console bypass flag set, policies with priority below High are
                    ' ignored.
                    If pIamConsoleAndCanBypassLowAndMediumGroupPolicies = True Then
                        ' The priority tested is the one on the applied-policy entry, not a value
                        ' on the policy object, so the same policy can be skipped for one group
                        ' and honoured for another.
                        If m_AppliedAllowListPolicies.Item(I).PolicyPriority < GroupPriorityType.High Then
                            GoTo NextPolicy
                        End If
                    End If

                    ' The URL branch always ends with GoTo NextPolicy, so when pCheckURL is True
                    ' the file-name branch below is never reached for that policy, even if
                    ' pCheckFileName is also True.
                    If pCheckURL = True Then
                        'This is a URL to access
                        For x = 0 To pPolicy.AllowList.Count - 1
                            ' Cleared for each entry so that an earlier entry's match cannot carry
                            ' over.
                            lIsMatch = False
                            If pPolicy.AllowList.Item(x).AllowedWebite = AnswerType.Yes And pCheckURL = True Then
                                'Is there no records on the block list that matched before
                                'This is a tougher case, so just account for it
                                If lNoRecordsOn_AllowList = False Then
                                    ' Having any allow entry of this kind means the resource must
                                    ' be listed. An Allowed result therefore becomes
                                    ' NotOnAllowList with Low blocking priority, which lets a
                                    ' white-list policy of Low priority or higher override it
                                    ' later. A result that is already something else keeps its
                                    ' value.
                                    If pResult.Result = ResourceQueryResult.Allowed Then
                                        'Since there is no block list record defined, but there was an allow or we wouldnt be in this This
                                        'section of code, there is no reason for the reason to be Not on the Block List, the 99% case
                                        pResult.Result = ResourceQueryResult.NotOnAllowList
                                        pResult.PolicyPriorityOfBlockingPolicy = GroupPriorityType.Low
                                    End If
                                    ' Set even when the result was not Allowed, so later policies
                                    ' never try the conversion again during this call.
                                    lNoRecordsOn_AllowList = True
                                End If
                                ' An entry whose compare type has not been worked out is asked to
                                ' compute it here; an entry still at CompareNone afterwards falls
                                ' through the Select and never matches.
                                If pPolicy.AllowList.Item(x).CompareType = CompareType.CompareNone Then
                                    pPolicy.AllowList.Item(x).CalculateCompareMethod()
                                End If

                                Select Case pPolicy.AllowList.Item(x).CompareType
                                    Case CompareType.CompareEquals
                                        ' URL equality ignores case: "Example.COM" matches an
                                        ' entry "example.com".
                                        If String.Compare(pResourceName, pPolicy.AllowList.Item(x).ItemNameToCompare, True) = 0 Then
                                            lIsMatch = True
                                        End If

                                    Case CompareType.CompareIndexOf
                                        ' Substring test, also ignoring case, using ordinal rules
                                        ' instead of culture rules.
                                        If pResourceName.IndexOf(pPolicy.AllowList.Item(x).ItemNameToCompare, StringComparison.OrdinalIgnoreCase) > -1 Then
                                            lIsMatch = True
                                        End If

                                    Case CompareType.CompareLike
                                        ' Like with wildcard patterns such as *, ? and [a-z];
                                        ' under Option Compare Text it also ignores case.
                                        If pResourceName Like pPolicy.AllowList.Item(x).ItemNameToCompare = True Then
                                            lIsMatch = True
                                        End If
                                End Select

                                ' The first matching entry wins, and the rest of this policy's
                                ' entries are not examined.
                                If lIsMatch = True Then
                                    pResult.Result = ResourceQueryResult.Allowed
                                    Exit For
                                End If
                            End If
                        Next
                        ' Stops the policy scan only when Allowed came from a real allow entry; an
                        ' Allowed result with no entry seen yet means nothing has been decided, so
                        ' later policies are still searched.
                        If pResult.Result = ResourceQueryResult.Allowed And lNoRecordsOn_AllowList = True Then Exit For
                        GoTo NextPolicy
                    End If

                    ' File-name branch; it differs from the URL branch in that equality and
                    ' substring tests here are case-sensitive, while Like still ignores case.
                    If pCheckFileName = True Then
                        For x = 0 To pPolicy.AllowList.Count - 1
                            'This is a file to access
                            If pPolicy.AllowList.Item(x).AllowedEXE = AnswerType.Yes And pCheckFileName = True Then
                                'Is there no records on the block list that matched before
                                'This is a tougher case, so just account for it
                                If lNoRecordsOn_AllowList = False Then
                                    ' Same one-time conversion to NotOnAllowList as in the URL
                                    ' branch, for the first file-name allow entry seen.
                                    If pResult.Result = ResourceQueryResult.Allowed Then
                                        'Since there is no block list record defined, but there was an allow or we wouldnt be in this This
                                        'section of code, there is no reason for the reason to be Not on the Block List, the 99% case
                                        pResult.Result = ResourceQueryResult.NotOnAllowList
                                        pResult.PolicyPriorityOfBlockingPolicy = GroupPriorityType.Low
                                    End If
                                    lNoRecordsOn_AllowList = True
                                End If
                                ' Compare type is computed on first use, as in the URL branch.
                                If pPolicy.AllowList.Item(x).CompareType = CompareType.CompareNone Then
                                    pPolicy.AllowList.Item(x).CalculateCompareMethod()
                                End If

                                Select Case pPolicy.AllowList.Item(x).CompareType
                                    Case CompareType.CompareEquals
                                        ' Case-sensitive: "App.exe" does not equal an entry
                                        ' "app.exe" in equals mode, although a Like entry
                                        ' "app.exe" would match.
                                        If String.Compare(pResourceName, pPolicy.AllowList.Item(x).ItemNameToCompare, False) = 0 Then
                                            lIsMatch = True
                                        End If

                                    Case CompareType.CompareIndexOf
                                        ' Ordinal substring test that respects case.
                                        If pResourceName.IndexOf(pPolicy.AllowList.Item(x).ItemNameToCompare, StringComparison.Ordinal) > -1 Then
                                            lIsMatch = True
                                        End If

                                    Case CompareType.CompareLike
                                        ' Like still ignores case here because of Option Compare
                                        ' Text.
                                        If pResourceName Like pPolicy.AllowList.Item(x).ItemNameToCompare = True Then
                                            lIsMatch = True
                                        End If
                                End Select

                                ' The first matching file entry sets Allowed and ends this
                                ' policy's scan.
                                If lIsMatch = True Then
                                    pResult.Result = ResourceQueryResult.Allowed
                                    Exit For
                                End If
                            End If
                        Next
                        ' Same rule as for URLs: stop searching policies only after a real allow
                        ' entry has produced Allowed.
                        If pResult.Result = ResourceQueryResult.Allowed And lNoRecordsOn_AllowList = True Then Exit For
                    End If

NextPolicy:
                Next

                ' No allow entry matched, so a white-list policy gets a chance. Every category
                ' flag from the caller is passed through, and because the blocking priority was
                ' set to Low, any white-list policy at Low or above can restore Allowed.
                If pResult.Result = ResourceQueryResult.NotOnAllowList Then
                    CheckWhiteListPolicies(pResult, pResourceName, pCheckCaption, pCheckContent, pCheckURL, pCheckFileName, pCheckWords, pCheckWindowClass)
                End If

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch exc As Exception

                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Checks the resource against every applied block-list policy. For each item, each
        ''' category that is enabled on the item and requested by the caller is tested in a fixed
        ''' order: caption, content, file, URL, window class, word. A match fills pResult with the
        ''' item's block details, then the white list is asked about that one category. The scan
        ''' stops as soon as a block survives the white-list check.
        ''' </summary>
        Private Sub CheckBlockListPolicies(ByRef pResult As clsApplicationData.clsResourceQueryResult, ByVal pIamConsoleAndCanBypassLowAndMediumGroupPolicies As Boolean, _
                                           ByVal pResourceName As String, ByVal pCheckCaption As Boolean, ByVal pCheckContent As Boolean, _
                                           ByVal pCheckURL As Boolean, ByVal pCheckFileName As Boolean, ByVal pCheckWords As Boolean, ByVal pCheckWindowClass As Boolean)
            'The caller will have already checked this policy to see if it is blocking the resource
            'This will be called recursively, then go back up and check the matching policy priority
            'For example a resource was blocked but there may be a policy with a higher priority that allows the user to access it
            'added 031110

            Dim I As Integer
            Dim x As Integer
            Dim pPolicy As clsApplicationData.clsPolicies.clsPolicy
            Dim lBlockedWordCount As Integer
            Dim lBlockedURLCount As Integer
            Dim lIsMatch As Boolean

            Try
                lBlockedWordCount = 0
                lBlockedURLCount = 0

                lIsMatch = False
                ' Policies are checked in the order of m_AppliedBlockListPolicies, so the first
                ' policy whose block survives the white list is the one reported.
                For I = 0 To m_AppliedBlockListPolicies.Count - 1

                    ' A policy ID that no longer resolves to a policy is skipped.
                    pPolicy = m_ReferenceToApplicationData.m_Policies.GetPolicyDetails("", m_AppliedBlockListPolicies.Item(I).PolicyID)

                    If pPolicy Is Nothing Then
                        'Just ignore this one, should not happen, just for safety
                        GoTo NextPolicy
                    End If
                    ' With the console bypass flag set, policies with priority below High are
                    ' ignored.
                    If pIamConsoleAndCanBypassLowAndMediumGroupPolicies = True Then
                        ' With the console bypass flag set, only applied policies of High priority
                        ' or above can block.
                        If m_AppliedBlockListPolicies.Item(I).PolicyPriority < GroupPriorityType.High Then
                            GoTo NextPolicy
                        End If
                    End If

                    ' One block item can carry several category flags, and each enabled category
                    ' is tested separately against the same resource name.
                    For x = 0 To pPolicy.BlockList.Count - 1
                        lIsMatch = False
                        ' Caption category: equality and substring tests ignore case here, unlike
                        ' the content, file, URL, window-class and word categories below.
                        If pPolicy.BlockList.Item(x).BlockedCaption = AnswerType.Yes And pCheckCaption = True Then
                            ' An item whose compare type is still CompareNone is asked to compute
                            ' it; an item left at CompareNone matches nothing.
                            If pPolicy.BlockList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.BlockList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.BlockList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    ' Case-insensitive equality, so "My Window" matches an entry
                                    ' "my window".
                                    If String.Compare(pResourceName, pPolicy.BlockList.Item(x).ItemNameToCompare, True) = 0 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareIndexOf
                                    If pResourceName.IndexOf(pPolicy.BlockList.Item(x).ItemNameToCompare, StringComparison.OrdinalIgnoreCase) > -1 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareLike
                                    ' Like under Option Compare Text, also ignoring case.
                                    If pResourceName Like pPolicy.BlockList.Item(x).ItemNameToCompare = True Then
                                        lIsMatch = True
                                    End If
                            End Select
                            If lIsMatch = True Then
                                ' Records the full block: kind, names for logs and display,
                                ' detect-only flag, actions, severity and description. The
                                ' priority comes from the applied-policy entry and is what the
                                ' white list compares against.
                                pResult.Result = ResourceQueryResult.BlockedCaption
                                pResult.ReasonBlockedForViolation = pPolicy.BlockList.Item(x).ItemName
                                pResult.ReasonBlockedForDisplay = pPolicy.BlockList.Item(x).ItemNameForDisplayOnWorkstation
                                pResult.DetectOnly = pPolicy.BlockList.Item(x).DetectOnly
                                pResult.PerformTheFollowingActions = pPolicy.BlockList.Item(x).PerformActions
                                pResult.PolicyPriorityOfBlockingPolicy = m_AppliedBlockListPolicies.Item(I).PolicyPriority
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                pResult.PolicyBlockedForViolation = pPolicy.PolicyName
                                pResult.BlockSeverityLevel = pPolicy.BlockList.Item(x).BlockSeverityLevel
                                'added 020710 ----------------
                                pResult.BlockItemDescription = pPolicy.BlockList.Item(x).ItemDescription
                                ' The console alert group is passed on only when the item asks for
                                ' alerts; otherwise the marker "NONE" is stored.
                                If pPolicy.BlockList(x).AlertConsoles = AnswerType.Yes Then
                                    pResult.AlertConsolesGroup = pPolicy.BlockList(x).AlertConsoleGroup
                                Else
                                    pResult.AlertConsolesGroup = "NONE"
                                End If
                                'end added 020710 ------------
                                'Now and 070410 check whitelist
                                CheckWhiteListPolicies(pResult, pResourceName, True, False, False, False, False, False)
                                ' A block that the white list did not override ends the item scan;
                                ' an overridden one lets scanning go on to the item's other
                                ' categories and later items.
                                If pResult.Result <> ResourceQueryResult.Allowed Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' Content category: equality and substring tests are case-sensitive.
                        If pPolicy.BlockList.Item(x).BlockedContent = AnswerType.Yes And pCheckContent = True Then
                            If pPolicy.BlockList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.BlockList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.BlockList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    ' Case-sensitive equality against the whole content string.
                                    If String.Compare(pResourceName, pPolicy.BlockList.Item(x).ItemNameToCompare, False) = 0 Then
                                        lIsMatch = True
                                    End If

                                ' Content items never use Like; a Like entry is tested as a plain
                                ' case-sensitive substring, so wildcard characters in it are
                                ' matched literally.
                                Case CompareType.CompareIndexOf, CompareType.CompareLike
                                    If pResourceName.IndexOf(pPolicy.BlockList.Item(x).ItemNameToCompare, StringComparison.Ordinal) > -1 Then
                                        lIsMatch = True
                                    End If
                            End Select
                            If lIsMatch = True Then
                                ' Same set of block details as the caption case, tagged
                                ' BlockedContent.
                                pResult.Result = ResourceQueryResult.BlockedContent
                                pResult.ReasonBlockedForViolation = pPolicy.BlockList.Item(x).ItemName
                                pResult.ReasonBlockedForDisplay = pPolicy.BlockList.Item(x).ItemNameForDisplayOnWorkstation
                                pResult.DetectOnly = pPolicy.BlockList.Item(x).DetectOnly
                                pResult.PerformTheFollowingActions = pPolicy.BlockList.Item(x).PerformActions
                                pResult.PolicyPriorityOfBlockingPolicy = m_AppliedBlockListPolicies.Item(I).PolicyPriority
                                pResult.PolicyBlockedForViolation = pPolicy.PolicyName
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                pResult.BlockSeverityLevel = pPolicy.BlockList.Item(x).BlockSeverityLevel
                                'added 020710 ----------------
                                pResult.BlockItemDescription = pPolicy.BlockList.Item(x).ItemDescription
                                If pPolicy.BlockList(x).AlertConsoles = AnswerType.Yes Then
                                    pResult.AlertConsolesGroup = pPolicy.BlockList(x).AlertConsoleGroup
                                Else
                                    pResult.AlertConsolesGroup = "NONE"
                                End If
                                'end added 020710 ------------
                                'Now and 070410 check whitelist
                                CheckWhiteListPolicies(pResult, pResourceName, False, True, False, False, False, False)
                                If pResult.Result <> ResourceQueryResult.Allowed Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' File category: equality is case-sensitive, and Like ignores case.
                        If pPolicy.BlockList.Item(x).BlockedFile = AnswerType.Yes And pCheckFileName = True Then
                            If pPolicy.BlockList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.BlockList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.BlockList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    If String.Compare(pResourceName, pPolicy.BlockList.Item(x).ItemNameToCompare, False) = 0 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareIndexOf
                                    ' IndexOf with no comparison argument uses the current culture
                                    ' and respects case, so "Game.EXE" does not contain "game".
                                    If pResourceName.IndexOf(pPolicy.BlockList.Item(x).ItemNameToCompare) > -1 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareLike
                                    ' Like under Option Compare Text ignores case.
                                    If pResourceName Like pPolicy.BlockList.Item(x).ItemNameToCompare = True Then
                                        lIsMatch = True
                                    End If
                            End Select

                            If lIsMatch = True Then
                                ' Same set of block details, tagged BlockedFile.
                                pResult.Result = ResourceQueryResult.BlockedFile
                                pResult.ReasonBlockedForViolation = pPolicy.BlockList.Item(x).ItemName
                                pResult.ReasonBlockedForDisplay = pPolicy.BlockList.Item(x).ItemNameForDisplayOnWorkstation
                                pResult.DetectOnly = pPolicy.BlockList.Item(x).DetectOnly
                                pResult.PerformTheFollowingActions = pPolicy.BlockList.Item(x).PerformActions
                                pResult.PolicyPriorityOfBlockingPolicy = m_AppliedBlockListPolicies.Item(I).PolicyPriority
                                pResult.PolicyBlockedForViolation = pPolicy.PolicyName
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                pResult.BlockSeverityLevel = pPolicy.BlockList.Item(x).BlockSeverityLevel
                                'added 020710 ----------------
                                pResult.BlockItemDescription = pPolicy.BlockList.Item(x).ItemDescription
                                If pPolicy.BlockList(x).AlertConsoles = AnswerType.Yes Then
                                    pResult.AlertConsolesGroup = pPolicy.BlockList(x).AlertConsoleGroup
                                Else
                                    pResult.AlertConsolesGroup = "NONE"
                                End If
                                'end added 020710 ------------
                                'Now and 070410 check whitelist
                                CheckWhiteListPolicies(pResult, pResourceName, False, False, False, True, False, False)
                                If pResult.Result <> ResourceQueryResult.Allowed Then
                                    Exit For
                                End If
                            End If
                        End If

                        'This is a URL to access
                        If pPolicy.BlockList.Item(x).BlockedURL = AnswerType.Yes And pCheckURL = True Then
                            ' URL category: unlike the allow-list URL check, equality and
                            ' substring tests here respect case, so "Example.com" does not equal
                            ' an entry "example.com" in equals mode.
                            If pPolicy.BlockList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.BlockList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.BlockList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    If String.Compare(pResourceName, pPolicy.BlockList.Item(x).ItemNameToCompare, False) = 0 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareIndexOf
                                    ' Ordinal, case-sensitive substring test.
                                    If pResourceName.IndexOf(pPolicy.BlockList.Item(x).ItemNameToCompare, StringComparison.Ordinal) > -1 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareLike
                                    If pResourceName Like pPolicy.BlockList.Item(x).ItemNameToCompare = True Then
                                        lIsMatch = True
                                    End If
                            End Select

                            If lIsMatch = True Then
                                ' Same set of block details, tagged BlockedURL.
                                pResult.Result = ResourceQueryResult.BlockedURL
                                pResult.ReasonBlockedForViolation = pPolicy.BlockList.Item(x).ItemName
                                pResult.ReasonBlockedForDisplay = pPolicy.BlockList.Item(x).ItemNameForDisplayOnWorkstation
                                pResult.DetectOnly = pPolicy.BlockList.Item(x).DetectOnly
                                pResult.PerformTheFollowingActions = pPolicy.BlockList.Item(x).PerformActions
                                pResult.PolicyPriorityOfBlockingPolicy = m_AppliedBlockListPolicies.Item(I).PolicyPriority
                                pResult.PolicyBlockedForViolation = pPolicy.PolicyName
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                pResult.BlockSeverityLevel = pPolicy.BlockList.Item(x).BlockSeverityLevel
                                'added 020710 ----------------
                                pResult.BlockItemDescription = pPolicy.BlockList.Item(x).ItemDescription
                                If pPolicy.BlockList(x).AlertConsoles = AnswerType.Yes Then
                                    pResult.AlertConsolesGroup = pPolicy.BlockList(x).AlertConsoleGroup
                                Else
                                    pResult.AlertConsolesGroup = "NONE"
                                End If
                                'end added 020710 ------------
                                'Now and 070410 check whitelist
                                CheckWhiteListPolicies(pResult, pResourceName, False, False, True, False, False, False)
                                If pResult.Result <> ResourceQueryResult.Allowed Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' Window-class category, with case-sensitive equality and substring tests.
                        If pPolicy.BlockList.Item(x).BlockedWindowClass = AnswerType.Yes And pCheckWindowClass = True Then
                            If pPolicy.BlockList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.BlockList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.BlockList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    If String.Compare(pResourceName, pPolicy.BlockList.Item(x).ItemNameToCompare, False) = 0 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareIndexOf
                                    If pResourceName.IndexOf(pPolicy.BlockList.Item(x).ItemNameToCompare, StringComparison.Ordinal) > -1 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareLike
                                    If pResourceName Like pPolicy.BlockList.Item(x).ItemNameToCompare = True Then
                                        lIsMatch = True
                                    End If
                            End Select

                            If lIsMatch = True Then
                                ' Same set of block details, tagged BlockedWindowClass.
                                pResult.Result = ResourceQueryResult.BlockedWindowClass
                                pResult.BlockSeverityLevel = pPolicy.BlockList.Item(x).BlockSeverityLevel
                                pResult.ReasonBlockedForViolation = pPolicy.BlockList.Item(x).ItemName
                                pResult.ReasonBlockedForDisplay = pPolicy.BlockList.Item(x).ItemNameForDisplayOnWorkstation
                                pResult.DetectOnly = pPolicy.BlockList.Item(x).DetectOnly
                                pResult.PerformTheFollowingActions = pPolicy.BlockList.Item(x).PerformActions
                                pResult.PolicyPriorityOfBlockingPolicy = m_AppliedBlockListPolicies.Item(I).PolicyPriority
                                pResult.PolicyBlockedForViolation = pPolicy.PolicyName
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                'added 020710 ----------------
                                pResult.BlockItemDescription = pPolicy.BlockList.Item(x).ItemDescription
                                If pPolicy.BlockList(x).AlertConsoles = AnswerType.Yes Then
                                    pResult.AlertConsolesGroup = pPolicy.BlockList(x).AlertConsoleGroup
                                Else
                                    pResult.AlertConsolesGroup = "NONE"
                                End If
                                'end added 020710 ------------
                                'Now and 070410 check whitelist
                                CheckWhiteListPolicies(pResult, pResourceName, False, False, False, False, False, True)
                                If pResult.Result <> ResourceQueryResult.Allowed Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' Word category: like content, a Like entry is treated as a case-sensitive
                        ' substring.
                        If pPolicy.BlockList.Item(x).BlockedWord = AnswerType.Yes And pCheckWords = True Then
                            If pPolicy.BlockList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.BlockList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.BlockList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    If String.Compare(pResourceName, pPolicy.BlockList.Item(x).ItemNameToCompare, False) = 0 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareIndexOf, CompareType.CompareLike
                                    ' Ordinal, case-sensitive test for the word anywhere in the
                                    ' resource text.
                                    If pResourceName.IndexOf(pPolicy.BlockList.Item(x).ItemNameToCompare, StringComparison.Ordinal) > -1 Then
                                        lIsMatch = True
                                    End If
                            End Select

                            If lIsMatch = True Then
                                ' Same set of block details, tagged BlockedWord.
                                pResult.Result = ResourceQueryResult.BlockedWord
                                pResult.ReasonBlockedForViolation = pPolicy.BlockList.Item(x).ItemName
                                pResult.ReasonBlockedForDisplay = pPolicy.BlockList.Item(x).ItemNameForDisplayOnWorkstation
                                pResult.DetectOnly = pPolicy.BlockList.Item(x).DetectOnly
                                pResult.PerformTheFollowingActions = pPolicy.BlockList.Item(x).PerformActions
                                pResult.BlockSeverityLevel = pPolicy.BlockList.Item(x).BlockSeverityLevel
                                pResult.PolicyPriorityOfBlockingPolicy = m_AppliedBlockListPolicies.Item(I).PolicyPriority
                                pResult.PolicyBlockedForViolation = pPolicy.PolicyName
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                'added 020710 ----------------
                                pResult.BlockItemDescription = pPolicy.BlockList.Item(x).ItemDescription
                                If pPolicy.BlockList(x).AlertConsoles = AnswerType.Yes Then
                                    pResult.AlertConsolesGroup = pPolicy.BlockList(x).AlertConsoleGroup
                                Else
                                    pResult.AlertConsolesGroup = "NONE"
                                End If
                                'end added 020710 ------------
                                'Now and 070410 check whitelist
                                CheckWhiteListPolicies(pResult, pResourceName, False, False, False, False, True, False)
                                If pResult.Result <> ResourceQueryResult.Allowed Then
                                    Exit For
                                End If
                            End If
                        End If

                    Next

                    ' After a policy's items, any result other than Allowed ends the method, so
                    ' later policies are examined only while the result stays Allowed.
                    If pResult.Result <> ResourceQueryResult.Allowed Then Exit Sub

NextPolicy:
                Next

            Catch ex As Exception
                ' Exceptions are logged when possible and swallowed, leaving pResult partly filled
                ' if the error came during a match.
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch exc As Exception

                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Blocks a resource whose MIME description contains any MIME type listed by an applied
        ''' MIME-list policy. Each policy entry may hold several types separated by ";". The first
        ''' match sets BlockedMimeType, stores a readable name when one is found, and returns at
        ''' once without recording which policy matched.
        ''' </summary>
        Private Sub CheckMimePolicies(ByRef pResult As clsApplicationData.clsResourceQueryResult, ByVal p_IamConsoleAndCanBypassLowAndMediumGroupPolicies As Boolean, _
                                      ByVal pResourceName As String)
            'The caller will have already checked this policy to see if it is blocking the resource
            'This will be called recursively, then go back up and check the matching policy priority
            'For example a resource was blocked but there may be a policy with a higher priority that allows the user to access it
            'added 031110

            Dim I As Integer
            Dim x As Integer
            Dim lFoundIt As Boolean
            Dim pPolicy As clsApplicationData.clsPolicies.clsPolicy
            Dim y() As String
            Dim pMimeTypeOnPolicy As String
            Dim pMimeTypeName As Hashtable

            Try
                lFoundIt = False
                ' Policies are checked in the order of m_AppliedMimeListPolicies; only the first
                ' hit matters.
                For I = 0 To m_AppliedMimeListPolicies.Count - 1

                    pPolicy = m_ReferenceToApplicationData.m_Policies.GetPolicyDetails("", m_AppliedMimeListPolicies.Item(I).PolicyID)

                    If pPolicy Is Nothing Then
                        'Just ignore this one, should not happen, just for safety
                        GoTo NextPolicy
                    End If
                    ' With the console bypass flag set, policies with priority below High are
                    ' ignored.
                    If p_IamConsoleAndCanBypassLowAndMediumGroupPolicies = True Then
                        ' The console bypass rule is the same as for the other lists: priorities
                        ' below High are ignored.
                        If m_AppliedMimeListPolicies.Item(I).PolicyPriority < GroupPriorityType.High Then
                            GoTo NextPolicy
                        End If
                    End If

                    'Console MimeType may have multiple parts sep by a ";" so go thru each one
                    'and make sure you take char(10) off and evalute "open" and "print"
                    For x = 0 To pPolicy.MimeList.Count - 1
                        ' Split keeps empty parts and does not trim: "image/gif;image/png;" gives
                        ' "image/gif", "image/png" and "", and a leading space in " image/png"
                        ' stays part of that type.
                        y = pPolicy.MimeList.Item(x).MimeType.Split(";"c)
                        For Each pMimeTypeOnPolicy In y
                            ' Empty parts from doubled or trailing separators are skipped; a blank
                            ' type would otherwise be found in every resource name.
                            If pMimeTypeOnPolicy.Length > 0 Then
                                ' Case-insensitive substring test, so "Text/HTML; charset=utf-8"
                                ' matches a policy type "text/html".
                                If pResourceName.IndexOf(pMimeTypeOnPolicy, StringComparison.OrdinalIgnoreCase) > -1 Then
                                    pResult.Result = ResourceQueryResult.BlockedMimeType
                                    'Added 090410 to make it show which mime type was blocked
                                    pMimeTypeName = m_ReferenceToApplicationData.MimeTypesAll  'note could not find MimeTypeName from MimeTypeImage for some reason
                                    Try
                                        ' Hashtable lookup keyed by the matched part; a key not in
                                        ' the table gives Nothing rather than an exception.
                                        pResult.ReasonBlockedForViolation = pMimeTypeName.Item(pMimeTypeOnPolicy)

                                    Catch ex As Exception
                                        ' Used when the lookup throws, for example when the table
                                        ' itself is Nothing; the raw type text is then reported
                                        ' instead.
                                        pResult.ReasonBlockedForViolation = pMimeTypeOnPolicy
                                    End Try
                                    ' Returns on the first match, leaving the other result fields,
                                    ' including the blocking priority, as the caller set them.
                                    Exit Sub        'Just need to tell us that we cant do it, not which policy
                                End If
                            End If
                        Next
                    Next

NextPolicy:
                Next

            Catch ex As Exception
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch exc As Exception

                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Decides whether a white-list entry overrides the block already recorded in pResult.
        ''' Entries qualify when any requested category is enabled on them, and a match counts only
        ''' if its policy's priority is at least pResult.PolicyPriorityOfBlockingPolicy. It is
        ''' called by the block-list check for one category at a time, and by the allow-list check
        ''' with every category flag.
        ''' </summary>
        Private Sub CheckWhiteListPolicies(ByRef pResult As clsApplicationData.clsResourceQueryResult, _
                                        ByVal pResourceName As String, ByVal pCheckCaption As Boolean, _
                                        ByVal pCheckContent As Boolean, ByVal pCheckURL As Boolean, _
                                        ByVal pCheckFileName As Boolean, ByVal pCheckWords As Boolean, _
                                        ByVal pCheckWindowClass As Boolean)
            'The caller will have already checked this policy to see if it is blocking the resource
            'This will be called recursively, then go back up and check the matching policy priority
            'For example a resource was blocked but there may be a policy with a higher priority that allows the user to access it
            'added 031110

            Dim I As Integer
            Dim x As Integer
            Dim pPolicy As clsApplicationData.clsPolicies.clsPolicy
            Dim lIsMatch As Boolean
            Dim lScreenShotAction As clsPolicies.clsPolicy.clsBlockListItem.clsBlockListItemAction

            Try
                ' Nothing to override when the result is already Allowed.
                If pResult.Result = ResourceQueryResult.Allowed Then
                    Exit Sub
                End If

                lIsMatch = False
                ' White-list policies are scanned in list order with no console-bypass filter, so
                ' any priority can take part if it passes the priority test below.
                For I = 0 To m_AppliedWhiteListPolicies.Count - 1

                    pPolicy = m_ReferenceToApplicationData.m_Policies.GetPolicyDetails("", m_AppliedWhiteListPolicies.Item(I).PolicyID)
                    If pPolicy Is Nothing Then
                        'Just ignore this one, should not happen, just for safety
                        GoTo NextPolicy
                    End If

                    For x = 0 To pPolicy.WhiteList.Count - 1
                        lIsMatch = False
                        ' An entry qualifies if any one of its Allowed flags pairs with a category
                        ' the caller asked about; an entry for captions only is ignored during a
                        ' URL check.
                        If (pPolicy.WhiteList.Item(x).AllowedCaption = AnswerType.Yes And pCheckCaption = True) Or _
                           (pPolicy.WhiteList.Item(x).AllowedContent = AnswerType.Yes And pCheckContent = True) Or _
                           (pPolicy.WhiteList.Item(x).AllowedFile = AnswerType.Yes And pCheckFileName = True) Or _
                           (pPolicy.WhiteList.Item(x).AllowedURL = AnswerType.Yes And pCheckURL = True) Or _
                           (pPolicy.WhiteList.Item(x).AllowedWindowClass = AnswerType.Yes And pCheckWindowClass = True) Or _
                           (pPolicy.WhiteList.Item(x).AllowedWord = AnswerType.Yes And pCheckWords = True) Then

                            ' The compare type is computed on first use; an entry left at
                            ' CompareNone matches nothing.
                            If pPolicy.WhiteList.Item(x).CompareType = CompareType.CompareNone Then
                                pPolicy.WhiteList.Item(x).CalculateCompareMethod()
                            End If

                            Select Case pPolicy.WhiteList.Item(x).CompareType
                                Case CompareType.CompareEquals
                                    ' Unlike the block list, every white-list comparison ignores
                                    ' case, whatever the category.
                                    If String.Compare(pResourceName, pPolicy.WhiteList.Item(x).ItemNameToCompare, True) = 0 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareIndexOf
                                    If pResourceName.IndexOf(pPolicy.WhiteList.Item(x).ItemNameToCompare, StringComparison.OrdinalIgnoreCase) > -1 Then
                                        lIsMatch = True
                                    End If

                                Case CompareType.CompareLike
                                    ' For content checks, a Like entry is tested as a
                                    ' case-insensitive substring rather than a pattern, mirroring
                                    ' how the block list treats content.
                                    If pPolicy.WhiteList.Item(x).AllowedContent = AnswerType.Yes And pCheckContent = True Then
                                        If pResourceName.IndexOf(pPolicy.WhiteList.Item(x).ItemNameToCompare, StringComparison.OrdinalIgnoreCase) > -1 Then
                                            lIsMatch = True
                                        End If
                                    Else
                                        ' Other categories use a real Like pattern,
                                        ' case-insensitive under Option Compare Text.
                                        If pResourceName Like pPolicy.WhiteList.Item(x).ItemNameToCompare = True Then
                                            lIsMatch = True
                                        End If
                                    End If
                            End Select
                        End If
                        If lIsMatch = True Then
                            'explicitly white listed, this will make a difference too if there are both a black and white list and
                            'one it on the white list and the other (on a lower priority policy) is on the black list, we want to
                            'go ahead and allow it, for example the upper level allows a justin beiber website with the same URL of cool.com
                            'as is on the black list for the level of access below us (common in a school setting)
                            If pResult.PolicyPriorityOfBlockingPolicy <= m_AppliedWhiteListPolicies.Item(I).PolicyPriority Then
                                ' Reached only when the white-list policy's priority is at least
                                ' the blocking policy's; equal priorities favour the white list,
                                ' and on the allow-list path the blocking priority is Low.
                                pResult.Result = ResourceQueryResult.Allowed
                                ' The display name now shows the white-list policy, while
                                ' PolicyBlockedForViolation keeps the blocking policy's name.
                                pResult.PolicyBlockedForDisplay = pPolicy.PolicyName
                                ' The white-list entry is attached to the result only when it asks
                                ' for its use to be logged; otherwise WhiteListedItem is cleared.
                                If pPolicy.WhiteList.Item(x).LogActivation = AnswerType.Yes Then
                                    pResult.WhiteListedItem = pPolicy.WhiteList.Item(x)
                                    If pPolicy.WhiteList.Item(x).Alert = AnswerType.Yes Then
                                        ' An empty group signals that an alert is wanted, while
                                        ' "NONE" means no alert, the same marker the block-list
                                        ' check uses.
                                        pResult.AlertConsolesGroup = "" 'Just so it is something
                                    Else
                                        pResult.AlertConsolesGroup = "NONE"
                                    End If
                                    If pPolicy.WhiteList.Item(x).TakeScreenShot = AnswerType.Yes Then
                                        ' A screen-shot action with no parameters is appended to
                                        ' the result's action list, after any actions recorded by
                                        ' the block.
                                        lScreenShotAction = New clsPolicies.clsPolicy.clsBlockListItem.clsBlockListItemAction
                                        lScreenShotAction.ActionType = BlockedItemActionType.Take_Screen_Shot
                                        lScreenShotAction.ActionParameters = ""
                                        pResult.PerformTheFollowingActions.Add(lScreenShotAction)
                                        lScreenShotAction = Nothing
                                    End If
                                Else
                                    ' Clearing the entry keeps an earlier white-list entry from
                                    ' being reported for this result.
                                    pResult.WhiteListedItem = Nothing
                                End If
                                ' The first entry that overrides the block ends this policy's
                                ' scan.
                                Exit For
                            Else
                                ' A match from a lower-priority policy is discarded; since every
                                ' entry in this policy shares that priority, only later policies
                                ' can still override the block.
                                lIsMatch = False
                            End If
                        End If
                    Next
                    ' Once Allowed, no later white-list policy is examined.
                    If pResult.Result = ResourceQueryResult.Allowed Then Exit Sub

NextPolicy:
                Next

            Catch ex As Exception
                ' Errors are logged when possible and swallowed, leaving the result as it was when
                ' the exception occurred.
                Try
                    If m_ReferenceToApplicationData IsNot Nothing Then
                        m_ReferenceToApplicationData.m_DebugLog.AddDebugLog(ex, "")
                    End If
                Catch exc As Exception

                End Try
            End Try

        End Sub

#End Region

    End Class

End Class
