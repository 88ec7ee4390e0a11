Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Math

Partial Friend Class clsHBody
	'*****************************************************************************************
	'
	' Description: Contains general routines for hypothetical bodies
	'
	'*****************************************************************************************


	Friend Function ToJ2000(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
		'*****************************************************************************************
		' Purpose: Convert a date to centuries since standard epoch = J2000
		'
		' Algorithm:
		' Reference: Meeus 2nd ed, Chapter 22.
		'
		' Parameters: dblFix. By reference, the date and time as a fix.
		'
		' Returns: ToJ2000. Centuries from J2000 represented by current value, fractional century.
		'*****************************************************************************************
		Dim dblTemp As Double
		Dim cJDE As New clsJDE

		' Prepare for error
		On Error GoTo ErrorHandler
		blnValid = True

		' Check that date within allowable range
		If Abs(dblFix) > 10592252 Then
			Call Err.Raise(vbObjectError + 1, "cHBody.ToJ2000", "Magnitude of dblFix too large: " & CStr(dblFix))
		End If

		' 2451545 is the Julian day of the J2000 epoch. A JDE of 2451545 + 36525 gives t = 1.
		dblTemp = cJDE.fixed_jde(dblFix, blnValid) - 2451545 ' t in days from J2000
		ToJ2000 = dblTemp / 36525 ' t in centuries from J2000

		' Check that t is within range
		' Putting a tighter range ensures that it is safe to calculate Moon long, lat, for instance
		If Abs(ToJ2000 + 20) * 36525 > 10592290 Then
			Call Err.Raise(vbObjectError + 1, "cHBody.ToJ2000", "Magnitude of ToJ2000 too large: " & CStr(ToJ2000))
		End If

		Exit Function
' Range errors show a message and return with blnValid False. Any other error is printed and
' raised again to the caller.
ErrorHandler:
		' Trap serious errors that need to be fixed
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function

	Friend Function Eps(ByRef dblT As Double, ByRef blnValid As Boolean) As Double
		'*****************************************************************************************
		' Purpose: To calculate the rotation angle between plane of ecliptic and earth's equator
		'
		' Algorithm:
		' For t within 100 centuries use polynomial series for epsilon
		' From Meeus eq. 22.3
		' For t outside that range use truncated first term expression.
		'
		' Parameters: dblT. By reference the number of Julian centuries (J2000 base) of the date.
		'
		' Returns: Eps. Obliquity, in degrees.
		'*****************************************************************************************

		Dim dblU As Double

		' Prepare for error
		On Error GoTo ErrorHandler
		blnValid = True

		' Check that t is within range
		' Putting a tighter range ensures that it is safe to calculate t for epsilon
		If Abs(dblT + 20) * 36525 > 10592290 Then
			Call Err.Raise(vbObjectError + 1, "cHBody.ToJ2000", "Magnitude of dblT too large: " & CStr(dblT))
		End If

		' Choose formula for range
		If Abs(dblT) <= 100 Then

			' We are in the central epoch:
			' Calculate epsilon using a polynomial series

			' Calculate U = t/100
			dblU = dblT / 100

			' Calculate epsilon
			Eps = 7.12 + dblU * (27.87 + dblU * (5.79 + dblU * 2.45))
			' These steps are the Meeus 22.3 polynomial in U, nested from its highest power down,
			' with the coefficients in arcseconds.
			Eps = 51.38 + dblU * (249.67 + dblU * (39.05 - dblU * Eps))
			Eps = 1.55 - dblU * (1999.25 - dblU * Eps)
			' At U = 0 this gives 23.4392911. At t = 1 (U = 0.01) it gives about 23.4263.
			Eps = 23.4392911111111 - dblU / 3600 * (4680.93 + dblU * Eps)

		Else

			' We are out of earth epochs
			' Calculate epsilon using truncated, first term expression
			Eps = 23.4392911111111 - dblT / 3600 * (46.815 + dblT * (0.00059 - dblT * 0.001813))

		End If

		' The check covers both formulas. The cubic used beyond 100 centuries is not bounded on
		' its own.
		If Eps < 0 Or Eps > 90 Then
			Call Err.Raise(vbObjectError + 1, "cHBody.ToJ2000", "Eps out of range: " & CStr(Eps))
		End If

		Exit Function
ErrorHandler:
		' Trap serious errors
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If

	End Function

	Friend Sub ConvCoords(ByRef udtBody As HBody, ByRef dblFix As Double, ByRef blnValid As Boolean)
		'*****************************************************************************************
		' Purpose: Given geocentric ecliptic coordinates of a body, converts to geocentric and
		'   topocentric equatorial coordinates, Az, Alt and refracted altitude
		'
		' Refs: Hohmann, A (1995). Rigorous Computation of Lunar Distances.
		' Pollard, J. Formulas for Lunar Distance Calculations. Feb 1995. NAVO-TD-95-001.
		'
		'	Inputs: udtBody.EclLong, udtBody.EclDecl, udtBody.DistanceGeo
		' Output:
		'   RA, Decl, Hour angle, Az, Alt, geocentric and topocentric
		'   Ecl Long Topo, Ecl Decl Topo
		'   Distance Topo
		'   Refracted altitude
		'
		' Version: 2.20 September 16, 2002, addition of dblFix
		' Version: 2.19 August 18, 2001. No longer station specific
		'*****************************************************************************************

		Dim cLST As New clsLST
		Dim dblT As Double, dblBeta As Double
		Dim dblH As Double, dblE As Double, dblM As Double, dblL As Double
		Dim dblTheta As Double, dblPi As Double, dblC As Double
		Dim dblUDash As Double, dblX As Double
		Dim dblY As Double

		Dim cHBody As New clsHBody
		Dim dblLatitude As Double, udtWeatherNow As WeatherNow

		' Prepare for error
		On Error GoTo ErrorHandler
		blnValid = True

		' Check that date within range, even though some calcs are safe for dates outside this range
		If Abs(dblFix) > 10592252 Then
			Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Magnitude of dblFix too large: " & CStr(dblFix))
		End If

		' 1. CONVERT GEOCENTRIC ECLIPTIC TO GEOCENTRIC EQUATORIAL COORDINATES

		' Get t, centuries from J2000
		dblT = cHBody.ToJ2000(dblFix, blnValid)
		If Not blnValid Then Exit Sub

		' Mean anomaly of the Sun and its equation of centre
		dblM = FracCirc(357.52911 + dblT * (35999.05029 - 0.0001537 * dblT))
		dblC = (1.914602 - dblT * (0.004817 + 0.000014 * dblT)) * sinD(dblM) + (0.019993 - 0.000101 * dblT) * sinD(2 * dblM) + 0.000289 * sinD(3 * dblM)
		dblL = dblM + dblC

		' Obliquity with a correction for the longitude of the Moon's node
		dblTheta = 125.04 - 1934.136 * dblT
		' The Moon's node term adds at most 0.00256 degree to the obliquity.
		dblBeta = Eps(dblT, blnValid) + 0.00256 * cosD(dblTheta)
		If Not blnValid Then Exit Sub

		' Convert geocentric ecliptic to geocentric equatorial and horizontal coords
		With udtBody
			.RAGeo = atn2D(cosD(dblBeta) * sinD(.EclLong) - tanD(.EclDecl) * sinD(dblBeta), cosD(.EclLong))
			.DeclGeo = asinD(sinD(.EclDecl) * cosD(dblBeta) + cosD(.EclDecl) * sinD(dblBeta) * sinD(.EclLong))
			' LST minus RA, brought near (-180, 180]. For example, LST 10 and RA 350 give -340,
			' then FracCirc(-160) - 180 = 20.
			.HourAngGeo = FracCirc(cLST.FixToLST(dblFix, False, blnValid) - .RAGeo + 180) - 180
			If Not blnValid Then Exit Sub

			' The atan2 form measures azimuth from the south. Adding 180 turns it to measure from
			' the north.
			.AzGeo = FracCirc(atn2D(sinD(.HourAngGeo), cosD(.HourAngGeo) * sinD(udtLocation.dblLatitude) - tanD(.DeclGeo) * cosD(udtLocation.dblLatitude)) + 180)
			.AltGeo = asinD(sinD(udtLocation.dblLatitude) * sinD(.DeclGeo) + cosD(udtLocation.dblLatitude) * cosD(.DeclGeo) * cosD(.HourAngGeo))
		End With

		' 2. TOPOCENTRIC COORDINATES, from Hohmann (1995)
		' Geocentric latitude of the observer, from (b/a)^2 of the earth's figure
		dblLatitude = atn2D(Square(0.99664719) * tanD(udtLocation.dblLatitude), 1)

		' Observer's distance from the centre of the earth, in equatorial radii
		dblE = ((6378.14 + udtLocation.dblHeight / 1000) / 6378.14)
		' The parallax is treated as an angle in degrees. For DistanceGeo = 384400 it is about
		' 0.9507. DistanceGeo must not be zero.
		dblH = 365459.06 / udtBody.DistanceGeo
		dblX = sinD(dblH)
		With udtBody
			.HourAngTopo = atn2D(dblE * cosD(dblLatitude) * dblX * sinD(.HourAngGeo), cosD(.DeclGeo) - dblE * cosD(dblLatitude) * dblX * cosD(.HourAngGeo))
			' Brings the shift into (-180, 180], so that a small negative shift is not read as
			' nearly 360.
			If .HourAngTopo > 180 Then .HourAngTopo = .HourAngTopo - 360
			' This uses HourAngTopo as the parallax shift, not as an hour angle, so it must stay
			' ahead of the reassignment below.
			.DeclTopo = atn2D((sinD(.DeclGeo) - dblE * sinD(dblLatitude) * dblX) * cosD(.HourAngTopo), cosD(.DeclGeo) - dblE * cosD(dblLatitude) * dblX * cosD(.HourAngGeo))
			If .DeclTopo > 180 Then .DeclTopo = .DeclTopo - 360
			' RATopo must be taken here, while HourAngTopo still holds only the parallax shift in
			' hour angle; the next step overwrites it with the full topocentric hour angle.
			.RATopo = FracCirc(.RAGeo - .HourAngTopo)

			.HourAngTopo = .HourAngGeo + .HourAngTopo

			' Azimuth
			' Near the equator the geocentric azimuth is used
			If Abs(udtLocation.dblLatitude) < 0.5 Then
				.AzTopo = .AzGeo
			Else
				.AzTopo = FracCirc(atn2D(sinD(.HourAngTopo), cosD(.HourAngTopo) * sinD(udtLocation.dblLatitude) - tanD(.DeclTopo) * cosD(udtLocation.dblLatitude)) + 180)
			End If

			' Calculate Alt topo
			.AltTopo = asinD(sinD(udtLocation.dblLatitude) * sinD(.DeclTopo) + cosD(udtLocation.dblLatitude) * cosD(.DeclTopo) * cosD(.HourAngTopo))

			' Ecliptical coordinates longitude and latitude
			.EclLongTopo = atn2D(cosD(dblBeta) * sinD(.RATopo) + tanD(.DeclTopo) * sinD(dblBeta), cosD(.RATopo))
			.EclDeclTopo = asinD(sinD(.DeclTopo) * cosD(dblBeta) - cosD(.DeclTopo) * sinD(dblBeta) * sinD(.RATopo))

			' Angle at the centre of the earth between observer and body
			dblY = sinD(dblLatitude) * sinD(.DeclTopo) + cosD(dblLatitude) * cosD(.DeclTopo) * cosD(.HourAngGeo)

			' For small angles use other formula
			If dblY > 0.999995 Then
				dblPi = Sqrt(Square(.HourAngGeo * cosD((dblLatitude + .DeclTopo) / 2)) + Square(dblLatitude - .DeclTopo))
			ElseIf dblY <= -1 Then
				dblPi = 180
			Else
				dblPi = acosD(dblY)
			End If

			' Topocentric distance
			.DistanceTopo = Sqrt(Square(.DistanceGeo) + Square(dblE * 6378.14) - 2 * .DistanceGeo * dblE * 6378.14 * cosD(dblPi))
		End With

		' 3. Calculate refracted altitude
		Call frmWeather.GetWeatherNow(dblFix, udtWeatherNow, blnValid)
		If Not blnValid Then Exit Sub

		' Convert to apparent value for use by program
		With udtBody
			' Refract sets RefrValid False and returns 0 when the body is too far below the
			' horizon, so AltRefr then equals AltTopo.
			dblUDash = Refract(.AltTopo, True, udtWeatherNow, .RefrValid, blnValid)
			If Not blnValid Then Exit Sub

			If dblUDash = 90 Then
				.AltRefr = -90
			Else
				.AltRefr = .AltTopo + Refract(.AltTopo, True, udtWeatherNow, .RefrValid, blnValid)
				If Not blnValid Then Exit Sub
			End If
		End With

		' Simplifying checks
		If udtBody.RAGeo < 0 Or udtBody.RAGeo >= 360 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.RAGeo: " & CStr(udtBody.RAGeo))
		If udtBody.DeclGeo < -90 Or udtBody.DeclGeo > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.DeclGeo: " & CStr(udtBody.DeclGeo))
		If udtBody.HourAngGeo <= -180 Or udtBody.HourAngGeo > 180 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.HourAngGeo: " & CStr(udtBody.HourAngGeo))
		If udtBody.AzGeo < 0 Or udtBody.AzGeo >= 360 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.AzGeo: " & CStr(udtBody.AzGeo))
		If udtBody.AltGeo < -90 Or udtBody.AltGeo > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.AltGeo: " & CStr(udtBody.AltGeo))

		If udtBody.HourAngTopo <= -180 Or udtBody.HourAngTopo > 180 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.HourAngTopo: " & CStr(udtBody.HourAngTopo))
		If udtBody.DeclTopo < -90 Or udtBody.DeclTopo > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.DeclTopo: " & CStr(udtBody.DeclTopo))
		If udtBody.RATopo < 0 Or udtBody.RATopo >= 360 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.RATopo: " & CStr(udtBody.RATopo))
		If udtBody.AzTopo < 0 Or udtBody.AzTopo >= 360 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.AzTopo: " & CStr(udtBody.AzTopo))
		If udtBody.AltTopo < -90 Or udtBody.AltTopo > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.AltTopo: " & CStr(udtBody.AltTopo))

		If udtBody.EclLongTopo < 0 Or udtBody.EclLongTopo >= 360 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.EclLongTopo: " & CStr(udtBody.EclLongTopo))
		If udtBody.EclDeclTopo < -90 Or udtBody.EclDeclTopo > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.EclDeclTopo: " & CStr(udtBody.EclDeclTopo))
		If udtBody.DistanceTopo <= 0 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.DistanceTopo: " & CStr(udtBody.DistanceTopo))

		If udtBody.AltRefr < -90 Or udtBody.AltRefr > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.ConvCoords", "Invalid udtHBody.AltRefr: " & CStr(udtBody.AltRefr))

		Exit Sub
ErrorHandler:
		' Trap serious errors
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If

	End Sub

	' Uses special refraction values for horizon values
	' which were improved September 2002
	Friend Function Refract(ByRef dblAltitude As Double, ByRef blnToApparent As Boolean, ByRef udtWeatherNow As WeatherNow, ByRef blnRefrValid As Boolean, ByRef blnValid As Boolean) As Double
		'*****************************************************************************************
		' Purpose: Atmospheric refraction of a body at a given altitude
		'
		' Parameters: dblAltitude. Altitude in degrees.
		'   blnToApparent. True for a true altitude, False for an apparent altitude.
		'   udtWeatherNow. Pressure and temperature used to correct the refraction.
		'   blnRefrValid. False where the body is too far below the horizon for a value.
		'
		' Algorithm: Above 4 degrees a closed formula is used; near the horizon a spline
		'   through tabulated values; further below a quadratic. Apparent altitudes are
		'   handled by iteration.
		'
		' Returns: Refract. Refraction in degrees.
		'*****************************************************************************************

		' Prepare for error
		On Error GoTo ErrorHandler
		blnValid = True

		If dblAltitude < -90 Or dblAltitude > 90 Then Call Err.Raise(vbObjectError + 1, "cHBody.Refract", "Error in dlbAltitude: " & CStr(dblAltitude))

		Dim cReadResource As New clsReadResource
		Dim cSky As New clsSky
		Dim astrRefract() As String
		Dim intNRefract As Integer
		Dim dblAltErr As Double

		Dim i As Short

		Dim sintIndex As Integer

		' Initialise modular variable containing second derivatives used in splint
		' dblRefR2(i) contains the second derivatives of the function dblRefR(i)
		' with respect to dblRefA(i)
		' Only used ONCE as useful only in low region
		If dblAltitude < 5 And Not blnRefractRead Then
			ReDim astrRefract(0)
			Call cReadResource.ReadResource(My.Resources.Refract, astrRefract, intNRefract, "_"c, "'"c, True, ","c)
			' The resource is a flat list of 16 pairs, altitude then refraction, so entries 0 to
			' 31 are used.
			sintIndex = -1
			For i = 0 To 15
				' First number after initialisation
				sintIndex = sintIndex + 1
				If sintIndex >= intNRefract Then Call Err.Raise(vbObjectError + 1, "cHBody.Refract", "Error in Refract file: File truncated at entry: " & CStr(sintIndex - 1))
				' A bad value raises vbObjectError + 2, which ends the program. A short file
				' raises vbObjectError + 1, which only clears blnValid.
				If Not (GetValue(astrRefract(sintIndex), "Double", -5, 5, True, True)) Then _
				  Call Err.Raise(vbObjectError + 2, "cHBody.Refract", "Error in refract reading near horizon refraction values")
				dblRefA(i) = CDbl(astrRefract(sintIndex))

				' Second number after initialisation
				sintIndex = sintIndex + 1
				If sintIndex >= intNRefract Then Call Err.Raise(vbObjectError + 1, "cHBody.Refract", "Error in Refract file: File truncated at entry: " & CStr(sintIndex - 1))
				If Not (GetValue(astrRefract(sintIndex), "Double", 0, 5, True, True)) Then _
				  Call Err.Raise(vbObjectError + 2, "cHBody.Refract", "Error in refract reading near horizon refraction values")
				dblRefR(i) = CDbl(astrRefract(sintIndex))
			Next

			' Get rid of large array
			ReDim astrRefract(-1)		' Use -1 to emphasize should have zero elements

			' Calculate second derivatives
			Call cSky.spline(dblRefA, dblRefR, dblRefR2, 16)
			' Save, only ever has to be read once in program lifetime
			blnRefractRead = True
		End If

		blnRefrValid = True
		If blnToApparent Then
			' Convert true altitude to apparent.
			If dblAltitude >= 4 Then
				' Closed formula in arcminutes, divided by 60 to give degrees. At 10 degrees it
				' gives about 5.41 arcminutes before the scale factors.
				Refract = (1.02) / tanD(dblAltitude + 10.3 / (dblAltitude + 5.11)) / 60 * 283.15 / 273.15
			ElseIf dblAltitude < -1.626 - 1.1 * System.Math.Sqrt(Abs(udtLocation.dblHeight) / 1000) Or dblAltitude < -6 Then
				blnRefrValid = False
				Refract = 0
			ElseIf dblAltitude <= -3.5 Then
				Refract = 4.08 * dblAltitude + 0.8166 * Square(dblAltitude)
			End If

			If blnRefrValid And dblAltitude < 4.829444444 And dblAltitude > -4.1366 Then
				dblAltErr = cSky.splint(dblRefA, dblRefR, dblRefR2, 16, dblAltitude)
				If dblAltitude < -3.5 Then
					' Between -4.1366 and -3.5 the spline and the quadratic are blended linearly
					' over a width of 0.6366, so there is no step at the join; at -3.8183 each
					' gets weight 0.5.
					Refract = dblAltErr * (dblAltitude + 4.1366) / 0.6366 + Refract * (-3.5 - dblAltitude) / 0.6366
				ElseIf dblAltitude < 4 Then
					Refract = dblAltErr
				Else
					' Between 4 and 4.829444444 the spline fades into the closed formula over a
					' width of 0.829444444; at 4.4147 each has weight 0.5.
					Refract = dblAltErr * (4.829444444 - dblAltitude) / 0.829444444 + Refract * (dblAltitude - 4) / 0.829444444
				End If
			End If

			If blnRefrValid Then
				' Scales by pressure against 1013.25 hPa and by 273.15 / (273.15 + temperature in
				' Celsius). At 1013.25 hPa and 0 C the factor is 1.
				Refract = Refract * udtWeatherNow.dblPressure / 1013.25 * 273.15 / (273.15 + udtWeatherNow.dblTemperature)
			End If
		Else
			' Convert apparent altitude to true.
			Dim dblXP As Double, dblXN As Double
			dblXP = 0
			dblXN = 1
			blnRefrValid = True
			' Apparent to true by fixed-point iteration: R = refraction at (apparent - R),
			' repeated until R changes by no more than 0.00001 degree, or until the altitude falls
			' below the visible limit.
			Do While (dblXN > 0.00001 And blnRefrValid)
				' The blnRefrValid passed in is the one the loop tests, so a shifted altitude
				' below the limit ends the iteration, and the result is then set to 0.
				Refract = Me.Refract(dblAltitude - dblXP, True, udtWeatherNow, blnRefrValid, blnValid)
				If Not blnValid Then Exit Function
				dblXN = Abs(Refract - dblXP)
				dblXP = Refract
			Loop

			If Not blnRefrValid Then Refract = 0
		End If

		Exit Function
ErrorHandler:
		' Trap serious errors
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		ElseIf Err.Number = vbObjectError + 2 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description & vbNewLine & "Sorry cannot continue")
			End
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function


	Public Function EveningSight(ByRef strHBody As String, ByRef lngFix As Integer, ByRef blnValid As Boolean) As Boolean
		'*****************************************************************************************
		' Purpose: Whether star before or after meridian passage of sun
		'*****************************************************************************************
		Dim cSun As New clsSun
		Dim dblFix As Double, udtBody As HBody, udtSun As HBody

		' Prepare for error
		On Error GoTo ErrorHandler
		blnValid = True

		' First, get time of meridian passage of sun
		Call Me.Meridian("Sun", lngFix, 0, dblFix, blnValid, 0)
		If Not blnValid Then Exit Function

		' Get star at that time
		Call TrueHBody(strHBody, dblFix, udtBody, blnValid)
		If Not blnValid Then Exit Function

		' Get sun at that time
		Call Me.TrueHBody("Sun", dblFix, udtSun, blnValid)
		If Not blnValid Then Exit Function

		' True when the body lies east of the Sun by less than 180 degrees in longitude. With the
		' body at 100 and the Sun at 350, FracCirc(-250) = 110 gives True.
		EveningSight = (FracCirc(udtBody.EclLong - udtSun.EclLong) < 180)

		Exit Function

ErrorHandler:
		' Trap serious errors
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If
	End Function

	Friend Function ValidstrHBody(ByRef strHBody As String) As Boolean
		Dim sintIndex As Short

		ValidstrHBody = True
		' Star information is only held in memory as and when required
		If Not blnStarRead Then
			Call Me.ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
			blnStarRead = True
		End If

		If strHBody <> "Sun" And strHBody <> "Moon" And strHBody <> "Mercury" And strHBody <> "Venus" And strHBody <> "Mars" And strHBody <> "Jupiter" And strHBody <> "Saturn" Then
			' Only star values remaining
			sintIndex = 0
			' This is a linear search on each star's first name. It stops at the last entry, which
			' is then tested on its own.
			Do While sintIndex < intNStars - 1 And strHBody <> udtStar(sintIndex).strName(0)
				sintIndex = CShort(sintIndex + 1)
			Loop
			If sintIndex = intNStars - 1 And strHBody <> udtStar(intNStars - 1).strName(0) Then ValidstrHBody = False
		End If
	End Function
End Class
