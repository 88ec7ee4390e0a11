' Computes the Sun's mean longitude for a date and, from it, the date on which the Sun's
' geocentric declination reaches zero. MeanSun evaluates the mean-longitude polynomial in the time
' returned by clsHBody.ToJ2000. NextEqSol uses that longitude to make a first guess, then refines
' the guess with repeated clsHBody.TrueHBody calls.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class clsSun

    Private Const TPI As Double = 6.28318530717959
    Private Const PI As Double = 3.14159265358979
    ''' <summary>
    ''' Degrees-to-radians factor, pi/180.
    ''' </summary>
    Private Const RADCON As Double = 0.01745329252
    Private Const AU As Integer = 149597870

    Friend Function MeanSun(ByRef dblFix As Double, ByRef blnValid As Boolean) As Double
        'Meeus Chapter 25
        Dim bo As New clsHBody

        On Error GoTo ErrorHandler

        blnValid = True

        ' Inputs beyond this magnitude raise the custom error, which the handler turns into a
        ' message box and blnValid = False instead of a result.
        If Math.Abs(dblFix) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cHBody.RiseSet", "Magnitude of dblFix too large: " & CStr(dblFix))
        End If

        Dim dblT As Double = bo.ToJ2000(dblFix, blnValid)

        MeanSun = FracCirc(280.46646 + dblT * (36000.76983 + 0.0003032 * dblT))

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

    Friend Function NextEqSol(ByRef intEqSol As Short, ByRef dblFix As Double) As String
        Dim blnValid As Boolean
        Dim hb As New clsHBody
        Dim No As Double 'difference in degrees/360 between truesolar with revised date and .000001 accuracy
        Dim NoSub As Double
        Dim udtHBody As HBody

        '
        'Mean longitude of Sun increases (360/365.242 deg)*0.00001 = 0.00001 each second, so (0.00001*365.242/360) each second
        'Golden Number of a day is less than 90*60*60*24 = 7776000, so 0.000112 degree
        NoSub = (360 - Me.MeanSun(dblFix, blnValid)) * 365.242 / 360 + dblFix

        '.000001 degree = 3 seconds.
        Call hb.TrueHBody("Sun", NoSub, udtHBody, blnValid)
        No = udtHBody.DeclGeo
        Do While Math.Abs(No) > 0.00001
            ' Near the equinox the declination changes about 0.398 degree per degree of longitude,
            ' and each degree of longitude takes 365.242/360 days; a declination of 0.1 moves the
            ' estimate by 0.1/0.398*1.01456, about 0.255 day, against the declination's sign.
            NoSub = NoSub - No / 0.398 * 365.242 / 360
            Call hb.TrueHBody("Sun", NoSub, udtHBody, blnValid)
            No = udtHBody.DeclGeo
        Loop

        NextEqSol = strTexts(1294 + intLanguage) & strTime(NoSub, CStr(0), False, False, False, False)

    End Function
End Class
