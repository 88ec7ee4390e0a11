Imports Microsoft.VisualBasic.Compatibility.VB6

Friend Class clsJDE


    Friend Function jde_fixed(ByRef dblDate As Double, ByRef blnValid As Boolean) As Double
        Dim objDeltaT As New clsDeltaT
        On Error GoTo ErrorHandler

        blnValid = True
        ' DeltaT is evaluated at the uncorrected fixed value and then subtracted. Its validity
        ' comes back through blnValid, and a False result returns the computed value without the
        ' range check.
        jde_fixed = (dblDate - 1721424.5) - objDeltaT.DeltaT(dblDate - 1721424.5, blnValid, False) / 86400
        If Not blnValid Then Exit Function
        If Math.Abs(jde_fixed) > 10592250 Then
            Err.Raise(vbObjectError + 1, "clsJDE.jde_fixed", "Magnitude of jde_fixed too large: " & CStr(jde_fixed))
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

    Friend Function fixed_jde(ByRef dblDate As Double, ByRef blnValid As Boolean) As Double
        Dim objDeltaT As New clsDeltaT
        On Error GoTo ErrorHandler
        blnValid = True
        If Math.Abs(dblDate) > 10592250 Then Err.Raise(vbObjectError + 1, "clsJDE.fixed_jde", "Magnitude of dblDate too large: " & CStr(dblDate))

        ' The reverse conversion adds DeltaT, evaluated at the fixed input with True as the third
        ' argument.
        fixed_jde = dblDate + 1721424.5 + objDeltaT.DeltaT(dblDate, blnValid, True) / 86400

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
