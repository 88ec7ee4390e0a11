' Builds multi-line, language-dependent text reports of a body's ecliptic, equatorial and horizon
' coordinates for the instant held in dblDate and dblTime. Each function calls TrueHBody to fill
' an HBody record, splits each angle into degree, minute and second parts with clsDMS.ToDMS, and
' joins them with labels taken from strTexts at a base index plus intLanguage. Topocentric lines
' are added only when the geocentric distance is below a fixed threshold, and the Moon gets extra
' lines. blnValid is a shared output flag: whenever a call clears it, the function exits and
' returns the text built up to that point. Errors numbered vbObjectError + 1 show a message box
' and clear blnValid; other errors are printed to the debug output and raised again.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsHBody
    ' Returns ecliptic coordinates as strings
    Friend Function EclipticCoordinates(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        ' Returns the ecliptic coordinates of the specified body as a string,
        '   using the current date and time (dblDate, dblTime)
        ' Set blnValid to False if body is below minimum brightness threshold
        ' Otherwise set blnValid to True
        ' Parameters:
        '   1) strHBody As String (Input) -- Heavenly body to use ("Sun", "Moon", Planet's name)
        '   2) blnValid As Boolean (Output) -- Set to True/False accordingly

        Dim udtTemp As DMS
        Dim sDMS As New clsDMS
        Dim udtHBody As HBody
        On Error GoTo PROC_ERR
        blnValid = True
        EclipticCoordinates = ""
        ' Date and time are added into one value, so every figure in the report comes from the
        ' same instant; TrueHBody fills udtHBody by reference and may clear blnValid.
        Call TrueHBody(strHBody, dblDate + dblTime, udtHBody, blnValid)
        ' At this point the result is still the empty string set above, so callers must test
        ' blnValid rather than the returned text.
        If blnValid = False Then Exit Function
        ' Display ecliptic coordinates. Each angle is rounded to the printed seconds before ToDMS
        ' splits it, so 59.6" carries into the minutes instead of printing as 60".
        sDMS.ToDMS(Math.Round(udtHBody.EclLong * 3600, lngPrecision) / 3600, udtTemp, True)
        EclipticCoordinates = frmMain.UnTranslateHBody(strHBody) & strTexts(702 + intLanguage) & vbCrLf & strTexts(704 + intLanguage) & " " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        ' Rounding the angle to whole units of the printed seconds first makes ToDMS carry
        ' correctly: with lngPrecision 1 and 10.99999°, 39599.964" rounds to 39600.0", which gives
        ' 11°0'0.0".
        sDMS.ToDMS(Math.Round(udtHBody.EclDecl * 3600, lngPrecision) / 3600, udtTemp, True)
        EclipticCoordinates = EclipticCoordinates & strTexts(706 + intLanguage) & " "
        ' ToDMS returns the sign separately in blnSign, so the minus is written out before the
        ' parts.
        If udtTemp.blnSign = False Then EclipticCoordinates = EclipticCoordinates & "-"
        EclipticCoordinates = EclipticCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
        If strHBody <> "Sun" Then
            ' Elongation is skipped for the Sun. strAngle may clear blnValid, and if it does the
            ' report ends after this line.
            EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(708 + intLanguage) & " " & strAngle(udtHBody.EclElong, blnValid, lngPrecision)
            If blnValid = False Then Exit Function
        End If
        ' The topocentric block appears only when DistanceGeo is below 1e10. For bodies at or
        ' beyond that distance, only the geocentric values are shown.
        If udtHBody.DistanceGeo < 10000000000.0# Then
            sDMS.ToDMS(Math.Round(udtHBody.EclLongTopo * 3600, lngPrecision) / 3600, udtTemp, True)
            EclipticCoordinates = EclipticCoordinates & vbCrLf & frmMain.UnTranslateHBody(strHBody) & strTexts(710 + intLanguage) & vbCrLf & strTexts(704 + intLanguage) & " " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
            If blnValid = False Then Exit Function
            sDMS.ToDMS(Math.Round(udtHBody.EclDeclTopo * 3600, lngPrecision) / 3600, udtTemp, True)
            EclipticCoordinates = EclipticCoordinates & strTexts(706 + intLanguage) & " "
            If udtTemp.blnSign = False Then EclipticCoordinates = EclipticCoordinates & "-"
            EclipticCoordinates = EclipticCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
            If strHBody <> "Sun" Then
                EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(712 + intLanguage) & " " & strAngle(udtHBody.EclElongTopo, blnValid, lngPrecision)
                If blnValid = False Then Exit Function
            End If
        End If
        If strHBody = "Moon" Then
            ' The Moon's illuminated percentage is (1 − cos E) × 50 with E the geocentric
            ' elongation: E = 90° gives 50%, and E = 180° gives 100%. It is printed with two more
            ' decimals than the angles.
            EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(714 + intLanguage) & " " & VB6.Format((1 - cosD(udtHBody.ElongationGeo)) * 50, strFormat(lngPrecision + 2)) & "% (" & strAngle(udtHBody.ElongationGeo, blnValid, lngPrecision) & ")"
        End If
        If blnValid = False Then Exit Function
        ' Phase is a fraction, so it is printed ×100. The phase angle is found by inverting the
        ' same relation, acos(1 − 2·Phase): Phase 0.5 gives 90° and Phase 1 gives 180°.
        EclipticCoordinates = EclipticCoordinates & vbCrLf & strTexts(716 + intLanguage) & " " & VB6.Format(udtHBody.Phase * 100, strFormat(lngPrecision + 2)) & "% (" & strAngle(acosD(1 - 2 * udtHBody.Phase), blnValid, lngPrecision) & ")"
        If blnValid = False Then Exit Function
        Exit Function
