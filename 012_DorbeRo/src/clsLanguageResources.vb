' Translates English interface phrases into the selected language using a tab-separated phrase
' table, and records new phrases so they can be written back. The table comes from
' LanguageResources.txt next to the executable, or from the built-in resource when that file is
' absent. It is held in a list sorted by English text, and charLocations gives each first
' character a starting point for lookups. GetPhrase scans from that point, falls back to English
' when a translation is empty, fills {n} placeholders, and appends unknown phrases marked as
' modified. SaveChanges later merges those modified rows into a fresh copy of the file and writes
' it, and failures are reported through ErrorOccurred rather than thrown to callers.
Imports System.Text

Public Class clsLanguageResources

#Region "Class Variables and Constants"

    ''' <summary>
    ''' Selects the column GetPhrase reads; the enum order is not the file's column order, which
    ''' GetPhrasesAsString and LoadLanguageFile fix between them.
    ''' </summary>
    Public Enum Languages
        English
        French
        Chinese
        Portuguese
        Spanish
        German
    End Enum


    ''' <summary>
    ''' Read on every GetPhrase call, so a change takes effect on the next call without reloading;
    ''' defaults to English, the first member.
    ''' </summary>
    Private mLanguage As Languages

    ''' <summary>
    ''' The working table for GetPhrase; it is sorted after every load and after every row GetPhrase
    ''' adds.
    ''' </summary>
    Private mPhraseList As New List(Of clsPhrase)

    ''' <summary>
    ''' Holds, for each first-character code, an index at or before its first sorted phrase; -1
    ''' means none is set, so the search starts at the top. SortAndIndexPhrases fills it from
    ''' whichever list it is given, including the master list loaded in SaveChanges.
    ''' </summary>
    Private charLocations() As Integer = Enumerable.Repeat(-1, 256).ToArray()
    ''' <summary>
    ''' Set when GetPhrase adds a row or fills in an example; SaveChanges returns at once while it
    ''' is False.
    ''' </summary>
    Private changesNeedSaving As Boolean = False
    ''' <summary>
    ''' Set only when the file exists but reading it throws; SaveChanges checks it so that it does
    ''' not write over a file it could not read.
    ''' </summary>
    Private mLoadFailed As Boolean = False

    ''' <summary>
    ''' One row of the table: the English key, a sample with placeholders filled, and one
    ''' translation per language, all starting as empty strings so the Length checks in GetPhrase
    ''' work on a new instance.
    ''' </summary>
    Public Class clsPhrase
        Private mEnglishVersion As String = ""
        Private mEnglishExample As String = ""
        Private mFrenchVersion As String = ""
        Private mSpanishVersion As String = ""
        Private mGermanVersion As String = ""
        Private mPortugueseVersion As String = ""
        Private mChineseVersion As String = ""
        ''' <summary>
        ''' Marks rows that SaveChanges must merge into the file; saving does not clear it, but a
        ''' reload rebuilds the rows unmodified.
        ''' </summary>
        Private mModified As Boolean = False

        Public Function Clone() As clsPhrase
            ' MemberwiseClone copies every field; all are strings or a Boolean, so the copy shares
            ' nothing that can be changed in place.
            Return CType(MemberwiseClone(), clsPhrase)
        End Function

        Public Property Modified() As Boolean
            Get
                Return mModified
            End Get
            Set(value As Boolean)
                mModified = value
            End Set
        End Property

        Public Property EnglishExample() As String
            Get
                Return mEnglishExample
            End Get
            Set(value As String)
                mEnglishExample = value
            End Set
        End Property
        Public Property ChineseVersion() As String
            Get
                Return mChineseVersion
            End Get
            Set(value As String)
                mChineseVersion = value
            End Set
        End Property
        Public Property PortugueseVersion() As String
            Get
                Return mPortugueseVersion
            End Get
            Set(value As String)
                mPortugueseVersion = value
            End Set
        End Property
        Public Property EnglishVersion() As String
            Get
                Return mEnglishVersion
            End Get
            Set(value As String)
                mEnglishVersion = value
            End Set
        End Property
        Public Property FrenchVersion() As String
            Get
                Return mFrenchVersion
            End Get
            Set(value As String)
                mFrenchVersion = value
            End Set
        End Property
        Public Property SpanishVersion() As String
            Get
                Return mSpanishVersion
            End Get
            Set(value As String)
                mSpanishVersion = value
            End Set
        End Property
        Public Property GermanVersion() As String
            Get
                Return mGermanVersion
            End Get
            Set(value As String)
                mGermanVersion = value
            End Set
        End Property
        Public Function GetPhrasesAsString() As String
            ' Writes the columns in the order LoadLanguageFile reads them, with a tab after each
            ' one including the last; that trailing tab lets the loader take the Chinese column,
            ' since it reads a column only when another tab follows it.
            Return (mEnglishVersion + "" & Chr(9)) + mEnglishExample + "" & Chr(9) & mFrenchVersion & Chr(9) & mSpanishVersion & Chr(9) & mGermanVersion & Chr(9) & mPortugueseVersion & Chr(9) & mChineseVersion & Chr(9)
        End Function
    End Class

    ''' <summary>
    ''' Raised in place of throwing by GetPhrase, LoadLanguageFile, SortAndIndexPhrases and
    ''' SaveChanges.
    ''' </summary>
    Public Event ErrorOccurred(ByVal pEx As System.Exception)

