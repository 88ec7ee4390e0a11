' Reports the moon-sighting criterion for the current date and time of this partial clsMoon.
' SetCriterion fills a CriterionOptions record, either from the stored udtCriterion or from a
' fixed preset chosen by intType. CriterionText calls SetCriterion on a fresh local record and
' passes it to Criterion. It then joins localized text from strTexts (base index plus intLanguage)
' with values formatted to lngPrecision, adding extra sections by criterion type. IsUp turns
' rise/set flags into a sign, and strAngleHalfDeg writes an angle to the nearest half degree in
' the order intLanguage selects.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class clsMoon

#Region "Interface output"

    ''' <summary>
    ''' Always sets blnValid to True first, so it reads False only when intType has no case. Type 0
    ''' copies every field of the stored udtCriterion, and types 1 to 7 load fixed presets. Types 4
    ''' and 6 load identical field values. An unknown type raises a custom error that the handler
    ''' turns into a message box.
    ''' </summary>
    Friend Sub SetCriterion(ByRef udtMyCriterion As Main.CriterionOptions, _
        ByRef blnValid As Boolean, Optional ByRef blnOverride As Boolean = False)

        On Error GoTo ErrorHandler

        blnValid = True

        'Entscheidungstyp kopieren
        If Not blnOverride Then
            ' Without blnOverride the stored type always wins. With it, the caller's own intType
            ' picks the preset; for example, intType = 3 with blnOverride True yields dblWhen 20
            ' whatever udtCriterion holds.
            udtMyCriterion.intType = udtCriterion.intType
        End If

        Select Case udtMyCriterion.intType

            Case 0 'Vorgabe des Benutzers
                udtMyCriterion.dblWhen = udtCriterion.dblWhen
                udtMyCriterion.intBrightness = udtCriterion.intBrightness
                udtMyCriterion.intDarkness = udtCriterion.intDarkness
                udtMyCriterion.intMeasFrom = udtCriterion.intMeasFrom
                udtMyCriterion.intMeasTo = udtCriterion.intMeasTo
                udtMyCriterion.intWhen = udtCriterion.intWhen

            Case 1
                udtMyCriterion.dblWhen = 0.6
                udtMyCriterion.intBrightness = 6
                udtMyCriterion.intDarkness = 3
                udtMyCriterion.intMeasFrom = 1
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 2

            Case 2
                udtMyCriterion.dblWhen = 0.6
                udtMyCriterion.intBrightness = 3
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 3
                udtMyCriterion.intMeasTo = 2
                udtMyCriterion.intWhen = 2

            Case 3
                udtMyCriterion.dblWhen = 20
                udtMyCriterion.intBrightness = 1
                udtMyCriterion.intDarkness = 1
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 1

            Case 4 'krit. Sehdingungen Schaub
                udtMyCriterion.dblWhen = 0
                udtMyCriterion.intBrightness = 2
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 0

            Case 5
                ' Evaluates in floating point to about 0.444.
                udtMyCriterion.dblWhen = 8 / 18
                udtMyCriterion.intBrightness = 3
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 2
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 3

            Case 6 'krit. Sehdingungen Schaefer
                udtMyCriterion.dblWhen = 0
                udtMyCriterion.intBrightness = 2
                udtMyCriterion.intDarkness = 2
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 0

            Case 7 'krit. Sehdingungen Schaefer berechnet
                udtMyCriterion.dblWhen = 0
                udtMyCriterion.intBrightness = 4
                udtMyCriterion.intDarkness = 0
                udtMyCriterion.intMeasFrom = 0
                udtMyCriterion.intMeasTo = 0
                udtMyCriterion.intWhen = 1

            Case Else
                Err.Raise(vbObjectError + 512 + 15, "cMoon.SetCriterion", _
                 "udtCriterion.intType not valid: " & CStr(udtCriterion.intType))

        End Select

        Exit Sub

ErrorHandler:

        ' The offset vbObjectError + 512 + 15 tells this routine's own invalid-type error apart
        ' from errors coming from anywhere else.
        If Err.Number = vbObjectError + 512 + 15 Then 'Error raised by the "Else" statement above.
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False

            'Error raised by a sub or function
        Else
            Debug.Print(VB6.TabLayout(CStr(Err.Number), Err.Description))
            ' Any other error is printed to the debug output and raised again to the caller with
            ' the same number.
            Err.Raise(Err.Number)
        End If

    End Sub

