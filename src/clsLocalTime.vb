Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Works out local time zones and converts between day fractions and local clock time, using the
''' shared udtLocation settings.
''' </summary>
Friend Class clsLocalTime
    '---------------------------------------------------------------------------------------
    ' Module    : clsLocalTime
    ' DateTime  : 21/08/2005 14:12
    ' Purpose   : Class to implement the time zone
    '---------------------------------------------------------------------------------------
    Friend Function GetTZ(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        'Returns the time zone in effect for the date
        'dblDate is the fix from midnight essentially in the form of a date, which is exactly 1 greater than the lunacal
        'pblnValid is returned false if the date is not well-formed

        Dim clsGreg As New clsGregorian
        ' The result is in hours. With automatic DST it is the zone of the udtLocation.udtTZ
        ' period covering dblFix, plus one hour when that period's rules put dblFix inside DST.
        Dim clsHeb As New clsHebrew
        Dim clsDMS As New clsDMS
        Dim intDay As Short
        Dim intMonth As Short
        Dim dblBC As Double
        Dim intWeek As Short
        Dim intStartLast, intEndLast As Short


        ' Errors raised here with vbObjectError + 1 are shown to the user and returned as blnValid
        ' = False, with GetTZ left at 0. Any other error number is printed to debug output and
        ' raised again.
        On Error GoTo ErrorTrap

        blnValid = True

        'Throws an error if the magnitude of the Date is too large. Only applies to the Gregorian calendar
        If Math.Abs(dblFix) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cLocalTime.GetTZ", "Magnitude of dblDate too large: " & dblFix)

        End If

        'Just return the constant time zone if auto is not selected
        If udtLocation.blnDSTAuto = False Then
            ' Without automatic DST, the user's DST switch simply adds one hour to the fixed zone.
            If udtLocation.blnDST = True Then
                GetTZ = udtLocation.dblTZ + 1
            Else
                GetTZ = udtLocation.dblTZ
            End If
        Else

            'Find the Time Zone at the required date
            Dim x As Short
            x = 0
            ' The scan stops at the first period not flagged blnLast, or whose dblLast is on or
            ' after dblFix. If neither is found, it stops at entry intNTZ - 1, so x never runs
            ' past the list.
            Do Until udtLocation.udtTZ(x).blnLast = False Or udtLocation.udtTZ(x).dblLast >= dblFix Or x >= udtLocation.intNTZ - 1
                x += 1
            Loop

            'Time Zone found
            If udtLocation.udtTZ(x).blnDST = False Then 'No Daylight saving in force this period
                GetTZ = udtLocation.udtTZ(x).dblTZ

            Else 'Daylight saving in force

                'Necessary to start and end DST explicitly
                'Find the start of daylight saving time

                Dim intIndex As Short 'To avoid problems with the index being changed inside the With statement
                intIndex = x
                With udtLocation.udtTZ(intIndex).udtDSTStart
                    If .enmDateType = DateType.gregorian Then
                        ' BeforeOnAfter is read below as -1, 0 or 1, meaning dblFix falls before,
                        ' on or after the clock-change day for this rule.
                        intStartLast = clsGreg.BeforeOnAfter(.intDayOfWeek, .intDate, .intWeekNo, .intMonthNo, dblFix, blnValid)
                        ' On failure GetTZ returns 0, so callers must test blnValid rather than
                        ' the value.
                        If blnValid = False Then
                            Exit Function
                        End If

                    ElseIf .enmDateType = DateType.Hebrew Then
                        intStartLast = clsHeb.BeforeOnAfter(.intDayOfWeek, .intDate, .intWeekNo, .intMonthNo, dblFix, blnValid)
                        If blnValid = False Then
                            Exit Function
                        End If

                    Else
                        Err.Raise(vbObjectError + 1, "cLocalTime.GetTZ", "invalid clock-change date-type." & udtLocation.udtTZ(intIndex).udtDSTStart.enmDateType)

                    End If

                End With

                With udtLocation.udtTZ(intIndex).udtDSTEnd
                    If .enmDateType = DateType.gregorian Then
                        intEndLast = clsGreg.BeforeOnAfter(.intDayOfWeek, .intDate, .intWeekNo, .intMonthNo, dblFix, blnValid)
                        If blnValid = False Then
                            Exit Function
                        End If

                    ElseIf .enmDateType = DateType.Hebrew Then
                        intEndLast = clsHeb.BeforeOnAfter(.intDayOfWeek, .intDate, .intWeekNo, .intMonthNo, dblFix, blnValid)
                        If blnValid = False Then
                            Exit Function
                        End If

                    Else
                        Err.Raise(vbObjectError + 1, "cLocalTime.GetTZ", "invalid clock-change date-type.")

                    End If

                End With

                ' On the start day, GetTZ briefly holds the time of day in hours. With intHour 2,
                ' times up to 2.0 keep the standard zone, 3.0 and later get DST, and 2.5 follows
                ' the user's blnDST switch. If both rules fall on the same day, this branch wins.
                If intStartLast = 0 Then
                    'dblFix is equal to intStartLast
                    GetTZ = clsDMS.FromDMS(udtTime.udtDms, blnValid)
                    If blnValid = False Then
                        Exit Function
                    End If

                    If GetTZ <= udtLocation.udtTZ(x).udtDSTStart.intHour Then
                        'The current time is before the hour that the clocks change
                        GetTZ = udtLocation.udtTZ(x).dblTZ

                    ElseIf GetTZ >= udtLocation.udtTZ(x).udtDSTStart.intHour + 1 Then
                        'The current time is after the hour that the clocks change
                        GetTZ = udtLocation.udtTZ(x).dblTZ + 1

                    Else
                        'dblFix is during the hour when the clocks change
                        If udtLocation.blnDST = True Then
                            GetTZ = udtLocation.udtTZ(x).dblTZ + 1
                        Else
                            GetTZ = udtLocation.udtTZ(x).dblTZ
                        End If

                    End If
                ElseIf intEndLast = 0 Then
                    ' On the day DST ends, the time of day is compared against udtDSTEnd.intHour
                    ' instead.
                    GetTZ = clsDMS.FromDMS(udtTime.udtDms, blnValid)
                    If blnValid = False Then
                        Exit Function
                    End If

                    'dblFix is equal to intEndLast
                    If GetTZ >= udtLocation.udtTZ(x).udtDSTEnd.intHour Then
                        'The current time is after the hour that daylight saving ends
                        GetTZ = udtLocation.udtTZ(x).dblTZ

                    ElseIf GetTZ <= udtLocation.udtTZ(x).udtDSTEnd.intHour - 1 Then
                        'The current time is before the hour that daylight saving ends
                        GetTZ = udtLocation.udtTZ(x).dblTZ + 1

                    Else
                        'dblFix is during the hour when the clocks change
                        If udtLocation.blnDST = True Then
                            GetTZ = udtLocation.udtTZ(x).dblTZ + 1
                        Else
                            GetTZ = udtLocation.udtTZ(x).dblTZ
                        End If

                    End If

                Else
                    ' When the start month comes before the end month, DST lies between the two
                    ' dates. Otherwise DST spans the year end and applies before the end date or
                    ' after the start date.
                    If udtLocation.udtTZ(x).udtDSTStart.intMonthNo < udtLocation.udtTZ(x).udtDSTEnd.intMonthNo Then
                        If intStartLast = -1 Or intEndLast = 1 Then
                            'dblFix is before the summer time start date or after the summer time end date
                            GetTZ = udtLocation.udtTZ(x).dblTZ
                        Else
                            'dblFix is after the summer time start date but before the summer time end date
                            GetTZ = udtLocation.udtTZ(x).dblTZ + 1
                        End If

                    Else
                        If intEndLast = -1 Or intStartLast = 1 Then
                            'dblFix is before the summer time end date or after the summer time start date
                            GetTZ = udtLocation.udtTZ(x).dblTZ + 1
                        Else
                            'dblFix is after the summer time end date but before the summer time start date
                            GetTZ = udtLocation.udtTZ(x).dblTZ
                        End If

                    End If

                End If

            End If

        End If

        ' With DST included, a zone must stay within -14 to +15 hours.
        If GetTZ < -14 Or GetTZ > 15 Then
            Err.Raise(vbObjectError + 1, "cLocalTime.GetTZ", "Magnitude of time zone too large: " & GetTZ)
        End If

        Exit Function

ErrorTrap:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function


    ''' <summary>
    ''' Returns universal time as a fraction of a day, (local hours - zone) / 24. The zone is taken
    ''' for the shared dblDate.
    ''' </summary>
    Friend Function FromLocal(ByRef udtTime As Mytime, ByRef blnValid As Boolean, ByRef enmType As DateType) As Double
        'Returns the fraction of a day to the current time, given the Mytime
        'If blnValid is returned true, then the udtTime is well-formed, false then no

        Dim clsDMS As New clsDMS
        Dim clsH As New clsHebrew
        Dim clsS As New clsSun
        Dim dblTZ As Double

        On Error GoTo ErrorTrap

        blnValid = True

        'Find the current time zone
        dblTZ = GetTZ(dblDate, blnValid)
        If blnValid = False Then
            Exit Function
        End If
        ' For example, 09:00 in zone +2 gives (9 - 2) / 24 = 0.2917. 01:00 in zone +2 gives -1/24,
        ' so the result can be negative.
        FromLocal = (frmTime.FromAMPM(udtTime, blnValid) - dblTZ) / 24

        If blnValid = False Then
            Exit Function
        End If

        If enmType = DateType.Hebrew Or enmType = DateType.Islamic Then
            clsH.AdjustTime(frmDate.ToLngDate(dblDate, blnValid), FromLocal, blnValid, udtTime.blnSecondTime)
        ElseIf udtTime.blnSecondTime = True Then
        End If

        Exit Function
ErrorTrap:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' Only the fractional part of dblFix is used. Int floors, so dblFix = -0.25 is treated as
    ''' fraction 0.75.
    ''' </summary>
    Friend Sub ToLocal(ByRef dblFix As Double, ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean)
        'Converts the fraction of a day (it can be any fraction but typically the fraction to
        'the current time) to the time of day, given the Mytime udttime
        'blnValid is returned true if all parts of the date are successful
        'dblDate is passed without checking

        Dim dblTZ As Double
        Dim clsDMS As New clsDMS

        On Error GoTo ErrorTrap
        blnValid = True

        'Throws an error if the magnitude of the Date is too large. Only applies to the Gregorian calendar
        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cLocal.ToLocal", "Magnitude of dblDate too large: " & dblFix)
        End If

        udtTimeIn.enmTimeType = TimeType.localt

        'Work out the time zone - this is "locked" as DST has length 1 day
        dblTZ = GetTZ(dblFix, blnValid)
        If blnValid = False Then
            Exit Sub
        End If

        ' dblMod wraps into 0-24 hours. Fraction 0.95 (22.8 h) plus zone +3 gives 25.8 h, which
        ' becomes 1.8 h.
        clsDMS.ToDMS(dblMod((dblFix - Int(dblFix)) * 24 + dblTZ, 24), udtTimeIn.udtDms, True)
        ' Rounding in ToDMS can give 24:00:00, which is folded to 0 so the hour stays within 0-23.
        If udtTimeIn.udtDms.intDegreesHours = 24 And udtTimeIn.udtDms.intMinutes = 0 And udtTimeIn.udtDms.dblSeconds = 0 Then
            udtTimeIn.udtDms.intDegreesHours = 0
        End If

        If udtTimeIn.udtDms.intDegreesHours > 23 Then
            Err.Raise(vbObjectError + 1, "cLocal.ToLocal", "Invalid udtTimeIn.udtDms.intDegreesHours: " & udtTimeIn.udtDms.intDegreesHours)
        End If

        frmTime.ToAMPM(udtTimeIn, blnValid)
        Exit Sub

ErrorTrap:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    Friend Sub StartEndOfDay(ByRef dblFix As Double, ByRef enmDateType As DateType, ByRef dblStart As Double, ByRef dblEnd As Double, ByRef intDayShift As Short, ByRef blnValid As Boolean)
        'Returns the start and end fractions of the current day. 1 day is added to each component of an input two-part date
        'and a month is added to the month if the month is Adar II
        'dblFix = midnight of today local time


        On Error GoTo ErrorTrap

        Dim clsHeb As New clsHebrew
        Dim dblTZ As Double

        blnValid = True

        'Throws an error if the magnitude of the Date is too large. Only applies to the Gregorian calendar
        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cLocalTime.StartEndOfDay", "Magnitude of dblDate too large: " & dblFix)
        End If

        intDayShift = 0

        ' Date types below 6 use local midnight to midnight. Types 6 and above take their bounds
        ' and intDayShift from clsHebrew.StartEndDay.
        If enmDateType < 6 Then
            'Get the current TimeZone at the start of today
            dblTZ = GetTZ(dblFix, blnValid)
            ' The same zone is used for both ends, so the day always spans exactly 1. For example,
            ' dblFix 100.9 with zone +2 gives start 100 - 0.0833 = 99.9167 and end 100.9167.
            dblStart = Int(dblFix + (dblTZ / 24)) - (dblTZ / 24)
            dblEnd = Int(dblFix + (dblTZ / 24) + 1) - (dblTZ / 24)
            intDayShift = 0

        Else
            'Get the start and end of day of lunar or whatnot dates
            clsHeb.StartEndDay(dblFix, dblStart, dblEnd, blnValid, intDayShift)
        End If

        ' The rules checked are: end follows start by at most 2.002 days, start lies within 1.05
        ' days before dblFix, and end lies within 1.05 days after it.
        If dblEnd < dblStart Or dblEnd > dblStart + 2.002 Then
            'start and end too close - are they in hours not fractions
            Err.Raise(vbObjectError + 1, "cLocalTime.StartEndOfDay", "Difference between dblEnd and dblStart out of range: " & dblEnd & " - " & dblStart & " = " & dblEnd - dblStart)

        ElseIf dblStart > dblFix Or dblStart < dblFix - 1.05 Then
            'start and end too close - are they in hours not fractions
            Err.Raise(vbObjectError + 1, "cLocalTime.StartEndOfDay", "Difference between dblFix and dblStart out of range: " & dblFix & " - " & dblStart & " = " & dblFix - dblStart)

        ElseIf dblEnd < dblFix Or dblEnd > dblFix + 1.05 Then
            'start and end too close - are they in hours not fractions
            Err.Raise(vbObjectError + 1, "cLocalTime.StartEndOfDay", "Difference between dblEnd and dblFix out of range: " & dblEnd & " - " & dblFix & " = " & dblEnd - dblFix)

        End If
        Exit Sub

ErrorTrap:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    ''' <summary>
    ''' Gives the offset of local midnight from the whole day number. Zone +2 gives -2/24 = -0.0833,
    ''' and an invalid zone gives 0.
    ''' </summary>
    Friend Function ZeroTime(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        'dblDate is the date in the form of number: the whole part is the integer number of days since the epoch,
        'the fractional part is the time of the day, each as 1/24th of a day
        'An integer part dblDate has time 0. For noon or midnight to be correct, it is necessary to take
        'dblDate at 6 am.
        'The epoch day is at noon - not midnight
        'The result is the fraction to the start of the day

        Dim dblTZ As Double

        dblTZ = GetTZ(dblFix, blnValid)

        If blnValid = False Then
            Exit Function
        End If

        ZeroTime = -dblTZ / 24

    End Function

End Class
