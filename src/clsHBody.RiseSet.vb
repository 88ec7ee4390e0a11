Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsHBody
    'Computes risings and settings in Local mean solar Time

    Friend Sub RiseSet(ByRef strHBody As String, ByRef lngFix As Int32, ByRef blnSet As Boolean, ByRef dblRiseSetTime As Double, ByRef blnApparent As Boolean, ByRef blnNeverRises As Boolean, ByRef blnNeverSets As Boolean, ByRef blnValid As Boolean, Optional ByRef dblAltitude As Double = 0, Optional ByRef blnSeaLevelHorizon As Boolean = False, Optional ByRef dbldayphase As Double = 0)

        'Computes the time a heavenly body rises or sets
        '-----------------------------------------------
        Dim dblPreviousTime As Double 'Previous approximation Day fraction
        Dim dblPrior2Time As Double 'Approximation before previous Day fraction
        Dim tpiDay As Short 'Day number for Rise or Set (=0 for the current day)
        Dim dblCount As Double 'No. of iterations already performed
        Dim dblStart As Double 'Estimate of rise/set time on the adjacent day
        Dim dblEndDay As Double 'Approx. time of end of day containing the meridian
        Dim dblStartDay As Double 'Approx. time of start of day containing the meridian
        Dim dblNoon As Double 'time of noon for lngFix
        'UPGRADE_NOTE: udtBody was upgraded to udtBody_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Dim udtBody_Renamed As HBody

        ' Errors raised as vbObjectError + 1 are shown in a message box and turn into blnValid
        ' = False; any other error is raised again to the caller.
        On Error GoTo RunError

        blnValid = True

        'Check validity of data
        If System.Math.Abs(lngFix) > 10592252 Then Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Magnitude of lngFix too large: " & lngFix)
        If ValidstrHBody(strHBody) = False Then Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Object name not found: " & strHBody)

        'Find time of noon for lngFix
        Meridian("Sun", lngFix, dbldayphase, dblNoon, blnValid, dbldayphase)
        If blnValid = False Then Exit Sub

        'Estimate RA of object at dblNoon
        TrueHBody(strHBody, dblNoon, udtBody_Renamed, blnValid)
        If blnValid = False Then Exit Sub

        'Estimate start of day containing meridian transit
        Meridian("Sun", lngFix, -180 + dbldayphase, dblStartDay, blnValid, -180 + dbldayphase)
        If blnValid = False Then Exit Sub
        'Estimate end of day containing meridian transit
        Meridian("Sun", lngFix, 180 + dbldayphase, dblEndDay, blnValid, 180 + dbldayphase)
        If blnValid = False Then Exit Sub

        'Looking for errors in algorithm
        If dblEndDay < dblNoon + 0.3 Or dblEndDay > dblNoon + 0.7 Then Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "dblEndDay out of range (" & dblEndDay & ") dblMidEay (" & dblNoon & ")")

        'Initial Trigonometric estimate of time of Rise or Set
        dblRiseSetTime = dblNoon
        dblRiseSetTime = RiseSet2(strHBody, 0, dblRiseSetTime, blnSet, blnApparent, blnNeverRises, blnNeverSets, blnSeaLevelHorizon, dblAltitude, blnValid)
        If blnValid = False Then Exit Sub

        'If not between start and end of day broadly in which Meridian transit occurs
        tpiDay = 0
        ' A first estimate past the end of the day that lies nearer to the start of the next
        ' day is moved back one day. tpiDay records the shift, so RiseSet2 takes positions,
        ' sidereal time and weather at the unshifted time while the result stays in this day's
        ' window.
        If dblRiseSetTime > dblEndDay And dblRiseSetTime - dblEndDay > dblStartDay - dblRiseSetTime + 1 Then
            dblRiseSetTime = dblRiseSetTime - 1
            tpiDay = -1
        ElseIf dblRiseSetTime < dblStartDay Then
            dblRiseSetTime = dblRiseSetTime + 1
            tpiDay = 1
        End If

        'Iterate until successive estimates converge
        dblCount = 0
        ' The loop runs at least twice because dblPreviousTime and dblPrior2Time start at
        ' zero, and at most ten times. It stops once the squared step is below
        ' 5.787037037037037E-07 times the previous step. For a previous step of 0.001 day it
        ' goes on while the step is at least about 2.4E-05 day.
        Do While (dblCount < 10) And ((dblCount < 2) Or (Square(dblRiseSetTime - dblPreviousTime) >= 5.787037037037037E-07 * System.Math.Abs(dblPreviousTime - dblPrior2Time)))
            dblCount = dblCount + 1
            dblPrior2Time = dblPreviousTime
            dblPreviousTime = dblRiseSetTime
            dblRiseSetTime = RiseSet2(strHBody, tpiDay, dblRiseSetTime, blnSet, blnApparent, blnNeverRises, blnNeverSets, blnSeaLevelHorizon, dblAltitude, blnValid)
            If blnValid = False Then Exit Sub
        Loop

        ' When ten passes have not met the stop test, the mean of the last two estimates is
        ' taken.
        If Square(dblRiseSetTime - dblPreviousTime) >= 5.787037037037037E-07 * System.Math.Abs(dblPreviousTime - dblPrior2Time) Then dblRiseSetTime = (dblRiseSetTime + dblPreviousTime) / 2

        'If result is near the start or end of day then also try the adjacent day
        'and keep the estimate nearer to noon

        If (dblRiseSetTime > dblEndDay - 0.005) Or (dblRiseSetTime < dblStartDay + 0.005) Then
            If dblRiseSetTime > dblEndDay Then
                dblStart = dblRiseSetTime - 1
                tpiDay = tpiDay + 1
            ElseIf dblRiseSetTime < dblStartDay Then
                dblStart = dblRiseSetTime + 1
                tpiDay = tpiDay - 1
            End If
            ' dblPreviousTime still holds the last value of the first loop; the dblCount < 2
            ' guard keeps it out of the stop test.
            dblCount = 0
            Do While (dblCount < 10) And ((dblCount < 2) Or (Square(dblStart - dblPreviousTime) >= 5.787037037037037E-07 * System.Math.Abs(dblPreviousTime - dblPrior2Time)))
                dblCount = dblCount + 1
                dblPrior2Time = dblPreviousTime
                dblPreviousTime = dblStart
                dblStart = RiseSet2(strHBody, tpiDay, dblStart, blnSet, blnApparent, blnNeverRises, blnNeverSets, blnSeaLevelHorizon, dblAltitude, blnValid)
                If blnValid = False Then Exit Sub
            Loop
            If Square(dblStart - dblPreviousTime) >= 5.787037037037037E-07 * System.Math.Abs(dblPreviousTime - dblPrior2Time) Then dblStart = (dblStart + dblPreviousTime) / 2
            If System.Math.Abs(dblStart - dblNoon) < System.Math.Abs(dblRiseSetTime - dblNoon) Then dblRiseSetTime = dblStart
        End If
        ' Allows 0.1 day beyond the window. Further out the error is reported and blnValid
        ' becomes False.
        If dblRiseSetTime > dblEndDay + 0.1 Or dblRiseSetTime < dblStartDay - 0.1 Then
            Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "dblRiseSetTime (" & dblRiseSetTime & ") out of range (" & dblStartDay & " - " & dblEndDay & ")")
        End If

        Exit Sub
