' Collects error records in memory and appends them to ClientErrors.txt under the owner's
' ApplicationPath. A local exception becomes one record: the machine name and application name,
' then ChrW(1) before the version, the timestamp and the formatted exception chain. A batch from a
' client arrives as one string and is split on ChrW(2) into many records. GetDebugLogsAsString
' joins the list, SaveDebugLogsToFile appends that text, and ClearDebugLog empties it. Saving does
' not clear the list, so unless ClearDebugLog runs between saves, the same records are written
' again.
Option Compare Text

Imports System.IO
Imports System.Xml.Serialization

Partial Public Class clsApplicationData
    Partial Public Class clsDebugLog
        ''' <summary>
        ''' Records in arrival order; duplicates are kept and the list only shrinks through
        ''' ClearDebugLog.
        ''' </summary>
        Private m_DebugLogList As New List(Of String)

        ''' <summary>
        ''' Reads name, version and path from the owner given to the constructor, so a missing owner
        ''' makes the append throw; the Catch swallows that and nothing is logged.
        ''' </summary>
        Public Function AddDebugLog(ByVal pException As Exception, Optional pExtraInformation As String = "") As Boolean
            Try
                ' "HH:mm:ss" uses the culture's time separator for each ':', which can be '.', so
                ' the Replace forces colons.
                m_DebugLogList.Add(System.Environment.MachineName & ": " & m_ReferenceToApplicationData.ApplicationName _
                                   & ChrW(1) & m_ReferenceToApplicationData.ApplicationVersion & ChrW(1) & Now.ToString("yyyy-MM-dd HH:mm:ss").Replace(".", ":") & ChrW(1) & FormatException(pException, pExtraInformation))
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Appends the outer exception's ToString, then each InnerException's ToString in turn with
        ''' no separator, walking down by reassigning the ByVal parameter.
        ''' </summary>
        Private Function FormatException(ByVal p_Ex As Exception, Optional pExtraInformation As String = "") As String
            '----------------------------------
            'Format exceptions for showing
            '----------------------------------
            Dim l_strReturn As String = ""

            Try
                Dim l_ExToReturn As Exception = Nothing
                ' A Nothing exception throws here, and the method then returns "".
                l_strReturn &= p_Ex.ToString
                While Not p_Ex.InnerException Is Nothing
                    l_strReturn &= p_Ex.InnerException.ToString
                    p_Ex = p_Ex.InnerException
                End While

                ' Extra information is added only when non-empty, after a ",Extra Information = "
                ' label.
                If pExtraInformation <> "" Then
                    l_strReturn &= ",Extra Information = " & pExtraInformation
                End If

            Catch ex As Exception

            End Try

            Return l_strReturn
        End Function


        ''' <summary>
        ''' Each piece is stored unchanged as its own record, so a trailing ChrW(2) adds an empty
        ''' record, and Nothing input throws and is swallowed.
        ''' </summary>
        Public Function AddDebugLog(ByVal pExpectionsFromClient As String) As Boolean
            Try
                Dim items() As String = pExpectionsFromClient.Split(ChrW(2))
                m_DebugLogList.AddRange(items)
            Catch ex As Exception

            End Try
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_DebugLogList.Count
            End Get
        End Property

        Public Function GetDebugLogsAsString(ByVal pSplitChar As String) As String
            '-------------------------------
            'Get a string that represents the debug logs
            '-------------------------------
            Try
                ' Starts with CRLF so appended text begins on a fresh line; the separator goes
                ' only between records, e.g. records A and B with vbCrLf give CRLF A CRLF B, and
                ' an empty list gives just CRLF.
                Dim l_strReturn As String = vbCrLf
                For i As Integer = 0 To m_DebugLogList.Count - 1
                    If i = m_DebugLogList.Count - 1 Then
                        l_strReturn &= m_DebugLogList(i)
                    Else
                        l_strReturn &= m_DebugLogList(i) & pSplitChar
                    End If

                Next
                Return l_strReturn

            Catch ex As Exception

            End Try

            Return ""
        End Function

        Public Sub SaveDebugLogsToFile()
            '------------------------------------
            'Save debug logs to the file
            '------------------------------------

            Try
                ' Without an owner there is no path, so nothing is written.
                If m_ReferenceToApplicationData Is Nothing Then Exit Sub
                Try
                    If File.Exists(m_ReferenceToApplicationData.ApplicationPath & "ClientErrors.txt") Then
                        ' Files over 1,000,000 bytes are deleted so the append below starts a new
                        ' file; a failed check is ignored and the write still runs.
                        If My.Computer.FileSystem.GetFileInfo(m_ReferenceToApplicationData.ApplicationPath & "ClientErrors.txt").Length > 1000000 Then
                            File.Delete(m_ReferenceToApplicationData.ApplicationPath & "ClientErrors.txt")
                        End If
                    End If
                    'Add the strings
                Catch ex As Exception

                End Try
                If m_DebugLogList.Count > 0 Then
                    ReadToOrWriteToTextFile(m_ReferenceToApplicationData.ApplicationPath & "ClientErrors.txt", GetDebugLogsAsString(vbCrLf), ReadOrWrite.WriteAppend, False)
                End If
            Catch ex As Exception

            End Try
        End Sub

        Public Sub ClearDebugLog()
            '-------------------------------
            'Clear debug log
            '-------------------------------
            Try
                m_DebugLogList.Clear()
            Catch ex As Exception

            End Try
        End Sub

        Public Sub New(ByRef pReferenceToApplicationData As clsApplicationData)
            m_ReferenceToApplicationData = pReferenceToApplicationData
        End Sub




    End Class
End Class
