' Converts between fixed day numbers and Hebrew calendar dates, and places moments against day
' boundaries taken from clsHBody.RiseSet. The arithmetic is a chain: HebrewElapsedDays feeds
' HebrewNewYearDelay and HebrewNewYear, which give DaysInHebrewYear, then ShortKislev and
' LongCheshvan, then LastDayOfHebrewMonth, then hebrew_fixed. fixed_hebrew inverts hebrew_fixed by
' searching forward over years and months. Most functions keep a one-entry cache in Static locals,
' which in VB.NET live per instance, so repeated calls with the same arguments skip recomputation.
' Range errors are raised as vbObjectError + 1, shown in a message box and reported through
' blnValid rather than thrown.
Imports Microsoft.VisualBasic.Compatibility.VB6

Friend Class clsHebrew

    ''' <summary>
    ''' Offset added to the elapsed-day count in HebrewNewYear; fixed_hebrew subtracts it before
    ''' estimating a year.
    ''' </summary>
    Private Const HebrewEpoch As Integer = (-1373427)

    ''' <summary>
    ''' Returns 1, 0 or -1 by comparing dblDate's Hebrew day of month with a target day built from
    ''' intMonth, intDateOfMonth, intWeekNo and intDayOfWeek. On any failure the result is the
    ''' default 0, the same as the "on" result, so callers must check blnValid first.
    ''' </summary>
    Friend Function BeforeOnAfter( _
    ByRef intDayOfWeek As Short, ByRef intDateOfMonth As Short, _
    ByRef intWeekNo As Short, ByRef intMonth As Short, _
    ByRef dblDate As Double, ByRef blnValid As Boolean) As Short

        Dim udtEvaluate As MyDate
        Dim udtHJD As MyDate
        Dim intHBA As Short

        Dim oGreg As New clsGregorian

        ' Each range check raises vbObjectError + 1, which the handler turns into a message box
        ' and blnValid = False instead of an exception.
        On Error GoTo errorHandler

        'Assume dblDate is within bounds
        blnValid = True
        'Check dblDate
        If Math.Abs(dblDate) > 10592252 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.BeforeOnAfter", _
        "Magnitude of dblDate too large: " & CStr(dblDate))

        'Check day of week
        If intDayOfWeek < 0 Or intDayOfWeek > 6 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.BeforeOnAfter", _
        "Invalid intDayOfWeek: " & CStr(intDayOfWeek))

        'Check month
        If intMonth < 1 Or intMonth > 13 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.BeforeOnAfter", _
        "Invalid intMonth: " & CStr(intMonth))

        'Check day of month
        If intDateOfMonth < 1 Or intDateOfMonth > 30 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.BeforeOnAfter", _
        "Invalid intDateOfMonth: " & CStr(intDateOfMonth))

        'Check week number
        If intWeekNo < 0 Or intWeekNo > 5 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.BeforeOnAfter", _
        "Invalid intWeekNo: " & CStr(intWeekNo))

        ' Int drops the time of day, so every moment within one day maps to the same Hebrew and
        ' Gregorian date; both calls write blnValid, so the value left is the Gregorian call's.
        fixed_hebrew(CInt(Int(dblDate)), udtHJD, blnValid)
        oGreg.fixed_gregorian(CInt(Int(dblDate)), udtEvaluate, blnValid)

        ' A date in Gregorian month 11 or 12 returns 1 without applying the Hebrew month rule.
        If udtEvaluate.intMonth >= 11 Then
            'A special case
            Return CShort(1)
        Else
            ' Adding 1 and taking Mod 12 reorders months for comparison: 11 maps to 0, 12 to 1, 1
            ' to 2, up to 10 mapping to 11, and 13 also maps to 2, tying with month 1.
            If (intMonth + 1) Mod 12 > (udtHJD.intMonth + 1) Mod 12 Then
                'HBA is unknown, but must be greater than HJD
                oGreg.fixed_gregorian(CInt(Int(dblDate)), udtHJD, blnValid)
                ' A failed conversion leaves the default result 0.
                If blnValid = False Then Exit Function
                'No week begins on or after the Equinox in the 11th Gregorian month
                If udtHJD.intMonth >= 11 Then
                    Return CShort(1)
                Else
                    Return CShort(-1)
                End If
            ElseIf (intMonth + 1) Mod 12 < (udtHJD.intMonth + 1) Mod 12 Then
                ' The target month comes earlier in this ordering than the date's month, so the
                ' date is already past the target.
                Return CShort(1)
            Else
                'HBA is in the same year as HJD, but may be earlier in the year
                If intWeekNo = 0 Then
                    'DOM
                    intHBA = intDateOfMonth
                Else
                    ' Week 5 starts six days before the month's last day, so the weekday step
                    ' below stays in the final seven days; a 29-day month gives 23. Other weeks
                    ' start at intDateOfMonth + 7 * (intWeekNo - 1), so day 1 in week 3 gives 15.
                    If intWeekNo = 5 Then
                        'Last
                        intHBA = CShort(LastDayOfHebrewMonth(udtHJD.intMonth, udtHJD.intYear, blnValid) - 6)
                        If blnValid = False Then Exit Function
                    Else
                        'CDOW1-4 and NDOW1-4
                        intHBA = CShort(intDateOfMonth + 7 * (intWeekNo - 1))
                    End If
                End If

                ' Numbered and last-week targets move forward to the next day whose weekday is
                ' intDayOfWeek. The code temporarily puts intHBA into udtHJD and gets its weekday
                ' through frmDate.EvaluateDate and fixed_DayOfWeek. For example, intHBA 8 on
                ' weekday 3 with intDayOfWeek 5 adds 2, giving 10.
                If intWeekNo > 0 Then
                    Dim sngTemp As Short
                    sngTemp = udtHJD.intDateOfMonth
                    udtHJD.intDateOfMonth = intHBA
                    intHBA = CShort(intHBA + MyMod(intDayOfWeek - oGreg.fixed_DayOfWeek(frmDate.EvaluateDate(udtHJD, blnValid)), 7))
                    If blnValid = False Then Exit Function
                    ' Restoring the real day matters because the comparison below reads
                    ' udtHJD.intDateOfMonth.
                    udtHJD.intDateOfMonth = sngTemp
                End If
            End If
        End If
        ' Only the same-month branch reaches this point: 1 when the date's day is past intHBA, 0
        ' when equal, -1 when earlier.
        If udtHJD.intDateOfMonth > intHBA Then
            'Date was before the BeforeOnAfter point
            Return CShort(1)
        Else
            If udtHJD.intDateOfMonth = intHBA Then
                'Date was on the BeforeOnAfter point
                Return CShort(0)
            Else
                'Date was after the BeforeOnAfter point
                Return CShort(-1)
            End If
        End If

' Only reached through an error, because every path above returns first; other error numbers are
' printed and raised again with the same number.
errorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    Public Function HebrewLeapYear(ByRef intYear As Short) As Boolean
        ' For example, year 5784 gives 7*5784+1 = 40489 = 19*2131, remainder 0, which is below 7,
        ' so it is a leap year.
        Return (MyMod(7 * intYear + 1, 19) < 7)
    End Function

    Public Function MonthsInHebrewYear(ByRef intYear As Short) As Short
        ' A leap year adds month 13, which LastDayOfHebrewMonth and hebrew_fixed treat as a valid
        ' month.
        If HebrewLeapYear(intYear) Then Return CShort(13) Else Return CShort(12)
    End Function

    ''' <summary>
    ''' Counts the days from the epoch to the year's start before the final weekday postponement
    ''' that HebrewNewYearDelay adds.
    ''' </summary>
    Public Function HebrewElapsedDays(ByRef intYear As Short) As Integer
        Static intStaticYear As Short
        Static lngStaticDate As Integer
        Dim intParts As Integer
        Dim intDays As Integer
        Dim intDay As Integer
        Dim lngM As Integer
        ' The cache holds a single year; year 0 is never treated as cached because the statics
        ' start at 0.
        If intYear = intStaticYear And intStaticYear <> 0 Then
            Return lngStaticDate
        Else
            ' Lunar months elapsed before the year, at 235 months per 19 years; year 2 gives
            ' floor(236/19) = 12.
            intParts = CInt(Int((235 * intYear - 234) / 19))
            lngM = 204 + 793 * MyMod(intParts, 1080)
            ' Builds the molad in hours and parts of 1080 per hour; for year 2, lngM = 204+793*12
            ' = 9720 and intDay = 11+144+0+9 = 164.
            intDay = CInt(11 + 12 * intParts + 793 * Int(intParts / 1080) + Int(lngM / 1080))
            ' Year 2: 29*12 + floor(164/24) = 348 + 6 = 354 days.
            intDays = CInt(29 * intParts + Int(intDay / 24))
            ' Adds one day when the weekday test hits; year 2 gives 3*355 = 1065, remainder 1, so
            ' 355 is stored. Year 1 gives remainder 3 and stays 0.
            If MyMod(3 * (intDays + 1), 7) < 3 Then
                lngStaticDate = intDays + 1
            Else
                lngStaticDate = intDays
            End If
            intStaticYear = intYear
            Return lngStaticDate
        End If
    End Function

    ''' <summary>
    ''' Returns 0, 1 or 2 extra days from the lengths of neighbouring years. Its three
    ''' HebrewElapsedDays calls each replace that function's one-year cache.
    ''' </summary>
    Public Function HebrewNewYearDelay(ByRef intYear As Short) As Short
        Static intStaticYear As Short
        Static lngStaticDelay As Short
        If intYear = intStaticYear And intStaticYear <> 0 Then
            Return lngStaticDelay
        Else
            Dim intDaysAdarI As Integer
            Dim intDaysTishrei As Integer
            Dim intDaysAdarII As Integer

            ' Despite their names, the three variables hold elapsed days for intYear - 1, intYear
            ' and intYear + 1.
            intDaysAdarI = Me.HebrewElapsedDays(CShort(intYear - 1))
            intDaysTishrei = HebrewElapsedDays(intYear)
            intDaysAdarII = Me.HebrewElapsedDays(CShort(intYear + 1))

            ' A 356-day gap to the next year forces a 2-day delay; a 382-day gap from the previous
            ' year forces 1.
            If intDaysAdarII - intDaysTishrei = 356 Then
                lngStaticDelay = CShort(2)
            ElseIf intDaysTishrei - intDaysAdarI = 382 Then
                lngStaticDelay = CShort(1)
            Else
                lngStaticDelay = CShort(0)
            End If
            intStaticYear = intYear
            Return lngStaticDelay
        End If
    End Function

    Public Function HebrewNewYear(ByRef intYear As Short) As Integer
        ' Fixed day number of 1 Tishrei of intYear, the base from which hebrew_fixed counts days.
        Return HebrewEpoch + HebrewElapsedDays(intYear) + HebrewNewYearDelay(intYear)
    End Function

    Public Function DaysInHebrewYear(ByRef intYear As Short) As Short
        Static intStaticYear As Short
        Static lngStaticDaysInHebrewYear As Short
        If intYear = intStaticYear And intStaticYear <> 0 Then
            Return lngStaticDaysInHebrewYear
        Else
            ' A year's length is the gap between consecutive new years, so it is 353 to 355 days,
            ' or 383 to 385 in a leap year.
            lngStaticDaysInHebrewYear = CShort(Me.HebrewNewYear(CShort(intYear + 1)) - HebrewNewYear(intYear))
            intStaticYear = intYear
            Return lngStaticDaysInHebrewYear
        End If
    End Function

    Public Function ShortKislev(ByRef intYear As Short) As Boolean
        Static intStaticYear As Short
        Static lngStaticShortHebrewYear As Short
        If intYear = intStaticYear And intStaticYear <> 0 Then
            Return (lngStaticShortHebrewYear <> 0)
        Else
            ' Mod 10 = 3 picks the 353 and 383-day years. The cache stores CShort(True), which is
            ' -1, so the test is <> 0 rather than = 1.
            ShortKislev = (DaysInHebrewYear(intYear) Mod 10 = 3)
            intStaticYear = intYear
            lngStaticShortHebrewYear = CShort(ShortKislev)
            Return ShortKislev
        End If
    End Function

    Public Function LongCheshvan(ByRef intYear As Short) As Boolean
        Static intStaticYear As Short
        Static lngStaticLongHebrewYear As Short
        If intYear = intStaticYear And intStaticYear <> 0 Then
            Return (lngStaticLongHebrewYear <> 0)
        Else
            ' Mod 10 = 5 picks the 355 and 385-day years, the only ones where month 8 has 30 days.
            LongCheshvan = (DaysInHebrewYear(intYear) Mod 10 = 5)
            intStaticYear = intYear
            lngStaticLongHebrewYear = CShort(LongCheshvan)
            Return LongCheshvan
        End If
    End Function

    ''' <summary>
    ''' Returns 29 or 30. Validation runs before the cache lookup, so an out-of-range month always
    ''' raises and never returns a stale answer; on error the result is 0 with blnValid False.
    ''' </summary>
    Public Function LastDayOfHebrewMonth(ByRef intMonth As Short, ByRef intYear As Short, ByRef blnValid As Boolean) As Short
        Static sngMonth As Short
        Static intStaticYear As Short
        Static sngDayOfMonthOfStaticHebrewMonth As Short
        Dim lngAnswer As Short

        On Error GoTo errorHandler

        blnValid = True

        'Verify intMonth
        If intMonth < 1 Or intMonth > MonthsInHebrewYear(intYear) Then _
        Err.Raise(vbObjectError + 1, "cHebrew.LastDayOfHebrewMonth", _
        "Invalid intMonth: " & CStr(intMonth))

        If intMonth = sngMonth And intYear = intStaticYear Then
            Return sngDayOfMonthOfStaticHebrewMonth
        Else
            ' Months 2, 4, 6, 10 and 13 always have 29 days; 12 has 29 only outside leap years, 8
            ' only in years that are not long, and 9 only in short years.
            If intMonth = 2 Or _
            intMonth = 4 Or _
            intMonth = 6 Or _
            intMonth = 10 Or _
            intMonth = 13 Or _
            (intMonth = 12 And Not HebrewLeapYear(intYear)) Or _
            (intMonth = 8 And Not LongCheshvan(intYear)) Or _
            (intMonth = 9 And ShortKislev(intYear)) Then
                lngAnswer = 29
            Else
                lngAnswer = 30
            End If
            sngMonth = intMonth
            intStaticYear = intYear
            sngDayOfMonthOfStaticHebrewMonth = lngAnswer
            Return lngAnswer
        End If

errorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' Month numbering starts at Nisan = 1, but the year starts at Tishrei = 7, so days are counted
    ''' from HebrewNewYear through months 7 onward.
    ''' </summary>
    Friend Function hebrew_fixed(ByRef udtDate As MyDate, ByRef blnValid As Boolean) As Integer

        Static udtStaticHebrewFixed As MyDate
        Static lngStaticJulianFixed As Double

        Dim oSun As New clsSun

        On Error GoTo errorHandler

        blnValid = True
        ' The cache matches on day, month and year only; enmDateType is not compared.
        If udtDate.intDateOfMonth = udtStaticHebrewFixed.intDateOfMonth And _
        udtDate.intMonth = udtStaticHebrewFixed.intMonth And _
        udtDate.intYear = udtStaticHebrewFixed.intYear Then
            Return CInt(lngStaticJulianFixed)
        Else

            ' The limit keeps intYear + 1 inside Short when HebrewNewYear and DaysInHebrewYear
            ' look at the following year.
            If Math.Abs(udtDate.intYear) > 32765 Then _
            Err.Raise(vbObjectError + 1, "cHebrew.hebrew_fixed", _
            "Magnitude of udtDate.intYear too large: " & CStr(udtDate.intYear))

            If udtDate.intMonth < 1 Or udtDate.intMonth > MonthsInHebrewYear(udtDate.intYear) Then _
            Err.Raise(vbObjectError + 1, "cHebrew.hebrew_fixed", _
            "Invalid udtDate.intMonth: " & CStr(udtDate.intMonth))

            If udtDate.intDateOfMonth < 1 Or udtDate.intDateOfMonth > LastDayOfHebrewMonth(udtDate.intMonth, udtDate.intYear, blnValid) Then _
            Err.Raise(vbObjectError + 1, "cHebrew.hebrew_fixed", _
            "Invalid udtDate.intDateOfMonth: " & CStr(udtDate.intDateOfMonth))
            If blnValid = False Then Exit Function

            ' For 1 Tishrei this is already the answer, since day 1 adds nothing and no months
            ' precede month 7.
            hebrew_fixed = HebrewNewYear(udtDate.intYear) + udtDate.intDateOfMonth - 1
            ' Months 1 to 6 fall after the whole Tishrei-to-Adar run. For example, 1 Nisan in a
            ' 12-month year adds the lengths of months 7 through 12.
            If udtDate.intMonth < 7 Then
                Dim i As Short
                For i = 7 To MonthsInHebrewYear(udtDate.intYear)
                    hebrew_fixed = hebrew_fixed + LastDayOfHebrewMonth(i, udtDate.intYear, blnValid)
                Next
                For i = 1 To udtDate.intMonth - 1
                    hebrew_fixed = hebrew_fixed + LastDayOfHebrewMonth(i, udtDate.intYear, blnValid)
                Next
            Else
                Dim i As Short
                For i = 7 To udtDate.intMonth - 1
                    hebrew_fixed = hebrew_fixed + LastDayOfHebrewMonth(i, udtDate.intYear, blnValid)
                Next
            End If

            'Check for error
            If Math.Abs(hebrew_fixed) > 10592252 Then _
            Err.Raise(vbObjectError + 1, "cHebrew.hebrew_fixed", _
            "Magnitude of hebrew_fixed too large: " & CStr(hebrew_fixed))

            ' The cache is written only after every check has passed, so a failed date is never
            ' returned from it.
            udtStaticHebrewFixed.intDateOfMonth = udtDate.intDateOfMonth
            udtStaticHebrewFixed.intMonth = udtDate.intMonth
            udtStaticHebrewFixed.intYear = udtDate.intYear
            lngStaticJulianFixed = hebrew_fixed
            Exit Function
        End If

errorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' Sets enmDateType to Hebrew, then finds year, month and day by stepping forward with
    ''' hebrew_fixed. A cache hit leaves blnValid as the caller passed it; otherwise the value left
    ''' is from the last call inside.
    ''' </summary>
    Friend Sub fixed_hebrew(ByRef lngDate As Integer, ByRef udtDate As MyDate, ByRef blnValid As Boolean)

        Static intStaticFixedHebrew As Integer
        Static udtStaticYear As MyDate
        Dim intStaticYear As Double

        Dim udtTime As Mytime

        Dim oSun As New clsSun

        udtDate.enmDateType = DateType.Hebrew
        udtTime.enmTimeType = TimeType.meansolar
        udtTime.udtDms.intDegreesHours = 6
        udtTime.udtDms.intMinutes = 0
        udtTime.udtDms.dblSeconds = 0

        ' Day number 0 is never served from the cache, because the static starts at 0.
        If lngDate = intStaticFixedHebrew And intStaticFixedHebrew <> 0 Then
            udtDate.intDateOfMonth = udtStaticYear.intDateOfMonth
            udtDate.intMonth = udtStaticYear.intMonth
            udtDate.intYear = udtStaticYear.intYear

        Else
            'Estimate the year
            intStaticYear = Int((lngDate - HebrewEpoch) * 98496.0 / 35975351) + 1

            ' CShort of the Boolean gives -1 or 0, so after Abs the If is true only when the
            ' estimate exceeds 32765.
            If Math.Abs(CShort(intStaticYear > 32765)) Then
                blnValid = False
            Else
                'Find the year
                udtDate.intMonth = 7
                udtDate.intDateOfMonth = 1
                ' The year estimate comes from dividing by 35975351/98496, about 365.25 days. The
                ' search starts one year below it and advances while that year's 1 Tishrei is not
                ' after lngDate, then steps back one.
                udtDate.intYear = CShort(intStaticYear - 1)
                While hebrew_fixed(udtDate, blnValid) <= lngDate
                    udtDate.intYear = CShort(udtDate.intYear + 1)
                End While
                udtDate.intYear = CShort(udtDate.intYear - 1)

                'Find the month
                udtDate.intMonth = 1
                ' 1 Nisan lies after 1 Tishrei in fixed days, so a date before it belongs to
                ' months 7 onward, otherwise to months 1 to 6.
                If lngDate < hebrew_fixed(udtDate, blnValid) Then
                    udtDate.intMonth = 7
                Else
                    'Start with Nissan
                    udtDate.intMonth = 1
                End If
                udtDate.intDateOfMonth = LastDayOfHebrewMonth(udtDate.intMonth, udtDate.intYear, blnValid)
                ' Each test uses the month's last day, so the loop stops at the first month ending
                ' on or after lngDate.
                While lngDate > hebrew_fixed(udtDate, blnValid)
                    udtDate.intMonth = CShort(udtDate.intMonth + 1)
                    udtDate.intDateOfMonth = LastDayOfHebrewMonth(udtDate.intMonth, udtDate.intYear, blnValid)
                End While

                'Find the day
                udtDate.intDateOfMonth = 1
                ' With day 1 in place, hebrew_fixed gives the month's first day number. If lngDate
                ' is the new year itself, this yields month 7, day 1.
                udtDate.intDateOfMonth = CShort(lngDate - hebrew_fixed(udtDate, blnValid) + 1)

                'Store static values
                intStaticFixedHebrew = lngDate
                udtStaticYear.intDateOfMonth = udtDate.intDateOfMonth
                udtStaticYear.intMonth = udtDate.intMonth
                udtStaticYear.intYear = udtDate.intYear
            End If
        End If
    End Sub

    ''' <summary>
    ''' intYear -32767 marks an unknown year; the year only matters for month 12, whose name differs
    ''' between leap and common years.
    ''' </summary>
    Friend Function MonthName_Renamed(ByRef intMonth As Short, Optional ByRef intYear As Short = -32767) As String
        Static intStaticMonth As Short
        Static intStaticYear As Short
        Static strStaticHebrewMonthName As String

        On Error GoTo errorHandler

        If intMonth = intStaticMonth And intYear = intStaticYear Then
            Return strStaticHebrewMonthName
        Else
            ' Each month takes two consecutive strTexts slots offset by intLanguage: month 1
            ' starts at 170, 12 at 192 and 13 at 194.
            If intMonth <> 12 Or intYear = -32767 Then
                'Not Adar in a known year
                MonthName_Renamed = strTexts(110 + (29 + intMonth) * 2 + intLanguage)
            Else
                If HebrewLeapYear(intYear) Then
                    ' Slots 196 and 198 are separate names for month 12 in a known common or leap
                    ' year.
                    MonthName_Renamed = strTexts(198 + intLanguage)
                Else
                    MonthName_Renamed = strTexts(196 + intLanguage)
                End If
            End If
            intStaticMonth = intMonth
            intStaticYear = intYear
            strStaticHebrewMonthName = MonthName_Renamed
            Return MonthName_Renamed
        End If

