Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class clsHBody

    Private Const PI As Double = 3.14159265358979
    ''' <summary>
    ''' Equals ln(10)/2.5, so dividing the natural log of a brightness ratio by it gives magnitudes.
    ''' A disk half covered is -ln(0.5)/0.921 = 0.75 magnitude fainter.
    ''' </summary>
    Private Const NATTOMAG As Double = 0.9210340371976

    ' ***********************************************************************************************
    ' PURPOSE: To calculate the probability of visibility of a heavenly body without the aid of
    '          optical equipment.
    ' INPUT:   dblFix As Double
    '          strHBody As String, which gives the planet, moon, or star for which the
    '              probability of visbility is calculated. The following strings are recognized
    '              for solar system objects:
    '                  "Sun"
    '                  "Moon"
    '                  "Mercury"
    '                  "Venus"
    '                  "Mars"
    '                  "Jupiter"
    '                  "Saturn"
    '          If strHBody is the name of a star in the star list, then this is used instead to
    '          calculate its magnitude and probability of visibility. An error is raised if the
    '          argument is invalid.
    ' OUTPUT:  HBProbVis gives the probability of visibility
    '          blnValid = True if inputs are valid.
    ' ***********************************************************************************************
    Friend Function HBProbVis(ByRef strHBody As String, ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        ' VARIABLES
        Dim dblAltMoonBright As Double, dblAltMoonRefrBright As Double, dblMoonLibration As Double, dblAzMoonBright As Double
        Dim dblFovMag As Double, dblPerMag As Double
        Dim dblKExtMoon As Double, dblKExtHBodyAlt As Double, dblKExtHBodyToDir As Double, dblKExtHBodyAway As Double
        Dim dblMoonFracIllum As Double
        Dim dblXMoon As Double, dblXHBodyToDir As Double, dblXHBodyAway As Double
        Dim udtHBody As HBody, udtSun As HBody
        Dim objSky As New clsSky
        Dim objMoon As New clsMoon
        Dim dblPhaseAngle As Double, dblMoonMag As Double, dblBSkyMoon As Double, dblLogBSkyMoon As Double
        Dim dblHBodyMag As Double, dblHBodyToHObjElong As Double, dblInnerArc As Double, dblOuterArc As Double
        Dim dblUsefulWidth As Double

        On Error GoTo L_ErrorHandler

        ' BEGIN
        blnValid = True

        ' Set up the HBody structure for the heavenly body
        TrueHBody(strHBody, dblFix, udtHBody, blnValid)
        ' Each failed step exits at once. Callers must test blnValid, not the returned value.
        If Not blnValid Then Exit Function

        ' Set up the HBody structure for the Sun
        TrueHBody("Sun", dblFix, udtSun, blnValid)
        If Not blnValid Then Exit Function

        ' Calculate the magnitude for the heavenly body
        dblHBodyMag = Magnitude(strHBody, udtHBody, dblFix, blnValid, dblFovMag, dblPerMag)

        ' Compute the probability of visibility if the topocentric altitude is worth doing
        ' calculations. If not, the probability is 0.
        If udtHBody.RefrValid Then
            ' For the Moon, brightness is judged at the bright limb. BrightLimb runs once without
            ' refraction and once with it (last argument True); the second call overwrites the
            ' azimuth.
            If strHBody = "Moon" Then
                ' Find out how much of the Moon's limb is illuminated presently
                objMoon.BrightLimb(dblFix, dblMoonLibration, dblMoonFracIllum, dblAltMoonBright, dblAzMoonBright, blnValid, False)
                If Not blnValid Then Exit Function
                ' Do everything again, but with the refraction added on
                objMoon.BrightLimb(dblFix, dblMoonLibration, dblMoonFracIllum, dblAltMoonRefrBright, dblAzMoonBright, blnValid, True)
                If Not blnValid Then Exit Function
            Else
                ' Other bodies use their own position, so the Moon-named variables then hold this
                ' body's values.
                dblAltMoonBright = udtHBody.AltTopo
                dblAltMoonRefrBright = udtHBody.AltRefr
                dblAzMoonBright = udtHBody.AzTopo
            End If

            ' dblMoonMag is this body's magnitude corrected by DeltaM at the chosen point. The
            ' difference dblMoonMag - dblHBodyMag below is that same correction, also applied to
            ' the fovial and peripheral magnitudes.
            dblMoonMag = dblHBodyMag + objSky.DeltaM(dblFix, dblAltMoonBright, dblAzMoonBright, 2, blnValid)
            If Not blnValid Then Exit Function

            ' Find the component of brightness of the sky near the heavenly body with no Moon or
            ' object present.
            dblBSkyMoon = objSky.BSky(dblFix, dblAltMoonBright, dblAzMoonBright, 2, blnValid, False, 0)
            If Not blnValid Then Exit Function

            ' Solve for the extinction factors, for later use.
            Call objSky.GetK(dblFix, 2, udtSun.RATopo, udtSun.HourAngTopo, dblKExtMoon, dblKExtHBodyAlt, dblKExtHBodyToDir, dblKExtHBodyAway, dblAltMoonRefrBright, blnValid, True)
            If Not blnValid Then Exit Function

            ' Find the X factors
            objSky.GetX(dblFix, 2, 90 - dblAltMoonBright, 90 - dblAltMoonRefrBright, dblXMoon, dblXHBodyToDir, dblXHBodyAway, blnValid)
            If Not blnValid Then Exit Function

            ' Find the probability of visibility of the heavenly body
            Select Case strHBody
                Case "Sun"
                    HBProbVis = objSky.ProbVis(dblFix, udtHBody.AltTopo, udtHBody.AzTopo, dblFovMag + dblMoonMag - dblHBodyMag, dblPerMag + dblMoonMag - dblHBodyMag, dblKExtMoon, dblXMoon, blnValid)
                    If Not blnValid Then Exit Function

                Case "Moon"
                    ' Width of the bright limb
                    If dblMoonFracIllum >= 180 Then
                        dblOuterArc = 180
                    Else
                        dblOuterArc = 180 - (180 - dblMoonFracIllum) * 1
                        If dblOuterArc < 0 Then dblOuterArc = 0
                    End If

                    dblUsefulWidth = objSky.UsefulWidth(dblBSkyMoon)
                    dblLogBSkyMoon = Log10(dblBSkyMoon)
                    dblPhaseAngle = acosD(2 * udtHBody.Phase - 1)

                    dblInnerArc = (1 - Square((1 - udtHBody.Phase) * udtHBody.Radius / (udtHBody.Radius - dblUsefulWidth))) _
                                    / (1 - Square(1 - udtHBody.Phase))
                    ' A non-positive ratio leaves no inner arc; clamping it avoids the square root
                    ' of a negative number.
                    If dblInnerArc <= 0 Then
                        dblInnerArc = 0
                    Else
                        dblInnerArc = asinD(Math.Sqrt(dblInnerArc)) * 2
                    End If

                    If dblPhaseAngle <= 90 Then
                        dblHBodyToHObjElong = Math.Abs(El2(tanD(180 - dblInnerArc / 2), _
                                                        cosD(dblPhaseAngle), 1, Square(cosD(dblPhaseAngle))))
                    Else
                        dblHBodyToHObjElong = Math.Abs(El2(tanD(dblInnerArc / 2), _
                                                        cosD(dblPhaseAngle), 1, Square(cosD(dblPhaseAngle))))
                    End If

                    ' Check this width against the circumference
                    If dblHBodyToHObjElong > PI * dblOuterArc / 360 Then
                        Err.Raise(vbObjectError + 1, "cHBody.HBProbVis", "Inner perimeter of Moon (" & CStr(dblHBodyToHObjElong * 2 * udtHBody.Radius) _
                              & ") is larger than the outer perimeter (" & CStr(udtHBody.Radius * PI * dblOuterArc / 180))
                    End If

                    ' Convert to a full solid angle
                    dblHBodyToHObjElong = udtHBody.Radius * (PI * dblOuterArc / 180 + 2 * dblHBodyToHObjElong)

                    HBProbVis = objSky.ProbVis(dblFix, udtHBody.AltTopo, udtHBody.AzTopo, dblFovMag + dblMoonMag - dblHBodyMag, dblPerMag + dblMoonMag - dblHBodyMag, dblKExtMoon, dblXMoon, blnValid)
                    If Not blnValid Then Exit Function

                Case Else ' The heavenly body is one of the planets or a star
                    HBProbVis = objSky.ProbVis(dblFix, udtHBody.AltTopo, udtHBody.AzTopo, dblMoonMag, 100000, dblKExtMoon, dblXMoon, blnValid)
                    If Not blnValid Then Exit Function
            End Select
        Else
            HBProbVis = 0
        End If

        ' NORMAL EXIT
        Exit Function

        ' ERROR-HANDLING CODE
L_ErrorHandler:
        ' Handled errors set blnValid = False for the caller. Others are written to debug output
        ' and raised again with their number.
        If Err.Number = vbObjectError + 1 Then
            ' Handled error, written to exit nicely.
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            ' Set blnValid = False to make sure no output is printed
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
        Exit Function
    End Function

    Friend Function Magnitude(ByRef strHBody As String, ByRef udtHBody As HBody, ByRef dblFix As Double, _
                               ByRef blnValid As Boolean, Optional ByRef dblFovMag As Double = 0.0#, _
                               Optional ByRef dblPerMag As Double = 0.0#) As Double
        ' PURPOSE:  To find the topocentric magnitude of a planet, moon, or star at the specified
        '           time.
        ' INPUT:    strHBody As String, which gives the planet, moon, or star for which the
        '            magnitude is calculated. The following strings are recognized
        '            for solar system objects:
        '                  "Sun"       "Mars"      "Saturn"
        '                  "Moon"      "Jupiter"
        '                  "Mercury"   "Venus"
        '           If strHBody is the name of a star in the star list, then this is used instead to
        '           calculate its magnitude. An error is raised if the argument is invalid.
        '           udtHBody is the HBody structure of the heavenly body
        ' OUTPUT:   Magnitude in function value
        '           dblFovMag and dblPerMag give the fovial and peripheral magnitudes

        ' VARIABLES
        Dim intMaxEntries As Integer
        Dim udtMoon As HBody, udtSun As HBody
        Dim dblRingMajorAxis As Double, dblArcSun As Double, dblArcMoon As Double, dblRingTilt As Double
        Dim dblRingMinorAxis As Double, dblDistMoonSun As Double, dblDeltaU As Double, dblFracVisible As Double
        Dim dblPHBodyObj As Double, dblSaturnLong As Double, dblSaturnLat As Double, dblRingNode As Double, dblOverlap As Double
        Dim dblDistProduct As Double, dblJ2000 As Double, dblU1 As Double, dblU2 As Double, dblInnerOverlap As Double
        Dim CoefMoonMagnitude(2) As Double
        Dim objReadResource As New clsReadResource
        Dim objSun As New clsSun
        Dim i As Short, d As Short
        Dim intEntry As Integer
        Dim DegMoonIdx As Short
        Dim strMoonMag() As String

        On Error GoTo L_ErrorHandler

        ' BEGIN
        blnValid = True

        Select Case strHBody
            Case "Sun" ' Sun
                ' Magnitude of the Sun at its topocentric distance
                Magnitude = -26.73 + 5 * Log10(udtHBody.DistanceTopo / 149597870.0)

                ' Find the fraction of the Sun's disk that is not covered by the Moon
                TrueHBody("Moon", dblFix, udtMoon, blnValid)
                If Not blnValid Then Exit Function
                dblInnerOverlap = 0
                dblOverlap = 0
                If udtMoon.ElongationTopo < udtMoon.Radius + udtHBody.Radius Then
                    dblOverlap = (udtMoon.Radius + udtHBody.Radius - udtMoon.ElongationTopo) / 2 / udtHBody.Radius
                    ' Centers closer than the radius difference put one disk inside the other.
                    ' dblInnerOverlap is then positive when the Moon is the larger disk (total)
                    ' and negative when it is the smaller (annular).
                    If udtMoon.ElongationTopo < Math.Abs(udtMoon.Radius - udtHBody.Radius) Then
                        dblInnerOverlap = (udtMoon.Radius - udtHBody.Radius - udtMoon.ElongationTopo) / 2 / udtHBody.Radius
                    End If
                End If

                If dblInnerOverlap > 0 Then
                    ' Total eclipse
                    dblFracVisible = 0.00000001
                ElseIf dblInnerOverlap < 0 Then
                    ' Annular eclipse
                    dblFracVisible = 1 - Square(udtMoon.Radius / udtHBody.Radius)
                    If dblFracVisible < 0.00000001 Then dblFracVisible = 0.00000001
                ElseIf dblOverlap > 0 Then
                    ' Partial eclipse: area of the overlapping segments of the two disks
                    dblArcSun = 2 * acosD((Square(udtHBody.Radius) + Square(udtMoon.ElongationTopo) - Square(udtMoon.Radius)) / 2 / udtHBody.Radius / udtMoon.ElongationTopo) / RADCON
                    dblArcMoon = 2 * acosD((Square(udtMoon.Radius) + Square(udtMoon.ElongationTopo) - Square(udtHBody.Radius)) / 2 / udtMoon.Radius / udtMoon.ElongationTopo) / RADCON
                    dblFracVisible = 1 - (Square(udtHBody.Radius) * (dblArcSun - Math.Sin(dblArcSun)) + Square(udtMoon.Radius) * (dblArcMoon - Math.Sin(dblArcMoon))) / Square(udtHBody.Radius) / 2 / PI
                    If dblFracVisible < 0.00000001 Then dblFracVisible = 0.00000001
                Else
                    dblFracVisible = 1
                End If

                ' A fraction outside 0.00000001..1 raises the handled error, which sets blnValid =
                ' False.
                If dblFracVisible > 1 Or dblFracVisible < 0.00000001 Then
                    Err.Raise(vbObjectError + 1, "cHBody.Magnitude", "dblFracVisible out of range: " & CStr(dblFracVisible))
                End If
                ' The 0.00000001 floor caps the dimming at -ln(0.00000001)/NATTOMAG = 20
                ' magnitudes and keeps Log finite, so a total eclipse still yields a number.
                Magnitude = Magnitude - Math.Log(dblFracVisible) / NATTOMAG
                dblFovMag = Magnitude + 0.29
                ' Both offsets are applied after the eclipse term, so the fovial and peripheral
                ' magnitudes dim with the Sun.
                dblPerMag = Magnitude + 0.04

            Case "Moon" ' Moon
                ' The phase angle follows from the illuminated fraction k: k = 1 gives 0 degrees
                ' and k = 0.5 gives 90.
                dblPHBodyObj = acosD(2 * udtHBody.Phase - 1)

                If Not blnMoonMagRead Then
                    ReDim strMoonMag(0)
                    objReadResource.ReadResource(My.Resources.MoonMag, strMoonMag, intMaxEntries, "_"c, "'"c, True, ","c)

                    ' The resource is a flat list holding, for each of 181 rows, one phase angle
                    ' (checked to lie in 0..180 but not stored) followed by three magnitudes in
                    ' -20..25. Fewer than 724 entries raises the truncation error. Row i is used
                    ' as phase i degrees, so rows must run 0, 1, ... 180 in order.
                    intEntry = -1 : i = 0
                    Do
                        intEntry = intEntry + 1
                        If intEntry >= intMaxEntries Then
                            Err.Raise(vbObjectError + 1, "clsHBody.Magnitude", "Error in MoonMag file: File truncated at entry: " & CStr(intEntry - 1))
                        End If
                        If Not GetValue(strMoonMag(intEntry), "Double", 0, 180, True, False) Then
                            Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", "Invalid phase angle in file MoonMag, entry " & CStr(i) & ": " & strMoonMag(intEntry))
                        End If

                        d = 0
                        Do
                            intEntry = intEntry + 1
                            If intEntry >= intMaxEntries Then
                                Err.Raise(vbObjectError + 1, "clsHBody.Magnitude", "Error in MoonMag file: File truncated at file record: " & CStr(intEntry - 1))
                            End If
                            If Not GetValue(strMoonMag(intEntry), "Double", -20, 25, False, False) Then
                                Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", "Invalid magnitude in file MoonMag at file record " & CStr(i) & ": " & strMoonMag(intEntry))
                            End If
                            ' Column 0 feeds Magnitude, column 1 dblFovMag and column 2 dblPerMag
                            ' below.
                            dblMoonMag(d, i) = CDbl(strMoonMag(intEntry))
                            d = d + 1
                            ' Loop exits after reading the three numbers of one line in file MoonMag
                        Loop While d <= 2
                        i = i + 1
                    Loop Until i > 180

                    ' Release the parsed strings; only dblMoonMag is kept.
                    ReDim strMoonMag(-1)
                    blnMoonMagRead = True
                End If

                ' Interpolate the magnitude in the table
                ' Find the bracketing indices in degrees phase, dblPHBodyObj, from dblMoonMag() to use
                DegMoonIdx = Int(dblPHBodyObj) - 0.5
                If DegMoonIdx < 0 Then
                    ' Lapping over the 0 boundary
                    CoefMoonMagnitude(0) = dblMoonMag(0, 1)
                    CoefMoonMagnitude(1) = dblMoonMag(0, 0)
                    CoefMoonMagnitude(2) = dblMoonMag(0, 1)
                Else
                    ' Clamp so that DegMoonIdx + 2 stays within row 180, the last table row.
                    If DegMoonIdx > 178 Then DegMoonIdx = 178
                    CoefMoonMagnitude(0) = dblMoonMag(0, DegMoonIdx)
                    CoefMoonMagnitude(1) = dblMoonMag(0, DegMoonIdx + 1)
                    CoefMoonMagnitude(2) = dblMoonMag(0, DegMoonIdx + 2)
                End If
                TrueHBody("Sun", dblFix, udtSun, blnValid)
                If Not blnValid Then Exit Function
                ' Moon-Sun distance in AU
                dblDistMoonSun = Math.Sqrt(Square(udtHBody.DistanceTopo) + Square(udtSun.DistanceTopo) - 2 * udtHBody.DistanceTopo * udtSun.DistanceTopo * cosD(udtHBody.ElongationTopo)) / 149597870.0
                If dblDistMoonSun < 0.9 Or dblDistMoonSun > 1.1 Then
                    Err.Raise(vbObjectError + 1, "cHBody.Magnitude", "Invalid Moon-Sun distnce " & CStr(dblDistMoonSun))
                End If
                ' Table values refer to 384400 km from Earth and 1 AU from the Sun. At 405000 km
                ' and 1.01 AU the term is 5*log10(1.0536*1.01) = +0.135 magnitude.
                Magnitude = Interp(CoefMoonMagnitude, (dblPHBodyObj - DegMoonIdx), 3, False) + 5 * Log10(udtHBody.DistanceTopo / 384400 * dblDistMoonSun)

                ' Find the fovial and peripheral magnitudes
                If DegMoonIdx < 0 Then
                    CoefMoonMagnitude(0) = dblMoonMag(1, 1)
                    CoefMoonMagnitude(1) = dblMoonMag(1, 0)
                    CoefMoonMagnitude(2) = dblMoonMag(1, 1)
                Else
                    If DegMoonIdx > 178 Then DegMoonIdx = 178
                    CoefMoonMagnitude(0) = dblMoonMag(1, DegMoonIdx)
                    CoefMoonMagnitude(1) = dblMoonMag(1, DegMoonIdx + 1)
                    CoefMoonMagnitude(2) = dblMoonMag(1, DegMoonIdx + 2)
                End If
                dblFovMag = Interp(CoefMoonMagnitude, (dblPHBodyObj - DegMoonIdx), 3, False) + 5 * Log10(udtHBody.DistanceTopo / 384400 * dblDistMoonSun)

                If DegMoonIdx < 0 Then
                    CoefMoonMagnitude(0) = dblMoonMag(2, 1)
                    CoefMoonMagnitude(1) = dblMoonMag(2, 0)
                    CoefMoonMagnitude(2) = dblMoonMag(2, 1)
                Else
                    If DegMoonIdx > 178 Then DegMoonIdx = 178
                    CoefMoonMagnitude(0) = dblMoonMag(2, DegMoonIdx)
                    CoefMoonMagnitude(1) = dblMoonMag(2, DegMoonIdx + 1)
                    CoefMoonMagnitude(2) = dblMoonMag(2, DegMoonIdx + 2)
                End If
                dblPerMag = Interp(CoefMoonMagnitude, (dblPHBodyObj - DegMoonIdx), 3, False) + 5 * Log10(udtHBody.DistanceTopo / 384400 * dblDistMoonSun)

            Case "Mercury", "Venus", "Mars", "Jupiter", "Saturn"
                ' Phase angle of the planet
                dblPHBodyObj = acosD(2 * udtHBody.Phase - 1)
                ' Product of the Sun-planet and Earth-planet distances, in AU squared
                dblDistProduct = Math.Abs(sinD(udtHBody.ElongationTopo) * udtHBody.DistanceTopo / sinD(180 - udtHBody.ElongationTopo - dblPHBodyObj) _
                                    * udtHBody.DistanceTopo / 149597870.0 / 149597870.0)

                Select Case strHBody
                    Case "Mercury"
                        Magnitude = 1.16 + 5 * Log10(dblDistProduct) + (dblPHBodyObj - 50) * (0.02838 + (dblPHBodyObj - 50) * 0.0001023)
                    Case "Venus"
                        Magnitude = -4 + 5 * Log10(dblDistProduct) + dblPHBodyObj * (0.01322 + dblPHBodyObj * dblPHBodyObj * 4.247E-07)
                    Case "Mars"
                        Magnitude = -1.3 + 5 * Log10(dblDistProduct) + dblPHBodyObj * 0.01486
                    Case "Jupiter"
                        Magnitude = -8.93 + 5 * Log10(dblDistProduct)
                    Case "Saturn"
                        ' Saturn with its rings
                        dblJ2000 = ToJ2000(dblFix, blnValid)
                        If Not blnValid Then Exit Function
                        ' From here dblPHBodyObj holds an angle for the ring geometry, no longer
                        ' the phase angle. dblDistProduct was computed above with the true phase
                        ' angle, so that line must stay before this one.
                        dblPHBodyObj = 28.075216 - dblJ2000 * (0.012998 - 0.000004 * dblJ2000)
                        dblRingNode = 169.50847 + dblJ2000 * (1.394681 + 0.000412 * dblJ2000)
                        dblRingTilt = asinD(sinD(dblPHBodyObj) * cosD(udtHBody.EclDecl) * sinD(udtHBody.EclLong - dblRingNode) - cosD(dblPHBodyObj) * sinD(udtHBody.EclDecl))
                        dblRingMajorAxis = 0.10426388888888889 / udtHBody.DistanceGeo * 149597870.0
                        dblRingMinorAxis = dblRingMajorAxis * sinD(Math.Abs(dblRingTilt))
                        ' udtSaturnSave is never set in this method, so its L, B and R must already
                        ' describe Saturn at the same instant as udtHBody.
                        dblSaturnLong = udtSaturnSave.L - 0.01759 / udtSaturnSave.R
                        dblSaturnLat = udtSaturnSave.B - 0.000764 * cosD(udtSaturnSave.L - 113.6655 - 0.8771 * dblJ2000) / udtSaturnSave.R
                        dblU1 = atn2D(sinD(dblPHBodyObj) * sinD(dblSaturnLat) + cosD(dblPHBodyObj) * cosD(dblSaturnLat) * sinD(dblSaturnLong - dblRingNode), _
                                      cosD(dblSaturnLat) * cosD(dblSaturnLong - dblRingNode))
                        dblU2 = atn2D(sinD(dblPHBodyObj) * sinD(udtHBody.EclDecl) + cosD(dblPHBodyObj) * cosD(udtHBody.EclDecl) * sinD(udtHBody.EclLong - dblRingNode), _
                                      cosD(udtHBody.EclDecl) * cosD(udtHBody.EclLong - dblRingNode))
                        ' Bring dblU1 and dblU2 within 180 degrees of each other first, so
                        ' dblDeltaU is measured the short way round: 350 and 10 give 20, not 340.
                        If dblU1 - dblU2 < -180 Then
                            dblU1 = dblU1 + 360
                        ElseIf dblU1 - dblU2 > 180 Then
                            dblU2 = dblU2 + 360
                        End If
                        dblDeltaU = Math.Abs(dblU1 - dblU2)
                        Magnitude = -8.68 + 5 * Log10(dblDistProduct) + 0.044 * Math.Abs(dblDeltaU) - 2.6 * sinD(Math.Abs(dblRingTilt)) _
                                    + 1.25 * Square(sinD(dblRingTilt))
                End Select
                dblFovMag = Magnitude
                ' Planets and stars get a fixed peripheral value of 30. HBProbVis does not pass it
                ' for them and uses 100000 instead.
                dblPerMag = 30

            Case Else ' Only non-solar body option supported: Stars
                ' Search for the star in the star list.
                ' Quit the program if the star cannot be found.
                i = 0
                ' The loop stops on the last entry whether or not it matches, so the name is
                ' tested again below. The first entry with that name wins.
                Do While i < intNStars - 1 And Not (strHBody = udtStar(i).strName(0))
                    i = i + 1
                Loop
                If Not (strHBody = udtStar(i).strName(0)) Then
                    Err.Raise(vbObjectError + 1, "cHBody.Magnitude", "Invalid strHBody " & strHBody)
                    End
                End If

                ' 30856800000000 km is one parsec, so dblDist is treated as parsecs. The log term
                ' shifts the catalogue magnitude by the ratio of the geocentric distance to that
                ' distance.
                Magnitude = udtStar(i).dblMag + 5 * Log10(udtHBody.DistanceGeo / udtStar(i).dblDist / 30856800000000.0)
                dblFovMag = Magnitude
                dblPerMag = 30
        End Select

        Exit Function

L_ErrorHandler:
        ' Only vbObjectError + 1 is reported and turned into blnValid = False; Magnitude may
        ' already hold a partial value, so callers must test blnValid. Other errors go back to the
        ' caller.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            ' Set blnValid = False to disable printing of output by the calling function
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

    ' ***********************************************************************************************
    ' PURPOSE: To calculate the complete elliptic integral of the second kind using an
    '          arithmetic geometric mean.
    ' INPUT:   dblX As Double for tangent half the polar angle for incomplete integral
    '          dblQQC As Double for complementary square root of elliptic function modulus (parameter)
    '          dblAA As Double and dblBB As Double, the coefficients of the integrand
    ' OUTPUT:  El2 is the elliptic integral of the second kind
    ' ***********************************************************************************************
    Public Function El2(ByRef dblX As Double, ByRef dblQQC As Double, ByRef dblAA As Double, ByRef dblBB As Double) As Double
        ' VARIABLES
        Dim blnDo As Boolean
        Dim dblA0 As Double, dblB0 As Double, dblAA1 As Double, dblSUM2 As Double, dblCA As Double
        Dim dblA1 As Double, dblD0 As Double, dblPrevAA As Double, dblD1 As Double
        Dim intNP3 As Short
        Dim dblC0 As Double, dblC1 As Double, dblInvX As Double, dblEL2 As Double

        ' BEGIN
        ' El2 is 0 at the origin.
        If dblX = 0 Then
            El2 = 0

        ElseIf dblQQC <> 0 Then
            dblC1 = dblQQC
            dblA0 = dblAA
            dblB0 = dblBB
            ' Square of tangent
            dblAA1 = dblX * dblX
            dblSUM2 = 1 + dblAA1
            dblC0 = Math.Sqrt((1 + dblAA1 * dblC1 * dblC1) / dblSUM2)
            dblSUM2 = dblX / dblSUM2
            dblAA1 = dblSUM2 / (dblC0 + dblC0)
            dblD0 = dblA0
            dblEL2 = dblD0 - dblB0
            dblA0 = 0.5 * (dblB0 + dblA0)
            dblInvX = Math.Abs(1 / dblX)
            dblPrevAA = 0
            intNP3 = 0
            dblA1 = 1
            ' Only the magnitude of dblQQC matters from here.
            dblC1 = Math.Abs(dblC1)

            ' Tracking variable for the end of the iteration
            blnDo = False
            Do While Not blnDo
                dblB0 = dblB0 + dblD0 * dblC1
                dblCA = dblA1 * dblC1
                dblD1 = dblCA / dblC0
                dblSUM2 = dblSUM2 + dblPrevAA * dblD1
                dblPrevAA = dblAA1
                dblD0 = dblA0
                dblC0 = dblC0 + dblD1
                dblAA1 = 0.5 * (dblSUM2 / dblC0 + dblAA1)
                dblD1 = dblA1
                dblA1 = dblA1 + dblC1
                dblA0 = 0.5 * (dblB0 / dblA1 + dblA0)
                dblInvX = dblInvX - dblCA / dblInvX
                ' A zero dblInvX is replaced by a large value so the next division and the final
                ' Atan stay defined.
                If dblInvX = 0 Then dblInvX = Math.Sqrt(dblCA) * 1.0E+9
                ' Iteration stops once the two means agree within 0.03 percent of dblD1.
                If Math.Abs(dblD1 - dblC1) <= 0.0003 * dblD1 Then
                    blnDo = True
                Else
                    dblC1 = Math.Sqrt(dblCA) * 2
                    ' intNP3 counts half turns of the angle. It doubles with each halving step and
                    ' gains one when dblInvX turns negative; the final step adds PI times it back.
                    intNP3 = intNP3 * 2
                    If dblInvX < 0 Then intNP3 = intNP3 + 1
                End If
            Loop
            ' Quadrant shift
            If dblInvX < 0 Then intNP3 = intNP3 + 1
            dblCA = (Math.Atan(dblA1 / dblInvX) + PI * intNP3) * dblA0 / dblA1
            ' The integral is odd in dblX.
            If dblX < 0 Then dblCA = -dblCA
            El2 = dblCA + dblAA1 * dblEL2
        Else
            ' With dblQQC = 0 the function only shows a message and returns 0.
            MsgBox("Bad dblQQC in El2.")
        End If
    End Function
End Class
