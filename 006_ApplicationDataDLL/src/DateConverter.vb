Imports System.Globalization
''' <summary>
''' Class to do the parsing of dates 
''' </summary>
''' <remarks></remarks>
Public Class DateConverter

    ''' <summary>
    ''' Used to specify the operation to be performed by a date conversion
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CalendarType
        ''' <summary>
        ''' Use the current calendar supported by the Cultureinfo.Currentculture.DateTimeFormat.Calendar.ToString
        ''' </summary>
        ''' <remarks></remarks>
        SystemCalendar = 0
        ''' <summary>
        ''' Use the Gregorian calendar
        ''' </summary>
        ''' <remarks></remarks>
        Gregorian = 1
        ''' <summary>
        ''' Uses the Hirji calendar
        ''' </summary>
        ''' <remarks></remarks>
        Hirji = 2
    End Enum
    ''' <summary>
    ''' Creates the instance of the class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub
#Region "" 'Static members used for the conversion functionality

    ''' <summary>
    ''' The arabic culture
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared arCul As New System.Globalization.CultureInfo("ar-SA")

    ''' <summary>
    ''' The English culture
    ''' </summary>
    ''' <remarks>This is used when parsing the date. Parsing the date within the arabic culture is buggy. Hence we parse them using the english culture</remarks>
    Private Shared enCul As New System.Globalization.CultureInfo("en-GB")

    ''' <summary>
    ''' The hirji calendar
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared h As New System.Globalization.HijriCalendar

    ''' <summary>
    ''' The gregorian calendar
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared g As New System.Globalization.GregorianCalendar(System.Globalization.GregorianCalendarTypes.USEnglish)

    ''' <summary>
    ''' Start year in gregorian calendar
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared startGreg As Integer = 1900

    ''' <summary>
    ''' End year in gregorian calendar
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared endGreg As Integer = 2100
#End Region

#Region "" 'Private shared methods
    ''' <summary>
    ''' This is for when user put the date as gregorian and they didn’t put the proper gregorian format as we cant parse in hirji for gregorian dates 
    ''' </summary>
    ''' <param name="p_Date">String that is to be tested</param>
    ''' <returns>True if the date is recognised as gregorian</returns>
    ''' <remarks></remarks>
    Private Shared Function IsGreg(p_Date As String) As Boolean
        Try
            ' The en-GB format puts the day before the month, so "03/04/2020" is 3 April 2020.
            Dim strGreg As DateTime = DateTime.Parse(p_Date, enCul.DateTimeFormat, DateTimeStyles.AllowWhiteSpaces)

            ' A parsed year from 1900 to 2100 inclusive counts as Gregorian. A Hijri year such as
            ' 1441 falls outside the range and is treated as not Gregorian.
            If (strGreg.Year >= startGreg And strGreg.Year <= endGreg) Then
                'this is for in the current system if a hirji date is put and we want to convert it to greg then if greg year is between 1900 and 2100 then consider it as a greg date
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Unparsable text is reported as not Gregorian rather than throwing.
            Return False
        End Try
    End Function
#End Region

#Region "" 'Public shared methods

    ''' <summary>
    ''' Function that converts date to D-M-YYYY
    ''' </summary>
    ''' <param name="p_Date">Date To be converted</param>
    ''' <param name="p_ConvertToCalendarType">Specifies the kind of conversion to take place</param>
    ''' <returns>The converted string</returns>
    ''' <remarks>This is used to convert the hirji dates to the gregorian dates. If not possible returns an empty string ""</remarks>
    Public Shared Function ParseDate(p_Date As String, p_ConvertToCalendarType As CalendarType) As String
        ' The Gregorian target converts from Hijri and the Hirji target converts from Gregorian.
        ' Input already in the target calendar comes back unchanged, and a failed conversion gives
        ' an empty string.
        Select Case p_ConvertToCalendarType
            Case CalendarType.Gregorian
                Return HirjiToGreg(p_Date)

            Case CalendarType.Hirji
                Return GregToHirji(p_Date)

            Case Else 'System Calendar
                ' Checks the type name of the current culture's calendar. Any calendar whose name
                ' lacks "gregorian" makes the target Hijri.
                If Globalization.CultureInfo.CurrentCulture.DateTimeFormat.Calendar.ToString().ToLower().Contains("gregorian") Then
                    Return HirjiToGreg(p_Date)
                Else
                    Return GregToHirji(p_Date)
                End If
        End Select
    End Function
#End Region

#Region "" 'Private shared methods that are helper functions.

    ''' <summary>
    ''' Converts a Hijri date string to "yyyy-MM-dd HH:mm:ss" in the Gregorian calendar.
    ''' </summary>
    Private Shared Function HirjiToGreg(ByVal p_HirjiDate As String) As String
        Try
            'ok it is a hirji date
            If (Not IsGreg(p_HirjiDate)) Then 'this is for in the current system if a hirji date is put and we want to convert it to greg then if greg year is between 1900 and 2100 then consider it as a greg date
                'parse it as hirji date
                ' The fields are read with en-GB and taken as Hijri year, month and day by the Hijri
                ' calendar itself (Mono's ar-SA takes no HijriCalendar), then written as Gregorian.
                Dim l_Read As DateTime = DateTime.Parse(p_HirjiDate, enCul.DateTimeFormat, DateTimeStyles.AllowWhiteSpaces)
                Return h.ToDateTime(l_Read.Year, l_Read.Month, l_Read.Day, l_Read.Hour, l_Read.Minute, l_Read.Second, 0).ToString("yyyy-MM-dd HH:mm:ss", enCul.DateTimeFormat)
            Else
                ' A date already in the Gregorian range is returned as typed, without
                ' reformatting.
                Return p_HirjiDate
            End If
        Catch ex As Exception
            ' Every failure gives an empty string; callers never see an exception.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Converts a Gregorian date string to "yyyy-MM-dd HH:mm:ss" in the Hijri calendar.
    ''' </summary>
    Private Shared Function GregToHirji(ByVal p_GregDate As String) As String
        Try
            If (IsGreg(p_GregDate)) Then 'ok it is a gregorian date
                'parse it as greg date
                ' Parsed with en-GB; the year, month and day are the Hijri calendar's own values.
                Dim l_Read As DateTime = DateTime.Parse(p_GregDate, enCul.DateTimeFormat, DateTimeStyles.AllowWhiteSpaces)
                Return h.GetYear(l_Read).ToString("0000") & "-" & h.GetMonth(l_Read).ToString("00") & "-" & h.GetDayOfMonth(l_Read).ToString("00") & l_Read.ToString(" HH:mm:ss", enCul.DateTimeFormat)
            Else
                ' Unparsable text or a year outside 1900 to 2100 is returned unchanged here, not
                ' as an empty string.
                Return p_GregDate
            End If
        Catch ex As Exception
            ' Every failure gives an empty string; callers never see an exception.
            Return ""
        End Try
    End Function
#End Region

End Class