#End Region

    Public Property Language() As Languages
        Get
            Return mLanguage
        End Get
        Set(value As Languages)
            mLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the phrase in the current language, with {0}, {1}... replaced by pVariables in order
    ''' and &lt;BR&gt; turned into a line break. For example, in English, GetPhrase("Copied {0} of
    ''' {1}", "3", "7") gives "Copied 3 of 7". An unknown phrase is returned the same way and is
    ''' also added to the table for saving.
    ''' </summary>
    Public Function GetPhrase(pEnglishPhraseToTranslate As String, ParamArray pVariables() As String) As String
        Try
            ' Null or empty input returns an empty string and is never added to the table.
            If String.IsNullOrEmpty(pEnglishPhraseToTranslate) Then
                Return ""
            End If

            Dim pFirstChar As Char = pEnglishPhraseToTranslate.Chars(0)
            Dim pMyIndex As Integer = 0
            Dim pMaxIndex As Integer = 0
            Dim pCharAsInt As Integer = Asc(pFirstChar)
            Dim pFoundPhrase As String = ""

            Try
                ' An entry of -1 becomes 0. A code outside the array makes the access throw, which
                ' leaves the start at 0.
                pMyIndex = Math.Max(charLocations(pCharAsInt), 0)
            Catch ex As Exception
                'Do Nothing, this just needed to avoid an attempt to read a non-
                ' existant array element.
            End Try
            ' The scan runs to the end of the list instead of stopping at the next first
            ' character, so a start index that is too early only costs time.
            For pPhraseIndex As Integer = pMyIndex To mPhraseList.Count - 1
                ' The match is case-sensitive, although the list is sorted ignoring case.
                If String.Compare(mPhraseList.Item(pPhraseIndex).EnglishVersion, pEnglishPhraseToTranslate, False) = 0 Then
                    Select Case mLanguage
                        Case Languages.English
                            pFoundPhrase = ParseLanguagePhrase(pEnglishPhraseToTranslate, pVariables)
                            ' The example is stored only in English mode, only when the key has
                            ' {0}, and only while none is set, so it records the first filled-in
                            ' call.
                            If pEnglishPhraseToTranslate.Contains("{0}") AndAlso mPhraseList.Item(pPhraseIndex).EnglishExample.Length = 0 Then
                                mPhraseList.Item(pPhraseIndex).EnglishExample = pFoundPhrase
                                changesNeedSaving = True
                                mPhraseList.Item(pPhraseIndex).Modified = True
                            End If
                            Return pFoundPhrase

                        Case Languages.French
                            ' An empty translation falls back to the English key; the same pattern
                            ' repeats for each language below.
                            If mPhraseList.Item(pPhraseIndex).FrenchVersion.Length = 0 Then
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).EnglishVersion, pVariables)
                            Else
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).FrenchVersion, pVariables)
                            End If

                        Case Languages.German
                            If mPhraseList.Item(pPhraseIndex).GermanVersion.Length = 0 Then
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).EnglishVersion, pVariables)
                            Else
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).GermanVersion, pVariables)
                            End If

                        Case Languages.Chinese
                            If mPhraseList.Item(pPhraseIndex).ChineseVersion.Length = 0 Then
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).EnglishVersion, pVariables)
                            Else
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).ChineseVersion, pVariables)
                            End If

                        Case Languages.Portuguese
                            If mPhraseList.Item(pPhraseIndex).PortugueseVersion.Length = 0 Then
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).EnglishVersion, pVariables)
                            Else
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).PortugueseVersion, pVariables)
                            End If

                        Case Languages.Spanish
                            If mPhraseList.Item(pPhraseIndex).SpanishVersion.Length = 0 Then
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).EnglishVersion, pVariables)
                            Else
                                Return ParseLanguagePhrase(mPhraseList.Item(pPhraseIndex).SpanishVersion, pVariables)
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            RaiseEvent ErrorOccurred(ex)
        End Try

        ' Reached when no row matched or the lookup threw; in both cases the phrase is added as a
        ' new row.
        Try
            Dim pParsedPhrase As String = ParseLanguagePhrase(pEnglishPhraseToTranslate, pVariables)

            Dim pLanguagePhrase As New clsPhrase
            pLanguagePhrase.EnglishVersion = pEnglishPhraseToTranslate
            ' An example is kept only when every placeholder got a value: with "Copied {0} of {1}"
            ' and only "3" given, the result still holds {1}, so no example is stored.
            If pEnglishPhraseToTranslate.Contains("{") = True AndAlso pParsedPhrase.Contains("{") = False Then
                pLanguagePhrase.EnglishExample = pParsedPhrase
            End If
            pLanguagePhrase.Modified = True

            mPhraseList.Add(pLanguagePhrase)

            ' Resorting puts the new row in place. charLocations keeps its lowest entries, and
            ' because the scan runs to the end, rows shifted by the insert are still found.
            SortAndIndexPhrases(mPhraseList)
            changesNeedSaving = True

            Return pParsedPhrase
        Catch ex As Exception
            RaiseEvent ErrorOccurred(ex)
            ' On failure the caller gets the raw English key with its placeholders unfilled.
            Return pEnglishPhraseToTranslate
        End Try
    End Function

    ''' <summary>
    ''' Replaces {i} with p_Variables(i) by position, and leaves any {n} whose n is past the array
    ''' in the text. Example: "Line one&lt;BR&gt;{0} done" with {"Copy"} gives "Line one", a CRLF,
    ''' then "Copy done". A ParamArray call with no arguments passes an empty array rather than
    ''' Nothing, so the loop just does not run.
    ''' </summary>
    Private Function ParseLanguagePhrase(p_Phrase As String, p_Variables() As String) As String
        If p_Phrase.Length = 0 Then
            Return p_Phrase
        ElseIf p_Variables Is Nothing Then
            Return Replace(p_Phrase, "<BR>", vbCrLf)
        ElseIf p_Phrase.Length = 0 Then
            Return ""
        Else
            For i As Integer = 0 To p_Variables.Length - 1
                p_Phrase = Replace(p_Phrase, "{" & i & "}", p_Variables(i))
            Next
            Return Replace(p_Phrase, "<BR>", vbCrLf)
        End If
    End Function
    ''' <summary>
    ''' Replaces the contents of p_PhraseList, unless the file exists but cannot be read. The
    ''' built-in resource is used only when the file does not exist.
    ''' </summary>
    Public Sub LoadLanguageFile(p_PhraseList As List(Of clsPhrase))
        Dim iStopWatchTick As Integer = System.Environment.TickCount
        ' SaveChanges builds this same path when it writes.
        Dim sLanguageFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "LanguageResources.txt"
        Dim sLine() As String = Nothing
        Dim mPhraseArray() As String = New String(0) {}

        Try
            mLoadFailed = False
            If System.IO.File.Exists(sLanguageFile) = True Then
                Try
                    Dim mStreamReader As System.IO.StreamReader
                    mStreamReader = New System.IO.StreamReader(sLanguageFile, True)
                    Dim sLanguageAsString As String = mStreamReader.ReadToEnd
                    ' Lines are split on CRLF, matching the line ends SaveChanges writes.
                    mPhraseArray = Split(sLanguageAsString, vbNewLine)
                    mStreamReader.Close()
                Catch ex As Exception
                    mLoadFailed = True
                    ' The rethrow skips the Clear below, so p_PhraseList keeps its old rows and
                    ' the error reaches ErrorOccurred through the outer Catch.
                    Throw
                End Try
            Else
                ' The file's presence alone decides the source; the resource is never merged with
                ' the file.
                mPhraseArray = Split(My.Resources.LanguageResources.ToString, vbNewLine)
            End If

            p_PhraseList.Clear()

            For i As Integer = 0 To UBound(mPhraseArray)
                If mPhraseArray(i) <> "" Then
                    sLine = Split(mPhraseArray(i), vbTab)
                    Try
                        Dim pPhrase As New clsPhrase
                        ' A column is taken only if a tab follows it. For "Hello" TAB TAB
                        ' "Bonjour" TAB, UBound is 3, giving English Hello, an empty example and
                        ' French Bonjour. A line with no tab yields a row with an empty English
                        ' key.
                        If UBound(sLine) > 0 Then
                            pPhrase.EnglishVersion = sLine(0)
                        End If
                        If UBound(sLine) > 1 Then
                            pPhrase.EnglishExample = sLine(1)
                        End If
                        If UBound(sLine) > 2 Then
                            pPhrase.FrenchVersion = sLine(2)
                        End If
                        If UBound(sLine) > 3 Then
                            pPhrase.SpanishVersion = sLine(3)
                        End If
                        If UBound(sLine) > 4 Then
                            pPhrase.GermanVersion = sLine(4)
                        End If
                        If UBound(sLine) > 5 Then
                            pPhrase.PortugueseVersion = sLine(5)
                        End If
                        If UBound(sLine) > 6 Then
                            pPhrase.ChineseVersion = sLine(6)
                        End If
                        p_PhraseList.Add(pPhrase)
                    Catch ex As Exception
                        'Skip lines with Indexing errors.
                    End Try
                End If
            Next
            SortAndIndexPhrases(p_PhraseList)
        Catch ex As Exception
            RaiseEvent ErrorOccurred(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the list with SortPhrases, then records in charLocations where each run of phrases
    ''' sharing a first character begins. The sort ignores case, so runs of 'a' and 'A' can
    ''' interleave; each change of character records a position, and the lowest one is kept.
    ''' Example: sorted ["", "add", "Apply", "box"] sets 'a' to 1, 'A' to 2 and 'b' to 3, unless
    ''' lower values are already there.
    ''' </summary>
    Private Sub SortAndIndexPhrases(p_PhraseList As List(Of clsPhrase))
        Try
            Dim mySort As Comparison(Of clsPhrase) = AddressOf SortPhrases

            p_PhraseList.Sort(mySort)
            mySort = Nothing

            ' Nothing gives Chr(0), so the first non-empty key always counts as a change of
            ' character.
            Dim pPrevChar As Char = Nothing
            Dim pCurrChar As Char = Nothing
            Dim pCurrCharAsInt As Integer = -1
            For pPhraseIndex As Integer = 0 To p_PhraseList.Count - 1
                ' A row with an empty key has no first character to index.
                If String.IsNullOrEmpty(p_PhraseList(pPhraseIndex).EnglishVersion) = True Then
                    Continue For
                End If
                Try
                    pCurrChar = p_PhraseList(pPhraseIndex).EnglishVersion.Chars(0)
                    If pCurrChar <> pPrevChar Then
                        pPrevChar = pCurrChar
                        ' A code outside 0 to 255 makes the array access below throw, and the
                        ' catch skips just that phrase.
                        pCurrCharAsInt = Asc(pCurrChar)
                        ' The lowest position seen for a code is kept.
                        If charLocations(pCurrCharAsInt) = -1 OrElse pPhraseIndex < charLocations(pCurrCharAsInt) Then
                            charLocations(pCurrCharAsInt) = pPhraseIndex
                        End If
                    End If
                Catch ex As Exception
                    'Bad Character in Language Amendments file
                End Try
            Next
        Catch ex As Exception
            RaiseEvent ErrorOccurred(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Merges the modified rows of mPhraseList into a fresh read of the file and rewrites it, so
    ''' rows added to the file in the meantime are kept. For a row already in the file, only
    ''' EnglishExample is copied across; a row that is not there is appended as a clone after the
    ''' sorted file rows. With pReloadRESFileAfter True, mPhraseList is then reloaded from the
    ''' written file.
    ''' </summary>
    Public Sub SaveChanges(pReloadRESFileAfter As Boolean)
        If changesNeedSaving = False Then Exit Sub
        ' Cleared first and set again only when the read fails, so the next call retries; a
        ' failure later in the save leaves it False.
        changesNeedSaving = False
        Try
            Dim sLanguageFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "LanguageResources.txt"
            Dim pMasterPhraseList As New List(Of clsLanguageResources.clsPhrase)
            LoadLanguageFile(pMasterPhraseList)
            ' After a failed read the master list is empty, and writing from it would drop every
            ' row already in the file.
            If mLoadFailed = True Then
                changesNeedSaving = True
                Exit Sub
            End If
            Dim pFound As Boolean = False
            For j As Integer = 0 To mPhraseList.Count - 1
                'Only add English and English Example changes for now.
                If mPhraseList(j).Modified = True Then
                    For i As Integer = 0 To pMasterPhraseList.Count - 1
                        pFound = False
                        ' Keys are compared with =, and the first match wins.
                        If mPhraseList(j).EnglishVersion = pMasterPhraseList(i).EnglishVersion Then
                            pMasterPhraseList(i).EnglishExample = mPhraseList(j).EnglishExample
                            pFound = True
                            Exit For
                        End If
                    Next
                    If pFound = False Then
                        ' Cloning keeps the master list from sharing row objects with mPhraseList.
                        pMasterPhraseList.Add(mPhraseList(j).Clone)
                    End If
                End If
            Next

            Dim pBuffer As New StringBuilder
            For i As Integer = 0 To pMasterPhraseList.Count - 1
                pBuffer.Append(pMasterPhraseList(i).GetPhrasesAsString & vbCrLf)
            Next
            ' The whole file is replaced in one write, with appended rows at the end; the loader
            ' sorts them on the next load.
            System.IO.File.WriteAllText(sLanguageFile, pBuffer.ToString)

            If pReloadRESFileAfter = True Then
                ' The reload rebuilds every row from the file, which also clears all Modified
                ' flags.
                LoadLanguageFile(mPhraseList)
            End If
        Catch ex As Exception
            RaiseEvent ErrorOccurred(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Orders rows by English key ignoring case, with Nothing first. Keys that differ only in case
    ''' compare as 0, and List.Sort is not stable, so the order between them is not fixed.
    ''' </summary>
    Private Function SortPhrases(x As clsLanguageResources.clsPhrase, y As clsLanguageResources.clsPhrase) As Integer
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
                Return System.String.Compare(x.EnglishVersion, y.EnglishVersion, True)
            End If
        End If
    End Function

    ''' <summary>
    ''' The table is loaded as the object is built; a load error is only reported through
    ''' ErrorOccurred and leaves the table empty.
    ''' </summary>
    Public Sub New()
        LoadLanguageFile(mPhraseList)
    End Sub

End Class
