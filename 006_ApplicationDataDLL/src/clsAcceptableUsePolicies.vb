' Keeps a list of per-user signatures (user name, computer name, timestamp) with a dirty flag, and
' stores the list as XML. AddSignature and ClearSignatures change the list and set the flag.
' SaveSignaturesToDisk writes the file only when the flag is set. LoadSignatures fills the list
' from a supplied serialised string or, if none is given, from AcceptableUsePolicySignatures.xml
' in the given directory, then records that directory for later saves. Every method swallows its
' exceptions, so callers get no failure signal.
Option Strict On
Option Explicit On

Imports System.IO

Public Class clsAcceptableUsePolicies

#Region "CLASS DEFINITION - Signature"
    Public Class clsSignature
        Public Username As String = ""
        Public ComputerName As String = ""
        Public TimeStamp As String = ""
        Public Sub New()
        End Sub
    End Class
#End Region

#Region "MEMBER VARIABLES"
    Private m_SignatureList As New List(Of clsSignature)
    Private m_ListNeedsSaving As Boolean = False
    Private m_SaveFileDirectory As String = ""
#End Region

#Region "NOT SERIALISED - PROPERTIES"
    Public Property SaveFileDirectory() As String
        Get
            Return m_SaveFileDirectory
        End Get
        Set(ByVal Value As String)
            m_SaveFileDirectory = Value
        End Set
    End Property
    Public Property ListNeedsSaving() As Boolean
        Get
            Return m_ListNeedsSaving
        End Get
        Set(ByVal Value As Boolean)
            m_ListNeedsSaving = Value
        End Set
    End Property
#End Region

#Region "SERIALISED PROPERTIES"
    Public Property SignaturesList() As List(Of clsSignature)
        Get
            Return m_SignatureList
        End Get
        Set(ByVal Value As List(Of clsSignature))
            m_SignatureList = Value
        End Set
    End Property
#End Region

    Public Sub AddSignature(ByVal p_Username As String, ByVal p_ComputerName As String, ByVal p_TimeStamp As String)
        Try
            ' User names match case-insensitively, so "ALICE" updates an existing "alice" entry in
            ' place, keeping the stored casing, instead of adding a second entry.
            For Each signature In m_SignatureList
                If String.Compare(signature.Username, p_Username, True) = 0 Then
                    signature.ComputerName = p_ComputerName
                    signature.TimeStamp = p_TimeStamp
                    m_ListNeedsSaving = True
                    Exit Sub
                End If
            Next
            Dim sig As New clsSignature
            sig.ComputerName = p_ComputerName
            sig.TimeStamp = p_TimeStamp
            sig.Username = p_Username
            m_SignatureList.Add(sig)
            sig = Nothing
            m_ListNeedsSaving = True
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ClearSignatures()
        Try
            m_SignatureList.Clear()
            m_ListNeedsSaving = True
        Catch ex As Exception
        End Try
    End Sub

    Public Function SignatureExists(ByVal p_Username As String) As Boolean
        Try
            ' A name containing "No User Logged On" counts as signed. This check is
            ' case-sensitive, unlike the list match below.
            If p_Username.IndexOf("No User Logged On") > -1 Then
                Return True
            End If
            For Each signature In m_SignatureList
                If String.Compare(signature.Username, p_Username, True) = 0 Then
                    Return True
                End If
            Next
        Catch ex As Exception
            ' Any error counts as signed, including a Nothing name throwing at IndexOf, so a
            ' failed check never reports a missing signature.
            Return True
        End Try
        Return False
    End Function

    Public Function SerialiseToString() As String
        Return clsXMLSerialise.Serialise(Me)
    End Function

    Public Sub SaveSignaturesToDisk()
        Try
            ' The flag is reset before the write, so if the write throws, the list is not
            ' rewritten until it changes again.
            If m_ListNeedsSaving = False Then Exit Sub
            m_ListNeedsSaving = False
            Dim strDirectory As String = ""
            Try
                strDirectory = m_SaveFileDirectory
            Catch ex As Exception
            End Try
            Try
                If Directory.Exists(strDirectory) = False Then
                    Directory.CreateDirectory(strDirectory)
                End If
            Catch ex As Exception
            End Try
            ' The file name is joined with a backslash, so an empty directory gives the path
            ' "\AcceptableUsePolicySignatures.xml".
            ReadToOrWriteToTextFile(String.Concat(strDirectory, "\AcceptableUsePolicySignatures.xml"), Me.SerialiseToString, ReadOrWrite.WriteNew, False)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LoadSignatures(ByVal p_FileDirectory As String, ByVal p_SerialisedDataNotTaltetraServer As String)
        Try
            Dim strFileData As String = ""
            ' A non-empty serialised string takes priority and the file is not read at all.
            If String.IsNullOrEmpty(p_SerialisedDataNotTaltetraServer) = True Then
                Try
                    If File.Exists(String.Concat(p_FileDirectory, "\AcceptableUsePolicySignatures.xml")) Then
                        strFileData = ReadToOrWriteToTextFile(String.Concat(p_FileDirectory, "\AcceptableUsePolicySignatures.xml"), "", ReadOrWrite.Read, False)
                    End If
                Catch ex As Exception
                End Try
            Else
                strFileData = p_SerialisedDataNotTaltetraServer
            End If
            ' With no data, the current list is kept as it is.
            If strFileData.Length > 0 Then
                Dim aup As New clsAcceptableUsePolicies
                ' The text is deserialised into a fresh instance, and only its SignaturesList is
                ' adopted; its other values are discarded.
                aup = CType(clsXMLSerialise.DeSerialise(strFileData, aup.GetType), clsAcceptableUsePolicies)
                Me.SignaturesList = aup.SignaturesList
                aup = Nothing
            End If
            ' Freshly loaded data counts as saved. The given directory becomes the save target
            ' even when the data came from the string.
            Me.ListNeedsSaving = False
            Me.SaveFileDirectory = p_FileDirectory
        Catch ex As Exception
        End Try
    End Sub

End Class
