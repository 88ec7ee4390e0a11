Imports Microsoft.VisualBasic.Compatibility

Friend Class clsSky

    Private Const TwoPi As Double = 6.28318530717959

    ''' <summary>
    ''' Total extinction in magnitudes toward dblAlt: Rayleigh and water vapor share the gas air
    ''' mass, while ozone and aerosol each use their own.
    ''' </summary>
    Friend Function DeltaM(ByRef dblFix As Double, ByRef dblAlt As Double, ByRef dblAz As Double, ByRef intMode As Short, ByRef blnValid As Boolean) As Double

        Dim objHBody As New clsHBody
        Dim booOK As Boolean
        Dim locHBody As Main.HBody
        Dim locWeatherNow As Main.WeatherNow
        Dim dblZR As Double, dblZ As Double
        Dim dblKA As Double, dblKOz As Double, dblKR As Double, dblKW As Double
        Dim dblXOz As Double, dblXG As Double
        Dim dblXA As Double

        On Error GoTo ErrorHandler

        blnValid = True

        'Get information about the Sun.
        Call objHBody.TrueHBody("Sun", dblFix, locHBody, blnValid)
        If Not blnValid Then Exit Function

        'Get Zenith distance.
        dblZ = 90 - dblAlt

        'Get current weather.
        Call frmWeather.GetWeatherNow(dblFix, locWeatherNow, blnValid)
        If Not blnValid Then Exit Function

        ' The refracted zenith distance feeds the reddened air masses of mode 2; if refraction
        ' fails, the unrefracted value is used.
        dblZR = 90 - dblAlt - objHBody.Refract(dblAlt, True, locWeatherNow, booOK, blnValid)
        If Not booOK Then dblZR = dblZ

        'Get scale heights and optical depth.
        Call Me.GetK(dblFix, intMode, locHBody.RATopo, locHBody.HourAngTopo, _
                dblKA, dblKOz, dblKR, dblKW, dblAlt, blnValid)
        If Not blnValid Then Exit Function

        'Get air mass ratios.
        Call Me.GetX(dblFix, intMode, dblZ, dblZR, dblXA, dblXOz, dblXG, blnValid)
        If Not blnValid Then Exit Function

        DeltaM = (dblKR + dblKW) * dblXG + dblKOz * dblXOz + dblKA * dblXA

        ' A negative total is raised as the handled error, which sets blnValid False and leaves
        ' the return value as computed.
        If DeltaM < 0 Then Err.Raise(vbObjectError + 1, "cSky.DeltaM", "DeltaM not valid: " & DeltaM)
        Exit Function

