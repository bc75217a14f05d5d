' Turns objects into XML text with XmlSerializer, either as a string or written to a file, and
' reads XML text back into an object of a given type. Each shared function works on its own, with
' no shared state. Failures come back as return values rather than exceptions: an empty string,
' False, or a freshly constructed object.
Imports System.IO
Imports System.xml.Serialization

Public Class clsXMLSerialise

    ''' <summary>
    ''' The serializer is built from the runtime type of the instance, so members of a derived type
    ''' are written too; any exception, including a Nothing instance, yields "".
    ''' </summary>
    Public Shared Function Serialise(ByVal p_ClassInstance As Object) As String
        Try
            Dim xmlStwr As XmlSerializer
            Dim sl As StringWriter
            Dim sOut As String

            xmlStwr = New XmlSerializer(p_ClassInstance.GetType())
            sl = New StringWriter()
            xmlStwr.Serialize(sl, p_ClassInstance)
            sOut = sl.ToString()
            xmlStwr = Nothing
            sl.Close()
            sl.Dispose()

            Return sOut

        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Shared Function SerialiseToFile(ByVal p_ClassInstance As Object, ByVal p_Filename As String, _
                            ByVal p_PropertiesToIgnoreCommaSeperatedLeaveBlankByDefault As String) As Boolean
        Try
            Dim xmlStwr As XmlSerializer
            Dim sl As StreamWriter

            Try
                ' A Nothing list throws here and is caught below, so the call returns False.
                If p_PropertiesToIgnoreCommaSeperatedLeaveBlankByDefault.Length = 0 Then
                    xmlStwr = New XmlSerializer(p_ClassInstance.GetType())
                Else
                    Dim xover As XmlAttributeOverrides
                    Dim xAttributes As XmlAttributes

                    xover = New XmlAttributeOverrides

                    xAttributes = New XmlAttributes()
                    xAttributes = New XmlAttributes()
                    xAttributes.XmlIgnore = True


                    ' Names are not trimmed, so "Id, Notes" registers " Notes". Every name shares
                    ' one XmlIgnore attribute set and applies only to the instance's own type, not
                    ' to nested member types.
                    Dim elements As String() = p_PropertiesToIgnoreCommaSeperatedLeaveBlankByDefault.Split(","c)
                    Dim element As String
                    Try
                        For Each element In elements
                            xover.Add(p_ClassInstance.GetType(), element, xAttributes)
                        Next

                    Catch ex As Exception
                    End Try
                    xmlStwr = New XmlSerializer(p_ClassInstance.GetType(), xover)
                End If


                ' StreamWriter creates the file or overwrites an existing one; an open failure
                ' returns False.
                sl = New StreamWriter(p_Filename)
                Using sl

                    xmlStwr.Serialize(sl, p_ClassInstance)

                    sl.Close()
                End Using
                xmlStwr = Nothing
                Return True

            Catch ex As Exception
                Return False
            End Try

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared Function DeSerialise(ByVal p_SerialsedString As String, ByVal p_ClassType As Type) As Object

        Try
            Dim xmlStwr As New XmlSerializer(p_ClassType)

            DeSerialise = xmlStwr.Deserialize(New StringReader(p_SerialsedString))

            'Fudge toOK erroronously returning nothing if no serialise object found
            Return DeSerialise

        Catch ex As Exception
            Try
                ' Malformed XML or a mismatched root falls back to a new instance from the
                ' parameterless constructor; if that also fails, the result is Nothing.
                DeSerialise = System.Activator.CreateInstance(p_ClassType)
                Return DeSerialise

            Catch ex2 As Exception

            End Try
        End Try
        Return Nothing
    End Function

End Class