RunError:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    Friend Function RiseSet2(ByRef strHBody As String, ByRef intDayShift As Short, ByRef dblFix As Double, ByRef blnSet As Boolean, ByRef blnApparent As Boolean, ByRef blnNeverRises As Boolean, ByRef blnNeverSets As Boolean, ByRef blnSeaLevelHorizon As Boolean, ByRef dblAltitude As Double, ByRef blnValid As Boolean) As Double

        'Computes the time a heavenly body rises or sets
        '-----------------------------------------------
        ' INPUT VALUES:    dblAltitude is altitude of body above horizon (default 0)
        ' OUTPUT VALUES:   Rise or set time
        '                  blnNeverRises and blnNeverSets
        '----------------------------------------------------
        Dim dblLSTFix As Double 'LST for dblFix
        Dim udtBody2 As HBody 'Topocentric equatorial coordinates of heavenly body at Fix
        Dim udtWeatherNow As WeatherNow 'Weather data
        Dim cLST As New clsLST
        Dim cHBody As New clsHBody
        Dim cSky As New clsSky

        On Error GoTo RiseSet2_Error

        blnValid = True

        'Check validity of data
        If System.Math.Abs(dblFix) > 10592252 Then Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Magnitude of dblFix too large: " & dblFix)
        If ValidstrHBody(strHBody) = False Then Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Object name not found: " & strHBody)

        'Find Local Sidereal time for Zero longitude at dblFix
        dblLSTFix = cLST.FixToLST(dblFix - intDayShift, False, blnValid)

        'Estimate true equatorial coordinates of heavenly body at Fix
        cHBody.TrueHBody(strHBody, dblFix - intDayShift, udtBody2, blnValid)
        If blnValid = False Then Exit Function

        'Get Weather Data
        frmWeather.GetWeatherNow(dblFix - intDayShift, udtWeatherNow, blnValid)
        If blnValid = False Then Exit Function

        Dim dblAltitudeHorizon As Double 'Altitude at which object is "seen" on horizon
        'Calculate Altitude of heavenly body above horizon
        If blnApparent = True Then 'Apparent or real horizon
            If blnSeaLevelHorizon Then
                dblAltitudeHorizon = -udtBody2.Radius + cSky.SeaLevelHorizon(udtWeatherNow, blnValid)
                If blnValid = False Then Exit Function
            Else
                dblAltitudeHorizon = -udtBody2.Radius - cHBody.Refract(0, False, udtWeatherNow, udtBody2.RefrValid, blnValid) + dblAltitude
                If blnValid = False Then Exit Function
            End If
        Else
            ' Without the apparent horizon, radius and refraction are ignored, but dblAltitude
            ' is still needed for the never-rises and never-sets tests.
            dblAltitudeHorizon = dblAltitude 'Needed for blnNeverRises and blnNeverSets
        End If

        Dim dblRSCosH As Double 'Cosine of Hour Angle at rising or setting
        'Calculate Hour Angle for Rise or Set
        dblRSCosH = (sinD(dblAltitudeHorizon) - sinD(udtLocation.dblLatitude) * sinD(udtBody2.DeclTopo)) / cosD(udtLocation.dblLatitude) / cosD(udtBody2.DeclTopo)

        ' The ratio grows without limit as latitude or declination nears 90 degrees, where its
        ' sign says nothing. The current refracted altitude then decides, and a body without
        ' valid refraction counts as never rising.
        If System.Math.Abs(dblRSCosH) > 1000000# Then
            blnNeverRises = ((udtBody2.AltRefr < dblAltitudeHorizon) Or (udtBody2.RefrValid = False))
            blnNeverSets = Not blnNeverRises
        Else
            ' Above 1 the body stays below the horizon all day; below -1 it stays above.
            blnNeverRises = dblRSCosH > 1
            blnNeverSets = dblRSCosH < -1
        End If

        'Limit Cosine to the range -1 to 1
        If dblRSCosH < -1 Then
            dblRSCosH = -1
        ElseIf dblRSCosH > 1 Then
            dblRSCosH = 1
        End If

        'Calculates the approximate time at which the heavenly body sets or rises
        If blnSet Then
            ' The hour angle counts westward, so setting adds it and rising subtracts it. The
            ' gap over 360 becomes a day step added to dblFix; RiseSet repeats the call until
            ' the steps shrink.
            RiseSet2 = FracCirc2(udtBody2.RATopo - dblLSTFix + acosD(dblRSCosH)) / 360 + dblFix
        Else
            RiseSet2 = FracCirc2(udtBody2.RATopo - dblLSTFix - acosD(dblRSCosH)) / 360 + dblFix
        End If

        Exit Function

