' Converts between day numbers and seasonal time, in which the span from sunset to sunrise and the
' span from sunrise to sunset each fill twelve hours. FixToSeasonal brackets a moment between the
' nearest sunrise and sunset from clsHBody.RiseSet and returns a day fraction with 0 at sunset and
' 0.5 at sunrise. ToSeasonal turns that fraction into a 12-hour Mytime, and FromSeasonal maps a
' 12-hour time back onto the sun events around dblDate. A failed RiseSet call, or a range error
' raised here and shown in a message box, leaves blnValid False.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class clsSeasonal
    Friend Function FixToSeasonal(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        Dim blnRise As Boolean
        Dim blnSet As Boolean
        Dim dblSunrise As Double
        Dim dblSunset As Double
        Dim intDay As Short
        Dim objHBody As New clsHBody
        Const mstrModuleName As String = "cSeasonal.FixToSeasonal"

        On Error GoTo ErrorHandler

        blnValid = True
        If System.Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, mstrModuleName, "Magnitude of dblDate too large: " & dblFix)
        End If

        intDay = 0
        ' In this class the third RiseSet argument picks the event: False is used to fetch a
        ' sunrise and True a sunset, each for the integer day in the second argument.
        objHBody.RiseSet("Sun", CInt((Int(dblFix))), False, dblSunrise, True, blnRise, blnSet, blnValid)
        If blnValid = False Then Exit Function
        objHBody.RiseSet("Sun", CInt((Int(dblFix))), True, dblSunset, True, blnRise, blnSet, blnValid)
        If blnValid = False Then Exit Function
        ' While the moment lies before both events, step back a day: fetch the previous day's
        ' sunset, and only if the moment is still earlier move the sunrise back as well. On exit
        ' the pair brackets the moment, e.g. the previous sunset and today's sunrise for a moment
        ' before dawn.
        Do While dblFix < dblSunrise And dblFix < dblSunset
            objHBody.RiseSet("Sun", CInt((Int(dblFix) + intDay - 1)), True, dblSunset, True, blnRise, blnSet, _
                blnValid)
            If blnValid = False Then Exit Function
            If dblFix < dblSunset Then
                intDay = intDay - 1
                objHBody.RiseSet("Sun", CInt((Int(dblFix) + intDay)), False, dblSunrise, True, blnRise, blnSet, _
                    blnValid)
                If blnValid = False Then Exit Function
            End If
        Loop
        ' Mirror of the loop above: step forward to the next sunrise, and move the sunset forward
        ' only once the moment has passed that sunrise.
        Do While dblFix > dblSunset And dblFix > dblSunrise
            objHBody.RiseSet("Sun", CInt((Int(dblFix) + intDay + 1)), False, dblSunrise, True, blnRise, blnSet, _
                blnValid)
            If blnValid = False Then Exit Function
            If dblFix > dblSunrise Then
                intDay = intDay + 1
                objHBody.RiseSet("Sun", CInt((Int(dblFix) + intDay)), True, dblSunset, True, blnRise, blnSet, _
                    blnValid)
                If blnValid = False Then Exit Function
            End If
        Loop

        ' Sunrise later than sunset marks a night bracket, mapped to [0, 0.5); otherwise the
        ' moment is in daylight, mapped to [0.5, 1]. E.g. sunrise 0.25, sunset 0.75 and moment 0.5
        ' give 0.25 / 0.5 / 2 + 0.5 = 0.75.
        If dblSunrise > dblSunset Then
            FixToSeasonal = (dblFix - dblSunset) / (dblSunrise - dblSunset) / 2
        Else
            FixToSeasonal = (dblFix - dblSunrise) / (dblSunset - dblSunrise) / 2 + 0.5
        End If
        ' A moment exactly at sunset in the daylight branch gives 1, the same instant as the next
        ' night's 0.
        If FixToSeasonal = 1 Then FixToSeasonal = 0
        If FixToSeasonal < 0 Or FixToSeasonal >= 1 Then
            Err.Raise(vbObjectError + 1, mstrModuleName, "FixToSeasonal out of range: " & FixToSeasonal)
        End If
        Exit Function
