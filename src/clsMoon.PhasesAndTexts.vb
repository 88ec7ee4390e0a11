' Computes lunar phase times, bright-limb geometry and crescent-sighting quantities, and formats
' some of these results as localized text for the UI. FindPhase is the shared core. It iterates on
' the Moon's ecliptic elongation until the time settles, and ConjunctionText, FullText and Age all
' call it. getArcsEtc calls Age and then builds sunset geometry from clsHBody positions.
' BrightLimb does the same with topocentric positions and refraction. Text lines pick strTexts
' entries by a base index plus Main.intLanguage. ConjunctionText and FullText raise the shared
' lngPrecision by one while formatting mean-lunation times and lower it at the end, so those two
' steps must stay paired.
#Region "Option Statements"
Option Strict On
Option Explicit On
#End Region

Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsMoon

	''' <summary>
	''' Advances day by day from lngFix until the RiseSet time passes a longitude-shifted threshold.
	''' It then hides frmGraph, shows it, or reruns its resize handler when it is already visible.
	''' </summary>
	Friend Sub ProbCurve(ByRef strHBody As String, ByRef lngFix As Integer)
		'Draws probability of visibility curve
		'Updated 2004 November 27

		Dim blnAboveHorizon, blnNever, blnNow As Boolean
		Dim dblMoonrise, dblSunset As Double
		Dim objHBody As New clsHBody
		Dim intI, intDay As Short

		objHBody.RiseSet(strHBody, lngFix, False, dblSunset, True, blnNever, blnNow, blnAboveHorizon, 0, True, 0)
		objHBody.RiseSet(strHBody, lngFix, True, dblMoonrise, True, blnNever, blnNow, blnAboveHorizon, 0, True, 0)

		intI = 0
		' Longitude divided by 360 turns degrees into a fraction of a day. Each pass recomputes
		' with the next day, so blnNever reflects the last day tried.
		While dblSunset < lngFix - Main.udtLocation.dblLongitude / 360 - 0.01752505

			intI = intI + 1S
			objHBody.RiseSet(strHBody, lngFix + intI, False, dblSunset, True, blnNever, blnNow, blnAboveHorizon, 0, True, 0)
		End While
		If blnNever Then 'clock stops
			intDay = 0
			frmGraph.Hide()
		ElseIf Not frmGraph.Visible Then
			frmGraph.Show()
		Else
			frmGraph.frmGraph_Resize(Nothing, New System.EventArgs())
		End If

	End Sub

	''' <summary>
	''' Returns the bright limb's orientation from the vertical, its subtended angle, and the
	''' altitude and azimuth of the limb point. Any failure leaves blnValid False.
	''' </summary>
	Friend Sub BrightLimb(ByRef dblFix As Double, ByRef dblAngle As Double, ByRef dblSubtend As Double, ByRef dblAltitude As Double, ByRef dblAzimuth As Double, ByRef blnValid As Boolean, Optional ByRef blnRefract As Boolean = True)
		'Find position angle and subtended angle of bright limb
		'Updated 2005 November 19

		Dim udtDayMoon, udtDaySun As Main.HBody
		Dim udtWeatherNow As Main.WeatherNow
		Dim clsSun As New clsSun
		Dim objHBody As New clsHBody

		Dim RadOverDistance, dblPositionAngle As Double
		On Error GoTo ErrorHandler

		blnValid = True
		objHBody.TrueHBody("Moon", dblFix, udtDayMoon, blnValid)
		If Not blnValid Then Exit Sub
		objHBody.TrueHBody("Sun", dblFix, udtDaySun, blnValid)
		If Not blnValid Then Exit Sub

		' Gives the position angle of the bright limb from the Sun's topocentric right ascension
		' and declination relative to the Moon's.
		dblPositionAngle = 360 - atn2D(cosD(udtDaySun.DeclTopo) * sinD(udtDaySun.RATopo - udtDayMoon.RATopo), sinD(udtDaySun.DeclTopo) * cosD(udtDayMoon.DeclTopo) - cosD(udtDaySun.DeclTopo) * sinD(udtDayMoon.DeclTopo) * cosD(udtDaySun.RATopo - udtDayMoon.RATopo))
		' The second atn2D term is the parallactic angle, which turns the position angle into an
		' angle from the local vertical. The result is then folded into -180..180.
		dblAngle = FracCirc(180 - dblPositionAngle - atn2D(sinD(udtDayMoon.HourAngTopo), tanD(udtLocation.dblLatitude) * cosD(udtDayMoon.DeclTopo) - sinD(udtDayMoon.DeclTopo) * cosD(udtDayMoon.HourAngTopo)))
		If dblAngle > 180 Then dblAngle = dblAngle - 360

		' This is how far the bright-limb point sits from the disk centre. It is the whole radius
		' at Phase 0 and nothing at Phase 1.
		RadOverDistance = udtDayMoon.Radius * (1 - udtDayMoon.Phase)


		' Example: at elongation 10, 35^-4.702 is about 5.5e-8, so the subtended angle is about
		' 185 - 80 = 105. At elongation 0 the formula goes below zero, which the next line clamps
		' to 0.
		dblSubtend = 185 - 1.46E+09 * (udtDayMoon.ElongationTopo + 25) ^ -4.702
		If dblSubtend < 0 Then dblSubtend = 0

		If dblSubtend > 185 Or dblSubtend < 0 Then
			Err.Raise(vbObjectError + 1, "cMoon.BrightLimb", "Invalid subtended angle: " & dblSubtend)
		End If

		' The cosine share of the offset moves the altitude, and the sine share moves the azimuth.
		dblAltitude = udtDayMoon.AltTopo - RadOverDistance * cosD(dblAngle)
		If dblAltitude > 90 Or dblAltitude <= -90 Then
			Err.Raise(vbObjectError + 1, "cMoon.BrightLimb", "Invalid dblAltitude: " & dblAltitude)
		End If

		' Weather is read even when blnRefract is False, and a failure here still ends the call.
		frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid)
		If Not blnValid Then Exit Sub

		If blnRefract Then dblAltitude = dblAltitude + objHBody.Refract(dblAltitude, True, udtWeatherNow, udtDayMoon.RefrValid, blnValid)
		If Not blnValid Then Exit Sub

		' This is checked again because refraction can push the altitude past the range.
		If dblAltitude > 90 Or dblAltitude <= -90 Then
			Err.Raise(vbObjectError + 1, "cMoon.BrightLimb", "Invalid dblAltitude: " & dblAltitude)
		End If

		dblAzimuth = FracCirc(udtDayMoon.AzTopo + RadOverDistance * sinD(dblAngle))
		If dblAzimuth >= 360 Or dblAzimuth <= 0 Then
			Err.Raise(vbObjectError + 1, "cMoon.BrightLimb", "Invalid dblAzimuth: " & dblAzimuth)
		End If
		Exit Sub

