' Searches a time window for the value HBProbVis gives a body, and returns the value found while
' writing its time into dblFindT. A target above 1 selects a search for the window's highest
' value; any other target is bisected for the time the value meets it. Every helper reports
' through blnValid, and the function stops at the first failure, returning zero and leaving
' dblFindT unchanged.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class clsHBody
	
	''' <summary>
	''' dblLim is the tolerance for both searches; dblFindT is only written, never read.
	''' </summary>
	Function FindP(ByRef strHBody As String, ByRef dblTMin As Double, ByRef dblTMax As Double, ByRef dblPTarget As Double, ByRef blnValid As Boolean, Optional ByRef dblLim As Double = 0.001, Optional ByRef dblFindT As Double = 0) As Double
		
		Dim THB() As Double
		Dim PHB() As Double
		Dim i As Short
		Dim j As Short
		Dim K As Short
		Dim lngDate As Integer
		Dim dtmCorr As Double
		Dim NSStatic As Boolean
		Dim NSFudge As Boolean
		Dim MinEph As Double
		Dim HB1 As HBody
		Dim blnEven As Boolean
		Dim dblNoon As Double
		
		ReDim THB(4)
		ReDim PHB(4)
		
		On Error GoTo errhandler
		
		blnValid = True
		With frmDate
			i = 0 'Default counter
			lngDate = .ToLngDate((dblTMin + dblTMax) / 2, blnValid) 'Use everything at the noon of the date of observation
			If Not blnValid Then
				Exit Function
			End If
			
			If dblPTarget > 1 Then 'Visibility (diameter)
				
				THB(0) = dblTMin
				THB(4) = dblTMax
				
				If strHBody <> "Sun" Then
					blnEven = EveningSight(strHBody, lngDate, blnValid)
					If Not blnValid Then
						Exit Function
					End If
					RiseSet("Sun", lngDate, blnEven, dblNoon, False, NSStatic, NSFudge, blnValid, , False)
					If Not blnValid Then
						Exit Function
					End If
					i = 0
					' Steps back or forward a day at a time until the Sun time from RiseSet lies
					' within one unit of the window midpoint; i keeps that day offset for the
					' body's own RiseSet calls below.
					Do While dblNoon > (dblTMin + dblTMax) / 2 + 1
						i = i - 1
						RiseSet("Sun", lngDate + i, blnEven, dblNoon, False, NSStatic, NSFudge, blnValid)
						If Not blnValid Then
							Exit Function
						End If
					Loop 
					Do While dblNoon < (dblTMin + dblTMax) / 2 - 1
						i = i + 1
						RiseSet("Sun", lngDate + i, blnEven, dblNoon, False, NSStatic, NSFudge, blnValid)
						If Not blnValid Then
							Exit Function
						End If
					Loop 
					If blnEven Then
						' The first centre guess is dblNoon plus five ninths of the way to the
						' evening or morning end, e.g. dblNoon 10 and dblTMax 19 give (40 + 95) /
						' 9 = 15.
						THB(2) = (4 * dblNoon + 5 * dblTMax) / 9
					Else
						THB(2) = (4 * dblNoon + 5 * dblTMin) / 9
					End If
					
					'Adjust to day on which body is over 3 degrees above either
					'Sun or horizon
					TrueHBody(strHBody, THB(2), HB1, blnValid)
					If Not blnValid Then
						Exit Function
					End If
					' Below 3 degrees, RiseSet gives the time the body crosses 3 degrees, moved by
					' whole days until it falls in the window; if it still lands past dblTMax, the
					' midpoint is used.
					If HB1.AltTopo < 3 Then
						RiseSet(strHBody, lngDate + i, blnEven, THB(2), False, NSStatic, NSFudge, blnValid, 3)
						If Not blnValid Then
							Exit Function
						End If
						Do While THB(2) > dblTMax
							i = i - 1
							RiseSet(strHBody, lngDate + i, blnEven, THB(2), False, NSStatic, NSFudge, blnValid, 3)
							If Not blnValid Then
								Exit Function
							End If
						Loop 
						Do While THB(2) < dblTMin
							i = i + 1
							RiseSet(strHBody, lngDate + i, blnEven, THB(2), False, NSStatic, NSFudge, blnValid, 3)
							If Not blnValid Then
								Exit Function
							End If
						Loop 
						If THB(2) > dblTMax Then
							THB(2) = (dblTMin + dblTMax) / 2
						End If
					End If
				Else
					THB(2) = (dblTMax + dblTMin) / 2
				End If
				
				' Five samples are kept: ends 0 and 4, centre 2, and midpoints 1 and 3 refilled on
				' each pass.
				PHB(0) = HBProbVis(strHBody, THB(0), blnValid)
				If Not blnValid Then
					Exit Function
				End If
				PHB(2) = HBProbVis(strHBody, THB(2), blnValid)
				If Not blnValid Then
					Exit Function
				End If
				PHB(4) = HBProbVis(strHBody, THB(4), blnValid)
				If Not blnValid Then
					Exit Function
				End If
				' Runs while the centre exceeds either end by more than dblLim, so it stops once
				' the bracket is flat within tolerance or the centre is no higher than the ends.
				Do While PHB(2) - PHB(0) > dblLim Or PHB(2) - PHB(4) > dblLim
					THB(1) = (THB(0) + THB(2)) / 2
					PHB(1) = HBProbVis(strHBody, THB(1), blnValid)
					If Not blnValid Then
						Exit Function
					End If
					THB(3) = (THB(2) + THB(4)) / 2
					PHB(3) = HBProbVis(strHBody, THB(3), blnValid)
					If Not blnValid Then
						Exit Function
					End If
					' Each case makes the highest sample the new centre with its neighbours as
					' ends, halving the bracket; a peak at end 0 is treated like point 1, and the
					' final Else, end 4 highest, like point 3.
					If PHB(2) >= PHB(0) And PHB(2) >= PHB(1) And PHB(2) >= PHB(3) And PHB(2) >= PHB(4) Then
						THB(0) = THB(1)
						PHB(0) = PHB(1)
						THB(4) = THB(3)
						PHB(4) = PHB(3)
					ElseIf PHB(1) >= PHB(0) And PHB(1) >= PHB(2) And PHB(1) >= PHB(3) And PHB(1) >= PHB(4) Then 
						THB(4) = THB(2)
						PHB(4) = PHB(2)
						THB(2) = THB(1)
						PHB(2) = PHB(1)
					ElseIf PHB(3) >= PHB(0) And PHB(3) >= PHB(1) And PHB(3) >= PHB(2) And PHB(3) >= PHB(4) Then 
						THB(0) = THB(2)
						PHB(0) = PHB(2)
						THB(2) = THB(3)
						PHB(2) = PHB(3)
					ElseIf PHB(0) >= PHB(1) And PHB(0) >= PHB(2) And PHB(0) >= PHB(3) And PHB(0) >= PHB(4) Then 
						THB(4) = THB(2)
						PHB(4) = PHB(2)
						THB(2) = THB(1)
						PHB(2) = PHB(1)
					Else
						THB(0) = THB(2)
						PHB(0) = PHB(2)
						THB(2) = THB(3)
						PHB(2) = PHB(3)
					End If
				Loop 
				FindP = PHB(2)
				dblFindT = THB(2)
				
			Else
				
				THB(0) = dblTMin
				THB(2) = dblTMax
				PHB(0) = HBProbVis(strHBody, THB(0), blnValid)
				If Not blnValid Then
					Exit Function
				End If
				PHB(2) = HBProbVis(strHBody, THB(2), blnValid)
				If Not blnValid Then
					Exit Function
				End If
				
				' With both ends on one side of the target nothing can be bracketed, so the end
				' nearer the target is returned: the lower of two values above it or the higher of
				' two below.
				If PHB(0) > dblPTarget And PHB(2) > dblPTarget Then
					If PHB(0) > PHB(2) Then
						FindP = PHB(2)
						dblFindT = THB(2)
					Else
						FindP = PHB(0)
						dblFindT = THB(0)
					End If
				ElseIf PHB(0) < dblPTarget And PHB(2) < dblPTarget Then 
					If PHB(0) > PHB(2) Then
						FindP = PHB(0)
						dblFindT = THB(0)
					Else
						FindP = PHB(2)
						dblFindT = THB(2)
					End If
				Else
					THB(1) = (dblTMin + dblTMax) / 2
					PHB(1) = HBProbVis(strHBody, THB(1), blnValid)
					If Not blnValid Then
						Exit Function
					End If
					Do While Math.Abs(PHB(1) - dblPTarget) > dblLim And THB(2) - THB(0) > 0.0000001#
						' Moves whichever end lies on the midpoint's side of the target, so the
						' target stays between the ends; the 0.0000001 width stops the loop if
						' dblLim is never reached.
						If (PHB(1) >= dblPTarget And PHB(0) < dblPTarget) Or (PHB(1) <= dblPTarget And PHB(0) > dblPTarget) Then
							THB(2) = THB(1)
							PHB(2) = PHB(1)
						Else
							THB(0) = THB(1)
							PHB(0) = PHB(1)
						End If
						THB(1) = (THB(0) + THB(2)) / 2
						PHB(1) = HBProbVis(strHBody, THB(1), blnValid)
						If Not blnValid Then
							Exit Function
						End If
					Loop 
					FindP = PHB(1)
					dblFindT = THB(1)
				End If
			End If
			Exit Function
		End With
errhandler: 
		' Errors raised as vbObjectError + 1 are shown to the user and become blnValid = False
		' with a zero result; other errors are printed to debug output and raised again.
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function
End Class
