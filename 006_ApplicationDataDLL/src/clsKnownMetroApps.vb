''' <summary>
''' Keeps a growing list of app names, starting empty. AddApps appends each given name the list does
''' not yet contain and returns True only if at least one was added. Any exception, such as a
''' Nothing argument, returns False and keeps names already added. KnownApps can replace the whole
''' list.
''' </summary>
Public Class clsKnownMetroApps

    Private appsByFriendlyName As List(Of String)

    Public Sub New()
        appsByFriendlyName = New List(Of String)
    End Sub

    Public Function AddApps(ByVal packages As List(Of String)) As Boolean
        Dim result As Boolean = False

        Try
            'Check if the apps we got are already in our list and add them if missing
            For Each i As String In packages
                If Not appsByFriendlyName.Contains(i) Then
                    appsByFriendlyName.Add(i)
                    result = True
                End If
            Next

            Return result
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property KnownApps() As List(Of String)
        Get
            Return Me.appsByFriendlyName
        End Get
        Set(ByVal value As List(Of String))
            Me.appsByFriendlyName = value
        End Set
    End Property


End Class
