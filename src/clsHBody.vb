' Builds a multi-line localized report of distance, elongation, phase and apparent radius for a
' named Solar System body. The body's position for dblDate + dblTime comes from TrueHBody. Its
' labels come from strTexts, each offset by intLanguage. A topocentric distance above 1E+10
' switches to a short report in parsecs with geocentric elongation only; nearer bodies also get
' topocentric values and phase. Every angle is rounded to lngPrecision decimal places of
' arcseconds before clsDMS splits it into degrees, minutes and seconds.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Partial Friend Class clsHBody
	'*************************************************************************************
	'
	'                Diameter, distance and phase of major Solar System bodies
	'
	'   Input parameters:        strHBody:           Name of the body
	'
	'   Output parameters:       blnValid:           True if the body could be found and calculated,
	'                                                else False
	'
	'   Return value:            Formatted string, containing distance, size and phase
	'
	'*************************************************************************************
	Const AU As Integer = 149597870 'km
	''' <summary>
	''' Divisor applied to DistanceGeo in the distant-body branch.
	''' </summary>
	Const PARSEC As Double = 3.08567756702866E+13 'km
	Const TPI As Double = 6.28318530717959
	
	Friend Function DistSize(ByRef strHBody As String, ByRef blnValid As Boolean) As String
		
		
		Dim bodyData As HBody
		
		Dim dmsValue As DMS
		Dim dmsconv As clsDMS
		
		dmsconv = New clsDMS
		
		On Error GoTo ErrHandler
		
		blnValid = True
		DistSize = ""
		
		' TrueHBody fills bodyData and may clear blnValid, in which case the result stays the
		' empty string set above.
		TrueHBody(strHBody, dblDate + dblTime, bodyData, blnValid)
		If Not blnValid Then Exit Function
		
		If bodyData.DistanceTopo > 1.0E+10 Then
			' Language 0 puts the body name before text 668; other languages put it after.
			If intLanguage = 0 Then
				DistSize = frmMain.UnTranslateHBody(strHBody) & strTexts(668 + intLanguage)
			Else
				DistSize = strTexts(668 + intLanguage) & " "
				DistSize = DistSize & frmMain.UnTranslateHBody(strHBody)
			End If
			DistSize = DistSize & vbCrLf & strTexts(670 + intLanguage) & " " & VB6.Format(bodyData.DistanceGeo / PARSEC, strFormat(lngPrecision + 1)) & " " & strTexts(672 + intLanguage) & vbCrLf
			' Rounding in arcseconds and converting back makes ToDMS yield already rounded
			' seconds, e.g. lngPrecision 1 and 12.3456 gives 44444.16, then 44444.2, shown as
			' 12°20'44.2".
			dmsconv.ToDMS(Math.Round(bodyData.ElongationGeo * 3600, lngPrecision) / 3600, dmsValue, True)
			DistSize = DistSize & strTexts(674 + intLanguage) & " " & dmsValue.intDegreesHours & "°" & dmsValue.intMinutes & "'" & VB6.Format(dmsValue.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
		Else
			If intLanguage = 0 Then
                ' Only "Sun" and "Moon" get text 666 in front of their name.
                If strHBody = "Sun" Or strHBody = "Moon" Then
                    DistSize = strTexts(666 + intLanguage)
                Else
                    DistSize = ""
                End If
				DistSize = DistSize & frmMain.UnTranslateHBody(strHBody) & strTexts(668 + intLanguage)
			Else
				DistSize = strTexts(668 + intLanguage) & " "
				If strHBody = "Sun" Or strHBody = "Moon" Then DistSize = DistSize & strTexts(666 + intLanguage)
				DistSize = DistSize & frmMain.UnTranslateHBody(strHBody)
			End If
            DistSize = DistSize & vbCrLf & strTexts(670 + intLanguage) & " " & VB6.Format(bodyData.DistanceGeo, strFormat(lngPrecision + 1)) & " " & strTexts(676 + intLanguage) & vbCrLf
			dmsconv.ToDMS(Math.Round(bodyData.ElongationGeo * 3600, lngPrecision) / 3600, dmsValue, True)
            DistSize = DistSize & strTexts(678 + intLanguage) & " " & dmsValue.intDegreesHours & "°" & dmsValue.intMinutes & "'" & VB6.Format(dmsValue.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
            ' CInt rounds half to even, so lngPrecision 3 gives 2 decimals and 5 also gives 2.
            DistSize = DistSize & strTexts(680 + intLanguage) & " " & VB6.Format(bodyData.DistanceTopo, strFormat(CInt(lngPrecision / 2))) & " " & strTexts(676 + intLanguage) & vbCrLf
			dmsconv.ToDMS(Math.Round(bodyData.ElongationTopo * 3600, lngPrecision) / 3600, dmsValue, True)
            DistSize = DistSize & strTexts(682 + intLanguage) & " " & dmsValue.intDegreesHours & "°" & dmsValue.intMinutes & "'" & VB6.Format(dmsValue.dblSeconds, strFormat(lngPrecision)) & """"
			' The phase fraction is mapped to an angle that ToDMS treats as degrees: Phase 1 gives
			' acosD(1), Phase 0.5 gives acosD(0) and Phase 0 gives acosD(-1).
			dmsconv.ToDMS(Math.Round(acosD((bodyData.Phase - 0.5) * 2) * 3600, lngPrecision) / 3600, dmsValue, True)
			DistSize = DistSize & vbCrLf & strTexts(684 + intLanguage) & " " & VB6.Format(bodyData.Phase * 100, strFormat(lngPrecision + 2)) & "% " & strTexts(686 + intLanguage) & " " & dmsValue.intDegreesHours & "°" & dmsValue.intMinutes & "'" & VB6.Format(dmsValue.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
		End If
		
		' Below 0.01 degrees (36 arcseconds), the radius skips rounding and ToDMS, keeping full
		' seconds for the width computed below.
		If bodyData.Radius < 0.01 Then
			dmsValue.blnSign = True
			dmsValue.intDegreesHours = 0
			dmsValue.intMinutes = 0
			dmsValue.dblSeconds = bodyData.Radius * 3600
		Else
			dmsconv.ToDMS(Math.Round(bodyData.Radius * 3600, lngPrecision) / 3600, dmsValue, True)
		End If
		
		' Degrees are never printed for the radius, only minutes and seconds.
		If dmsValue.intMinutes > 0 Then
			DistSize = DistSize & strTexts(688 + intLanguage) & " " & dmsValue.intMinutes & "'" & VB6.Format(dmsValue.dblSeconds, strFormat(lngPrecision)) & """"
		Else
			' Decimals grow as seconds shrink: lngPrecision 2 and 0.05" gives Int(-1.30) = -2, so
			' 6 decimals; 20" gives Int(1.30) = 1, so 3 decimals.
			DistSize = DistSize & strTexts(688 + intLanguage) & " " & VB6.Format(dmsValue.dblSeconds, strFormat(CInt(lngPrecision - Int(Log10(dmsValue.dblSeconds)) + 2))) & """"
		End If
		
		Exit Function
		
ErrHandler: 
		' Code &H80040201 is reported in a message box and clears blnValid; any other error is
		' printed to debug output and raised again with the same number.
		If Err.Number = &H80040201 Then 'Compiling error
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
			Exit Function
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
		
	End Function
End Class
