Imports System.Text
Imports System.IO

''' <summary>
''' Translates English interface phrases into the selected language using a tab-separated resource
''' file. A phrase requested but not yet present is added and later written back by SaveChanges.
''' </summary>
Public Class clsLanguageResources
    ''' <summary>
    ''' One resource line holds the English key, a filled-in English example, then French, Spanish,
    ''' German, Portuguese and Chinese. An empty string marks a missing translation.
    ''' </summary>
    Public Class clsPhrase
        Private mEnglishVersion As String = ""
        Private mEnglishExample As String = ""
        Private mFrenchVersion As String = ""
        Private mSpanishVersion As String = ""
        Private mGermanVersion As String = ""
        Private mPortugueseVersion As String = ""
        Private mChineseVersion As String = ""
        Private mModified As Boolean = False

        Public Function Clone() As clsPhrase
            ' Every field is a String or a Boolean, so this shallow copy is independent of the
            ' original.
            Return Me.MemberwiseClone
        End Function

        Property Modified() As Boolean
            Get
                Return mModified
            End Get
            Set(ByVal value As Boolean)
                mModified = value
            End Set
        End Property

        Public Property EnglishExample() As String
            Get
                Return mEnglishExample
            End Get
            Set(ByVal value As String)
                mEnglishExample = value
            End Set
        End Property

        Public Property ChineseVersion() As String
            Get
                Return mChineseVersion
            End Get
            Set(ByVal value As String)
                mChineseVersion = value
            End Set
        End Property

        Public Property PortugueseVersion() As String
            Get
                Return mPortugueseVersion
            End Get
            Set(ByVal value As String)
                mPortugueseVersion = value
            End Set
        End Property

        Public Property EnglishVersion() As String
            Get
                Return mEnglishVersion
            End Get
            Set(ByVal value As String)
                mEnglishVersion = value
            End Set
        End Property

        Public Property FrenchVersion() As String
            Get
                Return mFrenchVersion
            End Get
            Set(ByVal value As String)
                mFrenchVersion = value
            End Set
        End Property

        Public Property SpanishVersion() As String
            Get
                Return mSpanishVersion
            End Get
            Set(ByVal value As String)
                mSpanishVersion = value
            End Set
        End Property

        Public Property GermanVersion() As String
            Get
                Return mGermanVersion
            End Get
            Set(ByVal value As String)
                mGermanVersion = value
            End Set
        End Property

        Public Function GetPhrasesAsString() As String
            ' The column order must match the reading order in LoadLanguageFile. The trailing tab
            ' gives each line eight fields, so UBound is 7 on reload and the Chinese column passes
            ' its "> 6" check.
            Return mEnglishVersion & vbTab & mEnglishExample & vbTab & mFrenchVersion & vbTab & mSpanishVersion & vbTab & mGermanVersion & vbTab & mPortugueseVersion & vbTab & mChineseVersion & vbTab
        End Function
    End Class

    Private mLanguage As Languages
    Private mPhraseList As New List(Of clsPhrase)
    ''' <summary>
    ''' This index runs from character code 0 to 255. Each slot holds the first list position of
    ''' phrases starting with that character in the last sorted list; a slot never set is 0, the top.
    ''' </summary>
    Private charLocations(255) As Integer
    Private changesNeedSaving As Boolean = False
    Private loadFailed As Boolean = False

    Public Event ErrorOccurred(ByVal pEx As Exception)

    ''' <summary>
    ''' Returns the phrase in the current language, with {0}, {1}... filled from pVariables and
    ''' &lt;BR&gt; turned into a line break. An unknown phrase is returned in English and added to
    ''' the list. Errors are raised through ErrorOccurred, not thrown.
    ''' </summary>
    Public Function GetPhrase(ByVal pEnglishPhraseToTranslate As String, ByVal pVariables() As String) As String
        Dim ascCharCode As Integer
        Dim j As Integer
        Dim k As Integer
        Dim translatedPhrase As String
        Dim charLocation As Integer
        Dim firstChar As Char
        Dim newPhrase As clsPhrase

        Try
            'See if the phrase already exists in the phrase list

            'Return straight away if the phrase is empty
            If String.IsNullOrEmpty(pEnglishPhraseToTranslate) Then
                Return ""
            Else
                firstChar = pEnglishPhraseToTranslate.Chars(0)
                charLocation = 0
                k = 0
            End If

            'See if the first char of the english phrase exists in the phraselist. charLocations() is an array referencing the start of an English phrase's first character
            'in a sorted index of phrases
            ascCharCode = Asc(firstChar)
            translatedPhrase = ""

            ' A code outside 0-255 fails this lookup and the error is ignored, so the search
            ' starts at position 0. The scan below then runs to the end of the list and needs an
            ' exact, case-sensitive match.
            Try
                charLocation = Me.charLocations(ascCharCode)
            Catch ex As Exception
            End Try

            'Loop through all phrases from charLocations(ascCharCode) onwards
            For j = charLocation To mPhraseList.Count - 1
                'Found match
                If String.Compare(Me.mPhraseList(j).EnglishVersion, pEnglishPhraseToTranslate, False) = 0 Then
                    'If it is found, return the translated version to the corresponding language
                    Select Case Me.mLanguage
                        Case Languages.English
                            translatedPhrase = Me.ParseLanguagePhrase(pEnglishPhraseToTranslate, pVariables)
                            ' In English, the first filled-in use of a placeholder phrase is
                            ' stored as its example for translators. Marking the phrase as
                            ' modified makes SaveChanges write it.
                            If pEnglishPhraseToTranslate.Contains("{0}") AndAlso mPhraseList(j).EnglishExample.Length = 0 Then
                                mPhraseList(j).EnglishExample = translatedPhrase
                                changesNeedSaving = True
                                mPhraseList(j).Modified = True
                            End If
                            Return translatedPhrase

                        Case Languages.French
                            ' An empty translation falls back to the English text, for this and
                            ' each language below.
                            If Me.mPhraseList(j).FrenchVersion.Length = 0 Then
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).EnglishVersion, pVariables)
                            Else
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).FrenchVersion, pVariables)
                            End If

                        Case Languages.German
                            If Me.mPhraseList(j).GermanVersion.Length = 0 Then
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).EnglishVersion, pVariables)
                            Else
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).GermanVersion, pVariables)
                            End If

                        Case Languages.Chinese
                            If Me.mPhraseList(j).ChineseVersion.Length = 0 Then
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).EnglishVersion, pVariables)
                            Else
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).ChineseVersion, pVariables)
                            End If

                        Case Languages.Portuguese
                            If Me.mPhraseList(j).PortugueseVersion.Length = 0 Then
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).EnglishVersion, pVariables)
                            Else
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).PortugueseVersion, pVariables)
                            End If

                        Case Languages.Spanish
                            If Me.mPhraseList(j).SpanishVersion.Length = 0 Then
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).EnglishVersion, pVariables)
                            Else
                                Return Me.ParseLanguagePhrase(Me.mPhraseList(j).SpanishVersion, pVariables)
                            End If
                    End Select
                End If
            Next
        Catch exp As Exception
            RaiseEvent ErrorOccurred(exp)
        End Try

        'The phrase does not exist in the language resources file
        'Need to find out the values of all the {0}
        Try
            ' This point is reached when the phrase was not found, or when the lookup above threw.
            Dim englishVersionNotYetParsed As String
            englishVersionNotYetParsed = Me.ParseLanguagePhrase(pEnglishPhraseToTranslate, pVariables)

            Dim newPhraseToAdd As New clsPhrase
            newPhraseToAdd.EnglishVersion = pEnglishPhraseToTranslate

            'If the phrase contains {0}, {1} etc., then when the phrase is translated, add the english example to the res file
            If pEnglishPhraseToTranslate.Contains("{") AndAlso Not englishVersionNotYetParsed.Contains("{") Then
                ' The example is kept only if every placeholder was filled. For example, "Copied
                ' {0} files" with {"3"} gives "Copied 3 files", but with no variables the braces
                ' remain and no example is stored.
                newPhraseToAdd.EnglishExample = englishVersionNotYetParsed
            End If

            newPhraseToAdd.Modified = True

            Me.mPhraseList.Add(newPhraseToAdd)
            Me.SortAndIndexPhrases(Me.mPhraseList)
            Me.changesNeedSaving = True
            Return englishVersionNotYetParsed
        Catch exp As Exception
            RaiseEvent ErrorOccurred(exp)
            ' If adding the phrase fails, the input is returned untouched, without placeholders
            ' filled.
            Return pEnglishPhraseToTranslate
        End Try
    End Function

    ''' <summary>
    ''' Each {i} is replaced at every occurrence. A placeholder with no matching variable stays as
    ''' it is, so "{0} of {1}" with {"2"} gives "2 of {1}".
    ''' </summary>
    Private Function ParseLanguagePhrase(ByVal p_Phrase As String, ByVal p_Variables() As String) As String
        Dim i As Integer

        If p_Phrase.Length = 0 Then
            Return p_Phrase
        End If

        If p_Variables Is Nothing Then
            ' With no variables, only <BR> is converted.
            Return Replace(p_Phrase, "<BR>", vbCrLf)
        End If

        If p_Phrase.Length = 0 Then
            Return ""
        End If

        For i = 0 To p_Variables.Length - 1
            p_Phrase = Replace(p_Phrase, "{" & i & "}", p_Variables(i))
            p_Phrase = Replace(p_Phrase, "<BR>", vbCrLf)
            'If multiple occurances, then replace them all
        Next

        p_Phrase = Replace(p_Phrase, "<BR>", vbCrLf)
        Return p_Phrase
    End Function

    ''' <summary>
    ''' Fills p_PhraseList from LanguageResources.txt beside the executable, or from the embedded
    ''' copy when no such file exists. The list is cleared first, so each load replaces its
    ''' contents; when the file exists but cannot be read, the list is left as it was.
    ''' </summary>
    Public Sub LoadLanguageFile(ByVal p_PhraseList As List(Of clsPhrase))
        Dim t As Integer = Environment.TickCount

        Dim resFileName As String = AppDomain.CurrentDomain.BaseDirectory & "LanguageResources.txt"
        'Load resource file from hard-disk
        Dim tempPhraseList() As String = New String(0) {}
        Dim tempPhrase() As String
        Dim i As Integer
        Dim line As String
        Dim newPhrase As clsPhrase

        loadFailed = False
        Try
            'If the .res file exists in the program installtion path, load that. 
            'If not, then load the internal resource (compiled into exe) one
            If File.Exists(resFileName) Then
                Try
                    Dim sr As StreamReader = New StreamReader(resFileName, True)
                    Dim fileText As String = sr.ReadToEnd
                    ' Lines are split on CRLF only.
                    tempPhraseList = Split(fileText, vbCrLf)
                    sr.Close()
                Catch exp As Exception
                    loadFailed = True
                    RaiseEvent ErrorOccurred(exp)
                    Exit Sub
                End Try
            Else
                'If it doesnt, use the compiled version
                tempPhraseList = Split(My.Resources.LanguageResources.ToString, vbCrLf)
            End If

            p_PhraseList.Clear()

            'Populate the raw text phraseList with the .res file or My.Resources.LanguageResources
            For i = 0 To UBound(tempPhraseList)
                ' Blank lines are skipped, including the empty piece after the final line break.
                If tempPhraseList(i) <> "" Then
                    'Parse .res line into English, French etc.
                    tempPhrase = Split(tempPhraseList(i), vbTab)

                    Try
                        newPhrase = New clsPhrase()

                        ' A column is read only when a later column exists. A line with no tab
                        ' therefore keeps an empty English key.
                        If UBound(tempPhrase) > 0 Then
                            newPhrase.EnglishVersion = tempPhrase(0)
                        End If

                        If UBound(tempPhrase) > 1 Then
                            newPhrase.EnglishExample = tempPhrase(1)
                        End If

                        If UBound(tempPhrase) > 2 Then
                            newPhrase.FrenchVersion = tempPhrase(2)
                        End If

                        If UBound(tempPhrase) > 3 Then
                            newPhrase.SpanishVersion = tempPhrase(3)
                        End If

                        If UBound(tempPhrase) > 4 Then
                            newPhrase.GermanVersion = tempPhrase(4)
                        End If

                        If UBound(tempPhrase) > 5 Then
                            newPhrase.PortugueseVersion = tempPhrase(5)
                        End If

                        If UBound(tempPhrase) > 6 Then
                            newPhrase.ChineseVersion = tempPhrase(6)
                        End If

                        p_PhraseList.Add(newPhrase)
                    Catch exp As Exception
                    End Try
                End If
            Next

            Me.SortAndIndexPhrases(p_PhraseList)
        Catch exp As Exception
            RaiseEvent ErrorOccurred(exp)
        End Try
    End Sub

    Private Sub SortAndIndexPhrases(ByVal p_PhraseList As List(Of clsPhrase))
        'Index the phrases in the p_phraseList for quick lookups.

        'The charLocations() array contains references to the first occurance of a phrase e.g. "A" "B" "C" ... this is used
        'as the beginning of the loop when looking up a phrase

        'Sort the phrases
        Dim compy As Comparison(Of clsPhrase)

        Try
            compy = New Comparison(Of clsPhrase)(AddressOf SortPhrases)
            p_PhraseList.Sort(compy)
            compy = Nothing

            ' Starting from Chr(0) makes sure the first non-empty phrase records its starting
            ' character.
            Dim previousCharCode As Char = Chr(0)
            Dim currentCharCode As Char = Chr(0)
            Dim asciCharCode As Integer = -1
            Dim i As Integer
            Dim indexed(255) As Boolean

            'This loop works, since the clsPhrase list has been sorted by English value
            For i = 0 To p_PhraseList.Count - 1
                If String.IsNullOrEmpty(p_PhraseList(i).EnglishVersion) Then
                    Continue For
                End If

                Try
                    currentCharCode = p_PhraseList(i).EnglishVersion.Chars(0)

                    'Ensure an entry is only added for a phrase just once. If another phrase starts with say "A", 
                    '   don't index it again
                    If currentCharCode <> previousCharCode Then
                        ' Only the first position of each character in this pass is written.
                        previousCharCode = currentCharCode
                        asciCharCode = Asc(currentCharCode)

                        'Check if this character has not been indexed yet in this pass
                        If Not indexed(asciCharCode) Then
                            indexed(asciCharCode) = True
                            'Save the index of the first char of phrase. This is used a the starting 
                            'point for the loop in GetPhrase when looking for a phrase
                            Me.charLocations(asciCharCode) = i
                        End If
                    End If
                Catch exp As Exception
                End Try
            Next

        Catch exp As Exception
            RaiseEvent ErrorOccurred(exp)
        End Try
    End Sub

    ''' <summary>
    ''' Changes are merged into the file as it is now on disk, so edits made to the file since
    ''' loading are kept. The flag is cleared before writing.
    ''' </summary>
    Public Sub SaveChanges(ByVal pReloadRESFileAfter As Boolean)
        If Not changesNeedSaving Then Exit Sub
        changesNeedSaving = False
        'Re-write to resource file here
        'If a phrase has been added to the Resource file, then add the new phrase into the actual resource file.

        Try
            Dim resFileName As String = AppDomain.CurrentDomain.BaseDirectory & "LanguageResources.txt"
            'New implementation. Read the file, if any new phrases have been added, then add them to the file

            Dim refreshedPhraseList As New List(Of clsPhrase)
            ' This reads the embedded copy if the file does not exist, so the first save writes
            ' out the full phrase set.
            LoadLanguageFile(refreshedPhraseList)
            If loadFailed Then
                changesNeedSaving = True
                Exit Sub
            End If

            Dim phraseFound As Boolean = False

            'Loop through all the phrases in the english version
            For i As Integer = 0 To mPhraseList.Count - 1
                'If the phrase of the .res file differs from the hard-coded resources, then add it to the .res file (since the user has edited it)
                If mPhraseList(i).Modified Then
                    ' For a phrase already in the file, only its English example is taken from
                    ' memory, so translations in the file take precedence. A phrase missing from
                    ' the file is appended whole.
                    For j As Integer = 0 To refreshedPhraseList.Count - 1
                        phraseFound = False
                        'The english version is the same for both
                        If mPhraseList(i).EnglishVersion = refreshedPhraseList(j).EnglishVersion Then
                            'Therefore the translated version has been modified, override it in the resource file
                            refreshedPhraseList(j).EnglishExample = mPhraseList(i).EnglishExample
                            phraseFound = True
                            Exit For
                        End If
                    Next

                    'No phrase in the resource file, therefore add it
                    If Not phraseFound Then
                        refreshedPhraseList.Add(mPhraseList(i).Clone)
                    End If
                End If
            Next

            'Save to file here
            Dim sb As New StringBuilder

            For j As Integer = 0 To refreshedPhraseList.Count - 1
                sb.AppendLine(refreshedPhraseList(j).GetPhrasesAsString)
            Next

            ' Written as UTF-8, which the StreamReader in LoadLanguageFile reads by default.
            File.WriteAllText(resFileName, sb.ToString)

            If pReloadRESFileAfter Then
                ' Reloading aligns the in-memory list with what was written and clears the
                ' Modified flags.
                LoadLanguageFile(mPhraseList)
            End If
        Catch exp As Exception
            RaiseEvent ErrorOccurred(exp)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing sorts before any phrase. Otherwise phrases compare by English text, ignoring case.
    ''' </summary>
    Private Function SortPhrases(ByVal x As clsPhrase, ByVal y As clsPhrase) As Integer
        If x Is Nothing Then
            If y Is Nothing Then
                ' Both equal - return 0
                Return 0
            Else
                ' x is nothing, but y is not
                Return -1
            End If
        Else
            ' y is nothing, but x is not
            If y Is Nothing Then
                Return 1
            End If
        End If

        Dim intResult As Integer

        intResult = String.Compare(x.EnglishVersion, y.EnglishVersion, True)

        Return intResult
    End Function

    Public Sub New()
        LoadLanguageFile(mPhraseList)
    End Sub

    Public Property Language() As Languages
        Get
            Return Me.mLanguage
        End Get
        Set(ByVal value As Languages)
            Me.mLanguage = value
        End Set
    End Property
End Class
