' Computes the apparent position, distance, apparent size, phase and angle from the Sun of one
' named body (the Sun, the Moon, five planets or a catalogued star) for one time value. The Sun is
' turned around from Earth's heliocentric position. The Moon is summed from a 60-term table loaded
' on first use. Planets get three light-time passes, and stars get motion and precession. Moon,
' planet and star results call TrueHBody("Sun") recursively to get the Sun's position, which comes
' from the udtSunSave cache when allowed. Every branch then goes through one shared block of range
' checks and a handler that turns custom errors into blnValid = False.
Imports Microsoft.VisualBasic.Compatibility

Partial Class clsHBody
    ''' <summary>
    ''' Fills udtHBody for strHBody at time dblFix. Callers must test blnValid: it is False when a
    ''' helper reported failure or when any check below raised vbObjectError + 1. All other runtime
    ''' errors are printed and raised again to the caller.
    ''' </summary>
    Friend Sub TrueHBody(ByRef strHBody As String, ByRef dblFix As Double, ByRef udtHBody As HBody, ByRef blnValid As Boolean)

        Dim dblDecl As Double
        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double
        Dim dblDPsi As Double
        Dim dblDRA As Double
        Dim dblEps As Double
        Dim dblRadiusKm As Double
        Dim dblT As Double
        Dim dblX As Double
        Dim dblY As Double
        Dim dblZ As Double
        Dim dblAR As Double
        Dim dblAR1 As Double

        '*** Heliocentric ecl. longitude of planet above ecliptic, helioc. ecl. longitude of Earth
        Dim dblPlanetEclLat As Double
        Dim dblPlanetEclLong As Double
        Dim dblPlanetRadius As Double
        Dim dblEarthHeliocEclLat As Double
        Dim dblEarthHeliocEclLong As Double
        Dim dblEarthRadius As Double

        '*** Object to Sun and Earth to Sun
        Dim udtSun As HBody
        Dim udtMoon As clsMoon
        Dim udtPlanet As clsPlanet
        Dim udtSun2000 As New clsSun
        udtPlanet = New clsPlanet
        udtMoon = New clsMoon
        Dim intI As Short

        Dim dblAS As Double
        Dim dblDST As Double
        Dim dblDistBodySun As Double

        ' Holds the powers 1, dblE1 and dblE1 squared of the Moon's eccentricity factor, indexed
        ' by the absolute Sun-anomaly multiplier of a series term.
        Dim dblSinAR(2) As Double

        '*** Initialize
        On Error GoTo ErrorHandler
        ' Starts True. Each helper call below can clear it, and each caller then leaves at once
        ' through its Exit Sub.
        blnValid = True

        '*** Moon's mean elongation, Sun's mean anomaly, Moon's mean anomaly, Moon's argument of lat.
        Dim dblE As Double
        Dim dblM As Double
        Dim dblM1 As Double
        Dim dblF As Double
        Dim dblA1 As Double
        Dim dblA2 As Double
        Dim dblA3 As Double
        Dim dblE1 As Double
        Dim dblOM1 As Double
        Dim dblArg As Double
        Dim dblOM2 As Double
        Dim dblSD As Double
        Dim dblD As Double
        Dim dblFigure As Double

        Dim dblL1 As Double
        Dim dblL2 As Double
        Dim dblEARTHX As Double
        Dim dblEARTHY As Double
        Dim dblEARTHZ As Double

        '*** Valid heavenly body?
        Select Case strHBody
            ' Each of these values is halved wherever it is used, so it acts as a diameter. Any
            ' name not listed falls through to the star lookup.
            Case "Sun"
                '*** Diameter of Sun in Km
                dblRadiusKm = 1392000
            Case "Mercury"
                dblRadiusKm = 4880
            Case "Venus"
                dblRadiusKm = 12103.6
            Case "Moon"
                dblRadiusKm = 3476
            Case "Mars"
                dblRadiusKm = 6790
            Case "Jupiter"
                dblRadiusKm = 142984
            Case "Saturn"
                dblRadiusKm = 120536
            Case Else
                '*** Star
                If Not blnStarRead Then
                    ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
                    blnStarRead = True
                End If
                intI = 0
                ' A linear scan that stops at index intNStars - 1 even when nothing matches. This
                ' is why the name is compared again below.
                Do While intI < intNStars - 1 And strHBody <> udtStar(intI).strName(0)
                    intI += 1
                Loop
                ' An unknown name raises the custom error, so the handler shows it and returns
                ' with blnValid = False before any work is done.
                If strHBody <> udtStar(intI).strName(0) Then
                    Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid heavenly body name: " & strHBody)
                End If
        End Select

        ' The time argument is bounded to the same magnitude that the final check applies to
        ' udtHBody.Fix_Renamed.
        If Math.Abs(dblFix) > 10592252 Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Magnitude of dblFix too large: " & dblFix)

        '*** Object is Sun.
        Select Case strHBody

            '*** Object is Sun?
            Case "Sun"

                '*** Optimization of previous calculation
                If blnEarth And Not blnChangedInput And dblFix = udtSunSave.Fix_Renamed And dblFix <> 0 Then
                    ' Reuses the cached Sun only when nothing changed and the time matches. dblFix
                    ' = 0 always recomputes, because 0 cannot be told apart from an empty cache.
                    CopyHBody(udtSunSave, udtHBody)
                Else
                    '*** Julian centuries since J2000
                    dblT = ToJ2000(dblFix, blnValid) : If Not blnValid Then Exit Sub

                    ' A single angle linear in dblT, used below in the small sine correction to
                    ' the longitude.
                    dblOM2 = 125.04 - 1934.136 * dblT
                    dblEps = Eps(dblT, blnValid) + 0.00256 * cosD(dblOM2)
                    If Not blnValid Then Exit Sub

                    '*** Longitude and dist. of Earth as seen from Sun
                    udtPlanet.HelioPlanet("Earth", dblFix, udtHBody.EclLong, udtHBody.EclDecl, udtHBody.DistanceGeo, blnValid) : If Not blnValid Then Exit Sub

                    ' The Sun seen from Earth lies opposite Earth seen from the Sun. So 180 is
                    ' added to the longitude and the latitude is negated. For example, an Earth
                    ' longitude of 100 gives about 280 before the small corrections.
                    udtHBody.EclLong = FracCirc(180.0# + udtHBody.EclLong - 0.00569 - 0.00478 * sinD(dblOM2))
                    udtHBody.EclDecl = -udtHBody.EclDecl

                    '*** Convert ecliptic coordinates into geocentric coordinates
                    ConvCoords(udtHBody, dblFix, blnValid) : If Not blnValid Then Exit Sub

                    '*** Phase, elongation (angle from Sun), Sun's semidiameter
                    udtHBody.Phase = 1.0#
                    ' Half the diameter over the distance, passed to atn2D, gives the angular
                    ' semidiameter; the width is twice that.
                    udtHBody.Radius = atn2D(dblRadiusKm / 2.0# / udtHBody.DistanceTopo, 1.0#)
                    udtHBody.WidthTopo = 2.0# * udtHBody.Radius
                    udtHBody.EclElong = 0
                    udtHBody.ElongationGeo = 0
                    udtHBody.ElongationTopo = 0
                    udtHBody.Fix_Renamed = dblFix
                    ' Saves the result so that later direct or recursive Sun requests at the same
                    ' time can skip the computation.
                    CopyHBody(udtHBody, udtSunSave)
                End If


                '*** Object is Moon?
            Case "Moon"
                ' The same cache rule as the Sun, but keyed on the Moon table having been loaded.
                If blnMoonRead And Not blnChangedInput And dblFix = udtMoonSave.Fix_Renamed And dblFix <> 0 Then
                    CopyHBody(udtMoonSave, udtHBody)

                Else
                    '*** Read Moon tables
                    If Not blnMoonRead Then
                        ReadHBody("Moon", udtMercury, lngMoonLR, lngMoonB, udtStar)
                        blnMoonRead = True
                    End If

                    '*** Correct fixation for light time
                    dblT = ((dblFix + 14.25 + 365.25) / 365.25 - 2000) / 100 + 0.445

                    ' From zero upward the time is used as given. Below zero a correction growing
                    ' with dblT squared is added. For dblT = -1 that is 1.788107648 / 86400, about
                    ' 0.0000207.
                    If dblT >= 0 Then
                        dblL1 = dblFix
                    Else
                        dblL1 = dblFix + 1.788107648 * Square(dblT) / 86400.0#
                    End If

                    '*** Julian centuries since J2000
                    dblT = ToJ2000(dblL1, blnValid) : If Not blnValid Then Exit Sub

                    '*** Moon's mean longitude
                    dblL2 = udtMoon.MeanMoon(dblL1, blnValid) : If Not blnValid Then Exit Sub

                    '*** Corrections
                    dblE = dblT * (1.8319447192361523E-06 - dblT / 113065000.0#)
                    ' Each fundamental angle is a polynomial in dblT, passed through FracCirc
                    ' before use as a series argument.
                    dblE = FracCirc(297.8501921 + dblT * (445267.1114034 - dblT * (0.0018819 - dblE)))
                    dblM = FracCirc(357.5291092 + dblT * (35999.0502909 - dblT * (0.0001536 - dblT / 24490000.0#)))
                    dblM1 = dblT * (1.4347408140719379E-05 - dblT / 14712000.0#)
                    dblM1 = FracCirc(134.9633964 + dblT * (477198.8675055 + dblT * (0.0087414 + dblM1)))
                    dblF = dblT * (2.8360748723766307E-07 - dblT / 863310000.0#)
                    dblF = FracCirc(93.272095 + dblT * (483202.0175233 - dblT * (0.0036539 + dblF)))
                    dblA1 = FracCirc(119.75 + dblT * 131.849)
                    dblA2 = FracCirc(53.09 + dblT * 479264.29)
                    dblA3 = FracCirc(313.45 + dblT * 481266.484)
                    ' Falls slowly with dblT. It weights the terms that contain the Sun's anomaly.
                    dblE1 = 1.0# - dblT * (0.002516 + dblT * 0.0000074)

                    '*** Successive powers of eccentricity correction
                    dblSinAR(0) = 1.0#
                    ' After this loop dblSinAR is {1, dblE1, dblE1 squared}, with no division
                    ' involved.
                    For intI = 1 To 2
                        dblSinAR(intI) = dblSinAR(intI - 1) * dblE1
                    Next

                    '*** Calculate Moon's ecl. long. and dist.
                    udtHBody.EclLong = 0
                    udtHBody.DistanceGeo = 0
                    udtHBody.EclDecl = 0

                    ' Each of the 60 rows gives integer multipliers for dblE, dblM, dblM1 and
                    ' dblF. Rows 4 and 5 hold the amplitudes for longitude (sine) and distance
                    ' (cosine), and lngMoonB holds the latitude rows.
                    For intI = 0 To 59

                        dblDST = dblE * lngMoonLR(0, intI) + dblM * lngMoonLR(1, intI) + dblM1 * lngMoonLR(2, intI) + dblF * lngMoonLR(3, intI)
                        ' Reduces the combined angle with Int, which floors, so negative sums also
                        ' land in 0 to 360. For example, -30 gives -30 - 360 * (-1) = 330. It is
                        ' then divided by RADCON for Math.Sin, which takes radians.
                        dblArg = (dblDST - 360.0# * Int(dblDST / 360.0#)) / RADCON

                        ' A term with Sun-anomaly multiplier 2 or -2 is scaled by dblSinAR(2),
                        ' that is dblE1 squared; a multiplier of 0 leaves it unscaled.
                        udtHBody.EclLong += lngMoonLR(4, intI) * dblSinAR(Math.Abs(lngMoonLR(1, intI))) * Math.Sin(dblArg)
                        udtHBody.DistanceGeo += lngMoonLR(5, intI) * dblSinAR(Math.Abs(lngMoonLR(1, intI))) * Math.Cos(dblArg)

                        dblDST = dblE * lngMoonB(0, intI) + dblM * lngMoonB(1, intI) + dblM1 * lngMoonB(2, intI) + dblF * lngMoonB(3, intI)
                        dblArg = (dblDST - 360.0# * Int(dblDST / 360.0#)) / RADCON

                        udtHBody.EclDecl = udtHBody.EclDecl + lngMoonB(4, intI) * dblSinAR(Math.Abs(lngMoonB(1, intI))) * Math.Sin(dblArg)
                    Next

                    ' The summed amplitudes and the extra additive terms are divided by 1000000
                    ' before being added to the mean longitude.
                    udtHBody.EclLong = dblL2 + (udtHBody.EclLong + 3958 * sinD(dblA1) + 1962 * sinD(dblL2 - dblF) + 318 * sinD(dblA2)) / 1000000.0#

                    dblOM1 = 125.04 - 1934.136 * dblT
                    udtHBody.EclLong = FracCirc(udtHBody.EclLong - 0.00569 * cosD(dblE) - 0.00478 * sinD(dblOM1))

                    udtHBody.EclDecl = (udtHBody.EclDecl - 2235 * sinD(dblL2) + 382 * sinD(dblA3) + _
                          175 * sinD(dblA1 - dblF) + 175 * sinD(dblA1 + dblF) + _
                          127 * sinD(dblL2 - dblM1) - 115 * sinD(dblL2 + dblM1)) / 1000000.0#
                    ' The cosine sum is divided by 1000 and added to the fixed mean of 385000.56.
                    udtHBody.DistanceGeo = 385000.56 + udtHBody.DistanceGeo / 1000.0#

                    '*** Convert ecliptic coordinates into geocentric coordinates
                    ConvCoords(udtHBody, dblFix, blnValid) : If Not blnValid Then Exit Sub

                    '*** Calculate Moon's elongation and Earth-Moon-Sun angle
                    TrueHBody("Sun", dblFix, udtSun, blnValid) : If Not blnValid Then Exit Sub
                    ' ConvCoords must already have run, because these lines read udtHBody's Geo
                    ' and Topo fields. udtSun comes from the recursive call just above.
                    udtHBody.EclElong = FracCirc2(udtHBody.EclLong - udtSun.EclLong)
                    udtHBody.EclElongTopo = FracCirc2(udtHBody.EclLongTopo - udtSun.EclLongTopo)
                    udtHBody.ElongationGeo = sinD(udtHBody.DeclGeo) * sinD(udtSun.DeclGeo) + cosD(udtHBody.DeclGeo) * cosD(udtSun.DeclGeo) * cosD(udtHBody.RAGeo - udtSun.RAGeo)
                    ' The cosine of the angle is found by the spherical cosine rule. Above
                    ' 0.999995, acos loses precision, so a flat-sky estimate is used. For two
                    ' bodies at declination 0 whose RA differs by 0.1, it gives sqrt(0.01 * 1) =
                    ' 0.1.
                    If udtHBody.ElongationGeo > 0.999995 Then
                        udtHBody.ElongationGeo = Math.Sqrt(Square(udtSun.RAGeo - udtHBody.RAGeo) * cosD((udtHBody.DeclGeo + udtSun.DeclGeo) / 2.0#) + Square(udtHBody.DeclGeo - udtSun.DeclGeo))
                    ElseIf udtHBody.ElongationGeo <= -1.0# Then
                        ' Rounding can push the cosine slightly below -1, which acos would reject,
                        ' so the value is fixed at 180.
                        udtHBody.ElongationGeo = 180.0#
                    Else
                        udtHBody.ElongationGeo = acosD(udtHBody.ElongationGeo)
                    End If

                    udtHBody.ElongationTopo = sinD(udtHBody.DeclTopo) * sinD(udtSun.DeclTopo) + cosD(udtHBody.DeclTopo) * cosD(udtSun.DeclTopo) * cosD(udtHBody.RATopo - udtSun.RATopo)
                    If udtHBody.ElongationTopo > 0.999995 Then
                        udtHBody.ElongationTopo = Math.Sqrt(Square(udtSun.RATopo - udtHBody.RATopo) * cosD((udtHBody.DeclTopo + udtSun.DeclTopo) / 2.0#) + Square(udtHBody.DeclTopo - udtSun.DeclTopo))
                    ElseIf udtHBody.ElongationTopo <= -1.0# Then
                        udtHBody.ElongationTopo = 180.0#
                    Else
                        udtHBody.ElongationTopo = acosD(udtHBody.ElongationTopo)
                    End If

                    '*** Semidiameter, Moon-Sun dist.
                    udtHBody.Radius = asinD(dblRadiusKm / 2.0# / udtHBody.DistanceTopo)
                    ' Uses the law of cosines on Earth-body and Earth-Sun distances with the
                    ' topocentric elongation between them, giving the body-Sun side of the
                    ' triangle.
                    dblDistBodySun = Math.Sqrt(Square(udtHBody.DistanceTopo) + Square(udtSun.DistanceTopo) - 2 * udtHBody.DistanceTopo * udtSun.DistanceTopo * cosD(udtHBody.ElongationTopo))

                    '*** Earth to Moon to Sun angle, (approx.)
                    If Square(udtHBody.DistanceTopo) + Square(dblDistBodySun) < Square(udtSun.DistanceTopo) Then
                        ' In both branches dblX ends as the Earth-body-Sun angle minus 90, because
                        ' asinD only returns up to 90. The test finds an obtuse angle at the body.
                        ' For example, an angle of 120 gives asin 60 and dblX = 90 - 60 = 30; an
                        ' angle of 60 gives dblX = 60 - 90 = -30.
                        dblX = 90.0# - asinD(sinD(udtHBody.ElongationTopo) * udtSun.DistanceTopo / dblDistBodySun)
                    Else
                        dblX = asinD(sinD(udtHBody.ElongationTopo) * udtSun.DistanceTopo / dblDistBodySun) - 90.0#
                    End If

                    dblSD = asinD(1505.152 / udtHBody.DistanceTopo)
                    ' dblSD and dblD feed the phase formula: half of one minus the ratio of two
                    ' angles, both built with the fixed length 1505.152.
                    dblD = Math.Sqrt(Square(1505.152) + Square(udtHBody.DistanceTopo) - 2.0# * 1505.152 * udtHBody.DistanceTopo * cosD(dblX))

                    '*** Phase, width
                    udtHBody.Phase = (1.0# - asinD(1505.152 * sinD(dblX) / dblD) / dblSD) / 2.0#
                    dblSD = asinD(1738 / udtHBody.DistanceTopo) 'semidiameter Moon

                    dblD = Math.Sqrt(Square(1738.0#) + Square(udtHBody.DistanceTopo) - 2.0# * 1738.0# * udtHBody.DistanceTopo * cosD(dblX))
                    ' The width is the semidiameter minus the angle at the Moon of the 1738
                    ' offset, both found with the same dblX.
                    udtHBody.WidthTopo = dblSD - asinD(1738 * sinD(dblX) / dblD)
                    udtHBody.Fix_Renamed = dblFix
                    ' Caches the Moon result, which the Moon cache check above reads on the next
                    ' call.
                    CopyHBody(udtHBody, udtMoonSave)
                End If


                '*** Object is Mercury, Venus, Mars, Jupiter or Saturn?
            Case "Mercury", "Venus", "Mars", "Jupiter", "Saturn"

                ' Three passes shift the planet's time back by the previous pass's delay. The
                ' first pass uses no delay and the next two refine it. Earth is always taken at
                ' dblFix.
                dblFigure = 0
                For intI = 0 To 2
                    udtPlanet.HelioPlanet(strHBody, dblFix - dblFigure, dblPlanetEclLong, dblPlanetEclLat, dblPlanetRadius, blnValid) : If Not blnValid Then Exit Sub

                    ' Earth's heliocentric position does not depend on dblFigure, yet it is
                    ' recomputed on each pass.
                    udtPlanet.HelioPlanet("Earth", dblFix, dblEarthHeliocEclLong, dblEarthHeliocEclLat, dblEarthRadius, blnValid) : If Not blnValid Then Exit Sub

                    '*** Light-time corrctn
                    TrueHBody("Sun", dblFix - dblFigure, udtSun, blnValid) : If Not blnValid Then Exit Sub

                    dblEARTHX = dblPlanetRadius * cosD(dblPlanetEclLat) * cosD(dblPlanetEclLong) - dblEarthRadius * cosD(dblEarthHeliocEclLat) * cosD(dblEarthHeliocEclLong)
                    dblEARTHY = dblPlanetRadius * cosD(dblPlanetEclLat) * sinD(dblPlanetEclLong) - dblEarthRadius * cosD(dblEarthHeliocEclLat) * sinD(dblEarthHeliocEclLong)
                    dblEARTHZ = dblPlanetRadius * sinD(dblPlanetEclLat) - dblEarthRadius * sinD(dblEarthHeliocEclLat)
                    ' The Earth-to-planet vector length is scaled into the units of dblFix so that
                    ' the next pass can subtract it from the time.
                    dblFigure = Math.Sqrt(Square(dblEARTHX) + Square(dblEARTHY) + Square(dblEARTHZ)) * 3.86068915885E-11
                Next

                '*** Ecl. longitude, declination, geocentric dist
                udtHBody.EclLong = atn2D(dblEARTHY, dblEARTHX)
                udtHBody.EclDecl = atn2D(dblEARTHZ, Math.Sqrt(Square(dblEARTHX) + Square(dblEARTHY)))
                ' Folds an atn2D result at or above 180 into the negative range, so the later -90
                ' to 90 check holds.
                If udtHBody.EclDecl >= 180.0# Then udtHBody.EclDecl = udtHBody.EclDecl - 360.0#
                ' Dividing by the same constant turns the last delay back into the length of the
                ' final Earth-to-planet vector.
                udtHBody.DistanceGeo = dblFigure / 3.86068915885E-11

                '*** Convert ecliptic coordinates into geocentric coordinates
                ConvCoords(udtHBody, dblFix, blnValid) : If Not blnValid Then Exit Sub

                '*** Calculate elongation (angle from Sun)
                udtHBody.EclElong = FracCirc2(udtHBody.EclLong - udtSun.EclLong)
                ' udtSun is the Sun from the last light-time pass, taken at dblFix minus the delay
                ' of the second pass.
                udtHBody.EclElongTopo = FracCirc2(udtHBody.EclLongTopo - udtSun.EclLongTopo)
                udtHBody.ElongationGeo = sinD(udtHBody.DeclGeo) * sinD(udtSun.DeclGeo) + cosD(udtHBody.DeclGeo) * cosD(udtSun.DeclGeo) * cosD(udtHBody.RAGeo - udtSun.RAGeo)
                If udtHBody.ElongationGeo > 0.999995 Then
                    udtHBody.ElongationGeo = Math.Sqrt(Square(udtSun.RAGeo - udtHBody.RAGeo) * cosD((udtHBody.DeclGeo + udtSun.DeclGeo) / 2.0#) + Square(udtHBody.DeclGeo - udtSun.DeclGeo))
                ElseIf udtHBody.ElongationGeo <= -1.0# Then
                    udtHBody.ElongationGeo = 180.0#
                Else
                    udtHBody.ElongationGeo = acosD(udtHBody.ElongationGeo)
                End If

                udtHBody.ElongationTopo = sinD(udtHBody.DeclTopo) * sinD(udtSun.DeclTopo) + cosD(udtHBody.DeclTopo) * cosD(udtSun.DeclTopo) * cosD(udtHBody.RATopo - udtSun.RATopo)
                If udtHBody.ElongationTopo > 0.999995 Then
                    udtHBody.ElongationTopo = Math.Sqrt(Square(udtSun.RATopo - udtHBody.RATopo) * cosD((udtHBody.DeclTopo + udtSun.DeclTopo) / 2.0#) + Square(udtHBody.DeclTopo - udtSun.DeclTopo))
                ElseIf udtHBody.ElongationTopo <= -1.0# Then
                    udtHBody.ElongationTopo = 180.0#
                Else
                    udtHBody.ElongationTopo = acosD(udtHBody.ElongationTopo)
                End If

                '*** Semidiameter, planet-Sun dist.
                udtHBody.Radius = asinD(dblRadiusKm / 2.0# / udtHBody.DistanceTopo)
                ' The same triangle and the same dblX convention as the Moon branch. Here the size
                ' comes from dblRadiusKm scaled by 0.433 and 0.4332.
                dblDistBodySun = Math.Sqrt(Square(udtHBody.DistanceTopo) + Square(udtSun.DistanceTopo) - 2.0# * udtSun.DistanceTopo * udtHBody.DistanceTopo * cosD(udtHBody.ElongationTopo))

                '*** Earth-planet-Sun angle, (approx.)
                If Square(udtHBody.DistanceTopo) + Square(dblDistBodySun) < Square(udtSun.DistanceTopo) Then
                    dblX = 90.0# - asinD(sinD(udtHBody.ElongationTopo) * udtSun.DistanceTopo / dblDistBodySun)
                Else
                    dblX = asinD(sinD(udtHBody.ElongationTopo) * udtSun.DistanceTopo / dblDistBodySun) - 90.0#
                End If


                dblSD = asinD(dblRadiusKm * 0.433 / udtHBody.DistanceTopo)
                dblD = Math.Sqrt(Square(dblRadiusKm * 0.433) + Square(udtHBody.DistanceTopo) - 2 * dblRadiusKm * 0.433 * udtHBody.DistanceTopo * cosD(dblX))

                '*** Phase, width
                udtHBody.Phase = (1.0# - asinD(dblRadiusKm * 0.4332 * sinD(dblX) / dblD) / dblSD) / 2.0#
                ' The width is the phase times the semidiameter, so a planet with phase 0 has
                ' width 0.
                udtHBody.WidthTopo = udtHBody.Phase * udtHBody.Radius

                '*** An extrasolar star
            Case Else
                ' Loads the star table if the name check above did not already do so.
                If Not blnStarRead Then
                    ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
                    blnStarRead = True
                End If

                intI = 0
                ' Runs the scan again so that intI points at the matching star row of udtStar.
                Do While intI < intNStars - 1 And strHBody <> udtStar(intI).strName(0)
                    intI += 1
                Loop

                If strHBody <> udtStar(intI).strName(0) Then
                    MsgBox(strTexts(690 + intLanguage))
                    End
                End If

                '*** Julian centuries since J2000
                dblT = ToJ2000(dblFix, blnValid) : If Not blnValid Then Exit Sub

                '*** Disposition vector after motion in time interval dblT
                dblX = udtStar(intI).dblDist * cosD(udtStar(intI).dblDec) * cosD(udtStar(intI).dblRA)
                dblY = udtStar(intI).dblDist * cosD(udtStar(intI).dblDec) * sinD(udtStar(intI).dblRA)
                dblZ = udtStar(intI).dblDist * sinD(udtStar(intI).dblDec)

                ' Moves the catalogue position by radial velocity (dblDDist) and by proper motion
                ' in declination and RA. Each rate is multiplied by dblT * 100, so the motion
                ' grows linearly with time.
                dblDistX = dblX + (dblX / udtStar(intI).dblDist * udtStar(intI).dblDDist / 977792.0# - dblZ * udtStar(intI).dblDDec * cosD(udtStar(intI).dblRA) / 206265.0# - dblY * udtStar(intI).dblDRA / 206265.0#) * dblT * 100.0#
                dblDistY = dblY + (dblY / udtStar(intI).dblDist * udtStar(intI).dblDDist / 977792.0# - dblZ * udtStar(intI).dblDDec * sinD(udtStar(intI).dblRA) / 206265.0# + dblX * udtStar(intI).dblDRA / 206265.0#) * dblT * 100.0#
                dblDistZ = dblZ + (dblZ / udtStar(intI).dblDist * udtStar(intI).dblDDist / 977792.0# + udtStar(intI).dblDist * udtStar(intI).dblDDec * cosD(udtStar(intI).dblDec) / 206265.0#) * dblT * 100.0#

                '*** Precession in J2000.0 coordinates
                dblDPsi = dblT * (2306.2181 + dblT * (0.30188 + dblT * 0.017998)) / 3600.0#
                ' The three precession angles are cubic polynomials in dblT given in arcseconds.
                ' Dividing by 3600 turns them into degrees.
                dblDRA = dblT * (2306.2181 + dblT * (1.09468 + dblT * 0.018203)) / 3600.0#
                dblDecl = dblT * (2004.3109 - dblT * (0.42665 + dblT * 0.041833)) / 3600.0#

                '*** Apparent geocentric coords
                udtHBody.RAGeo = atn2D(dblDistY, dblDistX)
                udtHBody.DeclGeo = atn2D(dblDistZ, Math.Sqrt(Square(dblDistX) + Square(dblDistY)))
                ' The length of the moved vector, scaled by a fixed factor, becomes the geocentric
                ' distance.
                udtHBody.DistanceGeo = Math.Sqrt(Square(dblDistX) + Square(dblDistY) + Square(dblDistZ)) * 30856800000000.0#

                '*** Precess
                dblAS = cosD(udtHBody.DeclGeo) * sinD(udtHBody.RAGeo + dblDPsi)
                ' Rotates the moved equatorial direction by the three angles. dblAS and dblAR give
                ' the new RA through atn2D, and dblAR1 gives the sine of the new declination.
                dblAR = cosD(dblDecl) * cosD(udtHBody.DeclGeo) * cosD(udtHBody.RAGeo + dblDPsi) - sinD(dblDecl) * sinD(udtHBody.DeclGeo)
                dblAR1 = sinD(dblDecl) * cosD(udtHBody.DeclGeo) * cosD(udtHBody.RAGeo + dblDPsi) + cosD(dblDecl) * sinD(udtHBody.DeclGeo)
                udtHBody.DeclGeo = asinD(dblAR1)
                udtHBody.RAGeo = FracCirc(atn2D(dblAS, dblAR) + dblDRA)

                '*** Calculate geoc. ecl. lat, long, Earth 2 Star-Sun dist.
                dblEps = Eps(ToJ2000(dblFix, blnValid), blnValid)
                If Not blnValid Then Exit Sub
                ' The usual equatorial-to-ecliptic conversion with obliquity dblEps. ConvCoords
                ' then runs on the ecliptic values.
                udtHBody.EclLong = atn2D(sinD(udtHBody.RAGeo) * cosD(dblEps) + tanD(udtHBody.DeclGeo) * sinD(dblEps), cosD(udtHBody.RAGeo))
                udtHBody.EclDecl = asinD(sinD(udtHBody.DeclGeo) * cosD(dblEps) - cosD(udtHBody.DeclGeo) * sinD(dblEps) * sinD(udtHBody.RAGeo))

                '*** Convert ecliptic coordinates into geocentric coordinates
                ConvCoords(udtHBody, dblFix, blnValid) : If Not blnValid Then Exit Sub

                '*** Calculate elongation (angle from Sun)
                TrueHBody("Sun", dblFix, udtSun, blnValid) : If Not blnValid Then Exit Sub
                udtHBody.EclElong = FracCirc2(udtHBody.EclLong - udtSun.EclLong)
                udtHBody.EclElongTopo = FracCirc2(udtHBody.EclLongTopo - udtSun.EclLongTopo)
                udtHBody.ElongationGeo = sinD(udtHBody.DeclGeo) * sinD(udtSun.DeclGeo) + cosD(udtHBody.DeclGeo) * cosD(udtSun.DeclGeo) * cosD(udtHBody.RAGeo - udtSun.RAGeo)
                If udtHBody.ElongationGeo > 0.999995 Then
                    udtHBody.ElongationGeo = Math.Sqrt(Square(udtSun.RAGeo - udtHBody.RAGeo) * cosD((udtHBody.DeclGeo + udtSun.DeclGeo) / 2.0#) + Square(udtHBody.DeclGeo - udtSun.DeclGeo))
                ElseIf udtHBody.ElongationGeo <= -1.0# Then
                    udtHBody.ElongationGeo = 180.0#
                Else
                    udtHBody.ElongationGeo = acosD(udtHBody.ElongationGeo)
                End If

                udtHBody.ElongationTopo = sinD(udtHBody.DeclTopo) * sinD(udtSun.DeclTopo) + cosD(udtHBody.DeclTopo) * cosD(udtSun.DeclTopo) * cosD(udtHBody.RATopo - udtSun.RATopo)
                If udtHBody.ElongationTopo > 0.999995 Then
                    udtHBody.ElongationTopo = Math.Sqrt(Square(udtSun.RATopo - udtHBody.RATopo) * cosD((udtHBody.DeclTopo + udtSun.DeclTopo) / 2.0#) + Square(udtHBody.DeclTopo - udtSun.DeclTopo))
                ElseIf udtHBody.ElongationTopo <= -1.0# Then
                    udtHBody.ElongationTopo = 180.0#
                Else
                    udtHBody.ElongationTopo = acosD(udtHBody.ElongationTopo)
                End If

                '*** Semidiameter
                udtHBody.Radius = asinD(udtStar(intI).dblDiam / 2.0# / udtHBody.DistanceTopo)
                ' A star is drawn as a full disc: phase 1, and width twice the semidiameter taken
                ' from the catalogue diameter.
                udtHBody.Phase = 1.0#
                udtHBody.WidthTopo = 2.0# * udtHBody.Radius
        End Select

        '*** Error checking: out of range?
        If udtHBody.AltGeo > 90.0# Or udtHBody.AltGeo < -90.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.AltGeo: " & udtHBody.AltGeo)
        ' Every branch, the cached Sun and Moon included, ends in these range checks. A failure
        ' raises the custom error, so the handler turns it into blnValid = False, with the
        ' out-of-range results left in udtHBody.
        If udtHBody.AltRefr > 90.0# Or udtHBody.AltRefr < -90.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.AltRefr: " & udtHBody.AltRefr)
        If udtHBody.AltTopo > 90.0# Or udtHBody.AltTopo < -90.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.AltTopo: " & udtHBody.AltTopo)
        If udtHBody.AzGeo >= 360.0# Or udtHBody.AzGeo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.AzGeo: " & udtHBody.AzGeo)
        If udtHBody.AzTopo >= 360.0# Or udtHBody.AzTopo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.AzTopo: " & udtHBody.AzTopo)
        If udtHBody.DeclGeo > 90.0# Or udtHBody.DeclGeo < -90.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.DeclGeo: " & udtHBody.DeclGeo)
        If udtHBody.DeclTopo > 90.0# Or udtHBody.DeclTopo < -90.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.DeclTopo: " & udtHBody.DeclTopo)
        If udtHBody.DistanceGeo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.DistanceGeo: " & udtHBody.DistanceGeo)
        If udtHBody.DistanceTopo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.DistanceGeo: " & udtHBody.DistanceTopo)
        If udtHBody.EclDecl > 90.0# Or udtHBody.EclDecl < -90.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.EclDecl: " & udtHBody.EclDecl)
        If udtHBody.EclDeclTopo > 90.0# Or udtHBody.EclDeclTopo < -90.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.EclDeclTopo: " & udtHBody.EclDeclTopo)
        If udtHBody.EclElong > 180.0# Or udtHBody.EclElong <= -180.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.EclElong: " & udtHBody.EclElong)
        If udtHBody.EclElongTopo > 180.0# Or udtHBody.EclElongTopo <= -180.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.EclElongTopo: " & udtHBody.EclElongTopo)
        If udtHBody.EclLong >= 360.0# Or udtHBody.EclLong < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.EclLong: " & udtHBody.EclLong)
        If udtHBody.EclLongTopo >= 360.0# Or udtHBody.EclLongTopo < 0.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.EclLongTopo: " & udtHBody.EclLongTopo)
        If udtHBody.ElongationGeo >= 360.0# Or udtHBody.ElongationGeo < 0.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.ElongationGeo: " & udtHBody.ElongationGeo)
        If udtHBody.ElongationTopo >= 360.0# Or udtHBody.ElongationTopo < 0.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.ElongationTopo: " & udtHBody.ElongationTopo)

        ' This bound matches the one used for dblFix on entry. It also catches a cached record
        ' whose stored time is out of range.
        If Math.Abs(udtHBody.Fix_Renamed) > 10592252.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.Fix: " & udtHBody.Fix_Renamed)
        If udtHBody.HourAngGeo > 180.0# Or udtHBody.HourAngGeo <= -180.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.HourAngGeo: " & udtHBody.HourAngGeo)
        If udtHBody.HourAngTopo > 180.0# Or udtHBody.HourAngTopo <= -180.0# Then Err.Raise(vbObjectError + 1, _
            "cHBody.TrueHBody", "Invalid udtHBody.HourAngTopo: " & udtHBody.HourAngTopo)
        If udtHBody.Phase > 180.0# Or udtHBody.Phase < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.Phase: " & udtHBody.Phase)
        If udtHBody.Radius < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.Radius: " & udtHBody.Radius)
        If udtHBody.RAGeo >= 360.0# Or udtHBody.RAGeo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.RAGeo: " & udtHBody.RAGeo)
        If udtHBody.RATopo >= 360.0# Or udtHBody.RATopo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.RATopo: " & udtHBody.RATopo)
        If udtHBody.WidthTopo > 1.0# Or udtHBody.WidthTopo < 0.0# Then Err.Raise(vbObjectError + 1, "cHBody.TrueHBody", "Invalid udtHBody.WidthTopo: " & udtHBody.WidthTopo)

        ' Leaves before the handler, so a run that passes the checks keeps blnValid = True.
        Exit Sub


ErrorHandler:
        ' Only errors raised with vbObjectError + 1 are shown to the user and reported through
        ' blnValid. This includes those from the recursive Sun calls, which report back through
        ' their own blnValid.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            ' Any other error is printed to the debug output with its number and text. It is then
            ' raised again by number, so it reaches the caller.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub
End Class
