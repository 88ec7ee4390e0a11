' Turns the user's date, time, location, observer and weather inputs into label text on the main
' form, then either converts the combined moment into another calendar and time scale or hands off
' to a routine for the chosen heavenly body. Evaluate drives the sequence, passing one blnValid
' flag by reference and checking it after most steps. ToDateTime converts a fixed moment into a
' date and time; for calendar types it uses ZeroTime for where a day begins under the chosen time
' scale and StartEndOfDay for the bounds of the day around a moment, then shifts the candidate day
' until the moment lies inside those bounds. Input errors raised as vbObjectError + 1 are shown in
' a message box and clear blnValid; any other error is printed and raised again.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	
#Region "Windows Form Designer generated code "
	
#End Region 
	''' <summary>
	''' A failed step exits at once, so later labels keep their previous text. The date is evaluated
	''' first because the time branch depends on udtDate's type, and weather, conversion and body
	''' routines all use the moment dblDate + dblTime.
	''' </summary>
	Public Sub Evaluate(ByRef blnValid As Boolean)
		'evaluates the date and time for all formats
		blnValid = True
		dblDate = frmDate.EvaluateDate(udtDate, blnValid)
		If Not blnValid Then Exit Sub
		lblDate.Text = strTexts(62 + intLanguage) & " " & frmDate.WriteDate(udtDate, blnValid, False, False, True, False)
		If Not blnValid Then Exit Sub
		frmLocation.EvaluateLoc(udtLocation)
		lblLocation.Text = frmLocation.WriteLocation(blnValid, udtLocation)
		If Not blnValid Then Exit Sub
		lblObserver.Text = frmObserver.WriteObserver(blnValid)
		If Not blnValid Then Exit Sub
		' Only types at or after gregorian in the DateType order carry a time of day; for the
		' others the time label gets fixed text and dblTime is zeroed, so dblDate alone is the
		' moment.
		If udtDate.enmDateType >= Main.DateType.gregorian Then
			frmTime.EvaluateTime(blnValid)
			If Not blnValid Then Exit Sub
			lblTime.Text = strTexts(64 + intLanguage) & " " & (frmTime.WriteTime(udtTime, 0, blnValid, True))
		Else
			lblTime.Text = strTexts(66 + intLanguage)
			dblTime = 0
		End If
		Dim udtNewDate As Main.MyDate
		Dim udtNewTime As Main.Mytime
		Dim udtWeatherNow As Main.WeatherNow
		Call frmWeather.GetWeatherNow((dblDate + dblTime), udtWeatherNow, blnValid)
		If Not blnValid Then Exit Sub
		lblWeather.Text = strTexts(68 + intLanguage) & " " & frmWeather.WriteWeather(udtWeatherNow, blnValid)
		If Not blnValid Then Exit Sub
		If Me.optConvert.Checked Then
			' The combo indexes are cast straight to DateType and TimeType, so the order of their
			' items must match those enumerations.
			ToDateTime((dblDate + dblTime), udtNewDate, CType(cboOption.SelectedIndex, Main.DateType), udtNewTime, CType(cboOption2.SelectedIndex, Main.TimeType), blnValid)
			If Not blnValid Then Exit Sub
			Me.lblOutput3.Text = frmDate.WriteDate(udtNewDate, blnValid, False, False, True, False)
			If Not blnValid Then Exit Sub
			' The time is appended only for calendar types, mirroring the check on the input date
			' above.
			If udtNewDate.enmDateType >= Main.DateType.gregorian Then
				Me.lblOutput3.Text = Me.lblOutput3.Text & " " & (frmTime.WriteTime(udtNewTime, 0, blnValid, True))
			End If
		Else
			'evaluate heavenly bodies
			Select Case cboOption.SelectedIndex
				Case 0
					Call Sun(blnValid)
				Case 1
					Call Moon()
				Case 2, 3, 4, 5, 6
					Call Planet()
				' Indexes past 6 address stars; one above 6 + intNStars raises here, and since
				' this Sub has no error handler the error goes to the caller. Valid star indexes
				' reuse Planet.
				Case Else
					If cboOption.SelectedIndex > 6 + Main.intNStars Then Err.Raise(vbObjectError + 1, "Evaluate", "Invalid heavenly body number: " & cboOption.SelectedIndex)
					Call Planet()
			End Select
		End If
		' Reached only when no step above made an early exit.
		blnChangedInput = False
	End Sub
	
	''' <summary>
	''' Returns what the time scale's class reports from its ZeroTime for dblFixed; ToDateTime
	''' subtracts this value from a fixed moment to find the day number under that scale.
	''' </summary>
	Friend Function ZeroTime(ByRef dblFixed As Double, ByRef enmTimeType As Main.TimeType, ByRef blnValid As Boolean) As Double
		Dim udtUTC As New clsUTC
		Dim udtLocal As New clsLocalTime
		Dim udtMeanSolar As New clsMeanSolar
		Dim udtTrueSolar As New clsTrueSolar
		Dim udtGMST As New clsGMST
		Dim udtLST As New clsLST
		Dim udtSeasonal As New clsSeasonal
		Dim udtMoon As New clsMoon
		On Error GoTo ErrHandler
		blnValid = True
		If Math.Abs(dblFixed) > 10592250 Then
			Err.Raise(vbObjectError + 1, "ZeroTime", "Magnitude of dblDate too large: " & dblFixed)
		End If
		If enmTimeType < 0 Or enmTimeType > 6 Then Err.Raise(vbObjectError + 1, "ZeroTime", "Invalid time type: " & enmTimeType)
		' Seven scales map onto four classes: gmst shares clsUTC, lst shares clsMeanSolar and
		' seasonal shares clsTrueSolar.
		Select Case enmTimeType
			Case Main.TimeType.UTC
				'no leap seconds
				ZeroTime = udtUTC.ZeroTime(dblFixed)
				
			Case Main.TimeType.localt
				'no leap seconds
				ZeroTime = udtLocal.ZeroTime(dblFixed, blnValid)
			Case Main.TimeType.meansolar
				ZeroTime = udtMeanSolar.ZeroTime(dblFixed)
				
			Case Main.TimeType.truesolar
				ZeroTime = udtTrueSolar.ZeroTime(dblFixed, blnValid)
				
			Case Main.TimeType.gmst
				'no leap seconds
				ZeroTime = udtUTC.ZeroTime(dblFixed)
				
			Case Main.TimeType.lst
				ZeroTime = udtMeanSolar.ZeroTime(dblFixed)
				
			Case Main.TimeType.seasonal
				ZeroTime = udtTrueSolar.ZeroTime(dblFixed, blnValid)
				
		End Select
		Exit Function
' Only vbObjectError + 1 is treated as bad input: the message is shown, blnValid goes False and
' the function returns 0. Other errors are printed to the debug output and raised again by number.
ErrHandler: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
	
	''' <summary>
	''' Fills udtDateIn and udtTimeIn with dblFixed expressed in enmDateType and enmTimeType. Types
	''' below gregorian need only a day number; calendar types also need a time of day, so the day
	''' holding the moment under the chosen scale must be found first.
	''' </summary>
	Friend Sub ToDateTime(ByRef dblFixed As Double, ByRef udtDateIn As Main.MyDate, ByRef enmDateType As Main.DateType, ByRef udtTimeIn As Main.Mytime, ByRef enmTimeType As Main.TimeType, ByRef blnValid As Boolean)
		Dim dblZeroDate As Double
		Dim dblZeroTime As Double
		Dim intDayShift As Short
		Dim udtJD As New clsJD
		Dim udtJDE As New clsJDE
		Dim udtMJD As New clsMJD
		Dim dblStart As Double
		Dim dblEnd As Double
		On Error GoTo ErrHandler
		blnValid = True
		If enmTimeType < 0 Or enmTimeType > 6 Then Err.Raise(vbObjectError + 1, "ToDateTime", "Invalid time type: " & enmTimeType)
		If enmDateType < 0 Or enmDateType > 7 Then Err.Raise(vbObjectError + 1, "ToDateTime", "Invalid date type: " & enmDateType)
		If Math.Abs(dblFixed) > 10592250 Then
			Err.Raise(vbObjectError + 1, "ToDateTime", "Magnitude of dblFixed too large: " & dblFixed)
		End If
		udtDateIn.enmDateType = enmDateType
		If enmDateType < Main.DateType.gregorian Then
			Select Case enmDateType
				Case Main.DateType.Fixed
					udtDateIn.dblDayNumber = dblFixed
				Case Main.DateType.JD
					udtDateIn.dblDayNumber = udtJD.fixed_jd(dblFixed, blnValid)
				Case Main.DateType.JDE
					udtDateIn.dblDayNumber = udtJDE.fixed_jde(dblFixed, blnValid)
				Case Main.DateType.MJD
					udtDateIn.dblDayNumber = udtMJD.fixed_mjd(dblFixed, blnValid)
			End Select
			udtDateIn.blneve = False
		Else
			'date and time needed
			Call StartEndOfDay(dblFixed, enmDateType, enmTimeType, dblZeroTime, dblZeroDate, blnValid, intDayShift)
			If Not blnValid Then Exit Sub
			intDayShift = 0
			dblEnd = ZeroTime(dblFixed + 1 + intDayShift, enmTimeType, blnValid)
			If Not blnValid Then Exit Sub
			' Moves the shift forward while the next day's boundary still lies before dblFixed.
			' For example, dblFixed 1000.3 and dblEnd 0.25 give Int(1001.05) + 0 + 0.25 = 1001.25,
			' not less than 1000.3, so the shift stays 0.
			Do While Int(dblFixed + 1 - dblEnd) + intDayShift + dblEnd < dblFixed
				intDayShift = intDayShift + 1
				dblEnd = ZeroTime(dblFixed + 1 + intDayShift, enmTimeType, blnValid)
				If Not blnValid Then Exit Sub
			Loop 
			dblStart = ZeroTime(dblFixed, enmTimeType, blnValid)
			If Not blnValid Then Exit Sub
			' Moves the shift back while the boundary computed for the current day lies after
			' dblFixed.
			Do While Int(dblFixed - dblStart) + intDayShift + dblEnd > dblFixed
				intDayShift = intDayShift - 1
				dblStart = ZeroTime(dblFixed + intDayShift, enmTimeType, blnValid)
				If Not blnValid Then Exit Sub
			Loop 
			' If the day start from StartEndOfDay falls after the boundary found here, the
			' candidate day is one too early. For example, dblFixed 1000.1, dblStart 0.25 and
			' dblZeroTime 1000.25 give 999 + 0 + 0.25 = 999.25, so the shift becomes 1 and ToDate
			' receives day 1000.
			If dblZeroTime > Int(dblFixed - dblStart) + intDayShift + dblStart Then
				intDayShift = intDayShift + 1
			End If
			Call frmDate.ToDate(Int(dblFixed - dblStart) + intDayShift, enmDateType, udtDateIn, blnValid)
			frmDate.Close()
			Dim intShift As Short = 0
			' intShift counts days moved: this loop steps forward while dblFixed is past the day's
			' end, the next steps back while it is before the day's start. Each pass recomputes
			' the bounds and intDayShift, so both stop only when dblZeroTime <= dblFixed <=
			' dblZeroDate.
			Do While dblFixed > dblZeroDate
				intShift = intShift - 1
				Call frmDate.ToDate(Int(dblFixed - intShift + intDayShift), enmDateType, udtDateIn, blnValid)
				frmDate.Close()
				Call StartEndOfDay(Int(dblFixed - intShift), enmDateType, enmTimeType, dblZeroTime, dblZeroDate, blnValid, intDayShift)
			Loop 
			Do While dblFixed < dblZeroTime
				intShift = intShift + 1
				Call frmDate.ToDate(Int(dblFixed - intShift + intDayShift), enmDateType, udtDateIn, blnValid)
				frmDate.Close()
				Call StartEndOfDay(Int(dblFixed - intShift), enmDateType, enmTimeType, dblZeroTime, dblZeroDate, blnValid, intDayShift)
			Loop 
			If dblStart > 0 And enmDateType < Main.DateType.Hebrew Then
				intDayShift = intDayShift + 1
			End If
			' dblZeroTime from this final call is the day start used by the eve test and by
			' FixedToTime.
			Call StartEndOfDay(Int(dblFixed - intShift + intDayShift - dblStart), enmDateType, enmTimeType, dblZeroTime, dblZeroDate, blnValid, intDayShift)
			' Longitude over 360 shifts by a fraction of a day. For example, longitude 90 adds
			' 0.25: dblZeroTime 999.8 gives Int(1000.05) + 1 = 1001, and dblFixed 1000.5 becomes
			' 1000.75, below 1001, so blneve is set for Hebrew and later types.
			If dblFixed + (udtLocation.dblLongitude / 360) < Int(dblZeroTime + (udtLocation.dblLongitude / 360)) + 1 And udtDateIn.enmDateType >= Main.DateType.Hebrew Then
				udtDateIn.blneve = True
			Else
				udtDateIn.blneve = False
			End If
			Call FixedToTime(dblFixed, udtTimeIn, dblZeroTime, enmTimeType, enmDateType, blnValid)
		End If
		Exit Sub
