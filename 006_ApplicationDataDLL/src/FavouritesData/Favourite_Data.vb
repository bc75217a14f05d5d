' Holds one serializable favourite entry and defines value equality over all five fields. Under
' Option Compare Text the string fields compare case-insensitively, so entries that differ only in
' letter case are equal.
Option Compare Text

Namespace FavouritesData
<Serializable()> _
Public Structure Favourite_Data

    Public m_FavouriteType As Favourite_Type
    Public m_FavouriteData As String
    Public m_BrowserSelection As Browser_Type
    Public m_FavouriteExData As String
    Public m_FavouriteFriendlyName As String


    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' If parameter is nothing or of another type, return false.
        If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
            Return False
        End If

        ' The exact-type check above guarantees this unboxing cast succeeds, so any other type
        ' returns False instead of throwing.
        Dim fd As Favourite_Data = CType(obj, Favourite_Data)

        If m_FavouriteType = fd.m_FavouriteType And
           m_FavouriteData = fd.m_FavouriteData And
           m_BrowserSelection = fd.m_BrowserSelection And
           m_FavouriteFriendlyName = fd.m_FavouriteFriendlyName And
           m_FavouriteExData = fd.m_FavouriteExData Then
            Return True
        Else
            Return False
        End If

    End Function
End Structure
End Namespace