RiseSet2_Error:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function

    Friend Sub Meridian(ByRef strHBody As String, ByRef lngFix As Int32, ByRef dblPhase As Double, ByRef dblMeridianTime As Double, ByRef blnValid As Boolean, Optional ByRef dbldayphase As Double = 0)
        'Computes the time a heavenly body crosses the meridian
        '------------------------------------------------------
        ' INPUTS:   strHBody is name of Body
        '           dblPhase is Phase of object about meridian as -180 to +180 in degrees
        ' OUTPUTS:  dblMeridianTime
        ' CALLS:    FracCirc for angle in units of turns: range = 0 <= dblFracCirc < 1
        '----------------------------------------------------
        Dim cDeltaT As New clsDeltaT
        Dim cHBody As New clsHBody
        Dim udtTopocentric(3) As HBody 'Topocentric coordinates of heavenly body for meridian work
        Dim cLST As New clsLST
        Dim dblLSTOfMeridianTime As Double 'LST of meridian time
        Dim dblPrevious As Double
        Dim dblNext As Double
        Dim dblRATopo(3) As Double
        Dim dblNoon As Double
        Dim dblLocalFracDay As Double 'Day fraction of noon shifted by dbldayphase
        Dim dblFix As Double
        Dim intDayShift As Short
        Dim dblFixInt As Double
        Dim dblInterp As Double
        Dim dblRiseSetTime As Double

        On Error GoTo Meridian_Error

        blnValid = True

        'Check validity of data
        If ValidstrHBody(strHBody) = False Then Err.Raise(vbObjectError + 1, "cHBody.Meridian", "Object name not found: " & strHBody)
        If (System.Math.Abs(lngFix) > 10592252) Then Err.Raise(vbObjectError + 1, "cHBody.Meridian", "Magnitude of lngFix too large: " & lngFix)
        ' Longitude must lie above -180 and at most 180; the noon estimate below relies on
        ' that range.
        If (udtLocation.dblLongitude <= -180 Or udtLocation.dblLongitude > 180) Then Err.Raise(vbObjectError + 1, "cHBody.Meridian", "Invalid longitude: " & udtLocation.dblLongitude)

        'Find Meridian Transit (with interpolation for Right Ascension at estimated meridian transit)
        'Estimate Day fraction of Noon
        dblNoon = 0.5 - udtLocation.dblLongitude / 360
        dblLocalFracDay = dblNoon + dbldayphase / 360

        'Estimate Meridian Transit
        dblFix = lngFix + dblLocalFracDay

        intDayShift = 0
        dblLSTOfMeridianTime = cLST.FixToLST(dblFix, False, blnValid)
        If blnValid = False Then Exit Sub

        cHBody.TrueHBody(strHBody, dblFix, udtTopocentric(1), blnValid)
        If blnValid = False Then Exit Sub

        ' First estimate: transit is where LST minus dblPhase equals the body's RA, so the
        ' angular gap over 360 is added to the local day fraction.
        dblMeridianTime = (udtTopocentric(1).RATopo - dblLSTOfMeridianTime + dblPhase) / 360 + dblLocalFracDay

        'Shift fixes to make the estimated meridian close to dblFix
        intDayShift = -Int(dblMeridianTime + 0.5 - dblLocalFracDay)
        'And for interpolation of (any) heavenly body
        Select Case intDayShift
            Case -1
                'Duplicate 1 into 2
                CopyHBody(udtTopocentric(1), udtTopocentric(2))
                cHBody.TrueHBody(strHBody, dblFix - 2, udtTopocentric(0), blnValid)
                If blnValid = False Then Exit Sub
                cHBody.TrueHBody(strHBody, dblFix - 1, udtTopocentric(1), blnValid)
                If blnValid = False Then Exit Sub
            Case 0
                cHBody.TrueHBody(strHBody, dblFix - 1, udtTopocentric(0), blnValid)
                If blnValid = False Then Exit Sub
                cHBody.TrueHBody(strHBody, dblFix + 1, udtTopocentric(2), blnValid)
                If blnValid = False Then Exit Sub
            Case 1
                'Duplicate 1 into 0
                CopyHBody(udtTopocentric(1), udtTopocentric(0))
                cHBody.TrueHBody(strHBody, dblFix + 1, udtTopocentric(1), blnValid)
                If blnValid = False Then Exit Sub
                cHBody.TrueHBody(strHBody, dblFix + 2, udtTopocentric(2), blnValid)
                If blnValid = False Then Exit Sub
            Case Else
                cHBody.TrueHBody(strHBody, dblFix - 1 + intDayShift, udtTopocentric(0), blnValid)
                If blnValid = False Then Exit Sub
                cHBody.TrueHBody(strHBody, dblFix + intDayShift, udtTopocentric(1), blnValid)
                If blnValid = False Then Exit Sub
                cHBody.TrueHBody(strHBody, dblFix + 1 + intDayShift, udtTopocentric(2), blnValid)
                If blnValid = False Then Exit Sub
        End Select
        'Do interpolation
        dblRATopo(0) = udtTopocentric(0).RATopo
        dblRATopo(1) = udtTopocentric(1).RATopo
        dblRATopo(2) = udtTopocentric(2).RATopo
        ' RA wraps at 360 degrees. Shifting the outer samples by 360 keeps the three values
        ' continuous, so 359 next to 1 becomes -1 and the interpolation does not jump.
        If dblRATopo(0) - dblRATopo(1) > DEG180 Then
            dblRATopo(0) = dblRATopo(0) - DEG360
        ElseIf dblRATopo(1) - dblRATopo(0) > DEG180 Then
            dblRATopo(0) = dblRATopo(0) + DEG360
        End If
        If dblRATopo(1) - dblRATopo(2) > DEG180 Then
            dblRATopo(2) = dblRATopo(2) + DEG360
        ElseIf dblRATopo(2) - dblRATopo(1) > DEG180 Then
            dblRATopo(2) = dblRATopo(2) - DEG360
        End If
        ' dblInterp is the position in the three-sample table, with 1 the middle sample; for
        ' intDayShift 0 that sample is at dblFix.
        dblInterp = dblMeridianTime - dblLocalFracDay + intDayShift + 1
        dblPrevious = Interp(dblRATopo, dblInterp, 3, True)
        'Find Meridian Transit time for which LST equals Right Ascension of heavenly body
        dblFixInt = lngFix + dblMeridianTime + intDayShift
        dblLSTOfMeridianTime = cLST.FixToLST(dblFixInt, False, blnValid)
        dblNext = dblLSTOfMeridianTime - dblPhase

        dblNext = FracCirc(dblNext)
        ' Brings LST minus phase within 180 degrees of the interpolated RA, so the correction
        ' below goes the short way round.
        If dblNext - dblPrevious > DEG180 Then
            dblNext = dblNext - DEG360
        ElseIf dblPrevious - dblNext > DEG180 Then
            dblNext = dblNext + DEG360
        End If

        dblRiseSetTime = dblMeridianTime - ((dblNext - dblPrevious) / 360) + intDayShift

        'If we have crossed over the mid-day then redo
        If dblRiseSetTime - dblLocalFracDay > 0.49 Then
            'Try one day earlier
            cHBody.TrueHBody(strHBody, dblFix + intDayShift - 2, udtTopocentric(0), blnValid)
            If blnValid = False Then Exit Sub
            dblRATopo(2) = dblRATopo(1)
            dblRATopo(1) = dblRATopo(0)
            dblRATopo(0) = udtTopocentric(0).RATopo
            If dblRATopo(0) - dblRATopo(1) > DEG180 Then
                dblRATopo(0) = dblRATopo(0) - DEG360
            ElseIf dblRATopo(1) - dblRATopo(0) > DEG180 Then
                dblRATopo(0) = dblRATopo(0) + DEG360
            End If
            If dblRATopo(1) - dblRATopo(2) > DEG180 Then
                dblRATopo(2) = dblRATopo(2) + DEG360
            ElseIf dblRATopo(2) - dblRATopo(1) > DEG180 Then
                dblRATopo(2) = dblRATopo(2) - DEG360
            End If
            dblInterp = dblMeridianTime - dblLocalFracDay + 1 + intDayShift
            dblPrevious = Interp(dblRATopo, dblInterp, 3, True)
            dblNext = cLST.FixToLST(lngFix + dblMeridianTime + intDayShift - 1, False, blnValid)
            dblNext = dblNext - dblPhase
            dblNext = FracCirc(dblNext)
            If dblNext - dblPrevious > DEG180 Then
                dblNext = dblNext - DEG360
            ElseIf dblPrevious - dblNext > DEG180 Then
                dblNext = dblNext + DEG360
            End If
            dblMeridianTime = dblMeridianTime - ((dblNext - dblPrevious) / 360) - 1
            ' After sliding back, the result must lie before dblLocalFracDay; otherwise it is
            ' an error.
            If dblMeridianTime > dblLocalFracDay Then Err.Raise(vbObjectError + 1, "cHBody.Meridian", "dblMeridianTime out of range: " & dblMeridianTime & " lngFix " & lngFix)
            'Test whether original estimate was more accurate
            If dblRiseSetTime - dblLocalFracDay < dblLocalFracDay - dblMeridianTime Then
                dblMeridianTime = dblRiseSetTime
            End If

        ElseIf dblRiseSetTime - dblLocalFracDay < -0.49 Then
            'Try one day later
            cHBody.TrueHBody(strHBody, dblFix + intDayShift + 2, udtTopocentric(2), blnValid)
            If blnValid = False Then Exit Sub
            dblRATopo(0) = dblRATopo(1)
            dblRATopo(1) = dblRATopo(2)
            dblRATopo(2) = udtTopocentric(2).RATopo
            If dblRATopo(0) - dblRATopo(1) > DEG180 Then
                dblRATopo(0) = dblRATopo(0) - DEG360
            ElseIf dblRATopo(1) - dblRATopo(0) > DEG180 Then
                dblRATopo(0) = dblRATopo(0) + DEG360
            End If
            If dblRATopo(1) - dblRATopo(2) > DEG180 Then
                dblRATopo(2) = dblRATopo(2) + DEG360
            ElseIf dblRATopo(2) - dblRATopo(1) > DEG180 Then
                dblRATopo(2) = dblRATopo(2) - DEG360
            End If
            dblInterp = dblMeridianTime - dblLocalFracDay + intDayShift + 1
            dblPrevious = Interp(dblRATopo, dblInterp, 3, True)
            dblNext = cLST.FixToLST(lngFix + dblMeridianTime + intDayShift + 1, False, blnValid)
            dblNext = dblNext - dblPhase
            dblNext = FracCirc(dblNext)
            If dblNext - dblPrevious > DEG180 Then
                dblNext = dblNext - DEG360
            ElseIf dblPrevious - dblNext > DEG180 Then
                dblNext = dblNext + DEG360
            End If
            dblMeridianTime = dblMeridianTime - ((dblNext - dblPrevious) / 360) + 1 + intDayShift
            'Longer routine gave worse result
            If dblMeridianTime - dblLocalFracDay > dblLocalFracDay - dblRiseSetTime Then
                dblMeridianTime = dblRiseSetTime
            End If

        Else
            dblMeridianTime = dblRiseSetTime
        End If

        ' The transit must lie within 0.7 day of noon shifted by dbldayphase. Until the next
        ' line it is a day fraction relative to lngFix.
        If dblMeridianTime > dblNoon + 0.7 + dbldayphase / 360 Or dblMeridianTime < dblNoon - 0.7 + dbldayphase / 360 Then
            Err.Raise(vbObjectError + 1, "cHBody.Meridian", "dblMeridianTime out of range: " & dblMeridianTime & " lngFix " & lngFix)
        End If

        ' Converts to an absolute fix, the form RiseSet expects for dblNoon and its day
        ' window.
        dblMeridianTime = dblMeridianTime + lngFix
        Exit Sub