ErrorHandler:
        ' Only errors raised with vbObjectError + 1 become a message box and blnValid = False; any
        ' other error is printed and raised again with its number only.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
            Exit Function
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
    Friend Sub ToSeasonal(ByRef dblFix As Double, ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean)
        Dim clsDMS As New clsDMS
        Dim dblDailyTime As Double
        Const mstrModuleName As String = "cSeasonal.ToSeasonal"

        On Error GoTo ErrorHandler

        blnValid = True
        If System.Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, mstrModuleName, "Magnitude of dblDate too large: " & dblFix)
        End If

        dblDailyTime = FixToSeasonal(dblFix, blnValid)
        If blnValid = False Then Exit Sub


        udtTimeIn.bln24Hr = False
        ' PM marks the daylight half, since fraction 0.5 is sunrise.
        udtTimeIn.blnPM = dblDailyTime >= 0.5
        udtTimeIn.enmTimeType = TimeType.seasonal
        ' Fraction times 24 gives hours, e.g. 0.75 becomes 18.
        clsDMS.ToDMS(dblDailyTime * 24, udtTimeIn.udtDms, True)

        Call frmTime.ToAMPM(udtTimeIn, blnValid)
        ' After ToAMPM the hour must not pass 12:00; only hours and minutes are checked.
        If udtTimeIn.udtDms.intDegreesHours > 12 Or udtTimeIn.udtDms.intDegreesHours = 12 And udtTimeIn.udtDms.intMinutes > 0 Then
            Err.Raise(vbObjectError + 1, mstrModuleName, "Invalid udtTimeIn.udtDms.intDegreesHours: " & udtTimeIn.udtDms.intDegreesHours)
        End If
        Exit Sub
ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
            Exit Sub
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub
    'FromSeasonal caculates the deviation of dblDate from date at 12 noon
    Friend Function FromSeasonal(ByRef udtTime As Mytime, ByRef blnValid As Boolean, ByRef enmType As DateType) As Double
        Dim objHBody As New clsHBody
        Dim clsDMS As New clsDMS
        Dim blnRise As Boolean
        Dim blnSet As Boolean
        Dim dblSunrise As Double
        Dim dblSunset As Double

        On Error GoTo ErrorHandler

        blnValid = True
        ' Hours below 12 lie in the night half, which runs from a sunset to the following sunrise.
        If frmTime.FromAMPM(udtTime, blnValid) < 12 Then
            If udtTime.blnSecondTime Then
                ' Here dblSunrise receives this day's sunset and dblSunset the next day's sunrise,
                ' so the formula interpolates across the night after Int(dblDate).
                objHBody.RiseSet("Sun", CInt((Int(dblDate))), True, dblSunrise, True, blnRise, blnSet, blnValid)
                If blnValid = False Then Exit Function
                objHBody.RiseSet("Sun", CInt((Int(dblDate + 1))), False, dblSunset, True, blnRise, blnSet, blnValid)
                If blnValid = False Then Exit Function
                FromSeasonal = frmTime.FromAMPM(udtTime, blnValid) / 12 * (dblSunset - dblSunrise) + dblSunrise
                If blnValid = False Then Exit Function
            Else
                ' Without blnSecondTime the night before is used: the previous day's sunset to
                ' this day's sunrise.
                objHBody.RiseSet("Sun", CInt((Int(dblDate - 1))), True, dblSunrise, True, blnRise, blnSet, blnValid)
                If blnValid = False Then Exit Function
                objHBody.RiseSet("Sun", CInt((Int(dblDate))), False, dblSunset, True, blnRise, blnSet, blnValid)
                If blnValid = False Then Exit Function
                FromSeasonal = frmTime.FromAMPM(udtTime, blnValid) / 12 * (dblSunset - dblSunrise) + dblSunrise
                If blnValid = False Then Exit Function
            End If
        Else
            ' Daylight half: dblSunrise holds this day's sunset and dblSunset its sunrise, so hour
            ' 12 maps to sunrise and 24 to sunset. E.g. sunrise 100.25, sunset 100.75 and hour 18
            ' give 6 / 12 * 0.5 + 100.25 = 100.5.
            objHBody.RiseSet("Sun", CInt((Int(dblDate))), True, dblSunrise, True, blnRise, blnSet, blnValid)
            If blnValid = False Then Exit Function
            objHBody.RiseSet("Sun", CInt((Int(dblDate))), False, dblSunset, True, blnRise, blnSet, blnValid)
            If blnValid = False Then Exit Function
            FromSeasonal = (frmTime.FromAMPM(udtTime, blnValid) - 12) / 12 * (dblSunrise - dblSunset) + dblSunset
            If blnValid = False Then Exit Function
        End If

        ' Subtracting the integer day leaves 0.5 in that example, an offset from the start of
        ' dblDate's day; night results can fall below 0 or above 1.
        FromSeasonal = FromSeasonal - Int(dblDate)
        Exit Function
ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
            Exit Function
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
End Class
