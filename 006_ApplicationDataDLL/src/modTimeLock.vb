Imports System.Threading

''' <summary>
''' Used for locking when ever reading/writing to file
''' </summary>
''' <remarks></remarks>
Module modTimeLock
    ''' <summary>
    ''' Public, so callers of modTimeLock.TimedLock can catch a lock timeout by type.
    ''' </summary>
    Public Class LockTimeoutException : Inherits Exception
        Public Sub New()
            MyBase.New("Timeout waiting for lock")
        End Sub
    End Class

    'Locks an object instance (any object will do, doesn't need to be the thing actually being locked).
    'This allows you to specify your specific use of a controlled object, so that full locking isn't required
    'when 2+ different uses don't step on one another.
    Public Structure TimedLock : Implements IDisposable

        ''' <summary>
        ''' Holds the locked object. Every copy of this structure holds the same target, so each
        ''' lock must be disposed only once.
        ''' </summary>
        Private target As Object
        ''' <summary>
        ''' Lock an object for 10 seconds
        ''' </summary>
        ''' <param name="p_LockObject">Object to lock and await access to</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Lock(ByVal p_LockObject As Object) As ApplicationDataDLL.modTimeLock.TimedLock
            ' The default wait is 10 seconds.
            Return (Lock(p_LockObject, 10))
        End Function

        ''' <summary>
        '''  Lock an object for a given period of time
        ''' </summary>
        ''' <param name="p_LockObject">Object to lock and await access to</param>
        ''' <param name="p_TimeoutInSeconds">Time out limit in seconds</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Lock(ByVal p_LockObject As Object, ByVal p_TimeoutInSeconds As Double) As ApplicationDataDLL.modTimeLock.TimedLock
            Dim ret As ApplicationDataDLL.modTimeLock.TimedLock
            ' A Nothing lock object returns a default structure with no target, so Dispose does
            ' nothing.
            If p_LockObject Is Nothing Then
                Return Nothing
            Else
                ret = New ApplicationDataDLL.modTimeLock.TimedLock(p_LockObject)
                ' On timeout the exception replaces the return value, so a Using block never gets
                ' a lock to release.
                If Not Monitor.TryEnter(p_LockObject, System.TimeSpan.FromSeconds(p_TimeoutInSeconds)) Then
                    Throw New ApplicationDataDLL.modTimeLock.LockTimeoutException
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

#Region " IDisposable Support "
        ''' <summary>
        '''  Implements IDisposable. Do not call directly.Use in conjunction with using {}, or IDisposable.Dispose
        ''' </summary>
        ''' <remarks></remarks>
        Sub Dispose() Implements IDisposable.Dispose

            Try
                If Not (target Is Nothing) Then
                    ' Monitor.Exit must run on the thread that took the lock. Any exception it
                    ' raises is swallowed.
                    Monitor.Exit(target)
                End If
                GC.SuppressFinalize(Me)
            Catch ex As Exception


            End Try
        End Sub
#End Region
    End Structure
End Module
