' Converts between Gregorian dates held in MyDate records and a signed day count in which day 1 is
' 1 January of year 1 CE. gregorian_fixed turns a date into a day count, and fixed_gregorianYear
' and fixed_gregorian go the other way: fixed_gregorian finds the year first, then calls
' gregorian_fixed to locate the month and day. Each conversion keeps its last input and result in
' Static locals, which belong to the instance, so a repeated argument skips the arithmetic.
' Validation failures raise vbObjectError + 1, which the local handler shows in a message box
' before clearing blnValid, so callers must test blnValid rather than trust the returned value.
' BeforeOnAfter builds on these conversions to place a date before, on or after a month/weekday
' rule.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class clsGregorian
	''' <summary>
	''' Day number given to 1 January 1 CE; gregorian_fixed adds GregorianEpoch - 1, so with 1
	''' nothing is shifted, and fixed_gregorianYear subtracts the same 1 directly.
	''' </summary>
	Const GregorianEpoch As Short = 1
	
	''' <summary>
	''' Divisible by 4 but not by 100 unless also by 400: 1900 is not leap, 2000 is. The year must
	''' be a signed count where 1 BCE is 0, as the callers pass it.
	''' </summary>
	Function GregorianLeapYear(ByRef intYear As Short) As Boolean
		GregorianLeapYear = ((MyMod(intYear, 4) = 0) And ((MyMod(intYear, 100)) > 0 Or (MyMod(intYear, 400) = 0)))
	End Function
	
	Friend Function gregorian_fixed(ByRef udtDate As MyDate, ByRef blnValid As Boolean) As Integer
		' Single-entry cache of the last date converted and its day count; it is kept per
		' instance.
		Static gregoriancopy As MyDate
		Static lngresultcopy As Double
		Dim lngResult As Integer
		
		On Error GoTo err_

		blnValid = True
		With udtDate
			If .enmDateType <> DateType.gregorian Then Err.Raise(vbObjectError + 1, "cGregorian.gregorian_fixed", "Invalid enmDateType: " & .enmDateType)
			If System.Math.Abs(.intYear) > 30000 Then Err.Raise(vbObjectError + 1, "cGregorian.gregorian_fixed", "Invalid intYear: " & .intYear)
			If .intMonth < 1 Or .intMonth > 12 Then Err.Raise(vbObjectError + 1, "cGregorian.gregorian_fixed", "Invalid intMonth: " & .intMonth)
			' BCE years are passed as 1 - year, so 1 BCE becomes year 0, which counts as leap and
			' allows 29 February.
			If .intDateOfMonth < 1 Or .intDateOfMonth > DaysInGregorianMonth(.intMonth, CShort(If(.blnCE, .intYear, 1 - .intYear)), blnValid) Then Err.Raise(vbObjectError + 1, "cGregorian.gregorian_fixed", "Invalid intDateOfMonth: " & .intDateOfMonth)
			
			' DaysInGregorianMonth may have cleared blnValid and shown its own message; stop
			' before caching anything.
			If Not blnValid Then Exit Function
			
			' The cache starts zeroed, but month 0 is rejected above, so the empty cache never
			' produces a false hit.
			If gregoriancopy.intDateOfMonth = .intDateOfMonth And gregoriancopy.intMonth = .intMonth And gregoriancopy.intYear = .intYear And gregoriancopy.blnCE = .blnCE Then
				lngResult = lngresultcopy
			Else
				Dim inty As Integer ' intY is gregorian year, may be negative: there is no 0 CE
				If Not .blnCE Then
					inty = -.intYear + 1
				Else
					inty = .intYear
				End If
				' Days in whole earlier years plus leap days, then (367 * month - 362) \ 12 counts
				' earlier months as if February had 30 days. For 1 March 1 CE: 0 + (1101 - 362) \
				' 12 = 61, plus day 1 gives 62.
				lngResult = GregorianEpoch - 1 + 365 * (inty - 1) + Int(((inty - 1) / 4)) - Int(((inty - 1) / 100)) + Int(((inty - 1) / 400)) + Int(((367 * .intMonth) - 362) / 12) + .intDateOfMonth
				
				' Undo the 30-day February: subtract 1 in a leap year or 2 otherwise, so 62
				' becomes 60 for 1 March 1 CE (31 + 28 + 1).
				If (.intMonth > 2 And GregorianLeapYear(inty)) Then
					lngResult = lngResult - 1
				ElseIf .intMonth > 2 Then 
					lngResult = lngResult - 2
				End If
				
				gregoriancopy.blnCE = .blnCE
				gregoriancopy.intDateOfMonth = .intDateOfMonth
				gregoriancopy.intMonth = .intMonth
				gregoriancopy.intYear = .intYear
				lngresultcopy = lngResult
			End If
			gregorian_fixed = lngResult
			' The return value is set before this check, so on failure the caller still gets the
			' number but with blnValid False.
			If System.Math.Abs(lngResult) > 10592252 Then Err.Raise(vbObjectError + 1, "cGregorian.gregorian_fixed", "Magnitude of gregorian_fixed too large: " & lngResult)
		End With
		Exit Function
		
