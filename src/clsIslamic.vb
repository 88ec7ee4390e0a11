' Converts between Islamic calendar dates and fixed day counts, and looks up localized Islamic
' month names. Islamic_Fixed validates a MyDate and evaluates a closed formula. Fixed_Islamic
' estimates the year, then calls Islamic_Fixed twice to find the month and the day, and keeps its
' last answer in instance fields. Both methods show their own range errors in a message box and
' report them as a False blnValid, and rethrow any other error.
Imports Microsoft.VisualBasic.Compatibility.VB6

Friend Class clsIslamic

    Private Const IslamicEpoch As Integer = 227015

    Private strMonthName As String
    Private intDateForMonthName As Integer
    Private udtDateForMonthName As Main.MyDate
    Private lngMonthName As Short

    ''' <summary>
    ''' A year is leap when (11*year+14) mod 30 is below 11: year 2 gives 36 mod 30 = 6, so it is
    ''' leap, while year 1 gives 25, so it is common.
    ''' </summary>
    Function IslamicLeapYear(ByRef intYear As Short) As Boolean
        Return MyMod(intYear * 11 + 14, 30) < 11
    End Function

    Friend Function Islamic_Fixed(ByRef udtDate As Main.MyDate, ByRef blnValid As Boolean) As Integer
        On Error GoTo ErrorHandler
        blnValid = True
        If Math.Abs(udtDate.intYear) > 32765 Then
            Err.Raise(vbObjectError + 1, "cIslamic.Islamic_fixed", "Magnitude of udtDate.intYear too large: " & CStr(udtDate.intYear))
        End If
        If udtDate.intMonth < 1 Or udtDate.intMonth > 12 Then 'udtDate.intMonth = 12 would work without the leap year test
            Err.Raise(vbObjectError + 1, "cIslamic.Islamic_fixed", "Invalid udtDate.intMonth: " & CStr(udtDate.intMonth))
        End If
        ' Odd months allow 30 days and even months 29, except month 12 of a leap year.
        If udtDate.intDateOfMonth < 1 Or udtDate.intDateOfMonth > 30 Or (udtDate.intDateOfMonth = 30 And udtDate.intMonth Mod 2 = 0 And Not (udtDate.intMonth = 12 And IslamicLeapYear(udtDate.intYear))) Then
            Err.Raise(vbObjectError + 1, "cIslamic.Islamic_fixed", "Invalid udtDate.intDateOfMonth: " & CStr(udtDate.intDateOfMonth))
        End If
        ' The month term is 29 days per month plus floor((6m-1)/11), so month 3 starts 59 days in.
        ' The year term is 354 days per year plus floor((3+11y)/30) leap days. Year 1, month 1,
        ' day 1 gives exactly IslamicEpoch.
        Return udtDate.intDateOfMonth + 29 * (udtDate.intMonth - 1) + Int((6 * udtDate.intMonth - 1) / 11) + (udtDate.intYear - 1) * 354 + Int((3 + 11 * udtDate.intYear) / 30) + IslamicEpoch - 1
ErrorHandler:
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            ' The function then runs on to its end and returns 0.
            blnValid = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    Friend Sub Fixed_Islamic(ByRef lngDate As Integer, ByRef udtDateOut As Main.MyDate, ByRef blnValid As Boolean)
        On Error GoTo ErrorHandler
        blnValid = True
        Dim intYear_Renamed As Integer
        Dim intDoy As Short

        udtDateOut.enmDateType = Main.DateType.Islamic
        ' Zero is excluded because the cache key starts at zero while the cached date is unset.
        If intDateForMonthName = lngDate And lngDate <> 0 Then
            udtDateOut.intDateOfMonth = udtDateForMonthName.intDateOfMonth
            udtDateOut.intMonth = udtDateForMonthName.intMonth
            udtDateOut.intYear = udtDateForMonthName.intYear
        Else
            ' This estimates the year; at the epoch itself, floor(10646/10631) gives year 1.
            intYear_Renamed = Int((30 * (lngDate - IslamicEpoch) + 10646) / 10631)
            If Math.Abs(intYear_Renamed) > 32765 Then Err.Raise(vbObjectError + 1, "cIslamic.Fixed_Islamic", "Magnitude of lngYear too large: " & CStr(intYear_Renamed))
            udtDateOut.intYear = intYear_Renamed
            udtDateOut.intMonth = 1
            udtDateOut.intDateOfMonth = 1
            ' This is the day of the year counted from 0, found by converting 1 Muharram of the
            ' estimated year.
            intDoy = Int(lngDate) - Islamic_Fixed(udtDateOut, blnValid)
            ' Day-of-year 29 gives floor(649/325)=1 and day-of-year 30 gives floor(660/325)=2,
            ' matching a 30-day first month.
            udtDateOut.intMonth = Int((11 * intDoy + 330) / 325)
            udtDateOut.intDateOfMonth = Int(lngDate) - Islamic_Fixed(udtDateOut, blnValid) + 1
            intDateForMonthName = lngDate
            udtDateForMonthName.intDateOfMonth = udtDateOut.intDateOfMonth
            udtDateForMonthName.intMonth = udtDateOut.intMonth
            udtDateForMonthName.intYear = udtDateOut.intYear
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

    Friend Function MonthName_Renamed(ByRef intMonth As Short) As String
        If lngMonthName = intMonth Then
            MonthName_Renamed = strMonthName
        Else
            ' Months sit two entries apart in strTexts, offset by intLanguage; month 1 reads index
            ' 200 plus intLanguage.
            MonthName_Renamed = strTexts(110 + (44 + intMonth) * 2 + intLanguage)
            lngMonthName = intMonth
            strMonthName = MonthName_Renamed

        End If

    End Function

End Class
