' The calendar and day-number conversions, through the program's own classes.
Public Class CalendarTests

    ''' <summary>
    ''' Every date built here has blnCE set to True, so a test that needs a BCE year must clear it
    ''' afterwards, as the Gregorian test below does.
    ''' </summary>
    Private Shared Function NewDate(ByVal enmType As Main.DateType, ByVal intYear As Short, ByVal intMonth As Short, ByVal intDay As Short) As Main.MyDate
        Dim udtDate As Main.MyDate
        udtDate.enmDateType = enmType
        udtDate.intYear = intYear
        udtDate.intMonth = intMonth
        udtDate.intDateOfMonth = intDay
        udtDate.blnCE = True
        Return udtDate
    End Function

    <Fact>
    Public Sub GregorianToAndFromDayNumber()
        Dim blnValid As Boolean = True
        Dim objGreg As New clsGregorian
        Dim lngFix As Integer = objGreg.gregorian_fixed(NewDate(Main.DateType.gregorian, 2000, 1, 1), blnValid)
        Assert.True(blnValid)
        ' Day 730120 is Gregorian 1 January 2000, the same day that the Julian-day and
        ' Julian-calendar tests below start from.
        Assert.Equal(730120, lngFix)
        ' The same numbers in BCE are year -1999, not the CE date just converted.
        Dim udtBCE As Main.MyDate = NewDate(Main.DateType.gregorian, 2000, 1, 1)
        udtBCE.blnCE = False
        Assert.Equal(-730484, objGreg.gregorian_fixed(udtBCE, blnValid))
        Dim udtOut As Main.MyDate
        objGreg.fixed_gregorian(739162, udtOut, blnValid)
        ' Day 739162 is also the day the Hebrew test expects for month 7, day 1 of 5785, so the
        ' two tests tie the Hebrew and Gregorian conversions to one day.
        Assert.Equal({2024S, 10S, 3S}, {udtOut.intYear, udtOut.intMonth, udtOut.intDateOfMonth})
    End Sub

    <Fact>
    Public Sub JulianDayNumbersMatchTheDayNumber()
        Dim blnValid As Boolean = True
        ' The Julian day is the day number plus 1721424.5, so 730120 + 1721424.5 = 2451544.5; the
        ' modified Julian day is 2400000.5 less than that, 51544.
        Assert.Equal(2451544.5, New clsJD().fixed_jd(730120.0, blnValid))
        Assert.Equal(730120.0, New clsJD().jd_fixed(2451544.5, blnValid))
        Assert.Equal(51544.0, New clsMJD().fixed_mjd(730120.0, blnValid))
        Assert.Equal(730120.0, New clsMJD().mjd_fixed(51544.0, blnValid))
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub GregorianReformFollowsJulian4October1582()
        Dim blnValid As Boolean = True
        Dim lngFix As Integer = New clsGregorian().gregorian_fixed(NewDate(Main.DateType.gregorian, 1582, 10, 15), blnValid)
        Dim udtOut As Main.MyDate
        ' The day before Gregorian 15 October 1582 must come out as Julian 4 October, so both
        ' calendars share one day numbering across the reform.
        Call New clsJulian().fixed_julian(lngFix - 1, udtOut, blnValid)
        Assert.Equal({1582S, 10S, 4S}, {udtOut.intYear, udtOut.intMonth, udtOut.intDateOfMonth})
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub JulianCalendarIsThirteenDaysBehindIn2000()
        Dim blnValid As Boolean = True
        Dim objJulian As New clsJulian
        Dim udtOut As Main.MyDate
        ' The same day 730120 is read back in both directions, Julian to day number and day number
        ' to Julian, to show the two conversions agree.
        objJulian.fixed_julian(730120, udtOut, blnValid)
        Assert.Equal({1999S, 12S, 19S}, {udtOut.intYear, udtOut.intMonth, udtOut.intDateOfMonth})
        Assert.Equal(730120, objJulian.julian_fixed(NewDate(Main.DateType.julian, 1999, 12, 19), blnValid))
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub RoshHashanah5785IsThirdOfOctober2024()
        Dim blnValid As Boolean = True
        Dim objHebrew As New clsHebrew
        Assert.Equal(739162, objHebrew.hebrew_fixed(NewDate(Main.DateType.Hebrew, 5785, 7, 1), blnValid))
        Dim udtOut As Main.MyDate
        objHebrew.fixed_hebrew(739162, udtOut, blnValid)
        Assert.Equal({5785S, 7S, 1S}, {udtOut.intYear, udtOut.intMonth, udtOut.intDateOfMonth})
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub IslamicFirstOfRamadan1445()
        Dim blnValid As Boolean = True
        Dim objIslamic As New clsIslamic
        Dim lngFix As Integer = objIslamic.Islamic_Fixed(NewDate(Main.DateType.Islamic, 1445, 9, 1), blnValid)
        Assert.Equal(738956, lngFix)
        Dim udtOut As Main.MyDate
        ' Adding 29 to the first day must land on day 30 of month 9, not on month 10, so Ramadan
        ' 1445 has to have 30 days here.
        objIslamic.Fixed_Islamic(lngFix + 29, udtOut, blnValid)
        Assert.Equal({1445S, 9S, 30S}, {udtOut.intYear, udtOut.intMonth, udtOut.intDateOfMonth})
        Assert.True(blnValid)
    End Sub

End Class
