' Builds a table of lunar crescent sightings from a comma-separated database file, a fixed-column
' text extract, or both. It then picks the records that pass the apparition test chosen in the
' options dialog and writes one line of computed visibility data for each picked record to
' Output.txt. Every record is 23 consecutive strings in one flat array, so record j starts at
' index 23*j, and both readers must fill the same column layout. For each record the analysis loop
' passes the date, time zone and place text through frmDate, frmTime and frmLocation into shared
' date, time and location state, then calls the Sun, Moon and criterion routines, so each parse
' call must come before its evaluate call. File number 2 is opened and closed in turn for each
' input file and then for the output.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math

Partial Friend Class clsMoon

#Region "Code to support Analyze Sightings"
    '----------------------------------------------------------------------------------------------------------------------------
    '   Code to support Analyze Sightings
    '----------------------------------------------------------------------------------------------------------------------------
    '   AnalyzeSightings    - Menu item
    '
    'Each sighting in the database is held as 23 columns (0 to 22) of text.
    ' 0             Name of the observer
    ' 1             "N"
    ' 3, 4, 5       Place used to look up the location of the sighting
    ' 7             Date as dd/mm/yyyy
    ' 8             Time zone or time offset
    ' 10            "Y", "O" or "N" for the sighting
    ' 11 to 19      Times and flags of the first and last sightings of the apparition
    ' 20 to 22      Extra data copied to the output
    '
    'For the SAAO extract, the fixed columns read are:
    ' 12 or 13      "(Name)" of the observer, ended by ")"
    ' 25 to 31      Year
    ' 33 to 39      Month
    ' 41 to 44      Date
    ' 45 to 49      Hour offset
    ' 54            Observing type: "A" or "B" gives "Y", "C" or "D" gives "O", else "N"
    ' 55            Assumption: " ", or "+" with type "B", is accepted
    ' 57            " " for evening sightings, "(" for morning sightings
    ' 58, 61, 64    Hours, minutes and seconds
    '-----------------------------------------------------------------------------------------------------------
    Friend Sub AnalyzeSightings()
        'Purpose: Reads the sightings, selects those with certain characteristics
        '   and writes the computed visibility data of each selected sighting to Output.txt
        Dim blnSelect, blnVisFirst, blnNoRise, blnNoSet, blnVisLast, blnError As Boolean
        Dim dblLag, dblTopoARCV, dblTopoElong, dblElong, dblHMoon, dblFirstSaw, dblLastSaw, dblTimeSR As Double
        Dim dblVis, dblLSaw, dblTMR, dblPhase1, dblIllum, dblLimObs, dblTSR, dblARCV As Double
        Dim inDay, intAzMoon, intElMoon As Short
        ' MoonTopo and SunTopo receive positions from TrueHBody; only their Phase and AltTopo
        ' fields are read when output lines are built.
        Dim MoonTopo, SunTopo As HBody
        Dim Criterion As CriterionOptions
        Dim blnSaw, blnValid, blnFirstApp, blnLastApp, blnApparition As Boolean
        ' A separate clsMoon instance is used only for the Criterion calls in criteria 0 and 2.
        Dim clsCriterion As clsMoon = New clsMoon
        Dim Sun As clsSun = New clsSun
        Dim MoonSight As clsHBody
        MoonSight = New clsHBody
        Dim dblHour As Double
        ' Receives the times returned by Visibility; element 2 is later used as the instant for
        ' the Moon's position in criterion 1.
        Dim t0Arr(5) As Double
        Dim t0Str As clsDMS
        Dim Chrono As clsGregorian
        t0Str = New clsDMS
        Chrono = New clsGregorian   ' Chronological operator
        ' Any run-time error jumps to PROC_ERR, which reports missing files and a locked
        ' Output.txt and raises every other error again.
        On Error GoTo PROC_ERR

        ' Criterion is filled before the dialog opens and the same structure goes to every
        ' Criterion call below; criterion 2 also reads its intDarkness field to decide whether a
        ' line is written.
        Call SetCriterion(Criterion, blnError, False)
        'Show dialog form for options
        frmAnalyze.ShowDialog()
        ' blnCancel is not local; it is read after the modal dialog closes, and a set flag ends
        ' the run before any file is opened.
        If blnCancel Then Exit Sub
        Dim EveData As String
        ' The evening flag picks the input file here and, later, which record columns hold the
        ' first and which the last sighting.
        If udtAnalyze.blnEvening Then
            EveData = "Sightings.txt"
        Else
            EveData = "Old_Sightings.txt"
        End If
        ' j counts records across both sources; after reading it is the number of records the
        ' analysis loop visits.
        Dim j As Short = 0
        Dim Buffer As String = ""
        ' txt starts with a single element and grows by 23 strings per record.
        Dim txt(0) As String
        Dim inChr As Short
        ' intDataBase selects the sources: 0 reads both files, 1 only the database file and 2 only
        ' the SAAO extract, because the SAAO branch runs on even values.
        If udtAnalyze.intDataBase < 2 Then
            'Read the original database
            If Not My.Computer.FileSystem.FileExists(EveData) Then Err.Raise(vbObjectError + 1, "clsMoon.AnalyzeSightings", EveData & " not found")
            FileOpen(2, EveData, OpenMode.Input, OpenAccess.Read)
            Do Until EOF(2)
                ' The array is grown by one record before its fields are read, so record j fills
                ' indices 23*j to 23*j+22; for j = 2 that is 46 to 68.
                ReDim Preserve txt(23 * (j + 1) - 1)
                For inChr = 0 To 22
                    ' Input reads one comma-delimited field per call; if the file ends inside a
                    ' record, the remaining columns of that record stay empty rather than reading
                    ' past the end.
                    If Not EOF(2) Then Input(2, txt(j * 23 + inChr))
                    If inChr = 0 Then Debug.WriteLine(txt(j * 23 + inChr))
                Next
                j += 1
            Loop
            ' The file must be closed here because the SAAO extract is opened next on the same
            ' file number.
            FileClose(2)
        End If
        'Add in SAAO data
        Dim r, k As Short
        Dim intDay, intMonth, intYear As Short
        If udtAnalyze.intDataBase Mod 2 = 0 Then
            ' j is not reset, so SAAO records are appended after the database records in the same
            ' array.
            FileOpen(2, "SAAO extract.txt", OpenMode.Input, OpenAccess.Read)
            ' The first three fields of the extract are read and discarded before the sighting
            ' lines start.
            If Not EOF(2) Then Input(2, Buffer)
            If Not EOF(2) Then Input(2, Buffer)
            If Not EOF(2) Then Input(2, Buffer)
            Do Until EOF(2)
                ' The slot for record j is reserved before the line is known to qualify; j
                ' advances only for an accepted line, so the next line reuses a skipped slot.
                ReDim Preserve txt(23 * (j + 1) - 1)
                Input(2, Buffer)
                If Not EOF(2) Then
                    ' And binds tighter than Or, so the test reads as (evening and column 57
                    ' blank) or (morning and column 57 is "(").
                    If udtAnalyze.blnEvening And Mid(Buffer, 57, 1) = " " Or Not udtAnalyze.blnEvening And Mid(Buffer, 57, 1) = "(" Then
                        'For the evening, only sightings that are not "(" in column 57
                        'For the morning, only sightings that are     "(" in column 57
                        If Mid(Buffer, 12, 1) = "(" Or Mid(Buffer, 13, 1) = "(" Then
                            ' The name begins just after the "(": a "(" in column 13 moves the
                            ' start to column 14, otherwise it starts at 13. k stops at ")" or
                            ' after ten columns, so "(ABCD)" beginning at column 12 gives r = 13,
                            ' k = 17 and the name ABCD; longer names are cut to ten characters.
                            r = 13
                            If Mid(Buffer, r, 1) = "(" Then r += 1
                            k = r
                            Do While k < r + 10 And Not Mid(Buffer, k, 1) = ")"
                                k += 1
                            Loop
                            'Name
                            txt(23 * j) = Mid(Buffer, r, k - r)
                        Else
                            txt(23 * j) = "No name"
                        End If
                        ' Columns 1 and 2 get fixed values so the record has the same shape as one
                        ' read from the database file.
                        txt(j * 23 + 1) = "N"
                        txt(j * 23 + 2) = ""
                        ' After skipping blanks, ")" and "l", the text up to column 31 goes into
                        ' record column 3. With columns 33 to 39 in column 4 and 41 to 44 in
                        ' column 5, these are the three values later passed to
                        ' GetPositionFromName.
                        r = 25
                        'Year
                        Do While Mid(Buffer, r, 1) = " " Or Mid(Buffer, r, 1) = ")" Or Mid(Buffer, r, 1) = "l"
                            r += 1
                        Loop
                        txt(j * 23 + 3) = Mid(Buffer, r, 32 - r)
                        r = 33
                        'Month
                        Do While Mid(Buffer, r, 1) = " "
                            r += 1
                        Loop
                        txt(j * 23 + 4) = Mid(Buffer, r, 40 - r)
                        r = 41
                        'Date
                        Do While (Mid(Buffer, r, 1) = " ")
                            r += 1
                        Loop
                        ' If columns 41 to 44 are all blank, r reaches 45 and column 5 is set to
                        ' 0, stored as the string "0" because Option Strict is off.
                        If r > 44 Then
                            txt(j * 23 + 5) = 0
                        Else
                            txt(j * 23 + 5) = Mid(Buffer, r, 45 - r)
                        End If
                        'Hour
                        txt(j * 23 + 6) = ""
                        ' Columns 45 to 49, after leading blanks, are stored as the time zone in
                        ' column 8 and are also added to the clock time as an hour offset.
                        r = 45
                        Do While Mid(Buffer, r, 1) = " "
                            r += 1
                        Loop
                        txt(j * 23 + 8) = Mid(Buffer, r, 50 - r)
                        ' The clock time in hours comes from columns 58, 61 and 64, plus the
                        ' offset; for 23:30:00 with offset 2 this is 25.5, which moves the date
                        ' forward a day. A non-numeric field makes CDbl fail, and PROC_ERR raises
                        ' that error to the caller.
                        dblHour = CDbl(Mid(Buffer, 58, 2)) + CDbl(Mid(Buffer, 61, 2)) / 60 + CDbl(Mid(Buffer, 64, 2)) / 3600 + CDbl(Mid(Buffer, r, 50 - r))
                        ' The calendar date comes from the start of the line: year in columns 1 to
                        ' 4, month in 6 and 7, day in 9 and 10. These are separate from the fields
                        ' stored in columns 3 to 5.
                        intDay = CShort(Mid(Buffer, 9, 2))
                        intMonth = CShort(Mid(Buffer, 6, 2))
                        intYear = CShort(Left(Buffer, 4))
                        'Rollover of day, month and year
                        If dblHour < 0 Then
                            intDay -= 1
                            If intDay = 0 Then
                                intMonth -= 1
                                If intMonth = 0 Then
                                    intMonth = 12
                                    intYear -= 1
                                End If
                                intDay = Chrono.DaysInGregorianMonth(intMonth, intYear, blnError)
                            End If
                        Else
                            ' Moving forward, a day past the month's length wraps to the 1st of
                            ' the next month, and month 13 wraps to January of the next year, so
                            ' 31/12/1999 with 25.5 hours becomes 01/01/2000.
                            If dblHour >= 24 Then
                                intDay += 1
                                If intDay > Chrono.DaysInGregorianMonth(intMonth, intYear, blnError) Then
                                    intDay = 1
                                    intMonth += 1
                                    If intMonth = 13 Then
                                        intMonth = 1
                                        intYear += 1
                                    End If
                                End If
                            End If
                        End If
                        ' Column 7 is what the analysis loop later hands to
                        ' frmDate.DateFromString, so it is written day first with zero-padded day
                        ' and month; the year is not padded.
                        txt(j * 23 + 7) = VB6.Format(intDay, "00") & "/" & VB6.Format(intMonth, "00") & "/" & intYear
                        txt(j * 23 + 9) = "Y"
                        If Mid(Buffer, 54, 1) = "A" Or Mid(Buffer, 54, 1) = "B" Then
                            txt(j * 23 + 10) = "Y"
                        Else
                            If Mid(Buffer, 54, 1) = "C" Or Mid(Buffer, 54, 1) = "D" Then
                                txt(j * 23 + 10) = "O"
                            Else
                                txt(j * 23 + 10) = "N"
                            End If
                        End If
                        ' Columns 11 and 16, which hold sighting times, stay empty, so an SAAO
                        ' record never passes the first- or last-appearance tests in either run;
                        ' only the apparition, valid and saw tests can pick it.
                        txt(j * 23 + 11) = ""
                        ' An accepted assumption gives flags Y then N in columns 12 and 13;
                        ' together with the N in column 14 these are the flag values the valid and
                        ' saw tests look for.
                        If Mid(Buffer, 55, 1) = " " Or Mid(Buffer, 55, 1) = "+" And Mid(Buffer, 54, 1) = "B" Then
                            txt(j * 23 + 12) = "Y"
                            txt(j * 23 + 13) = "N"
                        Else
                            txt(j * 23 + 12) = "N"
                            txt(j * 23 + 13) = "Y"
                        End If
                        txt(j * 23 + 14) = "N"
                        ' Morning records get "N" in column 15 because the morning valid and saw
                        ' tests require it next to columns 12 to 14. Evening records leave it
                        ' empty, which also keeps them out of the evening last-appearance test.
                        If Mid(Buffer, 57, 1) = "(" Then
                            txt(j * 23 + 15) = "N"
                        Else
                            txt(j * 23 + 15) = ""
                        End If
                        For r = 16 To 22
                            txt(j * 23 + r) = ""
                        Next
                        j = j + 1
                    End If      'Select sightings based on time of day
                End If
            Loop
            ' The loop's final pass reserves a slot but fills nothing, because its read reaches
            ' end of file; counting one more record makes the analysis visit that slot, whose
            ' empty columns fail every selection test.
            j = j + 1
            FileClose(2)
        End If

        Dim MaxLine As Short
        Dim i As Integer

        'Do analysis and write data in "Output.txt"
        MaxLine = j
        ' Output.txt is overwritten on each run; if another program holds it open, PROC_ERR
        ' reports error 70.
        FileOpen(2, "Output.txt", OpenMode.Output, OpenAccess.Write)
        ' The heading is taken from strTexts at an offset that is two apart for successive
        ' criteria, with intLanguage added; only criterion 0 has separate evening and morning
        ' headings.
        Select Case udtAnalyze.intCriterion
            Case 0
                If udtAnalyze.blnEvening Then
                    PrintLine(2, strTexts(1168 + intLanguage))
                Else
                    PrintLine(2, strTexts(1170 + intLanguage))
                End If
            Case 1
                PrintLine(2, strTexts(1172 + intLanguage))
            Case 2
                PrintLine(2, strTexts(1174 + intLanguage))
            Case 3
                PrintLine(2, strTexts(1176 + intLanguage))
            Case 4
                PrintLine(2, strTexts(1178 + intLanguage))
            Case 5
                PrintLine(2, strTexts(1180 + intLanguage))
            Case 6
                PrintLine(2, strTexts(1182 + intLanguage))
            Case 7
                PrintLine(2, strTexts(1184 + intLanguage))
            Case 8
                PrintLine(2, strTexts(1186 + intLanguage))
            Case 9
                PrintLine(2, strTexts(1188 + intLanguage))
            Case 10
                PrintLine(2, strTexts(1190 + intLanguage))
        End Select
        For j = 0 To MaxLine - 1
            ' i is the first column of record j in the flat array; every column test below adds a
            ' layout offset to it.
            i = j * 23              '23 is num of columns in database
            If txt(i) = "Jane Doe" Then i = i
            ' Evening records hold the first sighting time in column 11 with flags 12 to 14, and
            ' the last in column 15 with flags 16 to 19. Morning records swap these roles: first
            ' at 16 with flags 17 to 19, last at 11 with flags 12 to 15.
            If udtAnalyze.blnEvening Then
                blnFirstApp = (txt(i + 10) = "Y" And txt(i + 11) <> "" And txt(i + 12) = "Y" And txt(i + 13) = "N" And txt(i + 14) = "N")
                blnLastApp = (txt(i + 10) = "Y" And txt(i + 15) <> "" And txt(i + 16) = "Y" And txt(i + 17) = "N" And txt(i + 18) = "N" And txt(i + 19) = "N")
                ' The apparition test needs only visibility code Y and column 13 set to N, with no
                ' time. The valid test takes records coded N or O whose flags pass for either
                ' sighting, and the saw test is the part of the valid test coded O.
                blnApparition = (txt(i + 10) = "Y" And txt(i + 13) = "N")
                blnValid = ((txt(i + 10) = "N" Or txt(i + 10) = "O") And (txt(i + 12) = "Y" And txt(i + 13) = "N" And txt(i + 14) = "N" Or txt(i + 16) = "Y" And txt(i + 17) = "N" And txt(i + 18) = "N" And txt(i + 19) = "N"))
                blnSaw = (txt(i + 10) = "O" And (txt(i + 12) = "Y" And txt(i + 13) = "N" And txt(i + 14) = "N" Or txt(i + 16) = "Y" And txt(i + 17) = "N" And txt(i + 18) = "N" And txt(i + 19) = "N"))
            Else
                blnFirstApp = (txt(i + 10) = "Y" And txt(i + 16) <> "" And txt(i + 17) = "Y" And txt(i + 18) = "N" And txt(i + 19) = "N")
                blnLastApp = (txt(i + 10) = "Y" And txt(i + 11) <> "" And txt(i + 12) = "Y" And txt(i + 13) = "N" And txt(i + 14) = "N" And txt(i + 15) = "N")
                ' In the morning the apparition test also passes when column 18 is N, and column
                ' 15 joins the flag group of the sighting timed in column 11.
                blnApparition = (txt(i + 10) = "Y" And (txt(i + 13) = "N" Or txt(i + 18) = "N"))
                blnValid = ((txt(i + 10) = "N" Or txt(i + 10) = "O") And (txt(i + 12) = "Y" And txt(i + 13) = "N" And txt(i + 14) = "N" And txt(i + 15) = "N" Or txt(i + 17) = "Y" And txt(i + 18) = "N" And txt(i + 19) = "N"))
                blnSaw = (txt(i + 10) = "O" And (txt(i + 12) = "Y" And txt(i + 13) = "N" And txt(i + 14) = "N" And txt(i + 15) = "N" Or txt(i + 17) = "Y" And txt(i + 18) = "N" And txt(i + 19) = "N"))
            End If
            ' intApparition selects the test: 0 first, 1 last, 2 and 9 both, 4 either, 3 any of
            ' apparition, saw or valid, 5 to 7 the single tests, and 8 the valid records not coded
            ' O.
            Select Case udtAnalyze.intApparition
                Case 0
                    blnSelect = blnFirstApp
                Case 1
                    blnSelect = blnLastApp
                Case 2
                    blnSelect = blnFirstApp And blnLastApp
                Case 3
                    blnSelect = blnApparition Or blnSaw Or blnValid
                Case 4
                    blnSelect = blnFirstApp Or blnLastApp
                Case 5
                    blnSelect = blnApparition
                Case 6
                    blnSelect = blnValid
                Case 7
                    blnSelect = blnSaw
                Case 8
                    blnSelect = blnValid And Not blnSaw
                Case 9
                    blnSelect = blnFirstApp And blnLastApp
                    'First and last sightings close together in time
                    If blnSelect Then
                        frmDate.DateFromString(txt(i + 7), blnError)
                        If udtAnalyze.blnEvening Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        Else
                            frmTime.TimeFromString(txt(i + 16), txt(i + 8), inDay, blnError)
                        End If
                        ' blnError works as a go-ahead: each later step runs only while it is
                        ' True. inDay, returned by TimeFromString for this time and zone, is a
                        ' whole-day shift added to the evaluated date before the day fraction
                        ' dblTime.
                        If blnError Then
                            dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                            Call frmTime.EvaluateTime(blnError)
                            dblFirstSaw = dblDate + dblTime
                        End If
                        If blnError And udtAnalyze.blnEvening Then
                            frmTime.TimeFromString(txt(i + 15), txt(i + 8), inDay, blnError)
                        ElseIf blnError Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        End If
                        If blnError Then
                            dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                            Call frmTime.EvaluateTime(blnError)
                            dblLastSaw = dblDate + dblTime
                        End If
                        blnSelect = Abs(dblFirstSaw - dblLastSaw) <= 9.5 / 1440
                    End If
            End Select
            'For criteria 4 and 5, only latitudes between 29 and 35 degrees
            If blnSelect And (udtAnalyze.intCriterion = 4 Or udtAnalyze.intCriterion = 5) Then
                Call frmLocation.GetPositionFromName(txt(i + 3), txt(i + 4), txt(i + 5), blnError, udtLocation, False)
                Call frmLocation.EvaluateLoc(udtLocation)
                If Abs(udtLocation.dblLatitude) < 29 Or Abs(udtLocation.dblLatitude) > 35 Then
                    blnSelect = False
                End If
            End If
            If blnSelect Then
                ' The lookup is repeated for every picked record because udtLocation and the date
                ' state are shared and still hold the previous record's values; a failed lookup
                ' only shows the row, and processing goes on.
                Call frmLocation.GetPositionFromName(txt(i + 3), txt(i + 4), txt(i + 5), blnError, udtLocation, False)
                If Not blnError Then MsgBox("Error in row " & j)
                'Obtain full data for location
                Call frmLocation.EvaluateLoc(udtLocation)
                ' DateFromString must run before the EvaluateDate calls in each criterion below
                ' read udtDate.
                If blnError Then
                    Call frmDate.DateFromString(txt(i + 7), blnError)
                End If
                Select Case udtAnalyze.intCriterion
                    ' Criterion 0 writes the place, date and sighting columns, the minutes between
                    ' the Sun's set or rise and the first sighting, the last sighting time, the
                    ' extra columns and the values returned by getArcsEtc.
                    Case 0
                        dblDate = frmDate.EvaluateDate(udtDate, blnError)
                        Call frmLocation.EvaluateLoc(udtLocation)
                        ' The instant is the date plus half a day minus the longitude at 1/360 day
                        ' per degree; for longitude 30 that is date + 0.5 - 0.0833 = date +
                        ' 0.4167.
                        Call getArcsEtc(dblDate + 0.5 - udtLocation.dblLongitude / 360, _
                                                            dblLag, dblLSaw, dblTopoARCV, dblTopoElong, dblTimeSR)
                        Buffer = txt(i) & "," & VB6.Format(udtLocation.dblLatitude, "##0.00") & "," & VB6.Format(udtLocation.dblLongitude, "##0.00") & "," & udtLocation.dblHeight _
                            & "," & txt(i + 7) & "," & txt(i + 8) & "," & txt(i + 10) & "," & txt(i + 11)
                        If udtAnalyze.blnEvening Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        Else
                            frmTime.TimeFromString(txt(i + 16), txt(i + 8), inDay, blnError)
                        End If
                        ' The Sun's set or rise time for the day, chosen by blnEvening, comes back
                        ' in dblTSR on the same day-number scale as dblDate + dblTime.
                        Call MoonSight.RiseSet("Sun", CInt(Int(dblDate + 0.5 - udtLocation.dblLongitude / 360)), udtAnalyze.blnEvening, dblTSR, True, blnNoRise, blnNoSet, blnError, 0, True, 0)
                        Call frmTime.EvaluateTime(blnError)
                        ' dblDate is evaluated again with inDay so that it matches the sighting
                        ' time just parsed against the zone in column 8.
                        dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                        If blnFirstApp Then
                            If udtAnalyze.blnEvening Then
                                ' The gap is rounded to whole minutes: 25.4 minutes after the Sun
                                ' event gives Int(25.4 + 0.5) = 25. In the morning the subtraction
                                ' is reversed so that a sighting before sunrise also gives a
                                ' positive count.
                                Buffer = Buffer & "," & Int((dblDate + dblTime - dblTSR) * 1440 + 0.5) & ","
                            Else
                                Buffer = Buffer & "," & Int((dblTSR - dblDate - dblTime) * 1440 + 0.5) & ","
                            End If
                        Else
                            Buffer = Buffer & ",,"
                        End If
                        If udtAnalyze.blnEvening Then
                            Buffer = Buffer & txt(i + 15) & ","
                        Else
                            Buffer = Buffer & txt(i + 16) & ","
                        End If
                        Call clsCriterion.Criterion(CInt(Int(dblDate + 0.5 - udtLocation.dblLongitude / 360)), dblHMoon, intAzMoon, intElMoon, dblElong, Criterion, _
                                dblARCV, dblLimObs, dblVis, blnError, 0, 0)
                        ' dblLag and dblLSaw are in days, so 24 and 1440 turn them into hours and
                        ' minutes. The morning branch writes the lag, the lag in minutes and
                        ' dblTimeSR with their signs reversed.
                        If udtAnalyze.blnEvening Then
                            Buffer = Buffer & txt(i + 20) & "," _
                                            & txt(i + 21) & "," _
                                            & txt(i + 22) & "," _
                                            & VB6.Format(dblLag * 24, "##0.0") & "," _
                                            & VB6.Format(dblLSaw * 1440, "##0") & "," _
                                            & VB6.Format(dblTopoARCV, "#0.0") & "," _
                                            & VB6.Format(dblTopoElong, "#0.0") & "," _
                                            & VB6.Format(dblTimeSR, "#0.0") & "," _
                                            & VB6.Format(dblLimObs, "#0.00")
                        Else
                            Buffer = Buffer & txt(i + 20) & "," _
                                            & txt(i + 21) & "," _
                                            & txt(i + 22) & "," _
                                            & VB6.Format(-dblLag * 24, "##0.0") & "," _
                                            & VB6.Format(-dblLSaw * 1440, "##0") & "," _
                                            & VB6.Format(dblTopoARCV, "#0.0") & "," _
                                            & VB6.Format(dblTopoElong, "#0.0") & "," _
                                            & VB6.Format(-dblTimeSR, "#0.0") & "," _
                                            & VB6.Format(dblLimObs, "#0.00")
                        End If
                        PrintLine(2, Buffer)
                    ' Criterion 1 writes the Moon's phase and the HBProbVis values at the first
                    ' and last sighting times, ending with Y when either sighting is present and N
                    ' otherwise.
                    Case 1
                        If udtAnalyze.blnEvening And blnFirstApp Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        ElseIf blnFirstApp Then
                            frmTime.TimeFromString(txt(i + 16), txt(i + 8), inDay, blnError)
                        End If
                        If blnError Then dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                        If blnError And blnFirstApp Then
                            Call frmTime.EvaluateTime(blnError)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            ' dblPhase1 holds the value at the first sighting. MoonTopo is taken
                            ' at the first sighting, or at the last only when there is no first,
                            ' so the phase written comes from the first sighting whenever one
                            ' exists.
                            dblPhase1 = MoonSight.HBProbVis("Moon", dblDate + dblTime, blnError)
                            Call MoonSight.TrueHBody("Moon", dblDate + dblTime, MoonTopo, blnError)
                        End If
                        If blnError And udtAnalyze.blnEvening And blnLastApp Then
                            frmTime.TimeFromString(txt(i + 15), txt(i + 8), inDay, blnError)
                        ElseIf blnError And blnLastApp Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        End If
                        If blnError Then dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                        If blnError And blnLastApp Then
                            Call frmTime.EvaluateTime(blnError)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            dblIllum = MoonSight.HBProbVis("Moon", dblDate + dblTime, blnError)
                            If Not blnFirstApp Then Call MoonSight.TrueHBody("Moon", dblDate + dblTime, MoonTopo, blnError)
                        End If
                        ' For valid records Visibility is run for the day, and its t0Arr(2) sets
                        ' the instant of the Moon's position, replacing any MoonTopo taken above.
                        If blnError And blnValid Then
                            udtVisibilitySave(1).blnUpdated = False
                            Call MoonSight.Visibility("Moon", CInt(Int(dblDate + 0.5 - udtLocation.dblLongitude / 360)), udtAnalyze.blnEvening, _
                                                dblLimObs, t0Arr, blnVisFirst, blnVisLast, dblPhase1, blnError, True, True, False, False, False)
                            Call MoonSight.TrueHBody("Moon", t0Arr(2), MoonTopo, blnError)
                        End If
                        ' Nothing is written for a record whose steps failed; the message after
                        ' this Select then reports its index.
                        If blnError Then
                            If blnFirstApp And blnLastApp Then
                                PrintLine(2, txt(i) & ", " & txt(i + 7) & ", " & MoonTopo.Phase & ", " & dblPhase1 & ", " & dblIllum & ", Y")
                            ElseIf blnFirstApp Then
                                PrintLine(2, txt(i) & ", " & txt(i + 7) & ", " & MoonTopo.Phase & ", " & dblPhase1 & ", , Y")
                            ElseIf blnLastApp Then
                                PrintLine(2, txt(i) & ", " & txt(i + 7) & ", " & MoonTopo.Phase & ", , " & dblIllum & ", Y")
                            Else
                                PrintLine(2, txt(i) & ", " & txt(i + 7) & ", " & MoonTopo.Phase & ", " & dblPhase1 & ", , N")
                            End If
                        End If
                    ' Criterion 2 evaluates the criterion at the first sighting time, or at 0.5 -
                    ' longitude/360 of the day when there is no first sighting, then takes the
                    ' Sun's altitude at the first sighting and the Moon's at the last.
                    Case 2
                        If udtAnalyze.blnEvening And blnFirstApp Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        ElseIf blnFirstApp Then
                            frmTime.TimeFromString(txt(i + 16), txt(i + 8), inDay, blnError)
                        Else
                            dblTime = 0.5 - udtLocation.dblLongitude / 360
                        End If
                        If blnError Then dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                        If blnError Then
                            ' dblTime is evaluated from the parsed text only for a first sighting;
                            ' otherwise the value set above is kept.
                            If blnFirstApp Then Call frmTime.EvaluateTime(blnError)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            Call clsCriterion.Criterion(CInt(Int(dblDate + dblTime + udtLocation.dblLongitude / 360)), dblHMoon, intAzMoon, intElMoon, _
                                    dblElong, Criterion, dblARCV, dblLimObs, dblVis, blnError, 0, 0)
                        End If
                        If blnError And blnFirstApp Then
                            ' For option 9, dblFirstSaw and dblLastSaw still hold this record's
                            ' times from the selection step, so the Sun and Moon are taken at
                            ' their midpoint, and both bodies' set or rise times are fetched for
                            ' the fraction written later.
                            If udtAnalyze.intApparition = 9 Then
                                Call MoonSight.RiseSet("Sun", CInt(Int(dblDate + dblTime + udtLocation.dblLongitude / 360)), _
                                    udtAnalyze.blnEvening, dblTSR, False, blnNoRise, blnNoSet, blnError, 0, False, 0)
                                Call MoonSight.RiseSet("Moon", CInt(Int(dblDate + dblTime + udtLocation.dblLongitude / 360)), _
                                    udtAnalyze.blnEvening, dblTMR, False, blnNoRise, blnNoSet, blnError, 0, False, 0)
                                Call MoonSight.TrueHBody("Sun", (dblFirstSaw + dblLastSaw) / 2, SunTopo, blnError)
                            Else
                                Call MoonSight.TrueHBody("Sun", dblDate + dblTime, SunTopo, blnError)
                            End If
                        End If
                        If udtAnalyze.blnEvening And blnLastApp Then
                            frmTime.TimeFromString(txt(i + 15), txt(i + 8), inDay, blnError)
                        ElseIf blnLastApp Then
                            frmTime.TimeFromString(txt(i + 11), txt(i + 8), inDay, blnError)
                        End If
                        If blnError Then dblDate = frmDate.EvaluateDate(udtDate, blnError) + inDay
                        If blnError And blnLastApp Then
                            Call frmTime.EvaluateTime(blnError)
                            Call frmLocation.EvaluateLoc(udtLocation)
                            If udtAnalyze.intApparition = 9 Then
                                Call MoonSight.TrueHBody("Moon", (dblFirstSaw + dblLastSaw) / 2, MoonTopo, blnError)
                            Else
                                Call MoonSight.TrueHBody("Moon", dblDate + dblTime, MoonTopo, blnError)
                            End If
                        End If
                        ' A line is written only when the criterion's darkness setting is above 1
                        ' or the latitude held in udtPosition lies between 29 and 35 degrees in
                        ' size.
                        If blnError And (Criterion.intDarkness > 1 Or Abs(udtPosition.dblLatitude) > 29 And Abs(udtPosition.dblLatitude) < 35) Then
                            If blnFirstApp And blnLastApp Then
                                If udtAnalyze.intApparition = 9 Then
                                    ' The last value places the middle of the sightings between
                                    ' the Sun event and the Moon event: Sun at 18:00, Moon at
                                    ' 19:00 and a midpoint at 18:30 give 0.5.
                                    Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                                ", " & dblLimObs & ", " & SunTopo.AltTopo & ", " & ( _
                                                (dblFirstSaw + dblLastSaw) / 2 - dblTSR) / (dblTMR - dblTSR) & ", Y"
                                Else
                                    Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                                ", " & dblLimObs & ", " & SunTopo.AltTopo & ", " & MoonTopo.AltTopo & ", Y"
                                End If
                            ElseIf blnFirstApp Then
                                ' Empty fields stand in for the missing altitudes so every line
                                ' keeps the same number of columns; the final code is Y for
                                ' records with a sighting or apparition, O for saw records and N
                                ' for the rest.
                                Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                            ", " & dblLimObs & ", " & SunTopo.AltTopo & ", , Y"
                            ElseIf blnLastApp Then
                                Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                            ", " & dblLimObs & ", , " & MoonTopo.AltTopo & ", Y"
                            ElseIf blnApparition Then
                                Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                            ", " & dblLimObs & ", , , Y"
                            ElseIf blnSaw Then
                                Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                            ", " & dblLimObs & ", , , O"
                            Else
                                Buffer = txt(i) & ", " & txt(i + 7) & ", " & dblElong & ", " & dblHMoon & ", " & dblARCV & _
                                            ", " & dblLimObs & ", , , N"
                            End If

                            ' Every written line ends with the site height and the three extra
                            ' columns 20 to 22.
                            Buffer = Buffer & ", " & udtLocation.dblHeight & ", " & txt(i + 20) & ", " & txt(i + 21) & ", " & txt(i + 22)

                            PrintLine(2, Buffer)
                        End If
                End Select
                ' A record whose steps left blnError False is reported here by its record index.
                If Not blnError Then MsgBox("Invalid entry on line " & j)
            End If
        Next
        FileClose(2)
        ' Leaving here keeps a normal run from falling into the error handler.
        Exit Sub

PROC_ERR:
        ' vbObjectError + 1 comes from the missing-file check on the chosen database. Run-time
        ' error 53 is a file not found, such as a missing SAAO extract, and 70 is a denied
        ' permission, such as a locked Output.txt.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
        ElseIf Err.Number = 53 Then
            MsgBox("Error in AnalyzeSightings " & Err.Description & vbCrLf & "File containing data is missing.")
        ElseIf Err.Number = 70 Then
            MsgBox("Error in AnalyzeSightings " & Err.Description & vbCrLf & "Output.txt file is in use by another application. Close the file and try again.")
        Else
            ' Any other error is printed to the debug output and raised again to the caller with
            ' the same number.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Sub
#End Region
End Class
