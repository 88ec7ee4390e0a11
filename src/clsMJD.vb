' Converts a day count between two scales by adding or subtracting a fixed offset of 678576 days.
' Values whose magnitude exceeds 10592250 are reported through blnValid and a message box, and any
' other error is re-raised.
Option Strict On

Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Friend Class clsMJD


    Function mjd_fixed(ByRef dblDate As Double, ByRef blnValid As Boolean) As Double

        On Error GoTo ErrorHandler
        blnValid = True
        ' Example: an input of 0 returns 678576. The range check below tests this result, not the
        ' input.
        mjd_fixed = dblDate + 678576.0#
        If Math.Abs(mjd_fixed) > 10592250.0# Then
            Err.Raise(vbObjectError + 1, "clsJD.mjd_fixed", "Magnitude of mjd_fixed too large: " & mjd_fixed)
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

    Function fixed_mjd(ByRef dblDate As Double, ByRef blnValid As Boolean) As Double

        On Error GoTo ErrorHandler
        blnValid = True
        ' Here the input is tested before subtracting, so an input of exactly 10592250 passes and
        ' yields 9913674.
        If Math.Abs(dblDate) > 10592250.0# Then
            Err.Raise(vbObjectError + 1, "clsJD.fixed_jd", "Magnitude of dblDate too large: " & dblDate)
        End If
        fixed_mjd = dblDate - 678576.0#
        Exit Function

ErrorHandler: 
        ' Only the custom error number raised above clears blnValid. Other errors are printed and
        ' re-raised with the same number.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description,,)
            blnValid = False
        Else
            Debug.Print( TabLayout( Err.Number, Err.Description)) 
            Err.Raise(Err.Number)
        End If
        Exit Function

    End Function

End Class
