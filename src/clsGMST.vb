Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class clsGMST
    '--------------------------------------------------------------------------------
    ' clsGMST
    ' Calculations relating to Greenwich Mean Sidereal Time (GMST)
    '--------------------------------------------------------------------------------

    Friend Function FromGMST(ByRef udtTime As MYTIME, ByRef blnValid As Boolean, ByRef enmType As DateType) As Double
        '----------------------------------------------------------------------------
        ' Given the Greenwich Mean Sidereal Time udtTime on the date dblDate,
        ' return the time as a fraction of a mean solar day.
        '
        ' The input and output parameters are:
        '  udtTime            : udtTime.udtDms holds the time in hours.
        '                     If udtTime.blnSecondTime, then time is for second pass
        '                     through a day-hour.
        '  enmType            : Date type; from DNSixth on, the time is adjusted
        '                     to the day by clsHebrew.AdjustTime.
        '  blnValid           : False if the time is not valid.
        '----------------------------------------------------------------------------
        Const dblSidSolDaysPerMeanSolarDay = 0.99726956633

        Dim objClsDMS As New clsDMS
        Dim objHebrew As New clsHebrew
        Dim dblTemp, dblCentury As Double

        On Error GoTo Err_Handler

        blnValid = True

        ' 1721424.5 turns a fixed date into a Julian day. 2451545 is the Julian day of J2000, so
        ' this gives Julian centuries since J2000.
        dblCentury = (Int(dblDate) + 1721424.5 - 2451545) / 36525

        ' GMST at 0h UT, as a fraction of a day
        dblTemp = (6.697374558 + dblCentury * (2400.0513385167 + _
                dblCentury * (0.000025862 - dblCentury * 0.00000000172))) / 24
        dblTemp -= Int(dblTemp)

        ' Convert input from sexagesimal to decimal
        FromGMST = objClsDMS.FromDMS(udtTime.udtDms, blnValid) / 24 - _
                       dblTemp
        If Not blnValid Then
            Exit Function
        End If
        If udtTime.blnSecondTime Then FromGMST += 1

        ' Convert GMST to UT
        FromGMST = (FromGMST - Int(FromGMST)) * dblSidSolDaysPerMeanSolarDay
        ' A second pass through the same sidereal hour lies one sidereal day later.
        If udtTime.blnSecondTime Then FromGMST += dblSidSolDaysPerMeanSolarDay

        ' Times beyond one day are not valid for date types before DNSixth
        If FromGMST > 1 And enmType < DateType.Hebrew Then
            blnValid = False
        ElseIf Not (enmType < DateType.Hebrew) Then
            objHebrew.AdjustTime(Int(dblDate), FromGMST, blnValid, udtTime.blnSecondTime)
        End If

        Exit Function
Err_Handler:
        ' vbObjectError + 1 is shown to the user and marks the result invalid. Anything else is
        ' raised again.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    Friend Sub ToGMST(ByRef dblFix As Double, ByRef udtTimeIn As MYTIME, ByRef blnValid As Boolean)
        '------------------------------------------------------------------------------
        ' Given the fixed date dblFix, output udtTimeIn, the Greenwich Mean
        ' Sidereal Time. udtTime.blnSecondTime is set when the time falls in
        ' a second pass of the sidereal day.
        '------------------------------------------------------------------------------
        Const dblSidSolDaysPerMeanSolarDay = 0.99726956633

        Dim objClsDMS As New clsDMS
        Dim objClsSun As New clsSun
        Dim objClsUTC As New clsUTC
        Dim dblTemp2, dblSolarTime As Double
        Dim dblCentury, dblBeginDay, dblEndDay As Double
        Dim intDayAdjust As Int16

        On Error GoTo Err_Handler

        blnValid = True
        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cGMST.ToGMST", _
                          "Magnitude of dblDate too large: " & CStr(dblFix))
        End If

        ' With sidereal, interval need only span 24 hours from start of dblDate.
        udtTimeIn.bln24Hr = True
        udtTimeIn.enmTimeType = TimeType.gmst

        ' Centuries are taken from the start of the day, so the start angle below is GMST at 0h.
        dblCentury = (Int(dblFix) + 1721424.5 - 2451545) / 36525

        ' Start the angle at beginning of day
        dblTemp2 = (6.697374558 + dblCentury * (2400.0513385167 + _
                dblCentury * (0.000025862 - dblCentury * 0.00000000172))) / 24

        ' Find start and end of day
        objClsUTC.StartEndOfDay(dblFix, udtDate.enmDateType, dblEndDay, dblBeginDay, blnValid, intDayAdjust)
        If Not blnValid Then Exit Sub

        ' Keep fractional part of a day
        dblTemp2 -= Int(dblTemp2)

        udtTimeIn.blnSecondTime = ((dblFix - dblEndDay) / dblSidSolDaysPerMeanSolarDay >= 1)

        ' Strip off any integer along the way
        dblSolarTime = (dblFix - Int(dblFix)) / dblSidSolDaysPerMeanSolarDay + dblTemp2
        dblSolarTime -= Int(dblSolarTime)
        objClsDMS.ToDMS(dblSolarTime * 24, udtTimeIn.udtDms)
        ' Rounding to a tenth of a second can turn a time just under 24h, such as 23:59:59.96,
        ' into 24:00:00.0.
        If udtTimeIn.udtDms.intDegreesHours > 23 Then
            Err.Raise(vbObjectError + 1, "cGMST.ToGMST", _
                "Invalid udtTimeIn.udtDms.intDegreesHours: " & _
                     udtTimeIn.udtDms.intDegreesHours)
        End If


        Exit Sub
Err_Handler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

    ' Conversion between fix and GMST

    Friend Function FixToGMST(ByRef dblFix As Double, ByRef blnTD As Boolean, ByRef blnValid As Boolean) As Double
        '-----------------------------------------------------------------------
        ' Given the fixed date dblFix, return the Greenwich
        ' mean sidereal time at dblFix, in degrees.
        ' See Meeus, Chapter 10 and 11 for details of algorithm.

        Dim objClsDeltaT As New clsDeltaT
        Dim dblG As Double
        Dim dblProbe As Object

        On Error GoTo Err_Handler

        blnValid = True
        If Math.Abs(dblFix) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cLST.FixToLST", _
                          "Magnitude of dblFix too large: " & CStr(dblFix))
        End If

        'Check to see if time given in terrestrial time
        If blnTD Then
            'Convert terrestrial time to universal time
            FixToGMST = dblFix - objClsDeltaT.DeltaT(Int(dblFix), blnValid, blnFromUTC:=False)
            If Not blnValid Then Exit Function
        Else
            FixToGMST = dblFix
        End If

        ' Centuries past noon, January 1, 2000
        dblG = (FixToGMST - 730120.5) / 36525
        ' dblG × 36525 is days since that noon, and the polynomial gives degrees. At dblG = 0 the
        ' angle is 280.46061837 degrees.
        dblProbe = 280.46061837 + 360.98564736629 * dblG * 36525 + _
                        dblG * dblG * (0.000387933 - dblG / 38710000)
        Return FracCirc(dblProbe)

Err_Handler:
        ' vbObjectError + 1 is shown to the user and marks the result invalid. Anything else is
        ' raised again.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

End Class
