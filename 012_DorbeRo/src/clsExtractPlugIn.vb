Imports System.Text.RegularExpressions

''' <summary>
''' Checks pages against rules and pulls content out of them, all with regular expressions.
''' DoesPlugInMatchRules is the public entry point and works on the HTML it is passed.
''' ExtractAllContentFromPlugIn reads the page held in _strHTMLContent. It also fills
''' _strScreenshotLink as a side effect.
''' </summary>
Public Class clsExtractPlugIn
    Private _strHTMLContent As String
    Private _strCSSLink As String
    Private _strJSLink As String
    Private _strScreenshotLink As String
    ''' <summary>
    ''' Scratch buffer shared by the sections of ExtractAllContentFromPlugIn. Each section
    ''' overwrites it before reading it, so no text carries over between sections.
    ''' </summary>
    Private strTempContent As String


    ''' <summary>
    ''' Pairs a field name with text that is built up through repeated AddContent calls.
    ''' </summary>
    Private Class clsExtractedPlugInContent
        Private m_strFieldName As String
        Private m_strContent As String


        ReadOnly Property FieldName() As String
            Get
                Return m_strFieldName
            End Get

        End Property

        ReadOnly Property Content() As String
            Get
                Return m_strContent
            End Get

        End Property


        Public Sub AddContent(ByVal strContent As String)
            ' Each call appends the text plus CRLF. The first call starts from Nothing, which VB
            ' concatenation treats as empty, so AddContent("a") then AddContent("b") gives "a"
            ' CRLF "b" CRLF.
            m_strContent += strContent + ControlChars.CrLf
        End Sub

        Public Sub New(ByVal strFieldName As String)
            m_strFieldName = strFieldName
        End Sub

    End Class

    ''' <summary>
    ''' Joins capture group 1 of every match, each followed by two CRLFs. For example,
    ''' "&lt;p&gt;(.*?)&lt;/p&gt;" on "&lt;p&gt;x&lt;/p&gt;&lt;p&gt;y&lt;/p&gt;" yields "x" CRLF
    ''' CRLF "y" CRLF CRLF. Null or empty input returns "" without running the regex.
    ''' </summary>
    Private Function ExtractField(ByVal strMatchExpression As String, ByVal strTxtToExtractFrom As String) As String
        Dim strReturnValues As String = ""

        If String.IsNullOrEmpty(strTxtToExtractFrom) = False Then
            Dim objRegMatchRules As New Regex(strMatchExpression)
            Dim matches As MatchCollection = objRegMatchRules.Matches(strTxtToExtractFrom)

            For Each match As Match In matches
                Dim GroupObject As Group = match.Groups()(1)
                strReturnValues += GroupObject.Value + ControlChars.CrLf + ControlChars.CrLf
            Next

        End If

        Return strReturnValues
    End Function

    ''' <summary>
    ''' Returns group 1 only when the pattern matches exactly once. Zero matches, several matches or
    ''' any exception (such as a bad pattern or null input) all give "".
    ''' </summary>
    Private Function GetSingleContent(ByVal strExpToMatch As String, ByVal strContentToSearch As String) As String
        Dim strReturnValue As String = ""

        Try
            Dim objRegBodyToExtract As New Regex(strExpToMatch)
            Dim Matches As MatchCollection = objRegBodyToExtract.Matches(strContentToSearch)

            If Matches.Count = 1 Then
                Dim GroupData As Group = Matches(0).Groups()(1)
                strReturnValue = GroupData.Value
            Else
                strReturnValue = ""
            End If

        Catch ex As Exception

        End Try

        Return strReturnValue
    End Function

    ''' <summary>
    ''' The tag argument is a regex pattern, and every occurrence is removed. If an exception
    ''' occurs, the result is "" rather than the unchanged input.
    ''' </summary>
    Private Function StripTagFromContent(ByVal strTagToStrip As String, ByVal strContentToParse As String) As String
        Dim strReturnValue As String = ""

        Try

            strContentToParse = Regex.Replace(strContentToParse, strTagToStrip, "")
            strReturnValue = strContentToParse
        Catch

        End Try


        Return strReturnValue
    End Function

    ''' <summary>
    ''' Gives False both when nothing matches and when the regex throws, for example on a bad
    ''' pattern or Nothing content.
    ''' </summary>
    Private Function DoesContentMatch(ByVal strExpToMatch As String, ByVal strContentToMatch As String) As Boolean
        Dim bContentMatch As Boolean = False
        Dim objRegSearch As Regex

        Try
            objRegSearch = New Regex(strExpToMatch)
            bContentMatch = objRegSearch.IsMatch(strContentToMatch)
        Catch ex As Exception

        End Try

        Return bContentMatch
    End Function

    ''' <summary>
    ''' Builds the list in a fixed order: latest news, links, divider, what's new, improveis,
    ''' getinv, increstime, shalping, then advertisement. That makes nine entries per call, even
    ''' when a section is absent.
    ''' </summary>
    Private Function ExtractAllContentFromPlugIn() As ArrayList
        Dim arsContent As New ArrayList
        Dim objExtractedContent As clsExtractedPlugInContent

        'Extract the Screenshot
        If Me.DoesContentMatch("id=""im-plugin""", Me._strHTMLContent) = False Then
            Me._strScreenshotLink = ""
        Else
            ' The screenshot is read only if the marker id is present. It is the src of the first
            ' img after the thumbnail id, and it stays "" unless that pattern matches exactly
            ' once.
            Me._strScreenshotLink = Me.GetSingleContent("id=""thumbnail""(?:.|\n)*?<img(?:.|\n)*?src=""(.*?)""", Me._strHTMLContent)
        End If


        'Extract Latest News
        objExtractedContent = New clsExtractedPlugInContent("messenger-latestnews")
        ' This section uses ExtractField, so every matching list is collected. The later sections
        ' use GetSingleContent and give up when a list id appears more than once.
        objExtractedContent.AddContent(Me.ExtractField("id=""messenger-latestnews""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent))
        arsContent.Add(objExtractedContent)

        'Extract the Links "a"
        Me.strTempContent = Me.GetSingleContent("id=""links_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf

        ' Removing li tags leaves the anchors inline for the next pattern. The two appended CRLFs
        ' keep the buffer non-empty, so ExtractField still runs when the list is missing and
        ' simply finds nothing; the entry then holds just a CRLF.
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)

        objExtractedContent = New clsExtractedPlugInContent("messenger-links")
        ' Group 1 is the anchor's inner text, so the href is dropped. For example, <a
        ' href="x">Home</a> contributes "Home".
        objExtractedContent.AddContent(Me.ExtractField("<a(?:.|\n)*?>((?:.|\n)*?)</a>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        'Extract the Divider
        Me.strTempContent = Me.GetSingleContent("id=""divider_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)
        objExtractedContent = New clsExtractedPlugInContent("messenger-divider")
        ' Only text inside p elements is kept. List items without a p produce nothing.
        objExtractedContent.AddContent(Me.ExtractField("<p>((?:.|\n)*?)</p>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        ''Extract WhatsNew
        Me.strTempContent = Me.GetSingleContent("id=""whatsnew_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)
        objExtractedContent = New clsExtractedPlugInContent("messenger-whatsnew")
        ' Same steps as the divider section, applied to the whatsnew_list block.
        objExtractedContent.AddContent(Me.ExtractField("<p>((?:.|\n)*?)</p>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        ''Extract ImproveIs
        Me.strTempContent = Me.GetSingleContent("id=""improveis_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)
        objExtractedContent = New clsExtractedPlugInContent("messenger-improveis")
        objExtractedContent.AddContent(Me.ExtractField("<p>((?:.|\n)*?)</p>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        ''Extract GetInc
        Me.strTempContent = Me.GetSingleContent("id=""getinv_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)
        objExtractedContent = New clsExtractedPlugInContent("messenger-getinv")
        ' The list id and the field name here both use "getinv".
        objExtractedContent.AddContent(Me.ExtractField("<p>((?:.|\n)*?)</p>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        ''Extract IncResTime
        Me.strTempContent = Me.GetSingleContent("id=""increstime_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)
        objExtractedContent = New clsExtractedPlugInContent("messenger-increstime")
        objExtractedContent.AddContent(Me.ExtractField("<p>((?:.|\n)*?)</p>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        ''Extract ShalPing
        Me.strTempContent = Me.GetSingleContent("id=""shalping_list""(?:.|\n)*?<ul(?:.|\n)*?>((?:.|\n)*?)</ul>", Me._strHTMLContent) + ControlChars.CrLf + ControlChars.CrLf
        Me.strTempContent = Me.StripTagFromContent("<li>", Me.strTempContent)
        Me.strTempContent = Me.StripTagFromContent("</li>", Me.strTempContent)
        objExtractedContent = New clsExtractedPlugInContent("messenger-shalping")
        objExtractedContent.AddContent(Me.ExtractField("<p>((?:.|\n)*?)</p>", Me.strTempContent))
        arsContent.Add(objExtractedContent)

        ''Extract Advertisement
        objExtractedContent = New clsExtractedPlugInContent("messenger-advertisement")
        ' Applied to the full page rather than to the scratch buffer, so it never goes through
        ' GetSingleContent or tag stripping.
        objExtractedContent.AddContent(Me.ExtractField("<div id=""advertisement_list""(.|\n)*?>", Me._strHTMLContent))
        arsContent.Add(objExtractedContent)

        Return arsContent
    End Function

    Private Function ProcessPlugIn() As ArrayList
        'Net Impact
        'Decision Pool
        'Last News
        'What's New?
        'Improveis
        'Get Increase
        'Inc Res Time
        'Shalping
        'Advertisement


        Dim arsContent As ArrayList

        Return arsContent
    End Function

    Private Function DoesBodyMatch(ByVal strBodyRule As String, ByVal arsHTMLContent As ArrayList) As Boolean
        Dim bMatchResult As Boolean = False

        Return bMatchResult
    End Function

    ''' <summary>
    ''' The body is tested first, and the head is read and tested only if the body rule passed; both
    ''' must match for True. If the page lacks a body or head, or has more than one,
    ''' GetSingleContent yields "". The rule is then tested against that empty text.
    ''' </summary>
    Public Function DoesPlugInMatchRules(ByVal strHTMLContent As String, ByVal strBodyExpMatch As String, ByVal strHeadExpMatch As String) As Boolean
        'Extract the Body
        Dim strBodyContent As String = Me.GetSingleContent("<body.*?>((.|\n)*?)</body>", strHTMLContent)
        Dim bReturnValue As Boolean = True

        ' Any regex failure inside DoesContentMatch comes back as False here, so a malformed rule
        ' rejects the page instead of throwing.
        If Me.DoesContentMatch(strBodyExpMatch, strBodyContent) = False Then bReturnValue = False

        'Extract the Head
        If bReturnValue = True Then
            ' The head uses the same exactly-one-match rule as the body.
            Dim strHeadContent As String = Me.GetSingleContent("<head.*?>((.|\n)*?)</head>", strHTMLContent)
            If Me.DoesContentMatch(strHeadExpMatch, strHeadContent) = False Then bReturnValue = False
        End If

        Return bReturnValue
    End Function

End Class
