' Converts between fixed (Rata Die) day counts and Julian calendar dates, which have separate CE
' and BCE years and no year zero. julian_fixed validates a MyDate and evaluates a closed formula.
' fixed_julian estimates the elapsed year, then calls julian_fixed for 1 January, 1 March and the
' first of the found month to derive the month and the day. Each direction caches its last input
' and result in instance fields. Range errors are shown in a message box and reported as a False
' blnValid; other errors are printed and rethrown.
Imports Microsoft.VisualBasic.Compatibility.VB6

Friend Class clsJulian

    'clsJulian.vb: Contains everything to do with the Julian date system

    Private Const JulianEpoch As Short = -1
    Private udtDateForJulian_Fixed As Main.MyDate
    Private dblJulian_Fixed As Double
    Private intDateForFixed_Julian As Integer
    Private udtDateForFixed_Julian As Main.MyDate

    Function JulianLeapYear(ByRef intYear As Short, ByRef blnCE As Boolean) As Boolean
        ' CE years are leap when divisible by 4. For BCE years the test is year mod 4 = 1, because
        ' BCE year y is elapsed year 1-y, so 1 BCE and 5 BCE are leap.
        JulianLeapYear = (MyMod(intYear, 4) = 0 And blnCE) Or (MyMod(intYear, 4) = 1 And Not blnCE)
    End Function

    Friend Function julian_fixed(ByRef udtDate As Main.MyDate, ByRef blnValid As Boolean) As Integer
        Dim intElapsedYears As Short
        On Error GoTo ErrorHandler
        blnValid = True

        With udtDate
            ' The cached result is returned when every field matches the input of the previous
            ' call.
            If .intDateOfMonth = udtDateForJulian_Fixed.intDateOfMonth And .intMonth = udtDateForJulian_Fixed.intMonth And .intYear = udtDateForJulian_Fixed.intYear And .blnCE = udtDateForJulian_Fixed.blnCE Then
                julian_fixed = dblJulian_Fixed
                Exit Function
            End If
            If Math.Abs(.intYear) > 32765 Then
                Err.Raise(vbObjectError + 1, "cJulian.julian_fixed", "Magnitude of udtDate.intYear too large: " & CStr(.intYear))
            End If
            If .intMonth < 1 Or .intMonth > 12 Then
                Err.Raise(vbObjectError + 1, "cJulian.julian_fixed", "Invalid udtDate.intMonth: " & CStr(.intMonth))
            End If
            ' Rejects day 31 in 30-day months and in February, day 30 in February, and 29 February
            ' outside leap years.
            If .intDateOfMonth < 1 Or .intDateOfMonth > 31 Or (.intDateOfMonth = 31 And (.intMonth = 2 Or .intMonth = 4 Or .intMonth = 6 Or .intMonth = 9 Or .intMonth = 11)) Or (.intMonth = 2 And (.intDateOfMonth = 30 Or (.intDateOfMonth = 29 And Not JulianLeapYear(.intYear, .blnCE)))) Then
                Err.Raise(vbObjectError + 1, "cJulian.julian_fixed", "Invalid udtDate.intDateOfMonth: " & CStr(.intDateOfMonth))
            End If

            ' BCE years become elapsed years counted through zero, so 1 BCE is 0 and 2 BCE is -1.
            If .blnCE Then intElapsedYears = .intYear Else intElapsedYears = -.intYear + 1

            ' This treats February as 30 days and corrects below. For 1 March 1 CE it gives
            ' -2+61+1=60, less 2 for a common year, which is 58; this matches 1 January 1 CE at
            ' JulianEpoch -1.
            julian_fixed = CInt(-2 + 365 * (intElapsedYears - 1) + Int((intElapsedYears - 1) / 4) + Int((367 * .intMonth - 362) / 12) + .intDateOfMonth)
            If .intMonth > 2 And JulianLeapYear(.intYear, .blnCE) Then julian_fixed = julian_fixed - 1 Else If .intMonth > 2 Then julian_fixed = julian_fixed - 2

            If Math.Abs(julian_fixed) > 10592252 Then Err.Raise(vbObjectError + 1, "cJulian.julian_fixed", "Magnitude of julian_fixed too large: " & CStr(julian_fixed))

            'that was the actual calculation, now a wrapper
            udtDateForJulian_Fixed.blnCE = .blnCE
            udtDateForJulian_Fixed.intDateOfMonth = .intDateOfMonth
            udtDateForJulian_Fixed.intMonth = .intMonth
            udtDateForJulian_Fixed.intYear = .intYear
            dblJulian_Fixed = julian_fixed
        End With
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


    Friend Sub fixed_julian(ByRef lngDate As Integer, ByRef udtDateOut As Main.MyDate, ByRef blnValid As Boolean)
        'lngDate is Rata Die date

        Dim lngElapsedYears, lngPriorDays As Integer
        Dim tmpCorrectLeapDays As Short
        Dim intYearSign As Short
        On Error GoTo ErrorHandler
        blnValid = True

        ' The bound is checked before the cache, so it applies to repeat calls too.
        If Math.Abs(lngDate) > 10592252 Then
            Err.Raise(vbObjectError + 1, "cJulian.fixed_julian", "Magnitude of lngDate too large: " & CStr(lngDate))
        End If

        udtDateOut.enmDateType = Main.DateType.julian
        ' Zero is excluded because the cache key starts at zero while the cached date is unset.
        If intDateForFixed_Julian = lngDate And lngDate <> 0 Then
            udtDateOut.intDateOfMonth = udtDateForFixed_Julian.intDateOfMonth
            udtDateOut.intMonth = udtDateForFixed_Julian.intMonth
            udtDateOut.intYear = udtDateForFixed_Julian.intYear
            udtDateOut.blnCE = udtDateForFixed_Julian.blnCE
        Else
            ' This estimates the elapsed year: -1 gives floor(1464/1461)=1, which is 1 CE, while
            ' -2 gives floor(1460/1461)=0, which becomes 1 BCE below.
            lngElapsedYears = Int((4 * (lngDate - JulianEpoch) + 1464) / 1461)
            If Math.Abs(lngElapsedYears) > 32765 Then Err.Raise(vbObjectError + 1, "cJulian.fixed_julian", "Magnitude of lngYear too large: " & CStr(lngElapsedYears))
            intYearSign = CShort(lngElapsedYears)
            udtDateOut.blnCE = (intYearSign > 0)
            If Not intYearSign > 0 Then udtDateOut.intYear = -intYearSign + 1 Else udtDateOut.intYear = intYearSign

            udtDateOut.intMonth = 1
            udtDateOut.intDateOfMonth = 1
            ' This is the number of days before lngDate within its year.
            lngPriorDays = lngDate - julian_fixed(udtDateOut, blnValid)
            If Not blnValid Then Exit Sub
            udtDateOut.intMonth = 3
            ' From 1 March on, adding 1 day in a leap year or 2 in a common year restores the
            ' 30-day-February spacing that the month formula assumes.
            If Not lngDate < julian_fixed(udtDateOut, blnValid) Then
                If JulianLeapYear(udtDateOut.intYear, udtDateOut.blnCE) Then tmpCorrectLeapDays = 1 Else tmpCorrectLeapDays = 2
            Else
                tmpCorrectLeapDays = 0
            End If
            If Not blnValid Then Exit Sub
            ' For 1 March 1 CE, 59 prior days plus 2 gives floor((732+373)/367)=3. For 28
            ' February, 58 plus 0 gives floor(1069/367)=2.
            udtDateOut.intMonth = Int((12 * (lngPriorDays + tmpCorrectLeapDays) + 373) / 367)
            ' The day is the offset from the first of the found month, plus one.
            udtDateOut.intDateOfMonth = CShort(Int(lngDate - julian_fixed(udtDateOut, blnValid) + 1))
            If Not blnValid Then Exit Sub
            intDateForFixed_Julian = lngDate
            If intYearSign < 0 Then udtDateOut.blnCE = False

            ' The result is checked against the same month and day rules that julian_fixed applies
            ' to its input.
            If udtDateOut.intMonth < 1 Or udtDateOut.intMonth > 12 Then
                Err.Raise(vbObjectError + 1, "cJulian.fixed_julian", "Invalid udtDateout.intMonth: " & CStr(udtDateOut.intMonth))
            End If

            If udtDateOut.intDateOfMonth < 1 Or udtDateOut.intDateOfMonth > 31 Or (udtDateOut.intDateOfMonth = 31 And (udtDateOut.intMonth = 2 Or udtDateOut.intMonth = 4 Or udtDateOut.intMonth = 6 Or udtDateOut.intMonth = 9 Or udtDateOut.intMonth = 11)) Or (udtDateOut.intMonth = 2 And (udtDateOut.intDateOfMonth = 30 Or (udtDateOut.intDateOfMonth = 29 And Not JulianLeapYear(udtDateOut.intYear, udtDateOut.blnCE)))) Then
                Err.Raise(vbObjectError + 1, "cJulian.fixed_julian", "Invalid udtDateout.intDateOfMonth: " & CStr(udtDateOut.intDateOfMonth))
            End If


            'save values for next time through
            udtDateForFixed_Julian.intDateOfMonth = udtDateOut.intDateOfMonth
            udtDateForFixed_Julian.intMonth = udtDateOut.intMonth
            udtDateForFixed_Julian.intYear = udtDateOut.intYear
            udtDateForFixed_Julian.blnCE = udtDateOut.blnCE
        End If
        Exit Sub

ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub

End Class
