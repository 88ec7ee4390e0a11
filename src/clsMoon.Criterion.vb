' Criterion computes one crescent-visibility estimate for day lngFix in four ordered stages. First
' it chooses an evaluation time, sngTime, from Sun and Moon rise/set events. Then it measures a
' darkness term and a brightness term at that time, and finally combines them linearly into dblV,
' normalises that to dblQ and maps dblQ to dblHS. clsHBody supplies event times, true positions,
' refraction and magnitude, clsSky supplies sky brightness, and the weather form supplies
' conditions for refraction. blnValid is shared by every helper call: any helper may clear it, and
' the routine then returns at once, leaving the later outputs as they were. An unrecognised option
' value raises a custom error, which the handler turns into a message box and blnValid = False.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Partial Friend Class clsMoon

	''' <summary>
	''' All results come back through ByRef arguments. dblQ also serves as scratch for the
	''' parallactic angle in the offset-point darkness cases, and the final stage overwrites it. The
	''' two optional trailing outputs are written only for relative illumination measured from the
	''' geocentric surface under udtDark darkness.
	''' </summary>
	Friend Sub Criterion(ByRef lngFix As Integer, ByRef dblDarkness As Double, ByRef intMoonUp As Short, ByRef intSunUp As Short, ByRef dblBrightness As Double, ByRef udtMyCriterion As Main.CriterionOptions, ByRef dblV As Double, ByRef dblQ As Double, ByRef dblHS As Double, ByRef blnValid As Boolean, Optional ByRef dblKaraiteIllumAppar As Double = 0#, Optional ByRef dblKaraiteDistTopo As Double = 0#)

		' Each Err.Raise below for an unrecognised option lands in ErrorHandler, so a bad
		' criterion ends the call with a message instead of propagating.
		On Error GoTo ErrorHandler

		Dim blnRising As Boolean
		Dim dblRise As Double
		Dim blnRise As Boolean
		Dim blnSet As Boolean
		Dim dblSet As Double
		Dim dblMoonTime As Double

		' Evaluation time, on the same day scale as lngFix as the lngFix-relative arithmetic below
		' assumes. The intWhen stage sets it, and every later position, sky and weather lookup
		' reads it.
		Dim sngTime As Double


		Dim udtMoonHPos As Main.HBody
		Dim udtSunHPos As Main.HBody


		Dim udtWeather As Main.WeatherNow


		' Scratch values for the Sun's position angle around the Moon, the offset direction and
		' the offset length used by the offset-point darkness cases.
		Dim sngSunPhase As Double
		Dim sngX As Double
		Dim sngY As Double

		' Both helpers are created afresh on each call.
		Dim objHObj As New clsHBody
		Dim objSky As New clsSky

        ' Set before the first helper call, so any later False comes from a helper.
        blnValid = True
        ' The flag returned here sets the direction of the minute offset in udtAt, the sign of the
        ' event-interval darkness and the sign of udtEclElong brightness. It is also handed to
        ' every RiseSet call below.
        blnRising = objHObj.EveningSight("Moon", lngFix, blnValid)
        If blnValid = False Then Exit Sub

        ' intWhen decides sngTime, the moment at which every later position is taken.
        Select Case udtMyCriterion.intWhen
            Case Main.udtWhen.udtBefore
                ' Only this branch passes -dblWhen into RiseSet; every other call passes 0 in that
                ' position.
                objHObj.RiseSet("Sun", lngFix, blnRising, sngTime, False, blnRise, blnSet, blnValid, -udtMyCriterion.dblWhen, False, 0)
                If blnValid = False Then Exit Sub
                ' intSunUp comes from the rise/set flags of the Sun call just made, and later Sun
                ' calls in the darkness stage can overwrite it.
                intSunUp = IsUp(blnRise, blnSet)

            Case Main.udtWhen.udtAt
                objHObj.RiseSet("Sun", lngFix, blnRising, sngTime, False, blnRise, blnSet, blnValid, 0, False, 0)
                If blnValid = False Then Exit Sub
                ' dblWhen is in minutes here, and dividing by 1440 gives days. For example, 20
                ' moves sngTime by 0.01389 day, later when blnRising is True and earlier
                ' otherwise.
                If blnRising Then sngTime = sngTime + udtMyCriterion.dblWhen / (24 * 60) Else sngTime = sngTime - udtMyCriterion.dblWhen / (24 * 60)
                intSunUp = IsUp(blnRise, blnSet)

            Case Main.udtWhen.udtWhenMoonDown

                objHObj.RiseSet("Sun", lngFix, blnRising, sngTime, False, blnRise, blnSet, blnValid, 0, False, 0)
                If blnValid = False Then Exit Sub
                intSunUp = IsUp(blnRise, blnSet)

                ' The last argument is the part of the day past lngFix + 0.5, expressed in
                ' degrees. For example, sngTime = lngFix + 0.7 gives 0.2 × 360 = 72.
                objHObj.RiseSet("Moon", lngFix, blnRising, dblMoonTime, False, blnRise, blnSet, blnValid, 0, False, (sngTime - lngFix - 0.5) * 360)
                If blnValid = False Then Exit Sub
                ' A Moon event on the wrong side of the Sun event (earlier while rising, or later
                ' while not rising) is recomputed for day lngFix + 1 with the same degree
                ' argument.
                If dblMoonTime < sngTime And blnRising Then
                    objHObj.RiseSet("Moon", lngFix + 1, blnRising, dblMoonTime, False, blnRise, blnSet, blnValid, 0, False, (sngTime - lngFix - 0.5) * 360)
                    If blnValid = False Then Exit Sub
                ElseIf dblMoonTime > sngTime And blnRising = False Then
                    objHObj.RiseSet("Moon", lngFix + 1, blnRising, dblMoonTime, False, blnRise, blnSet, blnValid, 0, False, (sngTime - lngFix - 0.5) * 360)
                    If blnValid = False Then Exit Sub
                End If

                ' intMoonUp reflects whichever Moon RiseSet call ran last.
                intMoonUp = IsUp(blnRise, blnSet)

                ' Here dblWhen is a fraction of the gap between the Sun event and the Moon event:
                ' 0 keeps the Sun time and 1 gives the Moon time. For example, 0.5 with sngTime =
                ' 0.70 and dblMoonTime = 0.78 gives 0.74.
                sngTime = sngTime + (dblMoonTime - sngTime) * udtMyCriterion.dblWhen

            Case Main.udtWhen.udtWhenMoonSet

                ' Works the same way as udtWhenMoonDown, except that the fifth RiseSet argument is
                ' True for both bodies.
                objHObj.RiseSet("Sun", lngFix, blnRising, sngTime, True, blnRise, blnSet, blnValid, 0, False, 0)
                If blnValid = False Then Exit Sub
                intSunUp = IsUp(blnRise, blnSet)

                objHObj.RiseSet("Moon", lngFix, blnRising, dblMoonTime, True, blnRise, blnSet, blnValid, 0, False, (sngTime - lngFix - 0.5) * 360)
                If blnValid = False Then Exit Sub
                If dblMoonTime < sngTime And blnRising Then
                    objHObj.RiseSet("Moon", lngFix + 1, blnRising, dblMoonTime, True, blnRise, blnSet, blnValid, 0, False, (sngTime - lngFix - 0.5) * 360)
                    If blnValid = False Then Exit Sub
                ElseIf dblMoonTime > sngTime And blnRising = False Then
                    objHObj.RiseSet("Moon", lngFix + 1, blnRising, dblMoonTime, True, blnRise, blnSet, blnValid, 0, False, (sngTime - lngFix - 0.5) * 360)
                    If blnValid = False Then Exit Sub
                End If

                intMoonUp = IsUp(blnRise, blnSet)

                sngTime = sngTime + (dblMoonTime - sngTime) * udtMyCriterion.dblWhen

            Case Else
                VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intWhen not valid: " & udtMyCriterion.intWhen)

        End Select

        ' Darkness is minutes of time for udtDark and udtMuchDark, a degree difference of
        ' altitudes for udtAstr, and minus the log of sky brightness for udtSkyBr.
        Select Case udtMyCriterion.intDarkness

            Case Main.udtDarkness.udtDark, Main.udtDarkness.udtMuchDark

                ' dblSet receives the Moon event time and dblRise the Sun event time for lngFix;
                ' the names alone do not decide which event each one is.
                objHObj.RiseSet("Moon", lngFix, blnRising, dblSet, False, blnRise, blnSet, blnValid, 0, False, 0)
                If blnValid = False Then Exit Sub
                intMoonUp = IsUp(blnRise, blnSet)

                objHObj.RiseSet("Sun", lngFix, blnRising, dblRise, False, blnRise, blnSet, blnValid, 0, False, 0)

                ' When rising and the Sun event falls more than 1.2 hours (0.05 day) after the
                ' Moon event, the Sun event is taken from day lngFix - 1. When not rising and the
                ' Moon event falls more than 1.2 hours after the Sun event, it is taken from day
                ' lngFix + 1. The blnValid test that follows covers whichever Sun call ran last.
                If dblRise > dblSet + 1.2 / 24 And blnRising Then objHObj.RiseSet("Sun", lngFix - 1, blnRising, dblRise, False, blnRise, blnSet, blnValid, 0, False, 0) _
               Else If dblSet > dblRise + 1.2 / 24 And blnRising = False Then objHObj.RiseSet("Sun", lngFix + 1, blnRising, dblRise, False, blnRise, blnSet, blnValid, 0, False, 0)
                If blnValid = False Then Exit Sub
                intSunUp = IsUp(blnRise, blnSet)

                ' The day difference times 1440 gives minutes, with the order set by blnRising.
                ' For example, rising with dblSet = 0.30 and dblRise = 0.25 gives 72 minutes.
                If blnRising Then
                    dblDarkness = (dblSet - dblRise) * 1440
                Else
                    dblDarkness = (dblRise - dblSet) * 1440
                End If

                ' udtMuchDark keeps a quarter of the interval, so 72 becomes 18. Its constants in
                ' the final stage are a quarter of the udtDark ones (59.57/4 ≈ 14.89, 27.43/4 ≈
                ' 6.86).
                If udtMyCriterion.intDarkness = Main.udtDarkness.udtMuchDark Then
                    dblDarkness = dblDarkness / 4
                End If

            Case Main.udtDarkness.udtAstr
                ' Both positions are taken at the sngTime chosen by the intWhen stage.
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub

                objHObj.TrueHBody("Sun", sngTime, udtSunHPos, blnValid)
                If blnValid = False Then Exit Sub

                ' intMeasTo picks the point on the Moon whose altitude is compared with the Sun's:
                ' the centre, a point offset by the full Radius, or a point offset by Radius × (1
                ' - Phase).
                Select Case udtMyCriterion.intMeasTo
                    Case Main.udtTermTo.udtGeoCentre

                        Select Case udtMyCriterion.intMeasFrom
                            Case Main.udtTermFrom.udtGeoSurf, Main.udtTermFrom.udtGeoCentre
                                ' Geocentric surface and geocentric centre are treated alike here,
                                ' and both use geocentric altitudes.
                                dblDarkness = udtMoonHPos.AltGeo - udtSunHPos.AltGeo

                            Case Main.udtTermFrom.udtTopoSurf
                                dblDarkness = udtMoonHPos.AltTopo - udtSunHPos.AltTopo

                            Case Main.udtTermFrom.udtTopoBottom
                                ' Here the Moon's refracted altitude is set against the Sun's
                                ' topocentric altitude.
                                dblDarkness = udtMoonHPos.AltRefr - udtSunHPos.AltTopo

                        End Select

                    Case Main.udtTermTo.udtGeoLimb

                        Select Case udtMyCriterion.intMeasFrom

                            Case Main.udtTermFrom.udtGeoSurf, Main.udtTermFrom.udtGeoCentre
                                ' The angle is the position-angle form atan2(cos δs sin(αs−αm),
                                ' sin δs cos δm − cos δs sin δm cos(αs−αm)) on geocentric
                                ' coordinates, taken away from 360.
                                sngSunPhase = 360 - atn2D(cosD(udtSunHPos.DeclGeo) * sinD(udtSunHPos.RAGeo - udtMoonHPos.RAGeo), sinD(udtSunHPos.DeclGeo) * cosD(udtMoonHPos.DeclGeo) - cosD(udtSunHPos.DeclGeo) * sinD(udtMoonHPos.DeclGeo) * cosD(udtSunHPos.RAGeo - udtMoonHPos.RAGeo))
                                ' This is the parallactic angle from the Moon's hour angle and
                                ' declination and the observer's latitude. dblQ holds it only as
                                ' scratch until the final stage replaces it.
                                dblQ = atn2D(sinD(udtMoonHPos.HourAngGeo), tanD(udtLocation.dblLatitude) * cosD(udtMoonHPos.DeclGeo) - sinD(udtMoonHPos.DeclGeo) * cosD(udtMoonHPos.HourAngGeo))
                                ' Values above 180 are shifted down by 360, e.g. 200 becomes -160.
                                ' cosD(sngY) is the vertical share of the offset: sngY = 0 lowers
                                ' the altitude by the full sngX, and sngY = 180 raises it by sngX.
                                sngY = FracCirc(180 - sngSunPhase - dblQ)
                                If sngY > 180 Then sngY = sngY - 360
                                sngX = udtMoonHPos.Radius
                                ' For example, Radius 0.25 with sngY = 60 lowers the Moon's
                                ' altitude by 0.125 before the Sun's altitude is subtracted.
                                dblDarkness = udtMoonHPos.AltGeo - sngX * cosD(sngY) - udtSunHPos.AltGeo

                            Case Main.udtTermFrom.udtTopoSurf, Main.udtTermFrom.udtTopoBottom
                                ' The topocentric variants repeat the same geometry with
                                ' topocentric right ascension, declination and hour angle.
                                sngSunPhase = 360 - atn2D(cosD(udtSunHPos.DeclTopo) * sinD(udtSunHPos.RATopo - udtMoonHPos.RATopo), sinD(udtSunHPos.DeclTopo) * cosD(udtMoonHPos.DeclTopo) - cosD(udtSunHPos.DeclTopo) * sinD(udtMoonHPos.DeclTopo) * cosD(udtSunHPos.RATopo - udtMoonHPos.RATopo))
                                dblQ = atn2D(sinD(udtMoonHPos.HourAngTopo), tanD(udtLocation.dblLatitude) * cosD(udtMoonHPos.DeclTopo) - sinD(udtMoonHPos.DeclTopo) * cosD(udtMoonHPos.HourAngTopo))
                                sngY = FracCirc(180 - sngSunPhase - dblQ)
                                If sngY > 180 Then sngY = sngY - 360
                                sngX = udtMoonHPos.Radius
                                If udtMyCriterion.intMeasFrom = udtTermFrom.udtTopoSurf Then
                                    ' The Sun's geocentric altitude is subtracted here from the
                                    ' Moon's topocentric offset-point altitude.
                                    dblDarkness = udtMoonHPos.AltTopo - sngX * cosD(sngY) - udtSunHPos.AltGeo
                                Else
                                    ' Weather at sngTime feeds the refraction of the offset point,
                                    ' and a failed lookup ends the call.
                                    frmWeather.GetWeatherNow(sngTime, udtWeather, blnValid)
                                    If blnValid = False Then Exit Sub
                                    ' Refraction is computed for the altitude of the offset point
                                    ' itself, not the centre, and is added before the Sun's
                                    ' altitude is subtracted.
                                    dblDarkness = udtMoonHPos.AltTopo - sngX * cosD(sngY) + objHObj.Refract(udtMoonHPos.AltTopo - sngX * cosD(sngY), True, udtWeather, udtMoonHPos.RefrValid, blnValid) - udtSunHPos.AltGeo
                                End If

                        End Select

                    Case Main.udtTermTo.udtGeoPhase

                        Select Case udtMyCriterion.intMeasFrom
                            Case Main.udtTermFrom.udtGeoSurf, Main.udtTermFrom.udtGeoCentre
                                sngSunPhase = 360 - atn2D(cosD(udtSunHPos.DeclGeo) * sinD(udtSunHPos.RAGeo - udtMoonHPos.RAGeo), sinD(udtSunHPos.DeclGeo) * cosD(udtMoonHPos.DeclGeo) - cosD(udtSunHPos.DeclGeo) * sinD(udtMoonHPos.DeclGeo) * cosD(udtSunHPos.RAGeo - udtMoonHPos.RAGeo))

                                dblQ = atn2D(sinD(udtMoonHPos.HourAngGeo), tanD(udtLocation.dblLatitude) * cosD(udtMoonHPos.DeclGeo) - sinD(udtMoonHPos.DeclGeo) * cosD(udtMoonHPos.HourAngGeo))
                                sngY = FracCirc(180 - sngSunPhase - dblQ)

                                If sngY > 180 Then sngY = sngY - 360

                                ' The offset shrinks as Phase grows: Phase 0 keeps the full radius
                                ' and Phase 1 gives none. For example, Radius 0.25 with Phase 0.04
                                ' gives 0.24.
                                sngX = udtMoonHPos.Radius * (1 - udtMoonHPos.Phase)
                                dblDarkness = udtMoonHPos.AltGeo - sngX * cosD(sngY) - udtSunHPos.AltGeo

                            Case Main.udtTermFrom.udtTopoSurf, Main.udtTermFrom.udtTopoBottom
                                sngSunPhase = 360 - atn2D(cosD(udtSunHPos.DeclTopo) * sinD(udtSunHPos.RATopo - udtMoonHPos.RATopo), sinD(udtSunHPos.DeclTopo) * cosD(udtMoonHPos.DeclTopo) - cosD(udtSunHPos.DeclTopo) * sinD(udtMoonHPos.DeclTopo) * cosD(udtSunHPos.RATopo - udtMoonHPos.RATopo))

                                dblQ = atn2D(sinD(udtMoonHPos.HourAngTopo), tanD(udtLocation.dblLatitude) * cosD(udtMoonHPos.DeclTopo) - sinD(udtMoonHPos.DeclTopo) * cosD(udtMoonHPos.HourAngTopo))
                                sngY = FracCirc(180 - sngSunPhase - dblQ)

                                If sngY > 180 Then sngY = sngY - 360

                                sngX = udtMoonHPos.Radius * (1 - udtMoonHPos.Phase)

                                If udtMyCriterion.intMeasFrom = udtTermFrom.udtTopoSurf Then
                                    dblDarkness = udtMoonHPos.AltTopo - sngX * cosD(sngY) - udtSunHPos.AltGeo
                                Else
                                    frmWeather.GetWeatherNow(sngTime, udtWeather, blnValid)
                                    If blnValid = False Then Exit Sub
                                    dblDarkness = udtMoonHPos.AltTopo - sngX * cosD(sngY) + objHObj.Refract(udtMoonHPos.AltTopo - sngX * cosD(sngY), True, udtWeather, udtMoonHPos.RefrValid, blnValid) - udtSunHPos.AltGeo
                                End If

                            Case Else
                                VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)

                        End Select

                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasTo not valid: " & udtMyCriterion.intMeasTo)

                End Select
            Case Main.udtDarkness.udtSkyBr

                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub
                ' Sky brightness is sampled at the Moon's refracted altitude and topocentric
                ' azimuth. The negated natural log makes a darker sky give a larger value, so BSky
                ' = 0.1 yields 2.303. A zero BSky gives +Infinity and a negative one gives NaN;
                ' neither raises.
                dblDarkness = -Log(objSky.BSky(sngTime, udtMoonHPos.AltRefr, udtMoonHPos.AzTopo, 2, blnValid, False, 0))

                If blnValid = False Then Exit Sub

            Case Else
                VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

        End Select

        ' Each brightness branch fetches its own Moon position at sngTime, so it does not depend
        ' on which darkness case ran.
        Select Case udtMyCriterion.intBrightness

            Case Main.udtBrightness.udtPhaseAngle
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub

                Select Case udtMyCriterion.intMeasFrom
                    Case Main.udtTermFrom.udtGeoSurf, Main.udtTermFrom.udtGeoCentre
                        If udtMoonHPos.EclElong > 0 Then
                            ' The search for phase 0 starts EclElong × 0.082029411 days before
                            ' sngTime, so 12° moves the start back 0.984 day. The result is the
                            ' hours elapsed since the returned phase time: 0.9 day earlier gives
                            ' 21.6.
                            dblBrightness = (sngTime - FindPhase(sngTime - udtMoonHPos.EclElong * 0.082029411, 0, False, blnValid)) * 24
                            If blnValid = False Then Exit Sub
                        Else
                            ' With zero or negative elongation, the search starts at the
                            ' evaluation time itself.
                            dblBrightness = (sngTime - FindPhase(sngTime, 0, False, blnValid)) * 24
                            If blnValid = False Then Exit Sub
                        End If
                    Case Main.udtTermFrom.udtTopoSurf, Main.udtTermFrom.udtTopoBottom
                        If udtMoonHPos.EclElongTopo > 0 Then
                            ' The topocentric case passes True as the third FindPhase argument and
                            ' bases the start estimate on topocentric elongation.
                            dblBrightness = (sngTime - FindPhase(sngTime - udtMoonHPos.EclElongTopo * 0.082029411, 0, True, blnValid)) * 24
                            If blnValid = False Then Exit Sub
                        Else
                            dblBrightness = (sngTime - FindPhase(dblDate + dblTime, 0, True, blnValid)) * 24
                            If blnValid = False Then Exit Sub
                        End If
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)

                End Select

            Case Main.udtBrightness.udtEclElong
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub
                Select Case udtMyCriterion.intMeasFrom
                    Case Main.udtTermFrom.udtGeoSurf, Main.udtTermFrom.udtGeoCentre
                        dblBrightness = udtMoonHPos.EclElong
                    Case Main.udtTermFrom.udtTopoSurf, Main.udtTermFrom.udtTopoBottom
                        dblBrightness = udtMoonHPos.EclElongTopo
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select
                ' Elongation is made negative when blnRising is False, so 10 becomes -10, and this
                ' sign carries into dblV.
                If blnRising = False Then dblBrightness = -dblBrightness

            Case Main.udtBrightness.udtRAElong
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub
                Select Case udtMyCriterion.intMeasFrom
                    Case Main.udtTermFrom.udtGeoSurf, Main.udtTermFrom.udtGeoCentre
                        dblBrightness = udtMoonHPos.ElongationGeo
                    Case Main.udtTermFrom.udtTopoSurf, Main.udtTermFrom.udtTopoBottom
                        dblBrightness = udtMoonHPos.ElongationTopo
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select

            Case Main.udtBrightness.udtOverlap
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub

                Select Case udtMyCriterion.intMeasFrom
                    Case Main.udtTermFrom.udtGeoSurf
                        ' The formula is (1 - cos elongation) × Radius × 60. For example, 10° with
                        ' Radius 0.25 gives 0.0152 × 0.25 × 60 ≈ 0.228. The geocentric centre case
                        ' reuses it, while the bottom case scales the topocentric width by 60
                        ' instead.
                        dblBrightness = (1 - cosD(udtMoonHPos.ElongationGeo)) * udtMoonHPos.Radius * 60
                    Case Main.udtTermFrom.udtTopoSurf
                        dblBrightness = (1 - cosD(udtMoonHPos.ElongationTopo)) * udtMoonHPos.Radius * 60
                    Case Main.udtTermFrom.udtGeoCentre
                        dblBrightness = (1 - cosD(udtMoonHPos.ElongationGeo)) * udtMoonHPos.Radius * 60
                    Case Main.udtTermFrom.udtTopoBottom
                        dblBrightness = udtMoonHPos.WidthTopo * 60
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select

            Case Main.udtBrightness.udtRelIllum
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub
                Select Case udtMyCriterion.intMeasFrom
                    Case Main.udtTermFrom.udtGeoSurf
                        ' 50 × (1 - cos elongation) runs from 0 at 0° to 100 at 180°; 10° gives
                        ' about 0.76.
                        dblBrightness = 50 * (1 - cosD(udtMoonHPos.ElongationGeo))
                        ' Only this measurement fills the optional outputs, and only under
                        ' udtDark: the width-based value on the same 50-scaled form, and the
                        ' topocentric distance.
                        If udtMyCriterion.intDarkness = Main.udtDarkness.udtDark Then
                            dblKaraiteIllumAppar = (50 * udtMoonHPos.WidthTopo) / udtMoonHPos.Radius
                            dblKaraiteDistTopo = udtMoonHPos.DistanceTopo
                        End If
                    Case Main.udtTermFrom.udtTopoSurf
                        dblBrightness = 50 * (1 - cosD(udtMoonHPos.ElongationTopo))

                    Case Main.udtTermFrom.udtGeoCentre
                        dblBrightness = 50 * (1 - cosD(udtMoonHPos.ElongationGeo))

                    Case Main.udtTermFrom.udtTopoBottom
                        dblBrightness = 50 * udtMoonHPos.WidthTopo / udtMoonHPos.Radius

                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)

                End Select

            Case Main.udtBrightness.udtAppIllum
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub

                Select Case udtMyCriterion.intMeasFrom
                    Case Main.udtTermFrom.udtGeoSurf
                        ' Dividing by distance/384400 leaves the value unchanged at a distance of
                        ' 384400 and raises it when the Moon is nearer. For example, 0.76 at
                        ' 360000 becomes about 0.81.
                        dblBrightness = 50 * (1 - cosD(udtMoonHPos.ElongationGeo)) / (udtMoonHPos.DistanceGeo / 384400)
                    Case Main.udtTermFrom.udtTopoSurf
                        dblBrightness = 50 * (1 - cosD(udtMoonHPos.ElongationTopo)) / (udtMoonHPos.DistanceTopo / 384400)
                    Case Main.udtTermFrom.udtGeoCentre
                        dblBrightness = 50 * (1 - cosD(udtMoonHPos.ElongationGeo)) / (udtMoonHPos.DistanceGeo / 384400)
                    Case Main.udtTermFrom.udtTopoBottom
                        dblBrightness = 50 * udtMoonHPos.WidthTopo / udtMoonHPos.Radius / (udtMoonHPos.DistanceTopo / 384400)
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intMeasFrom not valid: " & udtMyCriterion.intMeasFrom)
                End Select

            Case Main.udtBrightness.udtBr
                objHObj.TrueHBody("Moon", sngTime, udtMoonHPos, blnValid)
                If blnValid = False Then Exit Sub

                ' Brightness falls exponentially with magnitude. Magnitude -10 gives e^2.5 ≈
                ' 12.18, and each extra magnitude divides the value by e^0.25 ≈ 1.284.
                dblBrightness = Exp(-0.25 * objHObj.Magnitude("Moon", udtMoonHPos, sngTime, blnValid, 0, 0))
                If blnValid = False Then Exit Sub

            Case Else
                VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intBrightness not valid: " & udtMyCriterion.intBrightness)

        End Select

        ' Each brightness and darkness pair has its own weight, offset and scale for dblV, dblQ
        ' and dblHS. Every brightness type except udtBr rejects udtSkyBr darkness here, so
        ' sky-brightness darkness pairs only with udtBr.
        Select Case udtMyCriterion.intBrightness

            Case Main.udtBrightness.udtPhaseAngle

                Select Case udtMyCriterion.intDarkness

                    Case Main.udtDarkness.udtDark
                        ' For example, darkness 60 minutes and 20 hours give dblV = 75.4, then
                        ' dblQ = (75.4 - 59.57)/27.43 ≈ 0.577, then dblHS ≈ 0.577 × 2.21 - 5.7 ≈
                        ' -4.42.
                        dblV = dblDarkness + 0.77 * dblBrightness
                        dblQ = (dblV - 59.57) / 27.43
                        dblHS = dblQ * 2.21 - 5.7
                    Case Main.udtDarkness.udtMuchDark
                        dblV = dblDarkness + 0.194 * dblBrightness
                        dblQ = (dblV - 14.89) / 6.86
                        dblHS = dblQ * 2.21 - 5.7
                    Case Main.udtDarkness.udtAstr
                        dblV = dblDarkness + 0.131 * dblBrightness
                        dblQ = (dblV - 11.03) / 6.03
                        dblHS = dblQ * 2.68 - 6.29
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

                End Select

            Case Main.udtBrightness.udtEclElong

                Select Case udtMyCriterion.intDarkness

                    Case Main.udtDarkness.udtDark
                        ' A negated elongation lowers dblV here: darkness 60 with brightness -10
                        ' gives 60 - 19.5 = 40.5.
                        dblV = dblDarkness + 1.95 * dblBrightness
                        dblQ = (dblV - 64.05) / 27.87
                        dblHS = dblQ * 2.19 - 5.93
                    Case Main.udtDarkness.udtMuchDark
                        dblV = dblDarkness + 0.483 * dblBrightness
                        dblQ = (dblV - 15.95) / 6.9
                        dblHS = dblQ * 2.02 - 5.87
                    Case Main.udtDarkness.udtAstr
                        dblV = dblDarkness + 0.384 * dblBrightness
                        dblQ = (dblV - 13.65) / 5.31
                        dblHS = dblQ * 2.2 - 5.95
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)
                End Select

            Case Main.udtBrightness.udtRAElong

                Select Case udtMyCriterion.intDarkness

                    Case Main.udtDarkness.udtDark
                        dblV = dblDarkness + 1.91 * dblBrightness
                        dblQ = (dblV - 63.72) / 27.69
                        dblHS = dblQ * 2.21 - 6
                    Case Main.udtDarkness.udtMuchDark
                        dblV = dblDarkness + 0.477 * dblBrightness
                        dblQ = (dblV - 15.93) / 6.92
                        dblHS = dblQ * 2.21 - 6
                    Case Main.udtDarkness.udtAstr
                        ' Under udtAstr, only the geocentric-surface measurement uses the first
                        ' constant set; every other intMeasFrom uses the second.
                        If udtMyCriterion.intMeasFrom = Main.udtTermFrom.udtGeoSurf Then
                            dblV = dblDarkness + 0.396 * dblBrightness
                            dblQ = (dblV - 13.89) / 5.31
                            dblHS = dblQ * 2.2 - 6
                        Else

                            dblV = dblDarkness + 0.359 * dblBrightness
                            dblQ = (dblV - 12.11) / 5.18
                            dblHS = dblQ * 2.2 - 6.04
                        End If
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

                End Select

            Case Main.udtBrightness.udtOverlap

                Select Case udtMyCriterion.intDarkness
                    Case Main.udtDarkness.udtDark
                        ' Overlap and both illumination measures enter through their square root,
                        ' so quadrupling brightness only doubles its share. For example, 0.228
                        ' gives 39.92 × 0.4775 ≈ 19.06.
                        dblV = dblDarkness + 39.92 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 62.19) / 27.38
                        dblHS = dblQ * 2.18 - 6.02

                    Case Main.udtDarkness.udtMuchDark
                        dblV = dblDarkness + 9.98 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 15.55) / 6.84
                        dblHS = dblQ * 2.18 - 6.03

                    Case Main.udtDarkness.udtAstr
                        ' Under udtAstr, the geocentric-centre measurement has its own constants
                        ' and all other measurements share the second set.
                        If udtMyCriterion.intMeasFrom = Main.udtTermFrom.udtGeoCentre Then
                            dblV = dblDarkness + 8.52 * System.Math.Sqrt(dblBrightness)
                            dblQ = (dblV - 14.04) / 5.45
                            dblHS = dblQ * 1.974 - 5.83
                        Else
                            dblV = dblDarkness + 7.37 * System.Math.Sqrt(dblBrightness)
                            dblQ = (dblV - 12.16) / 5.19
                            dblHS = dblQ * 1.98 - 5.84
                        End If

                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

                End Select

            Case Main.udtBrightness.udtRelIllum

                Select Case udtMyCriterion.intDarkness

                    Case Main.udtDarkness.udtDark
                        dblV = dblDarkness + 21.83 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 63.29) / 27.42
                        dblHS = dblQ * 2.21 - 6
                    Case Main.udtDarkness.udtMuchDark
                        dblV = dblDarkness + 5.19 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 15.25) / 6.76
                        dblHS = dblQ * 2.19 - 5.98
                    Case Main.udtDarkness.udtAstr
                        dblV = dblDarkness + 3.88 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 11.59) / 5.07
                        dblHS = dblQ * 2.19 - 5.97
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

                End Select

            Case Main.udtBrightness.udtAppIllum

                Select Case udtMyCriterion.intDarkness

                    Case Main.udtDarkness.udtDark
                        ' Apparent illumination reuses the relative-illumination constants
                        ' unchanged.
                        dblV = dblDarkness + 21.83 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 63.29) / 27.42
                        dblHS = dblQ * 2.21 - 6
                    Case Main.udtDarkness.udtMuchDark
                        dblV = dblDarkness + 5.19 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 15.25) / 6.76
                        dblHS = dblQ * 2.19 - 5.98
                    Case Main.udtDarkness.udtAstr
                        dblV = dblDarkness + 3.88 * System.Math.Sqrt(dblBrightness)
                        dblQ = (dblV - 11.59) / 5.07
                        dblHS = dblQ * 2.19 - 5.97
                    Case Else
                        VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intDarkness not valid: " & udtMyCriterion.intDarkness)

                End Select
            Case Main.udtBrightness.udtBr

                ' udtBr applies one weight whatever the darkness type, whether minutes, degrees or
                ' the sky log.
                dblV = dblDarkness + 0.833 * dblBrightness

                ' Unlike the other branches, dblHS falls as dblQ rises. For example, dblV = 4.32
                ' gives dblQ = 2.0 and dblHS = -14.3.
                dblQ = (dblV + 1.8) / 3.06
                dblHS = -dblQ * 3.7 - 6.9

            Case Else
                VB.Err.Raise(vbObjectError + 1, "cMoon.Criterion", "udtMyCriterion.intBrightness not valid: " & udtMyCriterion.intBrightness)
        End Select

        ' Keeps the normal path from running into the handler.
        Exit Sub

ErrorHandler:

        ' Errors this routine raises for bad options show a message, clear blnValid and return
        ' normally. Any other error is printed to the debug output and re-raised to the caller
        ' with its number.
        If VB.Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & VB.Err.Source & ", " & VB.Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(VB.Err.Number, VB.Err.Description))
            VB.Err.Raise(VB.Err.Number)

        End If
    End Sub


End Class