err_: 
		' Own validation errors are reported and turned into blnValid = False; anything else is
		' logged and raised again with the same number.
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
	
	Function fixed_gregorianYear(ByRef lngDate As Integer, ByRef blnValid As Boolean) As Integer
		Static fixed_GregorianYearToFixdate As Double
		Static fixed_GregorianYearToGregorianYear As Integer
		Dim intResult As Integer
		Dim intTemp As Integer
		Dim d1 As Short
		Dim dcent As Short
		Dim d4cent As Short
		Dim d4yr As Short

		On Error GoTo err_

		blnValid = True

		If Math.Abs(lngDate) > 10592252 Then Err.Raise(vbObjectError + 1, "cGregorian.fixed_GregorianYear", "Magnitude of lngDate too large: " & lngDate)

		' Nothing for an Integer is 0, so day 0 skips the cache, whose Static value also starts at
		' 0.
		If lngDate <> Nothing And fixed_GregorianYearToFixdate = lngDate Then
			fixed_gregorianYear = fixed_GregorianYearToGregorianYear
			Exit Function
		End If

		' Splits the days since the epoch into 400-year cycles of 146097 days, 100-year cycles of
		' 36524, 4-year cycles of 1461 and single years of 365. Int floors, so negative day counts
		' fall into earlier cycles.
		intTemp = lngDate - 1
		d4cent = Int(intTemp / 146097)
		intTemp = MyMod(intTemp, 146097)
		dcent = Int(intTemp / 36524)
		intTemp = MyMod(intTemp, 36524)
		d4yr = Int(intTemp / 1461)
		intTemp = MyMod(intTemp, 1461)
		d1 = Int(intTemp / 365)
		intResult = 400.0 * d4cent + 100 * dcent + 4 * d4yr + d1
		' The year is the count of complete years plus one, except on the last day of a 4-year or
		' 400-year cycle, where d1 or dcent reaches 4. Day 1461 gives d1 = 4 and year 4, not 5.
		If d1 < 4 And dcent < 4 Then intResult = intResult + 1

		fixed_GregorianYearToFixdate = lngDate
		fixed_GregorianYearToGregorianYear = intResult
		fixed_gregorianYear = intResult
		If System.Math.Abs(intResult) > 32765 Then Err.Raise(vbObjectError + 1, "cGregorian.fixed_gregorianYear", "Magnitude of fixed_gregorianYear too large: " & intResult)
		Exit Function
		
