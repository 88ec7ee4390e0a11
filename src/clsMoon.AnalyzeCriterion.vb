' Fits a sighting-visibility criterion from observations and checks it against recorded sightings,
' reporting the results in message boxes. AnalyzeCriterion reads limsightings.txt into three
' sections (each one filtered by ReadCriterionSection) and turns each section into darkness and
' brightness terms through ProcessCriterionData. It then bisects for the factor at which
' Get2PntCriterion's two-point slope is zero. With that factor it finds a lower and an upper limit
' and scales each valid row of Sightings.txt into a visibility parameter between them, then
' regresses that parameter on the Sun's topocentric altitude. Dates, times and locations pass
' through shared state (udtLocation, udtDate, dblDate, dblTime) that the frmDate, frmTime and
' frmLocation calls set before Criterion reads it.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsMoon
	
	Friend Sub AnalyzeCriterion()
		'-----------------------------------------------------------------------
		'  Analyzes the sightings by statistical linear regression.
		' Sets up the limiting magnitude criterion and uses this fitted function
		'   to calculate the visibility parameter for every sighting and then
		'   determines the regression coefficients.
		'-----------------------------------------------------------------------
		' Called by  Menu
		' Calls  SetCriterion, ReadCriterionSection, ProcessCriterionData,
		'    Get2PntCriterion, GetPositionFromName, EvaluateLoc, DateFromString,
		'    TimeFromString, EvaluateDate, EvaluateTime, TrueHBody, Criterion, Regress
		' First written Updated 2007 Jan 26
		' 2003 Jan 26 - split ReadCriterion into 3 seperate subs for each section
		'-----------------------------------------------------------------------
		Dim dblFactor(2) As Double
		Dim Hb(2) As Double
		Dim udtCriterion As New clsHBody
		On Error GoTo ErrRtn
		Dim blnValid As Boolean
		Dim blnCriterionDatevalid As Boolean
		Dim udtCriterionOptions As Main.CriterionOptions
		Dim udtSunData As Main.HBody
		Dim udtSighting() As Main.Sighting
		Dim UDTOptical() As Main.Sighting
		Dim udtEND() As Main.Sighting
		Dim intNNotSeen As Short
		Dim intNOptical As Short
		Dim intNEND As Short
		Dim intNVisD As Short
		Dim intNVisB As Short
		Dim intHour As Short
		Dim dblDarkness() As Double
		Dim dblBrightness() As Double
		Dim dblOpticalV() As Double
		Dim dblOpticalQ() As Double
		Dim dblV() As Double
		Dim dblQ() As Double
		Dim dblVisParamAll() As Double
		Dim dblVisParam() As Double
		Dim dblHs() As Double
		Dim dblAltTopo() As Double
		Dim dblWidth As Double
		Dim dblOpticalH0 As Double
		Dim dblhardDarknessFnOpticalmV As Double
		Dim dblDarknessO As Double
		Dim dblDarkhLMag As Double
		Dim dblDate As Double
		Dim intDate As Integer
		Dim dblSumAlt As Double
		Dim dblSumAltVisParam As Double
		Dim dblSumVisParam As Double
		Dim dblSumVisParam2 As Double
		Dim dblSlope As Double
		Dim dblOffset As Double
		Dim dblCorrCoef As Double
		Dim dblSD As Double
		Dim dblC As Double
		Dim Iz As Short
		Dim NValid As Short
		Dim CriterionLine As Integer
		Dim intIndex As Integer
		' Holds every comma-separated field read from both input files as one flat array, with a
		' stride of 4 fields per row for limsightings.txt and 23 for Sightings.txt.
		Dim strCriterionData(3) As String
		' Counts rows read; it is not reset between the two files, so the Sightings.txt rows are
		' numbered on from the limsightings.txt count.
		Dim intNRows As Short = 0
		
		'-----------------------------------------------------------------------
		If Not My.Computer.FileSystem.FileExists("limsightings.txt") Then
			' Raised inside the On Error scope, so it goes straight to ErrRtn, which shows its
			' source and description.
			Err.Raise(vbObjectError + 1, "clsMoon.AnalyzeSightings", "limsightings.txt not found")
		End If
		FileOpen(2, "limsightings.txt", OpenMode.Input, OpenAccess.Read)
		Do While Not EOF(2)
			' Grows the array by one 4-field row before reading, so a row cut short at end of file
			' leaves its remaining fields unset.
			ReDim Preserve strCriterionData(4 * (intNRows + 1) - 1)
			For Iz = 0 To 3
				If Not EOF(2) Then
					Input(2, strCriterionData(4 * intNRows + Iz))
				End If
			Next Iz
			intNRows = intNRows + 1
		Loop 
		FileClose(2)
		If Left(strCriterionData(0), 4) <> "Seen" Then
			MsgBox("limsightings should start with ""Seen""")
		End If
		
		' The parenthesised False is passed by value, so SetCriterion cannot change it.
		SetCriterion(udtCriterionOptions, blnValid, (False))
		
		' Starting at row 1 skips the "Seen" header row; each ReadCriterionSection call leaves Iz
		' just past the marker row it stopped on, so the three calls read consecutive sections.
		Iz = 1
		ReDim udtSighting(0)
		ReDim UDTOptical(0)
		ReDim udtEND(0)
		ReDim dblDarkness(0)
		ReDim dblBrightness(0)
		ReDim dblVisParamAll(0)
		ReDim dblVisParam(0)
		ReDim dblHs(0)
		ReadCriterionSection(Iz, udtSighting, intNRows, "Not Seen", _
			intNNotSeen, udtCriterionOptions, strCriterionData)
		ReadCriterionSection(Iz, UDTOptical, intNRows, "Optical", _
			intNOptical, udtCriterionOptions, strCriterionData)
		ReadCriterionSection(Iz, udtEND, intNRows, "End", _
			intNEND, udtCriterionOptions, strCriterionData)
		ProcessCriterionData(dblDarkness, dblBrightness, intNNotSeen, udtSighting, _
			udtCriterionOptions, dblVisParamAll, dblVisParam, dblHs)
		
		' Brightness options 3 and 4 search factors from 0 to 100; every other option, including
		' 6, searches 0 to 2.
		If udtCriterionOptions.intBrightness > 2 And udtCriterionOptions.intBrightness < 5 Then
			dblWidth = 100
			dblOpticalH0 = 0
		Else
			If udtCriterionOptions.intBrightness = 6 Then
				dblOpticalH0 = 0
				dblWidth = 2
			Else
				dblWidth = 2
				dblOpticalH0 = 0
			End If
		End If
		' Evaluates the two-point slope at the low end, middle and high end of the search
		' interval.
		dblFactor(0) = Get2PntCriterion(dblDarkness, dblBrightness, intNNotSeen, dblOpticalH0, udtCriterionOptions)
		dblFactor(1) = Get2PntCriterion(dblDarkness, dblBrightness, intNNotSeen, dblOpticalH0 + 0.5 * dblWidth, udtCriterionOptions)
		dblFactor(2) = Get2PntCriterion(dblDarkness, dblBrightness, intNNotSeen, dblOpticalH0 + dblWidth, udtCriterionOptions)
		' Bisection needs a sign change, with a non-positive slope at the low end and a
		' non-negative one at the high end; only a warning is shown and the search still runs.
		If dblFactor(0) > 0 Or dblFactor(2) < 0 Then
			MsgBox("Error range not valid")
		End If
		' Halves the interval until it is at most 1e-6 wide: 21 halvings for a width of 2 (2/2^21
		' ≈ 9.5e-7) and 27 for 100.
		Do While dblWidth > 0.000001
			' A positive midpoint slope puts the zero in the lower half, so the upper bound moves
			' down; otherwise the lower bound moves up to the midpoint.
			If dblFactor(1) > 0 Then
				dblFactor(2) = dblFactor(1)
			Else
				dblOpticalH0 = dblOpticalH0 + 0.5 * dblWidth
				dblFactor(0) = dblFactor(1)
			End If
			dblWidth = 0.5 * dblWidth
			dblFactor(1) = Get2PntCriterion(dblDarkness, dblBrightness, intNNotSeen, dblOpticalH0 + 0.5 * dblWidth, udtCriterionOptions)
		Loop 
		' Takes the midpoint of the final interval as the fitted factor.
		dblOpticalH0 = dblOpticalH0 + 0.5 * dblWidth
		' The lower limit is the minimum of darkness + factor × brightness over the first section;
		' it needs at least one row, since element 0 seeds it.
		dblhardDarknessFnOpticalmV = dblDarkness(0) + dblOpticalH0 * dblBrightness(0)
		For Iz = 1 To intNNotSeen - 1
			If dblDarkness(Iz) + dblOpticalH0 * dblBrightness(Iz) < dblhardDarknessFnOpticalmV Then
				dblhardDarknessFnOpticalmV = dblDarkness(Iz) + dblOpticalH0 * dblBrightness(Iz)
			End If
		Next Iz
		ReDim dblOpticalV(0)
		ReDim dblOpticalQ(0)
		ReDim dblV(0)
		ReDim dblQ(0)
		' ProcessCriterionData also resizes and overwrites dblVisParamAll, dblVisParam and dblHs
		' on every call, so those arrays hold only the last section's values.
		ProcessCriterionData(dblOpticalV, dblOpticalQ, intNOptical, UDTOptical, _
			udtCriterionOptions, dblVisParamAll, dblVisParam, dblHs)
		' The upper limit is the maximum combined value over the Optical section.
		dblDarknessO = (dblOpticalV(0) + dblOpticalH0 * dblOpticalQ(0))
		For Iz = 1 To intNOptical - 1
			If dblOpticalV(Iz) + dblOpticalH0 * dblOpticalQ(Iz) > dblDarknessO Then
				dblDarknessO = dblOpticalV(Iz) + dblOpticalH0 * dblOpticalQ(Iz)
			End If
		Next Iz
		' Determine intNEND range
		ProcessCriterionData(dblV, dblQ, intNEND, udtEND, _
			udtCriterionOptions, dblVisParamAll, dblVisParam, dblHs)
		
		' Determine hard limiting magnitude
		dblDarkhLMag = dblV(0) + dblOpticalH0 * dblQ(0)
		' dblDarkhLMag is the minimum combined value over the End section; it is only reported,
		' scaled between the two limits, in the final message.
		For Iz = 1 To intNEND - 1
			If dblV(Iz) + dblOpticalH0 * dblQ(Iz) < dblDarkhLMag Then
				dblDarkhLMag = dblV(Iz) + dblOpticalH0 * dblQ(Iz)
			End If
		Next Iz

		' Read the sightings data from Sightings.txt
		FileOpen(2, "Sightings.txt", OpenMode.Input, OpenAccess.Read)
		' Each Sightings.txt row is read as 23 fields, the same way the 4-field rows were read
		' above.
		Do While Not EOF(2)
			ReDim Preserve strCriterionData(23 * (intNRows + 1) - 1)
			For Iz = 0 To 22
				If Not EOF(2) Then
					Input(2, strCriterionData(23 * intNRows + Iz))
				End If
			Next 
			intNRows = intNRows + 1
		Loop 
		FileClose(2)
		
		dblSumVisParam2 = 0
		dblSumVisParam = 0
		dblSumAlt = 0
		dblSumAltVisParam = 0
		Iz = 0
		ReDim dblVisParam(0)
		ReDim dblAltTopo(0)
		' Iz now counts accepted sightings and indexes the per-sighting arrays, while
		' CriterionLine walks every stored row.
		NValid = intNRows
		For CriterionLine = 0 To NValid - 1
			intIndex = 23 * CriterionLine
			' A row is used only if field 10 is "Y", field 11 (the time text) is not empty, field
			' 12 is "Y" and fields 13 and 14 are "N".
			blnCriterionDatevalid = (strCriterionData(intIndex + 10) = "Y" And strCriterionData(intIndex + 11) <> "" And strCriterionData(intIndex + 12) = "Y" And strCriterionData(intIndex + 13) = "N" _
				And strCriterionData(intIndex + 14) = "N")
			If blnCriterionDatevalid Then
				' Fields 3 to 5 name the location; the result is written into the shared
				' udtLocation.
				frmLocation.GetPositionFromName(strCriterionData(intIndex + 3), _
					strCriterionData(intIndex + 4), strCriterionData(intIndex + 5), blnValid, udtLocation, (False))
				frmLocation.EvaluateLoc(udtLocation)
				' Following is for a specific comparison of results for publication
				If udtCriterionOptions.intDarkness < 2 And (System.Math.Abs(udtLocation.dblLatitude) < 29 _
					Or System.Math.Abs(udtLocation.dblLatitude) > 35) Then
					' For darkness options below 2, keeps only latitudes with magnitude from 29 to
					' 35 inclusive; ReadCriterionSection's band for the same options excludes the
					' two end values.
					blnCriterionDatevalid = False
				End If
			End If
			
			If blnCriterionDatevalid Then
				' Field 7 holds the date; fields 11 and 8 go to the time parser.
				frmDate.DateFromString(strCriterionData(intIndex + 7), blnValid)
				frmTime.TimeFromString(strCriterionData(intIndex + 11), _
					strCriterionData(intIndex + 8), intHour, blnValid)
				' Recalculate ToDate
				dblDate = frmDate.EvaluateDate(udtDate, blnValid)
				' The date is shifted by half a day before being converted to the integer date
				' that Criterion takes.
				intDate = frmDate.ToLngDate(dblDate + 0.5, blnValid)
				frmTime.EvaluateTime(blnValid)
				
				' Get the Sun's equatorial parameters
				udtCriterion.TrueHBody("Sun", dblDate + dblTime, udtSunData, blnValid)
				' Grows all four per-sighting arrays by one element so that index Iz exists before
				' Criterion writes into it.
				ReDim Preserve dblVisParam(Iz)
				ReDim Preserve dblAltTopo(Iz)
				ReDim Preserve dblV(Iz)
				ReDim Preserve dblQ(Iz)
				' dblVisParamAll(0) and dblHs(0) only receive Criterion's unused outputs here and
				' are overwritten for each sighting.
				Criterion( _
					intDate, _
					dblV(Iz), _
					intNVisD, _
					intNVisB, _
					dblQ(Iz), _
					udtCriterionOptions, _
					dblVisParamAll(0), _
					dblVisParam(Iz), _
					dblHs(0), _
					blnValid, _
					0, _
					0)
				' Applies the same square-root transform of the brightness term that
				' ProcessCriterionData applies for options 3 and 4, so the factor fitted on those
				' terms still applies.
				If udtCriterionOptions.intBrightness = 3 Or udtCriterionOptions.intBrightness = 4 Then
					dblQ(Iz) = System.Math.Sqrt(dblQ(Iz))
				End If
				dblVisParam(Iz) = dblV(Iz) + dblOpticalH0 * dblQ(Iz)
				
				' Rescales between the two limits. For example, with a lower limit of 2 and an
				' upper of 6, a combined value of 4 gives 0.5; the lower limit maps to 0 and the
				' upper to 1.
				dblVisParam(Iz) = (dblVisParam(Iz) - dblhardDarknessFnOpticalmV) / _
					(dblDarknessO - dblhardDarknessFnOpticalmV)
				dblAltTopo(Iz) = udtSunData.AltTopo
				Iz = Iz + 1
			End If
		Next CriterionLine
		' Regresses the scaled visibility parameter against Sun altitude over the Iz accepted
		' sightings.
		Regress(dblVisParam, dblAltTopo, Iz, dblOffset, dblSlope, dblSD, _
			dblCorrCoef, dblC)
		MsgBox("Factor" & dblOpticalH0 & vbCrLf & _
			   "Optical" & (dblDarkhLMag - dblhardDarknessFnOpticalmV) / (dblDarknessO - dblhardDarknessFnOpticalmV) & vbCrLf & _
			   "Low limit" & dblhardDarknessFnOpticalmV & vbCrLf & _
			   "Range" & dblDarknessO - dblhardDarknessFnOpticalmV & vbCrLf & _
			   "Offset " & dblOffset & vbCrLf & _
			   "Slope " & dblSlope & vbCrLf & _
			   "SD " & dblSD)

		Exit Sub
		