ErrorHandler: 
        ' Only this class's own error (vbObjectError + 1) is shown and turned into blnValid =
        ' False; any other error is printed and raised again by number, so callers must still
        ' handle it.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            'Pass zero for invalid result.
            blnValid = False
        Else
            'Unexpected error, so pass back actual values.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

        'Return garbage.
        Exit Function

    End Function

    '+
    ' ROUTINE: GetX
    '
    ' PURPOSE: To get air mass ratios for extinction.
    '
    ' CATEGORY: Atmospheric calculations.
    '
    ' CALLING SEQUENCE: Call GetX(Fix,Mode,Z,ZR,XA,XOz,XG)
    '
    ' INPUTS:
    '   Fix: Fix number.
    '   Mode: 0 for Rozenberg, 1 for mine, 2 for mine, with partial
    '     redenning imposed.
    '   Z, ZR: Zenith distance and apparent distance with redenning
    '     to use, in degrees.
    '
    ' OUTPUTS:
    '   XA, XOz, XG: Air mass ratios.
    '+
    Friend Sub GetX(ByRef dblFix As Double, ByRef intMode As Short, ByRef dblZ As Double, ByRef dblZR As Double, ByRef dblXA As Double, ByRef dblXOz As Double, ByRef dblXG As Double, ByRef blnValid As Boolean)

        ' Air mass ratios for mode 0, 1 or 2; only mode 2 uses ZR, and then for gas and aerosol
        ' only.
        On Error GoTo ErrorHandler

        blnValid = True

        'Get air-mass ratios for extinction.
        Select Case intMode
            Case 0
                ''' Rozenberg
                dblXG = 1 / (cosD(dblZ) + 0.0286 * Math.Exp(-10.48 * cosD(dblZ)))
                ' Ozone air mass stays finite at the horizon: 1/sqrt(1 - 0.993758) is about 12.66.
                dblXOz = 1 / Math.Sqrt(1 - 0.993758 * Square(sinD(dblZ)))
                ' At z = 90 the aerosol air mass is 1/0.0122, about 82.0.
                dblXA = 1 / (cosD(dblZ) + 0.0122 * Math.Exp(-24.49 * cosD(dblZ)))

            Case 1
                '' Adopted.
                dblXG = 1 / (cosD(dblZ) + 0.0286 * Math.Exp(-10.5 * cosD(dblZ)))
                ' 1/1.0031357792411415^2 is 0.993758, so this equals the mode 0 ozone formula.
                dblXOz = 1 / Math.Sqrt(1 - Square(sinD(dblZ) / 1.0031357792411415))
                dblXA = 1 / (cosD(dblZ) + 0.0123 * Math.Exp(-24.5 * cosD(dblZ)))

            Case 2
                dblXG = 1 / (cosD(dblZR) + 0.0286 * Math.Exp(-10.48 * cosD(dblZR)))
                dblXOz = 1 / Math.Sqrt(1 - 0.993758 * Square(sinD(dblZ)))
                ' ZR can pass 90, making the cosine negative; Abs keeps the aerosol air mass
                ' positive.
                dblXA = Math.Abs(1 / (cosD(dblZR) + 0.0122 * Math.Exp(-24.49 * cosD(dblZR))))

            Case Else
                Err.Raise(vbObjectError + 1, "cSky.GetX", "intMode not valid: " & intMode)

        End Select

        ' The gas air mass is floored at zero once the distance used passes the horizon.
        If dblXG < 0 Then dblXG = 0

        Exit Sub

ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            'Pass zero for invalid result.
            blnValid = False
        Else
            'Unexpected error, so pass back actual values.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Sub

    '+
    ' ROUTINE: GetK
    '
    ' PURPOSE: To get optical depth and scale height used in the program.
    '
    ' CATEGORY: Atmospheric calculations.
    '
    ' CALLING SEQUENCE: Call GetK(Fix,Mode,dblRA,dblH,dblKA,dblKOz,dblKR,dblKW,dblAlt)
    '
    ' INPUTS:
    '   Fix: Fix number.
    '   Mode: 0 for Rozenberg, 1 for mine, 2 for mine, with partial
    '     redenning imposed.
    '   dblRA: Right ascension used to calculate latitudinal dependence of KOz.
    '   dblH: Hour angle of the source.
    '   dblAltR: Apparent altitude with redenning, in degrees.
    '
    ' OUTPUTS:
    '   dblKA: Aerosol optical depth.
    '   dblKOz: Current optical depth for ozone.
    '   dblKR: Current optical depth for Rayleigh scattering.
    '   dblKW: Current optical depth for water vapor.
    '+
    Friend Sub GetK(ByRef dblFix As Double, ByRef intMode As Short, ByRef dblRA As Double, ByRef dblH As Double, ByRef dblKA As Double, ByRef dblKOz As Double, ByRef dblKR As Double, ByRef dblKW As Double, ByRef dblAltR As Double, ByRef blnValid As Boolean, Optional ByRef blnRedden As Boolean = True)

        ' Optical depths for mode 0, 1 or 2 from site height, latitude and humidity; KW is zero
        ' except in mode 1.
        Dim udtWeatherNow As Main.WeatherNow
        Dim dblLambda As Double

        On Error GoTo ErrorHandler

        blnValid = True

        Call frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid)
        If Not blnValid Then Exit Sub

        ' Both aerosol formulas take Log(humidity/100), so they are finite only for humidity
        ' strictly between 0 and 100 percent; at 50 percent the humidity factor is (1 +
        ' 0.32/0.693)^1.333, about 1.66. At latitude 0, Math.Sign gives 0 and the seasonal aerosol
        ' term drops out.
        Select Case intMode
            Case 0, 2
                ' Reddening moves the effective wavelength from 0.55 toward 0.7 near the horizon:
                ' at 8.8 degrees it is 0.55 + 0.15/e, about 0.605; at 0.8 or below it is 0.7.
                If blnRedden Then
                    If dblAltR <= 0.8 Then
                        dblLambda = 0.7
                    Else
                        dblLambda = 0.55 + 0.15 * Math.Exp(-(dblAltR - 0.8) / 8)
                    End If
                Else
                    ' Without reddening the ratio is 1; otherwise the Rayleigh depth below falls
                    ' as its fourth power, e.g. divided by (0.7/0.55)^4, about 2.62, at 0.7.
                    dblLambda = 0.55
                End If
                'KR from MORTIF.
                dblKR = 0.1066 * Math.Exp(-udtLocation.dblHeight / 8200) / Square(Square(dblLambda / 0.55))

                'Midlatitude.  KOz in cm atm..
                dblKOz = 0.010333 * (3 + 0.4 * (udtLocation.dblLatitude / RADCON * cosD(dblRA) - cosD(3 * udtLocation.dblLatitude)))
                'Hunt1981.
                dblKA = 0.12 * Math.Exp(-udtLocation.dblHeight / 1500) * ((1 - 0.32 / Math.Log(udtWeatherNow.dblHumidity / 100)) ^ 1.3333) * (1 + 0.33 * sinD(dblRA) * Math.Sign(udtLocation.dblLatitude)) / ((dblLambda / 0.55) ^ 1.33)

                ' Mode 2 adds a daily aerosol term, up to 39.8 percent more at hour angle 38
                ' degrees, scaled by cos latitude.
                If intMode = 2 Then
                    dblKA = dblKA * (1 + 0.398 * cosD(dblH - 38) * cosD(udtLocation.dblLatitude))
                End If

                'Set dblKW = 0.
                dblKW = 0

            ' Mode 1 uses no reddening and is the only mode with water vapor: at 15 C, 50 percent
            ' and sea level, KW = 0.02914*0.5*e, about 0.040.
            Case 1
                'KR from MORTIF.
                dblKR = 0.1066 * Math.Exp(-udtLocation.dblHeight / 8200)
                'Midlatitude.
                dblKOz = 0.010333 * (3 + 0.4 * (udtLocation.dblLatitude / RADCON * cosD(dblRA) - cosD(3 * udtLocation.dblLatitude)))
                'Hunt1981.
                dblKA = 0.1 * Math.Exp(-udtLocation.dblHeight / 1500) * (1 - 0.32 / Math.Log(udtWeatherNow.dblHumidity / 100)) ^ 1.33 * (1 + 0.33 * sinD(dblRA) * Math.Sign(udtLocation.dblLatitude))

                'Calculate KW.  Humidity now in %.
                dblKW = 0.02914 * udtWeatherNow.dblHumidity / 100 * Math.Exp(udtWeatherNow.dblTemperature / 15) * Math.Exp(-udtLocation.dblHeight / 8200)

            Case Else
                Err.Raise(vbObjectError + 1, "cSky.GetK", "intMode not valid: " & intMode)

        End Select
        '---------------------------------------

        Exit Sub

ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            'Pass zero for invalid result.
            blnValid = False
        Else
            'Unexpected error, so pass back actual values.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    ''' Output:  nanoLamberts. 
    ''' UPDATE for 3.0:  If blnFixK, use extinction at sea level as a fixed param, with
    '''costz varying (dblKaFixed).
    ''' UPDATE for v. 3.0.5620.36095 (11/11/2015):  Remove everything related to modes 3 and 4,
    '''which have never been used for anything anyway.
    Friend Function BSky(ByRef dblFix As Double, ByRef dblAlt As Double, ByRef dblAz As Double, ByRef intMode As Short, ByRef blnValid As Boolean, Optional ByRef blnFixK As Boolean = False, Optional ByRef dblKaFixed As Double = 0) As Double

        ' Sky brightness in nL at one point for mode 0, 1 or 2; any other mode returns 0 with
        ' blnValid still True. Geometry and optical depths are cached in Main.udtBSky between
        ' calls.
        Dim objHBody As New clsHBody
        Dim locMoon, locSun As Main.HBody
        Dim blnNewCalculation As Boolean
        Dim dblBMoonSky, dblBSun, dblBSkyHBody, dblBSkySZ, dblBSkyDiff As Double
        Dim dblXMoonBase, dblXSunBase As Double
        Dim dblK, dblExtinct, dblExtinctSun As Double

        On Error GoTo ErrorHandler

        blnValid = True

        '--------------------------------------
        blnNewCalculation = (dblFix = Main.udtBSky.dblFixSave And dblAlt = Main.udtBSky.dblAltSave And dblAz = Main.udtBSky.dblAzSave) And blnFixK

        'These are re-usable things that don't depend on k.

        If Not blnNewCalculation Then

            ' These three keys decide reuse, and reuse also needs blnFixK, so a call without a
            ' fixed KA always recomputes the geometry, the Moon's magnitude and the optical
            ' depths.
            Main.udtBSky.dblFixSave = dblFix
            Main.udtBSky.dblAltSave = dblAlt
            Main.udtBSky.dblAzSave = dblAz

            'Get information about the Moon.
            Call objHBody.TrueHBody("Moon", dblFix, locMoon, blnValid)
            If Not blnValid Then Exit Function

            'Get information about the Sun.
            Call objHBody.TrueHBody("Sun", dblFix, locSun, blnValid)
            If Not blnValid Then Exit Function

            'Get the Moon's magnitude.
            Main.udtBSky.dblMoonMag = objHBody.Magnitude("Moon", locMoon, dblFix, blnValid, 0, 0)
            If Not blnValid Then Exit Function

            Main.udtBSky.dblSunAlt = locSun.AltTopo

            'Get scale heights and optical depth.
            Call Me.GetK(dblFix, intMode, locSun.RATopo, locSun.HourAngTopo, Main.udtBSky.dblKA, Main.udtBSky.dblKOz, Main.udtBSky.dblKR, Main.udtBSky.dblKW, dblAlt, blnValid, False)
            If Not blnValid Then Exit Function

            'Get Zenith distance.
            Main.udtBSky.dblZ = 90 - dblAlt

        End If

        ' Applied after the cache step so a fixed KA replaces the cached one even when the
        ' geometry is reused; ProbVis relies on this to vary only KA.
        If blnFixK Then Main.udtBSky.dblKA = dblKaFixed

        dblBSkyDiff = Main.udtBSky.dblKA + Main.udtBSky.dblKR + Main.udtBSky.dblKOz + Main.udtBSky.dblKW

        If Not blnNewCalculation Then
            '--------------------------------------
            'Get angle between the sky point and the Moon.
            Main.udtBSky.dblRhoM = sinD(locMoon.AltRefr) * sinD(dblAlt) + cosD(locMoon.AltRefr) * cosD(dblAlt) * cosD(locMoon.AzTopo - dblAz)
            ' Above 0.999995 (an angle under about 0.18 degrees) acos loses precision, so a flat
            ' small-angle estimate in degrees is used instead.
            If Main.udtBSky.dblRhoM > 0.999995 Then
                Main.udtBSky.dblRhoM = Math.Sqrt(Square(dblAz - locMoon.AzTopo) * cosD((locMoon.AltRefr + dblAlt) / 2) + Square(locMoon.AltRefr - dblAlt))
            Else
                ' Rounding can push the cosine below -1, where acos would fail; such points are
                ' taken as opposite the Moon.
                If Main.udtBSky.dblRhoM <= -1 Then
                    Main.udtBSky.dblRhoM = 180
                Else
                    Main.udtBSky.dblRhoM = acosD(Main.udtBSky.dblRhoM)
                End If
            End If
            ' Floors the angle near the size of the lit disk so the 6.2E+07/rho^2 term below never
            ' divides by zero.
            If Main.udtBSky.dblRhoM < locMoon.Phase * 2 * locMoon.Radius * 0.97 Then Main.udtBSky.dblRhoM = locMoon.Phase * 2 * locMoon.Radius * 0.97

            'Get angle between the sky point and the Sun.
            Main.udtBSky.dblRhoS = sinD(locSun.AltRefr) * sinD(dblAlt) + cosD(locSun.AltRefr) * cosD(dblAlt) * cosD(locSun.AzTopo - dblAz)
            If Main.udtBSky.dblRhoS > 0.999995 Then
                Main.udtBSky.dblRhoS = Math.Sqrt(Square(dblAz - locSun.AzTopo) * cosD((locSun.AltRefr + dblAlt) / 2) + Square(locSun.AltRefr - dblAlt))
            Else
                If Main.udtBSky.dblRhoS <= -1 Then
                    Main.udtBSky.dblRhoS = 180
                Else
                    Main.udtBSky.dblRhoS = acosD(Main.udtBSky.dblRhoS)
                End If
            End If
            ' Same floor for the Sun, at 0.97 of its diameter.
            If Main.udtBSky.dblRhoS < 2 * locSun.Radius * 0.97 Then Main.udtBSky.dblRhoS = 2 * locSun.Radius * 0.97
            '--------------------------------------

        End If
        '--------------------------------------
        'Do the modes.
        '--------------------------------------
        Select Case intMode
            '--------------------------------------
            'Patat and Shao mode.
            '--------------------------------------
            Case 0
                ' Air mass 1/(cos z + 0.025*exp(-11 cos z)) is about 1.0 at the zenith and 1/0.025
                ' = 40 at the horizon, so 40 is the value used for bodies below the horizon.
                If Not blnNewCalculation Then
                    'Get air mass.
                    Main.udtBSky.dblX = 1 / (cosD(Main.udtBSky.dblZ) + 0.025 * Math.Exp(-11 * cosD(Main.udtBSky.dblZ)))
                    'Get air mass for Moon.
                    If locMoon.RefrValid And locMoon.AltRefr > 0 Then
                        Main.udtBSky.dblXM = 1 / (cosD(90 - locMoon.AltRefr) + 0.025 * Math.Exp(-11 * cosD(90 - locMoon.AltRefr)))
                    Else
                        ' 40 matches the formula's value at zero altitude.
                        Main.udtBSky.dblXM = 40
                    End If
                    'Get air mass for Sun.
                    If locSun.RefrValid And locSun.AltRefr > 0 Then
                        Main.udtBSky.dblXS = 1 / (cosD(90 - locSun.AltRefr) + 0.025 * Math.Exp(-11 * cosD(90 - locSun.AltRefr)))
                    Else
                        Main.udtBSky.dblXS = 40
                    End If
                End If
                '--------------------------------------
                'Observable dark-sky component.
                dblBSkyHBody = 90.09 * (1 + 0.3 * Math.Cos(6.283 * (dblFix / 365.242 - 1991) / 11.2)) * (0.4 + 0.6 / Math.Sqrt(1 - 0.96 * Square(sinD(Main.udtBSky.dblZ)))) * 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX)

                'Moonlight scattering function.
                If Not blnNewCalculation Then
                    ' From here dblRhoM holds the scattering function, not the angle, so the angle
                    ' step above and this line must run in the same pass; a reused call already
                    ' finds the function value in the cache. At 90 degrees it gives about 242832 +
                    ' 7943 + 7654 = 258430.
                    Main.udtBSky.dblRhoM = 229086.76527677747 * (1.06 + Square(cosD(Main.udtBSky.dblRhoM))) + 10 ^ (6.15 - Main.udtBSky.dblRhoM / 40) + 6.2E+07 / Square(Main.udtBSky.dblRhoM)

                    'Twilight background.
                    Main.udtBSky.dblRhoS2 = Main.udtBSky.dblRhoS
                    Main.udtBSky.dblRhoS = 229086.76527677747 * (1.06 + Square(cosD(Main.udtBSky.dblRhoS))) + 10 ^ (6.15 - Main.udtBSky.dblRhoS / 40) + 6.2E+07 / Square(Main.udtBSky.dblRhoS)

                End If

                'Moonlight component.
                dblBMoonSky = Main.udtBSky.dblRhoM * 10 ^ (-0.4 * (Main.udtBSky.dblMoonMag + 16.57 + dblBSkyDiff * Main.udtBSky.dblXM)) * (1 - 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX))

                'Get twilight sky component.
                dblBSun = 10 ^ (Main.udtBSky.dblRhoS2 / 90 - 1.1)
                ' The twilight angle factor is never below 1.
                If dblBSun < 1 Then dblBSun = 1
                dblBSun = dblBSun * 10 ^ (8.45 + 0.4 * Main.udtBSky.dblSunAlt) * (1 - 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX))

                'Get day sky component.
                dblBSkySZ = 11700 * Main.udtBSky.dblRhoS * 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblXS) * (1 - 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX))

                '-----------------------------------
                If dblBSun < dblBSkySZ Then
                    BSky = dblBSun
                Else
                    BSky = dblBSkySZ
                End If

                'Convert into nanoLamberts (nL).
                BSky = (BSky + dblBSkyHBody + dblBMoonSky) * 3.18E-06
                '--------------------------------------
                'Rozenberg (eq. 11.3 and 11.6).
                '--------------------------------------
            Case 1
                If Not blnNewCalculation Then
                    'Get air mass.
                    Main.udtBSky.dblX = 1 / (cosD(Main.udtBSky.dblZ) + 0.025 * Math.Exp(-11 * cosD(Main.udtBSky.dblZ)))
                    'Get air mass for Moon.
                    If Not locMoon.RefrValid Or locMoon.AltRefr < 0 Then
                        ' Unlike modes 0 and 2, an altitude of exactly zero takes the formula
                        ' here, which gives the same 40.
                        Main.udtBSky.dblXM = 40
                    Else : Main.udtBSky.dblXM = 1 / (cosD(90 - locMoon.AltRefr) + 0.025 * Math.Exp(-11 * cosD(90 - locMoon.AltRefr)))
                    End If
                    'Get air mass for Sun.
                    If Not locSun.RefrValid Or locSun.AltRefr < 0 Then
                        Main.udtBSky.dblXS = 40
                    Else : Main.udtBSky.dblXS = 1 / (cosD(90 - locSun.AltRefr) + 0.025 * Math.Exp(-11 * cosD(90 - locSun.AltRefr)))
                    End If
                End If
                '--------------------------------------
                'Dark-sky component.
                dblBSkyHBody = 1.0E-13 * (1 + 0.3 * Math.Cos(6.283 * (dblFix / 365.242 - 1991) / 11.2)) * (0.4 + 0.6 / Math.Sqrt(1 - 0.96 * Square(sinD(Main.udtBSky.dblZ)))) * 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX)

                'Moonlight and twilight scattering functions.
                If Not blnNewCalculation Then
                    Main.udtBSky.dblRhoM = 229086.76527677747 * (1.06 + Square(cosD(Main.udtBSky.dblRhoM))) + 10 ^ (6.15 - Main.udtBSky.dblRhoM / 40) + 6.2E+07 / Square(Main.udtBSky.dblRhoM)

                    Main.udtBSky.dblRhoS2 = Main.udtBSky.dblRhoS
                    Main.udtBSky.dblRhoS = 229086.76527677747 * (1.06 + Square(cosD(Main.udtBSky.dblRhoS))) + 10 ^ (6.15 - Main.udtBSky.dblRhoS / 40) + 6.2E+07 / Square(Main.udtBSky.dblRhoS)

                End If

                'Moonlight component, with a scattered part.
                dblXMoonBase = 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblXM)
                dblBMoonSky = 10 ^ (-0.4 * (Main.udtBSky.dblMoonMag + 11.05 + 43.27)) * (1 - 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX)) * (Main.udtBSky.dblRhoM * dblXMoonBase + 440000 * (1 - dblXMoonBase))

                'Get twilight sky component.
                dblBSun = 10 ^ (-0.4 * (16.810000000000002 - Main.udtBSky.dblSunAlt - Main.udtBSky.dblZ / 360 / dblBSkyDiff)) * 100 / Main.udtBSky.dblRhoS2 * (1 - 10 ^ (-0.4 * dblBSkyDiff))

                'Get day sky component.
                dblXSunBase = 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblXS)
                dblBSkySZ = 9.289663867799286E-12 * (1 - 10 ^ (-0.4 * dblBSkyDiff * Main.udtBSky.dblX)) * (Main.udtBSky.dblRhoS * dblXSunBase + 440000 * (1 - dblXSunBase))

                'Smooth Twilight.
                If dblBSun > dblBSkySZ Then
                    BSky = dblBSkySZ + dblBSkyHBody
                Else
                    BSky = dblBSun + dblBSkyHBody
                End If

                'Include component for the Moon above the horizon.
                If locMoon.RefrValid And locMoon.AltRefr >= 0 Then BSky = BSky + dblBMoonSky

                'Convert into nanoLamberts.
                '--------------------------------------
                BSky = BSky / 1.11E-15 * 3.18E-06
                '--------------------------------------
                'Unified model.
                '--------------------------------------
            Case 2
                ' In this mode the night, Moon, twilight and day bases are cached too, so a reused
                ' call only recomputes what depends on KA.
                If Not blnNewCalculation Then
                    ' Zenith distances past 90 would make the cosine negative; they take the
                    ' horizon value 40, and Abs and the cap keep X between 0 and 40.
                    If Main.udtBSky.dblZ > 90 Then
                        Main.udtBSky.dblX = 40
                    Else
                        Main.udtBSky.dblX = Math.Abs(1 / (cosD(Main.udtBSky.dblZ) + 0.025 * Math.Exp(-11 * cosD(Main.udtBSky.dblZ))))
                        If Main.udtBSky.dblX > 40 Then Main.udtBSky.dblX = 40 '''{9/2005}
                    End If

                    'Get air mass for Moon.  Set to 40 if the Moon is below the horizon.
                    If locMoon.RefrValid And locMoon.AltRefr > 0 Then
                        Main.udtBSky.dblXM = 1 / (cosD(90 - locMoon.AltRefr) + 0.025 * Math.Exp(-11 * cosD(90 - locMoon.AltRefr)))
                        If Main.udtBSky.dblXM > 40 Then Main.udtBSky.dblXM = 40 '''{9/2005}
                    Else
                        Main.udtBSky.dblXM = 40
                    End If

                    'Get air mass for Sun.  Set to 40 if the Sun is below the horizon.
                    If locSun.RefrValid And locSun.AltRefr > 0 Then
                        Main.udtBSky.dblXS = 1 / (cosD(90 - locSun.AltRefr) + 0.025 * Math.Exp(-11 * cosD(90 - locSun.AltRefr)))
                        If Main.udtBSky.dblXS > 40 Then Main.udtBSky.dblXS = 40 '''{9/2005}
                    Else
                        Main.udtBSky.dblXS = 40
                    End If

                End If
                '--------------------------------------
                If Not blnNewCalculation Then
                    'Get dark-sky component.
                    Main.udtBSky.dblBNightBase = 0.0002865 * (1 + 0.3 * Math.Cos(TwoPi * (dblFix / 365.242 - 2000.21) / 11.2)) * (0.4 + 0.6 / Math.Sqrt(1 - 0.96 * Square(sinD(Main.udtBSky.dblZ))))

                    'Moonlight component.
                    Main.udtBSky.dblRhoM = 229086.76527677747 * (1.06 + Square(cosD(Main.udtBSky.dblRhoM))) + 10 ^ (6.15 - Main.udtBSky.dblRhoM / 40) + 6.2E+07 / Square(Main.udtBSky.dblRhoM)

                    'Twilight background.
                    Main.udtBSky.dblRhoS2 = Main.udtBSky.dblRhoS
                    ' Uses the saved angle dblRhoS2, the same input modes 0 and 1 use before
                    ' overwriting dblRhoS.
                    Main.udtBSky.dblRhoS = 229086.76527677747 * (1.06 + Square(cosD(Main.udtBSky.dblRhoS2))) + 10 ^ (6.15 - Main.udtBSky.dblRhoS2 / 40) + 6.2E+07 / Square(Main.udtBSky.dblRhoS2)

                    'Moon.
                    Main.udtBSky.dblBMoonBase = 3.18E-06 * Main.udtBSky.dblRhoM

                    'Sun, twilight.
                    Main.udtBSky.dblBTwiBase = 54140 / Main.udtBSky.dblRhoS2 * 10 ^ (0.4 * locSun.AltTopo)

                    'Sun, day.
                    Main.udtBSky.dblBDayBase = 0.050616

                End If
                '---------------------------------------------
                'Dark-sky component.
                dblK = -0.4 * dblBSkyDiff
                dblExtinct = 10 ^ (dblK * Main.udtBSky.dblX)
                dblBSkyHBody = Main.udtBSky.dblBNightBase * dblExtinct

                'Moonlight component.
                dblBMoonSky = Main.udtBSky.dblBMoonBase * 10 ^ (-0.4 * (Main.udtBSky.dblMoonMag + 16.57 + dblBSkyDiff * Main.udtBSky.dblXM)) * (1 - dblExtinct)

                'Twilight sky component.
                dblBSun = Main.udtBSky.dblBTwiBase * (1 - 10 ^ (-0.4 * dblBSkyDiff)) * 10 ^ (0.4 * Main.udtBSky.dblZ / 360 / dblBSkyDiff)

                'Get day sky component.
                dblExtinctSun = 10 ^ (dblK * Main.udtBSky.dblXS)
                ' As dblXS grows, dblExtinctSun falls toward zero and the day term moves from the
                ' direct scattering value toward the fixed 440000.
                dblBSkySZ = Main.udtBSky.dblBDayBase * (Main.udtBSky.dblRhoS * dblExtinctSun + 440000 * (1 - dblExtinctSun)) * (1 - 10 ^ (dblK * Main.udtBSky.dblX))

                ' The smaller of the twilight and day components is kept.
                If dblBSun < dblBSkySZ Then
                    BSky = dblBSun
                Else
                    BSky = dblBSkySZ
                End If

                ' No final unit factor here; 3.18E-06 is folded into the moonlight base only.
                BSky = BSky + dblBSkyHBody + dblBMoonSky
                '--------------------------------------
            Case Else
        End Select
        '--------------------------------------
        Exit Function

ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            'Pass zero for invalid result.
            blnValid = False
        Else
            'Unexpected error, so pass back actual values.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function

    '+
    ' ROUTINE: spline.
    '
    ' PURPOSE: To calculate the second derivatives of the interpolating
    '   function at the tabulated points.
    '
    ' CATEGORY: Math/interpolation.
    '
    ' CALLING SEQUENCE:  Call spline(X as double,Y as double,Y2 as double,N as
    '   integer)
    '
    ' INPUTS:
    '   X:  Array of dependent variables.
    '   Y:  Array of independent variables.
    '   N:  Number of elements.
    '
    ' OUTPUTS:
    '   Y2:  Output array of second derivatives.
    '+
    Friend Sub spline(ByRef dblX() As Double, ByRef dblY() As Double, ByRef dblY2() As Double, ByRef intN As Short)

        ' Natural cubic spline (zero second derivative at both ends) over intN points; X values
        ' must be distinct, or a division by zero follows. dblY2 needs at least intN elements.
        ' With two points every second derivative is zero and splint becomes linear.
        Dim dblP, dblU(), dblSig As Double
        Dim pointI As Short

        ReDim dblU(intN)

        dblY2(0) = 0
        dblU(0) = 0
        For pointI = 1 To intN - 2
            dblSig = (dblX(pointI) - dblX(pointI - 1)) / (dblX(pointI + 1) - dblX(pointI - 1))
            dblP = dblSig * dblY2(pointI - 1) + 2
            dblY2(pointI) = (dblSig - 1) / dblP
            dblU(pointI) = (dblY(pointI + 1) - dblY(pointI)) / (dblX(pointI + 1) - dblX(pointI)) - (dblY(pointI) - dblY(pointI - 1)) / (dblX(pointI) - dblX(pointI - 1))
            dblU(pointI) = (6 * dblU(pointI) / (dblX(pointI + 1) - dblX(pointI - 1)) - dblSig * dblU(pointI - 1)) / dblP
        Next pointI
        'Natural boundary condition: see N.R.
        If intN > 0 Then dblY2(intN - 1) = 0
        'Backsub.
        For pointI = intN - 2 To 0 Step -1
            ' On the way up dblY2 held the elimination factors; here they become the second
            ' derivatives from the top down.
            dblY2(pointI) = dblY2(pointI) * dblY2(pointI + 1) + dblU(pointI)
        Next pointI

    End Sub

    '+
    ' ROUTINE: splint.
    '
    ' PURPOSE: To calculate the interpolated point after spline() has
    '   been called, using cubic-spline interpolation to get intermediate
    '   functional values.
    '
    ' CATEGORY: Math/interpolation.
    '
    ' INPUTS:
    '   X:  Input array (X) of dependent variables.
    '   Y:  Input array (Y) of independent variables.
    '   Y2:  Input array of second derivatives calculated by spline().
    '   N:  Number of elements.
    '   X:  Intermediate X value.
    '
    ' OUTPUTS:
    '   Y:  Interpolated Y value.
    '+
    Friend Function splint(ByRef dblX() As Double, ByRef dblY() As Double, ByRef dblY2() As Double, ByRef intN As Short, ByRef dblXGiven As Double) As Double

        ' The bisection needs X in ascending order; an XGiven outside the table extrapolates from
        ' the end interval.
        Dim dblA, dblH, dblB As Double
        Dim intK, intKhi, intKLo As Short

        'Do bisection search to find interval containing X.
        intKLo = 0
        intKhi = intN - 1
        Do While intKhi - intKLo > 1
            intK = Int((intKhi + intKLo) / 2)
            If dblX(intK) > dblXGiven Then
                intKhi = intK
            Else
                intKLo = intK
            End If
        Loop
        'Now have interval.
        If intKhi < 0 Or intKLo < 0 Then
            ' Reached only when intN is 0; the value returned is an X entry, not a Y value.
            MsgBox("Bad intKHi and intKLo array in SPLINT.")
            'Return garbage
            splint = dblX(0)
            Exit Function
        End If
        '-----------------------------------------------------------------------

        dblH = dblX(intKhi) - dblX(intKLo)
        ' Equal neighboring X values, or intN = 1, end here.
        If dblH = 0 Then
            MsgBox("Bad dblX array in SPLINT.")
            'Return garbage.
            splint = dblX(intKhi)
            Exit Function
        End If
        '-----------------------------------------------------------------------

        dblA = (dblX(intKhi) - dblXGiven) / dblH
        dblB = (dblXGiven - dblX(intKLo)) / dblH
        ' Example: XGiven midway gives A = B = 0.5, so the result is the mean of the two Y values
        ' minus (Y2lo + Y2hi)*h^2/16.
        splint = dblA * dblY(intKLo) + dblB * dblY(intKhi) + ((dblA * dblA * dblA - dblA) * dblY2(intKLo) + (dblB * dblB * dblB - dblB) * dblY2(intKhi)) * dblH * dblH / 6

    End Function

    '+
    ' ROUTINE: splie2
    '
    ' PURPOSE: To use spline() to calculate second derivatives of a tabulated
    '   function in two dimensions.
    '
    ' CATEGORY: Math/interpolation.
    '
    ' CALLING SEQUENCE:
    '   Call splie2(X(),Y(),Y2(),intNPoints,intNVecs)
    '
    ' INPUTS:
    '   X():
    '   Y():
    '   intNPoints: Number of column elements.
    '   intNVecs: Number of row elements.
    '
    ' OUTPUTS:
    '   Y2():
    '+
    Private Sub splie2(ByRef dblX() As Double, ByRef dblY() As Double, ByRef dblY2() As Double, ByRef intNPoints As Short, ByRef intNVecs As Short)

        ' Y is flat, one row of intNPoints after another, and every row shares the same X. The row
        ' offset is Short, so the table must stay under 32768 entries.
        Dim pointI, pointJ As Short
        Dim lngK As Short
        Dim dblY2Tmp(), dblYTmp() As Double

        'Create temporary storage and interpolate along each row of the table.
        ReDim dblYTmp(intNPoints), dblY2Tmp(intNPoints)

        lngK = 0
        For pointI = 0 To intNVecs - 1
            For pointJ = 0 To intNPoints - 1
                dblYTmp(pointJ) = dblY(lngK + pointJ)
            Next pointJ
            Call spline(dblX, dblYTmp, dblY2Tmp, intNPoints)
            For pointJ = 0 To intNPoints - 1
                dblY2(lngK + pointJ) = dblY2Tmp(pointJ)
            Next pointJ
            lngK = lngK + intNPoints
        Next pointI

    End Sub

    '+
    ' ROUTINE:  splin2
    '
    ' PURPOSE: To use spline() and splint() to calculate a tabulated function in two
    '   dimensions, using cubic-splines interpolation.
    '
    ' CATEGORY: Math/interpolation.
    '
    ' CALLING SEQUENCE:
    '   dSplin2 = splin2(X1(),X2(),Y(),Y2(),intN1,intN2,XGiven1,XGiven2)
    '
    ' INPUTS:
    '   X1():
    '   X2():
    '   Y():
    '   Y2():
    '   intN1:
    '   intN2:
    '   XGiven1:
    '   XGiven2:
    '
    ' OUTPUTS:
    '   dSplin2:
    '+
    Private Function splin2(ByRef dblX1() As Double, ByRef dblX2() As Double, ByRef dblY() As Double, ByRef dblY2() As Double, ByRef intN1 As Short, ByRef intN2 As Short, ByRef dblXGiven1 As Double, ByRef dblXGiven2 As Double) As Double

        ' Each row and X2 are read back to front together, so pairs stay matched; splint needs the
        ' reversed X2 ascending, so X2 is stored in descending order. Y2 is read the same way.
        Dim pointI, pointJ As Short
        Dim intK As Short
        Dim dblYTmp(), dblYTmp2(), dblY2Tmp2() As Double
        Dim dblX2Tmp(), dblX1Tmp() As Double

        ReDim dblX2Tmp(intN2 - 1), dblYTmp2(intN2 - 1)
        ReDim dblYTmp(intN1 - 1), dblY2Tmp2(intN2 - 1)
        ReDim dblX1Tmp(intN1 - 1)

        intK = intN2 - 1
        For pointI = 0 To intN2 - 1
            dblX2Tmp(pointI) = dblX2(intK - pointI)
        Next pointI
        'Interpolate along each row.
        For pointJ = 0 To intN1 - 1
            For pointI = 0 To intN2 - 1
                dblYTmp2(pointI) = dblY(intK - pointI)
                dblY2Tmp2(pointI) = dblY2(intK - pointI)
            Next pointI
            ' Moves to the last element of the next row, since rows are read backwards.
            intK = intK + intN2
            dblYTmp(pointJ) = splint(dblX2Tmp, dblYTmp2, dblY2Tmp2, intN2, dblXGiven2)
        Next pointJ
        'Perform the spline interpolation on the intermediate value.
        spline(dblX1, dblYTmp, dblX1Tmp, intN1)
        'and then return with a cubic-spline interpolated value.
        splin2 = splint(dblX1, dblYTmp, dblX1Tmp, intN1, dblXGiven1)

    End Function

    '+
    ' ROUTINE:  splin3
    '
    ' PURPOSE: Use spline() and splint() to calculate an interpolated 3-D function.
    '
    ' CATEGORY: Math/interpolation.
    '
    ' CALLING SEQUENCE:
    '   DSplin3 = Splin3(X1(),X2(),X3(),Y(),Y2(),intN1,intN2,intN3,XGiven1,XGiven2,XGiven3)
    '
    ' INPUTS:
    '   X1():
    '   X2():
    '   X3():
    '   Y():
    '   Y2():
    '   intN1:
    '   intN2:
    '   intN3:
    '   XGiven1:
    '   XGiven2:
    '   XGiven3:
    '
    '+
    Private Function splin3(ByRef dblX1() As Double, ByRef dblX2() As Double, ByRef dblX3() As Double, ByRef dblY() As Double, ByRef dblY2() As Double, ByRef intN1 As Short, ByRef intN2 As Short, ByRef intN3 As Short, ByRef dblXGiven1 As Double, ByRef dblXGiven2 As Double, ByRef dblXGiven3 As Double) As Double

        ' Y holds one intN2*intN3 block per X1 value, each a splin2 table. Offsets and the block
        ' size are Short, so the whole table must stay under 32768 entries.
        Dim pointI, pointJ As Short
        Dim lngK As Short
        Dim dblY2Tmp(), dblYTmp(), dblY2Tmp2(), dblYTmp2() As Double

        ReDim dblYTmp2(intN2 * intN3 - 1), dblY2Tmp2(intN2 * intN3 - 1)
        ReDim dblYTmp(intN1 - 1), dblY2Tmp(intN1 - 1)

        lngK = 0
        For pointI = 0 To intN1 - 1
            For pointJ = 0 To intN2 * intN3 - 1
                dblYTmp2(pointJ) = dblY(lngK + pointJ)
                dblY2Tmp2(pointJ) = dblY2(lngK + pointJ)
            Next pointJ
            lngK = lngK + intN2 * intN3
            dblYTmp(pointI) = splin2(dblX2, dblX3, dblYTmp2, dblY2Tmp2, intN2, intN3, dblXGiven2, dblXGiven3)
        Next pointI

        Call spline(dblX1, dblYTmp, dblY2Tmp, intN1)
        splin3 = splint(dblX1, dblYTmp, dblY2Tmp, intN1, dblXGiven1)

    End Function

    '+
    ' ROUTINE: ProbVis.
    '
    ' PURPOSE: To calculate probability of detection.
    '
    ' CATEGORY: Astronomy.
    '
    ' CALLING SEQUENCE: dblProb = ProbVis(dblFix,dblAlt,dblAz,dblFovealMag,dblPeriphMag,dblKA,dblXA,blnValid)
    '
    ' INPUTS:
    '   dblAlt: Altitude in degrees
    '   dblAz: Azimuth in degrees
    '   dblFovealMag: Foveal magnitude
    '   dblPeriphMag: Peripheral magnitude
    '   dblKA: Optical depth
    '   dblXA: Number of air masses
    '
    ' OUTPUTS:
    '   dblProb: Probability.
    '+
    Function ProbVis(ByRef dblFix As Double, ByRef dblAlt As Double, ByRef dblAz As Double, ByRef dblFovealMag As Double, ByRef dblPeriphMag As Double, ByRef dblKA As Double, ByRef dblXA As Double, ByRef blnValid As Boolean) As Double

        Dim dblBgn As Double
        Dim dblSumA, dblSumB As Double
        Dim dblLogBgn, dblKi, dblMagI, dblNelkinMag As Double
        Dim intI As Short
        Dim dblAkMode As Double
        Dim dblSlope As Double
        Dim dblPVC, dblArg, dblSigma, dblArg3, dblPphot, dblPeripheralThreshold As Double

        On Error GoTo ErrorHandler

        blnValid = True

        dblSumA = 0.0
        dblSumB = 0.0

        ' Only 16, 32, 64 or 128 steps are accepted; each sets how far past KA the integral
        ' reaches.
        Select Case intNIntegrals
            Case 16
                dblAkMode = 5.0
            Case 32
                dblAkMode = 6.4
            Case 64
                dblAkMode = 8.0
            Case 128
                dblAkMode = 9.9
            Case Else
                Err.Raise(vbObjectError + 1, "cSky.ProbVis", "Invalid intNIntegrals in ProbVis :" & intNIntegrals)
        End Select

        dblSlope = 1.267
        For intI = 1 To intNIntegrals
            ' Ki runs in equal steps from KA*dblAkMode/N up to KA*dblAkMode; with 16 steps that is
            ' 0.3125*KA up to 5*KA. Ki never reaches zero, so the logs below stay finite for KA >
            ' 0.
            dblKi = intI * dblKA * dblAkMode / intNIntegrals
            ' Fix, altitude and azimuth are the same on every pass and blnFixK is True, so after
            ' the first call BSky reuses its cached geometry and only the aerosol depth changes.
            dblBgn = Me.BSky(dblFix, dblAlt, dblAz, 2, blnValid, True, dblKi)
            If Not blnValid Then Exit Function
            dblLogBgn = Log10(dblBgn)
            dblMagI = (dblKA - dblKi) * dblXA - 16.57

            dblNelkinMag = (-dblFovealMag + dblMagI) / 2.5
            ' 80 caps the exponent so 10^x cannot overflow; above it the value is held at 1E+80.
            If dblNelkinMag > 80 Then
                dblNelkinMag = 1.0E+80
            Else
                dblNelkinMag = 10 ^ dblNelkinMag
            End If
            dblArg3 = (-dblPeriphMag + dblMagI) / 2.5
            If dblArg3 > 80 Then
                dblArg3 = 1.0E+80
            Else
                dblArg3 = 10 ^ dblArg3
            End If
            ' The two branches use 10^-9.8 and 10^-8.35 as scales, split at a log background of
            ' -2.3172.
            If dblLogBgn < -2.3172 Then
                dblSigma = 1.584893192461111E-10 * Square(1 + Math.Sqrt(10 ^ (-1.9 + dblLogBgn + 5.4972)))
            Else
                dblSigma = 4.466835921509635E-09 * Square(1 + Math.Sqrt(10 ^ (-5.9 + dblLogBgn + 5.4972)))
            End If
            '''This term for the periphery (dblArg3) is new.
            dblPeripheralThreshold = dblNelkinMag + dblArg3 * (0.1278 + dblLogBgn * (-0.0533 + dblLogBgn * 0.0049))
            ' The peripheral threshold is never allowed below the foveal one.
            If dblPeripheralThreshold < dblNelkinMag Then dblPeripheralThreshold = dblNelkinMag
            ' Log-normal weight in Ki/KA: mean of ln(Ki/KA) is 0.3698, variance 0.7396 (sigma
            ' 0.86), and 0.4639 is 1/(0.86*sqrt(2*pi)).
            dblArg = Square(Math.Log(dblKi) - Math.Log(dblKA) - 0.3698) / 1.4792
            dblPVC = Math.Exp(-dblArg) / dblKi * 0.4639
            ' Each step adds the chance of detection, (1 - exp(-1.267*(T/sigma)^2))^2, weighted by
            ' the log-normal density.
            dblSumA = dblSumA + dblPVC * Square(1 - Math.Exp(-dblSlope * Square(dblPeripheralThreshold / dblSigma)))
            dblSumB = dblSumB + dblPVC
        Next intI
        ' Both sums get the same step factor, so the ratio below does not depend on it.
        dblSumA = dblSumA * dblKA * dblAkMode / intNIntegrals
        dblSumB = dblSumB * dblKA * dblAkMode / intNIntegrals

        'This is "weighted" probability of seeing.
        dblPphot = dblSumA / dblSumB

        ' Calibration is done on the probit scale: convert to a normal deviate, shift and scale,
        ' convert back. The constants differ for peripheral magnitudes of 10 and above.
        If dblPeriphMag >= 10.0 Then
            dblPphot = 1.09 * (NormInv(dblPphot, blnValid) + 0.06)
            dblPphot = Norm(dblPphot, blnValid)
            If Not blnValid Then Exit Function
        Else
            dblPphot = 1.339239 * (NormInv(dblPphot, blnValid) - 0.32848)
            dblPphot = Norm(dblPphot, blnValid)
            If Not blnValid Then Exit Function
        End If

        'Add in the observer's level.
        If Not udtObserver.blnOverall Then
            ' The observer's level is added as a shift in normal deviates, then rescaled by 0.86;
            ' skipped when blnOverall is set.
            dblPphot = (NormInv(dblPphot, blnValid) + udtObserver.dblLevel) / 0.86
            dblPphot = Norm(dblPphot, blnValid)
            If Not blnValid Then Exit Function
        End If

        ProbVis = dblPphot

        Exit Function

ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            'Pass zero for invalid result.
            blnValid = False
        Else
            'Unexpected error, so pass back actual values.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function

    '+
    ' ROUTINE: UsefulWidth
    '
    ' PURPOSE: To get the useful width for a given sky luminance.
    '
    ' CATEGORY: Astronomy.
    '
    ' CALLING SEQUENCE: UsefulWidth = UsefulWidth(dblBSky)
    '
    ' INPUTS:
    '   dblBSky: Luminance of background sky, in nL.
    '
    ' OUTPUTS:
    '   UsefulWidth: In degrees.
    '+
    Function UsefulWidth(ByRef dblBSky As Double) As Double

        ' Between 0.1485 and 1.485 nL the two outer formulas are blended in log10(B): the weights
        ' log10(B) + 0.8283 and 0.1717 - log10(B) run between 0 and 1 across that decade and
        ' always sum to 1.
        If dblBSky > 1.4849095487502375 Then
            UsefulWidth = 0.01111111 * 10 ^ (8.28 * (dblBSky * 3145.6) ^ -0.29)
        ElseIf dblBSky > 0.14849095487502373 Then
            UsefulWidth = 0.01111111 * 10 ^ (8.28 * (dblBSky * 3145.6) ^ -0.29) * (Log10(dblBSky) + 1.3283 - 0.5) + 0.105 * 10 ^ (0.3 * (dblBSky * 3145.6) ^ -0.29) / 2.5 * (-0.3283 - Log10(dblBSky) + 0.5)
        Else
            UsefulWidth = 0.105 * 10 ^ (0.3 * (dblBSky * 3145.6) ^ -0.29) / 2.5
            ' The dark-sky width is capped at 0.25 degrees.
            If UsefulWidth > 0.25 Then UsefulWidth = 0.25
        End If
        '---------------------------------------

    End Function

    'Altitude of sea level horizon, in deg.  Not refracted.
    Friend Function SeaLevelHorizon(ByRef udtWeatherNow As Main.WeatherNow, ByRef blnValid As Boolean) As Double

        ' The result is at most 0; a zero or negative height gives 0. The dip term acos(1/(1 +
        ' h/6378000)) uses the Earth's radius in meters: at 100 m it is about 0.32 degrees. With
        ' 15 C and a station pressure of 1013.25 hPa times exp(-100/7143), the total is about
        ' -0.574 - 0.321 = -0.895 degrees.
        Dim dblBath, dblTath As Double

        On Error GoTo ErrorHandler

        blnValid = True

        If udtWeatherNow.dblPressure / Math.Exp(udtLocation.dblHeight / 7143) > 1550 Then
            SeaLevelHorizon = 0
        Else
            If udtLocation.dblHeight > 0 Then
                dblBath = udtWeatherNow.dblPressure * Math.Exp(udtLocation.dblHeight / 7143) / 1013.25
                dblTath = (udtWeatherNow.dblTemperature - 0.005688 * udtLocation.dblHeight + 273.15) / 273.15
                SeaLevelHorizon = -0.604 * dblBath / dblTath - acosD(1 / (1 + udtLocation.dblHeight / 6378000))
            Else
                SeaLevelHorizon = 0
            End If
        End If

        ' Values above 0 or below -45 are replaced by 0.
        If SeaLevelHorizon > 0 Then
            SeaLevelHorizon = 0
        ElseIf SeaLevelHorizon < -45 Then
            SeaLevelHorizon = 0
        End If

        If SeaLevelHorizon < -90 Or SeaLevelHorizon > 0 Then Err.Raise(vbObjectError + 1, _
                "cSky.SeaLevelHorizon", "Invalid SeaLevelHorizon: " & SeaLevelHorizon)

        Exit Function

ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            'Pass zero for invalid result.
            blnValid = False
        Else
            'Unexpected error, so pass back actual values.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function

End Class
