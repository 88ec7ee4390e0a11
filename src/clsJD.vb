Imports Microsoft.VisualBasic.Compatibility.VB6

Friend Class clsJD

    Friend Function jd_fixed(ByRef dblDate As Double, ByRef blnValid As Boolean) As Double
        On Error GoTo ErrorHandler

        blnValid = True
        jd_fixed = dblDate - 1721424.5
        ' The shifted value is already stored, so when this range check fails the function still
        ' returns it, with blnValid False.
        If Math.Abs(jd_fixed) > 10592250 Then
            Err.Raise(vbObjectError + 1, "clsJD.jd_fixed", "Magnitude of jd_fixed too large: " & CStr(jd_fixed))
        End If
        Exit Function

ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    Friend Function fixed_jd(ByRef dblDate As Double, ByRef blnValid As Boolean) As Double
        On Error GoTo ErrorHandler
        blnValid = True
        ' Here the check comes before the assignment, so an out-of-range input returns 0.
        If Math.Abs(dblDate) > 10592250 Then Err.Raise(vbObjectError + 1, "clsJD.fixed_jd", "Magnitude of dblDate too large: " & CStr(dblDate))

        fixed_jd = dblDate + 1721424.5

        Exit Function
ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function


End Class