err_: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
	
	Friend Sub fixed_gregorian(ByRef lngDate As Integer, ByRef udtDateOut As MyDate, ByRef blnValid As Boolean)
		Static fixed_gregorianToFixDate As Double
		Static fixed_gregorianToGregorian As MyDate
		Dim shftmo As Short
		Dim shftdo As Integer
		Dim y As Integer

		On Error GoTo err_

		blnValid = True

		If Math.Abs(lngDate) > 10592252 Then Err.Raise(vbObjectError + 1, "cGregorian.fixed_gregorian", "Magnitude of lngDate too large: " & lngDate)

		udtDateOut.enmDateType = DateType.gregorian

		' As in fixed_gregorianYear, day 0 never uses the cache.
		If fixed_gregorianToFixDate = lngDate And lngDate <> Nothing Then
			udtDateOut.intDateOfMonth = fixed_gregorianToGregorian.intDateOfMonth
			udtDateOut.intMonth = fixed_gregorianToGregorian.intMonth
			udtDateOut.intYear = fixed_gregorianToGregorian.intYear
			udtDateOut.blnCE = fixed_gregorianToGregorian.blnCE
		Else
			' Uses the year alone, then measures the day's offset from 1 January of that year
			' (shftdo, 0 for 1 January).
			y = fixed_gregorianYear(lngDate, blnValid)
			If Not blnValid Then Exit Sub
			'date for month 1, day 1 of year
			udtDateOut.blnCE = True
			udtDateOut.intYear = y
			udtDateOut.intMonth = 1
			udtDateOut.intDateOfMonth = 1
			shftdo = lngDate - gregorian_fixed(udtDateOut, blnValid)
			If Not blnValid Then Exit Sub
			udtDateOut.intMonth = 3
			' shftmo mirrors the February correction in gregorian_fixed: 0 before 1 March, else 1
			' in a leap year or 2 otherwise. A failure here clears blnValid, which is tested after
			' the branch.
			If lngDate < gregorian_fixed(udtDateOut, blnValid) Then
				shftmo = 0
			Else
				If GregorianLeapYear(udtDateOut.intYear) Then
					shftmo = 1
				Else
					shftmo = 2
				End If
			End If
			If Not blnValid Then Exit Sub
			' Inverts the month formula of gregorian_fixed. For day 60 in year 1: shftdo 59,
			' shftmo 2, (12 * 61 + 373) / 367 = 3.01, so March.
			udtDateOut.intMonth = Int((12 * (shftdo + shftmo) + 373) / 367)
			If udtDateOut.intMonth < 1 Or udtDateOut.intMonth > 12 Then Err.Raise(vbObjectError + 1, "cGregorian.fixed_gregorian", "Invalid udtDateOut.intMonth: " & udtDateOut.intMonth)
			' udtDateOut still holds day 1, so this is the distance from the first of the found
			' month plus one; for day 60 that is 60 - 60 + 1 = 1.
			udtDateOut.intDateOfMonth = Int(lngDate - gregorian_fixed(udtDateOut, blnValid) + 1)
			If Not blnValid Then Exit Sub
			If udtDateOut.intDateOfMonth < 1 Or udtDateOut.intDateOfMonth > DaysInGregorianMonth(udtDateOut.intMonth, udtDateOut.intYear, blnValid) Then Err.Raise(vbObjectError + 1, "cGregorian.fixed_gregorian", "Invalid udtDateOut.intDateOfMonth: " & udtDateOut.intDateOfMonth)
			If Not blnValid Then Exit Sub
			fixed_gregorianToFixDate = lngDate
			fixed_gregorianToGregorian.intDateOfMonth = udtDateOut.intDateOfMonth
			fixed_gregorianToGregorian.intMonth = udtDateOut.intMonth
			fixed_gregorianToGregorian.intYear = udtDateOut.intYear
			fixed_gregorianToGregorian.blnCE = udtDateOut.blnCE
		End If


		Exit Sub