' The method's own range errors are shown to the user and only clear blnValid. Any other error is
' logged and raised again to the caller.
ErrorHandler:
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If

	End Sub

	''' <summary>
	''' Formats signed hours as h m s text and leaves out leading zero units.
	''' </summary>
	Friend Function WriteDMSTime(ByRef dblHours As Double) As String
		'Formats DMS and appends proper terminator
		Dim DMS As New clsDMS
		Dim udt As Main.DMS

		' Rounding to whole seconds comes before splitting, so 1.99999 h (7199.964 s) becomes 7200
		' s and prints as 2 h 00 m 00 s rather than 60 seconds.
		DMS.ToDMS(Math.Round(dblHours * 3600) / 3600, udt, True)
		If Not udt.blnSign Then WriteDMSTime = "-" Else WriteDMSTime = ""

		' Example: 0.0125 h is 45 s, so the output is just "45" plus the seconds terminator.
		If udt.intDegreesHours > 0 Then
			WriteDMSTime = WriteDMSTime & udt.intDegreesHours & strTexts(1126 + Main.intLanguage) & VB6.Format(udt.intMinutes, "00") & strTexts(1128 + Main.intLanguage) & VB6.Format(udt.dblSeconds, "00") & strTexts(1130 + Main.intLanguage)
		Else
			If udt.intMinutes > 0 Then
				WriteDMSTime = WriteDMSTime & udt.intMinutes & strTexts(1128 + Main.intLanguage) & VB6.Format(udt.dblSeconds, "00") & strTexts(1130 + Main.intLanguage)
			Else
				WriteDMSTime = WriteDMSTime & VB6.Format(udt.dblSeconds, "#0") & strTexts(1130 + Main.intLanguage)
			End If
		End If
	End Function

	''' <summary>
	''' Searches forward for the next close pair of lunar events and returns its date as text. It
	''' returns an empty string if the user cancels.
	''' </summary>
	Friend Function BackToBackText() As String
		Dim blnAdjust As Boolean
		Dim intI As Short
		Dim intLast, intNext, intThis As Integer
		Dim udtDate As Main.MyDate
		Dim Gregorian As New clsGregorian

		intThis = CInt(Int(dblDate + dblTime))
		intLast = intThis
		' intNext starts two days past intThis so the loop runs at least once.
		intNext = intThis + 2
		BackToBackText = ""

		' Users beyond 40 degrees of latitude, or using a nonzero lngMoonCalcMode, get a warning
		' and may cancel.
		If Math.Abs(udtLocation.dblLatitude) > 40 Then
			If MsgBox(strTexts(1132 + Main.intLanguage) & vbNewLine & strTexts(1140 + Main.intLanguage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Function
		End If

		If lngMoonCalcMode > 0 Then
			If MsgBox(strTexts(1134 + Main.intLanguage) & vbNewLine & strTexts(1140 + Main.intLanguage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Function
		End If

		intI = 0
		While intNext > intThis + 1 '2 back-to-back lunations may not include 2 full moons

			intI = intI + 1S
			'Display progress
			frmMain.lblOutput3.Text = strTexts(1136 + Main.intLanguage) & Gregorian.fixed_gregorianYear(intThis, blnAdjust)

			frmMain.lblOutput3.Refresh()

			' The second argument is the flag NextNewMoonText passes as blnFindNew. Each pass
			' finds an event with False, then one with True after it. The loop stops when the
			' second falls within one day of the first.
			intThis = NextNewMoon(CDbl(intLast), False, False)
			intNext = NextNewMoon(CDbl(intThis), True, False)
			intLast = intNext
			' Every 127 passes the user is asked whether to continue, and the counter restarts.
			If intI = 127 Then
				If MsgBox(strTexts(1138 + Main.intLanguage) & vbNewLine & strTexts(1140 + Main.intLanguage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Function
				intI = 0
			End If
		End While
		frmDate.ToDate(intThis, Main.udtDate.enmDateType, udtDate, blnAdjust)
		BackToBackText = frmDate.WriteDate(udtDate, blnAdjust, False, False, True, False)

	End Function

	''' <summary>
	''' Formats the date of the next event after the current date and time. blnFindNew is passed to
	''' NextNewMoon.
	''' </summary>
	Friend Function NextNewMoonText(Optional ByRef blnFindNew As Boolean = True) As String
		'Get the date of the next new or full moon
		Dim blnAdjust As Boolean
		Dim lngNewMoon As Integer
		Dim udtDate As Main.MyDate

		lngNewMoon = NextNewMoon(dblDate + dblTime, blnFindNew, False)
		frmDate.ToDate(lngNewMoon, Main.udtDate.enmDateType, udtDate, blnAdjust)
		NextNewMoonText = frmDate.WriteDate(udtDate, blnAdjust, False, False, True, False)

	End Function

	''' <summary>
	''' Builds four lines: the geocentric elongation-0 time, the topocentric one, and two
	''' mean-lunation estimates.
	''' </summary>
	Friend Function ConjunctionText() As String
		'Finds times of new moon and conjunction
		Dim blnAdjust As Boolean
		Dim dblConjunction, dblLast, dblM1, dblNewMoon, dblT As Double
		Dim lngK, lngM1, lngRounds As Integer
		Dim clsHBody As New clsHBody
		Dim clsJDE As New clsJDE
		Dim strDMS As String
		Dim udtMoon As Main.HBody

		clsHBody.TrueHBody("Moon", dblDate + dblTime, udtMoon, blnAdjust)

		' 0.082029411 is 29.530588861/360 days per degree. With elongation 90, the start is pushed
		' 270 × 0.082 ≈ 22.1 days ahead, near the next zero.
		If udtMoon.EclElong > 0 Then
			dblNewMoon = FindPhase(dblDate + dblTime + (360 - udtMoon.EclElong) * 0.082029411, 0, False, blnAdjust)
		Else
			dblNewMoon = FindPhase(dblDate + dblTime, 0, False, blnAdjust)
		End If
		' The topocentric search is seeded with the geocentric result, so it converges to the same
		' lunation.
		dblConjunction = FindPhase(dblNewMoon, 0, True, blnAdjust)

		strDMS = ""
		ConjunctionText = strTexts(1144 + Main.intLanguage) & Main.strTime(dblNewMoon, strDMS, False, False, False, False) & vbNewLine & strTexts(1146 + Main.intLanguage) & Main.strTime(dblConjunction, strDMS, False, False, False, False)

		'Find mean conjunction
		lngPrecision = lngPrecision + 1
		dblT = clsHBody.ToJ2000(dblDate + dblTime, blnAdjust)
		' lngK counts mean lunations from the epoch 2451545. The following line turns lunation
		' lngK back into a fixed date, with a small T-squared correction.
		lngK = CInt(Int(1 + (clsJDE.fixed_jde(dblDate + dblTime, blnAdjust) - 2451545) / 29.530588861))
		dblLast = clsJDE.jde_fixed(2451550.09766 + 29.530588861 * lngK + dblT * dblT * (0.0001474490321078704 - dblT * (0.00000015 - dblT * 0.00000000073)), blnAdjust)
		' The count is realigned to the lunation of dblNewMoon. For example, a 29.4-day gap gives
		' Int(0.9956 + 0.5) = 1, so lngK drops by one.
		lngRounds = CInt(Int((dblLast - dblNewMoon) / 29.530588861 + 0.5))
		If lngRounds <> 0 Then
			dblLast = clsJDE.jde_fixed(2451550.09766 + 29.530588861 * (lngK - lngRounds) + dblT * dblT * (0.0001474490321078704 - dblT * (0.00000015 - dblT * 0.00000000073)), blnAdjust)
		End If
		ConjunctionText = ConjunctionText & vbNewLine & strTexts(1148 + Main.intLanguage) & Main.strTime(dblLast, strDMS, False, False, False, False)

		' This second mean estimate works directly in fixed days with its own period and offset,
		' without a JDE conversion.
		lngM1 = CInt(1 + Int((dblDate + dblTime + 1373427.13166852) / 29.5305941358025))
		dblM1 = lngM1 * 29.5305941358025 - 1373427.13166852
		lngRounds = CInt(Int((dblM1 - dblNewMoon) / 29.530588861 + 0.5))
		If lngRounds <> 0 Then
			dblM1 = (lngM1 - lngRounds) * 29.5305941358025 - 1373427.13166852
		End If
		ConjunctionText = ConjunctionText & vbNewLine & strTexts(1150 + Main.intLanguage) & Main.strTime(dblM1, strDMS, False, False, False, False)
		lngPrecision = lngPrecision - 1
	End Function

	''' <summary>
	''' Builds the same four lines as ConjunctionText for elongation 180.
	''' </summary>
	Friend Function FullText() As String
		'Finds times of full moon and opposition
		Dim blnAdjust As Boolean
		Dim dblFirstQuarter, dblFull, dblM1, dblOpposition, dblT As Double
		Dim lngK, lngM1, lngRounds As Integer
		Dim strDMS As String
		Dim objHBody As New clsHBody
		Dim clsJDE As New clsJDE
		Dim udtMoon As Main.HBody

		objHBody.TrueHBody("Moon", dblDate + dblTime, udtMoon, blnAdjust)
		' dblFirstQuarter holds the geocentric elongation-180 time. A negative elongation pushes
		' the start ahead by (180 - elongation) degrees' worth of days.
		If udtMoon.EclElong < 0 Then
			dblFirstQuarter = FindPhase(dblDate + dblTime + (180 - udtMoon.EclElong) * 0.082029411, 180, False, blnAdjust)
		Else
			dblFirstQuarter = FindPhase(dblDate + dblTime, 180, False, blnAdjust)
		End If
		dblOpposition = FindPhase(dblFirstQuarter, 180, True, blnAdjust)

		strDMS = ""
		FullText = strTexts(1152 + Main.intLanguage) & Main.strTime(dblFirstQuarter, strDMS, False, False, False, False) & vbNewLine & strTexts(1154 + Main.intLanguage) & _
		  Main.strTime(dblOpposition, strDMS, False, False, False, False)

		'Find full moon
		lngPrecision = lngPrecision + 1
		dblT = objHBody.ToJ2000(dblDate + dblTime, blnAdjust)
		' Rounding with 0.5 and adding half a lunation in the next line place the mean time half a
		' cycle after a mean new moon.
		lngK = CInt(Int(0.5 + (clsJDE.fixed_jde(dblDate + dblTime, blnAdjust) - 2451545) / 29.530588861))
		dblFull = clsJDE.jde_fixed(2451550.09766 + 29.530588861 * (0.5 + lngK) + dblT * dblT * (0.0001474490321078704 - dblT * (0.00000015 - dblT * 0.00000000073)), blnAdjust)
		lngRounds = CInt(Int((dblFull - dblFirstQuarter) / 29.530588861 + 0.5))
		If lngRounds <> 0 Then
			dblFull = clsJDE.jde_fixed(2451550.09766 + 29.530588861 * (0.5 + lngK - lngRounds) + dblT * dblT * (0.0001474490321078704 - dblT * (0.00000015 - dblT * 0.00000000073)), blnAdjust)
		End If
		FullText = (FullText & vbNewLine & strTexts(1156 + Main.intLanguage)) & Main.strTime(dblFull, strDMS, False, False, False, False)

		lngM1 = CInt(1 + Int((dblDate + dblTime + 1373427.13166852) / 29.5305941358025))
		' The half-lunation offset is applied to the fixed-day mean series as well.
		dblM1 = (0.5 + lngM1) * 29.5305941358025 - 1373427.13166852
		lngRounds = CInt(Int((dblM1 - dblFirstQuarter) / 29.530588861 + 0.5))
		If lngRounds <> 0 Then
			dblM1 = (0.5 + lngM1 - lngRounds) * 29.5305941358025 - 1373427.13166852
		End If
		FullText = FullText & vbNewLine & strTexts(1158 + Main.intLanguage) & Main.strTime(dblM1, strDMS, False, False, False, False)
		lngPrecision = lngPrecision - 1
	End Function

	''' <summary>
	''' Returns the days from the elongation-0 time that FindPhase reaches from the day's sunset, up
	''' to that sunset.
	''' </summary>
	Friend Function Age(ByRef dblDate As Double) As Double
		'Finds Moon's age at dblDate
		'Updated 2005 March 15

		Dim blnAboveHorizonMoon, blnNeverSun, blnNeverMoon, blnTimeAdjust As Boolean
		Dim dblSunset, dblNewMoon As Double
		Dim lngDate As Integer
		Dim objHBody As New clsHBody

		lngDate = frmDate.ToLngDate(dblDate, blnTimeAdjust)
		' The EveningSight result becomes RiseSet's third argument for the Sun.
		blnAboveHorizonMoon = objHBody.EveningSight("Moon", lngDate, blnTimeAdjust)
		objHBody.RiseSet("Sun", lngDate, blnAboveHorizonMoon, dblSunset, False, blnNeverSun, blnNeverMoon, blnTimeAdjust, 0, False, 0)

		dblNewMoon = FindPhase(dblSunset, 0, False, blnTimeAdjust)
		Age = dblSunset - dblNewMoon
	End Function

	''' <summary>
	''' Iterates toward the time the Moon's geocentric or topocentric elongation equals dblPhase. It
	''' stops when successive estimates differ by under 0.00001 day, or when TrueHBody fails.
	''' </summary>
	Public Function FindPhase(ByRef dblDate As Double, ByRef dblPhase As Double, ByRef blnTopo As Boolean, ByRef blnValid As Boolean) As Double
		'Finds the date of the Moon's next phase

		Dim dblPrevPhase As Double
		Dim udtMoon As Main.HBody
		Dim objHBody As New clsHBody

		FindPhase = dblDate
		' Starting the previous value one day off forces at least one pass.
		dblPrevPhase = FindPhase - 1
		Do While Math.Abs(FindPhase - dblPrevPhase) > 0.00001
			dblPrevPhase = FindPhase

			objHBody.TrueHBody("Moon", FindPhase, udtMoon, blnValid)
			If Not blnValid Then Exit Do

			If blnTopo Then
				' Each step turns the remaining degrees into days at about 0.082 day per degree. A
				' 12-degree error moves the estimate back by about 0.985 day.
				FindPhase = FindPhase - FracCirc2(udtMoon.EclElongTopo - dblPhase) * 0.0820441350278
			Else
				FindPhase = FindPhase - FracCirc2(udtMoon.EclElong - dblPhase) * 0.0820441350278
			End If

		Loop

	End Function

	''' <summary>
	''' Computes age, the moonset-minus-sunset lag, altitude difference, azimuth difference and
	''' elongation arc on the date of dblDate.
	''' </summary>
	Friend Sub getArcsEtc(ByRef dblDate As Double, ByRef dblAge As Double, ByRef dblLag As Double, ByRef dblARCL As Double, ByRef dblARCV As Double, ByRef dblDAZ As Double)
		'Finds ARCV, DAZ, Lag time, and ARCL at time dblDate
		'Updated 2005 March 8

		Dim blnAboveHorizonMoon, blnNeverSun, blnNeverMoon, blnTimeAdjust As Boolean
		Dim dblLagSunset, dblSunset As Double
		Dim lngDate As Integer
		Dim udtMoon, udtSun As Main.HBody
		Dim objHBody As New clsHBody

		'Age
		dblAge = Age(dblDate)

		'Moonset, Sunset, and Lag
		lngDate = frmDate.ToLngDate(dblDate, blnTimeAdjust)
		blnAboveHorizonMoon = objHBody.EveningSight("Moon", lngDate, blnTimeAdjust)
		objHBody.RiseSet("Sun", lngDate, blnAboveHorizonMoon, dblSunset, False, blnNeverSun, blnNeverMoon, blnTimeAdjust, 0, False, 0)
		objHBody.TrueHBody("Sun", dblSunset, udtSun, blnTimeAdjust)
		objHBody.RiseSet("Moon", lngDate, blnAboveHorizonMoon, dblLagSunset, False, blnNeverSun, blnNeverMoon, blnTimeAdjust, 0, False, 0)
		' The Moon is placed at sunset, not at moonset, so all three arcs describe the sky at
		' sunset.
		objHBody.TrueHBody("Moon", dblSunset, udtMoon, blnTimeAdjust)
		dblLag = dblLagSunset - dblSunset

		'ARCV, ARCL, and DAZ
		dblARCV = udtMoon.AltGeo - udtSun.AltGeo
		dblDAZ = udtSun.AzGeo - udtMoon.AzGeo
		' The spherical law of cosines gives the cosine of the Sun–Moon arc from the geocentric
		' altitudes and azimuths.
		dblARCL = sinD(udtMoon.AltGeo) * sinD(udtSun.AltGeo) + cosD(udtMoon.AltGeo) * cosD(udtSun.AltGeo) * cosD(udtMoon.AzGeo - udtSun.AzGeo)
		' Near 1 the arccosine loses precision, so a flat approximation from DAZ and ARCV is
		' used instead.
		If dblARCL > 0.999995 Then 'Formula blows up at small dblDAZ
			' Example: with DAZ 3, ARCV 4 and mean altitude 0, the result is √(9 + 16) = 5.
			dblARCL = Math.Sqrt(Square(dblDAZ) * cosD((udtSun.AltGeo + udtMoon.AltGeo) / 2) + Square(dblARCV))
		ElseIf dblARCL <= -1 Then
			' A cosine at or below -1 is treated as the arc being exactly opposite.
			dblARCL = 180
		Else
			dblARCL = acosD(dblARCL)
		End If
	End Sub

	''' <summary>
	''' Turns the probability into a quantile through NormInv and shifts it by a term built from the
	''' witness fraction. The shifted value goes back through Norm with the same blnTail flag.
	''' </summary>
	Friend Function PWitness(ByRef dblProbVis As Double) As Double
		'Adjusts probability of visibility for the observing population and number of witnesses
		'Updated 2006 July 24

		Dim blnTail As Boolean
		Dim dblQ, dblQW As Double

		If udtObserver.blnWomen Then
			dblQ = NormInv(dblProbVis, blnTail)
			' Example: with population 100000 and one witness, the denominator is 4.6, so dblQW is
			' about 0.217. The other branch gives 2.3, so dblQW is about 0.435.
			dblQW = 1 / (0.000046 * udtObserver.lngPopulation - udtObserver.lngNWitnesses + 1)
			dblQ = dblQ - 0.51 * NormInv(dblQW, blnTail) / 0.86
			PWitness = Norm(dblQ, blnTail)
		Else
			dblQ = NormInv(dblProbVis, blnTail)
			dblQW = 1 / (0.000023 * udtObserver.lngPopulation - udtObserver.lngNWitnesses + 1)
			dblQ = dblQ - 0.51 * NormInv(dblQW, blnTail) / 0.86
			PWitness = Norm(dblQ, blnTail)
		End If
	End Function

End Class