PROC_ERR:
        ' Only vbObjectError + 1 is handled here, by reporting it and returning with blnValid
        ' False. Any other error passes to the caller.
        If Err.Number = 1 + vbObjectError Then
            VB.MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

    ' Returns Equatorial coordinates as a string
    Friend Function EquatorialCoordinates(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        ' Returns the Equatorial coordinates of the specified body as a string,
        '   using the current date and time (dblDate, dblTime)
        ' Set blnValid to False if body is below minimum brightness threshold
        ' Otherwise set blnValid to True
        ' Parameters:
        '   1) strHBody As String (Input) -- Heavenly body to use ("Sun", "Moon", Planet's name)
        '   2) blnValid As Boolean (Output) -- Set to True/False accordingly

        Dim udtTemp As DMS
        Dim sDMS As New clsDMS
        Dim udtHBody As HBody
        On Error GoTo PROC_ERR
        blnValid = True
        EquatorialCoordinates = ""
        Call TrueHBody(strHBody, dblDate + dblTime, udtHBody, blnValid)
        If blnValid = False Then Exit Function
        ' Display Equatorial coordinates
        sDMS.ToDMS(udtHBody.RAGeo / 15, udtTemp, True)
        EquatorialCoordinates = frmMain.UnTranslateHBody(strHBody) & strTexts(718 + intLanguage) & vbCrLf & strTexts(720 + intLanguage) & " " & udtTemp.intDegreesHours & strTexts(1126 + intLanguage) & udtTemp.intMinutes & strTexts(1128 + intLanguage) & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision + 1)) & strTexts(1130 + intLanguage) & vbCrLf
        ' The same right ascension is shown again in degrees, indented by spaces so that "=" sits
        ' under the time value.
        sDMS.ToDMS(Math.Round(udtHBody.RAGeo * 3600, lngPrecision) / 3600, udtTemp, True)
        EquatorialCoordinates = EquatorialCoordinates & "              " & "= " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        sDMS.ToDMS(Math.Round(udtHBody.DeclGeo * 3600, lngPrecision) / 3600, udtTemp, True)
        EquatorialCoordinates = EquatorialCoordinates & strTexts(706 + intLanguage) & " "
        If udtTemp.blnSign = False Then EquatorialCoordinates = EquatorialCoordinates & "-"
        EquatorialCoordinates = EquatorialCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        ' The topocentric values use the same distance threshold as the ecliptic report and repeat
        ' the geocentric layout.
        If udtHBody.DistanceGeo < 10000000000.0# Then
            sDMS.ToDMS(udtHBody.RATopo / 15, udtTemp, True)
            EquatorialCoordinates = EquatorialCoordinates & frmMain.UnTranslateHBody(strHBody) & strTexts(722 + intLanguage) & vbCrLf & strTexts(720 + intLanguage) & " " & udtTemp.intDegreesHours & strTexts(1126 + intLanguage) & udtTemp.intMinutes & strTexts(1128 + intLanguage) & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision + 1)) & strTexts(1130 + intLanguage) & vbCrLf
            sDMS.ToDMS(Math.Round(udtHBody.RATopo * 3600, lngPrecision) / 3600, udtTemp, True)
            EquatorialCoordinates = EquatorialCoordinates & "              " & "= " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
            sDMS.ToDMS(Math.Round(udtHBody.DeclTopo * 3600, lngPrecision) / 3600, udtTemp, True)
            EquatorialCoordinates = EquatorialCoordinates & strTexts(706 + intLanguage) & " "
            If udtTemp.blnSign = False Then EquatorialCoordinates = EquatorialCoordinates & "-"
            EquatorialCoordinates = EquatorialCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
        End If
        Exit Function
