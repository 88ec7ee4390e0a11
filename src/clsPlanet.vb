' Computes a planet's heliocentric longitude, latitude and radius from coefficient series, and
' scores recorded sightings against computed visibility. HelioPlanet picks the planet by name and
' loads its coefficients through clsHBody.ReadHBody the first time that planet is asked for. It
' then either returns the cached result or calls helioplanet2, which evaluates the series. Shared
' module state includes the per-planet loaded flags, the save records, blnChangedInput, dblDate,
' dblTime and udtLocation. AnalyzeSightings reads 24-field records, builds a date and time through
' frmDate and frmTime, and writes a visibility probability for each qualifying record to
' Output.txt.
Imports Microsoft.VisualBasic.Compatibility

Friend Class clsPlanet

    ''' <summary>
    ''' Multiplier applied to the series result for R, so the distance comes back in kilometres
    ''' rather than astronomical units.
    ''' </summary>
    Const AU As Integer = 149597870
    Const TwoPi As Double = 6.28318530717959
    ''' <summary>
    ''' Results are memoised per planet in the matching save record. A call that fails in
    ''' helioplanet2 returns with blnValid False and leaves the cache holding the previous good
    ''' result.
    ''' </summary>
    Friend Sub HelioPlanet(ByRef strPlanet As String, ByRef dblFix As Double, _
            ByRef dblL As Double, ByRef dblB As Double, ByRef dblR As Double, _
            ByRef blnValid As Boolean)
        Dim udtHBody As New clsHBody

        On Error GoTo HandleErr
        blnValid = True

        ' Any dblFix whose magnitude is above this bound is rejected before any planet data is
        ' touched.
        If System.Math.Abs(dblFix) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet", _
                "Magnitude of dblFix too large: " & dblFix)
        End If

        Select Case strPlanet
            Case "Mercury"
                ' A cache hit needs four things: the planet already loaded, no blnChangedInput,
                ' the same dblFix, and a nonzero dblFix. A dblFix of exactly 0 therefore always
                ' recomputes.
                If blnMercury = True And Not blnChangedInput And _
                        dblFix = udtMercurySave.Fix_Renamed And dblFix <> 0.0# Then
                    dblL = udtMercurySave.L
                    dblB = udtMercurySave.B
                    dblR = udtMercurySave.R
                Else
                    ' Coefficients are read only once per planet. The loaded flag is set only
                    ' after the read call returns.
                    If Not blnMercury Then
                        Call udtHBody.ReadHBody(strPlanet, udtMercury, _
                            lngMoonLR, lngMoonB, udtStar)
                        blnMercury = True
                    End If

                    Call helioplanet2(udtMercury, dblFix, dblL, dblB, dblR, _
                        blnValid)
                    ' Exiting here skips both the cache update and the range checks below.
                    If Not blnValid Then Exit Sub

                    ' Stores the inputs and outputs so that a repeat call with the same dblFix can
                    ' skip the series evaluation.
                    udtMercurySave.Fix_Renamed = dblFix
                    udtMercurySave.L = dblL
                    udtMercurySave.B = dblB
                    udtMercurySave.R = dblR
                End If
            Case "Venus"
                If blnVenus And Not blnChangedInput And _
                        dblFix = udtVenusSave.Fix_Renamed And dblFix <> 0.0# Then
                    dblL = udtVenusSave.L
                    dblB = udtVenusSave.B
                    dblR = udtVenusSave.R
                Else
                    If Not blnVenus Then
                        Call udtHBody.ReadHBody(strPlanet, udtVenus, _
                            lngMoonLR, lngMoonB, udtStar)
                        blnVenus = True
                    End If

                    Call helioplanet2(udtVenus, dblFix, dblL, dblB, dblR, _
                        blnValid)
                    If Not blnValid Then Exit Sub

                    udtVenusSave.Fix_Renamed = dblFix
                    udtVenusSave.L = dblL
                    udtVenusSave.B = dblB
                    udtVenusSave.R = dblR
                End If
            Case "Earth"
                If blnEarth And Not blnChangedInput And _
                        dblFix = udtEarthSave.Fix_Renamed And dblFix <> 0.0# Then
                    dblL = udtEarthSave.L
                    dblB = udtEarthSave.B
                    dblR = udtEarthSave.R
                Else
                    If Not blnEarth Then
                        Call udtHBody.ReadHBody(strPlanet, udtEarth, _
                            lngMoonLR, lngMoonB, udtStar)
                        blnEarth = True
                    End If
                    Call helioplanet2(udtEarth, dblFix, dblL, dblB, dblR, _
                        blnValid)
                    If Not blnValid Then Exit Sub
                    udtEarthSave.Fix_Renamed = dblFix
                    udtEarthSave.L = dblL
                    udtEarthSave.B = dblB
                    udtEarthSave.R = dblR
                End If
            Case "Mars"
                If blnMars And Not blnChangedInput And _
                        dblFix = udtMarsSave.Fix_Renamed And dblFix <> 0.0# Then
                    dblL = udtMarsSave.L
                    dblB = udtMarsSave.B
                    dblR = udtMarsSave.R
                Else
                    If Not blnMars Then
                        Call udtHBody.ReadHBody(strPlanet, udtMars, _
                            lngMoonLR, lngMoonB, udtStar)
                        blnMars = True
                    End If
                    Call helioplanet2(udtMars, dblFix, dblL, dblB, dblR, _
                        blnValid)
                    If Not blnValid Then Exit Sub
                    udtMarsSave.Fix_Renamed = dblFix
                    udtMarsSave.L = dblL
                    udtMarsSave.B = dblB
                    udtMarsSave.R = dblR
                End If
            Case "Jupiter"
                If blnJupiter = True And Not blnChangedInput And _
                        dblFix = udtJupiterSave.Fix_Renamed And dblFix <> 0.0# Then
                    dblL = udtJupiterSave.L
                    dblB = udtJupiterSave.B
                    dblR = udtJupiterSave.R
                Else
                    If Not blnJupiter Then
                        Call udtHBody.ReadHBody(strPlanet, udtJupiter, _
                            lngMoonLR, lngMoonB, udtStar)
                        blnJupiter = True
                    End If
                    Call helioplanet2(udtJupiter, dblFix, dblL, dblB, dblR, _
                        blnValid)
                    If Not blnValid Then Exit Sub
                    udtJupiterSave.Fix_Renamed = dblFix
                    udtJupiterSave.L = dblL
                    udtJupiterSave.B = dblB
                    udtJupiterSave.R = dblR
                End If
            Case "Saturn"
                If blnSaturn = True And Not blnChangedInput And _
                        dblFix = udtSaturnSave.Fix_Renamed And dblFix <> 0.0# Then
                    dblL = udtSaturnSave.L
                    dblB = udtSaturnSave.B
                    dblR = udtSaturnSave.R
                Else
                    If Not blnSaturn Then
                        Call udtHBody.ReadHBody(strPlanet, udtSaturn, _
                            lngMoonLR, lngMoonB, udtStar)
                        blnSaturn = True
                    End If
                    Call helioplanet2(udtSaturn, dblFix, dblL, dblB, dblR, _
                        blnValid)
                    If Not blnValid Then Exit Sub
                    udtSaturnSave.Fix_Renamed = dblFix
                    udtSaturnSave.L = dblL
                    udtSaturnSave.B = dblB
                    udtSaturnSave.R = dblR
                End If
            ' An unrecognised name goes to the handler, which shows a message and returns with
            ' blnValid False. The outputs are left unchanged.
            Case Else
                Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet", _
                    "Invalid planet name: " & strPlanet)
        End Select
        ' Runs on cached values as well as fresh ones. Longitude must be in [0, 360), latitude in
        ' [-90, 90], and radius must not be negative.
        If dblL < 0.0# Or dblL >= 360.0# Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet", _
                "Invalid dblL: " & dblL)
        End If
        If dblB < -90.0# Or dblB > 90.0# Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet", _
                "Invalid dblB: " & dblB)
        End If
        If dblR < 0.0# Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet", _
                "Invalid dblR: " & dblR)
        End If
        Exit Sub

' Only errors numbered vbObjectError + 1 are turned into a message and blnValid False. Any other
' error is printed and raised again to the caller.
HandleErr:
        If (Err.Number = vbObjectError + 1) Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Sub
    ''' <summary>
    ''' Each of L, B and R is a polynomial in T whose coefficients are sums of A*cos(B + C*T). The
    ''' polynomial is evaluated Horner-style from the highest power down. With NL = 1 the loop gives
    ''' S1 after the first pass and S1*T + S0 after the second.
    ''' </summary>
    Friend Sub helioplanet2(ByRef udtPars As VSOP, ByRef dblFix As Double, _
            ByRef dblL As Double, ByRef dblB As Double, ByRef dblR As Double, _
            ByRef blnValid As Boolean)
        Dim udtJDE As New clsJDE

        Dim dblT As Double, dblU As Double
        Dim i1 As Integer, i2 As Integer

        On Error GoTo HandleErr
        blnValid = True

        If System.Math.Abs(dblFix) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet2", _
                "Magnitude of dblFix too large: " & dblFix)
        End If

        ' T is measured in thousands of Julian years from JD 2451545.0. For example, a JDE of
        ' 2451545 + 365250 gives T = 1, and a JDE of 2451545 gives T = 0.
        dblT = (udtJDE.fixed_jde(dblFix, blnValid) - 2451545.0#) / 365250.0#
        dblL = 0.0#

        ' Multiplying the running sum by T before adding the next lower-order sum is what raises
        ' each higher-order term to its power of T.
        For i1 = udtPars.NL To 0 Step (-1)
            dblL = dblL * dblT
            For i2 = 1 To udtPars.L(i1).N
                dblU = (udtPars.L(i1).B(i2) + dblT * udtPars.L(i1).C(i2))
                ' Brings the angle into [0, 2π) using the floor from Int. For example, 7 becomes
                ' about 0.717 and -1 becomes about 5.283. The cosine is unchanged; only the size
                ' of the argument is bounded.
                dblU = dblU - TwoPi * Int(dblU / TwoPi)
                dblL = dblL + udtPars.L(i1).A(i2) * Math.Cos(dblU)
            Next
        Next

        ' The sums are scaled by 1e8. Dividing gives radians, and RADCON converts
        ' radians to degrees. dblL must come out in [0, 360) or the check below raises.
        dblL = FracCirc((dblL / 100000000.0#) * RADCON)

        dblB = 0.0#

        ' The latitude series is evaluated the same way as the longitude series, using the NB
        ' powers and the B term table.
        For i1 = udtPars.NB To 0 Step (-1)
            dblB = dblB * dblT
            For i2 = 1 To udtPars.B(i1).N
                dblU = (udtPars.B(i1).B(i2) + dblT * udtPars.B(i1).C(i2))
                dblU = dblU - TwoPi * Int(dblU / TwoPi)
                dblB = dblB + udtPars.B(i1).A(i2) * Math.Cos(dblU)
            Next
        Next

        dblB = FracCirc((dblB / 100000000.0#) * RADCON)
        ' Turns the 0–360 result into a signed latitude. For example, 355 becomes -5, so small
        ' southern latitudes pass the range check below.
        If dblB >= 180 Then
            dblB = dblB - 360
        End If

        dblR = 0.0#

        ' The radius series is evaluated the same way as the other two, using the NR powers and
        ' the R term table.
        For i1 = udtPars.NR To 0 Step (-1)
            dblR = dblR * dblT
            For i2 = 1 To udtPars.R(i1).N
                dblU = (udtPars.R(i1).B(i2) + dblT * udtPars.R(i1).C(i2))
                dblU = dblU - TwoPi * Int(dblU / TwoPi)
                dblR = dblR + udtPars.R(i1).A(i2) * Math.Cos(dblU)
            Next
        Next

        ' The 1e8 scaling gives astronomical units, and multiplying by AU converts to kilometres.
        ' No angle wrapping is applied.
        dblR = (dblR / 100000000.0#) * AU

        If dblL < 0.0# Or dblL >= 360.0# Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet2", _
                "Invalid dblL: " & dblL)
        End If
        If dblB < -90.0# Or dblB > 90.0# Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet2", _
                "Invalid dblB: " & dblB)
        End If
        If dblR < 0.0# Then
            Err.Raise(vbObjectError + 1, "cPlanet.HelioPlanet2", _
                "Invalid dblR: " & dblR)
        End If
        Exit Sub
' Follows the same error policy as HelioPlanet. Because this handler sets blnValid False,
' HelioPlanet's check after the call exits before caching.
HandleErr:
        If (Err.Number = vbObjectError + 1) Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Sub

    ''' <summary>
    ''' Each record in PlanetSightings.txt is 24 consecutive input fields. By offset: 0 is echoed to
    ''' output; 3–5 name the location; 7 is the date; 8 is passed with each time string; 9 is the
    ''' body name; 10 and 12–15 and 17–20 are Y/N flags; 11 and 16 are time strings.
    ''' </summary>
    Friend Sub AnalyzeSightings()
        Dim udtSun As New clsSun
        Dim udtHBody As New clsHBody
        Dim strLines() As String
        Dim sngProbVis As Double
        Dim lngDate As Integer
        Dim blnValid As Boolean
        Dim shDays As Short
        Dim blnSee As Boolean

        ' Star data is read once per session, guarded by blnStarRead.
        If blnStarRead = False Then
            Call udtHBody.ReadHBody("Star", udtMercury, lngMoonLR, _
                lngMoonB, udtStar)
            blnStarRead = True
        End If

        ReDim strLines(0)
        Dim strFile As String = "PlanetSightings.txt"

        ' Read file
        FileOpen(2, strFile, OpenMode.Input, OpenAccess.Read)
        Dim i2 As Short, i1 As Short
        i2 = 0
        Do While Not EOF(2)
            ' The array grows by one 24-slot record per pass. If the file ends partway through a
            ' record, that record's remaining slots are left unset.
            ReDim Preserve strLines(24 * (i2 + 1) - 1)
            For i1 = 0 To 23
                If Not EOF(2) Then
                    Input(2, strLines(i2 * 24 + i1))
                End If
            Next
            i2 = i2 + 1
        Loop

        FileClose(2)
        ' Counts every started record, including a partial last one.
        Dim sh As Short = i2
        ' We now have all lines in array strLines
        FileOpen(2, "Output.txt", OpenMode.Output, OpenAccess.Write)
        ' The Finally clause closes Output.txt even if a record throws. File number 2 can be
        ' reused here because the input file was closed first.
        Try
        For i2 = 0 To sh - 1

            Dim lnStart As Short = i2 * 24 ' Line start
            Dim strPlanet As String = strLines(lnStart + 9)

            ' shDays receives a day offset, which is added to the date below. Field 16 is tried
            ' only when field 11 does not parse.
            Call frmTime.TimeFromString(strLines(lnStart + 11), _
                strLines(lnStart + 8), shDays, blnValid)
            If Not blnValid Then
                Call frmTime.TimeFromString(strLines(lnStart + 16), _
                    strLines(lnStart + 8), shDays, blnValid)
            End If
            If Not blnValid Then Continue For
            Call frmDate.DateFromString(strLines(lnStart + 7), _
                blnValid)
            If Not blnValid Then Continue For
            ' dblDate is shared state and is set before the date and time are combined into
            ' lngDate.
            dblDate = frmDate.EvaluateDate(udtDate, blnValid) + shDays
            Call frmTime.EvaluateTime(blnValid)
            lngDate = frmDate.ToLngDate(dblDate + dblTime, _
                blnValid)
            ' In VB.NET, And and Or evaluate both operands. EveningSight is therefore called twice
            ' for every record, whatever the flags hold, and blnValid ends up holding the result
            ' of the later call. A record qualifies when field 10 is Y and either the evening
            ' pattern (12 Y, 13–15 N) matches an evening sighting or the morning pattern (17 Y,
            ' 18–20 N) matches a non-evening one, and the body is one of the six names listed.
            blnSee = (strLines(lnStart + 10) = "Y" And _
                ((strLines(lnStart + 12) = "Y" And _
                strLines(lnStart + 13) = "N" And _
                strLines(lnStart + 14) = "N" And _
                strLines(lnStart + 15) = "N" And _
                    udtHBody.EveningSight(strPlanet, _
                        lngDate, blnValid)) Or _
                (strLines(lnStart + 17) = "Y" And _
                strLines(lnStart + 18) = "N" And _
                strLines(lnStart + 19) = "N" And _
                strLines(lnStart + 20) = "N" And _
                    Not udtHBody.EveningSight(strPlanet, _
                        lngDate, blnValid)))) And _
               (strPlanet = "Mercury" Or _
                strPlanet = "Venus" Or _
                strPlanet = "Mars" Or _
                strPlanet = "Jupiter" Or _
                strPlanet = "Saturn" Or _
                strPlanet = "Sirius")
            ' Records that do not qualify are skipped silently and produce no output line.
            If blnSee And blnValid Then
                ' ...and see planet or Sirius
                frmLocation.GetPositionFromName(strLines(lnStart + 3), _
                    strLines(lnStart + 4), strLines(lnStart + 5), _
                    blnValid, udtLocation, False)
                ' The location lookup fills udtLocation, so HBProbVis computes for that place.
                If blnValid Then
                    sngProbVis = udtHBody.HBProbVis(strPlanet, _
                        dblDate + dblTime, blnValid)
                    ' Writes one output line per qualifying record: field 0, the date field and
                    ' the probability.
                    PrintLine(2, strLines(lnStart), _
                        strLines(lnStart + 7), sngProbVis)
                End If
            End If
        Next
        Finally
            ' Also runs when the loop exits normally, so this is the only close of Output.txt.
            FileClose(2)
        End Try
    End Sub

End Class
