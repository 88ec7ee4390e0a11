' Converts between local mean solar clock time and a day fraction referred to the standard
' meridian, using the shared udtLocation longitude. FromMeanSolar reads an AM/PM time through
' frmTime.FromAMPM, and ToMeanSolar writes hours, minutes and seconds back through frmTime.ToAMPM.
' Hebrew and Islamic dates hand time adjustment and day boundaries to clsHebrew; earlier date
' types start the day at local midnight. Custom errors clear blnValid and show a message, while
' other errors are re-raised.
Option Strict On

Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Friend Class clsMeanSolar

    Friend Function FromMeanSolar(ByRef udtTime As Mytime, ByRef blnValid As Boolean, ByRef enmType As DateType) As Double
        Dim objDMS As New clsDMS
        Dim objHebrewOld As clsHebrew
        Dim objSun As New clsSun

        objHebrewOld = New clsHebrew

        On Error GoTo ErrorHandler
        blnValid = True
        ' standard meridian decimal fraction of day
        FromMeanSolar = (frmTime.FromAMPM(udtTime, blnValid) - (udtLocation.dblLongitude / 15)) / 24
        ' If FromAMPM clears blnValid, the unadjusted fraction is returned. Example of that
        ' fraction: 12 hours at longitude 30 gives (12 - 2) / 24 ≈ 0.4167.
        If Not blnValid Then Exit Function
        ' A time flagged as the second occurrence is moved a whole day later.
        If udtTime.blnSecondTime Then FromMeanSolar += 1

        If enmType = DateType.Hebrew Or enmType = DateType.Islamic Then
            ' The integer part of dblDate and the fraction, passed by reference, go to
            ' clsHebrew.AdjustTime, which may change both the fraction and blnValid.
            objHebrewOld.AdjustTime(CInt(Int(dblDate)), FromMeanSolar, blnValid, udtTime.blnSecondTime)
        Else
            ' For other date types, a checked opt2 on frmTime marks the result invalid.
            If frmTime.opt2.Checked Then blnValid = False
        End If

        Exit Function
ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description,,)
            blnValid = False
        Else
            Debug.Print( TabLayout( Err.Number, Err.Description)) 
            Err.Raise(Err.Number)
        End If
        Exit Function


    End Function

    Friend Sub ToMeanSolar(ByRef dblFix As Double, ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean)

        Dim objDMS As New clsDMS

        On Error GoTo ErrorHandler
        blnValid = True
        If Math.Abs(dblFix) > 10592250.0# Then
            Err.Raise(vbObjectError + 1, "cMeanSolar.ToMeanSolar", "Magnitude of dblDate too large: " & dblFix)
        End If

        udtTimeIn.enmTimeType = TimeType.meansolar
        ' The fractional part of dblFix times 24 gives hours past the boundary, and adding
        ' longitude / 15 shifts to local mean time before dblMod with 24. Example: 100.75 at
        ' longitude -90 gives 18 - 6 = 12 hours.
        objDMS.ToDMS( _
            dblMod((dblFix - Int(dblFix)) * 24 + udtLocation.dblLongitude / 15, CShort(24)), _
            udtTimeIn.udtDms, True)

        'Special case.
        If udtTimeIn.udtDms.intDegreesHours = 24 And udtTimeIn.udtDms.intMinutes = 0 And udtTimeIn.udtDms.dblSeconds = 0 Then _
            udtTimeIn.udtDms.intDegreesHours = 0

        ' Only an exact 24:00:00 is folded to midnight above, so any other hour above 23 is raised
        ' as a custom error.
        If udtTimeIn.udtDms.intDegreesHours > 23 Then
            Err.Raise(vbObjectError + 1, "cMeanSolar.ToMeanSolar", "Invalid udtTimeIn.udtDms.intDegreesHours: " & udtTimeIn.udtDms.intDegreesHours)
        End If
        frmTime.ToAMPM(udtTimeIn, blnValid)

        Exit Sub
ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description,,)
            blnValid = False
        Else
            Debug.Print( TabLayout( Err.Number, Err.Description)) 
            Err.Raise(Err.Number)
        End If
        Exit Sub

    End Sub

    Friend Sub StartEndOfDay(ByRef dblFix As Double, ByRef enmDateType As DateType, _
                ByRef dblStart As Double, ByRef dblEnd As Double, ByRef intDayShift As Short, _
                ByRef blnValid As Boolean)
        Dim objJDInd As New clsHebrew

        On Error GoTo ErrorHandler
        blnValid = True
        If Math.Abs(dblFix) > 10592250.0# Then
            Err.Raise(vbObjectError + 1, "cMeanSolar.StartEndOfDay", "Magnitude of dblDate too large: " & dblFix)
        End If

        intDayShift = 0

        ' DateType values ordered before Hebrew take the meridian path. The others use
        ' clsHebrew.StartEndDay, which also sets intDayShift.
        If enmDateType < DateType.Hebrew Then
            'Civil, Julian or Gregorian
            'to properly emulate rounding, use a range inclusive of the start of day but exclusive of the end of day.
            If udtLocation.dblLongitude > 180 Or udtLocation.dblLongitude <= -180 Then
                Err.Raise(vbObjectError + 1, "cMeanSolar.StartEndOfDay", "udtLocation.dblLongitude out of range: " & udtLocation.dblLongitude)
            End If

            ' Shift by the longitude's fraction of a day, floor it, then shift back. Example: 10.9
            ' at longitude 90 gives Int(11.15) - 0.25 = 10.75, so the end is 11.75.
            dblStart = Int(dblFix + udtLocation.dblLongitude / 360) - udtLocation.dblLongitude / 360
            dblEnd = dblStart + 1
            intDayShift = 0

        Else
            'Hebrew or Islamic
            objJDInd.StartEndDay(dblFix, dblStart, dblEnd, blnValid, intDayShift)
        End If
        Exit Sub
ErrorHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description,,)
            blnValid = False
        Else
            Debug.Print( TabLayout( Err.Number, Err.Description)) 
            Err.Raise(Err.Number)
        End If
        Exit Sub

    End Sub

    Friend Function ZeroTime(ByRef dblFix As Double) As Double
        ' Ignores dblFix and matches the start computed in StartEndOfDay for a whole dblFix.
        ' Example: longitude 90 gives -0.25.
        ZeroTime = -udtLocation.dblLongitude / 360
    End Function

End Class
