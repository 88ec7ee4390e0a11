' Lets the user choose how weather is worked out and edit its climate values, and computes
' temperature in °C, pressure in mbar and humidity in percent for the shared position udtPosition.
' GetWeatherNow and GetMeanWeather read the basis from the shared udtWeather and, for the local
' basis, pick the nearest neighborhood in udtLocationData. GetWeatherNow also adds annual and
' daily swings and caches the chosen neighborhood in shared state. WriteWeather turns a result
' into one text line. The form events fill, check and save the nine climate boxes, and MyRedraw
' scales every control from a 267 by 187 design size.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmWeather
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True by Cancel and by a finished OK so that FormClosed does not run cmdOK_Click a second
    ''' time; Load sets it back to False each time the form is shown.
    ''' </summary>
    Dim blnCancelled As Boolean

    ''' <summary>
    ''' Works like GetWeatherNow without the annual and daily terms, the input checks, the result
    ''' checks or the position cache. Fields of udtWeatherNow that no branch writes keep the values
    ''' the caller passed in.
    ''' </summary>
    Friend Sub GetMeanWeather(ByRef udtWeatherNow As WeatherNow)
        ' gets current mean weather for local climate, without daily and annual adjustment

        Dim intStateIndex As Short, intCityIndex As Short, intNeighborhoodIndex As Short
        Dim intStateFound As Short, intCityFound As Short, intNeighborhoodFound As Short
        Dim dblDistanceXY As Double ' approximate distance in x-y plane in km
        Dim dblDistanceZ As Double ' height difference in m
        Dim dblMinDistance As Double ' min dblDistanceXY
        Dim udtBasis As WeatherBasis

        ' The shared basis picks the formula, and the form's combo box sets it. No time is passed
        ' in, so the fixed and manual bases both copy the three stored means.
        Select Case udtWeather.udtBasis

            Case WeatherBasis.fixedw
                udtWeatherNow.dblHumidity = udtWeather.udtClimate.udtHumidity.dblMean
                udtWeatherNow.dblPressure = udtWeather.udtClimate.udtPressure.dblMean
                udtWeatherNow.dblTemperature = udtWeather.udtClimate.udtTemperature.dblMean

            Case WeatherBasis.manual
                udtWeatherNow.dblHumidity = udtWeather.udtClimate.udtHumidity.dblMean
                udtWeatherNow.dblPressure = udtWeather.udtClimate.udtPressure.dblMean
                udtWeatherNow.dblTemperature = udtWeather.udtClimate.udtTemperature.dblMean

            ' Latitude-only model: pressure is 1010 + 10·sin(2·latitude), so 45°N gives 1020 and
            ' the equator 1010, with humidity fixed at 50.
            Case WeatherBasis.GlobalW
                udtWeatherNow.dblHumidity = 50
                udtWeatherNow.dblPressure = 1010 + 10 * sinD(2 * udtPosition.dblLatitude)
                ' South of 45°S a further drop of one third per degree is added: at -60°, 1010 -
                ' 8.66 = 1001.34 becomes 1001.34 - 5 = 996.34.
                If udtPosition.dblLatitude < -45 Then udtWeatherNow.dblPressure = udtWeatherNow.dblPressure + (udtPosition.dblLatitude + 45) / 3
                ' Height correction divides by e^(height/7143): at 1000 m the factor is about
                ' 1.150, so 1010 becomes about 878; at 7143 m the pressure falls to about 37 %.
                udtWeatherNow.dblPressure = udtWeatherNow.dblPressure / Math.Exp(udtPosition.dblHeight / 7143)
                ' 27 °C at the equator falls by 0.467 per degree of latitude (45° gives 5.985 °C),
                ' and the lapse adjustment from sea level is then added.
                udtWeatherNow.dblTemperature = 27 - System.Math.Abs(udtPosition.dblLatitude) * 0.467 + dblHeightTempAdj(udtPosition.dblHeight, 0)

            Case WeatherBasis.LocalW
                ' search for closest location where climate data is given
                dblMinDistance = 1000000.0#

                ' Scans every state, city and neighborhood. With no entries at all, nothing is
                ' written and udtWeatherNow keeps the caller's values.
                For intStateIndex = 0 To udtLocationData.intNStatesCountries - 1
                    For intCityIndex = 0 To udtLocationData.udtCountryState(intStateIndex).intNCities - 1
                        For intNeighborhoodIndex = 0 To udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).intNNeighborhoods - 1
                            ' Spherical law of cosines: this gives the cosine of the central angle
                            ' between the stored neighborhood and udtPosition, from -1 (opposite
                            ' side) to 1 (same point).
                            dblDistanceXY = sinD(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude) * sinD(udtPosition.dblLatitude) + cosD(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude) * cosD(udtPosition.dblLatitude) * cosD(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLongitude - udtPosition.dblLongitude)
                            ' Above 0.999995, about 0.18° of arc, acos loses precision, so a
                            ' flat-plane estimate from the degree differences is used. Unlike
                            ' GetWeatherNow, there is no clamp before the square root here.
                            If dblDistanceXY > 0.999995 Then
                                dblDistanceXY = 117.48 * Math.Sqrt(Square(udtPosition.dblLongitude - udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLongitude) * cosD((udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude + udtPosition.dblLatitude) / 2) + Square(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude - udtPosition.dblLatitude))
                            ElseIf dblDistanceXY <= -1 Then
                                ' Cosine at or below -1 means the opposite side of the globe, so a
                                ' fixed largest distance of 20015.19 km is used.
                                dblDistanceXY = 20015.19
                            Else
                                ' 117.48 km per degree of arc: a cosine of 0.5 gives 60°, which is
                                ' 7048.8 km.
                                dblDistanceXY = 117.48 * acosD(dblDistanceXY)
                            End If

                            ' Positive when the position lies above the neighborhood. It scales
                            ' pressure in the nearest-point branch below.
                            dblDistanceZ = udtPosition.dblHeight - udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblHeight
                            ' Strict comparison, so of two equally near neighborhoods the first
                            ' scanned is kept. The weather is rewritten each time a nearer one
                            ' appears, so the values that remain come from the nearest.
                            If dblDistanceXY < dblMinDistance Then
                                ' closest point so far
                                dblMinDistance = dblDistanceXY
                                intStateFound = intStateIndex
                                intCityFound = intCityIndex
                                intNeighborhoodFound = intNeighborhoodIndex
                                udtWeatherNow.dblHumidity = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblMean
                                ' The neighborhood's mean pressure is scaled to the height
                                ' difference: 1000 mbar with the position 1000 m higher becomes
                                ' 1000 / 1.150 ≈ 869.4.
                                udtWeatherNow.dblPressure = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblMean / Math.Exp(dblDistanceZ / 7143)
                                ' The loop indices equal the found indices here, so the reference
                                ' height is the neighborhood's own: a station at 500 m seen from
                                ' 1500 m gives -6.5 °C.
                                udtWeatherNow.dblTemperature = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblMean + dblHeightTempAdj(udtPosition.dblHeight, udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblHeight)
                            End If
                            ' next loop
                        Next intNeighborhoodIndex
                    Next intCityIndex
                Next intStateIndex

            Case Else
                ' An unknown basis only shows a message; the result fields keep the values the
                ' caller passed in.
                MsgBox(strTexts(540 + intLanguage))
        End Select

    End Sub

    ''' <summary>
    ''' Fills udtWeatherNow for day number dblFix and returns blnValid. Position checks run first,
    ''' then the sun and time-of-day factors, then the basis formula, then range checks on the
    ''' result. Both the LocalW search and the cache read and write the shared
    ''' udtLastWeatherPosition and intLastWeather* fields.
    ''' </summary>
    Friend Sub GetWeatherNow(ByRef dblFix As Double, ByRef udtWeatherNow As WeatherNow, ByRef blnValid As Boolean)
        ' gets current weather for local climate, computes values Now with daily and annual adjustment

        Dim dblSun As Double ' half cosine of (mean sun longitude - 128)
        Dim dblDayFraction As Double ' half cosine of 360*day fraction
        Dim intStateIndex As Short, intCityIndex As Short, intNeighborhoodIndex As Short
        Dim intStateFound As Short, intCityFound As Short, intNeighborhoodFound As Short
        Dim dblDistanceXY As Double ' approximate distance in x-y plane in km
        Dim dblDistanceZ As Double ' height difference in m
        Dim dblMinDistance As Double ' min dblDistanceXY

        ' Only MeanSun is used; it turns dblFix into the mean sun longitude in degrees and may
        ' clear blnValid.
        Dim objsun As New clsSun

        ' Every check below raises vbObjectError + 1, which the handler at the end turns into a
        ' message and blnValid = False instead of passing the error on.
        On Error GoTo ErrorHandler

        ' Starts valid; the handler or MeanSun may clear it.
        blnValid = True

        ' Day numbers beyond ±1.0592252E+07 are rejected before any further work is done.
        If Math.Abs(dblFix) > 1.0592252E+07 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Magnitude of dblFix too large: " & dblFix)
        End If

        ' Accepted height is -1000 to 100000 m, which also covers all the bands in
        ' dblHeightTempAdj.
        If udtPosition.dblHeight < -1000 Or udtPosition.dblHeight > 100000 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid udtPosition.dblHeight: " & udtPosition.dblHeight)
        End If

        ' Latitude must be within -90 to 90 inclusive.
        If udtPosition.dblLatitude < -90 Or udtPosition.dblLatitude > 90 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid udtPosition.dblLatitude: " & udtPosition.dblLatitude)
        End If

        ' Longitude range is half-open, above -180 up to 180, so 180 passes and -180 fails.
        If udtPosition.dblLongitude <= -180 Or udtPosition.dblLongitude > 180 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid udtPosition.dblLongitude: " & udtPosition.dblLongitude)
        End If

        ' Half a cosine, so dblSun runs from -0.5 to 0.5 and an annual range R moves a value by at
        ' most R/2 each way. It peaks at +0.5 when the mean sun longitude is 128°.
        dblSun = cosD(objsun.MeanSun(dblFix, blnValid) - 128) / 2
        ' If MeanSun marks the day number invalid, return at once with udtWeatherNow untouched and
        ' no message shown.
        If Not blnValid Then Exit Sub

        ' calculate annual and daily variation
        dblDayFraction = cosD((dblFix - Int(dblFix)) * 360 + udtLocation.dblLongitude - 218) / 2 ' timezone correction should not be added

        ' dblDayFraction also runs from -0.5 to 0.5. It uses udtLocation's longitude, not
        ' udtPosition's. At day fraction 0.5 and longitude 38°, the angle is 180 + 38 - 218 = 0,
        ' which gives +0.5 and adds half the daily range.
        Select Case udtWeather.udtBasis

            ' The fixed basis ignores the time entirely and uses only the means, which is why only
            ' the mean boxes are enabled for it.
            Case WeatherBasis.fixedw
                udtWeatherNow.dblHumidity = udtWeather.udtClimate.udtHumidity.dblMean
                udtWeatherNow.dblPressure = udtWeather.udtClimate.udtPressure.dblMean
                udtWeatherNow.dblTemperature = udtWeather.udtClimate.udtTemperature.dblMean

            Case WeatherBasis.manual
                ' Mean plus half-range swings: mean 16, annual 8.6 and daily 8.9, with dblSun 0.5
                ' and dblDayFraction -0.5, gives 16 + 4.3 - 4.45 = 15.85.
                udtWeatherNow.dblHumidity = udtWeather.udtClimate.udtHumidity.dblMean + dblSun * udtWeather.udtClimate.udtHumidity.dblAnnualRange + dblDayFraction * udtWeather.udtClimate.udtHumidity.dblDailyRange
                udtWeatherNow.dblPressure = udtWeather.udtClimate.udtPressure.dblMean + dblSun * udtWeather.udtClimate.udtPressure.dblAnnualRange + dblDayFraction * udtWeather.udtClimate.udtPressure.dblDailyRange
                udtWeatherNow.dblTemperature = udtWeather.udtClimate.udtTemperature.dblMean + dblSun * udtWeather.udtClimate.udtTemperature.dblAnnualRange + dblDayFraction * udtWeather.udtClimate.udtTemperature.dblDailyRange

            Case WeatherBasis.GlobalW
                ' mean ground level pressure in standard agreement with geoid
                ' not for any weather
                ' not for deep troughs in atmospheric pressure
                ' taken from Meteorology, USN P. E, Version 1.1 (NavPers 10661-A p. 122)
                udtWeatherNow.dblHumidity = 50
                ' Same latitude and height model as in GetMeanWeather.
                udtWeatherNow.dblPressure = 1010 + 10 * sinD(2 * udtPosition.dblLatitude)
                If udtPosition.dblLatitude < -45 Then udtWeatherNow.dblPressure = udtWeatherNow.dblPressure + (udtPosition.dblLatitude + 45) / 3 ' from Bowditch
                ' The temperature that follows adds 50·sin(latitude of udtLocation)·dblSun for
                ' season, up to ±12.5 °C at 30°, and 2·dblDayFraction, at most ±1 °C, for time of
                ' day.
                udtWeatherNow.dblPressure = udtWeatherNow.dblPressure / Math.Exp(udtPosition.dblHeight / 7143)
                ' mean ground level temperature adjusted for height, with summer and winter and daily variation added
                udtWeatherNow.dblTemperature = 27 - Math.Abs(udtPosition.dblLatitude) * 0.467 + dblHeightTempAdj(udtPosition.dblHeight, 0) + 50 * sinD(udtLocation.dblLatitude) * dblSun + 2 * dblDayFraction

            ' Nearest-neighborhood climate with seasonal and daily terms, the pressure scaled to
            ' the height difference and the lapse adjustment added.
            Case WeatherBasis.LocalW
                ' search for closest weather data
                dblMinDistance = 1000000.0#

                ' first test for being in same position as last time, to speed up calculation
                If udtLastWeatherPosition.dblHeight = udtPosition.dblHeight And udtLastWeatherPosition.dblLatitude = udtPosition.dblLatitude And udtLastWeatherPosition.dblLongitude = udtPosition.dblLongitude Then
                    ' Exact match of all three coordinates with the last search: the stored
                    ' indices are reused without scanning. This assumes udtLocationData has not
                    ' changed since they were stored.
                    intStateFound = intLastWeatherCountry
                    intCityFound = intLastWeatherCity
                    intNeighborhoodFound = intLastWeatherNeighborhood
                    ' The height difference is recomputed from the cached neighborhood, so a
                    ' change of height always fails the match above and forces a new search.
                    dblDistanceZ = udtPosition.dblHeight - udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtPosition.dblHeight
                    udtWeatherNow.dblHumidity = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblMean + udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblAnnualRange * dblSun + _
                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblDailyRange * dblDayFraction

                    ' The whole mean-plus-swings sum is divided by the height factor, so the
                    ' swings shrink with height in the same proportion as the mean.
                    udtWeatherNow.dblPressure = (udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblMean + udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblAnnualRange * dblSun + _
                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblDailyRange * dblDayFraction) / Math.Exp(dblDistanceZ / 7143)

                    ' udtPosition.dblHeight - dblDistanceZ equals the neighborhood's height, so
                    ' the lapse adjustment is taken from the station up to the position.
                    udtWeatherNow.dblTemperature = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblMean + dblHeightTempAdj(udtPosition.dblHeight, udtPosition.dblHeight - dblDistanceZ) + _
                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblAnnualRange * dblSun + _
                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblDailyRange * dblDayFraction
                Else
                    ' search for closest location where climate data is given

                    For intStateIndex = 0 To udtLocationData.intNStatesCountries - 1
                        ' Same full scan as GetMeanWeather. With no locations, the result fields
                        ' keep the caller's values, and the range checks below then test those
                        ' values.
                        For intCityIndex = 0 To udtLocationData.udtCountryState(intStateIndex).intNCities - 1
                            For intNeighborhoodIndex = 0 To udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).intNNeighborhoods - 1

                                ' inlined for speed
                                ' values close to 1 are handled separately, as the argument of ArcCos() loses accuracy there
                                dblDistanceXY = sinD(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude) * sinD(udtPosition.dblLatitude) + cosD(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude) * cosD(udtPosition.dblLatitude) * cosD(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLongitude - udtPosition.dblLongitude)
                                ' Near-coincident points use the flat-plane estimate, because acos
                                ' of values this close to 1 is too coarse.
                                If dblDistanceXY > 0.999995 Then
                                    ' The sum is in squared degrees, not yet a distance: 0.1° of
                                    ' latitude apart with equal longitude gives 0.01.
                                    dblDistanceXY = Square(udtPosition.dblLongitude - udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLongitude) * cosD((udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude + udtPosition.dblLatitude) / 2) + Square(udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblLatitude - udtPosition.dblLatitude)
                                    ' A negative sum is clamped to 0 before the square root;
                                    ' otherwise 0.01 becomes 117.48 · 0.1 = 11.748 km.
                                    If dblDistanceXY < 0 Then
                                        dblDistanceXY = 0
                                    Else
                                        dblDistanceXY = 117.48 * Math.Sqrt(dblDistanceXY)
                                    End If
                                ElseIf dblDistanceXY <= -1 Then
                                    ' Opposite point: the fixed largest distance, as in
                                    ' GetMeanWeather.
                                    dblDistanceXY = 20015.19
                                Else
                                    ' Normal case: arc in degrees times 117.48 km.
                                    dblDistanceXY = 117.48 * acosD(dblDistanceXY)
                                End If
                                ' Computed for every neighborhood, but used only when the point is
                                ' the nearest so far.
                                dblDistanceZ = udtPosition.dblHeight - udtLocationData.udtCountryState(intStateIndex).udtCity(intCityIndex).udtNeighborhood(intNeighborhoodIndex).udtPosition.dblHeight
                                ' Strict less-than, so ties keep the earlier neighborhood. Each
                                ' improvement overwrites the result and the cache, so both end on
                                ' the nearest.
                                If dblDistanceXY < dblMinDistance Then

                                    ' closest point so far
                                    dblMinDistance = dblDistanceXY
                                    intStateFound = intStateIndex
                                    intCityFound = intCityIndex
                                    intNeighborhoodFound = intNeighborhoodIndex
                                    ' Humidity mean plus annual and daily half-range swings, with
                                    ' no height scaling.
                                    udtWeatherNow.dblHumidity = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblMean + udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblAnnualRange * dblSun + _
                                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtHumidity.dblDailyRange * dblDayFraction

                                    udtWeatherNow.dblPressure = (udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblMean + udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblAnnualRange * dblSun + _
                                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtPressure.dblDailyRange * dblDayFraction) / Math.Exp(dblDistanceZ / 7143)

                                    udtWeatherNow.dblTemperature = udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblMean + dblHeightTempAdj(udtPosition.dblHeight, udtPosition.dblHeight - dblDistanceZ) + _
                                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblAnnualRange * dblSun + _
                                    udtLocationData.udtCountryState(intStateFound).udtCity(intCityFound).udtNeighborhood(intNeighborhoodFound).udtLocalClimate.udtTemperature.dblDailyRange * dblDayFraction

                                    ' save current position
                                    udtLastWeatherPosition.dblHeight = udtPosition.dblHeight
                                    ' The cache is written only when a nearer point is found, so a
                                    ' search over an empty list leaves the old cache in place.
                                    udtLastWeatherPosition.dblLatitude = udtPosition.dblLatitude
                                    udtLastWeatherPosition.dblLongitude = udtPosition.dblLongitude
                                    ' save current location indices
                                    intLastWeatherCountry = intStateIndex
                                    ' Together with intLastWeatherCountry, these indices let the
                                    ' next call at the same position skip the scan.
                                    intLastWeatherCity = intCityIndex
                                    intLastWeatherNeighborhood = intNeighborhoodIndex
                                End If
                                ' next loop
                            Next intNeighborhoodIndex
                        Next intCityIndex
                    Next intStateIndex
                End If
            Case Else
                ' Unlike GetMeanWeather, an unknown basis is raised and reaches the handler, which
                ' clears blnValid.
                Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid weather basis: " & udtWeather.udtBasis)
        End Select

        ' Result checks run after udtWeatherNow has been written, so on failure the caller keeps
        ' the out-of-range values, with blnValid False.
        If udtWeatherNow.dblHumidity < 0 Or udtWeatherNow.dblHumidity > 100 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid humidity: " & udtWeatherNow.dblHumidity)
        End If

        ' Pressure must lie within 0 to 1200 mbar.
        If udtWeatherNow.dblPressure < 0 Or udtWeatherNow.dblPressure > 1200 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid pressure: " & udtWeatherNow.dblPressure)
        End If

        ' Temperature must lie within -120 to 70 °C; the form's input checks allow only -90 to 70
        ' for the manual values.
        If udtWeatherNow.dblTemperature < -120 Or udtWeatherNow.dblTemperature > 70 Then
            Err.Raise(vbObjectError + 1, "frmWeather.GetWeatherNow", "Invalid temperature: " & udtWeatherNow.dblTemperature)
        End If

        ' Keeps the success path from falling into the handler.
        Exit Sub

ErrorHandler:
        ' Only errors this method raises itself are reported to the user; blnValid = False tells
        ' the caller to ignore the result.
        If Err.Number = vbObjectError + 1 Then
            ' report and mark result invalid
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            ' Any other error is printed to the debug output and raised again with its number
            ' only; the source and description are not passed on.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            ' pass to caller function
            Err.Raise(Err.Number)
        End If

    End Sub

    ''' <summary>
    ''' Builds a line such as the basis label, the basis name, then temperature, pressure and
    ''' humidity with units. The same range checks and handler pattern as GetWeatherNow clear
    ''' blnValid instead of throwing.
    ''' </summary>
    Friend Function WriteWeather(ByRef udtWeatherNow As WeatherNow, ByRef blnValid As Boolean) As String
        ' write current weather for selected basis

        On Error GoTo ErrorHandler

        ' Set True at the start so a caller can rely on it even after an earlier failed call.
        blnValid = True

        ' Text 526 is also the caption of lblBasis in Load, so the line begins with the same label
        ' the form shows.
        WriteWeather = strTexts(526 + intLanguage) & " "

        ' Uses the same four text numbers as the combo box items in Load, so the line names the
        ' basis exactly as the form lists it.
        Select Case udtWeather.udtBasis
            Case WeatherBasis.GlobalW
                WriteWeather = WriteWeather & strTexts(926 + intLanguage) & " "
            Case WeatherBasis.LocalW
                WriteWeather = WriteWeather & strTexts(928 + intLanguage) & " "
            Case WeatherBasis.manual
                WriteWeather = WriteWeather & strTexts(930 + intLanguage) & " "
            Case WeatherBasis.fixedw
                WriteWeather = WriteWeather & strTexts(932 + intLanguage) & " "
            Case Else
                ' On any raised error, WriteWeather returns the text built so far, just the label
                ' and perhaps the basis, with blnValid False.
                Err.Raise(vbObjectError + 1, "frmWeather.WriteWeather", "Invalid udtWeather.udtBasis: " & udtWeather.udtBasis)
        End Select

        ' The temperature limits TMin and TMax are module constants, not the -120 to 70 used in
        ' GetWeatherNow.
        If udtWeatherNow.dblTemperature < TMin Or udtWeatherNow.dblTemperature > TMax Then
            Err.Raise(vbObjectError + 1, "frmWeather.WriteWeather", "Invalid udtWeatherNow.dblTemperature: " & udtWeatherNow.dblTemperature)
        End If

        ' This allows up to 1550 mbar, wider than the 1200 limit in GetWeatherNow, so every value
        ' that passes there passes here.
        If udtWeatherNow.dblPressure < 0.0# Or udtWeatherNow.dblPressure > 1550 Then
            Err.Raise(vbObjectError + 1, "frmWeather.WriteWeather", "Invalid udtWeatherNow.dblPressure: " & udtWeatherNow.dblPressure)
        End If

        If udtWeatherNow.dblHumidity < 0.0# Or udtWeatherNow.dblHumidity > 100.0# Then
            Err.Raise(vbObjectError + 1, "frmWeather.WriteWeather", "Invalid udtWeatherNow.dblHumidity: " & udtWeatherNow.dblHumidity)
        End If

        ' "###.0" rounds to one decimal and drops a leading zero (0.5 shows as ".5"); "####"
        ' rounds pressure to a whole number, so 1013.25 shows as 1013.
        WriteWeather = WriteWeather & strTexts(542 + intLanguage) & " " & VB6.Format(udtWeatherNow.dblTemperature, "###.0") & " C, " & strTexts(544 + intLanguage) & " " & VB6.Format(udtWeatherNow.dblPressure, "####") & " mbar, " & strTexts(546 + intLanguage) & " " & VB6.Format(udtWeatherNow.dblHumidity, "###") & " %"

        Exit Function

