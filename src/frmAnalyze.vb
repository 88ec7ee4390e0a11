' Edits the shared udtAnalyze settings (morning or evening, database choice, criterion and
' apparition), and two buttons write tables to Output.txt. Load fills captions from strTexts and
' restores the controls from udtAnalyze. OK copies the controls back after a confirmation, and
' Cancel closes without copying. Closing the window any other way while it is visible runs the OK
' path, guarded by blnCancelled. The year-table button derives a start from the shared dblDate and
' writes daily rows for a run of new moons, using three criterion evaluations per day. MyRedraw
' rescales every control from a 316 by 181 design layout on each resize or visibility change.
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmAnalyze
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' OK and Cancel both set this before closing. FormClosed reads it to tell a button close from
    ''' a window close, so the OK path does not run a second time.
    ''' </summary>
    Private blnCancelled As Boolean
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' The form closes only after the user confirms; declining leaves it open with nothing
        ' changed. blnCancel is the shared flag, while blnCancelled is the one FormClosed checks.
        strMsgBox = strTexts(618 + intLanguage)
        MyMsgBox.ShowDialog()
        If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
            blnCancelled = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            blnCancel = True
            Me.Close()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Nothing reaches udtAnalyze until the confirmation returns OK. Declining keeps the form
        ' open with the controls as edited.
        strMsgBox = strTexts(616 + intLanguage)
        MyMsgBox.ShowDialog()
        If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
            udtAnalyze.blnEvening = optEvening.Checked
            ' SelectedIndex -1 means no item is selected, so the stored criterion is kept; the
            ' apparition index is copied as is.
            If cboCriterion.SelectedIndex > -1 Then udtAnalyze.intCriterion = cboCriterion.SelectedIndex
            udtAnalyze.intApparition = cboApparition.SelectedIndex
            ' Maps the three radio buttons to 1, 2 or 0, the same mapping Load uses to restore
            ' them, so both places must change together.
            If optINMS.Checked Then
                udtAnalyze.intDataBase = 1
            ElseIf optSAAO.Checked Then
                udtAnalyze.intDataBase = 2
            Else
                udtAnalyze.intDataBase = 0
            End If
            ' Marks the close as handled so FormClosed does not call this method again.
            blnCancelled = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdYearTable_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYearTable.Click
        Dim hebrew As clsHebrew
        Dim greg As clsGregorian
        Dim moon As clsMoon
        Dim blnOK As Boolean, intDate As Integer, intNewMoon As Integer
        Dim FSO, OutFile
        Dim dblSight As Double, dblArcL As Double, dblArcV As Double, dblSun As Double
        Dim intSunAlt As Short, intMoonAlt As Short, dblMaxSunAlt As Double
        Dim dblValue As Double, dblTime As Double
        Dim dblMoonAge As Double, dblSee As Double, strTextDate As String, intI As Short
        Dim strOutput(10) As String, udtCriterion As CriterionOptions, udtInputDate As MyDate
        hebrew = New clsHebrew
        greg = New clsGregorian
        moon = New clsMoon
        On Error GoTo ErrTrap
        FSO = CreateObject("Scripting.FileSystemObject")
        ' Output.txt in the current folder is opened for writing (mode 2), created if absent
        ' (True) and written as Unicode (format -1), replacing earlier contents.
        OutFile = FSO.OpenTextFile("Output.txt", 2, True, -1)
        OutFile.writeLine(strTexts(620 + intLanguage))
        ' If either date conversion fails, the file is closed holding only the header and the
        ' table is abandoned.
        intDate = frmDate.ToLngDate(dblDate, blnOK)
        If Not blnOK Then OutFile.close() : Exit Sub
        hebrew.fixed_hebrew(intDate, udtInputDate, blnOK)
        If Not blnOK Then OutFile.close() : Exit Sub
        ' Chooses the start. Away from the month 6/7 boundary (day 29 of month 6, or days 1 to 3
        ' of month 7), the start is day 28 of month 6 of the same year. Near it, a new moon
        ' searched from four days earlier decides. If it falls before the input day, a month-6
        ' date moves to day 28 of month 6 of the next year. If it falls on or after it, a month-7
        ' date moves to day 28 of month 6 of the previous year. The other two combinations keep
        ' the input date.
        If (udtInputDate.intDateOfMonth = 29 And udtInputDate.intMonth = 6) Or (udtInputDate.intDateOfMonth < 4 And udtInputDate.intMonth = 7) Then
            intNewMoon = moon.NextNewMoon(intDate - 4, True, True)
            If intNewMoon < intDate Then
                If udtInputDate.intMonth = 6 Then
                    udtInputDate.intYear += 1
                    udtInputDate.intDateOfMonth = 28
                End If
            Else
                If udtInputDate.intMonth = 7 Then
                    udtInputDate.intYear -= 1
                    udtInputDate.intMonth = 6
                    udtInputDate.intDateOfMonth = 28
                End If
            End If
        Else
            udtInputDate.intMonth = 6
            udtInputDate.intDateOfMonth = 28
        End If
        intDate = hebrew.hebrew_fixed(udtInputDate, blnOK)
        ' One pass per new moon: the month count of the following year plus one, so a count of 12
        ' gives 13 passes.
        For intI = 1 To hebrew.MonthsInHebrewYear(udtInputDate.intYear + 1S) + 1S
            dblSee = -1
            dblMoonAge = -1
            ' After the first pass, intDate is the day after the previous pass's last row, so each
            ' search starts beyond the days already written.
            intDate = moon.NextNewMoon(intDate, True, True)
            ' dblMoonAge holds the previous day's dblSee, and both start at -1 so the first day
            ' always runs. Rows continue while today's dblSee, as left by the last Criterion call,
            ' is below 0.9 and the previous day's value was negative. Example: values -0.5, 0.3,
            ' 0.7 give three rows. A value of 0.95 stops right after its own row.
            Do While (dblSee < 0.9) And (dblMoonAge < 0)             'calculate the monthly data
                dblMoonAge = dblSee
                ' Language 0 converts the day with greg and language 1 with hebrew before
                ' WriteDate formats it. udtInputDate is reused as scratch because intDate holds
                ' the day.
                Select Case intLanguage
                    Case 0
                        greg.fixed_gregorian(intDate, udtInputDate, blnOK)
                        strOutput(1) = frmDate.WriteDate(udtInputDate, blnOK, True, True, True, False)
                    Case 1
                        hebrew.fixed_hebrew(intDate, udtInputDate, blnOK)
                        strOutput(1) = frmDate.WriteDate(udtInputDate, blnOK, True, False, False, False)
                End Select
                ' Each day is evaluated with criterion types 3, 7 and 2, each set through
                ' SetCriterion before its Criterion call. The calls share output variables, so
                ' each group of columns is formatted before the next call overwrites them.
                udtCriterion.intType = 3
                moon.SetCriterion(udtCriterion, blnOK, True)
                moon.Criterion(intDate, dblArcL, intSunAlt, intMoonAlt, dblArcV, udtCriterion, dblSun, dblSee, dblMaxSunAlt, blnOK, dblValue, dblTime)
                strOutput(2) = strAngle(dblArcL, blnOK, -1)
                strOutput(3) = strAngle(dblArcV, blnOK, -1)
                strOutput(4) = strAngle(dblArcV + dblArcL, blnOK, -1)
                udtCriterion.intType = 7
                moon.SetCriterion(udtCriterion, blnOK, True)
                moon.Criterion(intDate, dblArcL, intSunAlt, intMoonAlt, dblArcV, udtCriterion, dblSun, dblSee, dblMaxSunAlt, blnOK, dblValue, dblTime)
                ' Degrees and minutes, rounded to the nearest minute by adding half a minute
                ' (1/120 degree) before truncating. Example: 10.995 becomes 11.0033, giving 11 and
                ' 00; without the offset it would give 10 and 59.
                strOutput(5) = VB6.Format(Int(dblArcL + 1 / 120), "##0") & strTexts(622 + intLanguage) & VB6.Format(Int(60 * (dblArcL + 1 / 120 - Int(dblArcL + 1 / 120))), "00") & strTexts(624 + intLanguage)
                strOutput(6) = VB6.Format(dblValue, "0.00") & "(" & VB6.Format(dblArcV, "0.00") & ")"
                ' Zero-padded to six digits, so 1234 gives 001234.
                strOutput(7) = VB6.Format(dblTime, "000000")
                udtCriterion.intType = 2
                moon.SetCriterion(udtCriterion, blnOK, True)
                moon.Criterion(intDate, dblArcL, intSunAlt, intMoonAlt, dblArcV, udtCriterion, dblSun, dblSee, dblMaxSunAlt, blnOK, dblValue, dblTime)
                strOutput(8) = strAngle(dblArcL, blnOK, -1)
                Select Case intLanguage
                    Case 0
                        ' dblArcV times 60, with a double-quote mark after the number for language
                        ' 0 and before it for language 1.
                        strOutput(9) = VB6.Format(dblArcV * 60, "##0") & """"
                        strOutput(10) = VB6.Format(dblSee, "#0.0")
                    Case 1
                        strOutput(9) = """" & VB6.Format(dblArcV * 60, "##0")
                        ' For language 1, values from -0.05 upward are formatted directly. Lower
                        ' values are written as their absolute value with a trailing minus, so
                        ' -0.3 gives 0.3-.
                        If dblSee > -0.05 Then
                            strOutput(10) = VB6.Format(dblSee, "##0.0")
                        Else
                            strOutput(10) = VB6.Format(-dblSee, "##0.0") & "-"
                        End If
                End Select
                ' The date advances before the row is written, but the row already holds this
                ' day's values. The advanced date also seeds the next new-moon search.
                intDate = intDate + 1S
                OutFile.writeLine(strOutput(1) & ", " & strOutput(2) & ", " & strOutput(3) & ", " & strOutput(4) & ", " & strOutput(5) & ", " & strOutput(6) & ", " & strOutput(7) & ", " & strOutput(8) & ", " & strOutput(9) & ", " & strOutput(10))
            Loop
        Next intI
        OutFile.close()
        Exit Sub