ErrRtn: 
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
		ElseIf Err.Number = 53 Then 
			MsgBox("Error in AnalyzeSightings " & Err.Description & vbCrLf & "File containing data is missing.")
		ElseIf Err.Number = 70 Then 
			MsgBox("Error in AnalyzeSightings " & Err.Description & vbCrLf & "Output.txt file is in use by another application. Close the file and try again.")
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
			' Any other error is printed to the debug output and re-raised to the caller.
			Err.Raise(Err.Number)
		End If
	End Sub

	''' <summary>
	''' Reads rows from intLineCount up to the next row whose first field begins with strEndString,
	''' or up to intNRows. Each row's four fields (date text, longitude, latitude, height) become
	''' one Sighting. Rows are kept only if the darkness option is above 1 or the latitude lies
	''' strictly between 29 and 35. Skipped rows are still consumed. The marker row is stepped over
	''' on exit, and intNValid returns the number of rows kept.
	''' </summary>
	Friend Sub ReadCriterionSection( _
		ByRef intLineCount As Short, _
		ByRef udtSighting() As Main.Sighting, _
		ByRef intNRows As Short, _
		ByRef strEndString As String, _
		ByRef intNValid As Short, _
		ByRef udtMyCriterion As Main.CriterionOptions, _
		ByRef strEntry() As String)
		'-----------------------------------------------------------------------
		' Collects observation information from limsightings.txt and
		'   stores it in arrays.
		'-----------------------------------------------------------------------
		' Called by  AnalyzeCriterion
		' Calls  None
		' First written Updated 2007 Jan 05
		'-----------------------------------------------------------------------
		'-----------------------------------------------------------------------
		intNValid = 0

		Do While Left(strEntry(4 * intLineCount), Len(strEndString)) <> strEndString _
			And intLineCount < intNRows
			' The latitude field is text, so with Option Strict Off it is converted to a number
			' for these comparisons.
			If udtMyCriterion.intDarkness > 1 Or _
				(strEntry(4 * intLineCount + 2) > 29 And strEntry(4 * intLineCount + 2) < 35) Then
				intNValid = intNValid + 1
				ReDim Preserve udtSighting(intNValid - 1)
				' The date text is cut by position: year from characters 1–4, month from 6–7 and
				' day from 9–10, so any single separator at positions 5 and 8 works.
				udtSighting(intNValid - 1).Year_Renamed = Left(strEntry(4 * intLineCount), 4)
				udtSighting(intNValid - 1).Month_Renamed = Mid(strEntry(4 * intLineCount), 6, 2)
				udtSighting(intNValid - 1).Day_Renamed = Mid(strEntry(4 * intLineCount), 9, 2)
				udtSighting(intNValid - 1).Longitude = strEntry(4 * intLineCount + 1)
				udtSighting(intNValid - 1).Latitude = strEntry(4 * intLineCount + 2)
				udtSighting(intNValid - 1).Height = strEntry(4 * intLineCount + 3)
			End If

			intLineCount = intLineCount + 1
		Loop

		' Steps past the marker row so that the next section starts on its first data row.
		intLineCount = intLineCount + 1

	End Sub

	''' <summary>
	''' For each of the first intNData sightings, builds a day/month/year string and evaluates it
	''' into the shared date. It also loads the shared udtLocation and calls Criterion. Criterion's
	''' first and fifth outputs go to dblDarkness and dblBrightness, and its remaining outputs fill
	''' dblV, dblQ and dblHS. All five output arrays are first resized to exactly intNData elements,
	''' which discards their previous contents.
	''' </summary>
	Friend Sub ProcessCriterionData( _
				ByRef dblDarkness() As Double, ByRef dblBrightness() As Double, ByRef intNData As Short, ByRef udtSighting() As Main.Sighting, ByRef udtMyCriterion As Main.CriterionOptions, ByRef dblV() As Double, ByRef dblQ() As Double, ByRef dblHS() As Double)
		'-----------------------------------------------------------------------
		' Calculates the criterion parameters for each sighting at the
		'   sighting's date and location
		'-----------------------------------------------------------------------
		' Called by  AnalyzeCriterion
		' Calls  DateFromString, EvaluateDate, ToLngDate, EvaluateLoc, Criterion
		' First written Updated 2007 Jan 05
		'-----------------------------------------------------------------------
		Dim intNVisD As Short
		Dim intNVisB As Short
		Dim intDate As Integer
		Dim blnCriterionDatevalid As Boolean
		Dim i As Short

		ReDim dblDarkness(intNData - 1)
		ReDim dblBrightness(intNData - 1)
		ReDim dblV(intNData - 1)
		ReDim dblQ(intNData - 1)
		ReDim dblHS(intNData - 1)

		For i = 0 To intNData - 1
			frmDate.DateFromString(udtSighting(i).Day_Renamed & "/" & udtSighting(i).Month_Renamed & "/" & udtSighting(i).Year_Renamed, blnCriterionDatevalid)
			dblDate = frmDate.EvaluateDate(udtDate, blnCriterionDatevalid)
			intDate = frmDate.ToLngDate(dblDate + 0.5, blnCriterionDatevalid)
			'Get the necessary parameters
			udtLocation.blnNameValid = (False)
			udtLocation.dblLongitude = udtSighting(i).Longitude
			udtLocation.dblLatitude = udtSighting(i).Latitude
			udtLocation.dblHeight = udtSighting(i).Height
			frmLocation.EvaluateLoc(udtLocation)
			Criterion( _
						intDate, _
						dblDarkness(i), _
						intNVisD, _
						intNVisB, _
						dblBrightness(i), _
						udtMyCriterion, _
						dblV(i), _
						dblQ(i), _
						dblHS(i), _
						blnCriterionDatevalid, _
						0, _
						0)
			' Brightness options 3 and 4 use the square root of the brightness term.
			If udtMyCriterion.intBrightness > 2 And udtMyCriterion.intBrightness < 5 Then dblBrightness(i) = System.Math.Sqrt(dblBrightness(i))
		Next i
		
	End Sub

	''' <summary>
	''' Finds the brightness range, then takes two points. In the faintest third (brightness at most
	''' (2·min+max)/3) and in the brightest third (at least (min+2·max)/3), it picks the point with
	''' the lowest darkness + dblFactor × brightness. It returns the slope between those two points.
	''' With a brightness range of 0 to 3, for example, the cut-offs are 1 and 2. If every
	''' brightness value is equal, both points share a brightness and the Double division gives NaN
	''' or an infinity.
	''' </summary>
	Friend Function Get2PntCriterion( _
		ByRef dblDarkness() As Double, _
		ByRef dblBrightness() As Double, _
		ByRef intN As Short, _
		ByRef dblFactor As Double, _
		ByRef udtMyCriterion As Main.CriterionOptions) As Double
		'-----------------------------------------------------------------------
		' The Criterion fit is performed by using two points: the sighting with
		'   the lowest combined value in the faintest third and in the brightest
		'   third of the brightness range. Returns the slope between them.
		'-----------------------------------------------------------------------
		' Called by  AnalyzeCriterion
		' Calls  none
		' First written Updated 2007 Jan 05
		'-----------------------------------------------------------------------
		Dim i As Short, Vp(1), Vmax, Vmin, Ptot(1) As Double
		Vmin = dblBrightness(0)
		Vmax = Vmin

		For i = 1 To intN - 1
			If dblBrightness(i) > Vmax Then
				Vmax = dblBrightness(i)
			ElseIf dblBrightness(i) < Vmin Then
				Vmin = dblBrightness(i)
			End If
		Next i

		i = 0
		' Finds the first index in the lower third to seed the minimum search; it always stops,
		' because the minimum itself is at or below the cut-off.
		Do While dblBrightness(i) > (2 * Vmin + Vmax) / 3
			i = i + 1
		Loop 
		
		Vp(0) = dblBrightness(i)
		Ptot(0) = dblDarkness(i) + (dblFactor) * dblBrightness(i)
		For i = i + 1 To intN - 1
			If dblBrightness(i) <= (2 * Vmin + Vmax) / 3 And dblDarkness(i) + dblFactor * dblBrightness(i) < Ptot(0) Then
				Vp(0) = dblBrightness(i)
				Ptot(0) = dblDarkness(i) + (dblFactor) * dblBrightness(i)
			End If
		
		Next i
		i = 0
		' Seeds the upper-third search in the same way; the maximum is always at or above its
		' cut-off.
		Do While dblBrightness(i) < (Vmin + 2 * Vmax) / 3
			i = i + 1
		Loop 
		
		Vp(1) = dblBrightness(i)
		Ptot(1) = dblDarkness(i) + (dblFactor) * dblBrightness(i)
		For i = i + 1 To intN - 1
			If dblBrightness(i) >= (Vmin + 2 * Vmax) / 3 And dblDarkness(i) + dblFactor * dblBrightness(i) < Ptot(1) Then
				Vp(1) = dblBrightness(i)
				Ptot(1) = dblDarkness(i) + (dblFactor) * dblBrightness(i)
			End If
		Next i
		Get2PntCriterion = (Ptot(1) - Ptot(0)) / (Vp(1) - Vp(0))
	End Function

	''' <summary>
	''' Computes the least-squares slope of q = darkness + dblFactor × v against v over intN points,
	''' using n·Σvq − Σv·Σq over n·Σv² − (Σv)². Here v is the brightness, square-rooted for options
	''' 3 and 4. The result is a division by zero if all v are equal.
	''' </summary>
	Friend Function GetSlopeCriterion( _
		ByRef dblDarkness() As Double, _
		ByRef dblBrightness() As Double, _
		ByRef intN As Short, _
		ByRef dblFactor As Double, _
	ByRef udtMyCriterion As Main.CriterionOptions) As Double
		'-----------------------------------------------------------------------
		' Calculate the slope of the ProbNot Seen versus mag plot and use this
		'   as the differnece bet the two sighting probabilities
		'-----------------------------------------------------------------------
		' Called by AnalyzeCriterion
		' First written 2007 Jan 05
		'-----------------------------------------------------------------------
		Dim i As Short, Vp, Qptot As Double
		Dim sumxx, sumx, sumxy, sumy As Double

		sumxx = 0 : sumx = 0 : sumxy = 0 : sumy = 0
		For i = 0 To intN - 1
			If udtMyCriterion.intBrightness = 3 Or udtMyCriterion.intBrightness = 4 Then
				Vp = System.Math.Sqrt(dblBrightness(i))
			Else
				Vp = dblBrightness(i)
			End If
			Qptot = dblDarkness(i) + dblFactor * Vp
			' Despite their names, sumxx accumulates Σv·q and sumxy accumulates Σv².
			sumxx = sumxx + Vp * Qptot
			sumx = sumx + Vp
			sumxy = sumxy + Vp * Vp
			sumy = sumy + Qptot
		Next i

		GetSlopeCriterion = (intN * sumxx - sumx * sumy) / (intN * sumxy - sumx * sumx)
	End Function
End Class
