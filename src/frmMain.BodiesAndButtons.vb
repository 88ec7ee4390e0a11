' Drives the main form's body and time-conversion views. The first combo's change handler refills
' the second combo through TimeCombo or BodyCombo, depending on optConvert. A change in the second
' combo then either re-runs Evaluate or routes to Sun, Moon or Planet, which write the chosen
' result text into lblOutput3. FixedToTime and TimeToFixed convert between a fixed day number and
' a Main.Mytime of a given time type by dispatching to one conversion class per type. TimeToFixed
' adds the integer day of the shared Main.dblDate, so FixedToTime swaps that date in and out
' around its call. The dialog buttons disable lblOutput3 while a modal dialog is open and
' re-evaluate when it returns OK.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Shows one Moon result chosen by cboOption2's index, which BodyCombo fills with 16 entries (0
	''' to 15) when the Moon is selected.
	''' </summary>
	Public Sub Moon()
		Dim clsMoon As New clsMoon
		Dim clsHBody As New clsHBody
		
		' The graph window is closed for every choice except indices 11, 12 and 13, so a graph
		' stays open only for those three outputs.
		If cboOption2.SelectedIndex < 11 Or cboOption2.SelectedIndex > 13 Then frmGraph.Close()
		
		Select Case cboOption2.SelectedIndex
		Case 0
			lblOutput3.Text = clsHBody.HorizonCoordinates("Moon", False)
		Case 1
			lblOutput3.Text = clsHBody.MagText("Moon", False)
		Case 2
			lblOutput3.Text = clsHBody.DistSize("Moon", False)
		Case 3
			lblOutput3.Text = clsHBody.Rise("Moon", False)
		Case 4
			lblOutput3.Text = clsHBody.HBSet("Moon", False)
		Case 5
			lblOutput3.Text = clsHBody.EclipticCoordinates("Moon", False)
		Case 6
			lblOutput3.Text = clsHBody.EquatorialCoordinates("Moon", False)
		Case 7
			' Visibility choices 7, 8 and 9 set the graph type before calling FirstVisible: the
			' user's plot mode, 3 and 4 respectively. The trailing number passed (none, 1, 2)
			' differs in the same way.
			Main.lngGraphType = Main.lngPlotMode
			' Main.lngMoonCalcMode picks which combination of FirstVisible's three boolean flags
			' and optional final flag is used. Mode 3 adds the final True argument.
			Select Case Main.lngMoonCalcMode
			Case 0
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, False, True, False)
			Case 1
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, False, False, False)
			Case 2
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, True, False, False)
			Case 3
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, False, False, False, 0, True)
			End Select
		Case 8
			Main.lngGraphType = 3
			Select Case Main.lngMoonCalcMode
			Case 0
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, False, True, False, 1)
			Case 1
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, False, False, False, 1)
			Case 2
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, True, False, False, 1)
			Case 3
				lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, True, False, False, 1, True)
			End Select
		Case 9
			Main.lngGraphType = 4
			lblOutput3.Text = clsMoon.FirstVisible("Moon", Main.dblDate + Main.dblTime, False, True, False, 2)
		Case 10
			lblOutput3.Text = clsMoon.CriterionText
		Case 11
			lblOutput3.Text = clsMoon.NextNewMoonText(True)
		Case 12
			lblOutput3.Text = clsMoon.NextNewMoonText(False)
		Case 13
			lblOutput3.Text = clsMoon.ConjunctionText
		Case 14
			lblOutput3.Text = clsMoon.FullText
		Case 15
			lblOutput3.Text = clsMoon.BackToBackText
		End Select
		
	End Sub
	
	''' <summary>
	''' Handles planets, which get the ten shared entries (0 to 9) from BodyCombo. The body name is
	''' TranslateHBody of the first combo's text.
	''' </summary>
	Public Sub Planet()
		Dim clsPlanet As New clsPlanet
		Dim clsHBody As New clsHBody
		Dim clsMoon As New clsMoon
		
		Select Case cboOption2.SelectedIndex
		Case 0
			lblOutput3.Text = clsHBody.HorizonCoordinates(TranslateHBody(cboOption.Text), False)
		Case 1
			lblOutput3.Text = clsHBody.MagText(TranslateHBody(cboOption.Text), False)
		Case 2
			lblOutput3.Text = clsHBody.DistSize(TranslateHBody(cboOption.Text), False)
		Case 3
			lblOutput3.Text = clsHBody.Rise(TranslateHBody(cboOption.Text), False)
		Case 4
			lblOutput3.Text = clsHBody.HBSet(TranslateHBody(cboOption.Text), False)
		Case 5
			lblOutput3.Text = clsHBody.EclipticCoordinates(TranslateHBody(cboOption.Text), False)
		Case 6
			lblOutput3.Text = clsHBody.EquatorialCoordinates(TranslateHBody(cboOption.Text), False)
		Case 7
			Main.lngGraphType = Main.lngPlotMode
			' Unlike Moon, the flag pattern here is fixed and the same as Moon mode 0, whatever
			' Main.lngMoonCalcMode holds.
			lblOutput3.Text = clsMoon.FirstVisible(TranslateHBody(cboOption.Text), Main.dblDate + Main.dblTime, False, True, False)
		Case 8
			Main.lngGraphType = 3
			lblOutput3.Text = clsMoon.FirstVisible(TranslateHBody(cboOption.Text), Main.dblDate + Main.dblTime, False, True, False, 1)
		Case 9
			Main.lngGraphType = 4
			lblOutput3.Text = clsMoon.FirstVisible(TranslateHBody(cboOption.Text), Main.dblDate + Main.dblTime, False, True, False, 2)
		End Select

	End Sub
	
	'Pre:  "udtTimeOut," if type gmst or lst, must be valid GMST or LST timename;
	'Post: valid time routines called to update udtTimeOut to correspond to dblFix;
	'		"blnValid" initilized to true, set false if a time calculation has invalid choice
	Friend Sub FixedToTime(ByRef dblFix As Double, ByRef udtTimeOut As Main.Mytime, ByRef dblStart As Double, ByRef enmType As Main.TimeType, ByRef enmDateType As Main.DateType, ByRef blnValid As Boolean)
		' Errors raised below with vbObjectError + 1 are reported in a message box and end with
		' blnValid False. Any other error is printed and raised again with its number.
		On Error GoTo FixedToTimeError
		Dim dblFixOut As Double
		Dim clsUTC As New clsUTC
		Dim clsLocalTime As New clsLocalTime
		Dim clsMeanSolar As New clsMeanSolar
		Dim clsGMST As New clsGMST
		Dim clsLST As New clsLST
		Dim clsTrueSolar As New clsTrueSolar
		Dim clsSeasonal As New clsSeasonal
		Dim clsHBody As New clsHBody
		Dim udtTimeStart As Main.Mytime
		Dim udtMoonManStart As Main.HBody
		Dim udtMoonManEnd As Main.HBody
		Dim dblJDECache As Double
		
		' blnValid starts True, and each conversion call may clear it.
		blnValid = True
		' A fixed date whose absolute value exceeds this bound is rejected through the custom
		' error before any conversion runs.
		If System.Math.Abs(dblFix) > 1.0592252E+07 Then Err.Raise(Number:=vbObjectError + 1, Source:="frmMain.FixedToTime", Description:="Magnitude of dblFix too large: " & CStr(dblFix))
		
		' Both dblFix and dblStart are converted to the same time type. udtTimeStart is needed
		' later for the round trip through TimeToFixed.
		Select Case enmType
			Case Main.TimeType.utc
				clsUTC.ToUTC(dblFix, udtTimeOut, blnValid)
				clsUTC.ToUTC(dblStart, udtTimeStart, blnValid)
			Case Main.TimeType.localt
				clsLocalTime.ToLocal(dblFix, udtTimeOut, blnValid)
				clsLocalTime.ToLocal(dblStart, udtTimeStart, blnValid)
			Case Main.TimeType.meansolar
				clsMeanSolar.ToMeanSolar(dblFix, udtTimeOut, blnValid)
				clsMeanSolar.ToMeanSolar(dblStart, udtTimeStart, blnValid)
			Case Main.TimeType.gmst
				clsGMST.ToGMST(dblFix, udtTimeOut, blnValid)
				clsGMST.ToGMST(dblStart, udtTimeStart, blnValid)
			Case Main.TimeType.lst
				clsLST.ToLST(dblFix, udtTimeOut, blnValid)
				clsLST.ToLST(dblStart, udtTimeStart, blnValid)
			Case Main.TimeType.truesolar
				clsTrueSolar.ToTrueSolar(dblFix, udtTimeOut, blnValid)
				clsTrueSolar.ToTrueSolar(dblStart, udtTimeStart, blnValid)
			Case Main.TimeType.seasonal
				clsSeasonal.ToSeasonal(dblFix, udtTimeOut, blnValid)
				clsSeasonal.ToSeasonal(dblStart, udtTimeStart, blnValid)
			Case Else
				Err.Raise(Number:=vbObjectError + 1, Source:="frmMain.FixedToTime", Description:="Invalid time type: " & CStr(Main.udtTime.enmTimeType))
		End Select
		
		If Not blnValid Then Exit Sub
		
		'Set second time indicator
		Select Case enmType
			' For these clock-like types, the output is flagged as a second occurrence once at
			' least one whole day separates it from the start. For example, start 100.0 and fix
			' 101.2 give a difference of 1.2, so the flag is True.
			Case Main.TimeType.localt, Main.TimeType.meansolar, Main.TimeType.utc
				udtTimeOut.blnSecondTime = dblFix - dblStart >= 1
				
			' Sidereal types use a threshold slightly below one day instead of exactly 1.
			Case Main.TimeType.gmst, Main.TimeType.lst
				udtTimeOut.blnSecondTime = dblFix - dblStart >= 0.9972695663298751
				
			Case Main.TimeType.truesolar
				' True solar time is decided by the day gap when it is clearly under 0.999 or over
				' 1.001, or when the date type comes before Hebrew. Only in the narrow band
				' between, for Hebrew or later date types, is the Sun's position consulted.
				If enmDateType < Main.DateType.Hebrew Or dblFix - dblStart < 0.999 Then
					udtTimeOut.blnSecondTime = False
				ElseIf dblFix - dblStart > 1.001 Then 
					udtTimeOut.blnSecondTime = True
				Else
					' The Sun's topocentric hour angle is found at the start and at the fix. The
					' change, passed through Main.FracCirc, must be under 180 for the
					' second-occurrence flag.
					clsHBody.TrueHBody("Sun", dblStart, udtMoonManStart, blnValid)
					If Not blnValid Then Exit Sub
					clsHBody.TrueHBody("Sun", dblFix, udtMoonManEnd, blnValid)
					If Not blnValid Then Exit Sub
					udtTimeOut.blnSecondTime = Main.FracCirc(udtMoonManEnd.HourAngTopo - udtMoonManStart.HourAngTopo) < 180
				End If
				
			Case Else
				udtTimeOut.blnSecondTime = False
		End Select
		
		' The start time's flag is True only when its time type follows localt or the date type
		' follows gregorian, and also its time type precedes seasonal or the date type precedes
		' Hebrew.
		udtTimeStart.blnSecondTime = (udtTimeStart.enmTimeType > Main.TimeType.localt Or enmDateType > Main.DateType.gregorian) And (udtTimeStart.enmTimeType < Main.TimeType.seasonal Or enmDateType < Main.DateType.Hebrew)
		
		'The date is initially set so that a date change will not take place.
		dblJDECache = Main.dblDate
		' TimeToFixed adds Int(Main.dblDate), so the shared date is set to dblFix for this call to
		' anchor the start time to dblFix's day. The original date is restored right after.
		Main.dblDate = dblFix
		dblFixOut = TimeToFixed(udtTimeStart, blnValid, enmDateType, True)
		Main.dblDate = dblJDECache
		
		' A failed round trip is not passed back to the caller: blnValid is set True again and the
		' start flag is cleared before leaving.
		If Not blnValid Then
			blnValid = True
			udtTimeStart.blnSecondTime = False
			Exit Sub
		End If
		
		Exit Sub
