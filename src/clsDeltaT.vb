' Returns an offset for the day count dblFixed. On the first call, guarded by blnDeltaTread, it
' loads two resource tables and gives each entry a quadratic adjustment. Years from -500 to 2010
' are interpolated from the tables. Other years use a parabola with sine terms, blended into the
' table ends. With blnFromUTC False the year is recomputed from dblFixed minus the offset until
' the offset settles. Bad table data ends the program, while too large a dblFixed only clears
' blnValid.
Option Strict Off
Option Explicit On
Friend Class clsDeltaT
	'--------------------------------------------------------------------------------
	' clsDeltaT - DeltaT functions
	' ------------------------------------------------------------------------------
    Public Function DeltaT(ByRef dblFixed As Double, ByRef blnValid As Boolean, _
                           Optional ByRef blnFromUTC As Boolean = True) As Double
        '--------------------------------------------------------------------------
        ' PastDeltaT read from resource PastDeltaT; DeltaT read from resource DeltaT

        Dim blnDone As Boolean
        Dim dblOldDeltaT As Double
        Dim dblDate, dblYear, dblYearCorrection As Double
        Dim dblTemp(3) As Double

        Dim objReadResource As New clsReadResource

        On Error GoTo Err_Handler

        blnValid = True
        If (Math.Abs(dblFixed) > 10592250 And blnFromUTC) _
                Or (Math.Abs(dblFixed) > 10592280 And Not blnFromUTC) Then
            Err.Raise(vbObjectError + 2, "clsDeltaT.DeltaT", _
                          "Magnitude of dblFixed too large: " & CStr(dblFixed))
        End If

        If Not blnDeltaTread Then
            Dim strResourceArray(0) As String
            Dim intNumRead, intIndex As Integer
            Dim intCount As Int16
            intNumRead = 0

            ' The DeltaT resource must give 196 values (0 to 195) that GetValue accepts with
            ' bounds -10 and 130, and PastDeltaT must give 43 values within 100 to 17000. Too few
            ' values raise the truncation error.
            objReadResource.ReadResource(My.Resources.DeltaT, strResourceArray, intNumRead, "_"c, "'"c, True, ","c)
            intIndex = -1
            intCount = 0
            Do
                intIndex += 1
                If intIndex >= intNumRead Then
                    Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", _
                        "Error in DeltaT file: File truncated at entry: " & intIndex - 1)
                End If
                If Not GetValue(strResourceArray(intIndex), _
                        "Double", -10, 130, True, True) Then
                    Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", _
                        "Invalid number in file DeltaT.txt, entry " & intCount & ": " & _
                        strResourceArray(intIndex))
                End If

                ' Only entries 0 to 167 fall below 19.555. Entry 0 gives 3.355 squared = 11.256,
                ' times 0.12932, so about 1.456 is removed.
                dblYearCorrection = intCount / 50 + 16.2
                dblDeltaT(intCount) = CDbl(strResourceArray(intIndex))
                If dblYearCorrection < 19.555 Then
                    dblDeltaT(intCount) -= 0.1293222399999995 * Square(dblYearCorrection - 19.555)
                End If
                intCount += 1
            Loop Until intCount > 195

            ReDim strResourceArray(0)
            intNumRead = 0
            intIndex = -1
            objReadResource.ReadResource(My.Resources.PastDeltaT, strResourceArray, intNumRead, "_"c, "'"c, True, ","c)
            intCount = 0
            Do
                intIndex += 1
                If intIndex >= intNumRead Then
                    Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", _
                        "Error in PastDeltaT file: File truncated at entry: " & intIndex - 1)
                End If
                If Not GetValue(strResourceArray(intIndex), _
                        "Double", 100, 17000, True, True) Then
                    Err.Raise(vbObjectError + 1, "clsDeltaT.DeltaT", _
                        "Invalid number in file PastDeltaT.txt, entry " & intCount & ": " & _
                        strResourceArray(intIndex))
                End If

                dblYearCorrection = intCount / 2 - 5
                dblPastDeltaT(intCount) = CDbl(strResourceArray(intIndex))
                ' Subtracting a negative coefficient adds the term. Entry 0 (correction -5) gains
                ' about 66.1, and entry 42 (16) gains about 1.39.
                dblPastDeltaT(intCount) -= -0.10965068800000005 * Square(dblYearCorrection - 19.555)
                intCount += 1
            Loop Until intCount > 42

            ReDim strResourceArray(-1)
            blnDeltaTread = True
        End If

        dblDate = 0
        dblOldDeltaT = 0
        blnDone = False
        Do Until blnDone
            ' The offset is converted to days here, and dblDate starts at 0. Example: dblFixed
            ' 730120 gives 730499.5 / 365.25 = 1999.9986.
            dblYear = (dblFixed + 14.25 - dblDate / 86400 + 365.25) / 365.25
            dblYearCorrection = (dblYear - 2000) / 100
            If dblYear < -500 Or dblYear > 2010 Then
                dblDate = dblYear / 100 - 18.6108

                dblDate = 31.3097 * Square(dblDate) - 326.8 + _
                    370 * Math.Sin(0.40251 * (dblDate - 11.48)) - _
                    39.7 * Math.Sin(0.71644 * (dblDate - 13.98))

                ' In effect these cases cover -600 to -500 and 2010 to 2110. The weight reaches 1
                ' at the table end, so the result equals dblPastDeltaT(0) at -500 and
                ' dblDeltaT(195) at 2010.
                If dblYear > -600 And dblYear < 0 Then
                    dblDate -= (dblDate - dblPastDeltaT(0)) * (dblYear + 600) / 100
                ElseIf dblYear < 2110 And dblYear > 0 Then
                    dblDate -= (dblDate - dblDeltaT(195)) * (2110 - dblYear) / 100
                End If
            Else
                ' By these arguments, dblPastDeltaT entry k stands for year -500 + 50k and
                ' dblDeltaT entry k for year 1620 + 2k.
                If dblYear < -475 Then
                    dblTemp(0) = dblPastDeltaT(0)
                    dblTemp(1) = dblPastDeltaT(1)
                    dblDate = Interp(dblTemp, (dblYear + 500) / 50, 2, True)
                ElseIf dblYear < 1575 Then
                    ' For the year 1000, the index is 1475 \ 50 = 29, which gives the years 950,
                    ' 1000 and 1050. The argument is 20 - Int(975 / 50) = 1, the middle entry.
                    dblTemp(0) = dblPastDeltaT(CInt(Int(dblYear) + 475) \ 50)
                    dblTemp(1) = dblPastDeltaT(CInt(Int(dblYear) + 475) \ 50 + 1)
                    dblTemp(2) = dblPastDeltaT(CInt(Int(dblYear) + 475) \ 50 + 2)
                    dblDate = Interp(dblTemp, dblYear / 50 - Int((dblYear - 25) / 50), 3, True)
                ElseIf dblYear < 1600 Then
                    dblTemp(0) = dblPastDeltaT(41)
                    dblTemp(1) = dblPastDeltaT(42)
                    dblDate = Interp(dblTemp, (dblYear - 1550) / 50, 2, True)
                ElseIf dblYear < 1620 Then
                    dblTemp(0) = dblPastDeltaT(42)
                    dblTemp(1) = dblDeltaT(0)
                    dblDate = Interp(dblTemp, (dblYear - 1600) / 20, 2, True)
                ElseIf dblYear < 1621 Then
                    dblTemp(0) = dblDeltaT(0)
                    dblTemp(1) = dblDeltaT(1)
                    dblDate = Interp(dblTemp, (dblYear - 1620) / 2, 2, True)
                ElseIf dblYear >= 2009 Then
                    dblTemp(0) = dblDeltaT(194)
                    dblTemp(1) = dblDeltaT(195)
                    dblDate = Interp(dblTemp, (dblYear - 1616 - 392) / 2, 2, True)
                Else
                    ' For 1700, (1700 - 1621) \ 2 = 39 gives the entries for 1698 to 1702, and the
                    ' argument is 850 - 849 = 1.
                    dblTemp(0) = dblDeltaT((CInt(Int(dblYear) - 1621) \ 2))
                    dblTemp(1) = dblDeltaT((CInt(Int(dblYear) - 1621) \ 2) + 1)
                    dblTemp(2) = dblDeltaT((CInt(Int(dblYear) - 1621) \ 2) + 2)
                    dblDate = Interp(dblTemp, dblYear / 2 - Int((dblYear - 1) / 2), 3, True)
                End If
            End If
            ' From UTC a single pass is enough. Otherwise the loop stops once two successive
            ' offsets differ by less than 100.
            blnDone = blnFromUTC Or (Math.Abs(dblDate - dblOldDeltaT) < 100)
            dblOldDeltaT = dblDate
        Loop

        ' Check to be sure convergence sucessful
        If Math.Abs(dblFixed - dblDate / 86400) > 10592250 And Not blnFromUTC Then
            Err.Raise(vbObjectError + 2, "clsDeltaT.DeltaT", _
                          "Magnitude of dblFixed too large: " & CStr(dblFixed))
        End If

        DeltaT = dblDate

        Exit Function
Err_Handler:
        ' Table errors and a missing resource (error 53) stop the program with End. -2147221502 is
        ' vbObjectError + 2, which clears blnValid.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            FileClose(1)
            End
        ElseIf Err.Number = -2147221502 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            FileClose(1)
            blnValid = False
        ElseIf Err.Number = 53 Then
            MsgBox("Error in clsDeltaT.DeltaT " & Err.Description & vbNewLine & _
                             "File containing deltat data missing.")
            FileClose(1)
            End
        Else
            Err.Raise(Err.Number)
        End If
        DeltaT = dblDate
    End Function

End Class