ErrorHandler:
        ' Same handler as GetWeatherNow: raised range errors become a message and blnValid =
        ' False.
        If Err.Number = vbObjectError + 1 Then
            ' report and mark result invalid
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            ' pass to caller function
            Err.Raise(Err.Number)
        End If

    End Function

    ''' <summary>
    ''' Runs on every change of selection, including the one made in Load and by cmdDefault, so the
    ''' enabled boxes always follow the basis.
    ''' </summary>
    Private Sub cboBasis_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboBasis.SelectedIndexChanged
        ' udtWeather.udtBasis is strongly coupled with items in cboBasis. Change there if change is made there!
        Dim blnClimate As Boolean
        Dim blnLocal As Boolean

        ' Index 2 (third item) uses means plus daily and annual ranges, so all nine boxes open.
        ' Index 3 (fourth) uses means only. Indices 0 and 1 compute everything, so all boxes stay
        ' read-only.
        blnClimate = (cboBasis.SelectedIndex = 2)
        blnLocal = (cboBasis.SelectedIndex = 3)
        ' Index 3 is stored in the blnLocal flag, but by the Load item order it is the fourth
        ' item, the fixed basis.
        txtTM.Enabled = blnClimate Or blnLocal
        txtTD.Enabled = blnClimate
        txtTA.Enabled = blnClimate
        txtPM.Enabled = blnClimate Or blnLocal
        txtPD.Enabled = blnClimate
        txtPA.Enabled = blnClimate
        txtHM.Enabled = blnClimate Or blnLocal
        txtHD.Enabled = blnClimate
        txtHA.Enabled = blnClimate

    End Sub

    ''' <summary>
    ''' Cancel closes at once when nothing differs from the stored settings; otherwise it asks
    ''' first, and a refusal leaves the form open with the edits intact.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' no entry, return
        If blnChanged() Then
            ' confirm exit (no OK yet)
            strMsgBox = strTexts(18 + intLanguage)
            ' The shared confirmation dialog reads its text from strMsgBox, so that must be set
            ' before ShowDialog.
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Set before Close so the FormClosed handler does not run the OK logic and save
                ' the abandoned edits.
                blnCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                ' The shared changed-input flag is cleared on every cancel path.
                blnChangedInput = False
                Me.Close()
            End If
        Else
            blnCancelled = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            blnChangedInput = False
            Me.Close()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Checks all nine boxes whatever the basis, including the disabled ones, and shows every
    ''' failure in one message. Only when all pass are the values saved, and only when they differ
    ''' from the stored ones.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' check input
        Dim blnError As Boolean
        Dim blnNoError As Boolean
        Dim strMsg As String
        Dim intCounter As Short

        ' Text 548 is the heading; each failed check adds a line under it.
        strMsg = strTexts(548 + intLanguage)
        ' Despite its name, blnNoError ends True when any check has failed, and then the form
        ' stays open.
        blnNoError = False

        ' No basis chosen: the message is shown and nothing else is checked.
        If cboBasis.SelectedIndex = -1 Then
            strMsg = strMsg & vbCrLf & strTexts(540 + intLanguage)
            blnNoError = True
            MsgBox(strMsg)
        Else
            ' OK, retrieve values
            ' check for error
            ' first cycle
            blnError = False
            ' First round checks only the three means: numeric, temperature -90 to 70, pressure 0
            ' to 1150, humidity 0 to 100.
            If Not IsNumeric(txtTM.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(550 + intLanguage)
                blnError = True
            Else
                If CDbl(txtTM.Text) < -90.0# Or CDbl(txtTM.Text) > 70.0# Then
                    strMsg = strMsg & vbCrLf & strTexts(552 + intLanguage)
                    blnError = True
                End If
            End If
            If blnError Then blnNoError = True
            ' pressure
            blnError = False
            If Not IsNumeric(txtPM.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(554 + intLanguage)
                blnError = True
            Else
                If CDbl(txtPM.Text) < 0.0# Or CDbl(txtPM.Text) > 1150.0# Then
                    strMsg = strMsg & vbCrLf & strTexts(556 + intLanguage)
                    blnError = True
                End If
            End If
            If blnError Then blnNoError = True
            ' humidity
            blnError = False
            If Not IsNumeric(txtHM.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(558 + intLanguage)
                blnError = True
            Else
                If CDbl(txtHM.Text) < 0.0# Or CDbl(txtHM.Text) > 100.0# Then
                    strMsg = strMsg & vbCrLf & strTexts(560 + intLanguage)
                    blnError = True
                End If
            End If
            If blnError Then blnNoError = True

            ' second cycle
            ' temperature
            If Not IsNumeric(txtTM.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(550 + intLanguage)
                blnError = True
            Else
                If CDbl(txtTM.Text) < -90.0# Or CDbl(txtTM.Text) > 70.0# Then
                    strMsg = strMsg & vbCrLf & strTexts(552 + intLanguage)
                    blnError = True
                End If
            End If
            ' Daily and annual temperature ranges may be at most 232 in size; the combined check
            ' below is stricter.
            If Not IsNumeric(txtTD.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(562 + intLanguage)
                blnError = True
            Else
                If System.Math.Abs(CDbl(txtTD.Text)) > 232 Then
                    strMsg = strMsg & vbCrLf & strTexts(564 + intLanguage)
                    blnError = True
                End If
            End If
            If Not IsNumeric(txtTA.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(566 + intLanguage)
                blnError = True
            Else
                If System.Math.Abs(CDbl(txtTA.Text)) > 232 Then
                    strMsg = strMsg & vbCrLf & strTexts(568 + intLanguage)
                    blnError = True
                End If
            End If
            If Not blnError Then
                ' Mean ± |daily + annual|/2 must stay within -90 to 70. With 16, 8.9 and 8.6, the
                ' half-sum is 8.75, giving 24.75 and 7.25, which pass. Ranges of opposite sign
                ' cancel inside the absolute value.
                If CDbl(txtTM.Text) + System.Math.Abs(CDbl(txtTD.Text) + CDbl(txtTA.Text)) / 2 > 70 Or CDbl(txtTM.Text) - System.Math.Abs(CDbl(txtTD.Text) + CDbl(txtTA.Text)) / 2 < -90 Then
                    strMsg = strMsg & vbCrLf & strTexts(570 + intLanguage)
                    blnError = True
                End If
            End If
            If blnError Then blnNoError = True
            ' pressure
            ' mean pressure
            blnError = False
            If Not IsNumeric(txtPM.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(554 + intLanguage)
                blnError = True
            Else
                If CDbl(txtPM.Text) < 0.0# Or CDbl(txtPM.Text) > 1150.0# Then
                    strMsg = strMsg & vbCrLf & strTexts(556 + intLanguage)
                    blnError = True
                End If
            End If
            If Not IsNumeric(txtPD.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(572 + intLanguage)
                blnError = True
            Else
                ' Pressure ranges may be at most 1150 in size, the same as the largest mean.
                If System.Math.Abs(CDbl(txtPD.Text)) > 1150 Then
                    strMsg = strMsg & vbCrLf & strTexts(574 + intLanguage)
                    blnError = True
                End If
            End If
            If Not IsNumeric(txtPA.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(576 + intLanguage)
                blnError = True
            Else
                If System.Math.Abs(CDbl(txtPA.Text)) > 1150 Then
                    strMsg = strMsg & vbCrLf & strTexts(578 + intLanguage)
                    blnError = True
                End If
            End If
            If Not blnError Then
                ' Pressure mean 923.4 with daily 0 and annual -5.9 gives extremes 926.35 and
                ' 920.45, within 0 to 1150.
                If CDbl(txtPM.Text) + System.Math.Abs(CDbl(txtPD.Text) + CDbl(txtPA.Text)) / 2 > 1150 Or CDbl(txtPM.Text) - System.Math.Abs(CDbl(txtPD.Text) + CDbl(txtPA.Text)) / 2 < 0 Then
                    strMsg = strMsg & vbCrLf & strTexts(580 + intLanguage)
                    blnError = True
                End If
            End If
            If blnError Then blnNoError = True
            ' humidity
            ' mean humidity
            blnError = False
            If Not IsNumeric(txtHM.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(558 + intLanguage)
                blnError = True
            Else
                If CDbl(txtHM.Text) < 0.0# Or CDbl(txtHM.Text) > 100.0# Then
                    strMsg = strMsg & vbCrLf & strTexts(560 + intLanguage)
                    blnError = True
                End If
            End If
            If Not IsNumeric(txtHD.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(582 + intLanguage)
                blnError = True
            Else
                ' Humidity ranges are limited to 100 in size, and the combined check below keeps
                ' both extremes within 0 to 100.
                If System.Math.Abs(CDbl(txtHD.Text)) > 100 Then
                    strMsg = strMsg & vbCrLf & strTexts(584 + intLanguage)
                    blnError = True
                End If
            End If
            If Not IsNumeric(txtHA.Text) Then
                strMsg = strMsg & vbCrLf & strTexts(586 + intLanguage)
                blnError = True
            Else
                If System.Math.Abs(CDbl(txtHA.Text)) > 100 Then
                    strMsg = strMsg & vbCrLf & strTexts(588 + intLanguage)
                    blnError = True
                End If
            End If
            If Not blnError Then
                ' With mean 68.5, daily -18 and annual 20.1, the sum 2.1 halves to 1.05, giving
                ' 69.55 and 67.45. The check does not cover each range alone at its own extreme.
                If CDbl(txtHM.Text) + System.Math.Abs(CDbl(txtHD.Text) + CDbl(txtHA.Text)) / 2 > 100 Or CDbl(txtHM.Text) - System.Math.Abs(CDbl(txtHD.Text) + CDbl(txtHA.Text)) / 2 < 0 Then
                    strMsg = strMsg & vbCrLf & strTexts(590 + intLanguage)
                    blnError = True
                End If
            End If
            If blnError Then blnNoError = True

            ' Any failure shows the collected lines and returns without closing, so the user can
            ' correct the boxes.
            If blnNoError Then
                MsgBox(strMsg)
            Else
                ' OK with unchanged values closes with Cancel, so callers see no change and the
                ' cached visibility stays valid.
                If blnChanged() Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    ' invalidate weather camera option
                    For intCounter = 0 To 6 + intNStars
                        udtVisibilitySave(intCounter).blnUpdated = False
                    Next intCounter

                    ' Load selects index CInt(udtBasis) and this stores the index back, so combo
                    ' item order and the WeatherBasis values must match.
                    udtWeather.udtBasis = cboBasis.SelectedIndex

                    ' CDbl follows the current culture's decimal separator, and all nine values
                    ' already passed IsNumeric, so these conversions succeed.
                    udtWeather.udtClimate.udtHumidity.dblAnnualRange = CDbl(txtHA.Text)
                    udtWeather.udtClimate.udtHumidity.dblDailyRange = CDbl(txtHD.Text)
                    udtWeather.udtClimate.udtHumidity.dblMean = CDbl(txtHM.Text)
                    udtWeather.udtClimate.udtPressure.dblAnnualRange = CDbl(txtPA.Text)
                    udtWeather.udtClimate.udtPressure.dblDailyRange = CDbl(txtPD.Text)
                    udtWeather.udtClimate.udtPressure.dblMean = CDbl(txtPM.Text)
                    udtWeather.udtClimate.udtTemperature.dblAnnualRange = CDbl(txtTA.Text)
                    udtWeather.udtClimate.udtTemperature.dblDailyRange = CDbl(txtTD.Text)
                    udtWeather.udtClimate.udtTemperature.dblMean = CDbl(txtTM.Text)

                Else
                    ' No change, so no need to invalidate
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End If
                ' Marks the form as handled so the FormClosed handler does not run this method
                ' again during Close.
                blnCancelled = True
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills captions and basis list from the language table, selects the stored basis, sets which
    ''' boxes are enabled, and then shows the nine stored values.
    ''' </summary>
    Private Sub frmWeather_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' to start with a weather basis and related values had been shown

        Dim udtBasis As WeatherBasis

        ' Each text number is offset by intLanguage, so the form follows the current language.
        Me.Text = strTexts(524 + intLanguage)
        lblBasis.Text = strTexts(526 + intLanguage)
        lblMean.Text = strTexts(528 + intLanguage)
        lblDaily.Text = strTexts(530 + intLanguage)
        lblAnnual.Text = strTexts(532 + intLanguage)
        lblTemperature.Text = strTexts(534 + intLanguage)
        lblPressure.Text = strTexts(536 + intLanguage)
        lblHumidity.Text = strTexts(538 + intLanguage)

        cmdCancel.Text = strTexts(10 + intLanguage)
        cmdDefault.Text = strTexts(8 + intLanguage)
        cmdOK.Text = strTexts(12 + intLanguage)
        ' display values of basis and weather
        cboBasis.Items.Clear()
        ' Item order is GlobalW, LocalW, manual, fixed; WriteWeather and the enabling rules in
        ' cboBasis_SelectedIndexChanged rely on this order.
        cboBasis.Items.Add(strTexts(926 + intLanguage))
        cboBasis.Items.Add(strTexts(928 + intLanguage))
        cboBasis.Items.Add(strTexts(930 + intLanguage))
        cboBasis.Items.Add(strTexts(932 + intLanguage))

        ' change to current mode

        cboBasis.Text = strTexts(928 + intLanguage)
        ' The index is taken directly from the enum value; the Select below sets the same text by
        ' name.
        cboBasis.SelectedIndex = CInt(udtWeather.udtBasis)
        ' could also be specified as:
        Select Case (udtWeather.udtBasis)
            Case WeatherBasis.GlobalW
                cboBasis.Text = strTexts(926 + intLanguage)
            Case WeatherBasis.LocalW
                cboBasis.Text = strTexts(928 + intLanguage)
            Case WeatherBasis.manual
                cboBasis.Text = strTexts(930 + intLanguage)
            Case WeatherBasis.fixedw
                cboBasis.Text = strTexts(932 + intLanguage)
        End Select

        ' then activate text boxes that apply
        cboBasis_SelectedIndexChanged(cboBasis, New System.EventArgs())

        ' CStr writes each value in the current culture, which CDbl in cmdOK_Click reads back the
        ' same way. Val in blnChanged always takes "." as the decimal point.
        txtTM.Text = CStr(udtWeather.udtClimate.udtTemperature.dblMean)
        txtTD.Text = CStr(udtWeather.udtClimate.udtTemperature.dblDailyRange)
        txtTA.Text = CStr(udtWeather.udtClimate.udtTemperature.dblAnnualRange)
        txtPM.Text = CStr(udtWeather.udtClimate.udtPressure.dblMean)
        txtPD.Text = CStr(udtWeather.udtClimate.udtPressure.dblDailyRange)
        txtPA.Text = CStr(udtWeather.udtClimate.udtPressure.dblAnnualRange)
        txtHM.Text = CStr(udtWeather.udtClimate.udtHumidity.dblMean)
        txtHD.Text = CStr(udtWeather.udtClimate.udtHumidity.dblDailyRange)
        txtHA.Text = CStr(udtWeather.udtClimate.udtHumidity.dblAnnualRange)

        ' re-initialize in case of load again
        blnCancelled = False

    End Sub

    Private Sub frmWeather_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' Closing from the title bar while visible and not yet handled runs the OK logic. If a
        ' check fails there, the message shows but the close still completes, so nothing is saved.
        If Not blnCancelled And Me.Visible Then cmdOK_Click(cmdOK, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Temperature change in °C between two heights in metres. Below 10000 m it is -6.5 K per km of
    ''' (height - reference), so a lower height gives a positive result. Higher bands are built on
    ''' the value reached at 10000 m, so the result is continuous at each band edge. The parameters
    ''' are passed by reference but not changed.
    ''' </summary>
    Public Function dblHeightTempAdj(ByRef dblHeight As Double, ByRef dblRefHeight As Double) As Double
        ' temperature in oC, height and RefHeight in meters above sea level
        ' if height > RefHeight: Temperature lapse rate Below 10000 m: 6.5K / km; tropopause 10000 - 20000 m: 0,
        ' low stratosphere 20000 - 45000 m: + 2 K / km, high stratosphere 45000-50000: 0,
        ' with decrease by 0.00125 K/m between 50000 m and 90000 m, increase by 0.001 K/m above 90000 m
        ' if height < RefHeight: temperature increase by 6.5K/km;
        ' this is a very bad approximation anyway

        If dblHeight < 10000 Then
            ' Example: height 1500 and reference 500 give -0.0065 · 1000 = -6.5 °C; height 0 and
            ' reference 500 give +3.25.
            Return (-0.0065 * (dblHeight - dblRefHeight))
        ElseIf dblHeight < 20000 Then
            ' From 10000 to 20000 m there is no further change: from a reference of 0 the value
            ' stays at -65.
            Return (-0.0065 * (10000 - dblRefHeight))
        ElseIf dblHeight < 45000 Then
            ' Warms 2 K per km above 20000 m: 30000 m from 0 gives -65 + 20 = -45.
            Return (-0.0065 * (10000 - dblRefHeight) + 0.002 * (dblHeight - 20000))
        ElseIf dblHeight < 50000 Then
            ' The +50 equals the full 25 km at 2 K per km, so the value at 45000 m carries on
            ' unchanged up to 50000 m.
            Return (-0.0065 * (10000 - dblRefHeight) + 50)
        ElseIf dblHeight < 90000 Then
            ' Cools 1.25 K per km: at 90000 m the 50 gained is lost again, -65 from a reference of
            ' 0.
            Return (-0.0065 * (10000 - dblRefHeight) + 50 - 0.00125 * (dblHeight - 50000))
        Else
            ' Above 90000 m it warms 1 K per km from that level; +50 - 50 leaves only the 10000 m
            ' base.
            Return (-0.0065 * (10000 - dblRefHeight) + 50 - 50 + 0.001 * (dblHeight - 90000))
        End If

    End Function

    ''' <summary>
    ''' Lays out every control by scaling its design rectangle to the current client area, with one
    ''' shared Arial font of 8 points times the scale. Each control also gets the right-to-left
    ''' setting from blnRtl.
    ''' </summary>
    Private Sub MyRedraw()

        ' redraw, fast algorithm with less code
        ' first size and scale
        Dim FontTry As Font
        Dim dblScale As Double
        Dim udtNewPoint As Point
        Dim udtNewSize As Size

        ' Resize events come before the form is shown; hidden forms are skipped, and
        ' VisibleChanged redraws later.
        If Me.Visible = False Then Exit Sub

        ' 1.428 is the design aspect, 267 / 187. The tighter dimension sets the scale: a 534 x 374
        ' client gives 2.0 and a 16-point font.
        If Me.ClientSize.Width < Me.ClientSize.Height * 1.428 Then
            dblScale = Me.ClientSize.Width / 267
        Else
            dblScale = Me.ClientSize.Height / 187
        End If
        ' Very small clients, under about 27 by 19 pixels, are left as they are, so no font or
        ' control gets a near-zero size.
        If dblScale < 0.1 Then Exit Sub
        FontTry = New System.Drawing.Font("Arial", CSng(8 * dblScale))
        ' scaled from the designed form size (267,187)

        ' position and size lblBasis
        setsize(8.0!, 10.0!, 33.0!, 17.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        ' setsize fills udtNewPoint and udtNewSize from the design rectangle, the scale and the
        ' client width; each control copies them right after the call.
        lblBasis.Location = udtNewPoint
        lblBasis.Size = udtNewSize
        lblBasis.Font = FontTry
        ' Same right-to-left rule for every control, repeated below.
        If blnRtl Then lblBasis.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblBasis.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size cboBasis
        setsize(49.0!, 8.0!, 89.0!, 22.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        cboBasis.Location = udtNewPoint
        cboBasis.Size = udtNewSize
        cboBasis.Font = FontTry
        If blnRtl Then cboBasis.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cboBasis.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size lblMean
        setsize(111.0!, 38.0!, 44.0!, 29.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        lblMean.Location = udtNewPoint
        lblMean.Size = udtNewSize
        lblMean.Font = FontTry
        If blnRtl Then lblMean.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblMean.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size lblDaily
        setsize(163.0!, 38.0!, 44.0!, 29.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        lblDaily.Location = udtNewPoint
        lblDaily.Size = udtNewSize
        lblDaily.Font = FontTry
        If blnRtl Then lblDaily.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblDaily.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size lblAnnual
        setsize(215.0!, 38.0!, 44.0!, 29.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        lblAnnual.Location = udtNewPoint
        lblAnnual.Size = udtNewSize
        lblAnnual.Font = FontTry
        If blnRtl Then lblAnnual.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblAnnual.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size lblTemperature
        setsize(8.0!, 76.0!, 95.0!, 17.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        lblTemperature.Location = udtNewPoint
        lblTemperature.Size = udtNewSize
        lblTemperature.Font = FontTry
        If blnRtl Then lblTemperature.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblTemperature.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtTM
        setsize(111.0!, 75.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtTM.Location = udtNewPoint
        txtTM.Size = udtNewSize
        txtTM.Font = FontTry
        If blnRtl Then txtTM.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtTM.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtTD
        setsize(163.0!, 75.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtTD.Location = udtNewPoint
        txtTD.Size = udtNewSize
        txtTD.Font = FontTry
        If blnRtl Then txtTD.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtTD.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtTA
        setsize(215.0!, 75.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtTA.Location = udtNewPoint
        txtTA.Size = udtNewSize
        txtTA.Font = FontTry
        If blnRtl Then txtTA.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtTA.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size lblPressure
        setsize(8.0!, 104.0!, 95.0!, 17.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        lblPressure.Location = udtNewPoint
        lblPressure.Size = udtNewSize
        lblPressure.Font = FontTry
        If blnRtl Then lblPressure.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblPressure.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtPM
        setsize(111.0!, 103.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtPM.Location = udtNewPoint
        txtPM.Size = udtNewSize
        txtPM.Font = FontTry
        If blnRtl Then txtPM.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtPM.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtPD
        setsize(163.0!, 103.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtPD.Location = udtNewPoint
        txtPD.Size = udtNewSize
        txtPD.Font = FontTry
        If blnRtl Then txtPD.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtPD.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtPA
        setsize(215.0!, 103.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtPA.Location = udtNewPoint
        txtPA.Size = udtNewSize
        txtPA.Font = FontTry
        If blnRtl Then txtPA.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtPA.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size lblHumidity
        setsize(8.0!, 132.0!, 95.0!, 17.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        lblHumidity.Location = udtNewPoint
        lblHumidity.Size = udtNewSize
        lblHumidity.Font = FontTry
        If blnRtl Then lblHumidity.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else lblHumidity.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtHM
        setsize(111.0!, 131.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtHM.Location = udtNewPoint
        txtHM.Size = udtNewSize
        txtHM.Font = FontTry
        If blnRtl Then txtHM.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtHM.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtHD
        setsize(163.0!, 131.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtHD.Location = udtNewPoint
        txtHD.Size = udtNewSize
        txtHD.Font = FontTry
        If blnRtl Then txtHD.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtHD.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size txtHA
        setsize(215.0!, 131.0!, 44.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        txtHA.Location = udtNewPoint
        txtHA.Size = udtNewSize
        txtHA.Font = FontTry
        If blnRtl Then txtHA.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else txtHA.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size cmdDefault
        setsize(72.0!, 159.0!, 57.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        cmdDefault.Location = udtNewPoint
        cmdDefault.Size = udtNewSize
        cmdDefault.Font = FontTry
        If blnRtl Then cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size cmdCancel
        setsize(137.0!, 159.0!, 57.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        cmdCancel.Location = udtNewPoint
        cmdCancel.Size = udtNewSize
        cmdCancel.Font = FontTry
        If blnRtl Then cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No

        ' position and size cmdOK
        setsize(202.0!, 159.0!, 57.0!, 20.0!, dblScale, Me.ClientSize.Width, udtNewPoint, udtNewSize)
        cmdOK.Location = udtNewPoint
        cmdOK.Size = udtNewSize
        cmdOK.Font = FontTry
        If blnRtl Then cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes Else cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No

    End Sub

    ''' <summary>
    ''' Each resize rescales all controls.
    ''' </summary>
    Private Sub frmWeather_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        MyRedraw()

    End Sub

    Private Sub frmWeather_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Form_Resize is executed before the form is visible, so redraw again when it becomes visible

        MyRedraw()

    End Sub

    ''' <summary>
    ''' Restores the LocalW basis and a fixed set of nine values, after a confirmation, but only
    ''' when the boxes differ from those defaults.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click

        ' Compares box text, not numbers, so "16.0" counts as different from "16" and brings up
        ' the prompt.
        If cboBasis.SelectedIndex <> 1 Or txtTM.Text <> "16" Or txtPM.Text <> "923.4" Or txtHM.Text <> "68.5" Or txtTD.Text <> "8.9" Or txtPD.Text <> "0" Or txtHD.Text <> "-18" Or txtTA.Text <> "8.6" Or txtPA.Text <> "-5.9" Or txtHA.Text <> "20.1" Then
            strMsgBox = strTexts(20 + intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Setting the index fires cboBasis_SelectedIndexChanged, which disables the boxes
                ' again for LocalW. The values are then shown but not saved until OK.
                cboBasis.SelectedIndex = CInt(WeatherBasis.LocalW)
                txtTM.Text = "16"
                txtPM.Text = "923.4"
                txtHM.Text = "68.5"
                txtTD.Text = "8.9"
                txtPD.Text = "0"
                txtHD.Text = "-18"
                txtTA.Text = "8.6"
                txtPA.Text = "-5.9"
                txtHA.Text = "20.1"

            End If
        End If

    End Sub

    ''' <summary>
    ''' Used by Cancel and OK to decide whether to ask or save. Doubles are compared exactly, so a
    ''' box that reads as the same number counts as unchanged.
    ''' </summary>
    Private Function blnChanged() As Boolean

        ' Compares stored settings with the boxes. Val reads a non-numeric box as 0, so Cancel
        ' after a refused entry raises no error. A basis change alone counts as a change.
        blnChanged = ((udtWeather.udtBasis <> cboBasis.SelectedIndex) Or (udtWeather.udtClimate.udtTemperature.dblMean <> Val(txtTM.Text)) Or (udtWeather.udtClimate.udtPressure.dblMean <> Val(txtPM.Text)) Or (udtWeather.udtClimate.udtHumidity.dblMean <> Val(txtHM.Text)) Or (udtWeather.udtClimate.udtTemperature.dblDailyRange <> Val(txtTD.Text)) Or (udtWeather.udtClimate.udtPressure.dblDailyRange <> Val(txtPD.Text)) Or (udtWeather.udtClimate.udtHumidity.dblDailyRange <> Val(txtHD.Text)) Or (udtWeather.udtClimate.udtTemperature.dblAnnualRange <> Val(txtTA.Text)) Or (udtWeather.udtClimate.udtPressure.dblAnnualRange <> Val(txtPA.Text)) Or (udtWeather.udtClimate.udtHumidity.dblAnnualRange <> Val(txtHA.Text)))
    End Function

End Class
