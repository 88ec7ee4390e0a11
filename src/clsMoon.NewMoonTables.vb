' Finds new-moon days by first visible crescent and writes two moon tables to Output.txt.
' NextNewMoon converts a date to a day number and makes a rough jump from the Moon's elongation.
' It then steps one day at a time with clsHBody.Visibility until the evening sighting and the
' dblMag threshold agree. NewMoonTable calls NextNewMoon once per lunation and passes each result
' on through the shared udtDate and dblDate. DaysAfterRC walks Hebrew months backward from day 4.
' Both table routines open Output.txt in output mode as file 2, so a run replaces the previous
' table.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsMoon
	
	''' <summary>
	''' Returns the day number of the crescent day that a search ends on. With blnFindNew True it
	''' searches forward to the next one. With blnFindNew False it adds three days to the jump and
	''' searches backward. A day ends a search only when dblMag is no longer below dblAltMinimum.
	''' </summary>
	Friend Function NextNewMoon(ByRef dblDate As Double, Optional ByRef blnFindNew As Boolean = True, Optional ByRef blnTelescopic As Boolean = False) As Integer
        Dim udtBody As Main.HBody, lng_date As Integer, udtMoonS(5) As Double, k As Short
        Dim blnEveningSight As Boolean, blnEveningSighnext As Boolean
        Dim blnPreviousSight As Boolean, blnFound As Boolean
        Dim blnOverall As Boolean, blnVisible As Boolean, blnOverallSight As Boolean
        Dim blnConjAtFirstCr As Boolean, dblMag As Double, dblLag As Double
        Dim blnPsc As Boolean, dblAltMinimum As Double, blnDisplayDetails As Boolean
        Dim clsC As clsHBody
        clsC = New clsHBody

        '---set parameters
        If blnTelescopic Then
            ' The telescopic setting lowers the threshold from 0 to -0.68, so dblMag can end a
            ' search on a value that would keep it going otherwise.
            dblAltMinimum = -0.68
        Else
            dblAltMinimum = 0
        End If

        ' The caller's blnOverall is saved here and written back as the last step, because every
        ' Visibility call in this method runs with it forced True.
        blnOverall = udtObserver.blnOverall
        udtObserver.blnOverall = True
        ' lngMoonCalcMode 2 turns on blnPsc and 0 turns on blnConjAtFirstCr; both flags go
        ' unchanged into every Visibility call below.
        blnPsc = lngMoonCalcMode = 2
        blnConjAtFirstCr = lngMoonCalcMode = 0

        '---find lng equivalent to dblDate
        lng_date = frmDate.ToLngDate(dblDate, blnDisplayDetails)

        '---is the moon seen in the evening already?
        blnEveningSight = clsC.EveningSight("Moon", lng_date, blnDisplayDetails)

        '---get moon position
        Call clsC.TrueHBody("Moon", dblDate, udtBody, blnDisplayDetails)

        If blnEveningSight Then
            '---search backwards for last conjunction
            '---if crescent is visible and elongation < 180, start search from this day
            '---if elongation > 180  move to elc + 28*(360-elc)/360 and search backward from there
            With udtVisibilitySave(1)
                .blnUpdated = False
            End With
            ' The day before lng_date is tested first to decide whether the crescent already
            ' counts.
            Call clsC.Visibility("Moon", lng_date - 1, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)
            If dblMag < dblAltMinimum And blnFindNew Then
                '--- crescent is visible, search backwards for new conjunction
                k = -1

                ' k starts at -1, so the first pass tests lng_date itself. Each later pass moves
                ' one day on, and the loop stops on the first day whose dblMag reaches
                ' dblAltMinimum.
                Do While dblMag < dblAltMinimum
                    k = k + 1
                    With udtVisibilitySave(1)
                        .blnUpdated = False
                    End With
                    Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)
                Loop
                NextNewMoon = lng_date + k

            Else
                '---elongation > 180
                k = CShort((360 - udtBody.ElongationTopo) / 360 * 28)

                '---3-day delay, either from gregorian rule or ceiling rule
                If Not blnFindNew Then k = k + 3

                '---go 3 days past new moon
                With udtVisibilitySave(1)
                    .blnUpdated = False
                End With
                ' k is the number of degrees left to 360, scaled onto a 28-day cycle. For example,
                ' elongation 270 gives k = 7, or 10 with the three-day delay.
                Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)

                If blnFindNew Then
                    '---find next new moon --- search forward until moon is visible
                    blnEveningSighnext = blnEveningSight
                    ' blnEveningSighnext latches True on the first day with an evening sighting.
                    ' After that, only dblMag keeps the loop going, so the result is a day with a
                    ' sighting and enough dblMag.
                    Do While Not blnEveningSighnext Or dblMag < dblAltMinimum
                        k = k + 1
                        With udtVisibilitySave(1)
                            .blnUpdated = False
                        End With
                        Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)

                        If Not blnEveningSighnext And blnEveningSight Then blnEveningSighnext = True
                    Loop
                Else
                    '---find previous new moon - search backward until moon is no longer visible
                    blnEveningSighnext = blnEveningSight
                    ' This loop mirrors the forward one. The latch drops to False once a day
                    ' without an evening sighting is met, and stepping back continues while dblMag
                    ' stays below the threshold.
                    Do While blnEveningSighnext Or dblMag < dblAltMinimum
                        k = k - 1
                        With udtVisibilitySave(1)
                            .blnUpdated = False
                        End With
                        Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)

                        If blnEveningSighnext And Not blnEveningSight Then blnEveningSighnext = False
                    Loop
                End If
                NextNewMoon = lng_date + k
            End If

        Else
            '---moon is visible in the morning before noon. Move to next new moon
            If blnEveningSight Then
                k = CShort((360 - udtBody.ElongationTopo) / 360 * 28)
            Else
                ' Here k scales the elongation itself over 28 days. For example, 90 degrees gives
                ' k = 7.
                k = CShort(udtBody.ElongationTopo / 360 * 28)
            End If

            '---3-day delay, either from gregorian rule or ceiling rule
            If Not blnFindNew Then k = k + 3

            With udtVisibilitySave(1)
                .blnUpdated = False
            End With
            Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)

            blnPreviousSight = blnEveningSight

            ' blnPreviousSight works like the latches above: forward it latches on the first
            ' evening sighting, and backward it clears on the first day without one.
            If blnFindNew Then
                '---search forward
                Do While Not blnPreviousSight Or dblMag < dblAltMinimum
                    k = k + 1
                    With udtVisibilitySave(1)
                        .blnUpdated = False
                    End With
                    Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)
                    If Not blnPreviousSight And blnEveningSight Then blnPreviousSight = True
                Loop
            Else
                '---search backward
                Do While blnPreviousSight Or dblMag < dblAltMinimum
                    k = k - 1
                    With udtVisibilitySave(1)
                        .blnUpdated = False
                    End With
                    Call clsC.Visibility("Moon", lng_date + k, blnEveningSight, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, blnPsc, blnConjAtFirstCr, blnOverallSight, True, False)
                    If blnPreviousSight And Not blnEveningSight Then blnPreviousSight = False
                Loop
            End If
            NextNewMoon = lng_date + k
        End If
        ' Each Visibility call in this file is preceded by clearing this flag. Clearing it once
        ' more leaves the shared record marked not updated for the next caller.
        With udtVisibilitySave(1)
            .blnUpdated = False
        End With
        '---restore overall setting
        udtObserver.blnOverall = blnOverall
    End Function

	''' <summary>
	''' For each month of Hebrew years 1 to 6000, counts back day by day from day 4 while the
	''' evening crescent condition holds. It writes a line only for months where that condition
	''' reaches far before day 1.
	''' </summary>
	Friend Sub DaysAfterRC()
		'--- create moon calendar
		Dim udtBody(1) As Main.HBody
		Dim lngDT, lngMag As Short
        Dim l As Short, lngCurrentMonth As Short, lngMonthsInCurrentYear As Short
		Dim clsC As clsHBody
		Dim clsH As clsHebrew
		Dim dmy As Main.MyDate
		Dim rule As Main.CriterionOptions
        Dim blnDisplayDetails As Boolean
        '--- satisfy criteria
        Dim lngSunSet As Double
        Dim dblAltMoon As Double
        Dim dblAltSun As Double
        Dim dblPhase As Double
        Dim dblPhase0 As Double
        Dim dblAge As Double
        Dim dblLag As Double
        Dim year As Short
        Dim strPercent As String
        Dim udtMoonS(3) As Double
        Dim blnCrescentVisible As Boolean
        Dim blnEveningSight As Boolean

        blnDisplayDetails = False
        clsH = New clsHebrew
        clsC = New clsHBody
        ' File number 2 stays open across all 6000 years and is closed once at the end.
        FileOpen(2, "Output.txt", OpenMode.Output, OpenAccess.Write) ' overall dates
        dmy.enmDateType = Main.DateType.Hebrew
        strPercent = ""
        For year = 1 To 6000
            lngMonthsInCurrentYear = clsH.MonthsInHebrewYear(year)
            For lngCurrentMonth = 1 To lngMonthsInCurrentYear
                dmy.intYear = year
                dmy.intMonth = lngCurrentMonth
                dmy.intDateOfMonth = 4

                '--- get new moon conjunction
                l = 5
                ' l starts at 5 and drops before each test, so the first pass tests day 3 with l =
                ' 4. The test date is always day l - 1, counted relative to day 1 of the month.
                blnCrescentVisible = True
                ' The criterion is set again for each month, before its first Criterion call.
                Call SetCriterion(rule, blnDisplayDetails, False)

                '--- loop to calculate the Rule of Crescents
                Do While blnCrescentVisible
                    l = l - 1
                    Call clsH.fixed_hebrew(clsH.hebrew_fixed(dmy, blnDisplayDetails) - 1, dmy, blnDisplayDetails)
                    lngSunSet = clsH.hebrew_fixed(dmy, blnDisplayDetails) + 0.5
                    Call Criterion(CInt(Int(lngSunSet)), dblAltMoon, lngDT, lngMag, dblAltSun, rule, dblPhase0, dblPhase, dblAge, blnDisplayDetails, 0, 0)

                    blnEveningSight = clsC.EveningSight("Moon", CInt(Int(lngSunSet)), blnDisplayDetails)
                    ' The backward walk ends on the first day with no evening sighting or a
                    ' negative phase. That day's phase does not change strPercent.
                    If Not blnEveningSight Or dblPhase < 0 Then
                        blnCrescentVisible = False
                    Else
                        If dblPhase < 1 Then
                            dblLag = dblPhase
                            ' dblLag is the phase and is shown times 100, so phase
                            ' 0.005 prints "P = 0.5%". Only a lag at or below 0.0001 matches no
                            ' branch, and strPercent then keeps its last value, even across
                            ' months.
                            If dblLag >= 0.01 And dblLag <= 0.99 Then
                                strPercent = "P =" & VB6.Format(100 * dblLag, "##0") & "%"
                            ElseIf dblLag >= 0.001 And dblLag <= 0.999 Then
                                strPercent = "P = " & VB6.Format(100 * dblLag, "##0.0") & "%"
                            ElseIf dblLag > 0.0001 Then
                                strPercent = "P =" & VB6.Format(100 * dblLag, "##0.00") & "%"
                            End If
                        Else
                            strPercent = "P = 100.00"
                        End If
                    End If
                Loop

                ' l < 0 means the condition still held two days before day 1. For example,
                ' stopping at l = -1 means the failing day was three days before day 1, and "-1
                ' days" is printed.
                If l < 0 Then PrintLine(2, clsH.MonthName_Renamed(lngCurrentMonth, year), year, CStr(l) & " days ", strPercent)
            Next lngCurrentMonth
        Next year

        FileClose(2)
    End Sub

    ''' <summary>
    ''' Lists, for successive lunations from the end of Julian year 350, the crescent day found by
    ''' NextNewMoon. The list keeps only days where the two computed conjunction times fall on the
    ''' side of a fixed fraction of that day that disagrees with blnInDT.
    ''' </summary>
    Public Sub NewMoonTable()
        Dim blnDisplayDetails As Boolean, blnOverall, blnFound As Boolean
        Dim clsC As clsHBody = New clsHBody, dblNext As Double
        Dim dblMag, udtMoonS(5) As Double
		Dim blnInDT As Boolean, udtBody As Main.HBody, dblMoon As Double
		Dim blnVisible As Boolean, dblLag As Double
		Dim cls_jde As New clsJDE
		Dim clsM As New clsDMS
        Dim lngBegin, dblT, dif As Double
        Dim cycle, lngMonths, lngNewMoon As Integer
        Dim dblDate0 As Double, sgnJan As Integer

        blnInDT = False
        FileOpen(2, "Output.txt", OpenMode.Output, OpenAccess.Write)
        With udtDate
            .intDateOfMonth = 31
            .intMonth = 12
            .intYear = 350
            .blnCE = True
            .enmDateType = Main.DateType.Julian
        End With

        For sgnJan = 1 To 25000
            ' After the first pass, udtDate holds the previous result, so dblDate and dblNext
            ' become the day after the last crescent day.
            dblDate = frmDate.EvaluateDate(udtDate, blnDisplayDetails) + 1 'jan 1
            dblNext = dblDate
            dblT = clsC.ToJ2000(dblDate + dblTime, blnDisplayDetails)
            Call clsC.TrueHBody("Moon", dblDate + dblTime, udtBody, blnDisplayDetails)
            ' 0.082029411 × 360 is about 29.53 days, so each degree of elongation left adds about
            ' 0.082 days. For example, EclElong 300 gives 60 degrees, or about 4.9 days.
            If udtBody.EclElong > -40 Then
                dblMoon = FindPhase(dblDate + dblTime + (360 - udtBody.EclElong) * 0.082029411, 0, False, blnDisplayDetails)
            Else
                dblMoon = FindPhase(dblDate + dblTime, 0, False, blnDisplayDetails)
            End If
            ' cycle counts whole periods of 29.530588861 days from Julian day 2451545, plus one.
            cycle = Int(1 + (cls_jde.fixed_jde(dblDate + dblTime, blnDisplayDetails) - 2451545#) / 29.530588861)
            lngBegin = cls_jde.jde_fixed(2451550.09766 + 29.530588861 * cycle + dblT * dblT * (0.0001474490321078704 - dblT * (0.00000015 - dblT * 0.00000000073)), blnDisplayDetails)
            lngMonths = Int((lngBegin - dblMoon) / 29.530588861 + 0.5)
            ' If lngBegin and dblMoon are a whole number of periods apart, cycle is pulled back by
            ' that many. For example, a 30-day gap rounds to one period.
            If lngMonths <> 0 Then lngBegin = cls_jde.jde_fixed(2451550.09766 + 29.530588861 * (cycle - lngMonths) + dblT * dblT * (0.0001474490321078704 - dblT * (0.00000015 - dblT * 0.00000000073)), blnDisplayDetails)
            ' The Int plus one picks the first point after lngBegin on a second evenly spaced
            ' grid. dblDate0 is that point's date.
            lngNewMoon = 1 + Int((lngBegin + 1373427.13166852) / 29.5305941358025)
            dblDate0 = lngNewMoon * 29.5305941358025 - 1373427.13166852
            ' blnInDT goes in as blnFindNew. It also sits in the ByRef slot where NextNewMoon
            ' passes blnEveningSight to Visibility, so its value after the call at 272 sets the
            ' print test and the next search mode.
            dblDate = NextNewMoon(dblMoon - 4, blnInDT, False)
            If sgnJan = 1 Then dblNext = NextNewMoon(dblMoon - 32, blnInDT) + 1
            ' dif is the count of days between consecutive results. For example, a previous result
            ' of 1000 and a new one of 1030 give 1030 - 1001 + 1 = 30.
            dif = dblDate - dblNext + 1
            Call frmDate.ToDate(CInt(dblDate), udtDate.enmDateType, udtDate, blnDisplayDetails)
            Call clsC.Visibility("Moon", Int(dblDate), blnInDT, dblMag, udtMoonS, blnFound, blnVisible, dblLag, blnDisplayDetails, False, False, blnOverall, True, False)
            ' A heading line is written before the first entry of each January in a year divisible
            ' by 100.
            If udtDate.intMonth = 1 And udtDate.intYear Mod 100 = 0 Then PrintLine(2, strTexts(1160 + intLanguage), udtDate.intYear)

            If (blnInDT And (dblDate0 > (Int(dblDate) + 0.40212777778) Or lngBegin > (Int(dblDate) + 0.40212777778))) _
                Or (Not blnInDT And (dblDate0 < (Int(dblDate) + 0.40212777778) Or lngBegin < (Int(dblDate) + 0.40212777778))) Then
                PrintLine(2, frmDate.WriteDate(udtDate, blnDisplayDetails, False, False, True, False), strTexts(1162 + intLanguage) & VB6.Format(dblLag * 100, "##.00") & "%", dif)
                ' The fraction of the shifted date times 24 gives hours. For example, a fractional
                ' part of 0.5 prints 12.
                PrintLine(2, strTexts(1164 + intLanguage) & CStr(24 * (dblDate0 + 0.09787222222 - Int(dblDate0 + 0.09787222222))))
                PrintLine(2, strTexts(1166 + intLanguage) & CStr(24 * (lngBegin + 0.09787222222 - Int(lngBegin + 0.09787222222))))
                PrintLine(2)
            End If
        Next sgnJan

        FileClose(2)
    End Sub
End Class