#End Region

#Region "Text"
    ''' <summary>
    ''' Builds a multi-line report. It converts dblDate + dblTime to a day number, loads the stored
    ''' criterion, runs Criterion, and then appends sections whose wording depends on intDarkness,
    ''' intBrightness and intType.
    ''' </summary>
    Friend Function CriterionText() As String

        'Translate object to text.
        Dim dblVMagMoon As Double, dblDT As Double, _
            blnNeverSets As Boolean, blnNeverRises As Boolean, blnEvening As Boolean, _
            trueSun As Main.HBody, trueHMoon As Main.HBody, dblSeit As Double, _
            dblMAlt As Double, dblQ As Double, dblTimeSet As Double, dblW As Double

        Dim oHBody As New clsHBody

        Dim strTextTemp As String

        ' Holds 13 Schaub magnitude limits for arcs 0 to 60 degrees in 5-degree steps, filled only
        ' for type 4.
        Dim Altitude(0 To 12) As Double

        'Temporary variables
        Dim dblTemp As Double, dblInterp As Double, intI As Short, _
        dblVMagSun As Double, dblMoonRise As Double, _
        dblIllum As Double, dblAzMoonRise As Object, _
        dblXValues(2) As Double

        'Criterion
        Dim udtLimitValue As Main.CriterionOptions

        'Variables for local use only
        Dim intJD As Integer, intT As Short, intHourAngle As Short, _
        blnValid As Boolean

        'Convert from date and time to JD
        intJD = frmDate.ToLngDate(dblDate + dblTime, blnValid)

        'Is the moon up?
        blnEvening = oHBody.EveningSight("Moon", intJD, blnValid)

        strTextTemp = ""
        ' Without override, udtLimitValue takes the stored type. If that type is invalid, a
        ' message box appears but the text is still built.
        SetCriterion(udtLimitValue, blnValid)

        'Calculate data for moon
        Criterion(intJD, dblSeit, intT, intHourAngle, _
            dblIllum, udtLimitValue, dblQ, _
            dblDT, dblVMagSun, blnValid, dblMAlt, dblVMagMoon)

        ' A value of 1 or -1 each adds its own line; 0 adds nothing. The same holds for
        ' intHourAngle below.
        If intT = 1 Then
            ' Each message sits at a base index, and intLanguage is added to it. Bases step by
            ' two, so each message has two consecutive language entries.
            strTextTemp = strTexts(626 + intLanguage) & vbCrLf
        ElseIf intT = -1 Then
            strTextTemp = strTexts(628 + intLanguage) & vbCrLf
        End If

        If intHourAngle = 1 Then
            strTextTemp = strTextTemp & strTexts(630 + intLanguage) & vbCrLf
        ElseIf intHourAngle = -1 Then
            strTextTemp = strTextTemp & strTexts(632 + intLanguage) & vbCrLf
        End If

        'Darkness of the sky
        Select Case udtLimitValue.intDarkness
            ' The sky-darkness line depends on intDarkness. Case 0 writes dblSeit / 60 as a time,
            ' cases 1 and 2 write it as an angle, and case 3 writes Exp(-dblSeit) as a luminance.
            ' For example, dblSeit = 2 prints about 0.135 cd/m^2. Any other value adds no line.
            Case 0
                strTextTemp = strTextTemp & strTexts(634 + intLanguage) & _
                " " & WriteDMSTime(dblSeit / 60) & vbCrLf

            Case 1
                strTextTemp = strTextTemp & strTexts(636 + intLanguage) & _
                " " & strAngle(dblSeit, CBool(CShort(lngPrecision)), 0) & vbCrLf

            Case 2
                strTextTemp = strTextTemp & strTexts(638 + intLanguage) & _
                " " & strAngle(dblSeit, CBool(CShort(lngPrecision)), 0) & vbCrLf

            Case 3
                strTextTemp = strTextTemp & strTexts(640 + intLanguage) & _
                " " & VB6.Format(Math.Exp(-dblSeit), _
                strFormat(CShort(lngPrecision + 1))) & " cd/m^2" & vbCrLf
        End Select

        'Brightness and symmetry of the hours surounding the sun
        Select Case udtLimitValue.intBrightness

            ' The brightness line depends on intBrightness. Case 3 divides dblIllum by 60, and
            ' case 4 prints a percentage. Case 6 prints -(ln dblIllum)^4, so dblIllum = e prints
            ' -1. Value 5 and any other value add nothing.
            Case 0 'unbeleuchtet (er ist unbeleuchtet vor allem, wenn er über 90Grad Abstand hat)
                strTextTemp = strTextTemp & strTexts(642 + intLanguage) & _
                 " " & WriteDMSTime(dblIllum)

            Case 1 'dunkel
                strTextTemp = strTextTemp & strTexts(644 + intLanguage) & _
                    " " & strAngle(dblIllum, CBool(CShort(lngPrecision)), 0)

            Case 2 'grau
                strTextTemp = strTextTemp & strTexts(646 + intLanguage) & _
                    " " & strAngle(dblIllum, CBool(CShort(lngPrecision)), 0)

            Case 3 'hell
                strTextTemp = strTextTemp & strTexts(648 + intLanguage) & _
                " " & strAngle(dblIllum / 60, CBool(CShort(lngPrecision)), 0)

            Case 4
                strTextTemp = strTextTemp & strTexts(650 + intLanguage) & _
                    " " & VB6.Format(dblIllum, strFormat(CShort(lngPrecision + 2))) & "%"

            Case 6
                strTextTemp = strTextTemp & strTexts(652 + intLanguage) & _
                    " " & VB6.Format(-Square(Square(Math.Log(dblIllum))), _
                    strFormat(CShort(lngPrecision + 1)))
        End Select

        'q criterion of Yallop /for Schaub look below
        strTextTemp = strTextTemp & vbCrLf & strTexts(654 + intLanguage) & _
            " " & VB6.Format(dblQ, strFormat(CShort(lngPrecision + 1)))

        'Sensibility measurement
        If udtLimitValue.intType = 3 Then
            ' For type 3 the angle shown is the sum of dblIllum and dblSeit.
            strTextTemp = strTextTemp & vbCrLf & strTexts(656 + intLanguage) & _
             " " & strAngle(dblIllum + dblSeit, CBool(CShort(lngPrecision)), 0)
        End If

        'Criterion of Schaub, Schaefer, Yallop must be determined
        If udtLimitValue.intType = 5 Then
            ' Type 5 labels dblDT with text 658, and every other type labels the same value with
            ' text 660.
            strTextTemp = strTextTemp & vbCrLf & strTexts(658 + intLanguage) & _
             " " & VB6.Format(dblDT, strFormat(CShort(lngPrecision + 1)))
        Else
            strTextTemp = strTextTemp & vbCrLf & strTexts(660 + intLanguage) & _
             " " & VB6.Format(dblDT, strFormat(CShort(lngPrecision + 1)))
        End If

        'le lever le coucher, solnechnyi voshod i zakat
        If Not blnNeverRises And Not blnNeverSets Then

            ' blnNeverRises and blnNeverSets have not been assigned yet and are still False. So
            ' only dblDT >= 0 decides whether a sun rise or set time is added.
            If dblDT >= 0 Then
                'Moon scheint mindestens kurz nacht
                oHBody.RiseSet("Sun", intJD, blnEvening, dblTimeSet, False, _
                    blnNeverRises, blnNeverSets, blnValid, dblVMagSun, False, 0)
                ' RiseSet stores the event time in dblTimeSet. blnEvening then picks the evening
                ' wording (662) or the morning wording (664).
                If blnEvening Then
                    strTextTemp = strTextTemp & vbCrLf & _
                     strTexts(662 + intLanguage) & " " & _
                    strTime(dblTimeSet, 0, False, False, False, False)
                Else
                    strTextTemp = strTextTemp & vbCrLf & _
                     strTexts(664 + intLanguage) & " " & _
                    strTime(dblTimeSet, 0, False, False, False, False)
                End If
            End If
        End If

        'Gesamthelligkeit der Sichel
        If udtLimitValue.intType = 3 Then
            'Formel von Allison für das Alter hinzugefügt, damit vielleicht auch für den zu nahen Mond
            'gerechnet werden kann.
            strTextTemp = strTextTemp & vbCrLf & strTexts(1232 + intLanguage) & vbCrLf
            ' Type 3 overwrites dblDT, which has already been printed above. Below 9 for dblIllum
            ' it adds only text 1234. Otherwise it uses one of two linear formulas, split at
            ' dblSeit = 13.8575. For example, dblQ = 20 and dblSeit = 10 give (20 - 5.475 - 9.955)
            ' / 6.975, about 0.655.
            If dblIllum < 9 Then
                strTextTemp = strTextTemp & strTexts(1234 + intLanguage)
            ElseIf dblSeit < 13.8575 Then
                'Vor Conjunction
                dblDT = (dblQ - 0.5475 * dblSeit - 9.955) / 6.975
                strTextTemp = strTextTemp & "q: " & VB6.Format(dblDT, strFormat(CShort(lngPrecision + 1)))
            Else
                'nach Conjunction
                dblDT = (dblQ - 9 - 0.4525 * dblIllum) / 6.975
                strTextTemp = strTextTemp & "q: " & VB6.Format(dblDT, strFormat(CShort(lngPrecision + 1)))
            End If
        ElseIf udtLimitValue.intType = 4 Then
            'Beim Kriterium von Schaub muss die Sonne unter dem Horizont stehen
            strTextTemp = strTextTemp & vbCrLf & strTexts(1236 + intLanguage) & vbCrLf

            'Sicherstellen, dass immer aktuellwerte berechnet werden
            oHBody.RiseSet("Sun", intJD, blnEvening, dblTimeSet, False, _
                    blnNeverRises, blnNeverSets, blnValid, 0, False, 0)

            'true place of sun und moon necessary
            Call oHBody.TrueHBody("Sun", dblTimeSet, trueSun, blnValid)
            ' Both bodies are evaluated at the sun event time that RiseSet has just returned.
            Call oHBody.TrueHBody("Moon", dblTimeSet, trueHMoon, blnValid) 'Also für m=1, dabei werden die Winkel nicht berücksichtigt

            ' Moon geocentric altitude minus sun geocentric altitude. This is the value compared
            ' against the Schaub table below.
            dblMoonRise = trueHMoon.AltGeo - trueSun.AltGeo

            dblAzMoonRise = trueSun.AzGeo - trueHMoon.AzGeo
            ' dblW is the azimuth difference after FracCirc2. It is negated for morning sightings,
            ' so its sign follows the side of the event.
            dblW = FracCirc2(dblAzMoonRise)
            If Not blnEvening Then dblW = -dblW

            'List of magnitude limits for various arcs.
            'Helle Hilfslinie (von Schaub):
            Altitude(0) = 10.25 '    0
            ' Altitude(k) is the limit for an arc of 5·k degrees, as the trailing comments show.
            Altitude(1) = 10 '    5
            Altitude(2) = 9.3 '   10
            Altitude(3) = 8 '   15
            Altitude(4) = 6.5 '   20
            Altitude(5) = 5.2 '   25
            Altitude(6) = 4.6 '   30
            Altitude(7) = 4.3 '   35
            Altitude(8) = 4.28 '   40
            Altitude(9) = 4.23 '   45
            Altitude(10) = 4.18 '   50
            Altitude(11) = 4.13 '   55
            Altitude(12) = 4.1 '   60

            ' Arcs of 60 degrees or more use 4.1, the last table entry.
            If Math.Abs(dblW) < 60 Then

                'Find the first tabular magnitude. > arc angle
                intI = CShort(Int(Math.Abs(dblW) / 5 + 0.5) - 1)
                ' intI is Int(|w| / 5 + 0.5) - 1, capped at 10 so that intI + 2 stays within the
                ' table. For example, w = 23 gives 4, w = 58 gives 11 capped to 10, and |w| < 2.5
                ' gives -1.
                If intI > 10 Then intI = 10

                ' When intI is -1, the window Altitude(1), Altitude(0), Altitude(1) mirrors the
                ' table around zero arc. This gives the interpolation a point on both sides of the
                ' smallest arcs.
                If intI = -1 Then
                    dblXValues(0) = Altitude(1)
                    dblXValues(1) = Altitude(0)
                    dblXValues(2) = Altitude(1)
                Else
                    dblXValues(0) = Altitude(intI)
                    dblXValues(1) = Altitude(intI + 1)
                    dblXValues(2) = Altitude(intI + 2)
                End If

                'Interpolate within these values to get an estimated magnitude for this arc.
                dblTemp = Math.Abs(dblW) / 5 - intI
                ' dblTemp is the arc measured in 5-degree steps from the first window point. For w
                ' = 23 it is 4.6 - 4 = 0.6, and for w = 1 it is 0.2 + 1 = 1.2, both on a
                ' three-point window.
                dblInterp = Interp(dblXValues, dblTemp, 3, False)

            Else
                'Match not found in table, being either too short or long.
                dblInterp = 4.1
            End If

            ' The altitude excess over the table limit, scaled by 4.97. For example, an excess of
            ' 10 - 5.8 gives about 0.845.
            dblDT = (dblMoonRise - dblInterp) / 4.97
            strTextTemp = strTextTemp & "q: " & VB6.Format(dblDT, strFormat(CShort(lngPrecision + 1)))
        ElseIf udtLimitValue.intType = 5 Then
            strTextTemp = strTextTemp & vbCrLf & strTexts(1238 + intLanguage) & vbCrLf

            'Schaefer-Approximation
            dblDT = (dblSeit - 11.8371 + dblIllum * _
                (6.3226 - dblIllum * (0.7319 - dblIllum * 0.1018))) / 10

            ' The Schaefer polynomial in dblIllum is added to dblSeit - 11.8371 and divided by 10.
            ' For example, dblSeit = 12 and dblIllum = 1 give (0.1629 + 5.6925) / 10, about 0.586.
            strTextTemp = strTextTemp & "q: " & _
                VB6.Format(dblDT, strFormat(CShort(lngPrecision + 2)))

            'Limit of visibility of Schaefer, alternative criterion
        ElseIf udtLimitValue.intType = 7 Then

            'Die Funktion Schaefer in der Berechnung enthält d - 11,8371 + a (6,3226 - a (0,7319 - a * 0,1018))
            'deshalb diese Näherung.

            strTextTemp = strTextTemp & vbCrLf & strTexts(1240 + intLanguage)
            ' Type 7 reports dblMAlt as a percentage and dblVMagMoon, using the values left after
            ' the Criterion call.
            strTextTemp = strTextTemp & vbCrLf & strTexts(1242 + intLanguage) & VB6.Format(dblMAlt, strFormat(CShort(lngPrecision + 2))) & "%"

            strTextTemp = strTextTemp & vbCrLf & strTexts(1244 + intLanguage) & _
                VB6.Format(dblVMagMoon, strFormat(CShort(lngPrecision))) & _
                    strTexts(1246 + intLanguage)
        End If

        ' When no case matches, the result can be an empty string.
        CriterionText = strTextTemp

    End Function

    ''' <summary>
    ''' blnNeverRises is checked first, so if both flags are set the result is -1. Neither argument
    ''' is changed.
    ''' </summary>
    Public Function IsUp(ByRef blnNeverRises As Boolean, _
                         ByRef blnNeverSets As Boolean) As Short
        'is the body up?
        If blnNeverRises Then
            'probably under the horizon
            Return -1
        ElseIf blnNeverSets Then
            'probably over the horizon all night
            Return 1
        Else
            'probably intersects the horizon
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The sign is dropped. Adding 0.25 and testing whether the fraction is at least 0.5 rounds to
    ''' the nearest half degree. For example, 3.3 becomes 3.55 and gives "3½°", while 3.8 becomes
    ''' 4.05 and gives "4°".
    ''' </summary>
    Public Function strAngleHalfDeg(ByRef dblA As Double) As String
        'Angle rounded to half degrees
        Dim strA As String = CStr(Int(Math.Abs(dblA) + 0.25))

        If Math.Abs(dblA) + 0.25 - Int(Math.Abs(dblA) + 0.25) >= 0.5 Then
            ' Removes the leading zero, so 0.3 gives "½°" instead of "0½°".
            If strA = "0" Then strA = ""
            ' Language 0 appends the symbols and language 1 puts them in front. Any other language
            ' adds no ½ or ° at all.
            Select Case intLanguage
                Case 0
                    strA = strA & "½"
                Case 1
                    strA = "½" & strA
            End Select
        End If

        Select Case intLanguage
            Case 0
                strA = strA & "°"
            Case 1
                strA = "°" & strA
        End Select

        Return strA
    End Function
#End Region

End Class
