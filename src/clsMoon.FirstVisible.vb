' Builds the localized text that says when and how a body first becomes visible near sunset or
' sunrise. The body is the Moon, the Sun or a planet named in strBody, and intMode can instead
' draw a probability curve or scan Moon events around a date. In mode 0, clsHBody.Visibility gives
' the event time and a window of times in dblArray. RiseSet and TrueHBody then add setting times,
' altitudes and azimuth differences from the Sun and from chosen planets, all turned into strings
' and assembled from strTexts. Shared state read includes intLanguage, strTexts, udtGraph,
' udtObserver, udtLocation and the frmGraph window, whose visibility this function switches.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsMoon
    ''' <summary>
    ''' Every argument is ByRef. blnValid is set to True on entry, and once a callee leaves it False
    ''' the function returns at once with whatever text has been built so far. intMode 0 returns the
    ''' visibility text, 1 only draws a probability curve, 2 scans Moon events, and any other value
    ''' raises an error. blnByCriterion makes the photopic value, rather than a probability-derived
    ''' value, choose the brightness wording.
    ''' </summary>
    Friend Function FirstVisible( _
    ByRef strBody As String, _
    ByRef dblFix As Double, _
    ByRef blnTopo As Boolean, _
    ByRef blnPhotometric As Boolean, _
    ByRef blnValid As Boolean, _
    Optional ByRef intMode As Short = 0, _
    Optional ByRef blnByCriterion As Boolean = False _
    ) As String

        Dim blnFull As Boolean, blnCrescent As Boolean
        Dim blnRising As Boolean, blnVisible As Boolean, blnNewMoon As Boolean
        Dim dblMoonset As Double            'Moonset time
        Dim dblMeanProbability As Double    'Probability of sighting
        Dim dblSunset As Double             'Sunset time
        Dim dblPhotopic As Double
        Dim lngDate As Integer
        ' udtBody first holds the body at the event time dblArray(0). It is refilled later at the
        ' second sunset time, so reads after that point see a different position.
        Dim udtBody As Main.HBody
        Dim udtPlanetBody As Main.HBody
        Dim blnLuminary As Boolean

        Dim sunNewMoon As New clsSun()
        ' Only udtBodies(0) is used; it holds the Sun at sunset for the azimuth comparison with
        ' the body.
        Dim udtBodies(1) As Main.HBody

        Dim dblAzTopo As Double             'Difference from the Moon
        Dim dblFraction As Double
        Dim dblTime As Double               'Lag time, in minutes
        Dim dblProbability As Double
        ' Index 0 is the event time and indices 1 to 3 bound the periods listed in strTimes. All
        ' are day values passed to strTime or used as day numbers.
        Dim dblArray(5) As Double
        Dim udtSky As New clsSky()
        Dim udtPlanet As New clsPlanet()
        Dim udtHHz As New clsHBody()
        Dim strEventTime As String
        Dim intScanCode As Short
        ' Slot 1 is the event time in short form and slots 2 to 4 hold window bounds. intScanCode
        ' always names the last slot written.
        Dim strTimes(4) As String
        ' In these parallel arrays slot 1 compares the main body with the Sun or horizon, slot 2
        ' is Mercury, 3 Venus and 5 Jupiter, each relative to the body.
        Dim strAltRefr(5) As String         'Difference in refracted altitude from the Moon
        Dim strAltPhys(5) As String
        Dim strLabel(5) As String
        Dim strAzTopoSun(5) As String       'Difference in topocentric azimuth from the Moon
        Dim strPlus(5) As String
        Dim strBehind(5) As String
        Dim strElements As String
        Dim strProbability As String
        Dim strSubFull As String
        Dim strY28 As String

        Dim blnGraph As Boolean = False
        blnValid = True
        ' An exit before any heading is set returns this empty string; later exits return the
        ' partial text.
        FirstVisible = ""
        strSubFull = ""

        Select Case intMode

            'Visibility output
            Case 0

                ' The Sun and the Moon get fixed strTexts phrasing below, while other bodies go
                ' through UnTranslateHBody and strLanguage.
                blnLuminary = (strBody = "Moon" Or strBody = "Sun")

                'Calculate parameters for use in estimating the time of first visibility
                strY28 = ""
                ' blnRising, dblPhotopic, dblArray, blnFull, blnCrescent, dblMeanProbability and
                ' blnVisible are not set anywhere else before they are read below. So every branch
                ' of this mode depends on what this call leaves in them. blnValid is shared by
                ' ToLngDate and Visibility, so a failure in either ends the function at the check
                ' that follows.
                udtHHz.Visibility( _
                strBody, _
                frmDate.ToLngDate(dblFix, blnValid), _
                blnRising, _
                dblPhotopic, _
                dblArray, _
                blnFull, _
                blnCrescent, _
                dblMeanProbability, _
                blnValid, _
                blnTopo, _
                blnPhotometric, _
                blnVisible, _
                blnByCriterion, _
                False)

                ' When blnVisible comes back True, dblFix replaces the computed event time, so
                ' strEventTime and the day number given to RiseSet use the input time.
                If blnVisible Then
                    dblArray(0) = dblFix
                End If

                If Not blnValid Then
                    Exit Function
                Else
                    ' The graph is shown, or redrawn through its resize handler if already open,
                    ' before any text is built; the block at the end of this case may hide it
                    ' again.
                    If Not frmGraph.Visible Then frmGraph.Show() Else frmGraph.frmGraph_Resize(Nothing, New EventArgs())
                End If

                'Time
                If blnRising And intLanguage = 1 Then
                    ' For language 1 with a rising event, the displayed time moves 0.25 day (6
                    ' hours) earlier. Only strEventTime is shifted; strTimes(1) below uses the
                    ' unshifted dblArray(0).
                    strEventTime = Main.strTime((dblArray(0) - 0.25), strY28, True, False, True, True)
                Else
                    strEventTime = Main.strTime(dblArray(0), strY28, True, False, True, True)
                End If

                ' The heading depends on the body. In graph mode the Moon gets a rising or setting
                ' phrase, and otherwise a phrase with the event time and strTexts(1124). The Sun
                ' gets one fixed phrase, and any other body starts with what UnTranslateHBody
                ' returns for strBody.
                If strBody = "Moon" Then
                    If udtGraph.blnMode Then
                        If blnRising Then
                            ' Every strTexts lookup adds intLanguage to an even base index, so
                            ' each message is a pair of adjacent entries and the language picks
                            ' one of them.
                            FirstVisible = strTexts(964 + intLanguage)
                        Else
                            FirstVisible = strTexts(966 + intLanguage)
                        End If
                    Else
                        FirstVisible = strTexts(968 + intLanguage) & strEventTime & vbCrLf & vbCrLf & strTexts(1124 + intLanguage)
                    End If
                ElseIf strBody = "Sun" Then
                    FirstVisible = strTexts(970 + intLanguage)
                Else
                    FirstVisible = frmMain.UnTranslateHBody(strBody)
                End If

                'Important elements
                udtHHz.RiseSet( _
                strBody, _
                CInt(Int(dblArray(0))), _
                True, _
                dblMoonset, _
                True, _
                blnVisible, _
                blnNewMoon, _
                blnValid, _
                0#, _
                False, _
                0#)
                ' strTimes(1) formats the same event time as strEventTime but with different
                ' strTime flags. It is the "at" time used in the body and planet paragraphs.
                strTimes(1) = strTime(dblArray(0), strY28, False, True, True, False)

                ' intScanCode stays 1 for crescents, so the later closing paragraphs that need
                ' intScanCode > 1 appear only for non-crescent results.
                intScanCode = 1

                ' blnVisible is tested as it stands after the RiseSet call. When it is True, the
                ' function returns only the heading plus a visible-now sentence, without writing
                ' Output.txt.
                If blnVisible Then
                    If strBody = "Sun" Then
                        FirstVisible = FirstVisible & strTexts(974 + intLanguage) & strEventTime & "."
                    Else
                        FirstVisible = FirstVisible & strTexts(972 + intLanguage) & strEventTime & "."
                    End If
                    Exit Function
                End If

                If Not blnCrescent Then
                    ' When dblArray(2) does not come after dblArray(1), only dblArray(3) is
                    ' reported. Otherwise both pairs are listed, and the closing time is
                    ' capped at dblMoonset when the body sets (blnNewMoon holds the first
                    ' RiseSet's never-sets flag) and that comes first.
                    If dblArray(2) <= dblArray(1) Then
                        ' Example: dblArray(1) = 0.80 and dblArray(2) = 0.75 skips the first pair.
                        ' strTimes(2) gets dblArray(3), and intScanCode 2 makes it the closing
                        ' time quoted later.
                        intScanCode = 2
                        strTimes(2) = strTime(dblArray(3), strY28, False, True, True, False)
                    Else
                        strTimes(2) = strTime(dblArray(1), strY28, False, True, True, False)
                        strTimes(3) = strTime(dblArray(2), strY28, False, True, True, False)
                        ' Example: dblMoonset 0.82, dblArray(3) 0.85 and blnNewMoon False give
                        ' strTimes(4) from 0.82. With blnNewMoon True, dblArray(3) is used
                        ' whatever dblMoonset is.
                        If dblMoonset < dblArray(3) And Not blnNewMoon Then
                            strTimes(4) = strTime(dblMoonset, strY28, False, True, True, False)
                        Else
                            strTimes(4) = strTime(dblArray(3), strY28, False, True, True, False)
                        End If
                        ' intScanCode 4 points the closing paragraph at strTimes(4) and enables
                        ' the second-window clause.
                        intScanCode = 4
                    End If
                End If

                'Important elements
                udtHHz.RiseSet( _
                strBody, _
                CInt(Int(dblArray(0))), _
                blnRising, _
                dblMoonset, _
                True, _
                blnVisible, _
                blnNewMoon, _
                blnValid, _
                0#, _
                False, _
                0#)

                ' The RiseSet just before this passes blnRising instead of True. The dblMoonset
                ' left after it feeds the lag time dblTime further down, while the cap above has
                ' already used the earlier value.
                udtHHz.TrueHBody( _
                strBody, _
                dblArray(0), _
                udtBody, _
                blnValid)

                If Not blnValid Then Exit Function
                strAltRefr(1) = strAngleHalfDeg(udtBody.AltRefr)

                ' Altitudes below 0, and those below 0.25 degree, get fixed phrases instead of a
                ' Fingers count. So Fingers only receives refracted altitudes of at least 0.25.
                If udtBody.AltRefr < 0 Then
                    strAltPhys(1) = strTexts(976 + intLanguage)
                ElseIf udtBody.AltRefr < 0.25 Then
                    strAltPhys(1) = strTexts(978 + intLanguage)
                Else
                    strAltPhys(1) = Fingers(udtBody.AltRefr, blnValid)
                End If
                If Not blnValid Then Exit Function

                'Sun's topocentric azimuth at sunset
                udtHHz.RiseSet( _
                "Sun", _
                CInt(Int(dblArray(0))), _
                blnRising, _
                dblSunset, _
                True, _
                blnVisible, _
                blnNewMoon, _
                blnValid, _
                0#, _
                False, _
                0#)

                ' The Sun's RiseSet on the same day, with blnRising, supplies dblSunset. The Sun
                ' is then placed at that moment so its azimuth can be compared with the body's at
                ' the event time.
                udtHHz.TrueHBody( _
                "Sun", _
                dblSunset, _
                udtBodies(0), _
                blnValid)

                If Not blnValid Then Exit Function

                ' Sun azimuth minus body azimuth, wrapped into -180..180. Sun 10 and body 350 give
                ' -340, then +20; Sun 300 and body 250 give 50 unchanged.
                dblAzTopo = udtBodies(0).AzTopo - udtBody.AzTopo
                If dblAzTopo > 180 Then
                    dblAzTopo -= 360
                ElseIf dblAzTopo < -180 Then
                    dblAzTopo += 360
                End If

                strAzTopoSun(1) = strAngleHalfDeg(dblAzTopo)
                strPlus(1) = Fingers(Math.Abs(dblAzTopo), blnValid)
                ' A difference under 0.25 degree gets the 980 phrase. Otherwise the sign chooses
                ' 982 for negative or 984 for positive, the side of the Sun relative to the body.
                If Math.Abs(dblAzTopo) < 0.25 Then
                    strBehind(1) = strTexts(980 + intLanguage)
                ElseIf dblAzTopo < 0 Then
                    strBehind(1) = strTexts(982 + intLanguage)
                Else
                    strBehind(1) = strTexts(984 + intLanguage)
                End If

                ' The Mercury, Venus and Jupiter blocks run only for the Moon and only when the
                ' matching udtGraph flag is set. Each fills its own slot with the planet's
                ' altitude and azimuth minus the Moon's, taken at the event time.
                If strBody = "Moon" And udtGraph.blnMercury Then

                    'Mercury
                    udtHHz.TrueHBody( _
                    "Mercury", _
                    dblArray(0), _
                    udtPlanetBody, _
                    blnValid)
                    If Not blnValid Then Exit Function

                    ' dblAzTopo holds an altitude difference here and is then reused for the
                    ' azimuth difference. Under 0.25 degree leaves strLabel empty; otherwise the
                    ' sign picks 986 or 988.
                    dblAzTopo = udtPlanetBody.AltRefr - udtBody.AltRefr
                    strAltRefr(2) = strAngleHalfDeg(dblAzTopo)
                    strAltPhys(2) = Fingers(Math.Abs(dblAzTopo), blnValid)

                    If Math.Abs(dblAzTopo) < 0.25 Then
                        strLabel(2) = ""
                    ElseIf dblAzTopo < 0 Then
                        strLabel(2) = strTexts(986 + intLanguage)
                    Else
                        strLabel(2) = strTexts(988 + intLanguage)
                    End If

                    dblAzTopo = udtPlanetBody.AzTopo - udtBody.AzTopo
                    strAzTopoSun(2) = strAngleHalfDeg(dblAzTopo)
                    strPlus(2) = Fingers(Math.Abs(dblAzTopo), blnValid)
                    If Math.Abs(dblAzTopo) < 0.25 Then
                        strBehind(2) = ""
                    ElseIf dblAzTopo < 0 Then
                        strBehind(2) = strTexts(982 + intLanguage)
                    Else
                        strBehind(2) = strTexts(984 + intLanguage)
                    End If

                End If

                If strBody = "Moon" And udtGraph.blnVenus Then

                    'Venus
                    udtHHz.TrueHBody( _
                    "Venus", _
                    dblArray(0), _
                    udtPlanetBody, _
                    blnValid)

                    If Not blnValid Then Exit Function

                    dblAzTopo = udtPlanetBody.AltRefr - udtBody.AltRefr
                    strAltRefr(3) = strAngleHalfDeg(dblAzTopo)
                    strAltPhys(3) = Fingers(Math.Abs(dblAzTopo), blnValid)
                    If Math.Abs(dblAzTopo) < 0.25 Then
                        strLabel(3) = ""
                    ElseIf dblAzTopo < 0 Then
                        strLabel(3) = strTexts(986 + intLanguage)
                    Else
                        strLabel(3) = strTexts(988 + intLanguage)
                    End If

                    dblAzTopo = udtPlanetBody.AzTopo - udtBody.AzTopo

                    ' Only the upper side is wrapped here: a difference of 200 becomes -160, while
                    ' -200 stays as it is.
                    If dblAzTopo > 180 Then dblAzTopo -= 360

                    strAzTopoSun(3) = strAngleHalfDeg(dblAzTopo)
                    strPlus(3) = Fingers(Math.Abs(dblAzTopo), blnValid)
                    If Math.Abs(dblAzTopo) < 0.25 Then
                        strBehind(3) = ""
                    ElseIf dblAzTopo < 0 Then
                        strBehind(3) = strTexts(982 + intLanguage)
                    Else
                        strBehind(3) = strTexts(984 + intLanguage)
                    End If

                End If

                If strBody = "Moon" And udtGraph.blnJupiter Then

                    'Jupiter
                    udtHHz.TrueHBody( _
                    "Jupiter", _
                    dblArray(0), _
                    udtPlanetBody, _
                    blnValid)
                    If Not blnValid Then Exit Function

                    dblAzTopo = udtPlanetBody.AltRefr - udtBody.AltRefr
                    strAltRefr(5) = strAngleHalfDeg(dblAzTopo)
                    strAltPhys(5) = Fingers(Math.Abs(dblAzTopo), blnValid)
                    If Math.Abs(dblAzTopo) < 0.25 Then
                        strLabel(5) = ""
                    ElseIf dblAzTopo < 0 Then
                        strLabel(5) = strTexts(986 + intLanguage)
                    Else
                        strLabel(5) = strTexts(988 + intLanguage)
                    End If

                    dblAzTopo = udtPlanetBody.AzTopo - udtBody.AzTopo
                    If dblAzTopo > 180 Then dblAzTopo -= 360
                    strAzTopoSun(5) = strAngleHalfDeg(dblAzTopo)
                    strPlus(5) = Fingers(Math.Abs(dblAzTopo), blnValid)
                    If Math.Abs(dblAzTopo) < 0.25 Then
                        strBehind(5) = ""
                    ElseIf dblAzTopo < 0 Then
                        strBehind(5) = strTexts(982 + intLanguage)
                    Else
                        strBehind(5) = strTexts(984 + intLanguage)
                    End If

                End If

                'How bright will it be over the horizon?
                If blnByCriterion Then
                    ' With blnByCriterion the photopic value is used directly. Otherwise the mean
                    ' probability goes through NormInv and is mapped so that results of -1.4 and
                    ' 1.4 become 0 and 1; a result of 0 gives 0.5.
                    dblFraction = dblPhotopic
                Else
                    ' Only the NormInv path can clear blnValid here, so the check sits inside this
                    ' branch.
                    dblFraction = (NormInv(dblMeanProbability, blnValid) + 1.4) / 2.8
                    If Not blnValid Then Exit Function
                End If

                ' Full and crescent each get their own wording. Otherwise dblFraction picks one of
                ' five bands split at 1/3, 2/3, 1 and 4/3: 0.5 selects 1002 and 1.1 selects 1006.
                If blnFull Then
                    strSubFull = strTexts(990 + intLanguage)
                ElseIf blnCrescent Then
                    strSubFull = strTexts(992 + intLanguage)
                    ' Crescent wording: photopic -0.5 adds 994, and -0.2 adds both 994 and 996. A
                    ' value of -0.9, or any case with blnVisible True, replaces the whole phrase
                    ' with 998.
                    If dblPhotopic > -0.68 And Not blnVisible Then
                        strSubFull = strSubFull & strTexts(994 + intLanguage)
                        If dblPhotopic > -0.3 Then strSubFull = strSubFull & strTexts(996 + intLanguage)
                    Else
                        strSubFull = strTexts(998 + intLanguage)
                    End If
                Else
                    If dblFraction < 1 / 3 Then
                        strSubFull = strTexts(1000 + intLanguage)
                    ElseIf dblFraction < 2 / 3 Then
                        strSubFull = strTexts(1002 + intLanguage)
                    ElseIf dblFraction < 1 Then
                        strSubFull = strTexts(1004 + intLanguage)
                    ElseIf dblFraction < 4 / 3 Then
                        strSubFull = strTexts(1006 + intLanguage)
                    Else
                        strSubFull = strTexts(1008 + intLanguage)
                    End If
                End If

                ' Lag in minutes between dblMoonset and dblSunset, with the subtraction order set
                ' by blnRising. Days times 1440: 0.03 day gives 43.2, printed as 43 by the "##0"
                ' format below.
                If blnRising Then
                    dblTime = (dblMoonset - dblSunset) * 1440
                Else
                    dblTime = (dblSunset - dblMoonset) * 1440
                End If

                'Important elements
                udtHHz.RiseSet( _
                "Sun", _
                CInt(Int(dblArray(0))), _
                blnRising, _
                dblSunset, _
                False, _
                blnVisible, _
                blnNewMoon, _
                blnValid, _
                0#, _
                False, _
                0#)

                ' The Sun's RiseSet just before this passes False as its fifth argument, and its
                ' dblSunset replaces the earlier one. The body is then recomputed at that moment,
                ' so udtBody from here on describes this sunset, not dblArray(0). dblTime was
                ' already taken from the earlier sunset.
                udtHHz.TrueHBody( _
                strBody, _
                dblSunset, _
                udtBody, _
                blnValid)

                ' The element line holds 50 × WidthTopo / Radius, then in brackets 50 × (1 −
                ' cosD(ElongationGeo)), both to two decimals, then the lag in whole minutes.
                ' Example: cosD returning 0.9848 gives 0.76 in the brackets.
                strElements = strTexts(1010 + intLanguage) & _
                VB6.Format(50 * udtBody.WidthTopo / udtBody.Radius, "#0.00") & _
                " (" & _
                VB6.Format(50 * (1 - cosD(udtBody.ElongationGeo)), "#0.00") & _
                ")% " & strTexts(1012 + intLanguage) & _
                " " & _
                VB6.Format(dblTime, "##0") & " " & _
                strTexts(1014 + intLanguage)

                ' Precision grows as the probability nears 0 or 1: 0.42 prints as 42%, 0.005 as
                ' 0.5% (one decimal) and 0.0004 as 0.04% (two decimals).
                If dblMeanProbability >= 0.01 And dblMeanProbability <= 0.99 Then
                    strProbability = strTexts(1016 + intLanguage) & _
                    VB6.Format((100 * dblMeanProbability), "##0") & "%"
                ElseIf dblMeanProbability >= 0.001 And dblMeanProbability <= 0.999 Then
                    strProbability = strTexts(1016 + intLanguage) & _
                    VB6.Format((100 * dblMeanProbability), "##0.0") & "%"
                Else
                    strProbability = strTexts(1016 + intLanguage) & _
                    VB6.Format((100 * dblMeanProbability), "##0.00") & "%"
                End If

                If strBody = "Moon" Then
                    Dim blnOverall As Boolean
                    ' blnOverall is saved, set True for the Norm and NormInv calls below, and put
                    ' back after both branches.
                    blnOverall = udtObserver.blnOverall
                    udtObserver.blnOverall = True
                    ' Moon-only combined probability. The second NormInv gets 1/(k × population −
                    ' witnesses + 1), with k 0.000046 when blnWomen is set and 0.000023 otherwise.
                    ' Population 100000 with no witnesses gives 1/3.3 ≈ 0.30, or 1/5.6 ≈ 0.18 with
                    ' blnWomen. That NormInv, times 0.51 and divided by 0.86, is subtracted from
                    ' NormInv of the mean probability before Norm.
                    If udtObserver.blnWomen Then
                        dblProbability = Norm(NormInv(dblMeanProbability, blnValid) - 0.51 * NormInv(1 / (0.000046 * udtObserver.lngPopulation - _
                        udtObserver.lngNWitnesses + 1), blnValid) / 0.86, _
                        blnValid)
                        If Not blnValid Then Exit Function
                    Else
                        dblProbability = Norm(NormInv(dblMeanProbability, blnValid) - 0.51 * NormInv(1 / (0.000023 * udtObserver.lngPopulation - _
                        udtObserver.lngNWitnesses + 1), blnValid) / 0.86, _
                        blnValid)
                        If Not blnValid Then Exit Function
                    End If
                    udtObserver.blnOverall = blnOverall
                    ' The combined figure uses the same three precision bands as the mean
                    ' probability and is appended after it.
                    If dblProbability >= 0.01 And dblProbability <= 0.99 Then
                        strProbability = strProbability & strTexts(1018 + intLanguage) & VB6.Format((100 * dblProbability), "##0") & "%"
                    ElseIf dblProbability >= 0.001 And dblProbability <= 0.999 Then
                        strProbability = strProbability & strTexts(1018 + intLanguage) & VB6.Format((100 * dblProbability), "##0.0") & "%"
                    Else
                        strProbability = strProbability & strTexts(1018 + intLanguage) & VB6.Format((100 * dblProbability), "##0.00") & "%"
                    End If
                End If

                ' Graph mode builds one compact sentence; the Else branch builds the
                ' multi-paragraph text.
                If udtGraph.blnMode Then

                    'Intermediate visibility output
                    If blnFull Then

                        ' Full and crescent compact texts share their wording apart from the
                        ' crescent one, which adds strTimes(1) after the event time.
                        FirstVisible = FirstVisible & strTexts(1020 + intLanguage) & strSubFull & strTexts(1022 + intLanguage) & strEventTime & "."

                    ElseIf blnCrescent Then

                        FirstVisible = FirstVisible & strTexts(1020 + intLanguage) & strSubFull & strTexts(1022 + intLanguage) & strEventTime & strTexts(1024 + intLanguage) & strTimes(1) & "."

                    Else

                        ' Non-crescent compact text gives the event time and the window
                        ' strTimes(1) to strTimes(2), plus strTimes(3) to strTimes(4) when
                        ' intScanCode is 4. It then adds the brightness phrase, dblFraction to one
                        ' decimal (0.5 shows "0.5") and the probability text.
                        FirstVisible = FirstVisible & strTexts(1026 + intLanguage) & strEventTime & strTexts(1028 + intLanguage) & strTimes(1) & strTexts(1030 + intLanguage) & strTimes(2)

                        If intScanCode = 4 Then
                            FirstVisible = FirstVisible & strTexts(1032 + intLanguage) & strTimes(3) & strTexts(1030 + intLanguage) & strTimes(4)
                        End If

                        FirstVisible = FirstVisible & strTexts(1034 + intLanguage) & strSubFull & strTexts(1036 + intLanguage) & VB6.Format(dblFraction, "0.0") & ". " & strProbability & "."

                    End If

                Else

                    'Long visibility output
                    If blnFull Then

                        'Given full Moon
                        FirstVisible = FirstVisible & strTexts(1038 + intLanguage) & strSubFull & strTexts(1022 + intLanguage) & strEventTime & ". " & strElements & "."

                    ElseIf blnCrescent Then

                        'Given crescent Moon
                        FirstVisible = FirstVisible & strTexts(1040 + intLanguage) & strSubFull & strTexts(1022 + intLanguage) & strEventTime & ". "

                        ' The planet-list phrase is chosen from the three udtGraph flags, each
                        ' listed combination mapping to one strTexts entry, and is framed by 1042
                        ' and 1050.
                        If strBody = "Moon" And (udtGraph.blnMercury Or udtGraph.blnVenus Or udtGraph.blnJupiter) Then
                            FirstVisible = FirstVisible & strTexts(1042 + intLanguage)
                            If udtGraph.blnMercury And Not udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(856 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1044 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1046 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(858 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1048 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And Not udtGraph.blnVenus And udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(862 + intLanguage)
                            End If
                            FirstVisible = FirstVisible & strTexts(1050 + intLanguage)
                            If strBody = "Moon" Then
                                FirstVisible = FirstVisible & strTexts(1052 + intLanguage)
                            ElseIf blnLuminary Then
                                FirstVisible = FirstVisible & strTexts(1048 + intLanguage) & strBody & "."
                            Else
                                FirstVisible = FirstVisible & strLanguage(strBody & ".", strBody & ".")
                            End If
                        End If

                        ' The crescent long text continues with strTimes(1) and the element line.
                        ' It then opens a paragraph naming the body and giving its position at
                        ' strTimes(1).
                        FirstVisible = FirstVisible & strTexts(1056 + intLanguage) & strTimes(1) & ". " & strElements & "." & vbCrLf & vbCrLf

                        If strBody = "Moon" Then
                            FirstVisible = FirstVisible & strTexts(1058 + intLanguage)
                        ElseIf blnLuminary Then
                            FirstVisible = FirstVisible & strTexts(1060 + intLanguage) & strBody
                        Else
                            FirstVisible = FirstVisible & strLanguage(strBody, frmMain.UnTranslateHBody(strBody))
                        End If

                        FirstVisible = FirstVisible & strTexts(1062 + intLanguage) & strTimes(1) & ", "

                        'Given different azimuth from Moon's
                        If Not strAzTopoSun(1) = "0°" And Not strAzTopoSun(1) = "°0" Then
                            FirstVisible = FirstVisible & strPlus(1) & " (" & strAzTopoSun(1) & ") "
                        End If

                        ' udtBody.AltRefr here comes from the recomputation at the later sunset,
                        ' so this 0.25 test can disagree with the one that set strAltPhys(1).
                        If blnRising Then
                            If udtBody.AltRefr < 0.25 Then
                                FirstVisible = FirstVisible & strBehind(1) & strTexts(1064 + intLanguage) & strAltPhys(1) & vbCrLf & vbCrLf
                            Else
                                FirstVisible = FirstVisible & strBehind(1) & strTexts(1066 + intLanguage) & strAltPhys(1) & " (" & strAltRefr(1) & strTexts(1068 + intLanguage) & vbCrLf & vbCrLf
                            End If
                        Else
                            If udtBody.AltRefr < 0.25 Then
                                FirstVisible = FirstVisible & strBehind(1) & strTexts(1070 + intLanguage) & strAltPhys(1) & vbCrLf & vbCrLf
                            Else
                                FirstVisible = FirstVisible & strBehind(1) & strTexts(1072 + intLanguage) & strAltPhys(1) & " (" & strAltRefr(1) & strTexts(1068 + intLanguage) & vbCrLf & vbCrLf
                            End If
                        End If

                        ' Each selected planet gets its own paragraph. The azimuth clause is
                        ' dropped when its difference text is "0°", and the altitude clause
                        ' likewise.
                        If strBody = "Moon" Then
                            If udtGraph.blnMercury Then
                                FirstVisible = FirstVisible & strTexts(1074 + intLanguage) & strTimes(1) & strTexts(1076 + intLanguage)
                                If Not strAzTopoSun(2) = "0°" Then
                                    FirstVisible = FirstVisible & strPlus(2) & " (" & strAzTopoSun(2) & ") "
                                End If
                                FirstVisible = FirstVisible & strBehind(2)
                                If Not strAltRefr(2) = "0°" Then
                                    FirstVisible = FirstVisible & strTexts(1078 + intLanguage) & strAltPhys(2) & " (" & strAltRefr(2) & ") " & strLabel(2)
                                End If
                                FirstVisible = FirstVisible & strTexts(1080 + intLanguage) & vbCrLf & vbCrLf
                            End If
                            If udtGraph.blnVenus Then
                                FirstVisible = FirstVisible & strTexts(1082 + intLanguage) & strTimes(1) & strTexts(1076 + intLanguage)
                                If Not strAzTopoSun(3) = "0°" Then
                                    FirstVisible = FirstVisible & strPlus(3) & " (" & strAzTopoSun(3) & ") "
                                End If
                                FirstVisible = FirstVisible & strBehind(3)
                                If Not strAltRefr(3) = "0°" Then
                                    FirstVisible = FirstVisible & strTexts(1078 + intLanguage) & strAltPhys(3) & " (" & strAltRefr(3) & ") " & strLabel(3)
                                End If
                                FirstVisible = FirstVisible & strTexts(1080 + intLanguage) & vbCrLf & vbCrLf
                            End If
                            If udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1084 + intLanguage) & strTimes(1) & strTexts(1076 + intLanguage)
                                If Not strAzTopoSun(5) = "0°" Then
                                    FirstVisible = FirstVisible & strPlus(5) & " (" & strAzTopoSun(5) & ") "
                                End If
                                FirstVisible = FirstVisible & strBehind(5)
                                If Not strAltRefr(5) = "0°" Then
                                    FirstVisible = FirstVisible & strTexts(1078 + intLanguage) & strAltPhys(5) & " (" & strAltRefr(5) & ") " & strLabel(5)
                                End If
                                FirstVisible = FirstVisible & strTexts(1080 + intLanguage) & vbCrLf & vbCrLf
                            End If
                        End If

                        ' Only for intScanCode 2 or 4: a closing paragraph gives the end time
                        ' strTimes(intScanCode). The 1088 phrase is added when blnRising is set
                        ' and dblMoonset comes before dblArray(3).
                        If intScanCode > 1 Then
                            If strBody = "Moon" Then
                                FirstVisible = FirstVisible & strTexts(1058 + intLanguage)
                            ElseIf blnLuminary Then
                                FirstVisible = FirstVisible & strTexts(1060 + intLanguage)
                            Else
                                FirstVisible = FirstVisible & strLanguage(strBody, frmMain.UnTranslateHBody(strBody))
                            End If
                            FirstVisible = FirstVisible & strTexts(1086 + intLanguage)
                            If dblMoonset < dblArray(3) And blnRising Then FirstVisible = FirstVisible & strTexts(1088 + intLanguage)
                            FirstVisible = FirstVisible & strTexts(1090 + intLanguage) & strTimes(intScanCode) & vbCrLf & vbCrLf
                        End If

                        ' The text ends with the sunset time from the second Sun RiseSet, under a
                        ' rising or a setting phrase.
                        If blnRising Then
                            FirstVisible = FirstVisible & strTexts(1092 + intLanguage) & Main.strTime(dblSunset, strY28, False, True, True, False)
                        Else
                            FirstVisible = FirstVisible & strTexts(1094 + intLanguage) & Main.strTime(dblSunset, strY28, False, True, True, False)
                        End If

                    Else

                        ' Non-crescent long text opens with 1096 when dblFraction is below 1/3 and
                        ' 1098 otherwise, then gives the direction strDirection returns for the
                        ' body's azimuth.
                        If dblFraction < 1 / 3 Then
                            FirstVisible = FirstVisible & strTexts(1096 + intLanguage)
                        Else
                            FirstVisible = FirstVisible & strTexts(1098 + intLanguage)
                        End If
                        FirstVisible = FirstVisible & strTexts(1100 + intLanguage)

                        FirstVisible = FirstVisible & strDirection(udtBody.AzTopo)

                        ' Gives the window strTimes(1) to strTimes(2) and the event time.
                        FirstVisible = FirstVisible & strTexts(1102 + intLanguage) & strTimes(1) & strTexts(1078 + intLanguage) & strTimes(2) & strTexts(1104 + intLanguage) & strEventTime & ", "

                        ' When rising, this adds the azimuth count and side relative to the Sun,
                        ' leaving out a count of "0". When setting, the body's own azimuth is
                        ' given instead.
                        If blnRising Then
                            If Not strPlus(1) = "0" Then FirstVisible = FirstVisible & strPlus(1) & " "
                            FirstVisible = FirstVisible & strBehind(1) & strTexts(1106 + intLanguage)
                        Else
                            FirstVisible = FirstVisible & strTexts(1108 + intLanguage) & strAngleHalfDeg(udtBody.AzTopo)
                        End If

                        FirstVisible = FirstVisible & strTexts(1110 + intLanguage) & strAltPhys(1) & strTexts(1112 + intLanguage)

                        If strBody = "Moon" And (udtGraph.blnMercury Or udtGraph.blnVenus Or udtGraph.blnJupiter) Then
                            FirstVisible = FirstVisible & strTexts(1114 + intLanguage)
                            If udtGraph.blnMercury And Not udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(856 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1044 + intLanguage)
                            ElseIf udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1046 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And Not udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(858 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And udtGraph.blnVenus And udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1048 + intLanguage)
                            ElseIf Not udtGraph.blnMercury And Not udtGraph.blnVenus And udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(862 + intLanguage)
                            End If
                            FirstVisible = FirstVisible & strTexts(1116 + intLanguage)
                        End If
                        If strBody = "Moon" Then
                            FirstVisible = FirstVisible & strTexts(1058 + intLanguage)
                        ElseIf blnLuminary Then
                            FirstVisible = FirstVisible & strTexts(1060 + intLanguage)
                        Else
                            FirstVisible = FirstVisible & strLanguage(" " & strBody, frmMain.UnTranslateHBody(strBody))
                        End If
                        ' When strSubFull equals this exact literal, a fixed literal phrase is
                        ' appended in place of strTexts(1038) plus strSubFull. Every other value
                        ' takes the general path.
                        If strSubFull = "לא קשה לראייה" Then
                            FirstVisible = FirstVisible & " לא יהיה קשה לראייה"
                        Else
                            FirstVisible = FirstVisible & strTexts(1038 + intLanguage) & strSubFull
                        End If
                        ' The second window appears only when intScanCode is 4, with the 1088
                        ' phrase under the same rising-and-earlier-set test as the closing
                        ' paragraph.
                        If intScanCode = 4 Then
                            FirstVisible = FirstVisible & strTexts(1120 + intLanguage)
                            If dblMoonset < dblArray(3) And blnRising Then FirstVisible = FirstVisible & strTexts(1088 + intLanguage)
                            FirstVisible = FirstVisible & strTexts(1122 + intLanguage) & strTimes(3) & strTexts(1078 + intLanguage) & strTimes(4)
                        End If
                        ' Then come the element line and the same body, planet and closing
                        ' paragraphs as the crescent text. The one difference is that the body's
                        ' altitude sentence here always includes the refracted altitude.
                        FirstVisible = FirstVisible & ". " & strElements & "." & vbCrLf & vbCrLf
                        If strBody = "Moon" Then
                            FirstVisible = FirstVisible & strTexts(1058 + intLanguage)
                        ElseIf blnLuminary Then
                            FirstVisible = FirstVisible & strTexts(1060 + intLanguage)
                        Else
                            FirstVisible = FirstVisible & strLanguage(strBody, frmMain.UnTranslateHBody(strBody))
                        End If

                        FirstVisible = FirstVisible & strTexts(1062 + intLanguage) & strTimes(1) & ", "

                        'Given different azimuth from Moon's
                        If Not strAzTopoSun(1) = "0°" And Not strAzTopoSun(1) = "°0" Then
                            FirstVisible = FirstVisible & strPlus(1) & " (" & strAzTopoSun(1) & ") "
                        End If

                        If blnRising Then
                            FirstVisible = FirstVisible & strBehind(1) & strTexts(1066 + intLanguage) & strAltPhys(1) & " (" & strAltRefr(1) & strTexts(1068 + intLanguage) & vbCrLf & vbCrLf
                        Else
                            FirstVisible = FirstVisible & strBehind(1) & strTexts(1072 + intLanguage) & strAltPhys(1) & " (" & strAltRefr(1) & strTexts(1068 + intLanguage) & vbCrLf & vbCrLf
                        End If

                        If strBody = "Moon" Then
                            If udtGraph.blnMercury Then
                                FirstVisible = FirstVisible & strTexts(1074 + intLanguage) & strTimes(1) & strTexts(1076 + intLanguage)
                                If Not strAzTopoSun(2) = "0°" Then
                                    FirstVisible = FirstVisible & strPlus(2) & " (" & strAzTopoSun(2) & ") "
                                End If
                                FirstVisible = FirstVisible & strBehind(2)
                                If Not strAltRefr(2) = "0°" Then
                                    FirstVisible = FirstVisible & strTexts(1078 + intLanguage) & strAltPhys(2) & " (" & strAltRefr(2) & ") " & strLabel(2)
                                End If
                                FirstVisible = FirstVisible & strTexts(1080 + intLanguage) & vbCrLf & vbCrLf
                            End If
                            If udtGraph.blnVenus Then
                                FirstVisible = FirstVisible & strTexts(1082 + intLanguage) & strTimes(1) & strTexts(1076 + intLanguage)
                                If Not strAzTopoSun(3) = "0°" Then
                                    FirstVisible = FirstVisible & strPlus(3) & " (" & strAzTopoSun(3) & ") "
                                End If
                                FirstVisible = FirstVisible & strBehind(3)
                                If Not strAltRefr(3) = "0°" Then
                                    FirstVisible = FirstVisible & strTexts(1078 + intLanguage) & strAltPhys(3) & " (" & strAltRefr(3) & ") " & strLabel(3)
                                End If
                                FirstVisible = FirstVisible & strTexts(1080 + intLanguage) & vbCrLf & vbCrLf
                            End If
                            If udtGraph.blnJupiter Then
                                FirstVisible = FirstVisible & strTexts(1084 + intLanguage) & strTimes(1) & strTexts(1076 + intLanguage)
                                If Not strAzTopoSun(5) = "0°" Then
                                    FirstVisible = FirstVisible & strPlus(5) & " (" & strAzTopoSun(5) & ") "
                                End If
                                FirstVisible = FirstVisible & strBehind(5)
                                If Not strAltRefr(5) = "0°" Then
                                    FirstVisible = FirstVisible & strTexts(1078 + intLanguage) & strAltPhys(5) & " (" & strAltRefr(5) & ") " & strLabel(5)
                                End If
                                FirstVisible = FirstVisible & strTexts(1080 + intLanguage) & vbCrLf & vbCrLf
                            End If
                        End If

                        If intScanCode > 1 Then
                            If strBody = "Moon" Then
                                FirstVisible = FirstVisible & strTexts(1058 + intLanguage)
                            ElseIf blnLuminary Then
                                FirstVisible = FirstVisible & strTexts(1060 + intLanguage)
                            Else
                                FirstVisible = FirstVisible & strLanguage(strBody, frmMain.UnTranslateHBody(strBody))
                            End If
                            FirstVisible = FirstVisible & strTexts(1086 + intLanguage)
                            If dblMoonset < dblArray(3) And blnRising Then FirstVisible = FirstVisible & strTexts(1088 + intLanguage)
                            FirstVisible = FirstVisible & strTexts(1090 + intLanguage) & strTimes(intScanCode) & vbCrLf & vbCrLf
                        End If

                        If blnRising Then
                            FirstVisible = FirstVisible & strTexts(1092 + intLanguage) & Main.strTime(dblSunset, strY28, False, True, True, False)
                        Else
                            FirstVisible = FirstVisible & strTexts(1094 + intLanguage) & Main.strTime(dblSunset, strY28, False, True, True, False)
                        End If

                    End If

                End If

                ' Only a completed mode-0 text reaches this point. It is written to Output.txt in
                ' the working directory on file number 1, opened for output so earlier content is
                ' replaced, then closed.
                FileOpen(1, "Output.txt", OpenMode.Output)
                PrintLine(1, FirstVisible)
                FileClose(1)

                'Graphics
                If Not blnFull And (Not blnCrescent Or dblPhotopic > -0.63) And Not blnGraph Then
                    If Not frmGraph.Visible Then frmGraph.Show() Else frmGraph.frmGraph_Resize(Nothing, New EventArgs())
                    blnGraph = True
                ElseIf Not blnGraph Then
                    frmGraph.Hide()
                End If

            'Probability graph
            Case 1
                ' Mode 1 converts dblFix to a day number and leaves the drawing to ProbCurve; the
                ' function returns an empty string.
                lngDate = frmDate.ToLngDate(dblFix, blnValid)
                If Not blnValid Then Exit Function
                ProbCurve(strBody, lngDate)

            Case 2
                Dim dblFix0 As Double, dblLast As Double
                Dim shrDay As Short
                ' Mode 2 computes two Moon events on the date, with the third argument False into
                ' dblFix0 and True into dblLast, each with -1 as the ninth argument.
                lngDate = frmDate.ToLngDate(dblFix, blnValid)
                If Not blnValid Then Exit Function
                udtHHz.RiseSet("Moon", lngDate, False, dblFix0, True, blnVisible, blnNewMoon, blnValid, -1, False, 0)
                If Not blnValid Then Exit Function

                udtHHz.RiseSet("Moon", lngDate, True, dblLast, True, blnVisible, blnNewMoon, blnValid, -1, False, 0)
                If Not blnValid Then Exit Function

                shrDay = 0
                ' The loop steps forward one day at a time, recomputing dblFix0 for lngDate +
                ' shrDay. It runs until dblFix0 is no longer below the date minus longitude/360
                ' minus 0.01752505; a longitude of 90 gives 0.25 day. A failing RiseSet ends the
                ' function.
                Do While dblFix0 < lngDate - udtLocation.dblLongitude / 360 - 0.01752505
                    shrDay += 1S
                    udtHHz.RiseSet("Moon", lngDate + shrDay, False, dblFix0, True, blnVisible, blnNewMoon, blnValid, -1, False, 0)
                    If Not blnValid Then Exit Function
                Loop

                ' blnVisible as left by the last RiseSet decides the outcome. It either returns
                ' strTexts(1118) with the graph hidden, or shows or redraws the graph and returns
                ' an empty string.
                If blnVisible Then
                    FirstVisible = strTexts(1118 + intLanguage)
                    frmGraph.Hide()
                Else
                    If Not frmGraph.Visible Then frmGraph.Show() Else frmGraph.frmGraph_Resize(Nothing, New EventArgs())
                End If

            Case Else
                ' Unknown modes raise a numbered error through Err.Raise instead of returning
                ' text.
                Err.Raise(vbObjectError + 1, "cMoon.FirstVisible", "Invalid intMode: " & CStr(intMode))

        End Select

    End Function

End Class
