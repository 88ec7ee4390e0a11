Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Converts between day fractions and local sidereal time for the longitude in udtLocation.
''' </summary>
Friend Class clsLST
    Friend Function FromLST(ByRef udtTime As Mytime, ByRef blnValid As Boolean, ByRef enmType As DateType) As Double
        'Returns the fraction of a day to the current time, given the Mytime
        'If blnValid is returned true, then the udtTime is well-formed, false then no

        Dim clsDMS As New clsDMS
        Dim clsH As New clsHebrew
        Dim dblT, dblGMST As Double

        On Error GoTo ErrorTrap

        blnValid = True

        'Local find the GMST at zero LST using the GMST
        dblT = (Int(dblDate) + 1721424.5 - 2451545) / 36525
        ' Adding 1721424.5 makes a Julian Date, so subtracting 2451545 (J2000.0) and dividing by
        ' 36525 gives Julian centuries. The polynomial gives GMST at 0h UT in hours. The longitude
        ' share is scaled by 0.99726956633, the ratio of the sidereal day to the solar day.
        dblGMST = (6.697374558 + (2400.0513385167 + (0.000025862 - 0.00000000172 * dblT) * dblT) * dblT) / 24 + udtLocation.dblLongitude / 360

        'Subtract the truncated dblGMST to keep the value small.
        dblGMST -= Int(dblGMST)

        'Get the local time and take away dblGMST to get the true fraction
        FromLST = clsDMS.FromDMS(udtTime.udtDms, blnValid) / 24 - dblGMST

        If blnValid = False Then
            Exit Function
        End If

        'Add one to the Date if it is a second-time event
        If udtTime.blnSecondTime = True Then
            FromLST += 1
        End If

        'Convert to mean solar time
        FromLST = (FromLST - Int(FromLST)) * 0.99726956633

        ' A second occurrence of the same sidereal time falls one sidereal day, or 0.99727 solar
        ' day, later.
        If udtTime.blnSecondTime = True Then
            FromLST += 0.9972695663
        End If

        'LST and MST cannot be greater than sidereal day for all but the Gregorian calendar
        If FromLST > 1 And enmType < 6 Then
            ' For types below 6, a result beyond one day is reported through blnValid alone, and
            ' no message is shown.
            blnValid = False
        ElseIf enmType >= 6 Then
            clsH.AdjustTime(Int(dblDate), FromLST, blnValid, udtTime.blnSecondTime)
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

    Friend Sub ToLST(ByRef dblFix As Double, ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean)
        'Converts the fraction of a day (it can be any fraction but typically the fraction to
        'the current time) to the local time, given the Mytime udttime
        'blnValid is returned true if all parts of the date are successful
        'dblDate is passed without checking
        Dim clsDMS As New clsDMS
        Dim dblT, dblGMST As Double

        'This procedure is only called with udttimein of type mt or lt

        On Error GoTo ErrorTrap
        blnValid = True

        'Throws an error if the magnitude of the Date is too large. Only applies to the Gregorian calendar
        If Math.Abs(dblFix) > 10592250 Then
            Err.Raise(vbObjectError + 1, "cLST.ToLST", "Magnitude of dblDate too large: " & dblFix)
        End If

        ' Output is always marked as 24-hour LST.
        udtTimeIn.bln24Hr = True
        udtTimeIn.enmTimeType = TimeType.lst

        'Local find the GMST at zero LST using the GMST
        dblT = (Int(dblFix) + 1721424.5 - 2451545) / 36525
        dblGMST = (6.697374558 + (2400.0513385167 +
            (0.000025862 - 0.00000000172 * dblT) * dblT) * dblT) / 24 + udtLocation.dblLongitude / 360

        'Subtract the truncated dblGMST to keep the value small
        dblGMST -= Int(dblGMST)

        'Convert to mean solar time MST
        udtTimeIn.blnSecondTime = ((dblFix - Int(dblFix)) / 0.99726956633) > 1 And (dblFix - Int(dblFix)) < 1

        'Calculate the true events for LMT and LST
        Dim dblLocal As Double

        ' Dividing by 0.99726956633 turns solar into sidereal time. For example, 0.5 gives
        ' 0.50137, plus dblGMST 0.6 gives 1.10137, which wraps to 0.10137 (2.43 h). The
        ' blnSecondTime flag above marks solar fractions between 0.99727 and 1, where the same
        ' sidereal time occurs twice in one day.
        dblLocal = ((dblFix - Int(dblFix)) / 0.99726956633) + dblGMST
        dblLocal -= Int(dblLocal)

        clsDMS.ToDMS(dblLocal * 24, udtTimeIn.udtDms, True)

        ' Unlike ToLocal, any hour above 23 is raised as an error here.
        If udtTimeIn.udtDms.intDegreesHours > 23 Then
            Err.Raise(vbObjectError + 1, "cLST.ToLST", "Invalid udtTimeIn.udtDms.intDegreesHours: " & udtTimeIn.udtDms.intDegreesHours)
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
    ''' Longitude 90 gives -0.25.
    ''' </summary>
    Friend Function StartOfDay(ByRef dblDate As Double, ByRef udtTime As Mytime, ByRef udtLoc As Location) As Double
        'dblDate is the date in the form of number: the whole part is the integer number of days since the epoch,
        'the fractional part is the time of the day, each as 1/24th of a day
        'An integer part dblDate has time 0. For noon or midnight to be correct, it is necessary to take
        'dblDate at 6 am.
        'The epoch day is at noon - not midnight
        'The result is the fraction to the start of the day

        StartOfDay = -udtLoc.dblLongitude / 360

    End Function

    Friend Function FixToLST(ByRef dblFix As Double, ByRef blnTD As Boolean, ByRef blnValid As Boolean) As Double
        Dim clsGMST As New clsGMST

        'LST is always mean solar time
        On Error GoTo ErrorTrap

        blnValid = True

        If Math.Abs(dblFix) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cLST.FixToLST", "Magnitude of dblFix too large: " & dblFix)
        End If

        'Truly pathological cases cause out-of-bounds errors in Sh3 if not checked here
        If udtLocation.dblLongitude <= -180 Or udtLocation.dblLongitude > 180 Then
            Err.Raise(vbObjectError + 1, "cLST.FixToLST", "Invalid longitude: " & udtLocation.dblLongitude)
        End If

        ' Return leaves before ErrorTrap, so no Exit Function is needed.
        Return FracCirc(clsGMST.FixToGMST(dblFix, blnTD, blnValid) + udtLocation.dblLongitude)

ErrorTrap:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Err.Raise(Err.Number)
        End If
    End Function

End Class
