Imports System.Reflection
Imports System.Text.RegularExpressions

' The research tools behind the hidden buttons (frmMain cmdT, cmdTable, cmdRand; frmCriterion cmdTest;
' frmAnalyze's tables), run on small input files written here. frmAnalyze, MyMsgBox and MsgBox are
' modal, so an Answerer works them from a timer that ticks inside their message loops.
Public Class ResearchToolsTests
    Implements IDisposable

    Private Shared ReadOnly strFiles() As String = {"Sightings.txt", "Old_Sightings.txt", "SAAO extract.txt", "limsightings.txt", "Output.txt"}

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Array.ForEach(strFiles, AddressOf IO.File.Delete)
    End Sub

    ' Raises a button's Click as a mouse click does, also while the button is hidden.
    Private Shared Sub Click(ByVal cmd As Button)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cmd, {EventArgs.Empty})
    End Sub

    ' Keeps the text of each MsgBox and closes it with OK, confirms MyMsgBox, and once frmAnalyze
    ' is up hands it to actAnalyze.
    Private Class Answerer
        Implements IDisposable
        Private WithEvents tmr As New Timer With {.Interval = 20}
        Friend ReadOnly Messages As New List(Of String)
        Private actAnalyze As Action(Of frmAnalyze)

        Friend Sub New(Optional ByVal actAnalyze As Action(Of frmAnalyze) = Nothing)
            Me.actAnalyze = actAnalyze
            tmr.Start()
        End Sub

        Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
            For Each frm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                If frm.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                    frm.DialogResult = DialogResult.OK
                ElseIf TypeOf frm Is MyMsgBox Then
                    frm.DialogResult = DialogResult.OK
                ElseIf TypeOf frm Is frmAnalyze AndAlso actAnalyze IsNot Nothing Then
                    Dim act As Action(Of frmAnalyze) = actAnalyze
                    actAnalyze = Nothing
                    frm.BeginInvoke(New MethodInvoker(Sub() act(DirectCast(frm, frmAnalyze))))
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            tmr.Dispose()
        End Sub
    End Class

    ' Runs cmdT with the given choices in frmAnalyze and OK; returns the MsgBox texts.
    Private Shared Function Analyze(ByVal blnEvening As Boolean, ByVal intDataBase As Integer, ByVal intCriterion As Integer, ByVal intApparition As Integer) As List(Of String)
        Dim f As frmMain = MainWindowTests.StartedMainWindow()
        Using a As New Answerer(Sub(dlg)
                                    If blnEvening Then dlg.optEvening.Checked = True Else dlg.optMorning.Checked = True
                                    Dim optDataBase() As RadioButton = {dlg.optbothDB, dlg.optINMS, dlg.optSAAO}
                                    optDataBase(intDataBase).Checked = True
                                    dlg.cboCriterion.SelectedIndex = intCriterion
                                    dlg.cboApparition.SelectedIndex = intApparition
                                    Click(dlg.cmdOK)
                                End Sub)
            Click(f.cmdT)
            Return a.Messages
        End Using
    End Function

    ' A line of the SAAO extract: date, "(name)" from column 13, longitude, latitude, height, hour
    ' offset, observing type in 54, "(" in 57 for the morning, and the time from 58.
    Private Shared Function SaaoLine(ByVal strDate As String, ByVal strName As String, ByVal strType As String, ByVal strTime As String) As String
        Return strDate & "  (" & strName & ")".PadRight(13 - strName.Length) & "18.48  -33.93   10    2    " & strType & "  " & strTime
    End Function

    <Fact>
    Public Sub AnalyzeSightingsWritesTheEveningReport()
        ' New moon on 10 March 2024 at 09:00 UT; Jerusalem's sunset on the 11th was at 17:49 (UT + 2).
        IO.File.WriteAllText("Sightings.txt",
            "Jane Roe,N,,Israel,Jerusalem,Temple Mount,,11/03/2024,2,,Y,18:00,Y,N,N,18:40,Y,N,N,N,a,b,c" & vbCrLf &
            "John Roe,N,,35.23,31.78,728,,10/03/2024,2,,N,,Y,N,N,,,,,,d,e,f" & vbCrLf)
        Assert.Empty(Analyze(True, 1, 0, 3))
        Dim strLines() As String = IO.File.ReadAllLines("Output.txt")
        Assert.Equal(Main.strTexts(1168), strLines(0))
        Assert.Equal(3, strLines.Length)
        Dim strSeen() As String = strLines(1).Split(","c)
        Assert.Equal("Jane Roe,31.78,35.23,728,11/03/2024,2,Y,18:00", String.Join(",", strSeen.Take(8)))
        Assert.InRange(CInt(strSeen(8)), 9, 13)                 ' minutes after sunset
        Assert.InRange(CDbl(strSeen(13)), 30.3, 31.3)           ' age in hours
        Assert.True(CDbl(strSeen(18)) > 0)                      ' q
        Dim strNotSeen() As String = strLines(2).Split(","c)
        Assert.Equal("John Roe", strNotSeen(0))
        Assert.InRange(CDbl(strNotSeen(13)), 6.3, 7.3)
        Assert.True(CDbl(strNotSeen(18)) < 0)
    End Sub

    <Fact>
    Public Sub AnalyzeSightingsReadsMorningRecordsAndTheSaaoExtract()
        ' Morning: last sighting in columns 11 to 15, first in 16 to 19. Old Three was seen only
        ' with optical aid.
        IO.File.WriteAllText("Old_Sightings.txt",
            "Old One,N,,35.23,31.78,728,,09/03/2024,2,,Y,05:40,Y,N,N,N,05:30,Y,N,N,a,b,c" & vbCrLf &
            "Old Three,N,,35.23,31.78,728,,09/03/2024,2,,O,05:40,Y,N,N,N,,,,,g,h,i" & vbCrLf)
        ' The extract's first three fields are its heading, and its last line is read but not used.
        IO.File.WriteAllText("SAAO extract.txt", String.Join(vbCrLf, {"SAAO,crescent,extract",
            SaaoLine("2024-03-11", "Smith", "A", " 17:40:00"), SaaoLine("2024-03-09", "Brown", "A", "(04:40:00"), "end"}) & vbCrLf)
        Assert.Empty(Analyze(False, 0, 2, 3))
        Dim strRows = IO.File.ReadAllLines("Output.txt").Skip(1).Select(Function(l) l.Split({", "}, StringSplitOptions.None)).ToList()
        Assert.Equal({"Old One", "Old Three", "Brown"}, strRows.Select(Function(r) r(0)))
        Assert.Equal({"Y", "O", "Y"}, strRows.Select(Function(r) r(8)))
        Assert.Equal({"728", "728", "10"}, strRows.Select(Function(r) r(9)))
        Assert.Empty(Analyze(False, 1, 0, 7))
        Assert.StartsWith("Old Three,", IO.File.ReadAllLines("Output.txt")(1))
        ' Criterion 1 (phase) west of Greenwich: a record not seen is taken on its own date.
        IO.File.WriteAllText("Old_Sightings.txt", "West,N,,-73.97,40.78,40,,09/03/2024,-5,,N,,Y,N,N,N,,,,,j,k,l" & vbCrLf)
        Assert.Empty(Analyze(False, 1, 1, 3))
        Assert.InRange(CDbl(IO.File.ReadAllLines("Output.txt")(1).Split({", "}, StringSplitOptions.None)(2)), 0.01, 0.03)
    End Sub

    <Fact>
    Public Sub CancelEndsTheAnalysisWithoutAReport()
        IO.File.WriteAllText("Sightings.txt", "")
        Using a As New Answerer(Sub(dlg) Click(dlg.cmdCancel))
            Click(MainWindowTests.StartedMainWindow().cmdT)
        End Using
        ' The last question was "Exit without analyzing?", not "Start the analysis?".
        Assert.Equal(Main.strTexts(618), Main.strMsgBox)
        Assert.False(IO.File.Exists("Output.txt"))
    End Sub

    <Fact>
    Public Sub MissingInputFilesGiveTheToolsOwnMessages()
        Assert.Equal({"Error in clsMoon.AnalyzeSightings, Sightings.txt not found"}, Analyze(True, 1, 0, 3))
        ' The SAAO extract alone needs no Sightings.txt.
        Dim strMessages As List(Of String) = Analyze(True, 2, 0, 3)
        Assert.Single(strMessages)
        Assert.Contains("SAAO extract.txt", strMessages(0))
        Assert.EndsWith("File containing data is missing.", strMessages(0))
        Assert.False(IO.File.Exists("Output.txt"))
        Dim frm As frmCriterion = LunaCal.My.MyProject.Forms.frmCriterion
        frm.Show()
        Using a As New Answerer
            Click(frm.cmdTest)
            Click(frm.cmdCancel)
            Assert.Equal({"Error in clsMoon.AnalyzeSightings, limsightings.txt not found"}, a.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub YearTableStartsAtTheMonthAfterTheHebrewYear()
        Dim f As frmMain = MainWindowTests.StartedMainWindow()
        MainWindowTests.SetMoment(f, 2024, 3, 1, 12, Main.TimeType.utc)
        Click(LunaCal.My.MyProject.Forms.frmAnalyze.cmdYearTable)
        Dim strLines() As String = IO.File.ReadAllLines("Output.txt")
        Assert.Equal(Main.strTexts(620), strLines(0))
        Dim dtmRows = strLines.Skip(1).Select(Function(l) Date.ParseExact(l.Substring(0, 10), "yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)).ToList()
        ' 1 March 2024 lies in 5784, so the table holds the 12 months of 5785 and Tishri 5786.
        Dim udtTishri As Main.MyDate
        udtTishri.enmDateType = Main.DateType.Hebrew
        udtTishri.intYear = 5785 : udtTishri.intMonth = 7 : udtTishri.intDateOfMonth = 1
        Dim dtmTishri As Date = New Date(1, 1, 1).AddDays(New clsHebrew().hebrew_fixed(udtTishri, True) - 1)
        Assert.InRange((dtmRows(0) - dtmTishri).TotalDays, 0, 2)
        Assert.Equal(New Date(2024, 10, 4), dtmRows(0))
        Assert.Equal(13, 1 + Enumerable.Range(1, dtmRows.Count - 1).Count(Function(k) (dtmRows(k) - dtmRows(k - 1)).TotalDays > 1))
    End Sub

    <Fact>
    Public Sub DeltaTTableHasARowEveryFiftyYears()
        Click(LunaCal.My.MyProject.Forms.frmAnalyze.DeltaT)
        Dim dblRows As Dictionary(Of Integer, Double) = IO.File.ReadAllLines("Output.txt").Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).ToDictionary(Function(r) CInt(r(0)), Function(r) CDbl(r(1)))
        Assert.Equal(121, dblRows.Count)
        Assert.InRange(dblRows(1900), -3.5, -2.0)
        Assert.Equal(63.83, dblRows(2000), 2)
    End Sub

    ' Seen, not seen and optical crescents at Jerusalem; then the sightings whose first-sighting
    ' time is given (A and B, and any strMoreRows) are regressed. Returns the fit's seven values.
    Private Shared Function FitSightings(Optional ByVal strMoreRows As String = "") As Dictionary(Of String, Double)
        ' limsightings.txt: four fields a line (date, longitude, latitude, height).
        IO.File.WriteAllText("limsightings.txt", String.Join(vbCrLf, {"Seen", "2024-04-09", "2024-08-05", "2024-09-04", "2024-10-04", "2024-11-03",
            "Not Seen", "2024-03-10", "2024-04-08", "2024-10-03", "Optical", "2024-05-08", "2024-07-06", "End"}.Select(
            Function(x) x & If(x.StartsWith("2"), ",35.23,31.78,728", ",,,"))) & vbCrLf)
        IO.File.WriteAllText("Sightings.txt",
            "A,N,,35.23,31.78,728,,09/04/2024,3,,Y,19:25,Y,N,N,19:50,Y,N,N,N,,," & vbCrLf &
            "B,N,,35.23,31.78,728,,04/10/2024,3,,Y,18:35,Y,N,N,19:00,Y,N,N,N,,," & vbCrLf &
            "C,N,,35.23,31.78,728,,03/10/2024,3,,N,,Y,N,N,,,,,,,," & vbCrLf &
            "D,N,,35.23,31.78,728,,05/08/2024,3,,Y,,Y,N,N,20:10,Y,N,N,N,,," & vbCrLf & strMoreRows)
        MainWindowTests.StartedMainWindow()
        Dim frm As frmCriterion = LunaCal.My.MyProject.Forms.frmCriterion
        frm.Show()
        Dim strReport As String
        Using a As New Answerer
            Click(frm.cmdTest)
            Click(frm.cmdCancel)
            strReport = Assert.Single(a.Messages)
        End Using
        Return Regex.Matches(strReport, "(?m)^(Factor|Optical|Low limit|Range|Offset|Slope|SD) ?(.+?)\r?$").Cast(Of Match)().ToDictionary(Function(m) m.Groups(1).Value, Function(m) CDbl(m.Groups(2).Value))
    End Function

    <Fact>
    Public Sub AnalyzeCriterionFitsTheSightings()
        Dim dblFit As Dictionary(Of String, Double) = FitSightings()
        Assert.Equal(7, dblFit.Count)
        Assert.All(dblFit.Values, Sub(v) Assert.False(Double.IsNaN(v) Or Double.IsInfinity(v)))
        Assert.InRange(dblFit("Factor"), 0.001, 99.999)
        ' Two points fit a line exactly, so only A and B were regressed.
        Assert.Equal(0, dblFit("SD"), 6)
    End Sub

    <Fact>
    Public Sub AnalyzeCriterionByLagTimeLeavesOutSightingsOutsideTheLatitudeBand()
        Dim udtCriterion As Main.CriterionOptions = Main.udtCriterion
        Main.udtCriterion.intType = 0
        Main.udtCriterion.intDarkness = Main.udtDarkness.udtDark
        Try
            ' Sightings at 37.8° S and 40.7° N lie outside the band, so A and B still fit exactly.
            Assert.Equal(0, FitSightings(
                "E,N,,144.96,-37.81,30,,09/05/2024,3,,Y,18:20,Y,N,N,18:50,Y,N,N,N,,," & vbCrLf &
                "F,N,,-74.0,40.71,10,,09/04/2024,3,,Y,19:40,Y,N,N,20:10,Y,N,N,N,,," & vbCrLf)("SD"), 6)
        Finally
            Main.udtCriterion = udtCriterion
            IO.File.Delete("Curloc.txt")
            MainWindowTests.StartedMainWindow().GetLastLocation(Main.udtDate.dblDayNumber)
        End Try
    End Sub

    ' About 25000 months from the year 351: some ten minutes under mono, so it runs only when
    ' LUNACAL_SLOW is set.
    Private Class SlowFactAttribute
        Inherits FactAttribute
        Public Sub New()
            If Environment.GetEnvironmentVariable("LUNACAL_SLOW") Is Nothing Then Skip = "set LUNACAL_SLOW to run"
        End Sub
    End Class

    <SlowFact>
    Public Sub NewMoonTableListsTheMonthsByCentury()
        Click(MainWindowTests.StartedMainWindow().cmdTable)
        Dim strLines() As String = IO.File.ReadAllLines("Output.txt")
        Dim intYears = strLines.Where(Function(l) l.StartsWith(Main.strTexts(1160))).Select(Function(l) CInt(l.Substring(4))).Distinct()
        Assert.Equal(Enumerable.Range(4, 20).Select(Function(c) c * 100), intYears)
        Dim intMonths() As Integer = Enumerable.Range(0, strLines.Length).Where(Function(k) strLines(k).Contains(Main.strTexts(1162))).ToArray()
        Assert.NotEmpty(intMonths)
        For Each k As Integer In intMonths
            Assert.Matches(" CE Julian +" & Main.strTexts(1162) & "\d*\.\d\d% +(29|30) *$", strLines(k))
            Assert.InRange(CDbl(strLines(k + 1).Substring(Main.strTexts(1164).Length)), 0, 24)
            Assert.InRange(CDbl(strLines(k + 2).Substring(Main.strTexts(1166).Length)), 0, 24)
        Next
    End Sub

    <Fact>
    Public Sub RandomTestEvaluatesRandomInputs()
        Dim f As frmMain = MainWindowTests.StartedMainWindow()
        Try
            Using a As New Answerer
                For k As Integer = 1 To 3
                    Dim dblBefore As Double = Main.dblDate
                    Click(f.cmdRand)
                    Assert.NotEqual(dblBefore, Main.dblDate)
                    Assert.InRange(Main.dblDate, CDbl(-Main.FixMax), CDbl(Main.FixMax))
                    Assert.StartsWith("Date: ", f.lblDate.Text)
                Next
                Assert.DoesNotContain(a.Messages, Function(s) s.StartsWith("Error"))
            End Using
        Finally
            ' cmdRand leaves random settings behind; a new main window's Load sets the startup ones.
            For Each frm As Form In Application.OpenForms.OfType(Of frmGraph)().ToList()
                frm.Hide()
            Next
            IO.File.Delete("Curloc.txt")
            Using g As New frmMain
                g.Show()
            End Using
            f.optBody.Checked = True
            MainWindowTests.Choose(f, 1, 10)
        End Try
    End Sub

End Class
