' The astronomy data resources, read and evaluated by the program's own classes (Meeus,
' Astronomical Algorithms, examples 25.a, 32.a, 45.a and 47.a).
Public Class AstronomyTests

    Private Shared Function FixFromJDE(ByVal dblJDE As Double) As Double
        MainWindowTests.StartedMainWindow()
        Return New clsJDE().jde_fixed(dblJDE, True)
    End Function

    <Fact>
    Public Sub VenusHeliocentricPosition()
        Dim dblL, dblB, dblR As Double
        Dim blnValid As Boolean
        Call New clsPlanet().HelioPlanet("Venus", FixFromJDE(2448976.5), dblL, dblB, dblR, blnValid)
        Assert.True(blnValid)
        Assert.Equal(26.1143, dblL, 3)
        Assert.Equal(-2.6207, dblB, 3)
        Assert.Equal(0.7246, dblR / 149597870, 4)
    End Sub

    <Fact>
    Public Sub MoonGeocentricPosition()
        Dim udtMoon As Main.HBody
        Dim blnValid As Boolean
        Call New clsHBody().TrueHBody("Moon", FixFromJDE(2448724.5), udtMoon, blnValid)
        Assert.True(blnValid)
        Assert.InRange(udtMoon.EclLong, 133.16, 133.18)
        Assert.InRange(udtMoon.EclDecl, -3.24, -3.22)
        Assert.InRange(udtMoon.DistanceGeo, 368405, 368415)
    End Sub

    <Fact>
    Public Sub RefractionAtTenDegreesInTheColdIsFiveAndAHalfMinutes()
        ' About 5.4' at 10 C, so near 5.6' at 0 C and 1013.25 hPa.
        Dim udtWeather As Main.WeatherNow
        udtWeather.dblPressure = 1013.25
        Dim blnRefrValid, blnValid As Boolean
        Assert.InRange(New clsHBody().Refract(10, True, udtWeather, blnRefrValid, blnValid) * 60, 5.5, 5.7)
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub SaturnMagnitudeWithItsRings()
        ' On 16 December 1992 at 0h TD the ring tilt B is 16.442 degrees, and the Saturnicentric
        ' longitudes of the Sun and the Earth differ by 4.198 degrees. The distances are the
        ' program's own, from the elongation and the phase angle.
        Dim dblFix As Double = FixFromJDE(2448972.5)
        Dim udtSaturn As Main.HBody
        Dim blnValid As Boolean
        Dim objHBody As New clsHBody
        objHBody.TrueHBody("Saturn", dblFix, udtSaturn, blnValid)
        Dim dblRad As Double = Math.PI / 180
        Dim dblPhaseAngle As Double = Math.Acos(2 * udtSaturn.Phase - 1)
        Dim dblSunDistance As Double = Math.Sin(udtSaturn.ElongationTopo * dblRad) * udtSaturn.DistanceTopo / Math.Sin(Math.PI - udtSaturn.ElongationTopo * dblRad - dblPhaseAngle)
        Dim dblSinB As Double = Math.Sin(16.442 * dblRad)
        Dim dblExpected As Double = -8.68 + 5 * Math.Log10(dblSunDistance * udtSaturn.DistanceTopo / 149597870.0 / 149597870.0) + 0.044 * 4.198 - 2.6 * dblSinB + 1.25 * dblSinB * dblSinB
        Assert.InRange(objHBody.Magnitude("Saturn", udtSaturn, dblFix, blnValid, 0, 0), dblExpected - 0.003, dblExpected + 0.003)
        Assert.True(blnValid)
    End Sub

    <Fact>
    Public Sub MoonTransitAtTheFullMoonOfJanuary2024()
        ' The transit Meridian finds for Jerusalem on 25 January 2024 (day 738910) is where the
        ' Moon's hour angle is nought.
        MainWindowTests.StartedMainWindow()
        Dim dblTransit As Double
        Dim blnValid As Boolean
        Dim objHBody As New clsHBody
        objHBody.Meridian("Moon", 738910, 0, dblTransit, blnValid, 0)
        Dim udtMoon As Main.HBody
        objHBody.TrueHBody("Moon", dblTransit, udtMoon, blnValid)
        Assert.True(blnValid)
        Assert.InRange((New clsLST().FixToLST(dblTransit, False, blnValid) - udtMoon.RATopo + 540) Mod 360 - 180, -1, 1)
    End Sub

    <Fact>
    Public Sub SunApparentPosition()
        Dim udtSun As Main.HBody
        Dim blnValid As Boolean
        Call New clsHBody().TrueHBody("Sun", FixFromJDE(2448908.5), udtSun, blnValid)
        Assert.True(blnValid)
        Assert.InRange(udtSun.RAGeo, 198.37, 198.39)
        Assert.InRange(udtSun.DeclGeo, -7.795, -7.775)
    End Sub

    <Fact>
    Public Sub SiriusNearItsCataloguePosition()
        Dim udtStar As Main.HBody
        Dim blnValid As Boolean
        Call New clsHBody().TrueHBody("Sirius", FixFromJDE(2451545.0), udtStar, blnValid)
        Assert.True(blnValid)
        Assert.InRange(udtStar.RAGeo, 101.26, 101.31)
        Assert.InRange(udtStar.DeclGeo, -16.74, -16.69)
    End Sub

    <Fact>
    Public Sub DeltaTFromTheModernAndHistoricalTables()
        Dim blnValid As Boolean
        Dim objDeltaT As New clsDeltaT
        Assert.InRange(objDeltaT.DeltaT(726468.0, blnValid), 56.5, 57.5)
        Assert.True(blnValid)
        Assert.InRange(objDeltaT.DeltaT(365060.0, blnValid), 1500.0, 1700.0)
        ' 2009.0 and after read the 2008 and 2010 entries.
        Assert.InRange(objDeltaT.DeltaT(733408.0, blnValid), 65.4, 66.0)
    End Sub

End Class
