Imports System.IO
Imports System.Threading

''' <summary>
''' A module with no access modifier is Friend, so this function and its lock are visible only
''' inside this assembly.
''' </summary>
Module modLockFile
    'declare Lock object
    Private m_LockObject As Object = New Object

    ''' <summary>
    '''    This will read all the text inside the file if p_ReadFirstLine is set to false, otherwise only one line will be read.
    '''    
    ''' </summary>
    ''' <param name="p_FileName"></param>
    ''' <param name="p_DataToSave">Mostly this is the the text data. If the archive path is also specified in  again as a text</param>
    ''' <param name="p_Operation">Specifies what operation needs to occur. Read, WriteNew, WriteAppend</param>
    ''' <param name="p_ReadFirstLine">If true, the first line is returned only</param>
    ''' <returns>String that specifies the the data</returns>
    ''' <remarks>The overloaded method without the archive path is meant for WebCache on the client side. WriteToTextFile method is there to write the file, need to do the proper timelocking</remarks>
    Public Function ReadToOrWriteToTextFile(ByVal p_FileName As String, ByVal p_DataToSave As String, ByVal p_Operation As ReadOrWrite, Optional ByVal p_ReadFirstLine As Boolean = False) As String
        ' Stays empty after both write operations. Any failure is passed on to the caller, so an
        ' empty result means an empty file rather than an error.
        Dim strData As String = ""
        ' One lock object serves every file, so all reads and writes through this module run one
        ' at a time. A wait over 10 seconds throws LockTimeoutException, which the catch below
        ' passes on to the caller.
        Try
            'Lock the file
            Using (TimedLock.Lock(m_LockObject))
                Select Case p_Operation
                    Case ReadOrWrite.Read
                        ' A missing file makes OpenText throw, and the exception reaches the
                        ' caller.
                        Using fStream As TextReader = TextReader.Synchronized(File.OpenText(p_FileName))
                            If p_ReadFirstLine Then
                                ' ReadLine returns Nothing for an empty file, so this result can
                                ' be Nothing rather than an empty string.
                                strData = fStream.ReadLine()
                            Else
                                strData = fStream.ReadToEnd()
                            End If
                            fStream.Close()
                            fStream.Dispose()
                        End Using

                    Case ReadOrWrite.WriteAppend
                        ' AppendText creates the file if it is absent. WriteLine adds a line break
                        ' after the data, so each call appends one line.
                        Using fStream As TextWriter = TextWriter.Synchronized(File.AppendText(p_FileName))
                            Call fStream.WriteLine(p_DataToSave)
                            fStream.Flush()
                            fStream.Close()
                            fStream.Dispose()
                        End Using

                    Case ReadOrWrite.WriteNew
                        ' CreateText replaces any existing content of the file.
                        Using fStream As TextWriter = TextWriter.Synchronized(File.CreateText(p_FileName))
                            Call fStream.WriteLine(p_DataToSave)
                            fStream.Flush()
                            fStream.Close()
                            fStream.Dispose()
                        End Using
                End Select
            End Using
        Catch ex As Exception
            Throw
        End Try

        Return strData
    End Function

    ''' <summary>
    ''' Locks an object for the time a file is read or written
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure TimedLock : Implements IDisposable

        Private target As Object

        ''' <summary>
        ''' Lock an object, waiting at most 10 seconds
        ''' </summary>
        ''' <param name="p_LockObject">Object to lock and await access to</param>
        ''' <remarks></remarks>
        Public Shared Function Lock(ByVal p_LockObject As Object) As TimedLock
            ' The default wait is 10 seconds.
            Return (Lock(p_LockObject, 10))
        End Function

        ''' <summary>
        '''  Lock an object, waiting at most the given period of time
        ''' </summary>
        ''' <param name="p_LockObject">Object to lock and await access to</param>
        ''' <param name="p_TimeoutInSeconds">Time out limit in seconds</param>
        ''' <remarks></remarks>
        Public Shared Function Lock(ByVal p_LockObject As Object, ByVal p_TimeoutInSeconds As Double) As TimedLock
            Dim ret As TimedLock
            ' A Nothing lock object gives a default structure whose target is Nothing, so no lock
            ' is taken and Dispose releases nothing.
            If p_LockObject Is Nothing Then
                Return Nothing
            Else
                ' If TryEnter times out, the exception means this value is never returned and
                ' Dispose never runs, so Monitor.Exit is not called for a lock that was never
                ' taken.
                ret = New TimedLock(p_LockObject)
                ' The timeout is in seconds as a Double, so 0.5 waits 500 milliseconds.
                If Not Monitor.TryEnter(p_LockObject, System.TimeSpan.FromSeconds(p_TimeoutInSeconds)) Then
                    Throw New LockTimeoutException
                End If
                Return ret
            End If
        End Function

        ''' <summary>
        '''  Constructor is private: varible must be created via a call to Lock();
        ''' </summary>
        ''' <param name="o"></param>
        ''' <remarks></remarks>
        Private Sub New(ByVal o As Object)
            Try
                target = (o)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        '''  Releases the lock
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If Not (target Is Nothing) Then
                    ' Monitor.Exit must run on the thread that entered the lock. Any exception it
                    ' raises is swallowed here.
                    Monitor.Exit(target)
                End If
                GC.SuppressFinalize(Me)
            Catch ex As Exception

            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' Private to this module, so code outside it cannot catch this type by name.
    ''' </summary>
    Private Class LockTimeoutException : Inherits Exception
        Public Sub New()
            MyBase.New("Timeout waiting for lock")
        End Sub
    End Class

End Module
