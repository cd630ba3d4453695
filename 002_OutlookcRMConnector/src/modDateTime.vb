''' <summary>
''' Provides date and time helpers that parse day-first date strings, normalise "h:m:s" time
''' strings, find the first and last day of a week, month or year, and build German display texts
''' for time ranges and durations. The boundary functions take an Object, check it with
''' IsValidDateTime and only then convert it, so input that does not convert yields the default Date
''' (or 0 from MaxMonthDay). GetDefaultTimeRange builds on Week_FirstDate, Month_FirstDate and
''' Year_FirstDate and ends each range one second before the next period starts. The module keeps no
''' state between calls.
''' </summary>
Module modDateTime
#Region " constants "

    Private Const DTFormat_HS_Date As String = "yyyy.MM.dd"
    Private Const DTFormat_ADATA_Date As String = "yyyy-MM-dd"
    ''' <summary>
    ''' "H" has no leading zero, so a time of 9:05:03 formats as "90503" and 14:05:03 as "140503".
    ''' </summary>
    Private Const DTFormat_ADATA_Time As String = "Hmmss"

#End Region

#Region " date functions "


    ''' <summary>
    ''' Expects day, month, year in that order and an optional time after the first space. A string
    ''' like "d.m.yyyy hh:mm" gives DateAry {d, m, yyyy} and TimeAry {hh, mm}, which is padded to
    ''' {hh, mm, "00", "000"}. Milliseconds are read only as a fourth colon-separated part.
    ''' </summary>
    Friend Function DateFromStringWithMilliSecs(ByVal DateString As String) As DateTime
        Dim temp() As String
        Dim DateAry() As String = Nothing
        Dim TimeAry() As String
        Try
            temp = DateString.Split(CChar(" "))
            '
            ' Datum aufteilen
            '
            If temp(0).Contains("/") = True Then
                DateAry = temp(0).Split(CChar("/"))
            ElseIf temp(0).Contains("-") = True Then
                DateAry = temp(0).Split(CChar("-"))
            ElseIf temp(0).Contains(".") = True Then
                DateAry = temp(0).Split(CChar("."))
            End If
            '
            ' Zeit aufteilen
            '
            If temp.GetUpperBound(0) > 0 Then
                TimeAry = temp(1).Split(CChar(":"))
                ' Pads TimeAry to four elements so the constructor below can always read indexes 0
                ' to 3. With four or more parts nothing is padded, and parts after the fourth are
                ' ignored.
                Select Case TimeAry.GetUpperBound(0)
                    Case 0
                        ReDim Preserve TimeAry(3)
                        TimeAry(1) = "00"
                        TimeAry(2) = "00"
                        TimeAry(3) = "000"
                    Case 1
                        ReDim Preserve TimeAry(3)
                        TimeAry(2) = "00"
                        TimeAry(3) = "000"
                    Case 2
                        ReDim Preserve TimeAry(3)
                        TimeAry(3) = "000"
                End Select
            Else ' Keine Zeit angegeben
                ReDim TimeAry(3)
                TimeAry(0) = "00"
                TimeAry(1) = "00"
                TimeAry(2) = "00"
                TimeAry(3) = "000"
            End If

        Catch ex As Exception
            ReDim DateAry(2)
            DateAry(0) = "01"
            DateAry(1) = "01"
            DateAry(2) = "1800"
            ReDim TimeAry(3)
            TimeAry(0) = "00"
            TimeAry(1) = "00"
            TimeAry(2) = "00"
            TimeAry(3) = "000"
        End Try

        ' Day and year are taken from index 0 and index 2. A year-first string therefore passes
        ' the year as the day, the constructor throws, and the function returns the 1800 fallback
        ' below. The same happens for non-numeric or empty parts such as a double space before the
        ' time.
        Try
            Return New Date(CInt(DateAry(2)), CInt(DateAry(1)), CInt(DateAry(0)), CInt(TimeAry(0)), CInt(TimeAry(1)), CInt(TimeAry(2)), CInt(TimeAry(3)))
        Catch ex As Exception
            Return New Date(1800, 1, 1, 0, 0, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Valid means CDate can convert the value, so strings that parse in the current culture count
    ''' as well as Date values. Nothing returns False.
    ''' </summary>
    Friend Function IsValidDateTime(ByVal Data As Object) As Boolean
        Dim Result As Boolean = False  ' 09.11.2021
        If Data IsNot Nothing Then
            Try
                Dim Dummy As Date = CDate(Data)
                Return True  ' 09.11.2021
            Catch ex As Exception
            End Try
        End If
        Return Result  ' 09.11.2021
    End Function

    ''' <summary>
    ''' Returns "hh:mm:ss" built from up to three parts, or String.Empty if TimeString is Nothing.
    ''' Each part is read with Val, zero-padded to two digits and cut to its first two characters
    ''' before the range checks. So "7:5" gives "07:05:00", "25:30" gives "00:30:00", and "8:123"
    ''' gives "08:12:00" because "123" is cut to "12" first.
    ''' </summary>
    Friend Function GetFormattedTime(ByVal TimeString As String) As String
        Dim result As String = String.Empty
        Dim content() As String
        Try
            content = TimeString.Split(":"c)
            If content IsNot Nothing Then
                Dim i As Integer
                For i = 0 To content.GetUpperBound(0)
                    content(i) = Format(Val(content(i)), "00").Substring(0, 2)
                Next
                If Val(content(0)) >= 24 Then
                    content(0) = "00"
                End If
                If content.GetUpperBound(0) > 0 Then
                    Select Case Val(content(1))
                        Case Is < 0, Is > 59
                            content(1) = "00"
                    End Select
                End If
                If content.GetUpperBound(0) > 1 Then
                    Select Case Val(content(2))
                        Case Is < 0, Is > 59
                            content(2) = "00"
                    End Select
                End If
                ' Missing minute or second parts are filled with "00", and parts after the third
                ' are dropped.
                Select Case content.GetUpperBound(0)
                    Case 0 : result = content(0) & ":00:00"
                    Case 1 : result = content(0) & ":" & content(1) & ":00"
                    Case Else : result = content(0) & ":" & content(1) & ":" & content(2)
                End Select
            End If
        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Discards the time of ADate and adds the parsed span. An "hh:mm:ss" string from
    ''' GetFormattedTime parses here. A string TimeSpan.Parse rejects throws to the caller.
    ''' </summary>
    Friend Function SetTimeFromString(ADate As DateTime, strTime As String) As DateTime
        Return ADate.Date.Add(TimeSpan.Parse(strTime))
    End Function

    ''' <summary>
    ''' Returns 0 when Datum does not convert to a date.
    ''' </summary>
    Friend Function MaxMonthDay(ByVal Datum As Object) As Integer
        Dim result As Integer = 0
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                result = Date.DaysInMonth(.Year, .Month)
            End With
        End If
        Return result
    End Function

    ''' <summary>
    ''' diff is FirstWeekDay minus the weekday (Sunday = 0), moved into -6..0. For a Wednesday with
    ''' Monday as first day, diff = -2. For a Sunday, 1 becomes -6, the Monday before. The time of
    ''' day of Datum is kept. Unconvertible input returns the default Date.
    ''' </summary>
    Friend Function Week_FirstDate(ByVal Datum As Object, ByVal FirstWeekDay As DayOfWeek) As Date
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                Dim diff As Double = CDbl(.DayOfWeek * -1 + FirstWeekDay)
                If diff > 0 Then diff -= 7
                Week_FirstDate = .AddDays(diff)
            End With
        End If
    End Function

    ''' <summary>
    ''' diff = 6 - weekday + FirstWeekDay, moved into 0..6. For a Wednesday with Monday as first
    ''' day, diff = 4 gives Sunday. For a Sunday, 7 becomes 0, the same day. The time of day is
    ''' kept.
    ''' </summary>
    Friend Function Week_LastDate(ByVal Datum As Object, ByVal FirstWeekDay As DayOfWeek) As Date
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                Dim diff As Double = CDbl(6 - .DayOfWeek + FirstWeekDay)
                If diff > 6 Then diff -= 7
                Week_LastDate = .AddDays(diff)
            End With
        End If
    End Function

    ''' <summary>
    ''' DateSerial yields midnight, so the time of Datum is dropped. The same holds for the other
    ''' month and year functions below.
    ''' </summary>
    Friend Function Month_FirstDate(ByVal Datum As Object) As Date
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                Month_FirstDate = DateSerial(.Year, .Month, 1)
            End With
        End If
    End Function

    ''' <summary>
    ''' Returns midnight of the last day, not its final second as GetDefaultTimeRange does.
    ''' </summary>
    Friend Function Month_LastDate(ByVal Datum As Object) As Date
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                Month_LastDate = DateSerial(.Year, .Month, DateTime.DaysInMonth(.Year, .Month))
            End With
        End If
    End Function

    Friend Function Year_FirstDate(ByVal Datum As Object) As Date
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                Year_FirstDate = DateSerial(.Year, 1, 1)
            End With
        End If
    End Function

    Friend Function Year_LastDate(ByVal Datum As Object) As Date
        If IsValidDateTime(Datum) = True Then
            With CType(Datum, Date)
                Year_LastDate = DateSerial(.Year, 12, 31)
            End With
        End If
    End Function

    ''' <summary>
    ''' An unknown RangeName leaves Startdate and EndDate unchanged. Each end is the next period's
    ''' start minus one second, e.g. a 30-day month ends on day 30 at 23:59:59.
    ''' </summary>
    Public Sub GetDefaultTimeRange(ByVal RangeName As String, ByRef Startdate As Date, ByRef EndDate As Date, Optional ByVal FirstWeekDay As DayOfWeek = DayOfWeek.Monday)
        Select Case RangeName
            Case "Heute"
                Startdate = Date.Today   ' Beginn des Tages
                EndDate = Startdate.AddDays(1).AddSeconds(-1)   ' Ende des Tages
            Case "Akt. Woche"
                Startdate = Week_FirstDate(Date.Today, FirstWeekDay)   ' erster Tag der Woche
                EndDate = Startdate.AddDays(7).AddSeconds(-1)   ' letzter Tag der Woche
            Case "Akt. Monat"
                Startdate = Month_FirstDate(Date.Today) ' erster Tag des Monats
                EndDate = Startdate.AddMonths(1).AddSeconds(-1)  ' letzter Tag des Monats
            Case "Akt. Jahr"
                Startdate = Year_FirstDate(Date.Today) ' erster Tag des Jahres
                EndDate = Startdate.AddYears(1).AddSeconds(-1)   ' letzter Tag des Jahres
        End Select
    End Sub

    ''' <summary>
    ''' TDM_Both is the sum of the other two values.
    ''' </summary>
    Friend Enum TIMERANGE_DISPLAYMODE
        TDM_Date = 1
        TDM_Time = 2
        TDM_Both = 3
    End Enum

    Public Function TimeRange_DisplayText(ByVal Mode As TIMERANGE_DISPLAYMODE, ByVal RangeStart As Date, ByVal RangeEnd As Date) As String
        Dim result As String = String.Empty
        ' A time-only range spanning different days is shown with dates, because times alone would
        ' hide the day change.
        If Mode = TIMERANGE_DISPLAYMODE.TDM_Time And RangeStart.ToShortDateString <> RangeEnd.ToShortDateString Then
            Mode = TIMERANGE_DISPLAYMODE.TDM_Both
        End If
        Select Case Mode
            ' The start is shortened by what it shares with the end. The same month gives "dd. - "
            ' plus the end date, and the same year gives "dd.MM. - " plus the end date. The end
            ' part follows the current culture's short date pattern, while this prefix is always
            ' day-first with dots.
            Case TIMERANGE_DISPLAYMODE.TDM_Date
                If RangeStart.ToShortDateString = RangeEnd.ToShortDateString Then
                    result = RangeStart.ToShortDateString
                Else
                    If RangeStart.Year = RangeEnd.Year Then
                        If RangeStart.Month = RangeEnd.Month Then
                            result = Right("0" & RangeStart.Day.ToString, 2) & ". - " & RangeEnd.ToShortDateString
                        Else
                            result = Right("0" & RangeStart.Day.ToString, 2) & "." & Right("0" & RangeStart.Month.ToString, 2) & ". - " & RangeEnd.ToShortDateString
                        End If
                    Else
                        result = RangeStart.ToShortDateString & " - " & RangeEnd.ToShortDateString
                    End If
                End If
            Case TIMERANGE_DISPLAYMODE.TDM_Time
                If RangeStart.ToShortTimeString = RangeEnd.ToShortTimeString Then
                    result = RangeStart.ToShortTimeString
                Else
                    result = RangeStart.ToShortTimeString & " - " & RangeEnd.ToShortTimeString
                End If
            Case TIMERANGE_DISPLAYMODE.TDM_Both
                ' Start and end are compared to the minute, since short time strings usually carry
                ' no seconds.
                If RangeStart.ToShortDateString & RangeStart.ToShortTimeString = RangeEnd.ToShortDateString & RangeEnd.ToShortTimeString Then
                    result = RangeStart.ToShortDateString & " " & RangeEnd.ToShortTimeString
                Else
                    If RangeStart.ToShortDateString = RangeEnd.ToShortDateString Then
                        result = RangeStart.ToShortDateString & " " & RangeStart.ToShortTimeString & " - " & RangeEnd.ToShortTimeString
                    Else
                        result = RangeStart.ToShortDateString & " " & RangeStart.ToShortTimeString & " - " & RangeEnd.ToShortDateString & " " & RangeEnd.ToShortTimeString
                    End If
                End If
        End Select
        ' A Mode outside the three enum values returns String.Empty.
        Return result
    End Function

    ''' <summary>
    ''' Builds a German text such as "1 Tag, 2 Stunden, 5 Minuten". Zero parts are left out, so a
    ''' zero or negative duration returns String.Empty.
    ''' </summary>
    Public Function Duration_DisplayText(ByRef Duration As TimeSpan, Optional ByVal ShowSeconds As Boolean = False) As String
        Dim result As String = String.Empty
        Dim days As Integer = Duration.Days, hours As Integer = Duration.Hours,
            mins As Integer = Duration.Minutes, secs As Integer = Duration.Seconds
        Dim hourText, minuteText, secondText As String
        ' Rounds up from 59 seconds, and the carry can cascade. For example, 1 h 59 min 59 s
        ' becomes 0 s, then 60 min becomes 0 min, and the result is "2 Stunden". The rollover
        ' applies even when ShowSeconds is False.
        If secs >= 59 Then
            secs = 0
            mins += 1
        End If
        If mins >= 60 Then
            mins = 0
            hours += 1
        End If
        If hours >= 24 Then
            hours = 0
            days += 1
        End If

        '
        ' Tage
        '
        If days > 0 Then
            ' IIf adds the plural ending only when the count is not 1, and the same is done for
            ' hours, minutes and seconds.
            result = days.ToString("0.##") & " Tag" & CStr(IIf(days = 1, "", "e"))
        End If
        '
        ' Stunden
        '
        If hours > 0 Then
            hourText = hours.ToString("0.##") & " Stunde" & CStr(IIf(hours = 1, "", "n"))
            If result.Length > 0 Then
                result = result & ", " & hourText
            Else
                result = hourText
            End If
        End If
        '
        ' Minuten
        '
        If mins > 0 Then
            minuteText = mins.ToString("0.##") & " Minute" & CStr(IIf(mins = 1, "", "n"))
            If result.Length > 0 Then
                result = result & ", " & minuteText
            Else
                result = minuteText
            End If
        End If
        '
        ' Sekunden
        '
        If ShowSeconds = True Then
            If secs > 0 Then
                secondText = secs.ToString("0.##") & " Sekunde" & CStr(IIf(secs = 1, "", "n"))
                If result.Length > 0 Then
                    result = result & ", " & secondText
                Else
                    result = secondText
                End If
            End If
        End If

        Return result
    End Function



#End Region


End Module
