' Converts times on the UTC scale between day fractions and Mytime structures and gives the bounds
' of a day. FromUTC turns a Mytime into a fraction of a day. ToUTC turns the fractional part of a
' day number back into a Mytime. StartEndOfDay takes whole-day bounds except for date types 6 and
' above, which go to clsHebrew.StartEndDay. Each method reports its own range errors as
' vbObjectError + 1, which its handler shows in a message box before clearing blnValid; any other
' error is printed and raised again.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class clsUTC

    Friend Function ZeroTime(ByRef dblFix As Double) As Double

        ' The UTC day starts at fraction zero for any date, unlike the true-solar ZeroTime, which
        ' gets its value from clsHBody.Meridian.
        ZeroTime = 0

    End Function
    Friend Function FromUTC(ByRef udtTime As Mytime, ByRef blnValid As Boolean, ByRef enmType As DateType, Optional ByRef blnAllow2ndTime As Boolean = False) As Double
        'This function converts the local date and time to UTC
        'It passes back udtTime unchanged
        Dim dms As New clsDMS
        Dim bod As New clsSun
        Dim TShift As New clsHebrew

        On Error GoTo ErrorHandler

        blnValid = True

        ' FromAMPM gives hours, so dividing by 24 yields a day fraction; 18:00 becomes 0.75.
        FromUTC = frmTime.FromAMPM(udtTime, blnValid) / 24
        If Not blnValid Then Exit Function

        ' A second occurrence of the same clock time falls one day later, so 0.75 becomes 1.75.
        If udtTime.blnSecondTime Then FromUTC = FromUTC + 1
        If enmType = DateType.Hebrew Or enmType = DateType.Islamic Then
            Call TShift.AdjustTime(CInt(Int(dblDate)), FromUTC, blnValid, udtTime.blnSecondTime)
        ElseIf udtTime.blnSecondTime And Not blnAllow2ndTime Then

            Err.Raise(vbObjectError + 1, "cUTC.FromUTC", "blnSecondTime cannot occur with udtDateType: " & CStr(udtDate.enmDateType))

        End If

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
    Friend Sub ToUTC(ByRef dblFix As Double, ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean)
        'dblFix is generally Julian Dates Noon of days to be converted
        'udtTimeIn fills the rest of the TimeType for the day in question

        Dim dms As New clsDMS

        On Error GoTo ErrorHandler

        blnValid = True

        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cUTC.ToUTC", "Magnitude of dblDate too large: " & CStr(dblFix))
        End If

        udtTimeIn.enmTimeType = TimeType.utc

        ' Int rounds toward minus infinity, so the fraction stays in [0, 1) for negative inputs
        ' too; dblFix = -0.25 gives Int = -1 and 0.75 day, which is 18 hours.
        Call dms.ToDMS((dblFix - Int(dblFix)) * 24, udtTimeIn.udtDms, True)

        udtTimeIn.blnSecondTime = False

        If udtTimeIn.udtDms.intDegreesHours > 23 Then
            Err.Raise(vbObjectError + 1, "cUTC.ToUTC", "Invalid udtTimeIn.udtDms.intDegreesHours: " & CStr(udtTimeIn.udtDms.intDegreesHours))
        End If

        Call frmTime.ToAMPM(udtTimeIn, blnValid)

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
    ''' <summary>
    ''' Takes blnValid before intDayShift, the reverse of the clsTrueSolar version's argument order.
    ''' </summary>
    Friend Sub StartEndOfDay(ByRef dblFix As Double, ByRef enmDateType As DateType, ByRef dblStart As Double, ByRef dblEnd As Double, ByRef blnValid As Boolean, ByRef intDayShift As Short)

        Dim ms As New clsHebrew

        On Error GoTo ErrorHandler

        blnValid = True

        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cUTC.StartEndOfDay", "Magnitude of dblDate too large: " & CStr(dblFix))
        End If

        intDayShift = 0
        If enmDateType < 6 Then
            dblStart = Int(dblFix)
            dblEnd = dblStart + 1
        Else
            Call ms.StartEndDay(dblFix, dblStart, dblEnd, blnValid, intDayShift)
            If Not blnValid Then Exit Sub
        End If


        ' These checks apply to both branches: the end may not precede the start or lie more than
        ' 2.002 days after it, and each bound must lie within 1.3 days of dblFix on its own side;
        ' dblFix = 100.4 gives 100 and 101, which pass.
        If dblEnd < dblStart Or dblEnd > dblStart + 2.002 Then
            Err.Raise(vbObjectError + 1, "cUTC.StartEndOfDay", "Difference between dblEnd and dblStart out of range: " & CStr(dblEnd) & " - " & CStr(dblStart) & " = " & CStr(dblEnd - dblStart))
        End If
        If dblStart > dblFix Or dblStart < dblFix - 1.3 Then
            Err.Raise(vbObjectError + 1, "cUTC.StartEndOfDay", "Difference between dblFix and dblStart out of range: " & CStr(dblFix) & " - " & CStr(dblStart) & " = " & CStr(dblFix - dblStart))
        End If
        If dblEnd < dblFix Or dblEnd > dblFix + 1.3 Then
            Err.Raise(vbObjectError + 1, "cUTC.StartEndOfDay", "Difference between dblEnd and dblFix out of range: " & CStr(dblEnd) & " - " & CStr(dblFix) & " = " & CStr(dblEnd - dblFix))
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


End Class
