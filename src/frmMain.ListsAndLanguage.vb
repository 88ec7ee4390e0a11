' Reads the daylight-saving changeover rule for a location, saves the current location when the
' form closes, and rebuilds the shared option combo box as a list of bodies or of date types.
' GetNTZ moves a caller-owned line index forward through six fields. It checks each field with
' Main.GetValue before storing it, and turns format errors into a cleared flag instead of an
' exception. The option handlers clear blnAllowChange while the list is rebuilt and then call
' Evaluate. Display strings come from strTexts, indexed by a base plus intLanguage, and the item
' bases step by two.
Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ' This flag works with the isChangingLanguage flag to trap recursion caused by redrawing the combo box
    ''' <summary>
    ''' Reads six consecutive lines after intLineNumber: hour 0-23, day of week 0-6, week 0-5, date
    ''' 0-31, month 1-12, then date type. On return intLineNumber points at the last line consumed,
    ''' so the caller continues from the next one.
    ''' </summary>
    Friend Sub GetNTZ(ByRef udtTZDST As Main.ClockChange, _
                      ByRef strLines() As String, _
                      ByRef intLineNumber As Integer, _
                      ByVal intLines As Integer, _
                      ByRef blnFoundData As Boolean)
        ' Errors raised with LunaError.FileFormat are caught below and reported through
        ' blnFoundData; any other error is printed and raised again to the caller.
        On Error GoTo ErrorHandler
        ' Starts as True and is cleared only by the error handler.
        blnFoundData = True
        ' The index is advanced before each read, so on entry it must point at the line just
        ' before the hour field.
        intLineNumber += 1

        ' With intLines = 10 and the index advanced to 10, this raises, and the message reports
        ' entry 9, the last line that exists.
        If intLineNumber >= intLines Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", _
                                "Error in location file: File truncated at entry: " & (intLineNumber - 1))
        End If

        ' The text is validated before CShort converts it, so a bad line produces a format error
        ' rather than a conversion error.
        If Not Main.GetValue(CStr(strLines(intLineNumber)), _
                           "Long", 0, 23, True, True) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST changeover hour ")
        End If

        udtTZDST.intHour = CShort(strLines(intLineNumber))

        intLineNumber += 1
        If intLineNumber >= intLines Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", _
                                "Error in location file: File truncated at entry: " & (intLineNumber - 1))
        End If
        If Not Main.GetValue(CStr(strLines(intLineNumber)), _
                           "Long", 0, 6, True, True) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST changeover day of week")
        End If
        udtTZDST.intDayOfWeek = CShort(strLines(intLineNumber))

        intLineNumber += 1
        If intLineNumber >= intLines Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", _
                                "Error in location file: File truncated at entry: " & (intLineNumber - 1))
        End If
        If Not Main.GetValue(CStr(strLines(intLineNumber)), _
                           "Long", 0, 5, True, True) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST changeover week")
        End If
        udtTZDST.intWeekNo = CShort(strLines(intLineNumber))

        intLineNumber += 1
        If intLineNumber >= intLines Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", _
                                "Error in location file: File truncated at entry: " & (intLineNumber - 1))
        End If
        If Not Main.GetValue(CStr(strLines(intLineNumber)), _
                           "Long", 0, 31, True, True) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST date of month")
        End If
        udtTZDST.intDate = CShort(strLines(intLineNumber))

        intLineNumber += 1
        If intLineNumber >= intLines Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", _
                                "Error in location file: File truncated at entry: " & (intLineNumber - 1))
        End If
        If Not Main.GetValue(CStr(strLines(intLineNumber)), _
                           "Long", 1, 12, True, True) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST month")
        End If
        udtTZDST.intMonthNo = CShort(strLines(intLineNumber))

        ' Cross-field check that runs once both date and month are known: day 31 is rejected in
        ' months 2, 4, 6, 9 and 11, and day 30 in month 2. Day 29 in month 2 and day 0 still pass.
        If (udtTZDST.intDate = 31 And (udtTZDST.intMonthNo = 2 Or udtTZDST.intMonthNo = 4 Or udtTZDST.intMonthNo = 6 Or udtTZDST.intMonthNo = 9 Or udtTZDST.intMonthNo = 11)) _
            Or (udtTZDST.intDate = 30 And udtTZDST.intMonthNo = 2) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST date of month")
        End If

        intLineNumber += 1
        If intLineNumber >= intLines Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", _
                                "Error in location file: File truncated at entry: " & (intLineNumber - 1))
        End If
        ' Only the exact texts "Gregorian" and "Hebrew" are accepted below; any other text that
        ' passes this check still fails at the Else branch.
        If Not Main.GetValue(CStr(strLines(intLineNumber)), _
                           "String", 0, 7, True, True) Then
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST date type")
        End If
        If strLines(intLineNumber) = "Gregorian" Then
            udtTZDST.enmDateType = Main.DateType.gregorian

        ElseIf strLines(intLineNumber) = "Hebrew" Then
            udtTZDST.enmDateType = Main.DateType.Hebrew
        Else
            Err.Raise(vbObjectError + LunaError.FileFormat, "GetNTZ", "Invalid DST date type")
        End If

        ' Skips the handler on success, leaving the index on the date-type line.
        GoTo exitSubGetNTZ
ErrorHandler:
        If Err.Number = vbObjectError + LunaError.FileFormat Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description & vbCrLf & _
                    "Data from last saved location corrupted or missing.")
            ' On failure the index is left on the offending line, and any fields read before it
            ' have already been written into udtTZDST.
            blnFoundData = False
        Else
            Debug.Print(TabLayout(Err.Number, Err.Source, Err.Description))
            '  Rethrow error to calling proc.
            Err.Raise(Err.Number)
        End If
exitSubGetNTZ:
    End Sub

    ''' <summary>
    ''' Writes the location as 14 lines, one value each: two country/state names, two town names,
    ''' two neighborhood names, then the name-valid flag, latitude, longitude, height, time zone and
    ''' three flags. Booleans are written as their text form, and doubles use the current culture.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim strBuff As String
        Dim intCount As Integer

        ' Save the data for the location.
        strBuff = ""
        For intCount = 0 To 1
            strBuff = strBuff & udtLocation.strCountryState(intCount) & vbCrLf
        Next intCount
        For intCount = 0 To 1
            strBuff = strBuff & udtLocation.strTownCity(intCount) & vbCrLf
        Next intCount
        For intCount = 0 To 1
            strBuff = strBuff & udtLocation.strNeighborhood(intCount) & vbCrLf
        Next intCount
        strBuff = strBuff & udtLocation.blnNameValid & vbCrLf
        strBuff = strBuff & udtLocation.dblLatitude & vbCrLf
        strBuff = strBuff & udtLocation.dblLongitude & vbCrLf
        strBuff = strBuff & udtLocation.dblHeight & vbCrLf
        strBuff = strBuff & udtLocation.dblTZ & vbCrLf
        strBuff = strBuff & udtLocation.blnDST & vbCrLf
        strBuff = strBuff & udtLocation.blnDSTAuto & vbCrLf
        strBuff = strBuff & udtLocation.blnDMSMode & vbCrLf

        ' The relative file name is resolved against the current directory, and False overwrites
        ' any earlier contents.
        My.Computer.FileSystem.WriteAllText("Curloc.txt", strBuff, False)
        FileClose(1)

        ' Ensure that all forms are closed (even if not loaded)
        frmAnalyze.Close()
        frmCriterion.Close()
        frmDate.Close()
        frmGraph.Close()
        frmLocation.Close()
        frmObserver.Close()
        frmOptions.Close()
        frmProgress.Close()
        frmTime.Close()
        frmWeather.Close()
    End Sub

    ''' <summary>
    ''' Fills cboOption with seven fixed entries followed by one entry per star, each in the current
    ''' language.
    ''' </summary>
    Private Sub BodyNameCombo()

        Dim body As clsHBody
        body = New clsHBody
        Dim intRef As Short

        lblOption.Text = strTexts(54 + intLanguage)
        cboOption.Items.Clear()
        cboOption.Items.Add(strTexts(852 + intLanguage))
        cboOption.Items.Add(strTexts(854 + intLanguage))
        cboOption.Items.Add(strTexts(856 + intLanguage))
        cboOption.Items.Add(strTexts(858 + intLanguage))
        cboOption.Items.Add(strTexts(860 + intLanguage))
        cboOption.Items.Add(strTexts(862 + intLanguage))
        cboOption.Items.Add(strTexts(864 + intLanguage))
        ' The star table is loaded only the first time and cached for later rebuilds through
        ' blnStarRead.
        If Not blnStarRead Then
            body.ReadHBody("Star", udtMercury, lngMoonLR, lngMoonB, udtStar)
            blnStarRead = True
        End If
        For intRef = 0 To intNStars - 1
            cboOption.Items.Add(udtStar(intRef).strName(intLanguage))
        Next
        ' intLastPlanet must be below 7 + intNStars, or setting SelectedIndex throws.
        cboOption.SelectedIndex = intLastPlanet
        ' The visible text is also set from the item at the same index.
        cboOption.Text = GetItemString(cboOption, intLastPlanet)
    End Sub

    Private Sub optBody_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBody.CheckedChanged
        Dim Cancel As Boolean
        ' CheckedChanged also fires on the button being unchecked; only the newly checked button
        ' rebuilds the list.
        If eventSender.Checked Then

            Dim body As New clsHBody

            'UPGRADE_WARNING: Event optBody.CheckedChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.9.0/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
            If blnAllowChange Then
                ' blnAllowChange stays False while the combo is cleared and refilled, and this
                ' handler acts only when it is True, so a second trigger during the rebuild does
                ' nothing.
                blnAllowChange = False
                BodyNameCombo()
                blnAllowChange = True
                ' Cancel is a local variable, and its value is discarded after Evaluate returns.
                Evaluate(Cancel)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills cboOption with eight date-type entries and restores the last choice, so
    ''' enmLastDateType must be between 0 and 7.
    ''' </summary>
    Private Sub DateCombo()

        lblOption.Text = strTexts(58 + intLanguage)
        cboOption.Items.Clear()
        cboOption.Items.Add(strTexts(822 + intLanguage))
        cboOption.Items.Add(strTexts(824 + intLanguage))
        cboOption.Items.Add(strTexts(826 + intLanguage))
        cboOption.Items.Add(strTexts(828 + intLanguage))
        cboOption.Items.Add(strTexts(830 + intLanguage))
        cboOption.Items.Add(strTexts(832 + intLanguage))
        cboOption.Items.Add(strTexts(834 + intLanguage))
        cboOption.Items.Add(strTexts(836 + intLanguage))
        cboOption.SelectedIndex = enmLastDateType
        cboOption.Text = GetItemString(cboOption, enmLastDateType)
    End Sub

    Private Sub optConvert_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optConvert.CheckedChanged
        Dim Cancel As Boolean

        ' As with optBody, the work is done only when the button becomes checked.
        If eventSender.Checked Then
            'UPGRADE_WARNING: Event optConvert.CheckedChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.9.0/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
            If blnAllowChange Then
                blnAllowChange = False
                DateCombo()
                blnAllowChange = True
                Evaluate(Cancel)
            End If
        End If
    End Sub

    'UPGRADE_WARNING: Event cboLanguage.SelectedIndexChanged may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.9.0/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cboLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLanguage.SelectedIndexChanged
        Dim Cancel As Boolean

        ' Ignores index changes that happen while the language is being set.
        If isChangingLanguage Then Exit Sub

        ' The new language index is read from strTexts, using the old intLanguage: with
        ' intLanguage = 0 and SelectedIndex = 1 the entry is (1 + 0) * 2 + 1 = 3; with intLanguage
        ' = 1 and SelectedIndex = 0 it is (0 + 2) * 2 + 1 = 5.
        intLanguage = CInt(strTexts(((cboLanguage.SelectedIndex + (intLanguage * 2S)) * 2) + 1))
        ' Right-to-left mode is on only for language 1.
        blnRtl = intLanguage = 1
        ' Language state is set first, then the form is redrawn, and only then is the result
        ' evaluated again.
        Call setLanguage()
        Call MyRedraw()
        Evaluate(Cancel)
    End Sub
End Class
