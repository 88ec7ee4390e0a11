' Options dialog that loads shared global settings into its controls, lets the user edit them, and
' writes them back only through the OK path. The settings are precision, moon calculation mode,
' plot mode, number of integration steps and the observer testimony values. Load fills the
' controls from the globals and the captions from strTexts, and every edit of the testimony fields
' reruns EvalObs to refresh a hint label. OK validates the two text boxes and, if blnChanged finds
' a difference, stores the new values and marks the saved visibility results stale. Cancel and
' Default ask for confirmation through MyMsgBox, a close without a button press goes through the
' OK logic, and MyRedraw scales every control from a fixed 428 by 231 design whenever the form is
' resized or shown.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmOptions
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True by every button path that closes the form on purpose and reset to False in Load;
    ''' FormClosed reads it to decide whether the close still needs the OK handling.
    ''' </summary>
    Dim blnCancelled As Boolean
	
	
	
	''' <summary>
	''' Closes with DialogResult.Cancel and leaves the globals untouched. When blnChanged reports
	''' edits, the MyMsgBox confirmation must return OK first; any other answer keeps the dialog
	''' open with the edits intact.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		If blnChanged = True Then
			strMsgBox = strTexts(18 + intLanguage)
            MyMsgBox.ShowDialog()
			If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
				' Setting the flag before Close keeps FormClosed from running the OK logic and
				' storing the edits the user chose to discard.
				blnCancelled = True
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
				Me.Close()
			End If
		Else
			blnCancelled = True
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' Refreshes lblwit while the testimony fields are edited, storing nothing. It rejects
	''' non-numeric input first, then a witness count below 1, fractional or above 1e9, then an
	''' out-of-range population, and otherwise shows the largest witness count allowed for that
	''' population.
	''' </summary>
	Private Sub EvalObs()
		Dim lngL As Integer
        If IsNumeric(txtNWitnesses.Text) And IsNumeric(txtPopulation.Text) Then
            ' Int(x) < x catches a fraction: for 2.5, Int gives 2, so the entry is refused.
            If CDbl(txtNWitnesses.Text) < 1 Or CDbl(txtNWitnesses.Text) > Int(CDbl(txtNWitnesses.Text)) Or CDbl(txtNWitnesses.Text) > 1000000000.0 Then
                lblwit.Text = strTexts(448 + intLanguage)
            ElseIf CDbl(txtPopulation.Text) < 21739.130434782608 Or CDbl(txtPopulation.Text) < 43478.260869565216 And chkWomen.CheckState = 0 Or CDbl(txtPopulation.Text) > 100000000000.0 Then
                ' The population bounds are the reciprocals of the factors below: 1/0.000046 =
                ' 21739.13 and 1/0.000023 = 43478.26, so any population that passes yields a
                ' maximum of at least 1 witness. And binds tighter than Or, so the higher bound
                ' applies only while chkWomen is unchecked.
                lblwit.Text = strTexts(450 + intLanguage)
            Else
                ' A checked chkWomen doubles the factor. With population 700000, checked gives
                ' Round(32.2) = 32 and unchecked gives Round(16.1) = 16.
                If chkWomen.CheckState Then
                    lngL = Math.Round(CDbl(txtPopulation.Text) * 0.000046)
                Else
                    lngL = Math.Round(CDbl(txtPopulation.Text) * 0.000023)
                End If
                ' A count above the rounded maximum gets the same message as an invalid count.
                If CDbl(txtNWitnesses.Text) > lngL Then
                    lblwit.Text = strTexts(448 + intLanguage)
                Else
                    lblwit.Text = strTexts(446 + intLanguage) + " " + CStr(lngL)
                End If
            End If
        Else
            lblwit.Text = strTexts(452 + intLanguage)
        End If
    End Sub
	
	''' <summary>
	''' Restores the built-in defaults in the controls only (opt0, OptG1, optP0, optS2, unchecked
	''' chkWomen, 2 witnesses, population 700000); nothing reaches the globals until OK. The
	''' confirmation appears only when at least one control differs from those defaults, so on
	''' default values the button does nothing.
	''' </summary>
	Private Sub cmdDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click
		' CheckState acts as a Boolean here, so any state other than Unchecked counts as a
		' difference. The text comparisons are literal, so "2.0" or " 2" also count as different.
		If opt0.Checked = False Or OptG1.Checked = False Or optP0.Checked = False Or optS2.Checked = False Or chkWomen.CheckState Or txtNWitnesses.Text <> "2" Or txtPopulation.Text <> "700000" Then
			strMsgBox = strTexts(20 + intLanguage)
			MyMsgBox.ShowDialog()
			If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
				opt0.Checked = True
				opt1.Checked = False
				opt2.Checked = False
				optG0.Checked = False
				OptG1.Checked = True
				optP0.Checked = True
				optP1.Checked = False
				optP2.Checked = False
				optS0.Checked = False
				optS1.Checked = False
				optS2.Checked = True
				optS3.Checked = False
                ' Assigning new texts fires TextChanged, which reruns EvalObs, so lblwit follows
                ' the restored values.
                chkWomen.CheckState = System.Windows.Forms.CheckState.Unchecked
                txtNWitnesses.Text = CStr(2)
                txtPopulation.Text = CStr(700000)
            End If
		End If
	End Sub
	
	''' <summary>
	''' True when any control disagrees with the global it is saved to. Each option group tests only
	''' the button matching the current global value, so a global holding a value no button maps to,
	''' such as lngMoonCalcMode other than 0 or 3, adds no term. Val("16x") is 16, so text with
	''' trailing characters can compare equal.
	''' </summary>
	Private Function blnChanged() As Boolean
        ' Val reads a non-numeric box as 0, so Cancel after a refused entry raises no error.
        blnChanged = (udtObserver.blnWomen <> (chkWomen.CheckState = System.Windows.Forms.CheckState.Checked)) Or (udtObserver.lngNWitnesses <> Val(txtNWitnesses.Text)) Or (udtObserver.lngPopulation <> Val(txtPopulation.Text)) Or (lngPrecision = 0 And opt0.Checked = False) Or (lngPrecision = 1 And opt1.Checked = False) Or (lngPrecision = 2 And opt2.Checked = False) Or (lngMoonCalcMode = 0 And optG0.Checked = False) Or (lngMoonCalcMode = 3 And OptG1.Checked = False) Or (lngPlotMode = 0 And optP0.Checked = False) Or (lngPlotMode = 1 And optP1.Checked = False) Or (lngPlotMode = 2 And optP2.Checked = False) Or (intNIntegrals = 16 And optS0.Checked = False) Or (intNIntegrals = 32 And optS1.Checked = False) Or (intNIntegrals = 64 And optS2.Checked = False) Or (intNIntegrals = 128 And optS3.Checked = False)
    End Function
	
	
	''' <summary>
	''' Validates the testimony entries and, on error, shows the last failing check and keeps the
	''' dialog open. Otherwise, when blnChanged finds a difference, it stores every setting in the
	''' globals, sets blnChangedInput and returns OK; when nothing differs it returns Cancel with
	''' blnChangedInput False.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim blnerror As Boolean
		Dim strErrMsg As String = ""
		Dim lngL As Short
		
        If Not IsNumeric(txtNWitnesses.Text) Then
            blnerror = True
            strErrMsg = strTexts(454 + intLanguage)
        End If
		' If both boxes are non-numeric, this message overwrites the witnesses message, so only
		' the population error is shown.
		If Not IsNumeric(txtPopulation.Text) Then
			blnerror = True
			strErrMsg = strTexts(456 + intLanguage)
		End If
		' Range checks run only after both IsNumeric checks pass, since CDbl fails on non-numeric
		' text.
		If Not blnerror Then
			If CDbl(txtNWitnesses.Text) > Int(CDbl(txtNWitnesses.Text)) Or CDbl(txtNWitnesses.Text) < 1 Or CDbl(txtNWitnesses.Text) > 100000000000 Then
                blnerror = True
                strErrMsg = strTexts(458 + intLanguage)
            ElseIf CDbl(txtPopulation.Text) > Int(CDbl(txtPopulation.Text)) Or CDbl(txtPopulation.Text) < 1 Or CDbl(txtPopulation.Text) > 100000000000.0# Then
                blnerror = True
                strErrMsg = strTexts(460 + intLanguage)
            ElseIf CDbl(txtNWitnesses.Text) >= CDbl(txtPopulation.Text) * 0.000046 Or CDbl(txtNWitnesses.Text) >= CDbl(txtPopulation.Text) * 0.000023 And chkWomen.CheckState = 0 Then
                blnerror = True
                strErrMsg = strTexts(462 + intLanguage)
            Else
                ' A population above one million only brings up an informational message; the
                ' entry is still accepted.
                If CDbl(txtPopulation.Text) > 1000000 Then
                    MsgBox(strTexts(464 + intLanguage))
                End If
            End If
		End If
		If blnerror Then
			MsgBox(strErrMsg)
		Else
			If blnChanged() Then
				' blnChangedInput records the outcome in a shared variable, True here and False on
				' the no-change branch.
				blnChangedInput = True
				Me.DialogResult = System.Windows.Forms.DialogResult.OK
				' Marks every stored visibility result, stars included, as out of date, so they are
				' recomputed with the new settings.
				For lngL = 0 To 6 + intNStars
					udtVisibilitySave(lngL).blnUpdated = False
				Next lngL
                ' Under Option Strict Off CheckState converts to Boolean: Unchecked gives False
                ' and Checked gives True.
                udtObserver.blnWomen = chkWomen.CheckState
                udtObserver.lngNWitnesses = CInt(txtNWitnesses.Text)
                udtObserver.lngPopulation = CDbl(txtPopulation.Text)
                ' When neither of the first two buttons is checked, precision falls back to 2, the
                ' same fallback Load uses.
                If opt0.Checked Then
                    lngPrecision = 0
                ElseIf opt1.Checked Then
                    lngPrecision = 1
                Else
                    lngPrecision = 2
                End If
                ' Only 0 and 3 are ever written; if neither button is checked, lngMoonCalcMode
                ' keeps its previous value.
                If optG0.Checked Then
                    lngMoonCalcMode = 0
                ElseIf OptG1.Checked Then
                    lngMoonCalcMode = 3
                End If
                If optP0.Checked Then
                    lngPlotMode = 0
                ElseIf optP1.Checked Then
                    lngPlotMode = 1
                Else
                    lngPlotMode = 2
                End If
                ' The buttons map to 16, 32, 64 and 128 steps, and 128 is the fallback when none
                ' of the first three is checked.
                If optS0.Checked Then
                    intNIntegrals = 16
                ElseIf optS1.Checked Then
                    intNIntegrals = 32
                ElseIf optS2.Checked Then
                    intNIntegrals = 64
                Else
                    intNIntegrals = 128
                End If
            Else
                blnChangedInput = False
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End If
			' Set on both branches so the Close below does not run the OK path again from
			' FormClosed.
			blnCancelled = True
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' A close that did not come through Cancel or a successful OK leaves blnCancelled False and is
	''' treated as OK: the entries are validated and, if valid and changed, stored. With invalid
	''' entries only the error message appears and nothing is stored.
	''' </summary>
	Private Sub frmOptions_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		If blnCancelled = False Then
			cmdOK_Click(cmdOK, New System.EventArgs())
		End If
	End Sub
	
    ''' <summary>
    ''' Captions come from strTexts at a base index plus intLanguage; the controls are then set from
    ''' the globals. The final EvalObs call fills lblwit even when assigning the text boxes raised
    ''' no TextChanged because the text was unchanged.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Dim intI As Short

        Me.Text = strTexts(404 + intLanguage)
        fraPrecision.Text = strTexts(406 + intLanguage)
        opt0.Text = strTexts(408 + intLanguage)
        opt1.Text = strTexts(410 + intLanguage)
        opt2.Text = strTexts(412 + intLanguage)
        fraPlotMode.Text = strTexts(414 + intLanguage)
        optP0.Text = strTexts(416 + intLanguage)
        ' optP2 takes the second caption and optP1 the third, matching MyRedraw, which places
        ' optP2 above optP1.
        optP2.Text = strTexts(418 + intLanguage)
        optP1.Text = strTexts(420 + intLanguage)
        fraGraph.Text = strTexts(422 + intLanguage)
        optG0.Text = strTexts(424 + intLanguage)
        OptG1.Text = strTexts(426 + intLanguage)
        fraSpeed.Text = strTexts(428 + intLanguage)
        optS0.Text = strTexts(430 + intLanguage)
        optS1.Text = strTexts(432 + intLanguage)
        optS2.Text = strTexts(434 + intLanguage)
        optS3.Text = strTexts(436 + intLanguage)
        fraTestimony.Text = strTexts(438 + intLanguage)
        chkWomen.Text = strTexts(440 + intLanguage)
        lblNWitnesses.Text = strTexts(442 + intLanguage)
        lblPopulation.Text = strTexts(444 + intLanguage)
        lblwit.Text = strTexts(446 + intLanguage)
        cmdCancel.Text = strTexts(10 + intLanguage)
        cmdDefault.Text = strTexts(8 + intLanguage)
        cmdOK.Text = strTexts(12 + intLanguage)
        ' Any lngPrecision other than 0 or 1 selects opt2, the same fallback cmdOK uses when
        ' saving.
        Select Case lngPrecision
            Case 0
                opt0.Checked = True
                opt1.Checked = False
                opt2.Checked = False
            Case 1
                opt0.Checked = False
                opt1.Checked = True
                opt2.Checked = False
            Case Else
                opt0.Checked = False
                opt1.Checked = False
                opt2.Checked = True
        End Select
        ' Values other than 0 and 3 leave both buttons as they were.
        Select Case lngMoonCalcMode
            Case 0
                optG0.Checked = True
                OptG1.Checked = False
            Case 3
                optG0.Checked = False
                OptG1.Checked = True
        End Select
        If lngPlotMode = 0 Then
            optP0.Checked = True
            optP1.Checked = False
            optP2.Checked = False
        ElseIf lngPlotMode = 1 Then
            optP0.Checked = False
            optP1.Checked = True
            optP2.Checked = False
        Else
            optP0.Checked = False
            optP1.Checked = False
            optP2.Checked = True
        End If
        ' Any intNIntegrals other than 16, 32 or 128 selects optS2, which cmdOK saves as 64.
        intI = intNIntegrals
        If intI = 16 Then
            optS0.Checked = True
            optS1.Checked = False
            optS2.Checked = False
            optS3.Checked = False
        ElseIf intI = 32 Then
            optS0.Checked = False
            optS1.Checked = True
            optS2.Checked = False
            optS3.Checked = False
        ElseIf intI = 128 Then
            optS0.Checked = False
            optS1.Checked = False
            optS2.Checked = False
            optS3.Checked = True
        Else
            optS0.Checked = False
            optS1.Checked = False
            optS2.Checked = True
            optS3.Checked = False
        End If

        If udtObserver.blnWomen Then
            chkWomen.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkWomen.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        txtNWitnesses.Text = CStr(udtObserver.lngNWitnesses)
        txtPopulation.Text = CStr(udtObserver.lngPopulation)
        ' Reset here so that a later close without a button press is handled as OK by FormClosed.
        blnCancelled = False
        EvalObs()
    End Sub
	
	''' <summary>
	''' This handler and the two TextChanged handlers below just rerun EvalObs, so lblwit tracks
	''' every keystroke and checkbox change.
	''' </summary>
	Private Sub chkWomen_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWomen.CheckStateChanged
		EvalObs()
	End Sub
	
	Private Sub txtNWitnesses_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNWitnesses.TextChanged
		EvalObs()
	End Sub
	
	Private Sub txtPopulation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPopulation.TextChanged
		EvalObs()
	End Sub
	
    ''' <summary>
    ''' Lays out every control by scaling a fixed 428 by 231 design, so the dialog keeps its
    ''' proportions at any size. Each frame is placed before its children because each child's call
    ''' passes the frame's current ClientSize.Width. All controls share one font of 8 points times
    ''' the factor, and RightToLeft follows blnRtl.
    ''' </summary>
    Private Sub MyRedraw()
        Dim dblFactor As Double
        Dim MyFont As System.Drawing.Font
        Dim MyLocation As System.Drawing.Point
        Dim MySize As System.Drawing.Size

        'form resized -> redraw it
        If Me.Visible = False Then Exit Sub

        ' determine relative factor
        If Me.ClientSize.Width < Me.ClientSize.Height * 1.853 Then
            ' 1.853 is about 428/231, and the tighter dimension decides the factor so the whole
            ' design fits. Client 642 by 462: 642 < 856.1, so the factor is 642/428 = 1.5. Client
            ' 856 by 300: 856 >= 555.9, so the factor is 300/231, about 1.30.
            dblFactor = Me.ClientSize.Width / 428
        Else
            dblFactor = Me.ClientSize.Height / 231
        End If

        ' avoid error
        If dblFactor < 0.1 Then Exit Sub

        ' A zero-size client, for example when minimized, gives a factor of 0 and exits above
        ' before this font is built.
        MyFont = New System.Drawing.Font("Arial", 8 * dblFactor)
        ' resize components
        setsize(8, 8, 137, 91, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        ' Each setsize call gets a design rectangle, the factor and the parent's client width, and
        ' the MyLocation and MySize it leaves are copied to the control.
        fraPrecision.Location = MyLocation
        fraPrecision.Size = MySize
        fraPrecision.Font = MyFont
        If blnRtl Then fraPrecision.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else fraPrecision.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 16, 121, 17, dblFactor, Me.fraPrecision.ClientSize.Width, MyLocation, MySize)
        opt0.Location = MyLocation
        opt0.Size = MySize
        opt0.Font = MyFont
        If blnRtl Then opt0.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else opt0.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 41, 121, 17, dblFactor, Me.fraPrecision.ClientSize.Width, MyLocation, MySize)
        opt1.Location = MyLocation
        opt1.Size = MySize
        opt1.Font = MyFont
        If blnRtl Then opt1.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else opt1.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 66, 121, 17, dblFactor, Me.fraPrecision.ClientSize.Width, MyLocation, MySize)
        opt2.Location = MyLocation
        opt2.Size = MySize
        opt2.Font = MyFont
        If blnRtl Then opt2.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else opt2.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(153, 82, 97, 91, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        fraPlotMode.Location = MyLocation
        fraPlotMode.Size = MySize
        fraPlotMode.Font = MyFont
        If blnRtl Then fraPlotMode.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else fraPlotMode.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 16, 81, 17, dblFactor, Me.fraPlotMode.ClientSize.Width, MyLocation, MySize)
        optP0.Location = MyLocation
        optP0.Size = MySize
        optP0.Font = MyFont
        If blnRtl Then optP0.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optP0.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 41, 81, 17, dblFactor, Me.fraPlotMode.ClientSize.Width, MyLocation, MySize)
        optP2.Location = MyLocation
        optP2.Size = MySize
        optP2.Font = MyFont
        If blnRtl Then optP2.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optP2.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 66, 81, 17, dblFactor, Me.fraPlotMode.ClientSize.Width, MyLocation, MySize)
        optP1.Location = MyLocation
        optP1.Size = MySize
        optP1.Font = MyFont
        If blnRtl Then optP1.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optP1.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(153, 8, 97, 66, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        fraGraph.Location = MyLocation
        fraGraph.Size = MySize
        fraGraph.Font = MyFont
        If blnRtl Then fraGraph.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else fraGraph.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 16, 81, 17, dblFactor, Me.fraGraph.ClientSize.Width, MyLocation, MySize)
        optG0.Location = MyLocation
        optG0.Size = MySize
        optG0.Font = MyFont
        If blnRtl Then optG0.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optG0.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 41, 81, 17, dblFactor, Me.fraGraph.ClientSize.Width, MyLocation, MySize)
        OptG1.Location = MyLocation
        OptG1.Size = MySize
        OptG1.Font = MyFont
        If blnRtl Then OptG1.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else OptG1.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 107, 137, 116, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        fraSpeed.Location = MyLocation
        fraSpeed.Size = MySize
        fraSpeed.Font = MyFont
        If blnRtl Then fraSpeed.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else fraSpeed.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 16, 121, 17, dblFactor, Me.fraSpeed.ClientSize.Width, MyLocation, MySize)
        optS0.Location = MyLocation
        optS0.Size = MySize
        optS0.Font = MyFont
        If blnRtl Then optS0.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 41, 121, 17, dblFactor, Me.fraSpeed.ClientSize.Width, MyLocation, MySize)
        optS1.Location = MyLocation
        optS1.Size = MySize
        optS1.Font = MyFont
        If blnRtl Then optS1.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 66, 121, 17, dblFactor, Me.fraSpeed.ClientSize.Width, MyLocation, MySize)
        optS2.Location = MyLocation
        optS2.Size = MySize
        optS2.Font = MyFont
        If blnRtl Then optS2.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 91, 121, 17, dblFactor, Me.fraSpeed.ClientSize.Width, MyLocation, MySize)
        optS3.Location = MyLocation
        optS3.Size = MySize
        optS3.Font = MyFont
        If blnRtl Then optS3.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else optS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        ' fraTestimony spans design x 258 to 420, leaving the same 8-unit margin on the right that
        ' the left frames keep at x 8.
        setsize(258, 8, 162, 122, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        fraTestimony.Location = MyLocation
        fraTestimony.Size = MySize
        fraTestimony.Font = MyFont
        If blnRtl Then fraTestimony.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else fraTestimony.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 26, 97, 17, dblFactor, Me.fraTestimony.ClientSize.Width, MyLocation, MySize)
        chkWomen.Location = MyLocation
        chkWomen.Size = MySize
        chkWomen.Font = MyFont
        If blnRtl Then chkWomen.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else chkWomen.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 42, 97, 17, dblFactor, Me.fraTestimony.ClientSize.Width, MyLocation, MySize)
        lblNWitnesses.Location = MyLocation
        lblNWitnesses.Size = MySize
        lblNWitnesses.Font = MyFont
        If blnRtl Then lblNWitnesses.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblNWitnesses.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(113, 41, 41, 20, dblFactor, Me.fraTestimony.ClientSize.Width, MyLocation, MySize)
        txtNWitnesses.Location = MyLocation
        txtNWitnesses.Size = MySize
        txtNWitnesses.Font = MyFont
        If blnRtl Then txtNWitnesses.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtNWitnesses.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 70, 57, 17, dblFactor, Me.fraTestimony.ClientSize.Width, MyLocation, MySize)
        lblPopulation.Location = MyLocation
        lblPopulation.Size = MySize
        lblPopulation.Font = MyFont
        If blnRtl Then lblPopulation.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblPopulation.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(64, 69, 89, 20, dblFactor, Me.fraTestimony.ClientSize.Width, MyLocation, MySize)
        txtPopulation.Location = MyLocation
        txtPopulation.Size = MySize
        txtPopulation.Font = MyFont
        If blnRtl Then txtPopulation.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtPopulation.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(8, 97, 145, 17, dblFactor, Me.fraTestimony.ClientSize.Width, MyLocation, MySize)
        lblwit.Location = MyLocation
        lblwit.Size = MySize
        lblwit.Font = MyFont
        If blnRtl Then lblwit.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblwit.RightToLeft = System.Windows.Forms.RightToLeft.No
        ' The buttons sit at design y 203 with height 20, ending at 223, 8 units above the 231
        ' design height; cmdOK ends at 363 + 57 = 420, 8 units from the 428 design width.
        setsize(233, 203, 57, 20, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        cmdDefault.Location = MyLocation
        cmdDefault.Size = MySize
        cmdDefault.Font = MyFont
        If blnRtl Then cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(298, 203, 57, 20, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        cmdCancel.Location = MyLocation
        cmdCancel.Size = MySize
        cmdCancel.Font = MyFont
        If blnRtl Then cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        setsize(363, 203, 57, 20, dblFactor, Me.ClientSize.Width, MyLocation, MySize)
        cmdOK.Location = MyLocation
        cmdOK.Size = MySize
        cmdOK.Font = MyFont
        If blnRtl Then cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
    End Sub
	
	''' <summary>
	''' MyRedraw ignores calls while the form is hidden, so a resize before showing changes nothing
	''' until VisibleChanged runs it.
	''' </summary>
	Private Sub frmOptions_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        MyRedraw()
	End Sub
	
	''' <summary>
	''' Runs the layout when the form becomes visible, covering resizes skipped while it was hidden.
	''' </summary>
	Private Sub frmOptions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        MyRedraw()
	End Sub
End Class
