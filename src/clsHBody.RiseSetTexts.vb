' Builds the localized rise and set report texts for a celestial body at the shared date and time.
' Rise and HBSet follow the same path: they turn dblDate plus dblTime into a day number and call
' RiseSet up to three times. After each call they pick a message from strTexts by the returned
' no-rise and no-set flags, then append the event time formatted by frmDate.WriteDateTime. Each
' call overwrites dblT and both flags, so every message must be built before the next call.
' Failure is reported through blnValid, and the function returns whatever text it had built up to
' that point.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class clsHBody

    '-----------------------------------------------------------------------
    'Compute and Write the Rise- and Settime of a Celestial Body                 
    '
    Friend Function Rise(ByRef strHBody As String, ByRef blnValid As Boolean) As String


        Dim udtCelObj As New clsDMS
        Dim objMoon As New clsMoon
        Dim dblHeigth As Double
        Dim dblT As Double
        Dim lngDate As Integer
        Dim blnNoRise, blnNoSet As Boolean
        Dim udtOutDate As MyDate
        Dim udtOutTime As Mytime
        Dim strWrk As String

        ' Errors jump to clsError, which handles one specific error code and raises every other
        ' error again.
        On Error GoTo clsError
        '
        'Initialize
        blnValid = True
        'Sun needs a special height def of -90 degr.
        If strHBody = "Sun" Then
            ' This value is passed unchanged to all three RiseSet calls below, while HBSet uses
            ' +90 for the Sun.
            dblHeigth = -90
        Else
            'for regular stars we can assume 0 degr.
            dblHeigth = 0
        End If
        'Initialize
        strWrk = "" : Rise = ""
        ' Day number from the combined shared date and time; if ToLngDate clears blnValid, the
        ' function ends and returns an empty string.
        lngDate = frmDate.ToLngDate(dblDate + dblTime, blnValid)
        If blnValid = False Then Exit Function
        ' First call, with third argument False (HBSet passes True here); it fills dblT with the
        ' event time and sets blnNoRise and blnNoSet.
        Call RiseSet(strHBody, lngDate, False, _
            dblT, False, blnNoRise, blnNoSet, blnValid, 0, False, dblHeigth)
        If blnValid = False Then Exit Function
        ' No-set is tested before no-rise, so if both flags come back True the no-set message is
        ' used.
        If blnNoSet Then
            ' Message indices step by 2, so intLanguage is an offset within each pair: with
            ' intLanguage 1 this line reads strTexts 743, 745 and 747, and the CRLF moves the last
            ' part onto its own line.
            Rise = strTexts(742 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(744 + intLanguage) & Chr(13) & Chr(10) & _
                strTexts(746 + intLanguage)
        ElseIf blnNoRise Then
            Rise = strTexts(748 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(750 + intLanguage) _
                & Chr(13) & Chr(10) & strTexts(752 + intLanguage)
        Else
            Rise = strTexts(754 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(756 + intLanguage)
        End If
        'Write for PreCision hours
        frmMain.ToDateTime(CorrectTime(dblT, lngPrecision), udtOutDate, udtDate.enmDateType, _
             udtOutTime, udtTime.enmTimeType, blnValid)
        ' The time below is appended even when a flag was set, using whatever dblT RiseSet
        ' returned.
        If blnValid = False Then Exit Function
        ' Full lngPrecision here; the follow-up lines use one level less, e.g. precision 3 first,
        ' then 2.
        Rise = Rise & frmDate.WriteDateTime(udtOutDate, udtOutTime, strWrk, CShort(lngPrecision), False, False)
        'One on PreCision Level less
        If blnNoSet = False Then
            ' Second call differs from the first only in its fifth argument (True); it overwrites
            ' dblT and both flags. It runs whenever the first call found a set, even if blnNoRise
            ' came back True.
            Call RiseSet(strHBody, lngDate, False, dblT, True, blnNoRise, blnNoSet, blnValid, 0, False, dblHeigth)
            If blnValid = False Then Exit Function
            If blnNoSet Then
                ' Each follow-up line starts with CRLF so it lands below the previous one; 746 and
                ' 752 are reused as the second line of the no-set and no-rise messages.
                Rise = Rise & Chr(13) & Chr(10) & strTexts(758 + intLanguage) _
                    & frmMain.UnTranslateHBody(strHBody) & strTexts(760 + intLanguage) & Chr(13) & Chr(10) & strTexts(746 + intLanguage)
            ElseIf blnNoRise Then
                Rise = Rise & Chr(13) & Chr(10) & strTexts(762 + intLanguage) & frmMain.UnTranslateHBody(strHBody) _
                    & strTexts(764 + intLanguage) & Chr(13) & Chr(10) & strTexts(752 + intLanguage)
            Else
                Rise = Rise & Chr(13) & Chr(10) & strTexts(766 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(768 + intLanguage)
            End If
            'Write PreCision worth of information
            frmMain.ToDateTime(CorrectTime(dblT, lngPrecision - 1), udtOutDate, udtDate.enmDateType, _
                 udtOutTime, udtTime.enmTimeType, blnValid)
            If blnValid = False Then Exit Function
            Rise = Rise & frmDate.WriteDateTime(udtOutDate, udtOutTime, strWrk, lngPrecision - 1, False, False)
            'Add closest Set
            If blnNoSet = False Then
                ' Third call adds True as the tenth argument on top of the second call's settings,
                ' and runs only if the second call also found a set.
                Call RiseSet(strHBody, lngDate, False, dblT, True, blnNoRise, blnNoSet, blnValid, 0, True, dblHeigth)
                If blnValid = False Then Exit Function
                If blnNoSet Then
                    Rise = Rise & Chr(13) & Chr(10) & strTexts(770 + intLanguage) _
                        & frmMain.UnTranslateHBody(strHBody) & strTexts(772 + intLanguage) & Chr(13) & Chr(10) & strTexts(746 + intLanguage)
                ElseIf blnNoRise Then
                    Rise = Rise & Chr(13) & Chr(10) & strTexts(774 + intLanguage) & frmMain.UnTranslateHBody(strHBody) _
                        & strTexts(776 + intLanguage) & Chr(13) & Chr(10) & strTexts(752 + intLanguage)
                Else
                    Rise = Rise & Chr(13) & Chr(10) & strTexts(778 + intLanguage) & frmMain.UnTranslateHBody(strHBody) _
                        & strTexts(780 + intLanguage)
                End If
                frmMain.ToDateTime(CorrectTime(dblT, lngPrecision - 1), udtOutDate, udtDate.enmDateType, _
                     udtOutTime, udtTime.enmTimeType, blnValid)
                If blnValid = False Then Exit Function
                Rise = Rise & frmDate.WriteDateTime(udtOutDate, udtOutTime, strWrk, lngPrecision - 1, False, False)
            End If
        End If
        Exit Function
clsError:
        ' &H80040001 is vbObjectError + 1: it is shown in a message box and reported as blnValid
        ' False, returning the text built so far; any other error is printed to the debug output
        ' and raised again to the caller.
        If Err.Number = &H80040001 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    '-----------------------------------------------------------------------
    'Compute and Write the Next Rise- and Setimes of a Planet
    'conforms to meeus cap. 15
    Friend Function HBSet(ByRef strHBody As String, ByRef blnValid As Boolean) As String


        Dim udtCelObj As New clsDMS
        Dim objMoon As New clsMoon
        Dim dblHeigth As Double
        Dim dblT As Double
        Dim lngDate As Integer
        Dim blnNoRise, blnNoSet As Boolean
        Dim udtOutDate As MyDate
        Dim udtOutTime As Mytime
        Dim strWrk As String

        On Error GoTo clsError
        '
        'Initialize
        blnValid = True
        'Sun needs a special height def of 90 degr.
        If strHBody = "Sun" Then
            ' Opposite sign to the -90 that Rise uses for the Sun; this value goes to every
            ' RiseSet call in this function.
            dblHeigth = 90
        Else
            'for regular stars we can assume 0 degr.
            dblHeigth = 0
        End If
        blnValid = True
        ' strWrk starts empty and is passed to every WriteDateTime call below.
        strWrk = ""
        lngDate = frmDate.ToLngDate(dblDate + dblTime, blnValid)
        ' HBSet is cleared before the blnValid check, so a date that cannot be converted returns
        ' an empty string.
        HBSet = ""
        If blnValid = False Then Exit Function
        'Get relevant Sunset (the one of previous day if Sun gets set before object)
        Call RiseSet(strHBody, lngDate, True, dblT, False, blnNoRise, blnNoSet, blnValid, 0, False, dblHeigth)
        If blnValid = False Then Exit Function
        ' Same flag order and the same no-set and no-rise messages as Rise; only the normal case
        ' uses its own texts 782 and 784.
        If blnNoSet Then
            HBSet = strTexts(742 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(744 + intLanguage) & Chr(13) & Chr(10) & _
                strTexts(746 + intLanguage)
        ElseIf blnNoRise Then
            HBSet = strTexts(748 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(750 + intLanguage) _
                & Chr(13) & Chr(10) & strTexts(752 + intLanguage)
        Else
            HBSet = strTexts(782 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(784 + intLanguage)
        End If
        'Write for PreCision hours
        frmMain.ToDateTime(CorrectTime(dblT, lngPrecision), udtOutDate, udtDate.enmDateType, _
             udtOutTime, udtTime.enmTimeType, blnValid)
        If blnValid = False Then Exit Function
        ' Full-precision time of the first event; the two later lines use lngPrecision - 1.
        HBSet = HBSet & frmDate.WriteDateTime(udtOutDate, udtOutTime, strWrk, CShort(lngPrecision), False, False)
        If blnValid = False Then Exit Function
        'One on PreCision Level less
        If blnNoSet = False Then
            ' Third argument stays True in every call here; otherwise this follows the same
            ' sequence as Rise, with the fifth argument now True.
            Call RiseSet(strHBody, lngDate, True, dblT, True, blnNoRise, blnNoSet, blnValid, 0, False, dblHeigth)
            If blnValid = False Then Exit Function
            If blnNoSet Then
                HBSet = HBSet & Chr(13) & Chr(10) & strTexts(758 + intLanguage) _
                    & frmMain.UnTranslateHBody(strHBody) & strTexts(760 + intLanguage) & Chr(13) & Chr(10) & strTexts(746 + intLanguage)
            ElseIf blnNoRise Then
                HBSet = HBSet & Chr(13) & Chr(10) & strTexts(762 + intLanguage) & frmMain.UnTranslateHBody(strHBody) _
                    & strTexts(764 + intLanguage) & Chr(13) & Chr(10) & strTexts(752 + intLanguage)
            Else
                ' Text 786 opens both this line and the third one, paired with 768 here and 780
                ' there.
                HBSet = HBSet & Chr(13) & Chr(10) & strTexts(786 + intLanguage) & frmMain.UnTranslateHBody(strHBody) & strTexts(768 + intLanguage)
            End If
            'Write PreCision worth of information
            frmMain.ToDateTime(CorrectTime(dblT, lngPrecision - 1), udtOutDate, udtDate.enmDateType, _
                 udtOutTime, udtTime.enmTimeType, blnValid)
            If blnValid = False Then Exit Function
            HBSet = HBSet & frmDate.WriteDateTime(udtOutDate, udtOutTime, strWrk, lngPrecision - 1, False, False)
            'Add closest Set
            If blnNoSet = False And udtLocation.dblHeight >= 0 Then
                ' Unlike in Rise, this third call also needs udtLocation.dblHeight to be zero or
                ' more; with a negative value the text stops after two lines.
                Call RiseSet(strHBody, lngDate, True, dblT, True, blnNoRise, blnNoSet, blnValid, 0, True, dblHeigth)
                If blnValid = False Then Exit Function
                If blnNoSet Then
                    HBSet = HBSet & Chr(13) & Chr(10) & strTexts(770 + intLanguage) _
                        & frmMain.UnTranslateHBody(strHBody) & strTexts(772 + intLanguage) & Chr(13) & Chr(10) & strTexts(746 + intLanguage)
                ElseIf blnNoRise Then
                    HBSet = HBSet & Chr(13) & Chr(10) & strTexts(774 + intLanguage) & frmMain.UnTranslateHBody(strHBody) _
                        & strTexts(776 + intLanguage) & Chr(13) & Chr(10) & strTexts(752 + intLanguage)
                Else
                    HBSet = HBSet & Chr(13) & Chr(10) & strTexts(786 + intLanguage) & frmMain.UnTranslateHBody(strHBody) _
                        & strTexts(780 + intLanguage)
                End If
                frmMain.ToDateTime(CorrectTime(dblT, lngPrecision - 1), udtOutDate, udtDate.enmDateType, _
                     udtOutTime, udtTime.enmTimeType, blnValid)
                If blnValid = False Then Exit Function
                ' Like every earlier line, this appends the formatted time after the message, so a
                ' complete result ends with a time.
                HBSet = HBSet & frmDate.WriteDateTime(udtOutDate, udtOutTime, strWrk, lngPrecision - 1, False, False)
            End If
        End If
        Exit Function
clsError:
        If Err.Number = &H80040001 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

End Class