ErrTrap:
        ' OutFile is still Nothing if the failure came before OpenTextFile returned, and then the
        ' close is skipped.
        If Not OutFile Is Nothing Then OutFile.close()
        ' An error raised as vbObjectError + 1 is shown to the user and ends the table. Any other
        ' error is printed to the debug output and raised again with the same number.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnOK = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    ''' <summary>
    ''' Writes DeltaT for every 50th year from -3000 to 3000 (121 lines) into Output.txt through
    ''' file number 2, replacing its contents.
    ''' </summary>
    Private Sub DeltaT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeltaT.Click
        Dim Deta As clsDeltaT, blnOK As Boolean, FSO, OutFile

        Deta = New clsDeltaT
        FileOpen(2, "Output.txt", OpenMode.Output, OpenAccess.Write)
        For intYear As Short = -3000S To 3000S Step 50S
            ' Multiplying by the Double 365.25R makes the result a Double, so the Short year
            ' cannot overflow. For year 2000 the argument is 730500 - 365.25 - 14.25 = 730120.5.
            PrintLine(2, intYear, Deta.DeltaT(intYear * 365.25R - 365.25R - 14.25R, blnOK, True))
        Next intYear
        FileClose(2)
    End Sub

    Private Sub frmAnalyze_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' A close not made through OK or Cancel runs the OK path with its confirmation. The form
        ' is already closing, so declining there only skips saving.
        If Not blnCancelled And Me.Visible Then cmdOK_Click(Me.cmdOK, New System.EventArgs())
    End Sub

    Private Sub frmAnalyze_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Each caption is strTexts at an even base plus intLanguage, so the two languages read
        ' adjacent entries.
        Me.Text = strTexts(592 + intLanguage)
        Me.fraMornEve.Text = strTexts(594 + intLanguage)
        Me.optEvening.Text = strTexts(596 + intLanguage)
        Me.optMorning.Text = strTexts(598 + intLanguage)
        Me.fraDB.Text = strTexts(600 + intLanguage)
        Me.optINMS.Text = strTexts(602 + intLanguage)
        Me.optSAAO.Text = strTexts(604 + intLanguage)
        Me.optbothDB.Text = strTexts(606 + intLanguage)
        Me.lblCriterion.Text = strTexts(608 + intLanguage)
        Me.lblApparition.Text = strTexts(610 + intLanguage)
        Me.DeltaT.Text = strTexts(612 + intLanguage)
        Me.cmdYearTable.Text = strTexts(614 + intLanguage)
        Me.cmdCancel.Text = strTexts(10 + intLanguage)
        Me.cmdDefault.Text = strTexts(8 + intLanguage)
        Me.cmdOK.Text = strTexts(12 + intLanguage)

        optINMS.Checked = (udtAnalyze.intDataBase = 1)
        optSAAO.Checked = (udtAnalyze.intDataBase = 2)
        optbothDB.Checked = (udtAnalyze.intDataBase = 0)
        optEvening.Checked = udtAnalyze.blnEvening
        optMorning.Checked = Not udtAnalyze.blnEvening
        cboCriterion.Items.Clear()
        cboCriterion.Items.Add(strTexts(934 + intLanguage))
        cboCriterion.Items.Add(strTexts(936 + intLanguage))
        cboCriterion.Items.Add(strTexts(938 + intLanguage))
        ' The stored criterion is shown by setting Text to the item at that index, not by setting
        ' SelectedIndex.
        cboCriterion.Text = VB6.GetItemString((cboCriterion), udtAnalyze.intCriterion)
        cboApparition.Items.Clear()
        cboApparition.Items.Add(strTexts(940 + intLanguage))
        cboApparition.Items.Add(strTexts(942 + intLanguage))
        cboApparition.Items.Add(strTexts(944 + intLanguage))
        cboApparition.Items.Add(strTexts(946 + intLanguage))
        cboApparition.Items.Add(strTexts(948 + intLanguage))
        cboApparition.Items.Add(strTexts(950 + intLanguage))
        cboApparition.Items.Add(strTexts(952 + intLanguage))
        cboApparition.Items.Add(strTexts(954 + intLanguage))
        cboApparition.Items.Add(strTexts(956 + intLanguage))
        cboApparition.Items.Add(strTexts(958 + intLanguage))
        ' The apparition always starts at the first item, not at the stored
        ' udtAnalyze.intApparition.
        cboApparition.SelectedIndex = 0

        ' Both flags are cleared on every load so an earlier Cancel does not carry over into this
        ' showing.
        blnCancel = False
        blnCancelled = False
    End Sub

    Private Sub MyRedraw()
        Dim blnOK As Boolean, frmPrintFont As System.Drawing.Font
        Dim sngFontScale As Double, ptLoc As Drawing.Point, szSize As Drawing.Size

        ' Hidden forms are skipped; VisibleChanged calls this again when the form appears.
        If Not Me.Visible Then Exit Sub

        ' 1.746 is 316/181, the design aspect ratio, and the smaller fit decides the scale.
        ' Example: a 632 by 500 client area gives 632 < 873, so the scale is 632/316 = 2 and the
        ' font is 16 points.
        If ClientSize.Width < ClientSize.Height * 1.746 Then
            sngFontScale = ClientSize.Width / 316
        Else
            sngFontScale = ClientSize.Height / 181
        End If

        ' A minimized window has a zero client area and scale 0; stopping here avoids asking Font
        ' for a zero size.
        If sngFontScale < 0.1 Then Exit Sub             'window was just minimized
        frmPrintFont = New System.Drawing.Font("Arial", CSng(8 * sngFontScale))

        ' setsize takes design-layout position and size plus the scale and returns ptLoc and
        ' szSize. The last argument is the container's client width: the form for top-level
        ' controls and the frame for buttons inside one.
        setsize(8, 8, 105, 66, sngFontScale, CSng(ClientSize.Width), ptLoc, szSize)
        fraMornEve.Location = ptLoc
        fraMornEve.Size = szSize
        fraMornEve.Font = frmPrintFont
        If blnRtl Then
            fraMornEve.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraMornEve.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        ' The frame is resized first because its buttons read fraMornEve.ClientSize.Width.
        ' Reordering would place them against the frame's old width.
        setsize(8, 16, 89, 17, sngFontScale, CSng(fraMornEve.ClientSize.Width), ptLoc, szSize)
        optEvening.Location = ptLoc
        optEvening.Size = szSize
        optEvening.Font = frmPrintFont
        If blnRtl Then
            optEvening.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optEvening.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        setsize(8, 41, 89, 17, sngFontScale, CSng(fraMornEve.ClientSize.Width), ptLoc, szSize)
        optMorning.Location = ptLoc
        optMorning.Size = szSize
        optMorning.Font = frmPrintFont
        If blnRtl Then
            optMorning.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optMorning.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        setsize(8, 82, 105, 91, sngFontScale, ClientSize.Width, ptLoc, szSize)
        fraDB.Location = ptLoc
        fraDB.Size = szSize
        fraDB.Font = frmPrintFont
        If blnRtl Then
            fraDB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            fraDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        ' Same ordering as above: fraDB is already resized before its three buttons use its client
        ' width.
        setsize(8, 16, 89, 17, sngFontScale, CSng(fraDB.ClientSize.Width), ptLoc, szSize)
        optINMS.Location = ptLoc
        optINMS.Size = szSize
        optINMS.Font = frmPrintFont
        If blnRtl Then
            optINMS.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optINMS.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 41, 89, 17, sngFontScale, CSng(fraDB.ClientSize.Width), ptLoc, szSize)
        optSAAO.Location = ptLoc
        optSAAO.Size = szSize
        optSAAO.Font = frmPrintFont
        If blnRtl Then
            optSAAO.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optSAAO.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 66, 89, 17, sngFontScale, CSng(fraDB.ClientSize.Width), ptLoc, szSize)
        optbothDB.Location = ptLoc
        optbothDB.Size = szSize
        optbothDB.Font = frmPrintFont
        If blnRtl Then
            optbothDB.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optbothDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        ' The right-hand labels, combos and buttons sit at design x 121, 186 and 251, measured
        ' against the form width.
        setsize(121, 10, 57, 17, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        lblCriterion.Location = ptLoc
        lblCriterion.Size = szSize
        lblCriterion.Font = frmPrintFont
        If blnRtl Then
            lblCriterion.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblCriterion.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(186, 8, 113, 22, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        cboCriterion.Location = ptLoc
        cboCriterion.Size = szSize
        cboCriterion.Font = frmPrintFont
        If blnRtl Then
            cboCriterion.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cboCriterion.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(121, 40, 57, 17, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        lblApparition.Location = ptLoc
        lblApparition.Size = szSize
        lblApparition.Font = frmPrintFont
        If blnRtl Then
            lblApparition.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblApparition.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(186, 38, 113, 22, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        cboApparition.Location = ptLoc
        cboApparition.Size = szSize
        cboApparition.Font = frmPrintFont
        If blnRtl Then
            cboApparition.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cboApparition.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        setsize(121, 68, 57, 40, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        DeltaT.Location = ptLoc
        DeltaT.Size = szSize
        DeltaT.Font = frmPrintFont
        If blnRtl Then
            DeltaT.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            DeltaT.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(186, 68, 57, 40, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        cmdYearTable.Location = ptLoc
        cmdYearTable.Size = szSize
        cmdYearTable.Font = frmPrintFont
        If blnRtl Then
            cmdYearTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdYearTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(121, 153, 57, 20, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        cmdDefault.Location = ptLoc
        cmdDefault.Size = szSize
        cmdDefault.Font = frmPrintFont
        If blnRtl Then
            cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(186, 153, 57, 20, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        cmdCancel.Location = ptLoc
        cmdCancel.Size = szSize
        cmdCancel.Font = frmPrintFont
        If blnRtl Then
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(251, 153, 57, 20, sngFontScale, Me.ClientSize.Width, ptLoc, szSize)
        cmdOK.Location = ptLoc
        cmdOK.Size = szSize
        cmdOK.Font = frmPrintFont
        If blnRtl Then
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
    End Sub

    Private Sub frmAnalyze_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        MyRedraw()
    End Sub

    Private Sub frmAnalyze_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Needed because MyRedraw does nothing while the form is hidden, so the first layout
        ' happens when it becomes visible.
        MyRedraw()
    End Sub

    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        ' The default state is evening, optINMS and the first criterion and apparition items; the
        ' prompt appears only if some control differs from it. Only the controls change here, and
        ' udtAnalyze follows only when OK is confirmed.
        If optMorning.Checked Or Not optINMS.Checked Or Not (cboCriterion.SelectedIndex = 0) Or Not (cboApparition.SelectedIndex = 0) Then
            strMsgBox = strTexts(20 + intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = DialogResult.OK Then
                optEvening.Checked = True
                optMorning.Checked = False
                optINMS.Checked = True
                optSAAO.Checked = False
                optbothDB.Checked = False
                cboApparition.SelectedIndex = 0
                cboCriterion.SelectedIndex = 0
            End If
        End If
    End Sub
End Class