err_: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Sub
	
	Friend Function MonthName_Renamed(ByRef intMonth As Short) As String
		
		Static intSaved As Short
		Static saved_Renamed As String

		MonthName_Renamed = Nothing

		On Error GoTo err_


		' Returns the previous string when the same month is asked for again.
		If intMonth = intSaved Then
			MonthName_Renamed = saved_Renamed
			Exit Function
		End If

		' Consecutive months sit two entries apart in strTexts, offset by intLanguage; month 1
		' with intLanguage 0 reads entry 224.
		MonthName_Renamed = strTexts(110 + (56 + intMonth) * 2 + intLanguage)

		intSaved = intMonth
		saved_Renamed = MonthName_Renamed
		Exit Function

err_: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
		Else
			Debug.Print(TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
	
	''' <summary>
	''' Returns 0 with blnValid False for a month outside 1 to 12; intYear uses the same signed
	''' count as GregorianLeapYear.
	''' </summary>
	Friend Function DaysInGregorianMonth(ByRef intMonth As Short, ByRef intYear As Short, ByRef blnValid As Boolean) As Short
		On Error GoTo err_

		blnValid = True

		If intMonth < 1 Or intMonth > 12 Then Err.Raise(vbObjectError + 1, "cGregorian.DaysInGregorianMonth", "Invalid intMonth: " & intMonth)
		If intMonth = 4 Or intMonth = 6 Or intMonth = 9 Or intMonth = 11 Then
			DaysInGregorianMonth = 30
		ElseIf intMonth = 2 Then 
			If GregorianLeapYear(intYear) Then
				DaysInGregorianMonth = 29
			Else
				DaysInGregorianMonth = 28
			End If
		Else
			DaysInGregorianMonth = 31
		End If
		
		Exit Function
		
err_: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
	
	''' <summary>
	''' Returns 1 if dblDate falls after the rule date, 0 on it and -1 before it. The rule is the
	''' first intDayOfWeek on or after a start day in intMonth: the exact date for intWeekNo 0, week
	''' n starting at intDateOfMonth + 7(n - 1) for 1 to 4, or the last 7 days of the month for 5.
	''' </summary>
	Friend Function BeforeOnAfter(ByRef intDayOfWeek As Short, ByRef intDateOfMonth As Short, ByRef intWeekNo As Short, ByRef intMonth As Short, ByRef dblDate As Double, ByRef blnValid As Boolean) As Short
		Dim intTempDateOfMonth As Short
		Dim intPreviousDoM As Short
		Dim intPreviousMonth As Short
		Dim udt As MyDate

		On Error GoTo err_
		blnValid = True
		
		If System.Math.Abs(dblDate) > 10592252 Then Err.Raise(vbObjectError + 1, "cGregorian.BeforeOnAfter", "Magnitude of dblDate too large: " & dblDate)
		If intDayOfWeek < 0 Or intDayOfWeek > 6 Then Err.Raise(vbObjectError + 1, "cGregorian.BeforeOnAfter", "Invalid intDayOfWeek: " & intDayOfWeek)
		If intMonth < 1 Or intMonth > 12 Then Err.Raise(vbObjectError + 1, "cGregorian.BeforeOnAfter", "Invalid intMonth: " & intMonth)
		' 29 February is accepted here without a leap-year check; the branch below lets it roll
		' into March.
		If intDateOfMonth < 1 Or intDateOfMonth > 31 Or (intDateOfMonth = 31 And (intMonth = 2 Or intMonth = 4 Or intMonth = 6 Or intMonth = 9 Or intMonth = 11)) Or (intDateOfMonth = 30 And intMonth = 2) Then
			Err.Raise(vbObjectError + 1, "cGregorian.BeforeOnAfter", "Invalid intDateOfMonth: " & intDateOfMonth)
		End If
		If intWeekNo < 0 Or intWeekNo > 5 Then Err.Raise(vbObjectError + 1, "cGregorian.BeforeOnAfter", "Invalid intWeekNo: " & intWeekNo)
		
		fixed_gregorian(Int(dblDate), udt, blnValid)
		If Not blnValid Then Exit Function
		
		' When the rule starts in the last six days of the previous month, the chosen weekday can
		' land in the month of dblDate, so the target is counted relative to the current month;
		' intWeekNo is not used here.
		If intMonth = udt.intMonth - 1 And intDateOfMonth > DaysInGregorianMonth(intMonth, udt.intYear, blnValid) - 6 Then
			If Not blnValid Then Exit Function
			intTempDateOfMonth = intDateOfMonth - DaysInGregorianMonth(intMonth, udt.intYear, blnValid)
			If Not blnValid Then Exit Function
			intPreviousDoM = udt.intDateOfMonth
			intPreviousMonth = udt.intMonth
			' A positive value occurs only when intDateOfMonth exceeds that month's length, such
			' as 29 February in a common year, which becomes that day of the current month.
			If intTempDateOfMonth > 0 Then 'further month added to previous month
				udt.intDateOfMonth = intTempDateOfMonth
			Else
				udt.intDateOfMonth = intTempDateOfMonth + DaysInGregorianMonth(intMonth, udt.intYear, blnValid)
				udt.intMonth = udt.intMonth - 1
			End If
			' The weekday offset moves the target forward. Example: start 28 March gives -3; if
			' the weekday is 5 days later, the target is 2, meaning 2 April.
			intTempDateOfMonth = intTempDateOfMonth + MyMod(intDayOfWeek - fixed_DayOfWeek(gregorian_fixed(udt, blnValid)), 7)
			udt.intDateOfMonth = intPreviousDoM
			udt.intMonth = intPreviousMonth
			If udt.intDateOfMonth > intTempDateOfMonth Then
				BeforeOnAfter = 1
			ElseIf udt.intDateOfMonth = intTempDateOfMonth Then 
				BeforeOnAfter = 0
			Else
				BeforeOnAfter = -1
			End If
		ElseIf intMonth > udt.intMonth Then 
			BeforeOnAfter = -1
			Exit Function
		ElseIf intMonth < udt.intMonth Then 
			BeforeOnAfter = 1
			Exit Function
		Else
			If intWeekNo = 0 Then
				intTempDateOfMonth = intDateOfMonth
			ElseIf intWeekNo = 5 Then 
				intTempDateOfMonth = DaysInGregorianMonth(udt.intMonth, udt.intYear, blnValid) - 6
				If Not blnValid Then Exit Function
			Else
				intTempDateOfMonth = intDateOfMonth + 7 * (intWeekNo - 1)
			End If
			If intWeekNo > 0 Then
				intPreviousDoM = udt.intDateOfMonth
				udt.intDateOfMonth = intTempDateOfMonth
				' Moves the start day forward by 0 to 6 days to the wanted weekday, taking the day
				' count from frmDate.EvaluateDate.
				intTempDateOfMonth = intTempDateOfMonth + MyMod(intDayOfWeek - fixed_DayOfWeek(frmDate.EvaluateDate(udt, blnValid)), 7)
				If Not blnValid Then Exit Function
				udt.intDateOfMonth = intPreviousDoM
			End If
			' Both sides are now days of the same month, so comparing them orders the dates.
			If udt.intDateOfMonth > intTempDateOfMonth Then
				BeforeOnAfter = 1
			ElseIf udt.intDateOfMonth = intTempDateOfMonth Then 
				BeforeOnAfter = 0
			Else
				BeforeOnAfter = -1
			End If
		End If
		Exit Function
		
err_: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
	
	''' <summary>
	''' Assumes MyMod returns 0 to 6 for any sign; day 1 gives 1, so 0 is Sunday.
	''' </summary>
	Function fixed_DayOfWeek(ByRef dblDate As Double) As Short
		fixed_DayOfWeek = MyMod(Int(dblDate), 7)
	End Function
End Class
