' Computes the Moon's mean longitude in degrees from a date value, using the Meeus polynomial.
' MeanMoon turns the input into T with clsHBody.ToJ2000, evaluates the polynomial, reduces it with
' FracCirc and reports range failures through blnValid.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class clsMoon
    Private Const AU As Integer = 149597870 'km
    Private Const PI As Double = 3.14159265358979

    ' Chapter 45 Fundamental Arguments of the Moon's Orbit
    ' p. 338 in Meeus Astronomy with computer 2nd
    Friend Function MeanMoon(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        Dim [cdate] As New clsHBody
        On Error GoTo Err_Renamed
        ' ToJ2000 also receives blnValid by reference and may clear it.
        blnValid = True

        If (System.Math.Abs(dblFix) > 10592252.0#) Then
            Err.Raise(vbObjectError + 1, "cMoon.MeanMoon", "Magnitude of dblFix too large: " & dblFix)
        End If

        Dim T As Double
        T = [cdate].ToJ2000(dblFix, blnValid)
        ' Holds the cubic and quartic terms, so the next statement evaluates the whole polynomial
        ' in nested form.
        MeanMoon = T * (1.855835023689734E-06 - (T / 65194000.0#))
        MeanMoon = FracCirc(CDbl(218.3164477 + (T * (481267.88123421 - (T * (0.0015786 - MeanMoon))))))
        If (MeanMoon < 0 Or MeanMoon >= 360) Then
            Err.Raise(vbObjectError + 1, "cMoon.MeanMoon", "MeanMoon out of range: " & MeanMoon)
        End If

        Exit Function
Err_Renamed:
        ' Only this method's own range errors end here, showing a message and clearing blnValid;
        ' any other error is printed and raised again to the caller.
        If (Err.Number = vbObjectError + 1) Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
            Exit Function
        End If
        Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
        Err.Raise(Err.Number)
    End Function
End Class