' Unlike the others, this handler sets no validity flag; after an expected error the function
' returns Nothing.
errorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function

    ''' <summary>
    ''' Brackets dblFix between two consecutive RiseSet times, dblStart and dblEnd, both on the
    ''' fixed-day scale. intDayShift reports how many whole days the pair had to move from the day
    ''' before and the day of dblFix.
    ''' </summary>
    Friend Sub StartEndDay(ByRef dblFix As Double, ByRef dblStart As Double, ByRef dblEnd As Double, ByRef blnValid As Boolean, ByRef intDayShift As Short)

        Dim blnRising As Boolean
        Dim blnSun As Boolean

        Dim oBody As New clsHBody

        'Find the shift in day
        On Error GoTo errorHandler

        blnValid = True

        'Check date
        If Math.Abs(dblFix) > 10592250 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
        "Magnitude of dblFix too large: " & CStr(dblFix))

        ' The first pair comes from days Int(dblFix) - 1 and Int(dblFix); each result must lie
        ' between 0 and 2 days after the one before it.
        oBody.RiseSet("Sun", CInt(Int(dblFix) - 1), True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 90)
        oBody.RiseSet("Sun", CInt(Int(dblFix)), True, dblEnd, True, blnRising, blnSun, blnValid, 0, False, 90)

        'Check that difference is 1 or 2
        If dblEnd < dblStart Or dblEnd > dblStart + 2 Then _
        Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
        "Difference between consecutive sunsets out of range: " & CStr(dblEnd) & " - " & CStr(dblStart) & " = " & CStr(dblEnd - dblStart))

        intDayShift = 0

        'Look backwards
        While dblStart > dblFix
            ' While dblStart is still after dblFix, the pair moves back a day; the old start
            ' becomes the new end.
            intDayShift = CShort(intDayShift - 1)
            dblEnd = dblStart
            oBody.RiseSet("Sun", CInt(Int(dblFix) - 1 + intDayShift), True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 90)
            'Check that difference is 1 or 2
            If dblEnd < dblStart Or dblEnd > dblStart + 2 Then _
            Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
            "Difference between consecutive sunsets out of range: " & CStr(dblEnd) & " - " & CStr(dblStart) & " = " & CStr(dblEnd - dblStart))
        End While

        'Look forwards
        While dblEnd < dblFix
            ' While dblEnd is still before dblFix, the pair moves forward a day; the old end
            ' becomes the new start.
            intDayShift = CShort(intDayShift + 1)
            dblStart = dblEnd
            oBody.RiseSet("Sun", CInt(Int(dblFix) + intDayShift), True, dblEnd, True, blnRising, blnSun, blnValid, 0, False, 90)
            'Check that difference is 1 or 2
            If dblEnd < dblStart Or dblEnd > dblStart + 2 Then _
            Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
            "Difference between consecutive sunsets out of range: " & CStr(dblEnd) & " - " & CStr(dblStart) & " = " & CStr(dblEnd - dblStart))
        End While

        'Check that difference is 1 or 2
        If blnValid And (dblEnd < dblStart Or dblEnd > dblStart + 2.002) Then _
        Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
        "Difference between dblEnd and dblStart out of range: " & CStr(dblEnd) & " - " & CStr(dblStart) & " = " & CStr(dblEnd - dblStart))
        'Check that sunset start follows the equinox well enough
        If blnValid And (dblStart > dblFix Or dblStart < dblFix - 1.3) Then _
        Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
        "Difference between dblFix and dblStart out of range: " & CStr(dblFix) & " - " & CStr(dblStart) & " = " & CStr(dblFix - dblStart))
        'Check that sunset end follows the equinox well enough
        If blnValid And (dblEnd < dblFix Or dblEnd > dblFix + 1.3) Then _
        Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
        "Difference between dblEnd and dblFix out of range: " & CStr(dblEnd) & " - " & CStr(dblFix) & " = " & CStr(dblEnd - dblFix))

        'Check that day shift is not too many
        If blnValid And (Math.Abs(intDayShift) > 1) Then _
        Err.Raise(vbObjectError + 1, "cHebrew.StartEndDay", _
        "intDayShift out of range: " & CStr(intDayShift))

        ' Reached only when all final checks pass: a span of at most 2.002 days, each end within
        ' 1.3 days of dblFix, and at most one day of shift.
        Exit Sub

errorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    ''' <summary>
    ''' Moves dblTime, a day fraction relative to lngDate, by whole days until it falls between the
    ''' RiseSet times for days lngDate - 1 and lngDate. A RiseSet failure exits at once with dblTime
    ''' only partly adjusted.
    ''' </summary>
    Friend Sub AdjustTime(ByRef lngDate As Integer, ByRef dblTime As Double, ByRef blnValid As Boolean, ByRef blnSecondTime As Boolean)
        Dim blnRising As Boolean
        Dim blnSun As Boolean
        Dim dblStart As Double

        Dim oBody As New clsHBody

        On Error GoTo errorHandler
        'Assume event found
        blnValid = True
        ' Counts the days moved; blnSecondTime decides whether forward steps reduce it again.
        Dim intTimeShift As Short = 0

        'Find start of lngDate
        oBody.RiseSet("Sun", lngDate - 1, True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 0)
        If Not blnValid Then Exit Sub

        'Look backwards
        While dblTime < dblStart - lngDate
            ' Each backward step adds one day to dblTime and takes the boundary from one day
            ' earlier.
            dblTime = dblTime + 1
            intTimeShift = CShort(intTimeShift + 1)
            oBody.RiseSet("Sun", lngDate - 1 - intTimeShift, True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 0)
            If Not blnValid Then Exit Sub
        End While

        'Find end of lngDate
        oBody.RiseSet("Sun", lngDate, True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 0)
        If Not blnValid Then Exit Sub

        'Look forward
        While dblTime > dblStart - lngDate
            dblTime = dblTime - 1
            ' Without blnSecondTime the count stays put, so every forward step recomputes the same
            ' boundary day.
            If blnSecondTime Then intTimeShift = CShort(intTimeShift - 1)
            oBody.RiseSet("Sun", lngDate - intTimeShift, True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 0)
            If Not blnValid Then Exit Sub
        End While

        'Find predecessor of lngDate
        oBody.RiseSet("Sun", lngDate + intTimeShift, True, dblStart, True, blnRising, blnSun, blnValid, 0, False, 0)
        If Not blnValid Then Exit Sub

        'On second pass through the lngDate, time must not spill over to preceding day
        If dblTime > dblStart - lngDate - intTimeShift Then Exit Sub

        ' The adjusted dblTime, returned ByRef, is the only result; intTimeShift is local and is
        ' discarded.
        Exit Sub

errorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

End Class