PROC_ERR:
        If Err.Number = 1 + vbObjectError Then
            VB.MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

    ' Returns horizon coordinates as a string
    Friend Function HorizonCoordinates(ByRef strHBody As String, ByRef blnValid As Boolean) As String
        ' Returns the horizon coordinates of the specified body as a string,
        '   using the current date and time (dblDate, dblTime)
        ' Set blnValid to False if body is below minimum brightness threshold
        ' Otherwise set blnValid to True
        ' Parameters:
        '   1) strHBody As String (Input) -- Heavenly body to use ("Sun", "Moon", Planet's name)
        '   2) blnValid As Boolean (Output) -- Set to True/False accordingly

        Dim udtTemp As DMS
        Dim sDMS As New clsDMS
        Dim udtHBody As HBody
        Dim cMoon As New clsMoon
        Dim dblK As Double
        Dim dblDist As Double, dblAngSize As Double, dblMag As Double
        Dim dblZOne As Double, dblZTwo As Double
        On Error GoTo PROC_ERR
        blnValid = True
        HorizonCoordinates = ""
        Call TrueHBody(strHBody, dblDate + dblTime, udtHBody, blnValid)
        If blnValid = False Then Exit Function
        ' Display horizon coordinates
        sDMS.ToDMS(Math.Round(udtHBody.AzGeo * 3600, lngPrecision) / 3600, udtTemp, True)
        ' Azimuth and altitude go on one line. Only altitude can carry a minus sign.
        HorizonCoordinates = frmMain.UnTranslateHBody(strHBody) & strTexts(724 + intLanguage) & vbCrLf & strTexts(726 + intLanguage) & " " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
        sDMS.ToDMS(Math.Round(udtHBody.AltGeo * 3600, lngPrecision) / 3600, udtTemp, True)
        HorizonCoordinates = HorizonCoordinates & " " & strTexts(728 + intLanguage) & " "
        If udtTemp.blnSign = False Then HorizonCoordinates = HorizonCoordinates & "-"
        HorizonCoordinates = HorizonCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        ' Topocentric azimuth and altitude are added only for bodies nearer than 1e10.
        If udtHBody.DistanceGeo < 10000000000.0# Then
            sDMS.ToDMS(Math.Round(udtHBody.AzTopo * 3600, lngPrecision) / 3600, udtTemp, True)
            HorizonCoordinates = HorizonCoordinates & frmMain.UnTranslateHBody(strHBody) & strTexts(730 + intLanguage) & vbCrLf & strTexts(726 + intLanguage) & " " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
            sDMS.ToDMS(Math.Round(udtHBody.AltTopo * 3600, lngPrecision) / 3600, udtTemp, True)
            HorizonCoordinates = HorizonCoordinates & " " & strTexts(728 + intLanguage) & " "
            If udtTemp.blnSign = False Then HorizonCoordinates = HorizonCoordinates & "-"
            HorizonCoordinates = HorizonCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf
        End If
        ' The refraction-corrected altitude is shown only when TrueHBody marks it valid. Otherwise
        ' the notice in the Else branch is written instead.
        If udtHBody.RefrValid = True Then
            ' Below 1° the seconds are rounded to one decimal fewer than lngPrecision. For
            ' example, AltRefr 0.5° with lngPrecision 2 is rounded to 0.1" and printed with
            ' strFormat(1). A precision of 0 is kept as it is, so the index never goes negative.
            sDMS.ToDMS(Math.Round(udtHBody.AltRefr * 3600, If(udtHBody.AltRefr >= 1 Or lngPrecision = 0, lngPrecision, lngPrecision - 1)) / 3600, udtTemp, True)
            HorizonCoordinates = HorizonCoordinates & strTexts(732 + intLanguage) & vbCrLf & strTexts(728 + intLanguage) & " "
            ' No minus sign is written for the refracted altitude, unlike the other altitude
            ' lines.
            HorizonCoordinates = HorizonCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'"
            ' When AltRefr is below 1° and lngPrecision is 0, neither branch runs, so the line
            ' ends at the minutes.
            If udtHBody.AltRefr >= 1 Then
                HorizonCoordinates = HorizonCoordinates & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
            ElseIf lngPrecision > 0 Then
                HorizonCoordinates = HorizonCoordinates & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision - 1)) & """"
            End If
            ' Compute ecliptic viewing angle (chi) of Moon here
            If strHBody = "Moon" Then
                ' BrightLimb fills dblDist, dblAngSize, dblMag and dblK by reference. dblK is
                ' printed under the azimuth label and dblMag after "Altitude". A cleared blnValid
                ' ends the report here.
                Call cMoon.BrightLimb(dblDate + dblTime, dblDist, dblAngSize, dblMag, dblK, blnValid, True)
                If blnValid = False Then Exit Function

                sDMS.ToDMS(Math.Round(dblK * 3600, lngPrecision) / 3600, udtTemp, True)
                HorizonCoordinates = HorizonCoordinates & vbCrLf & strTexts(734 + intLanguage) & vbCrLf & strTexts(726 + intLanguage) & " " & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'" & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """" & vbCrLf & "Altitude "
                ' dblMag uses the same below-1° precision rule as the refracted altitude above.
                sDMS.ToDMS(Math.Round(dblMag * 3600, If(dblMag >= 1 Or lngPrecision = 0, lngPrecision, lngPrecision - 1)) / 3600, udtTemp, True)
                If udtTemp.blnSign = False Then HorizonCoordinates = HorizonCoordinates & "-"
                HorizonCoordinates = HorizonCoordinates & udtTemp.intDegreesHours & "°" & udtTemp.intMinutes & "'"
                If dblMag >= 1 Then
                    HorizonCoordinates = HorizonCoordinates & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision)) & """"
                ElseIf lngPrecision > 0 Then
                    HorizonCoordinates = HorizonCoordinates & VB6.Format(udtTemp.dblSeconds, strFormat(lngPrecision - 1)) & """"
                End If
                ' Display time range of moonlight
                dblZOne = 6 - (dblDist + dblAngSize / 2) / 30
                ' Both ends of the range use 6 − (dblDist ± half of dblAngSize)/30. With dblDist
                ' 45 and dblAngSize 0.5, this gives 4.49167 and 4.50833.
                dblZTwo = 6 - (dblDist - dblAngSize / 2) / 30
                ' Each value is rounded to whole minutes with Int(z·60 + 0.5) and then split into
                ' hours and minutes with a two-digit minute field. 4.49167 becomes 270 minutes and
                ' prints as 4:30; 4.50833 becomes 271 minutes and prints as 4:31.
                HorizonCoordinates = HorizonCoordinates & vbCrLf & strTexts(736 + intLanguage) & Int(Int(dblZOne * 60 + 0.5) / 60) & ":" & VB6.Format(((Int(dblZOne * 60 + 0.5)) Mod 60), "00") & " to " & Int(Int(dblZTwo * 60 + 0.5) / 60) & ":" & VB6.Format(((Int(dblZTwo * 60 + 0.5)) Mod 60), "00") & strTexts(738 + intLanguage) & " "
            End If
        Else
            ' When the refraction values are not valid, a notice with the translated body name
            ' replaces the refraction and Moon sections.
            HorizonCoordinates = HorizonCoordinates & strTexts(666 + intLanguage) & " " & frmMain.UnTranslateHBody(strHBody) & strTexts(740 + intLanguage) & " "
        End If
        Exit Function
PROC_ERR:
        If Err.Number = 1 + vbObjectError Then
            VB.MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            ' Raising Err.Number again passes any unhandled error up to whoever called this report
            ' function.
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

End Class
