Imports System.Text.RegularExpressions

' The main window's jobs, run through frmMain as the program starts it.
Public Class MainWindowTests

    ''' <summary>
    ''' Returns the default instance. Only when it is hidden, as on first use, is Curloc.txt removed
    ''' and the window shown, so it starts at the default place; later calls return the same window
    ''' with whatever state earlier tests left.
    ''' </summary>
    Friend Shared Function StartedMainWindow() As frmMain
        Dim f As frmMain = LunaCal.My.MyProject.Forms.frmMain
        If Not f.Visible Then
            IO.File.Delete("Curloc.txt")
            f.Show()
            ' Lets messages queued while showing, such as Shown, be handled before the window is
            ' used.
            Application.DoEvents()
        End If
        Return f
    End Function

    ' Sets the input date (Gregorian) and time (24-hour) and evaluates the window.
    Friend Shared Sub SetMoment(ByVal f As frmMain, ByVal intYear As Short, ByVal intMonth As Short, ByVal intDay As Short,
                                ByVal intHour As Short, ByVal enmTimeType As Main.TimeType, Optional ByVal blnSecondTime As Boolean = False)
        ' Writes the globals directly, bypassing the dialogs, always as a Gregorian CE date and a
        ' 24-hour time on the whole hour.
        Main.udtDate.enmDateType = Main.DateType.gregorian
        Main.udtDate.blnCE = True
        Main.udtDate.intYear = intYear
        Main.udtDate.intMonth = intMonth
        Main.udtDate.intDateOfMonth = intDay
        Main.udtTime.enmTimeType = enmTimeType
        Main.udtTime.bln24Hr = True
        Main.udtTime.blnSecondTime = blnSecondTime
        Main.udtTime.udtDms.intDegreesHours = intHour
        Main.udtTime.udtDms.intMinutes = 0
        Main.udtTime.udtDms.dblSeconds = 0
        Dim blnValid As Boolean
        ' Evaluate writes its validity into blnValid, so a moment the window rejects fails the
        ' test here.
        f.Evaluate(blnValid)
        Assert.True(blnValid)
    End Sub

    Friend Shared Sub Choose(ByVal f As frmMain, ByVal intFirst As Integer, ByVal intSecond As Integer)
        ' The first list is set before the second, so the second index is applied after whatever
        ' the first choice does.
        f.cboOption.SelectedIndex = intFirst
        f.cboOption2.SelectedIndex = intSecond
    End Sub

    ' Minutes after midnight of the first hh:mm of the text's line that contains strKey.
    Private Shared Function MinutesOn(ByVal strText As String, ByVal strKey As String) As Integer
        ' Lines are split on CR LF; First throws when no line holds the key.
        Dim strLine As String = strText.Split({vbCrLf}, StringSplitOptions.None).First(Function(l) l.Contains(strKey))
        ' Takes the first two-digit hh:mm on that line, so "05:43" gives 5 * 60 + 43 = 343; with
        ' no match, CInt of an empty group throws.
        Dim m As Match = Regex.Match(strLine, "(\d\d):(\d\d)")
        Return CInt(m.Groups(1).Value) * 60 + CInt(m.Groups(2).Value)
    End Function

    <Fact>
    Public Sub StartShowsTheMoonCriterionAtJerusalem()
        ' Without Curloc.txt, the new window starts at the default place.
        IO.File.Delete("Curloc.txt")
        ' A new window, not the default instance, so it is disposed at End Using and the shared
        ' window is left alone.
        Using f As New frmMain
            f.Show()
            Assert.Contains("Temple Mount", f.lblLocation.Text)
            Assert.Equal("Moon", f.cboOption.Text)
            Assert.Equal(10, f.cboOption2.SelectedIndex)
            Assert.Contains("Arc of vision", f.lblOutput3.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SunriseAndSunsetAtJerusalemAgreeWithTheAlmanac()
        Dim f As frmMain = StartedMainWindow()
        f.optBody.Checked = True
        Choose(f, 0, 3)
        SetMoment(f, 2024, 3, 20, 12, Main.TimeType.localt)
        ' Sunrise has to fall between 341 and 345 minutes, a 4-minute window.
        Assert.InRange(MinutesOn(f.lblOutput3.Text, "apparent horizon"), 5 * 60 + 41, 5 * 60 + 45)
        ' The report changes with the choice alone; SetMoment is not called again.
        Choose(f, 0, 4)
        ' Sunset has to fall between 1069 and 1073 minutes.
        Assert.InRange(MinutesOn(f.lblOutput3.Text, "apparent horizon"), 17 * 60 + 49, 17 * 60 + 53)
    End Sub

    <Fact>
    Public Sub NewMoonOfMarch2024()
        Dim f As frmMain = StartedMainWindow()
        f.optBody.Checked = True
        Choose(f, 1, 13)
        SetMoment(f, 2024, 3, 1, 12, Main.TimeType.utc)
        Assert.Contains("10th March 2024", f.lblOutput3.Text)
        ' The conjunction was at 09:00 UT; the time is written in the input's time scale.
        Assert.InRange(MinutesOn(f.lblOutput3.Text, "geocentric conjunction"), 9 * 60 - 5, 9 * 60 + 5)
    End Sub

    <Fact>
    Public Sub ConvertModeWritesTheMomentInEachCalendar()
        Dim f As frmMain = StartedMainWindow()
        f.optConvert.Checked = True
        ' Enum values are used as list indices, so the lists must keep the enums' order.
        Choose(f, Main.DateType.JD, Main.TimeType.utc)
        SetMoment(f, 2000, 1, 1, 12, Main.TimeType.utc)
        ' A Julian day starts at noon, so noon UTC gives the whole number 2451545.
        Assert.StartsWith("2451545 JD", f.lblOutput3.Text)
        SetMoment(f, 2024, 10, 3, 12, Main.TimeType.localt)
        ' The moment is set before the output calendar is chosen; the choice changes only how the
        ' same moment is written.
        Choose(f, Main.DateType.Hebrew, Main.TimeType.localt)
        Assert.Contains("1st Tishri 5785", f.lblOutput3.Text)
        Assert.Contains("12:00:00 Local", f.lblOutput3.Text)
        Choose(f, Main.DateType.gregorian, Main.TimeType.utc)
        ' Daylight saving time (UT + 3) is in force in Jerusalem in early October.
        Assert.Contains("09:00:00 UTC", f.lblOutput3.Text)
        ' Leaves the shared window in body mode.
        f.optBody.Checked = True
    End Sub

    <Fact>
    Public Sub LanguageRelabelsTheWindowAndKeepsTheChoice()
        Dim f As frmMain = StartedMainWindow()
        f.optBody.Checked = True
        Choose(f, 1, 14)
        ' Choosing index 1 changes Main.intLanguage at once and turns the output right to left.
        f.cboLanguage.SelectedIndex = 1
        Assert.Equal(1, Main.intLanguage)
        Assert.Equal(RightToLeft.Yes, f.lblOutput3.RightToLeft)
        Assert.Equal("ירח", f.cboOption.Text)
        ' The second list's choice, 14, survives the relabelling.
        Assert.Equal(14, f.cboOption2.SelectedIndex)
        ' Some Hebrew letter has to appear in the output.
        Assert.Matches("[א-ת]", f.lblOutput3.Text)
        f.cboLanguage.SelectedIndex = 0
        Assert.Equal(0, Main.intLanguage)
        Assert.Equal("Moon", f.cboOption.Text)
        Assert.Equal("Exit", f.cmdExit.Text)
    End Sub

    <Fact>
    Public Sub SaveWritesInputsAndResultToOutputTxt()
        Dim f As frmMain = StartedMainWindow()
        ' The old file is deleted first, so the text read back must come from this Save.
        IO.File.Delete("Output.txt")
        f.cmdSave.PerformClick()
        Dim strSaved As String = IO.File.ReadAllText("Output.txt")
        ' Only the first line of each label is compared with the saved text.
        Assert.Contains(f.lblLocation.Text.Split({vbCrLf}, StringSplitOptions.None)(0), strSaved)
        Assert.Contains(f.lblOutput3.Text.Split({vbCrLf}, StringSplitOptions.None)(0), strSaved)
    End Sub

    <Fact>
    Public Sub ResizeRelaysTheControls()
        ' A window just started, so its first resize is scaled from the layout it loaded with.
        Using f As New frmMain
            f.Show()
            Application.DoEvents()
            Dim udtSize As Drawing.Size = f.ClientSize
            Dim intWidth As Integer = f.cmdExit.Width
            f.ClientSize = New Drawing.Size(udtSize.Width * 2, udtSize.Height * 2)
            Application.DoEvents()
            ' Doubling the client size doubles the button width, allowing 2 pixels for rounding.
            Assert.InRange(f.cmdExit.Width, intWidth * 2 - 2, intWidth * 2 + 2)
            f.ClientSize = udtSize
            ' Shrinking back gives the exact width again, so no rounding builds up between the two
            ' resizes.
            Assert.Equal(intWidth, f.cmdExit.Width)
            f.cboLanguage.SelectedIndex = 1
            ' The second language places the input frame to the right of the output frame; the
            ' first language puts it back on the left.
            Assert.True(f.fraInput.Left > f.fraOutput.Left)
            f.cboLanguage.SelectedIndex = 0
            Assert.True(f.fraInput.Left < f.fraOutput.Left)
        End Using
        ' Removes the file, so the next window started begins at the default place.
        IO.File.Delete("Curloc.txt")
    End Sub

    <Fact>
    Public Sub ExitSavesTheLocationForTheNextStart()
        IO.File.Delete("Curloc.txt")
        Using f As New frmMain
            f.Show()
            Dim blnValid As Boolean = True
            ' The default location dialog fills Main.udtLocation by names; blnValid starts True
            ' and has to stay True.
            LunaCal.My.MyProject.Forms.frmLocation.GetPositionFromName("United Kingdom", "London", "Greenwich", blnValid, Main.udtLocation, True)
            Assert.True(blnValid)
            Assert.True(Main.udtLocation.udtTZ(0).blnDST)
            ' Exit hides the window and is expected to write the current place to Curloc.txt.
            f.cmdExit.PerformClick()
            Assert.False(f.Visible)
        End Using
        Using f As New frmMain
            f.Show()
            ' A second new window reads that file and starts at Greenwich.
            Assert.Contains("Greenwich", f.lblLocation.Text)
        End Using
        IO.File.Delete("Curloc.txt")
        ' With the file gone, GetLastLocation gives the shared window the starting place again.
        StartedMainWindow().GetLastLocation(Main.udtDate.dblDayNumber)
        Assert.Equal("Temple Mount", Main.udtLocation.strNeighborhood(0))
    End Sub

    <Fact>
    Public Sub SunOnAPolarDayAndNightNeitherRisesNorSets()
        Dim f As frmMain = StartedMainWindow()
        f.optBody.Checked = True
        Choose(f, 0, 3)
        Dim dblLatitude As Double = Main.udtLocation.dblLatitude
        ' Latitude is set directly to 80 and put back in Finally, so later tests keep the starting
        ' place.
        Main.udtLocation.dblLatitude = 80
        Try
            SetMoment(f, 2024, 6, 21, 12, Main.TimeType.utc)
            Assert.StartsWith("No setting: Sun", f.lblOutput3.Text)
            SetMoment(f, 2024, 12, 21, 12, Main.TimeType.utc)
            Assert.StartsWith("No rising: Sun", f.lblOutput3.Text)
        Finally
            Main.udtLocation.dblLatitude = dblLatitude
        End Try
    End Sub

    <Fact>
    Public Sub RepeatedHourAtTheEndOfDaylightSavingTime()
        ' Israel's clocks go back from 02:00 to 01:00 on 27 October 2024, so 01:30 happens twice;
        ' the location's DST switch tells which one is meant.
        Dim f As frmMain = StartedMainWindow()
        f.optConvert.Checked = True
        Choose(f, Main.DateType.gregorian, Main.TimeType.utc)
        Dim blnDST As Boolean = Main.udtLocation.blnDST
        Try
            Main.udtLocation.blnDST = True
            ' SetMoment zeroes the minutes, so 30 is set next and the window is evaluated again.
            SetMoment(f, 2024, 10, 27, 1, Main.TimeType.localt)
            Main.udtTime.udtDms.intMinutes = 30
            f.Evaluate(True)
            ' With DST, 01:30 local is UT + 3, so 01:30 - 3 h = 22:30 on the day before.
            Assert.Contains("26th October 2024 Gregorian 22:30:00 UTC", f.lblOutput3.Text)
            Main.udtLocation.blnDST = False
            f.Evaluate(True)
            ' Without DST it is UT + 2, so 23:30 on the day before.
            Assert.Contains("26th October 2024 Gregorian 23:30:00 UTC", f.lblOutput3.Text)
            SetMoment(f, 2024, 10, 27, 3, Main.TimeType.localt)
            ' At 03:00 local, after the clocks go back, UT + 2 gives 01:00.
            Assert.Contains("27th October 2024 Gregorian 01:00:00 UTC", f.lblOutput3.Text)
        Finally
            Main.udtLocation.blnDST = blnDST
            f.optBody.Checked = True
        End Try
    End Sub

    <Fact>
    Public Sub HebrewDateAtEveningIsTheEveOfThatDay()
        ' 10 Tevet 5785 runs from sunset on 9 January 2025 to sunset on 10 January.
        Dim f As frmMain = StartedMainWindow()
        f.optConvert.Checked = True
        Choose(f, Main.DateType.Hebrew, Main.TimeType.localt)
        SetMoment(f, 2025, 1, 10, 20, Main.TimeType.localt)
        ' SetMoment fills a Gregorian date first; the date fields are then overwritten with the
        ' Hebrew ones and evaluated again.
        Main.udtDate.enmDateType = Main.DateType.Hebrew
        Main.udtDate.intYear = 5785
        Main.udtDate.intMonth = 10
        Main.udtDate.intDateOfMonth = 10
        f.Evaluate(True)
        ' The fraction 0.75 is 18:00 UT, two hours before the 20:00 local that was typed.
        Assert.Equal(739260.75, Main.dblDate + Main.dblTime, 6)
        Assert.StartsWith("Friday eve, 10th Tevet 5785", f.lblOutput3.Text)
        f.optBody.Checked = True
    End Sub

    <Fact>
    Public Sub TrueSolarNoonIsTheSunsTransit()
        ' On 15 January 2025 the Sun crosses the meridian of Jerusalem at 11:48:31 local time.
        Dim f As frmMain = StartedMainWindow()
        f.optConvert.Checked = True
        Choose(f, Main.DateType.gregorian, Main.TimeType.truesolar)
        SetMoment(f, 2025, 1, 15, 12, Main.TimeType.truesolar)
        ' The fraction 0.408691 × 24 h ≈ 9:48:31 UT, 11:48:31 local at UT + 2; the range is about
        ' 4 seconds wide.
        Assert.InRange(Main.dblDate + Main.dblTime, 739266.408668, 739266.408714)
        Assert.Contains("12:00:00 True solar", f.lblOutput3.Text)
        f.optBody.Checked = True
    End Sub

    <Fact>
    Public Sub EveEndsAtMidnight()
        Dim f As frmMain = StartedMainWindow()
        f.optConvert.Checked = True
        Choose(f, Main.DateType.Hebrew, Main.TimeType.localt)
        SetMoment(f, 2024, 2, 28, 20, Main.TimeType.localt)
        ' At 20:00 the Hebrew day shown is the eve of the next day.
        Assert.StartsWith("Thursday eve, 20th Adar I", f.lblOutput3.Text)
        SetMoment(f, 2024, 2, 29, 1, Main.TimeType.localt)
        ' At 01:00, past midnight, the same Hebrew day is shown without "eve".
        Assert.StartsWith("Thursday 20th Adar I", f.lblOutput3.Text)
        f.optBody.Checked = True
    End Sub

    <Fact>
    Public Sub RiseToTheMinuteIsRoundedOnce()
        ' The Sun rises over the apparent horizon at 06:39:23 on 16 January 2025.
        Dim f As frmMain = StartedMainWindow()
        f.optBody.Checked = True
        Choose(f, 0, 3)
        SetMoment(f, 2025, 1, 16, 12, Main.TimeType.localt)
        ' Exactly 399 minutes: the 23 seconds round down to 06:39.
        Assert.Equal(6 * 60 + 39, MinutesOn(f.lblOutput3.Text, "apparent horizon"))
    End Sub

End Class
