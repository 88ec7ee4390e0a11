' Works out when a Sun, Moon, planet or star sighting can be made around day lngFix, and keeps one
' saved result per body in Main.udtVisibilitySave so that repeat calls are answered from that
' store. On a fresh calculation, Meridian and RiseSet first fix a window around the next night.
' The times inside it come from one of three routes: the lunar criterion (udtMoon.Criterion), a
' semi-empirical q-based model, or a photometric probability search through HBProbVis and FindP.
' Each route fills dblT(0..3) with limit times, and then dblT(4) and dblT(5) get the window
' bounds. Callees report failure through blnValid, and each such failure returns at once without
' saving anything.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class clsHBody
    Friend Sub Visibility(ByRef strHBody As String, ByRef lngFix As Integer, ByRef blnEvening As Boolean, _
                    ByRef dblQ As Double, ByRef dblT() As Double, ByRef blnEasy As Boolean, _
                    ByRef blnNotVisible As Boolean, ByRef dblProbVis As Double, ByRef blnValid As Boolean, _
                    Optional ByRef blnTopo As Boolean = False, Optional ByRef blnPhotometric As Boolean = False, _
                    Optional ByRef blnNeverRises As Boolean = False, Optional ByRef blnByCriterion As Boolean = False, _
                    Optional ByRef blnNeverSets As Boolean = False)

        'Calculates visibility parameters, either through simple calculations or use of previously calculated values
        Const cstrWhere As String = "cHBody.Visibility"
        Dim intHB As Short
        Dim dblMerSetPrev As Double
        Dim dblLagFactorNew As Double
        Dim udtSun As New clsSun
        Dim i As Short
        ' Probabilities that match the dblT slots during the photometric search; 0.08 marks the
        ' outer limits and 0.92 the inner ones.
        Dim dblPErr(4) As Double
        Dim dblAlt As Double, dblAz As Double, dblIllumFrac As Double
        Dim dblLunarAlt As Double
        Dim dblLunarIllum As Double
        Dim dblDS As Double
        Dim intHour As Short, intMinute As Short
        Dim dblSunsetAlt As Double
        Dim dblNewMoonAlt As Double
        Dim dblAp As Double
        Dim dblTInvisible As Double
        Dim udtHB(1) As HBody       'Array required to receive return parameters from TrueHBody.
        Dim udtSimpleCriterion As Main.CriterionOptions
        Dim udtMoon As New clsMoon
        Dim intMoon As Short

        On Error GoTo VisibilityErr
        blnValid = True
        Main.blnCancel = False

        ' The step that FindP uses shrinks as Main.intNIntegrals grows, for example 0.02 at 16 and
        ' 0.001 at 128. Any other value raises the trapped error, which ends up as blnValid =
        ' False.
        Select Case Main.intNIntegrals
            Case 16
                dblLagFactorNew = 0.02      'Fraction of day between cluster of four points:: sqrt(sum(x^2)-x^2)/(d*N)
            Case 32
                dblLagFactorNew = 0.01
            Case 64
                dblLagFactorNew = 0.005
            Case 128
                dblLagFactorNew = 0.001
            Case Else
                Err.Raise(vbObjectError + 1, cstrWhere, "intNIntegrals not valid: " & Main.intNIntegrals)
        End Select
        If Not ValidstrHBody(strHBody) Then
            Err.Raise(vbObjectError + 1, cstrWhere, "strHBody not valid: " & strHBody)
        End If

        ' Maps the body to its slot in Main.udtVisibilitySave: Sun 0, Moon 1, planets 2 to 6, and
        ' stars from 7 upward.
        Select Case strHBody
            Case "Moon"
                intMoon = 1
            Case "Sun"
                intMoon = 0
            Case "Mercury"
                intMoon = 2
            Case "Venus"
                intMoon = 3
            Case "Mars"
                intMoon = 4
            Case "Jupiter"
                intMoon = 5
            Case "Saturn"
                intMoon = 6
            Case Else
                intMoon = 7
                ' Slot n holds udtStar(n - 7). The scan ends at the first matching name or at 66,
                ' whichever comes first.
                Do While intMoon < 66 And strHBody <> udtStar(intMoon - 7).strName(0)
                    intMoon = intMoon + 1
                Loop
        End Select

        With Main.udtVisibilitySave(intMoon)
            ' A saved result is reused whenever it has been filled. For the Moon, it must also
            ' have been computed with the same blnTopo and blnPhotometric, because only the Moon's
            ' route depends on those flags.
            If .blnUpdated And (intMoon <> 1 Or (blnTopo = .blnTopo And blnPhotometric = .blnPhotometric)) Then
                For i = 0 To 5
                    dblT(i) = .dblT(i)
                Next i
                dblQ = .dblQ
                blnEasy = .blnEasy
                blnNotVisible = .blnNotVisible
                dblProbVis = .dblProbVis
                blnEvening = .blnNew
                blnPhotometric = .blnPhotometric
                blnNeverRises = .blnNeverRises
                blnNeverSets = .blnNeverSets
            Else
                blnChangedInput = False

                ' The previous meridian transit anchors the choice of which night's rise and set
                ' to use.
                Me.Meridian(strHBody, lngFix, 0, dblMerSetPrev, blnValid, 0)        'Determine previous meridional transit time
                If Not blnValid Then Exit Sub

                'Ensure that rise and set times bracket the calendar date in question and the next site meridian transit
                'if transit is between rise and set then:
                '   lngFix<- lngFix-1
                '    rise before meridian and set after meridian, so lngHRise<- lngHRise-1
                '    If lngHSet-lngHRise>1.8 then recalculate lngHRise for lngFix
                'else
                '   lngFix<- lngFix+1
                '   rise and set times on new night, so lngHRise<- lngHset
                '   If lngHSet-lngHRise>1.8 then recalculate lngHset for lngFix

                intHB = (Int(lngFix - udtLocation.dblLongitude / 360 - dblMerSetPrev) + 1)
                ' Example: lngFix 1000, longitude 90 and previous transit 999.5 give Int(1000 -
                ' 0.25 - 999.5) + 1 = 1, so the first RiseSet calls use day 1001. The False call
                ' fills dblLunarAlt and the True call fills dblIllumFrac; from here on the two act
                ' as the window's start and end.
                Call Me.RiseSet(strHBody, lngFix + intHB, False, dblLunarAlt, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
                If Not blnValid Then Exit Sub
                Call Me.RiseSet(strHBody, lngFix + intHB, True, dblIllumFrac, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
                If Not blnValid Then Exit Sub

                ' If the end does not come after the start, the pair straddles the wrong day. When
                ' their midpoint is after the previous transit, the day shifts back and the start
                ' is recomputed; otherwise the day shifts forward and the end is recomputed.
                If dblIllumFrac <= dblLunarAlt And (dblLunarAlt + dblIllumFrac) / 2 > dblMerSetPrev Then
                    intHB = intHB - 1
                    Call Me.RiseSet(strHBody, lngFix + intHB, False, dblLunarAlt, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
                    If Not blnValid Then Exit Sub
                    ' A gap of more than 1.8 days means the other bound still belongs to another
                    ' night, so it is recomputed for the new day too.
                    If dblIllumFrac - dblLunarAlt > 1.8 Then
                        Call Me.RiseSet(strHBody, lngFix + intHB, True, dblIllumFrac, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
                        If Not blnValid Then Exit Sub
                    End If
                ElseIf dblIllumFrac <= dblLunarAlt And (dblLunarAlt + dblIllumFrac) / 2 <= dblMerSetPrev Then
                    intHB = intHB + 1
                    Call Me.RiseSet(strHBody, lngFix + intHB, True, dblIllumFrac, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
                    If Not blnValid Then Exit Sub
                    If dblIllumFrac - dblLunarAlt > 1.8 Then
                        Call Me.RiseSet(strHBody, lngFix + intHB, False, dblLunarAlt, True, blnNeverRises, blnNeverSets, blnValid, 0, True, 0)
                        If Not blnValid Then Exit Sub
                    End If
                End If

                ' A body that never sets gets a window built from meridian transits instead of
                ' rise and set.
                If blnNeverSets Then
                    If strHBody = "Sun" Then
                        ' For the Sun, the window runs between the Meridian results at offsets
                        ' -180 and +180.
                        Call Me.Meridian(strHBody, lngFix, -180, dblLunarAlt, blnValid, 0)
                        Call Me.Meridian(strHBody, lngFix, 180, dblIllumFrac, blnValid, 0)
                    Else
                        ' For other bodies, the window runs between two solar transits a day
                        ' apart. If the body's midpoint falls after today's solar transit, the
                        ' sighting is in the evening and the window runs forward to the next day's
                        ' transit; otherwise it runs back to the previous day's transit.
                        Call Me.Meridian("Sun", lngFix, 0, dblLunarIllum, blnValid, 0)
                        blnEvening = (dblIllumFrac + dblLunarAlt) / 2 > dblLunarIllum
                        If blnEvening Then
                            dblLunarAlt = dblLunarIllum
                            Call Me.Meridian("Sun", lngFix + 1, 0, dblLunarIllum, blnValid, 0)
                            dblIllumFrac = dblLunarIllum
                        Else
                            dblIllumFrac = dblLunarIllum
                            Call Me.Meridian("Sun", lngFix - 1, 0, dblLunarIllum, blnValid, 0)
                            dblLunarAlt = dblLunarIllum
                        End If
                    End If
                End If

                ' A body that never rises cannot be seen. These values stand unless the q-based
                ' route below overwrites them.
                If blnNeverRises Then
                    blnNotVisible = True
                    blnEasy = False
                    dblProbVis = 0
                End If

                ' The Moon takes one of the two lunar routes unless it never rises or a
                ' photometric result is asked for. Every other case goes to the probability search
                ' further down.
                If Not blnNeverRises And Not blnPhotometric And strHBody = "Moon" Then
                    If blnByCriterion Then
                        Call udtMoon.SetCriterion(udtSimpleCriterion, blnValid, False)
                        If Not blnValid Then Exit Sub
                        blnEvening = EveningSight("Moon", lngFix, blnValid)
                        If Not blnValid Then Exit Sub
                        'Determine if and why lunar visibility is 'Impossible'
                        Call udtMoon.Criterion(lngFix, dblAlt, intHour, intMinute, dblAz, udtSimpleCriterion, dblDS, dblQ, dblSunsetAlt, blnValid, 0, 0)
                        If Not blnValid Then Exit Sub
                        blnNotVisible = dblQ < 0
                        blnEasy = dblQ > 5
                        ' With the fifth argument True, these give the plain sunset or sunrise and
                        ' moonset or moonrise times.
                        Call Me.RiseSet("Sun", lngFix, blnEvening, dblT(0), True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                        If Not blnValid Then Exit Sub
                        Call Me.RiseSet("Moon", lngFix, blnEvening, dblT(1), True, blnNeverRises, blnNeverSets, blnValid, 0, False, 0)
                        If Not blnValid Then Exit Sub
                        ' A weighted point between the solar and lunar events. Example: 100.00 and
                        ' 100.10 give 100.06.
                        dblT(4) = (dblT(0) * 0.4) + (dblT(1) * 0.6)
                        ' An invisible Moon has all limit times collapsed onto that single
                        ' weighted point.
                        If blnNotVisible Then
                            dblT(3) = dblT(4)
                            dblT(2) = dblT(3)
                            dblT(1) = dblT(2)
                            dblT(0) = dblT(1)
                            dblProbVis = 0
                        Else
                            ' The outer limits come from the Sun at 2.72 degrees above the
                            ' reference altitude and the Moon at 1.84 degrees below its
                            ' q-dependent altitude. For q above 1, inner limits are also found
                            ' with those offsets reversed.
                            Call Me.RiseSet("Sun", lngFix, blnEvening, dblT(0), False, blnNeverRises, blnNeverSets, blnValid, dblSunsetAlt + 2.72, False, 0)
                            If Not blnValid Then Exit Sub
                            Call Me.RiseSet("Moon", lngFix, blnEvening, dblT(3), False, blnNeverRises, blnNeverSets, blnValid, 3.04 - 0.75 * dblQ - 1.84, False, 0)
                            If Not blnValid Then Exit Sub
                            If dblQ > 1 Then
                                Call Me.RiseSet("Sun", lngFix, blnEvening, dblT(1), False, _
                                       blnNeverRises, blnNeverSets, blnValid, dblSunsetAlt - 2.72, False, 0)
                                If Not blnValid Then Exit Sub
                                Call Me.RiseSet("Moon", lngFix, blnEvening, dblT(2), False, _
                                       blnNeverRises, blnNeverSets, blnValid, 3.04 - 0.75 * dblQ + 1.84, False, 0)
                                If Not blnValid Then Exit Sub
                                dblProbVis = 1
                            Else
                                ' For q between 0 and 1 there are no inner limits. The lunar limit
                                ' is kept no farther from the weighted point than the solar limit
                                ' is, by mirroring it. Example: T0 100.00, T4 100.06 and T3 100.20
                                ' give T3 = 100.12.
                                If Math.Abs(dblT(3) - dblT(4)) > Math.Abs(dblT(4) - dblT(0)) Then
                                    dblT(3) = 2 * dblT(4) - dblT(0)
                                End If
                                ' The two outer times are copied into the inner slots, and each
                                ' pair is then put in ascending order using dblT(4) as scratch.
                                dblT(1) = dblT(3)
                                dblT(2) = dblT(0)
                                If dblT(1) < dblT(0) Then
                                    dblT(4) = dblT(1)
                                    dblT(1) = dblT(0)
                                    dblT(0) = dblT(4)
                                End If
                                If dblT(3) < dblT(2) Then
                                    dblT(4) = dblT(3)
                                    dblT(3) = dblT(2)
                                    dblT(2) = dblT(4)
                                End If
                                ' In this branch dblQ lies between 0 and 1 and is used directly as
                                ' the probability.
                                dblProbVis = dblQ
                            End If
                        End If

                        ' Limit times are clamped into the night window: in the evening they are
                        ' capped at the window end, and in the morning they are raised to the
                        ' window start.
                        If blnEvening And dblT(3) > dblIllumFrac Then
                            dblT(3) = dblIllumFrac
                        ElseIf Not blnEvening And dblT(3) < dblLunarAlt Then
                            dblT(3) = dblLunarAlt
                        End If
                        If blnEvening And dblT(2) > dblIllumFrac Then
                            dblT(2) = dblIllumFrac
                        ElseIf Not blnEvening And dblT(2) < dblLunarAlt Then
                            dblT(2) = dblLunarAlt
                        End If
                        ' For morning sightings with q above 1, slots 0 and 3 and slots 1 and 2 are swapped
                        ' into time order (q of 1 or less is already ascending), using dblT(4) as scratch.
                        If Not blnEvening And dblQ > 1 Then
                            dblT(4) = dblT(0)
                            dblT(0) = dblT(3)
                            dblT(3) = dblT(4)
                            dblT(4) = dblT(1)
                            dblT(1) = dblT(2)
                            dblT(2) = dblT(4)
                        End If
                    End If
                    If Not blnEvening Then dblNewMoonAlt = dblNewMoonAlt + 0.8528
                    If Not blnByCriterion Then
                        ' Without the criterion, the dblQ passed in by the caller is used. The
                        ' thresholds are looser for topocentric q. Example: q = -0.5 is visible
                        ' when blnTopo is set and invisible when it is not.
                        blnNotVisible = dblQ < -1 Or (dblQ < -0.1 And Not blnTopo)
                        blnEasy = dblQ > 30 Or (dblQ > 3 And Not blnTopo)

                        If blnNotVisible Then
                            dblT(0) = dblTInvisible
                            dblT(1) = dblTInvisible
                            dblT(2) = dblTInvisible
                            dblT(3) = dblTInvisible
                            dblProbVis = 0
                        ElseIf blnEasy Then
                            dblProbVis = 1
                        Else
                            'Following parameters were obtained semi-empirically
                            If blnTopo Then
                                dblNewMoonAlt = -5.2003 + dblQ * 0.3302
                                dblAp = 2.8 * Math.Exp(-0.4 * dblQ) + 1.5
                            Else
                                dblNewMoonAlt = -5.2058 + dblQ * 3.3852
                                dblAp = 2.8 * Math.Exp(-4 * dblQ) + 1.5
                            End If
                            ' The solar times sit 2.538 degrees either side of dblNewMoonAlt, and
                            ' the lunar times sit 1.645 degrees either side of dblAp.
                            Call Me.RiseSet("Sun", lngFix, blnEvening, dblT(0), False, blnNeverRises, blnNeverSets, blnValid, dblNewMoonAlt + 2.538, False, 0)
                            If Not blnValid Then Exit Sub

                            ' If the Sun never reaches the required altitude, the solar slot is
                            ' filled from the Moon's opposite event instead.
                            If blnNeverRises Then
                                Call Me.RiseSet("Moon", lngFix, Not blnEvening, dblT(0), False, blnNeverRises, blnNeverSets, blnValid, dblAp - 1.645, False, 0)       'Upper limit
                                If Not blnValid Then Exit Sub
                            End If
                            Call Me.RiseSet("Sun", lngFix, blnEvening, dblT(1), False, blnNeverRises, blnNeverSets, blnValid, dblNewMoonAlt - 2.538, False, 0)       'Lower limit
                            If Not blnValid Then Exit Sub

                            If blnNeverRises Then
                                Call Me.RiseSet("Moon", lngFix, Not blnEvening, dblT(1), False, blnNeverRises, blnNeverSets, blnValid, dblAp + 1.645, False, 0)       'Upper limit
                                If Not blnValid Then Exit Sub
                            End If
                            Call Me.RiseSet("Moon", lngFix, blnEvening, dblT(2), False, blnNeverRises, blnNeverSets, blnValid, dblAp + 1.645, False, 0)       'Z2
                            If Not blnValid Then Exit Sub
                            Call Me.RiseSet("Moon", lngFix, blnEvening, dblT(3), False, blnNeverRises, blnNeverSets, blnValid, dblAp - 1.645, False, 0)       'Z1
                            If Not blnValid Then Exit Sub

                            'To increase proabability of obtaining three or four transition times for points/prism, take the average of the rise/set times
                            'to avoid generating an error in determining the limits.
                            Call Me.TrueHBody("Sun", (dblT(2) + dblT(3)) / 2, udtHB(1), blnValid)
                            If Not blnValid Then Exit Sub

                            ' The probability comes from how far the Sun's topocentric altitude at
                            ' that midpoint lies from dblNewMoonAlt, scaled by 1.52.
                            dblProbVis = Prob((dblNewMoonAlt - udtHB(1).AltTopo) / 1.52)
                            ' A solar limit on the wrong side of the lunar limit leaves no
                            ' overlap, so the sighting is marked invisible.
                            If (dblT(0) < dblT(3) And Not blnEvening) Or (dblT(0) > dblT(3) And blnEvening) Then
                                dblT(0) = dblTInvisible
                                blnNotVisible = True
                            End If
                            ' For morning sightings, slots 0 and 3 and slots 1 and 2 are swapped
                            ' so that the plot reads in time order.
                            If Not blnEvening Then           'Additional ordering included for graphical purposes
                                dblT(4) = dblT(0)
                                dblT(0) = dblT(3)
                                dblT(3) = dblT(4)
                                dblT(4) = dblT(1)
                                dblT(1) = dblT(2)
                                dblT(2) = dblT(4)
                            End If
                        End If
                    End If
                    ' Slots 4 and 5 always end up holding the window start and end, whichever
                    ' lunar route was taken.
                    dblT(4) = dblLunarAlt
                    dblT(5) = dblIllumFrac
                Else
                    ' Photometric route, which covers the Sun, planets, stars, a photometric Moon,
                    ' and a Moon that never rises.
                    blnEasy = False
                    If strHBody = "Sun" Then
                        blnEvening = True
                    Else
                        blnEvening = EveningSight(strHBody, lngFix, blnValid)
                        If Not blnValid Then Exit Sub
                    End If
                    blnEasy = False
                    If Not blnNeverRises Then
                        'Use Probability of Visibility function where
                        'Lower Limit is obtained via solution of P(z1)=0.08
                        'Upper Limit is obtained via solution of P(z4)=0.08

                        frmProgress.Show()             'So can interact with screen
                        frmProgress.lblMessage.Text = "Calculating " & strHBody & " 0%"
                        frmProgress.Refresh()
                        frmProgress.Activate()

                        ' FindP is called over the whole window with a target of 1.1. It returns a
                        ' probability and a time in dblT(2); that probability becomes dblProbVis,
                        ' and the time splits the window for the limit searches.
                        dblPErr(2) = FindP(strHBody, dblLunarAlt, dblIllumFrac, 1.1, blnValid, dblLagFactorNew, dblT(2))
                        If Not blnValid Then Exit Sub
                        frmProgress.lblMessage.Text = "Calculating " & strHBody & " 20%"
                        frmProgress.Refresh()
                        frmProgress.Activate()

                        dblProbVis = dblPErr(2)
                        ' Below 0.08 the body is treated as not visible, and every limit time
                        ' collapses onto dblT(2).
                        If dblPErr(2) < 0.08 Then
                            dblPErr(0) = dblPErr(2)
                            dblT(0) = dblT(2)
                            dblPErr(1) = dblPErr(2)
                            dblT(1) = dblT(2)
                            dblPErr(3) = dblPErr(2)
                            dblT(3) = dblT(2)
                            dblPErr(4) = dblPErr(2)
                            dblT(4) = dblT(2)
                            blnNotVisible = True
                        Else
                            blnNotVisible = False
                            ' Lower outer limit: if the probability at the window start is already
                            ' 0.08 or more, the start itself is used. Otherwise FindP searches
                            ' between the start and dblT(2) for 0.08.
                            dblPErr(0) = HBProbVis(strHBody, dblLunarAlt, blnValid)
                            If Not blnValid Then Exit Sub
                            If dblPErr(0) < 0.08 Then
                                dblPErr(0) = FindP(strHBody, dblLunarAlt, dblT(2), 0.08, blnValid, dblLagFactorNew, dblT(0))
                                If Not blnValid Then Exit Sub
                            Else
                                dblT(0) = dblLunarAlt
                            End If

                            frmProgress.lblMessage.Text = "Calculating " & strHBody & " 40%"
                            frmProgress.Refresh()
                            frmProgress.Activate()

                            ' The upper outer limit is found the same way, between dblT(2) and the
                            ' window end.
                            dblPErr(4) = HBProbVis(strHBody, dblIllumFrac, blnValid)
                            If Not blnValid Then Exit Sub
                            If dblPErr(4) < 0.08 Then
                                dblPErr(4) = FindP(strHBody, dblT(2), dblIllumFrac, 0.08, blnValid, dblLagFactorNew, dblT(4))
                                If Not blnValid Then Exit Sub
                            Else
                                dblT(4) = dblIllumFrac
                            End If

                            frmProgress.lblMessage.Text = "Calculating " & strHBody & " 60%"
                            frmProgress.Refresh()
                            frmProgress.Activate()

                            ' If the probability found never reaches 0.92, there are no inner
                            ' limits, so both collapse onto dblT(2).
                            If dblPErr(2) < 0.92 Then
                                dblPErr(1) = dblPErr(2)
                                dblT(1) = dblT(2)
                                dblPErr(3) = dblPErr(2)
                                dblT(3) = dblT(2)
                            Else
                                dblPErr(1) = HBProbVis(strHBody, dblLunarAlt, blnValid)
                                If Not blnValid Then Exit Sub
                                If dblPErr(1) > 0.92 Then
                                    dblT(1) = dblLunarAlt
                                Else
                                    ' This search is bounded by the outer limit just found rather
                                    ' than the window start, so the inner limit lies inside the
                                    ' outer one.
                                    dblPErr(1) = FindP(strHBody, dblT(0), dblT(2), 0.92, blnValid, dblLagFactorNew, dblT(1))
                                    If Not blnValid Then Exit Sub
                                End If

                                frmProgress.lblMessage.Text = "Calculating " & strHBody & " 80%"
                                frmProgress.Refresh()
                                frmProgress.Activate()

                                dblPErr(3) = HBProbVis(strHBody, dblIllumFrac, blnValid)
                                If Not blnValid Then Exit Sub
                                If dblPErr(3) > 0.92 Then
                                    dblT(3) = dblIllumFrac
                                Else
                                    dblPErr(3) = FindP(strHBody, dblT(2), dblT(4), 0.92, blnValid, dblLagFactorNew, dblT(3))
                                    If Not blnValid Then Exit Sub
                                End If

                                frmProgress.lblMessage.Text = "Calculating " & strHBody & " 100%"
                                frmProgress.Refresh()
                                frmProgress.Activate()

                            End If

                            'Map times to standard order
                            dblT(2) = dblT(3)
                            dblT(3) = dblT(4)
                        End If
                        dblT(4) = dblLunarAlt
                        dblT(5) = dblIllumFrac
                        frmProgress.Hide()
                    End If
                End If

                ' The saved entry records lngFix and the flags alongside the results. Setting
                ' blnUpdated last makes the entry usable for later reuse only after it has been
                ' written in full.
                .lngFix = lngFix
                .blnTopo = blnTopo
                'REDIM Preserve not implemented for non-dynamic arrays; redeclare instead
                ReDim .dblT(5)
                For i = 0 To 5
                    .dblT(i) = dblT(i)
                Next i
                .dblQ = dblQ
                .blnEasy = blnEasy
                .blnNotVisible = blnNotVisible
                .dblProbVis = dblProbVis
                .blnNew = blnEvening
                .blnPhotometric = blnPhotometric
                .blnNeverRises = blnNeverRises
                .blnNeverSets = blnNeverSets
                .blnUpdated = True
            End If
        End With
        Exit Sub

VisibilityErr:
        ' Errors raised with vbObjectError + 1, either here or by callees using that number, are
        ' reported to the user and returned as blnValid = False. All other errors are logged and
        ' raised again to the caller.
        If Err.Number = vbObjectError + 1 Then
            'Trap and redeclare sub-level specific errors
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

End Class
