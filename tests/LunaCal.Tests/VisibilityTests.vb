' Options 7 to 9 of a body (first visibility, probability curve, events by day) through
' clsMoon.FirstVisible as frmMain calls it, the graph and progress windows they drive, and the rules
' the sighting reports rest on. Jerusalem, the default location.
Public Class VisibilityTests
    Implements IDisposable

    ' The main window with the body chosen and the moment set to noon (local) of the date, the stored
    ' visibility results marked out of date as a new date in frmDate marks them.
    Private Shared Function Prepared(ByVal strBody As String, ByVal intYear As Short, ByVal intMonth As Short, ByVal intDay As Short,
                                     Optional ByVal lngMoonCalcMode As Integer = 3) As frmMain
        Dim f As frmMain = MainWindowTests.StartedMainWindow()
        f.optBody.Checked = True
        MainWindowTests.Choose(f, f.cboOption.Items.IndexOf(strBody), 5)
        Main.lngMoonCalcMode = lngMoonCalcMode
        Main.lngPlotMode = 0
        Main.lngGraphType = 0
        MainWindowTests.SetMoment(f, intYear, intMonth, intDay, 12, Main.TimeType.localt)
        For i As Integer = 0 To 66
            Main.udtVisibilitySave(i).blnUpdated = False
        Next
        Return f
    End Function

    ' The report of option 7 for a planet or star (frmMain.Planet).
    Private Shared Function Report(ByVal strBody As String) As String
        Return New clsMoon().FirstVisible(strBody, Main.dblDate + Main.dblTime, False, True, False)
    End Function

    ' Visibility's window for the body on the input date, as FirstVisible computed it. The body
    ' is visible, whatever the flag held before, as after a body out of sight.
    Private Shared Sub Window(ByVal strBody As String, ByVal dblT() As Double, ByRef blnEvening As Boolean, ByRef blnNeverSets As Boolean)
        Dim blnEasy, blnValid, blnNeverRises As Boolean
        Dim blnNot As Boolean = True
        Dim dblQ, dblProb As Double
        Dim lngFix As Integer = LunaCal.My.MyProject.Forms.frmDate.ToLngDate(Main.dblDate + Main.dblTime, blnValid)
        Call New clsHBody().Visibility(strBody, lngFix, blnEvening, dblQ, dblT, blnEasy, blnNot, dblProb, blnValid, False, True, blnNeverRises, False, blnNeverSets)
        Assert.True(blnValid)
        Assert.False(blnNot)
    End Sub

    Private Shared Function HhMm(ByVal dblFix As Double) As String
        Return Main.strTime(dblFix, "", False, True, True, False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Main.intLanguage <> 0 Then LunaCal.My.MyProject.Forms.frmMain.cboLanguage.SelectedIndex = 0
        Main.lngMoonCalcMode = 3
        Main.lngPlotMode = 0
        LunaCal.My.MyProject.Forms.frmGraph.Close()
    End Sub

    <Fact>
    Public Sub FirstVisibilityAfterTheConjunctionOfMarch2024()
        ' The conjunction was at 11:00 local on 10 March: the crescent is out of sight that evening
        ' and easy the next, by the criterion (mode 3) and by the photometric estimate (mode 0).
        For Each lngMode As Integer In {3, 0}
            Dim blnPhotometric As Boolean = lngMode = 0
            Prepared("Moon", 2024, 3, 10, lngMode)
            Dim strReport As String = New clsMoon().FirstVisible("Moon", Main.dblDate + Main.dblTime, False, blnPhotometric, False, 0, Not blnPhotometric)
            Assert.StartsWith("The new Moon will be invisible", strReport)
            Prepared("Moon", 2024, 3, 11, lngMode)
            IO.File.Delete("Output.txt")
            strReport = New clsMoon().FirstVisible("Moon", Main.dblDate + Main.dblTime, False, blnPhotometric, False, 0, Not blnPhotometric)
            Assert.StartsWith("The new Moon can be seen on Monday 11th March 2024", strReport)
            Assert.Contains("very easy to see", strReport)
            Assert.Equal(strReport & vbCrLf, IO.File.ReadAllText("Output.txt"))
            Assert.Equal("Sky path of the Moon", LunaCal.My.MyProject.Forms.frmGraph.Text)
        Next
    End Sub

    <Fact>
    Public Sub ProbabilityCurveIsDrawnAndRescaledWithTheWindow()
        Prepared("Moon", 2024, 3, 11)
        Main.lngGraphType = 3
        Assert.Equal("", New clsMoon().FirstVisible("Moon", Main.dblDate + Main.dblTime, True, False, False, 1, True))
        Dim g As frmGraph = LunaCal.My.MyProject.Forms.frmGraph
        Assert.True(g.Visible)
        Assert.Equal("Probability of sighting the Moon", g.Text)
        ' After a resize the curve and scales are drawn again across the whole new width.
        Dim intOldWidth As Integer = g.ClientSize.Width
        g.ClientSize = New Drawing.Size(intOldWidth * 2, g.ClientSize.Height)
        Using bmp As New Drawing.Bitmap(g.ClientSize.Width, g.ClientSize.Height)
            g.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
            Dim intRight As Integer = bmp.Width - 1
            Do While intRight > 0 AndAlso bmp.GetPixel(intRight, bmp.Height \ 2).GetBrightness() > 0.3
                intRight -= 1
            Loop
            Assert.True(intRight > intOldWidth * 1.5)
        End Using
    End Sub

    <Fact>
    Public Sub EventsByDayDrawTheLightCurve()
        Prepared("Moon", 2024, 3, 11)
        Main.lngGraphType = 4
        Assert.Equal("", New clsMoon().FirstVisible("Moon", Main.dblDate + Main.dblTime, False, True, False, 2))
        Assert.True(LunaCal.My.MyProject.Forms.frmGraph.Visible)
        Assert.Equal("Light curve of the Moon", LunaCal.My.MyProject.Forms.frmGraph.Text)
    End Sub

    <Fact>
    Public Sub GraphWindowFollowsTheChosenOption()
        Dim f As frmMain = Prepared("Moon", 2024, 3, 11)
        MainWindowTests.Choose(f, 1, 8)
        Assert.True(LunaCal.My.MyProject.Forms.frmGraph.Visible)
        f.cboOption2.SelectedIndex = 0
        Assert.False(LunaCal.My.MyProject.Forms.frmGraph.Visible)
        ' The Sun's report draws as the plot mode says, whatever the last graph was.
        MainWindowTests.Choose(f, 1, 9)
        MainWindowTests.Choose(f, 0, 7)
        Assert.StartsWith("The Sun can be seen on Monday 11th March 2024", f.lblOutput3.Text)
        Assert.Equal("Sky path of the Sun", LunaCal.My.MyProject.Forms.frmGraph.Text)
    End Sub

    <Fact>
    Public Sub ProgressWindowShowsWhileComputingAndHidesAfter()
        Prepared("Moon", 2024, 3, 11, 0)
        Dim p As frmProgress = LunaCal.My.MyProject.Forms.frmProgress
        Dim lstSeen As New List(Of String)
        Dim seen As EventHandler = Sub() lstSeen.Add(p.Visible & " " & p.lblMessage.Text)
        AddHandler p.lblMessage.TextChanged, seen
        Try
            Call New clsMoon().FirstVisible("Moon", Main.dblDate + Main.dblTime, False, True, False)
        Finally
            RemoveHandler p.lblMessage.TextChanged, seen
        End Try
        Assert.Contains("True Calculating Moon 0%", lstSeen)
        Assert.Contains("True Calculating Moon 100%", lstSeen)
        Assert.False(p.Visible)
    End Sub

    <Fact>
    Public Sub EveningApparitionOfVenusInEnglishAndHebrew()
        Prepared("Venus", 2024, 7, 15)
        Dim strReport As String = Report("Venus")
        Assert.StartsWith("Venus can be seen on Monday 15th July 2024 from 19:", strReport)
        Assert.Contains("Probability of sighting", strReport)
        Dim f As frmMain = LunaCal.My.MyProject.Forms.frmMain
        f.cboLanguage.SelectedIndex = 1
        Prepared("נוגה", 2024, 7, 15)
        Assert.StartsWith("נוגה ייראה", Report("Venus"))
        Main.lngGraphType = 3
        Call New clsMoon().FirstVisible("Venus", Main.dblDate + Main.dblTime, False, True, False, 1)
        Assert.Equal("הסתברות הראייה: נוגה", LunaCal.My.MyProject.Forms.frmGraph.Text)
    End Sub

    <Fact>
    Public Sub MorningApparitionOfSiriusEndsInTheMorningTwilight()
        Prepared("Sirius", 2024, 8, 8)
        Dim strReport As String = Report("Sirius")
        Dim dblT(5) As Double
        Dim blnEvening, blnNeverSets As Boolean
        Window("Sirius", dblT, blnEvening, blnNeverSets)
        Assert.False(blnEvening)
        ' The window closes in the morning twilight, before 06:30 local (03:30 UT).
        Assert.True(dblT(0) < dblT(3) And dblT(3) - Int(dblT(3)) < 0.146)
        Assert.StartsWith("Sirius can be seen on Thursday 8th August 2024 from " & HhMm(dblT(0)) & " to " & HhMm(dblT(3)), strReport)
    End Sub

    <Fact>
    Public Sub BodyThatNeverSetsIsWatchedUntilDawn()
        ' Dubhe (declination 62°) stays above Jerusalem's horizon; its window runs from one solar
        ' transit to the next and closes at dawn, not at its lowest point.
        Prepared("Dubhe", 2024, 8, 8)
        Dim strReport As String = Report("Dubhe")
        Dim dblT(5) As Double
        Dim blnEvening, blnNeverSets As Boolean
        Window("Dubhe", dblT, blnEvening, blnNeverSets)
        Assert.True(blnNeverSets)
        Assert.InRange(dblT(5) - dblT(4), 0.99, 1.01)
        Assert.Contains(" to " & HhMm(dblT(3)) & ". It will be very easy to see", strReport)
    End Sub

    <Fact>
    Public Sub ProbabilityIsBoundedAndFallsAsTheSkyBrightens()
        ' Sirius from afternoon to night on 11 March 2024: as the sky darkens the probability rises.
        Prepared("Sirius", 2024, 3, 11)
        Dim objHBody As New clsHBody, objSky As New clsSky
        Dim udtStar As Main.HBody
        Dim blnValid As Boolean
        Dim lstPoints As New List(Of KeyValuePair(Of Double, Double))
        For intMinutes As Integer = 5 * 60 To 8 * 60 Step 10
            Dim dblFix As Double = Main.dblDate + Main.dblTime + intMinutes / 1440
            objHBody.TrueHBody("Sirius", dblFix, udtStar, blnValid)
            Dim dblSky As Double = objSky.BSky(dblFix, udtStar.AltTopo, udtStar.AzTopo, 2, blnValid, False, 0)
            Dim dblProb As Double = objHBody.HBProbVis("Sirius", dblFix, blnValid)
            Assert.True(blnValid)
            Assert.InRange(dblProb, 0, 1)
            lstPoints.Add(New KeyValuePair(Of Double, Double)(dblSky, dblProb))
        Next
        Dim lstBySky = lstPoints.OrderBy(Function(p) p.Key).ToList()
        For i As Integer = 1 To lstBySky.Count - 1
            Assert.True(lstBySky(i).Value <= lstBySky(i - 1).Value + 0.000001)
        Next
        Assert.Equal(0, lstBySky.Last().Value, 3)
        Assert.Equal(1, lstBySky.First().Value, 3)
    End Sub

    <Fact>
    Public Sub ProbabilityCurveByCriterionLastsAsLongAsTheReportedWindow()
        ' Option 8 by criterion for the crescent of 11 March 2024: the curve frmGraph.CalcCurve
        ' draws comes from Visibility's q, so it falls to 0 only near the window's last time (19:06).
        Prepared("Moon", 2024, 3, 11)
        Main.lngGraphType = 3
        Dim blnValid As Boolean
        Dim tArray As Type = GetType(frmGraph).GetNestedType("MyArray", Reflection.BindingFlags.NonPublic)
        Dim udtObj As Array = Array.CreateInstance(tArray, 67)
        GetType(frmGraph).GetMethod("CalcCurve", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(LunaCal.My.MyProject.Forms.frmGraph,
            {"Moon", LunaCal.My.MyProject.Forms.frmDate.ToLngDate(Main.dblDate + Main.dblTime, blnValid), udtObj, CShort(1), False, CShort(0)})
        Dim udtMoon As Object = udtObj.GetValue(1)
        Dim dblT() As Double = tArray.GetField("dblT").GetValue(udtMoon)
        Dim dblTime() As Double = tArray.GetField("MAZ").GetValue(udtMoon)
        Dim intLast As Integer = Array.FindLastIndex(CType(tArray.GetField("MAL").GetValue(udtMoon), Double()), Function(p) p > 0.1)
        Assert.InRange((dblTime(intLast) - dblT(3)) * 1440, -4, 4)
    End Sub

    <Fact>
    Public Sub MorningReportByCriterionListsItsTimesInOrder()
        ' The old Moon on 9 March 2024 by criterion (q below 1): its times, in time order, lie
        ' between moonrise (05:26) and sunrise (05:56).
        Prepared("Moon", 2024, 3, 9)
        Dim strReport As String = New clsMoon().FirstVisible("Moon", Main.dblDate + Main.dblTime, False, False, False, 0, True)
        Dim lstTimes As List(Of String) = Text.RegularExpressions.Regex.Matches(strReport.Split("."c)(0), "\d\d:\d\d").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Value).ToList()
        Assert.StartsWith("The old Moon can be seen on Saturday 9th March 2024", strReport)
        Assert.Equal(lstTimes.OrderBy(Function(t) t), lstTimes)
        Assert.InRange(lstTimes.First(), "05:26", "05:56")
        Assert.InRange(lstTimes.Last(), "05:26", "05:56")
    End Sub

    <Fact>
    Public Sub TwoWindowReportSaysTheBodyIsEasyBetweenItsHardStretches()
        ' Sirius on 11 March 2024 is hard to see in the twilight and low before it sets; through the
        ' dark evening between (dblT(1) to dblT(2)) the report calls it easy to see.
        Prepared("Sirius", 2024, 3, 11)
        Dim dblT(5) As Double
        Dim blnEvening, blnNeverSets As Boolean
        Window("Sirius", dblT, blnEvening, blnNeverSets)
        Dim strReport As String = Report("Sirius")
        Assert.True(dblT(2) - dblT(1) > 0.25)
        Assert.Contains(" from " & HhMm(dblT(0)) & " to " & HhMm(dblT(1)) & " with difficulty, then easily until it is hard to see again from " & HhMm(dblT(2)) & " to ", strReport)
    End Sub

End Class
