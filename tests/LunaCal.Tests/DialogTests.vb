Imports System.Reflection

' The input dialogs, each opened as the main window opens it, changed and confirmed through its
' own OK handler.
Public Class DialogTests
    Implements IDisposable

    ' The settings these tests change, as the started program has them, put back for the tests
    ' that follow.
    Private ReadOnly udtWeather As Main.Weather
    Private ReadOnly udtObserver As Main.Observer
    ''' <summary>
    ''' Holds the precision, the moon calculation mode and the plot mode in that order; Dispose
    ''' reads them back by index 0, 1 and 2, so both lists must keep the same order.
    ''' </summary>
    Private ReadOnly lngSettings() As Integer

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test and disposes it afterwards, so this
    ''' snapshot is taken before every test and put back after it.
    ''' </summary>
    Public Sub New()
        ' The window is started first, so the values saved below are those the started program
        ' loaded, not whatever the module held before it ran.
        MainWindowTests.StartedMainWindow()
        udtWeather = Main.udtWeather
        udtObserver = Main.udtObserver
        lngSettings = {Main.lngPrecision, Main.lngMoonCalcMode, Main.lngPlotMode}
    End Sub

    ''' <summary>
    ''' Only the weather, the observer and the three settings are put back here; any other global
    ''' that a test changes, such as the date, the time or the location, stays as that test leaves
    ''' it unless the test puts it back itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Main.udtWeather = udtWeather
        Main.udtObserver = udtObserver
        Main.lngPrecision = lngSettings(0)
        Main.lngMoonCalcMode = lngSettings(1)
        Main.lngPlotMode = lngSettings(2)
    End Sub

    ' Runs an action and answers every modal box it opens (MsgBox or MyMsgBox) with the given
    ' result, returning the boxes' texts.
    ' A dialog that is not a message box is handed to drive instead, when one is given.
    Friend Shared Function Answering(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK,
                                     Optional ByVal drive As Action(Of Form) = Nothing) As List(Of String)
        ' The tick handler runs on the UI thread, so it can add to this list without locking;
        ' ticks are only handled while a message loop runs, such as the one a modal box runs while
        ' it waits.
        Dim texts As New List(Of String)
        ' Every 100 ms, the open forms are searched, so a box is answered about a tenth of a
        ' second after it appears.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' The open forms are copied first, because answering a box can close it and change
                ' Application.OpenForms while the loop is still walking it.
                For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    ' Forms shown with Show, as Opened shows them, are not Modal, so they are
                    ' never answered here; only a form opened with ShowDialog or a message box is.
                    If box.Modal AndAlso box.Visible Then
                        ' The field is looked up by name as a private instance field; a form that
                        ' has it is read as a message box whose text that field holds.
                        Dim field As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        ' A drive action gets only forms that have no such field and are not
                        ' MyMsgBox. Every other modal form is answered as a box, including any
                        ' dialog when no drive is given. A driven dialog is handed to drive again
                        ' on each tick while it stays open, so drive must cope with repeated
                        ' calls.
                        If drive IsNot Nothing AndAlso field Is Nothing AndAlso Not TypeOf box Is MyMsgBox Then
                            drive(box)
                        Else
                            ' A box without the field, such as MyMsgBox, is expected to have left
                            ' its text in Main.strMsgBox.
                            texts.Add(If(field Is Nothing, Main.strMsgBox, CStr(field.GetValue(box))))
                            ' Setting DialogResult on a modal form ends its ShowDialog with that
                            ' value.
                            box.DialogResult = answer
                        End If
                    End If
                Next
            End Sub
        timer.Start()
        Try
            ' The action runs synchronously; any modal box it opens runs its own loop, and that
            ' loop lets the ticks above fire.
            action()
        Finally
            ' The timer is stopped even when the action throws, so it does not keep answering
            ' boxes in later tests.
            timer.Stop()
        End Try
        ' An empty list means no box appeared while the action ran; the tests read that as an
        ' accepted entry.
        Return texts
    End Function

    ''' <summary>
    ''' Opens the dialog modelessly, so the test can set its controls and press its buttons
    ''' directly, without a modal loop that would block the test.
    ''' </summary>
    Private Shared Function Opened(Of T As Form)(ByVal getDialog As Func(Of T)) As T
        MainWindowTests.StartedMainWindow()
        ' My.Forms hands back the same default instance each time until it is disposed or set to
        ' Nothing, so the same dialog reappears across tests.
        Dim dialog As T = getDialog()
        dialog.Show()
        ' Lets messages queued while showing, such as the Shown event, be handled before the test
        ' touches the controls.
        Application.DoEvents()
        Return dialog
    End Function

    <Fact>
    Public Sub DateDialogSetsTheDateAndRefusesImpossibleDates()
        Dim f As frmDate = Opened(Function() LunaCal.My.MyProject.Forms.frmDate)
        f.cboType.SelectedIndex = Main.DateType.gregorian
        f.txtYear.Text = "2024"
        ' Month indices start at 0, so index 1 is month 2; the Hebrew case below has index 8
        ' stored as intMonth 9.
        f.cboMonth.SelectedIndex = 1
        f.txtDate.Text = "30"
        ' Single also requires exactly one box; a second message fails the test as much as a
        ' missing one.
        Assert.Contains(Main.strTexts(146), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtYear.Text = "2023"
        f.txtDate.Text = "29"
        Assert.Contains(Main.strTexts(148), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.cboType.SelectedIndex = Main.DateType.Hebrew
        f.txtYear.Text = "5781"
        f.cboMonth.SelectedIndex = 8
        f.txtDate.Text = "30"
        Assert.Contains(Main.strTexts(152), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtDate.Text = "29"
        ' No box means the 29th was accepted, so the global date now holds the Hebrew entry
        ' checked below.
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(Main.DateType.Hebrew, Main.udtDate.enmDateType)
        Assert.Equal(9S, Main.udtDate.intMonth)
        ' The expected day number comes from clsHebrew itself, so the dialog is checked against
        ' the program's own converter, not against a fixed number.
        Assert.Equal(New clsHebrew().hebrew_fixed(Main.udtDate, True), Main.dblDate)
    End Sub

    <Fact>
    Public Sub DateDialogTakesGregorianLeapDaysInAstronomicalYears()
        ' 1 BCE is year 0, a leap year; 4 BCE is year -3, a common year.
        Dim f As frmDate = Opened(Function() LunaCal.My.MyProject.Forms.frmDate)
        f.cboType.SelectedIndex = Main.DateType.gregorian
        f.optBCE.Checked = True
        f.cboMonth.SelectedIndex = 1
        f.txtDate.Text = "29"
        ' Year 4 BCE is astronomical 1 - 4 = -3, and -3 is not divisible by 4, so the 29th of
        ' month 2 is refused.
        f.txtYear.Text = "4"
        Assert.Contains(Main.strTexts(148), Answering(AddressOf f.cmdOK.PerformClick).Single())
        ' Year 1 BCE is astronomical 0, and 0 is divisible by 400, so the leap day is taken.
        f.txtYear.Text = "1"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        ' The year is stored as typed, 1 with its era, not as the astronomical 0 used for the leap
        ' test.
        Assert.Equal({29S, 2S, 1S}, {Main.udtDate.intDateOfMonth, Main.udtDate.intMonth, Main.udtDate.intYear})
    End Sub

    <Fact>
    Public Sub TimeDialogSetsTheTimeAndRefusesAnHourOutOfRange()
        Dim f As frmTime = Opened(Function() LunaCal.My.MyProject.Forms.frmTime)
        f.cboTimeType.SelectedIndex = Main.TimeType.utc
        f.opt24Hr.Checked = True
        ' In 24-hour mode 24 is outside 0 to 23, so OK must refuse it.
        f.txtHours.Text = "24"
        Assert.Contains(Main.strTexts(506), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtHours.Text = "13"
        f.txtMinutes.Text = "5"
        f.txtSeconds.Text = "0"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(Main.TimeType.utc, Main.udtTime.enmTimeType)
        Assert.Equal(13S, Main.udtTime.udtDms.intDegreesHours)
        Assert.Equal(5S, Main.udtTime.udtDms.intMinutes)
        ' Default after the hours box was cleared puts the default hours back.
        f.txtHours.Text = ""
        ' Default is pressed through Answering, so any box it opens is answered and does not
        ' block; its texts are not checked.
        Answering(AddressOf f.cmdDefault.PerformClick)
        Assert.Equal(CStr(Main.DefaultTime.udtDms.intDegreesHours), f.txtHours.Text)
    End Sub

    <Fact>
    Public Sub LocationDialogSetsThePlaceAndRefusesLatitude95()
        Dim f As frmLocation = Opened(Function() LunaCal.My.MyProject.Forms.frmLocation)
        ' Country index 1 is expected to fill the city, whole degrees of latitude and time-zone
        ' hours at once.
        f.cboCountry.SelectedIndex = 1
        Assert.Equal("London", f.cboCity.Text)
        Assert.Equal("51", f.txtLatDeg.Text)
        Assert.Equal("0", f.txtTZH.Text)
        f.txtLatDeg.Text = "95"
        ' A latitude of 95 is outside -90 to 90, so at least one box is expected; its text is not
        ' checked.
        Assert.NotEmpty(Answering(AddressOf f.cmdOK.PerformClick))
        f.txtLatDeg.Text = "51"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal("Greenwich", Main.udtLocation.strNeighborhood(0))
        ' The stored latitude keeps a fraction that the degrees box does not show; it is compared
        ' to two decimals.
        Assert.Equal(51.48, Main.udtLocation.dblLatitude, 2)
        ' New York State has three time-zone epochs, and the stored place takes all three.
        f.cboCountry.SelectedIndex = 2
        ' OK is pressed again on the same dialog, which is still shown after the earlier OK.
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(3S, Main.udtLocation.intNTZ)
        Dim f2 As frmLocation = Opened(Function() LunaCal.My.MyProject.Forms.frmLocation)
        ' Default followed by OK is expected to bring back the place the program starts with,
        ' Temple Mount, as the main window shows at start.
        Answering(AddressOf f2.cmdDefault.PerformClick)
        Answering(AddressOf f2.cmdOK.PerformClick)
        Assert.Equal("Temple Mount", Main.udtLocation.strNeighborhood(0))
        ' Hidden rather than closed, so the default instance stays alive for later tests.
        f2.Hide()
    End Sub

    <Fact>
    Public Sub WeatherDialogEnablesByBasisAndSetsTheWeather()
        Dim f As frmWeather = Opened(Function() LunaCal.My.MyProject.Forms.frmWeather)
        f.cboBasis.SelectedIndex = Main.WeatherBasis.fixedw
        ' Each basis enables its own fields as soon as it is chosen, before OK: the fixed basis
        ' enables the mean temperature and disables txtTD.
        Assert.True(f.txtTM.Enabled)
        Assert.False(f.txtTD.Enabled)
        f.cboBasis.SelectedIndex = Main.WeatherBasis.manual
        Assert.True(f.txtTD.Enabled)
        f.txtTM.Text = "80"
        ' A mean of 80 under the manual basis is refused with a single message.
        Assert.Contains(Main.strTexts(552), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.cboBasis.SelectedIndex = Main.WeatherBasis.fixedw
        f.txtTM.Text = "20"
        f.txtPM.Text = "1000"
        f.txtHM.Text = "40"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(Main.WeatherBasis.fixedw, Main.udtWeather.udtBasis)
        Assert.Equal(20.0, Main.udtWeather.udtClimate.udtTemperature.dblMean)
        ' Left unset here; the test expects GetWeatherNow to fill it.
        Dim udtNow As Main.WeatherNow
        ' Asked for half a day after the set date, the fixed basis still gives back the pressure
        ' that was typed, 1000.
        LunaCal.My.MyProject.Forms.frmWeather.GetWeatherNow(Main.dblDate + 0.5, udtNow, True)
        Assert.Equal(1000.0, udtNow.dblPressure)
    End Sub

    <Fact>
    Public Sub ObserverDialogReturnsOkOnAChangeAndRefusesAWrongLevel()
        Dim f As frmObserver = Opened(Function() LunaCal.My.MyProject.Forms.frmObserver)
        f.optPersonal.Checked = True
        f.txtLevel.Text = "high"
        ' A level that is not a number is refused with exactly one message.
        Assert.Contains(Main.strTexts(402), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtLevel.Text = "1.5"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        ' OK sets the dialog's result, which is how a caller opening it modally learns of the
        ' change.
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.False(Main.udtObserver.blnOverall)
        Assert.Equal(1.5, Main.udtObserver.dblLevel)
        ' The written observer shows the level with two decimals, so 1.5 appears as 1.50.
        Assert.Contains("1.50", f.WriteObserver(True))
    End Sub

    <Fact>
    Public Sub OptionsDialogFollowsTheWitnessesAndSetsThePrecision()
        Dim f As frmOptions = Opened(Function() LunaCal.My.MyProject.Forms.frmOptions)
        f.chkWomen.Checked = False
        f.txtPopulation.Text = "700000"
        f.txtNWitnesses.Text = "2"
        ' The label follows the witness box at once, with no OK pressed; its number depends on the
        ' population, the count and the women box set above.
        Assert.Equal(Main.strTexts(446) & " 16", f.lblwit.Text)
        f.txtNWitnesses.Text = "20"
        Assert.Equal(Main.strTexts(448), f.lblwit.Text)
        f.txtNWitnesses.Text = "many"
        ' A witness count that is not a number is refused only on OK.
        Assert.Contains(Main.strTexts(454), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtNWitnesses.Text = "2"
        f.opt2.Checked = True
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(2, Main.lngPrecision)
        ' The dialog is fetched and shown again through Opened, so the second check runs on the
        ' instance My.Forms returns now.
        f = Opened(Function() LunaCal.My.MyProject.Forms.frmOptions)
        f.opt0.Checked = True
        Answering(AddressOf f.cmdOK.PerformClick)
        Assert.Equal(0, Main.lngPrecision)
    End Sub

    <Fact>
    Public Sub CriterionDialogRulesAndTheMainWindowLabel()
        Dim f As frmCriterion = Opened(Function() LunaCal.My.MyProject.Forms.frmCriterion)
        Dim strError As String = ""
        f.cboType.SelectedIndex = 0
        f.cboMoonBright.SelectedIndex = 0
        f.cboFrom.SelectedIndex = 2
        f.cboWhen.SelectedIndex = 1
        f.txtWhen.Text = "90"
        ' Evaluate is expected to return True while still filling strError with both texts
        ' asserted below.
        Assert.True(f.Evaluate(strError))
        Assert.Contains(Main.strTexts(100), strError)
        Assert.Contains(Main.strTexts(106), strError)
        ' Cancel goes through Answering in case the dialog asks before it closes.
        Answering(AddressOf f.cmdCancel.PerformClick)
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        window.optBody.Checked = True
        MainWindowTests.Choose(window, 1, 10)
        ' The criterion button opens the dialog modally, so it is worked from inside the tick by
        ' drive; Modal, below, is used where the dialog's own OK may open a box.
        Answering(AddressOf window.cmdCriterion.PerformClick, drive:=
            Sub(box)
                Dim dialog As frmCriterion = DirectCast(box, frmCriterion)
                dialog.cboType.SelectedIndex = 5
                dialog.cmdOK.PerformClick()
            End Sub)
        ' The type chosen in the list is stored as the global criterion type with the same number,
        ' 5.
        Assert.Equal(5S, Main.udtCriterion.intType)
        Assert.EndsWith(Main.strTexts(876), window.lblCriterion.Text)
        Answering(AddressOf window.cmdCriterion.PerformClick, drive:=
            Sub(box)
                DirectCast(box, frmCriterion).cboType.SelectedIndex = 2
                DirectCast(box, frmCriterion).cmdOK.PerformClick()
            End Sub)
        ' Choosing another type relabels the main window's criterion line with a different ending.
        Assert.EndsWith(Main.strTexts(870), window.lblCriterion.Text)
    End Sub

    <Fact>
    Public Sub CancelAfterAChangeAsksAndKeepsTheOldTime()
        Dim f As frmTime = Opened(Function() LunaCal.My.MyProject.Forms.frmTime)
        Dim intHour As Short = Main.udtTime.udtDms.intDegreesHours
        ' The next hour wraps, so it always differs from the stored one and stays in range: 23
        ' becomes 0.
        f.txtHours.Text = CStr((intHour + 1) Mod 24)
        ' The language and direction are set on Main directly, so only the question box follows
        ' them; Finally puts them back even when an assertion fails, so later tests are not left
        ' in the second language.
        Main.intLanguage = 1
        Main.blnRtl = True
        Try
            ' Answering the question with Cancel keeps the dialog open with its edits.
            Assert.Equal({Main.strTexts(19)}, Answering(AddressOf f.cmdCancel.PerformClick, DialogResult.Cancel))
            Assert.True(f.Visible)
            ' The default MyMsgBox instance keeps the direction it was shown with after it closes.
            Assert.Equal(RightToLeft.Yes, LunaCal.My.MyProject.Forms.MyMsgBox.RightToLeft)
        Finally
            Main.intLanguage = 0
            Main.blnRtl = False
        End Try
        ' In the first language, answering OK closes the dialog and drops the typed hour.
        Assert.Equal({Main.strTexts(18)}, Answering(AddressOf f.cmdCancel.PerformClick, DialogResult.OK))
        Assert.False(f.Visible)
        Assert.Equal(intHour, Main.udtTime.udtDms.intDegreesHours)
    End Sub

    ' Opens a dialog modally through its button in the main window, as the user does, and lets act
    ' work it once, outside the timer's tick so that its own message boxes are answered too. A
    ' dialog still open after act is cancelled, so that a failing test ends.
    ' The texts of the message boxes that were answered are returned.
    Private Shared Function Modal(ByVal cmd As Button, ByVal act As Action(Of Form)) As List(Of String)
        ' 0 means the dialog has not been seen yet, 1 means act is queued or running, and 2 means
        ' act has finished; the lambdas share this local.
        Dim intState As Integer
        Return Answering(AddressOf cmd.PerformClick, drive:=
            Sub(box)
                If intState = 0 Then
                    intState = 1
                    ' BeginInvoke posts act to the dialog's message queue, so it runs from the
                    ' dialog's modal loop after this tick returns; ticks keep firing during act
                    ' and answer the boxes its clicks open.
                    box.BeginInvoke(New MethodInvoker(Sub()
                                                          act(box)
                                                          intState = 2
                                                      End Sub))
                ElseIf intState = 2 Then
                    ' Setting the result directly closes the dialog without running its Cancel
                    ' button, so no question is asked.
                    box.DialogResult = DialogResult.Cancel
                End If
            End Sub)
    End Function

    ' Marks every saved visibility result up to date or out of date.
    Private Shared Sub MarkSaved(ByVal blnUpdated As Boolean)
        ' Covers slots 0 to 66 of udtVisibilitySave; the check below on slot 6 + intNStars counts
        ' on that slot being among them.
        For i As Integer = 0 To 66
            Main.udtVisibilitySave(i).blnUpdated = blnUpdated
        Next
    End Sub

    ' Works a dialog as Modal does, then checks that the report shown right after it equals the one
    ' computed anew with every saved result out of date.
    Private Shared Sub ShownAsComputedAnew(ByVal window As frmMain, ByVal cmd As Button, ByVal act As Action(Of Form))
        ' The report is read right after the dialog closes, before anything else evaluates the
        ' window.
        Modal(cmd, act)
        Dim strReport As String = window.lblOutput3.Text
        MarkSaved(False)
        ' Passes a literal, so any validity flag written back is dropped; with every slot out of
        ' date, the report is computed afresh.
        window.Evaluate(False)
        ' If the two reports are equal, the dialog left no stale saved result behind.
        Assert.Equal(window.lblOutput3.Text, strReport)
    End Sub

    <Fact>
    Public Sub CancelInTheModalDialogsKeepsTheOldValues()
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        Dim intHour As Short = Main.udtTime.udtDms.intDegreesHours
        Dim enmBasis As Main.WeatherBasis = Main.udtWeather.udtBasis
        Dim lngMode As Integer = Main.lngMoonCalcMode
        Dim enmDateType As Main.DateType = Main.udtDate.enmDateType
        ' Only the calendar changes, so Cancel closes without asking.
        Modal(window.cmdChangeDate, Sub(box)
                                        ' Switches between the Gregorian and Julian calendars, so
                                        ' the choice always differs from the stored one.
                                        DirectCast(box, frmDate).cboType.SelectedIndex = If(enmDateType = Main.DateType.gregorian, Main.DateType.julian, Main.DateType.gregorian)
                                        DirectCast(box, frmDate).cmdCancel.PerformClick()
                                    End Sub)
        Modal(window.cmdChangeTime, Sub(box)
                                        DirectCast(box, frmTime).txtHours.Text = CStr((intHour + 1) Mod 24)
                                        DirectCast(box, frmTime).cmdCancel.PerformClick()
                                    End Sub)
        Modal(window.cmdChangeWeather, Sub(box)
                                           ' Steps the basis index round 0 to 3, so 3 becomes 0
                                           ' and the choice differs from the stored one.
                                           DirectCast(box, frmWeather).cboBasis.SelectedIndex = (enmBasis + 1) Mod 4
                                           DirectCast(box, frmWeather).cmdCancel.PerformClick()
                                       End Sub)
        Modal(window.cmdObserver, Sub(box)
                                      ' When the stored observer is overall, this checks Personal,
                                      ' which is a change; when it is personal, it unchecks
                                      ' Personal.
                                      DirectCast(box, frmObserver).optPersonal.Checked = Main.udtObserver.blnOverall
                                      DirectCast(box, frmObserver).cmdCancel.PerformClick()
                                  End Sub)
        Modal(window.cmdOptions, Sub(box)
                                     ' The two radios are set from the stored mode, 3 or 0; with
                                     ' any other mode, both are unchecked.
                                     DirectCast(box, frmOptions).optG0.Checked = lngMode = 3
                                     DirectCast(box, frmOptions).OptG1.Checked = lngMode = 0
                                     DirectCast(box, frmOptions).cmdCancel.PerformClick()
                                 End Sub)
        Assert.Equal(enmDateType, Main.udtDate.enmDateType)
        Assert.Equal(intHour, Main.udtTime.udtDms.intDegreesHours)
        Assert.Equal(enmBasis, Main.udtWeather.udtBasis)
        ' Compared with the constructor's snapshot, which still holds, because nothing earlier in
        ' this test changes the observer.
        Assert.Equal(udtObserver.blnOverall, Main.udtObserver.blnOverall)
        Assert.Equal(lngMode, Main.lngMoonCalcMode)
    End Sub

    ' Types abc into the box, presses OK and then Cancel, and keeps the result Cancel leaves (Abort
    ' where Cancel raised an error, which would end the program; the old text then lets it close).
    Private Shared Sub CancelAfterAbc(ByVal box As Form, ByVal txt As TextBox, ByVal cmdOK As Button, ByVal cmdCancel As Button,
                                      ByVal results As List(Of DialogResult))
        Dim strOld As String = txt.Text
        ' Text that is not a number makes OK refuse; the timer answers that refusal before Cancel
        ' is pressed.
        txt.Text = "abc"
        cmdOK.PerformClick()
        Try
            cmdCancel.PerformClick()
            results.Add(box.DialogResult)
        Catch ex As InvalidCastException
            results.Add(DialogResult.Abort)
            txt.Text = strOld
        End Try
    End Sub

    <Fact>
    Public Sub CancelAfterARefusedEntryClosesWithTheOldValues()
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        Dim intHour As Short = Main.udtTime.udtDms.intDegreesHours
        Dim dblMean As Double = Main.udtWeather.udtClimate.udtTemperature.dblMean
        Dim lngWitnesses As Integer = Main.udtObserver.lngNWitnesses
        Dim results As New List(Of DialogResult)
        ' Each dialog's texts are gathered, so the checks below only ask that the time and options
        ' refusals appeared somewhere; the weather refusal text is not checked.
        Dim texts As List(Of String) = Modal(window.cmdChangeTime, Sub(box) CancelAfterAbc(box, DirectCast(box, frmTime).txtHours,
            DirectCast(box, frmTime).cmdOK, DirectCast(box, frmTime).cmdCancel, results))
        texts.AddRange(Modal(window.cmdChangeWeather, Sub(box) CancelAfterAbc(box, DirectCast(box, frmWeather).txtTM,
            DirectCast(box, frmWeather).cmdOK, DirectCast(box, frmWeather).cmdCancel, results)))
        texts.AddRange(Modal(window.cmdOptions, Sub(box) CancelAfterAbc(box, DirectCast(box, frmOptions).txtNWitnesses,
            DirectCast(box, frmOptions).cmdOK, DirectCast(box, frmOptions).cmdCancel, results)))
        ' Each of the three dialogs is expected to close through Cancel, not through the Abort
        ' path.
        Assert.Equal({DialogResult.Cancel, DialogResult.Cancel, DialogResult.Cancel}, results.ToArray())
        Assert.Contains(texts, Function(t) t.Contains(Main.strTexts(504)))
        Assert.Contains(texts, Function(t) t.Contains(Main.strTexts(454)))
        Assert.Equal(intHour, Main.udtTime.udtDms.intDegreesHours)
        Assert.Equal(dblMean, Main.udtWeather.udtClimate.udtTemperature.dblMean)
        Assert.Equal(lngWitnesses, Main.udtObserver.lngNWitnesses)
    End Sub

    <Fact>
    Public Sub EveryDialogMarksTheStarsResultsOutOfDate()
        ' Sirius's visibility right after the location OK is the new place's own, as computed anew.
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        window.optBody.Checked = True
        MainWindowTests.SetMoment(window, 2026, 12, 15, 12, Main.TimeType.localt)
        ' Every saved result is marked out of date first, so the Sirius report shown before the
        ' dialog is computed, not read back.
        MarkSaved(False)
        MainWindowTests.Choose(window, window.cboOption.Items.IndexOf("Sirius"), 7)
        ' A fresh dialog is created, because earlier tests showed the default one without a modal
        ' loop.
        LunaCal.My.MyProject.Forms.frmLocation = Nothing
        Try
            ShownAsComputedAnew(window, window.cmdChangeLocation, Sub(box)
                                                                      DirectCast(box, frmLocation).cboCountry.SelectedIndex = 1
                                                                      DirectCast(box, frmLocation).cmdOK.PerformClick()
                                                                  End Sub)
        Finally
            ' Deleting Curloc.txt and calling GetLastLocation puts back the starting place, the
            ' same two steps ExitSavesTheLocationForTheNextStart uses.
            IO.File.Delete("Curloc.txt")
            window.GetLastLocation(Main.udtDate.dblDayNumber)
        End Try
        ' The other dialogs and the date mark every slot in use, the last star's included.
        MainWindowTests.Choose(window, 0, 3)
        ' A fresh date dialog, for the same reason as the location dialog above.
        LunaCal.My.MyProject.Forms.frmDate = Nothing
        Dim changes As New Dictionary(Of Button, Action(Of Form)) From {
            {window.cmdChangeTime, Sub(box)
                                       ' Each action makes a real change and presses OK, so every
                                       ' dialog accepts something.
                                       DirectCast(box, frmTime).txtHours.Text = "13"
                                       DirectCast(box, frmTime).cmdOK.PerformClick()
                                   End Sub},
            {window.cmdChangeWeather, Sub(box)
                                          DirectCast(box, frmWeather).cboBasis.SelectedIndex = Main.WeatherBasis.fixedw
                                          DirectCast(box, frmWeather).txtTM.Text = "21"
                                          DirectCast(box, frmWeather).cmdOK.PerformClick()
                                      End Sub},
            {window.cmdOptions, Sub(box)
                                    DirectCast(box, frmOptions).optG0.Checked = Main.lngMoonCalcMode = 3
                                    DirectCast(box, frmOptions).OptG1.Checked = Main.lngMoonCalcMode = 0
                                    DirectCast(box, frmOptions).cmdOK.PerformClick()
                                End Sub},
            {window.cmdObserver, Sub(box)
                                     DirectCast(box, frmObserver).optPersonal.Checked = Main.udtObserver.blnOverall
                                     DirectCast(box, frmObserver).cmdOK.PerformClick()
                                 End Sub},
            {window.cmdChangeDate, Sub(box)
                                       ' Day 16 changes the date from the day before, the 15th,
                                       ' that the moment set above holds.
                                       DirectCast(box, frmDate).txtDate.Text = "16"
                                       DirectCast(box, frmDate).cmdOK.PerformClick()
                                   End Sub}}
        For Each change In changes
            ' Every slot is marked up to date before each dialog, so a false afterwards can only
            ' come from that dialog's OK.
            MarkSaved(True)
            Modal(change.Key, change.Value)
            ' The button's name is the assertion's message, so a failure names the dialog that
            ' left the slot marked up to date.
            Assert.False(Main.udtVisibilitySave(6 + Main.intNStars).blnUpdated, change.Key.Name)
        Next
    End Sub

    <Fact>
    Public Sub CriterionOkRecomputesTheMoonsVisibility()
        ' The crescent's first evening; the report right after OK is the new criterion's own.
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        Dim lngMode As Integer = Main.lngMoonCalcMode
        Dim intType As Short = Main.udtCriterion.intType
        ' Mode 3 is forced for this test and put back in Finally.
        Main.lngMoonCalcMode = 3
        window.optBody.Checked = True
        MainWindowTests.SetMoment(window, 2026, 12, 10, 12, Main.TimeType.localt)
        MainWindowTests.Choose(window, 1, 7)
        Try
            ShownAsComputedAnew(window, window.cmdCriterion, Sub(box)
                                                                 ' Steps the criterion type round 0 to 7, so 7
                                                                 ' becomes 0 and the type always changes.
                                                                 DirectCast(box, frmCriterion).cboType.SelectedIndex = (intType + 1) Mod 8
                                                                 DirectCast(box, frmCriterion).cmdOK.PerformClick()
                                                             End Sub)
        Finally
            Main.lngMoonCalcMode = lngMode
            Main.udtCriterion.intType = intType
            ' Every slot is marked out of date, so later reports are not read from results saved
            ' under this test's criterion.
            MarkSaved(False)
        End Try
    End Sub

    <Fact>
    Public Sub LocationInDecimalDegreesMovesTheMainWindow()
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        ' A new dialog, as at the first Change of a started program: the tests above show this one
        ' without its modal loop.
        LunaCal.My.MyProject.Forms.frmLocation = Nothing
        Try
            Modal(window.cmdChangeLocation, Sub(box)
                                                Dim f As frmLocation = DirectCast(box, frmLocation)
                                                f.optDeg.Checked = True
                                                ' Decimal degrees go straight into the stored
                                                ' latitude; the exact Assert.Equal below requires
                                                ' 30.0444 to come back unrounded.
                                                f.txtLat.Text = "30.0444"
                                                f.txtLong.Text = "31.2357"
                                                f.cmdOK.PerformClick()
                                            End Sub)
            Assert.Equal(30.0444, Main.udtLocation.dblLatitude)
            Assert.Contains("30.0444", window.lblLocation.Text)
            ' Only the hemisphere changed: the place moves south, north and south again.
            For Each blnSouth As Boolean In {True, False, True}
                Modal(window.cmdChangeLocation, Sub(box)
                                                    DirectCast(box, frmLocation).optSouth.Checked = blnSouth
                                                    DirectCast(box, frmLocation).optNorth.Checked = Not blnSouth
                                                    DirectCast(box, frmLocation).cmdOK.PerformClick()
                                                End Sub)
                ' Only the sign follows the hemisphere: south gives -30.0444 and north gives
                ' 30.0444.
                Assert.Equal(If(blnSouth, -30.0444, 30.0444), Main.udtLocation.dblLatitude)
            Next
        Finally
            ' Puts the starting place back, as in EveryDialogMarksTheStarsResultsOutOfDate.
            IO.File.Delete("Curloc.txt")
            window.GetLastLocation(Main.udtDate.dblDayNumber)
        End Try
    End Sub

    <Fact>
    Public Sub EmptyLatitudeGetsTheDialogsOwnMessage()
        Dim f As frmLocation = Opened(Function() LunaCal.My.MyProject.Forms.frmLocation)
        ' An empty degrees box is refused on OK with exactly one message.
        f.txtLatDeg.Text = ""
        Assert.Contains(Main.strTexts(316), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.Hide()
    End Sub

    <Fact>
    Public Sub ObserverLevelChangesTheProbabilityAtOnce()
        Dim window As frmMain = MainWindowTests.StartedMainWindow()
        window.optBody.Checked = True
        MainWindowTests.SetMoment(window, 2024, 7, 15, 12, Main.TimeType.localt)
        ' Every slot is marked out of date before choosing Mercury, so the first report is
        ' computed, not read back.
        MarkSaved(False)
        MainWindowTests.Choose(window, window.cboOption.Items.IndexOf("Mercury"), 7)
        Dim strOverall As String = window.lblOutput3.Text
        Modal(window.cmdObserver, Sub(box)
                                      DirectCast(box, frmObserver).optPersonal.Checked = True
                                      DirectCast(box, frmObserver).txtLevel.Text = "1"
                                      DirectCast(box, frmObserver).cmdOK.PerformClick()
                                  End Sub)
        ' The report changes right after OK, with no separate Evaluate called by the test.
        Assert.NotEqual(strOverall, window.lblOutput3.Text)
        Modal(window.cmdObserver, Sub(box)
                                      DirectCast(box, frmObserver).optOverall.Checked = True
                                      DirectCast(box, frmObserver).cmdOK.PerformClick()
                                  End Sub)
        ' Going back to overall gives exactly the first report again.
        Assert.Equal(strOverall, window.lblOutput3.Text)
    End Sub

End Class