ErrHandler: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Sub
	
	''' <summary>
	''' Returns in dblStart and dblEnd the bounds of the day around dblFix for the given calendar
	''' and time scale, then checks that they are plausible; the scale classes may also return
	''' intDayShift.
	''' </summary>
	Public Sub StartEndOfDay(ByRef dblFix As Double, ByRef enmDateType As Main.DateType, ByRef enmTimeType As Main.TimeType, ByRef dblStart As Double, ByRef dblEnd As Double, ByRef blnValid As Boolean, ByRef intDayShift As Short)
		Dim udtUTC As New clsUTC
		Dim udtLocal As New clsLocalTime
		Dim udtMeanSolar As New clsMeanSolar
		Dim udtTrueSolar As New clsTrueSolar
		Dim udtGMST As New clsGMST
		Dim udtLST As New clsLST
		Dim udtSeasonal As New clsSeasonal
		Dim udtMoon As New clsMoon
		On Error GoTo ErrHandler
		blnValid = True
		If Math.Abs(dblFix) > 10592250 Then
			Err.Raise(vbObjectError + 1, "StartEndOfDay", "Magnitude of dblDate too large: " & dblFix)
		End If
		If enmDateType < 0 Or enmDateType > 7 Then
			Err.Raise(vbObjectError + 1, "StartEndOfDay", "Invalid date type: " & enmDateType)
		End If
		If enmTimeType < 0 Or enmTimeType > 6 Then Err.Raise(vbObjectError + 1, "StartEndOfDay", "Invalid time type: " & enmTimeType)
		' For types above MJD the bounds come from the scale's class; clsUTC takes blnValid before
		' intDayShift, the others take it last.
		If enmDateType > Main.DateType.MJD Then
			Select Case enmTimeType
				Case Main.TimeType.UTC
					Call udtUTC.StartEndOfDay(dblFix, enmDateType, dblStart, dblEnd, blnValid, intDayShift)
				Case Main.TimeType.localt
					Call udtLocal.StartEndOfDay(dblFix, enmDateType, dblStart, dblEnd, intDayShift, blnValid)
				Case Main.TimeType.meansolar, _
					Main.TimeType.lst
					Call udtMeanSolar.StartEndOfDay(dblFix, enmDateType, dblStart, dblEnd, intDayShift, blnValid)
				Case Main.TimeType.truesolar, _
					Main.TimeType.seasonal
					Call udtTrueSolar.StartEndOfDay(dblFix, enmDateType, dblStart, dblEnd, intDayShift, blnValid)
				Case Main.TimeType.gmst
					Call udtUTC.StartEndOfDay(dblFix, enmDateType, dblStart, dblEnd, blnValid, intDayShift)
			End Select
		Else
			' Other types use plain fixed days: dblFix 1000.7 gives 1000 and 1001.
			dblStart = Int(dblFix)
			dblEnd = dblStart + 1
		End If
		' A day may last from zero to 2.002 days, must start between 1.6 days before and 0.6 days
		' after dblFix, and must end between 0.6 days before and 1.6 days after it. Each test runs
		' only while blnValid is True, so a failure a class already reported is not reported
		' again.
		If blnValid Then
			If dblEnd < dblStart Or dblEnd > dblStart + 2.002 Then
				Err.Raise(vbObjectError + 1, "StartEndOfDay", "Difference between dblEnd and dblStart out of range: " & dblEnd & " - " & dblStart & " = " & dblEnd - dblStart)
			End If
		End If
		If blnValid Then
			If dblStart > dblFix + 0.6 Or dblStart < dblFix - 1.6 Then
				Err.Raise(vbObjectError + 1, "StartEndOfDay", "Difference between dblFix and dblStart out of range: " & dblFix & " - " & dblStart & " = " & dblFix - dblStart)
			End If
		End If
		If blnValid Then
			If dblEnd < dblFix - 0.6 Or dblEnd > dblFix + 1.6 Then
				Err.Raise(vbObjectError + 1, "StartEndOfDay", "Difference between dblEnd and dblFix out of range: " & dblEnd & " - " & dblFix & " = " & dblEnd - dblFix)
			End If
		End If
		Exit Sub
ErrHandler: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Sub
	
	''' <summary>
	''' Fills lblOutput3 with the Sun quantity chosen by cboOption2's index, at dblDate + dblTime
	''' where a moment is needed.
	''' </summary>
	Public Sub Sun(ByRef blnValid As Boolean)
		Dim udtSun As New clsSun
		Dim udtHB As New clsHBody
		Dim udtMoon As New clsMoon
		On Error GoTo ErrHandler
		blnValid = True
		Select Case cboOption2.SelectedIndex
			Case 0
				Me.lblOutput3.Text = udtHB.HorizonCoordinates("Sun", blnValid)
			Case 1
				Me.lblOutput3.Text = udtHB.MagText("Sun", blnValid)
			Case 2
				Me.lblOutput3.Text = udtHB.DistSize("Sun", blnValid)
			Case 3
				Me.lblOutput3.Text = udtHB.Rise("Sun", blnValid)
			Case 4
				Me.lblOutput3.Text = udtHB.HBSet("Sun", blnValid)
			Case 5
				Me.lblOutput3.Text = udtHB.EclipticCoordinates("Sun", blnValid)
			Case 6
				Me.lblOutput3.Text = udtHB.EquatorialCoordinates("Sun", blnValid)
			Case 7
				' Indexes 7 to 9 set lngGraphType before calling clsMoon.FirstVisible with modes
				' 0, 1 and 2; index 7 keeps the current lngPlotMode, the others set 3 and 4.
				lngGraphType = lngPlotMode
				Me.lblOutput3.Text = udtMoon.FirstVisible("Sun", dblDate + dblTime, False, True, blnValid, 0, False)
			Case 8
				lngGraphType = 3
				Me.lblOutput3.Text = udtMoon.FirstVisible("Sun", dblDate + dblTime, False, True, blnValid, 1, False)
			Case 9
				lngGraphType = 4
				Me.lblOutput3.Text = udtMoon.FirstVisible("Sun", dblDate + dblTime, False, True, blnValid, 2, False)
			Case 10
				Me.lblOutput3.Text = udtSun.NextEqSol(0, dblDate + dblTime)
			' An index outside 0 to 10 goes to the handler, which shows the message and sets
			' blnValid False.
			Case Else
				Err.Raise(vbObjectError + 1, "Sun", "Invalid cboOption2.txt: " & Me.cboOption2.Text)
		End Select
		Exit Sub
ErrHandler: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Sub
End Class