FixedToTimeError: 
		If Err.Number = vbObjectError + 1 Then
			'My error
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
			Exit Sub
		End If
		
		Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
		Err.Raise(Err.Number)
	End Sub
	
	'Pre:  "udtTimeIn," organized; "blnValid," "blnAllow2ndTime" valid, may include truesolar;
	'Post: Returns fixed date corresponding to udtTimeIn; blnValid true and time valid;
	Friend Function TimeToFixed(ByRef udtTimeIn As Main.Mytime, ByRef blnValid As Boolean, ByRef enmType As Main.DateType, Optional ByRef blnAllow2ndTime As Boolean = False) As Double
		Dim clsUTC As New clsUTC
		Dim clsLocalTime As New clsLocalTime
		Dim clsMeanSolar As New clsMeanSolar
		Dim clsGMST As New clsGMST
		Dim clsLST As New clsLST
		Dim clsTrueSolar As New clsTrueSolar
		Dim clsSeasonal As New clsSeasonal

		' Dispatches on the time's own type rather than on enmType, which is the date type handed
		' to each converter. Only the UTC converter receives blnAllow2ndTime.
		Select Case udtTimeIn.enmTimeType
			Case Main.TimeType.utc
				TimeToFixed = clsUTC.FromUTC(udtTimeIn, blnValid, enmType, blnAllow2ndTime)
			Case Main.TimeType.localt
				TimeToFixed = clsLocalTime.FromLocal(udtTimeIn, blnValid, enmType)
			Case Main.TimeType.meansolar
				TimeToFixed = clsMeanSolar.FromMeanSolar(udtTimeIn, blnValid, enmType)
			Case Main.TimeType.truesolar
				TimeToFixed = clsTrueSolar.FromTrueSolar(udtTimeIn, blnValid, enmType)
			Case Main.TimeType.gmst
				TimeToFixed = clsGMST.FromGMST(udtTimeIn, blnValid, enmType)
			Case Main.TimeType.lst
				TimeToFixed = clsLST.FromLST(udtTimeIn, blnValid, enmType)
			Case Main.TimeType.seasonal
				TimeToFixed = clsSeasonal.FromSeasonal(udtTimeIn, blnValid, enmType)
			Case Else
				' For an unknown time type, a message is shown and the function's value stays 0
				' before the day is added below.
				MsgBox(Main.strTexts(74 + Main.intLanguage))
		End Select

		' The converters' results are offset by the integer day of the shared date. For example,
		' 0.25 with Main.dblDate 730120.7 gives 730120.25. Int rounds down, so a date of -3.2 adds
		' -4.
		TimeToFixed = TimeToFixed + Int(Main.dblDate)
	End Function
	
	''' <summary>
	''' Fills the second combo with seven time types. Callers clear blnAllowChange first, so setting
	''' SelectedIndex here does not trigger Evaluate.
	''' </summary>
	Private Sub TimeCombo()
		lblOption2.Text = Main.strTexts(60 + Main.intLanguage)
		cboOption2.Items.Clear()
		cboOption2.Items.Add((Main.strTexts(838 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(840 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(842 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(844 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(846 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(848 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(850 + Main.intLanguage)))
		' Restores the last chosen time type. That index must lie in 0 to 6 for the seven entries
		' just added.
		cboOption2.SelectedIndex = Main.enmLastTimeType
		cboOption2.Text = VB6.GetItemString(Me.cboOption2, Main.enmLastTimeType)
		' The time-type selector is shown only for date types from gregorian onward.
		If cboOption.SelectedIndex < Main.DateType.gregorian Then
			lblOption2.Visible = False
			cboOption2.Visible = False
		Else
			lblOption2.Visible = True
			cboOption2.Visible = True
		End If
		Main.enmLastDateType = cboOption.SelectedIndex
	End Sub
	
	''' <summary>
	''' Ten parameter entries are shared by all bodies. Index 0 adds one more (11 in all), and index
	''' 1 adds six more (16 in all, matching Moon's cases 0 to 15).
	''' </summary>
	Private Sub BodyCombo()
		lblOption2.Visible = True
		cboOption2.Visible = True
		lblOption2.Text = Main.strTexts(56 + Main.intLanguage)
		cboOption2.Items.Clear()
		cboOption2.Items.Add((Main.strTexts(788 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(790 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(792 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(794 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(796 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(798 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(800 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(802 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(804 + Main.intLanguage)))
		cboOption2.Items.Add((Main.strTexts(806 + Main.intLanguage)))
		If cboOption.SelectedIndex = 0 Then
			cboOption2.Items.Add((Main.strTexts(808 + Main.intLanguage)))
		ElseIf cboOption.SelectedIndex = 1 Then
			cboOption2.Items.Add((Main.strTexts(810 + Main.intLanguage)))
			cboOption2.Items.Add((Main.strTexts(812 + Main.intLanguage)))
			cboOption2.Items.Add((Main.strTexts(814 + Main.intLanguage)))
			cboOption2.Items.Add((Main.strTexts(816 + Main.intLanguage)))
			cboOption2.Items.Add((Main.strTexts(818 + Main.intLanguage)))
			cboOption2.Items.Add((Main.strTexts(820 + Main.intLanguage)))
		End If
		' A remembered parameter above 9 is reset to 6 unless the Moon is selected. For example,
		' 12 from the Moon becomes 6 for a planet, and so does 10 for index 0.
		If cboOption.SelectedIndex <> 1 And Main.intLastPar > 9 Then Main.intLastPar = 6
		cboOption2.SelectedIndex = Main.intLastPar
		cboOption2.Text = VB6.GetItemString(Me.cboOption2, Main.intLastPar)
		Main.intLastPlanet = cboOption.SelectedIndex
	End Sub
	
	Private Sub cboOption_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOption.SelectedIndexChanged
		Dim blnPreviousAllow As Boolean
		
		' blnAllowChange is saved and cleared so that refilling cboOption2 does not evaluate
		' half-built state. It is then restored, and Evaluate runs once at the end if it was set.
		blnPreviousAllow = blnAllowChange
		frmGraph.Close()
		blnAllowChange = False
		If optConvert.Checked Then
			TimeCombo()
		Else
			BodyCombo()
			blnAllowChange = blnPreviousAllow
		End If
		blnAllowChange = blnPreviousAllow
		If blnAllowChange Then Evaluate(False)
	End Sub
	
	Private Sub cboOption2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOption2.SelectedIndexChanged
		If blnAllowChange Then
			If optConvert.Checked Then
				Main.enmLastTimeType = cboOption2.SelectedIndex
				Evaluate(False)
			Else
				Select Case cboOption.SelectedIndex
					' Index -1 means no body is selected, so a text is shown instead of a result.
					Case -1
						lblOutput3.Text = Main.strTexts(76 + Main.intLanguage)
					Case 0
						Sun(False)
					Case 1
						Moon()
					Case Else
						Planet()
				End Select
				' Remembered so that BodyCombo can reselect the same parameter after the body
				' changes.
				Main.intLastPar = cboOption2.SelectedIndex
			End If
		End If

	End Sub

	Private Sub cmdChangeDate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeDate.Click
		' The output label is disabled while the modal dialog is open. Results are recomputed only
		' when the dialog returns OK.
		lblOutput3.Enabled = False
		' The date dialog's reading direction follows Main.blnRtl before it is shown.
		If Main.blnRtl Then
			frmDate.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			frmDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		frmDate.ShowDialog()
		lblOutput3.Enabled = True
		If frmDate.DialogResult = System.Windows.Forms.DialogResult.OK Then
			Evaluate(False)
		End If
	End Sub
	
	Private Sub cmdChangeLocation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeLocation.Click
		lblOutput3.Enabled = False
		frmLocation.ShowDialog()
		lblOutput3.Enabled = True
		If frmLocation.DialogResult = System.Windows.Forms.DialogResult.OK Then
			Evaluate(False)
		End If
	End Sub
	
	Private Sub cmdChangeTime_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeTime.Click
		lblOutput3.Enabled = False
		frmTime.ShowDialog()
		lblOutput3.Enabled = True
		If frmTime.DialogResult = System.Windows.Forms.DialogResult.OK Then
			Evaluate(False)
		End If
	End Sub
	
	Private Sub cmdChangeWeather_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeWeather.Click
		lblOutput3.Enabled = False
		frmWeather.ShowDialog()
		lblOutput3.Enabled = True
		If frmWeather.DialogResult = System.Windows.Forms.DialogResult.OK Then
			Evaluate(False)
		End If
	End Sub
	
	Private Sub cmdCriterion_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCriterion.Click
		lblOutput3.Enabled = False
		If Main.blnRtl Then
			frmCriterion.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			frmCriterion.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		frmCriterion.ShowDialog()
		lblOutput3.Enabled = True
		' The criterion label is rewritten before evaluating, so it matches the new choice.
		If frmCriterion.DialogResult = System.Windows.Forms.DialogResult.OK Then
			WriteCriterion()
			Evaluate(False)
		End If
	End Sub
	
	Private Sub WriteCriterion()
		' Criterion names are spaced two entries apart in Main.strTexts, offset by the language.
		' For example, criterion type 3 with language 1 reads entry 866 + 6 + 1 = 873.
		lblCriterion.Text = Main.strTexts(70 + Main.intLanguage) & ": " & Main.strTexts(866 + Main.udtCriterion.intType * 2 + Main.intLanguage)
	End Sub

	Private Sub cmdCRight_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCRight.Click
		MsgBox(Main.strTexts(72 + Main.intLanguage))
	End Sub
	
	Private Sub cmdObserver_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdObserver.Click
		lblOutput3.Enabled = False
		frmObserver.ShowDialog()
		lblOutput3.Enabled = True
		If frmObserver.DialogResult = System.Windows.Forms.DialogResult.OK Then
			Evaluate(False)
		End If
	End Sub
	
	''' <summary>
	''' Unlike the other dialogs, this one leaves lblOutput3 enabled while open.
	''' </summary>
	Private Sub cmdOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOptions.Click
		frmOptions.ShowDialog()
		If frmOptions.DialogResult = System.Windows.Forms.DialogResult.OK Then
			Evaluate(False)
		End If
	End Sub
	
	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		MsgBox(Main.strTexts(78 + Main.intLanguage))
	End Sub
End Class
