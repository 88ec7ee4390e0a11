Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class clsTrueSolar

    ''' <summary>
    ''' Converts a true solar time of day into a fraction of a day, shifted by
    ''' udtLocation.dblLongitude/15 hours. Sets blnValid False and leaves early on the first
    ''' step that fails.
    ''' </summary>
    Friend Function FromTrueSolar(ByRef udtTime As Mytime, ByRef blnValid As Boolean, ByRef enmType As DateType) As Double
        Dim dms As New clsDMS
        Dim bod As New clsSun
        Dim shift As Double
        Dim time2 As Mytime
        Dim udtTimeOut As Mytime
        Dim ms As New clsMeanSolar
        Dim TShift As New clsHebrew
        Dim dblLastFix As Double = 1, _
            dblFix As Double = 0, _
            dblLocalTime As Double

        On Error GoTo ErrorHandler

        blnValid = True

        'Convert udtTime temporarily to MeanSolardType
        time2.enmTimeType = TimeType.meansolar
        time2.bln24Hr = udtTime.bln24Hr
        time2.blnPM = udtTime.blnPM
        time2.blnSecondTime = udtTime.blnSecondTime
        time2.udtDms.blnSign = True
        time2.udtDms.dblSeconds = udtTime.udtDms.dblSeconds
        time2.udtDms.intMinutes = udtTime.udtDms.intMinutes
        time2.udtDms.intDegreesHours = udtTime.udtDms.intDegreesHours

        'udtTimeOut will eventually hold truesolar.
        udtTimeOut.enmTimeType = TimeType.truesolar

        ' The loop runs until two successive values of dblFix agree within 1/7200 hour (0.5 s);
        ' the times are kept to tenths of a second, so the last corrections can swing by 0.1 s
        ' each way. The starting values 1 and 0 force at least one pass.
        Do While Math.Abs(dblFix - dblLastFix) > 0.00013888888888888889
            'The following formula works for local time < utc, which is not always true.
            dblLocalTime = (frmTime.FromAMPM(time2, blnValid) - udtLocation.dblLongitude / 15) / 24
            ' Only the fraction of a day is kept. For example, time2 at 12:00 with longitude
            ' 15 gives (12 - 1)/24 = 0.4583.
            shift = Frac(dblLocalTime)
            If Not blnValid Then Exit Function
            ' The second occurrence of a clock time falls one whole day later.
            If time2.blnSecondTime Then shift += 1
            Call ToTrueSolar(dblDate + shift, udtTimeOut, blnValid)
            If Not blnValid Then Exit Function

            dblLastFix = dblFix
            ' Hours between the requested true solar time and the one computed for dblDate +
            ' shift.
            dblFix = frmTime.FromAMPM(udtTime, blnValid) - frmTime.FromAMPM(udtTimeOut, blnValid)
            If Not blnValid Then Exit Function

            ' Wraps the difference into [-12, 12), so 23.5 hours becomes -0.5.
            If dblFix >= 12 Then dblFix = dblFix - 24 Else If dblFix < -12 Then dblFix = dblFix + 24

            'Give udtTimeOut a temporary value equal to meansolar+dblfix)
            Call dms.ToDMS(dblMod(frmTime.FromAMPM(time2, blnValid) + dblFix, 24), udtTimeOut.udtDms, True)
            If Not blnValid Then Exit Function

            'Give udtTimeOut its new value
            udtTimeOut.blnSecondTime = time2.blnSecondTime
            ' udtTimeOut must have blnSecondTime set before ToAMPM rebuilds it.
            Call frmTime.ToAMPM(udtTimeOut, blnValid)
            If Not blnValid Then Exit Function
            time2 = udtTimeOut

        Loop

        ' This is the same longitude shift as inside the loop, applied to time2 after the loop
        ' ends.
        dblLocalTime = (frmTime.FromAMPM(time2, blnValid) - udtLocation.dblLongitude / 15) / 24
        FromTrueSolar = Frac(dblLocalTime)

        If Not blnValid Then Exit Function

        ' Hebrew and Islamic days get their own adjustment from the whole day number, and that
        ' result is returned as is.
        If enmType = DateType.Hebrew Or enmType = DateType.Islamic Then
            Call TShift.AdjustTime(CInt(Int(dblDate)), FromTrueSolar, blnValid, udtTime.blnSecondTime)
            Exit Function
        ElseIf frmTime.opt2.Checked Then
            'Must be mean solar or true solar...not apparent solar
            blnValid = False
            Exit Function
        End If

        Exit Function

ErrorHandler:
        ' vbObjectError + 1 marks this class's own range checks. These are shown to the user
        ' and become blnValid = False. Any other error is printed and raised again with its
        ' number.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function
    ''' <summary>
    ''' Sets udtTimeIn to the true solar time for the Julian date dblFix, taken from the Sun's
    ''' topocentric hour angle.
    ''' </summary>
    Friend Function ToTrueSolar(ByRef dblFix As Double, ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean) As Double
        'dblFix is generally Julian Dates Noon of days to be converted
        'udtTimeIn fills the rest of the TimeType for the day in question

        Dim bod As New clsHBody
        Dim dms As New clsDMS
        Dim udtHbodyOut As HBody
        Dim dblDayFrac As Double

        On Error GoTo ErrorHandler

        blnValid = True

        ' Dates whose magnitude is beyond 10592250 are refused before any body is computed.
        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cTrueSolar.ToTrueSola", "Magnitude of dblDate too large: " & CStr(dblFix))
        End If

        udtTimeIn.enmTimeType = TimeType.truesolar
        udtTimeIn.bln24Hr = udtTime.bln24Hr
        udtTimeIn.blnPM = udtTime.blnPM

        Call bod.TrueHBody("Sun", dblFix, udtHbodyOut, blnValid)
        If Not blnValid Then Exit Function

        ' Hour angle 0 maps to 0.5 day (12:00). Hour angle -90 maps to 0.25 day (06:00).
        dblDayFrac = udtHbodyOut.HourAngTopo / 360 + 0.5
        If dblDayFrac >= 1 Then dblDayFrac = dblDayFrac - 1 Else If dblDayFrac < 0 Then dblDayFrac = dblDayFrac + 1

        Call dms.ToDMS(dblDayFrac * 24, udtTimeIn.udtDms, True)

        ' An hour value of 24 passes only with zero minutes. Anything larger raises a range
        ' error.
        If udtTimeIn.udtDms.intDegreesHours > 24 Or _
                (udtTimeIn.udtDms.intDegreesHours = 24 And udtTimeIn.udtDms.intMinutes > 0) Then
            Err.Raise(vbObjectError + 1, "cTrueSolar.ToTrueSolar", "Invalid udtTimeIn.udtDms.intDegreesHours: " & CStr(udtTimeIn.udtDms.intDegreesHours))
        End If

        Call frmTime.ToAMPM(udtTimeIn, blnValid)

        Exit Function

ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Function
    ''' <summary>
    ''' Finds the start and end of the day chosen by dblFix. intDayShift stays 0 unless
    ''' clsHebrew.StartEndDay sets it.
    ''' </summary>
    Friend Sub StartEndOfDay(ByRef dblFix As Double, ByRef enmDateType As DateType, ByRef dblStart As Double, ByRef dblEnd As Double, ByRef intDayShift As Short, ByRef blnValid As Boolean)
        'Note: dblFix defines which day
        Dim ms As New clsHebrew
        Dim hb As New clsHBody

        On Error GoTo ErrorHandler

        blnValid = True

        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cTrueSolar.StartEndOfDay", "Magnitude of dblDate too large: " & CStr(dblFix))
        End If

        intDayShift = 0
        ' Types below 6 are bounded by the Sun's Meridian results at -180 and 180. The rest go
        ' to clsHebrew.StartEndDay.
        If enmDateType < 6 Then
            Call hb.Meridian("Sun", CInt(Int(dblFix)), -180, dblStart, blnValid, -180)
            Call hb.Meridian("Sun", CInt(Int(dblFix)), 180, dblEnd, blnValid, 180)

            'Generally blnValid = False when IFDF or ATC does not occur
            'Range *should* be that of dblFix' -- that may not be exactly human
            'I'm allowing just a little slack on the high end.

            If dblStart < Int(dblFix) - 0.5 - udtLocation.dblLongitude / 360 Or _
                dblStart > Int(dblFix) + 0.5 - udtLocation.dblLongitude / 360 Then
                ' dblStart must lie within Int(dblFix) ± 0.5 days, offset by -longitude/360.
                ' Longitude 90 gives a window of -0.75 to +0.25.
                Err.Raise(vbObjectError + 1, "cTrueSolar.StartEndOfDay", "DblStart out of range: " & CStr(dblStart) & " where dblFix = " & CStr(dblFix))
            End If
            ' dblEnd must not fall below Int(dblFix) + 0.5 - longitude/360.
            If dblEnd < Int(dblFix) + 0.5 - udtLocation.dblLongitude / 360 Or _
                dblStart > Int(dblFix) + 1.5 - udtLocation.dblLongitude / 360 Then
                Err.Raise(vbObjectError + 1, "cTrueSolar.StartEndOfDay", "DblStart out of range: " & CStr(dblStart) & " where dblFix = " & CStr(dblFix))
            End If
        Else
            Call ms.StartEndDay(dblFix, dblStart, dblEnd, blnValid, intDayShift)
        End If

        Exit Sub

ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If

    End Sub
    Friend Function ZeroTime(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        Dim hb As New clsHBody

        On Error GoTo ErrorHandler

        blnValid = True

        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cTrueSolar.ZeroTime", "Magnitude of dblDate too large: " & CStr(dblFix))
        End If

        ' Longitude must be in (-180, 180]. Otherwise the day number offset below would move
        ' by a whole day.
        If udtLocation.dblLongitude > 180 Or udtLocation.dblLongitude <= -180 Then
            Err.Raise(vbObjectError + 1, "cTrueSolar.ZeroTime", "udtLocation.dblLongitude out of range: " & CStr(udtLocation.dblLongitude))
        End If

        Dim intDayShift As Short

        Call hb.Meridian("Sun", CInt(Int(dblFix)), -180, ZeroTime, blnValid, -180)

        ' Subtracting the day number that Meridian was given leaves the day fraction.
        ZeroTime = ZeroTime - Int(dblFix)

        Exit Function
ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

End Class