Meridian_Error:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If

    End Sub

    Friend Function MagText(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        'Computes the magnitude text ready for presentation
        '------------------------------------------------------
        Dim udtBody As HBody
        Dim dblBrightness As Double
        Dim intPrecision As Short
        Dim cSky As New clsSky
        Dim dblDeltaM As Double
        Dim cMoon As New clsMoon
        Dim dblAlt As Double
        Dim dblAz As Double
        Dim dblHBMagnitude As Double
        Dim dblProbVar As Double

        On Error GoTo MagText_Error

        blnValid = True

        ' Uses the global dblDate + dblTime. An empty text comes back when the position cannot
        ' be computed.
        TrueHBody(strHBody, dblDate + dblTime, udtBody, blnValid)
        MagText = ""
        If blnValid = False Then Exit Function

        'Calculations for brightness
        If strHBody = "Moon" Then
            cMoon.BrightLimb(dblDate + dblTime, dblAlt, dblAz, udtBody.AltTopo, udtBody.AzTopo, blnValid, True)
            If blnValid = False Then Exit Function
        End If

        dblHBMagnitude = Magnitude(strHBody, udtBody, dblDate + dblTime, blnValid, 0, 0)
        If blnValid = False Then Exit Function

        'Begin presentation
        If intLanguage = 0 Then
            If strHBody = "Sun" Or strHBody = "Moon" Then
                MagText = strTexts(666 + intLanguage)
            Else : MagText = ""
            End If
            MagText = MagText & frmMain.UnTranslateHBody(strHBody) & strTexts(692 + intLanguage) & " " & VB6.Format(dblHBMagnitude, strFormat(lngPrecision + 1))
        Else
            MagText = strTexts(692 + intLanguage) & " "
            If strHBody = "Sun" Or strHBody = "Moon" Then MagText = MagText & strTexts(666 + intLanguage)
            MagText = MagText & frmMain.UnTranslateHBody(strHBody) & " " & VB6.Format(dblHBMagnitude, strFormat(lngPrecision + 1))
        End If

        ' Magnitude change, sky brightness and probability are shown only when refraction is
        ' valid for the body's position; otherwise a not-valid line follows.
        If udtBody.RefrValid = True Then
            dblDeltaM = dblHBMagnitude + cSky.DeltaM(dblDate + dblTime, udtBody.AltTopo, udtBody.AzTopo, 2, blnValid)
            If blnValid = False Then Exit Function
            MagText = MagText & vbCrLf & strTexts(694 + intLanguage) & " " & VB6.Format(dblDeltaM, strFormat(lngPrecision + 1))

            'Sky Brightness
            dblBrightness = cSky.BSky(dblDate + dblTime, udtBody.AltRefr, udtBody.AzTopo, 2, blnValid, False, 0)
            If blnValid = False Then Exit Function
            ' Decimals follow the decade of the brightness. 0.0034 cd/m^2 gives Log10 -2.47
            ' and Int -3, so 3 + lngPrecision + 1 decimals. A very bright sky would give a
            ' negative count and is clamped at 0.
            intPrecision = -Int(Log10(dblBrightness)) + lngPrecision + 1
            If intPrecision < 0 Then intPrecision = 0
            MagText = MagText & vbCrLf & strTexts(696 + intLanguage) & " " & VB6.Format(dblBrightness, strFormat(intPrecision)) & " cd/m^2"

            MagText = MagText & vbCrLf & "Lg(B) " & VB6.Format(Log10(dblBrightness), strFormat(lngPrecision + 1))

            'Probability of visibility
            dblProbVar = HBProbVis(strHBody, dblDate + dblTime, blnValid)

            ' Below 1E-20 no logarithm is taken and 0 decimals are used. Otherwise 0.003 gives
            ' Int(Log10) = -3, so 3 + lngPrecision - 1 decimals.
            If dblProbVar <= 1.0E-20 Then
                intPrecision = 0
            Else
                intPrecision = -Int(Log10(dblProbVar)) + lngPrecision - 1
            End If
            ' Close to certain, the digits track 1 - P instead, so 0.9995 shows enough
            ' decimals to differ from 100%. Int(Log10(0.0005)) = -4 gives 4 + lngPrecision -
            ' 1.
            If dblProbVar > 0.99 And dblProbVar < 0.99999999 Then
                intPrecision = -Int(Log10(1 - dblProbVar)) + lngPrecision - 1
            End If

            ' At most 8 decimals; lngPrecision 0 forces a whole percentage.
            If intPrecision > 8 Then intPrecision = 8
            If lngPrecision = 0 Then intPrecision = 0

            MagText = MagText & vbCrLf & strTexts(698 + intLanguage) & " " & VB6.Format(dblProbVar * 100, strFormat(intPrecision)) & "%"
        Else
            'Not Valid
            MagText = MagText & vbCrLf & strTexts(666 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & " " & strTexts(700 + intLanguage)
        End If

        Exit Function

MagText_Error:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If

    End Function

End Class
