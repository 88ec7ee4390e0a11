' A dialog for viewing and editing the shared date record udtDate in eight forms: four day-number
' kinds (fixed, JD, JDE, MJD) and four calendars (Gregorian, Julian, Hebrew, Islamic). It also
' provides helpers that other code calls to convert, evaluate and format dates. Load fills the
' type list, which refills the month list, and then copies udtDate into the controls. OK validates
' the entries, writes them back, marks saved visibility results stale when the date changed, and
' recomputes dblDate through EvaluateDate. Conversions dispatch on DateType to the calendar
' classes. In each method with an error handler, error vbObjectError + 1 shows a message and
' clears blnValid, and any other error is printed and raised again.
Option Explicit On
Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmDate
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Set to True by OK and by Cancel before they close the form, and reset to False at load. When
    ''' the form closes by any other route, FormClosed sees False and runs the OK handler, so the
    ''' entries are committed.
    ''' </summary>
    Dim blnCancelled As Boolean
	
	''' <summary>
	''' Parses a "day/month/year" string into udtDate as a Gregorian date and writes only the type,
	''' day, month and year. For example, "15/3/2020" finds the first slash at 3, giving day "15".
	''' The second scan finds a slash at 5, giving month Mid(4, 1) = "3" and year Mid(6, 4) =
	''' "2020". blnValid is never cleared here, and a CShort conversion error goes straight to the
	''' caller.
	''' </summary>
	Friend Sub DateFromString(ByRef strDate As String, ByRef blnValid As Boolean)
        Dim intI(1) As Short
        blnValid = True
        udtDate.enmDateType = DateType.gregorian
        intI(0) = 1
        ' Stops at the first "/" or at the last character. If there is no slash, intI(0) ends at
        ' Len(strDate).
        While StrComp(Mid(strDate, intI(0), 1), "/") <> 0 And intI(0) < Len(strDate)
            intI(0) = intI(0) + 1
        End While
        udtDate.intDateOfMonth = CShort(Mid(strDate, 1, intI(0) - 1))
        intI(1) = intI(0) + 1
        While StrComp(Mid(strDate, intI(1), 1), "/") <> 0 And intI(1) < Len(strDate)
            intI(1) = intI(1) + 1
        End While
        udtDate.intMonth = CShort(Mid(strDate, intI(0) + 1, intI(1) - intI(0) - 1))
        udtDate.intYear = CShort(Mid(strDate, intI(1) + 1, Len(strDate) - intI(1)))
	End Sub
	
	''' <summary>
	''' Converts a fixed day number into a calendar date in udtDateOut. Only the four calendar types
	''' are supported. A day-number type raises the custom error, which the handler turns into a
	''' message and blnValid = False.
	''' </summary>
	Friend Sub ToDate(ByRef lngFix As Integer, ByRef enmDateType As DateType, ByRef udtDateOut As MyDate, ByRef blnValid As Boolean)
        Dim obj_Greg As clsGregorian
        Dim obj_Heb As clsHebrew
        Dim obj_Islam As clsIslamic
        Dim obj_Jul As clsJulian

        obj_Greg = New clsGregorian
        obj_Jul = New clsJulian
        obj_Heb = New clsHebrew
        obj_Islam = New clsIslamic
	
        ' The four class instances above are created before the handler is armed, so a failure
        ' there reaches the caller unhandled.
        On Error GoTo ErrHandler
        blnValid = True
        Select Case enmDateType
            Case DateType.gregorian
                obj_Greg.fixed_gregorian(lngFix, udtDateOut, blnValid)
            Case DateType.julian
                obj_Jul.fixed_julian(lngFix, udtDateOut, blnValid)
            Case DateType.Hebrew
                obj_Heb.fixed_hebrew(lngFix, udtDateOut, blnValid)
            Case DateType.Islamic
                obj_Islam.Fixed_Islamic(lngFix, udtDateOut, blnValid)
            Case Else
                Err.Raise(vbObjectError + 1, "frmDate.ToDate", "enmDateType: " & enmDateType)
        End Select
        Exit Sub
ErrHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            ' Raises the same number again without the source and description, so the caller sees
            ' only the error number.
            Err.Raise(Err.Number)
        End If
	End Sub

    ''' <summary>
    ''' Copies udtDate into the controls. cboType must already be set, and its month list filled,
    ''' because the month text depends on cboType.SelectedIndex. frmDate_Load ensures this by
    ''' setting cboType first.
    ''' </summary>
    Private Sub Update_Renamed()
        optCE.Checked = udtDate.blnCE
        optBCE.Checked = Not udtDate.blnCE
        txtDayNo.Text = CStr(udtDate.dblDayNumber)
        txtDate.Text = CStr(udtDate.intDateOfMonth)
        ' Month numbers are 1-based and combo indices are 0-based. Every place that converts
        ' between them uses the same plus or minus one.
        cboMonth.SelectedIndex = udtDate.intMonth - 1
        ' No year is passed, so Hebrew month names use the default year -32767.
        cboMonth.Text = MonthName_Renamed(udtDate.intMonth, cboType.SelectedIndex)
        txtYear.Text = CStr(udtDate.intYear)
    End Sub

    ''' <summary>
    ''' Rebuilds the month list for the chosen type: 13 names for Hebrew, 12 for Islamic, and
    ''' Gregorian names for every other type, including Julian and the day-number kinds. It then
    ''' enables either the day-number box or the day, month and year boxes.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboType.SelectedIndexChanged
        Dim obj_Greg As New clsGregorian
        Dim obj_Heb As New clsHebrew
        Dim obj_Islam As New clsIslamic
        Dim i As Short
        Dim intI As Short
        ' The previous month position is saved before Clear() empties the list. With no earlier
        ' selection it is 0, and the list is left unselected.
        intI = cboMonth.SelectedIndex + 1
        Select Case cboType.SelectedIndex
            Case DateType.Hebrew
                cboMonth.Items.Clear()
                For i = 1 To 13
                    cboMonth.Items.Add(obj_Heb.MonthName_Renamed(i))
                Next i
            Case DateType.Islamic
                cboMonth.Items.Clear()
                For i = 1 To 12
                    cboMonth.Items.Add(obj_Islam.MonthName_Renamed(i))
                Next i
            Case Else
                cboMonth.Items.Clear()
                For i = 1 To 12
                    cboMonth.Items.Add(obj_Greg.MonthName_Renamed(i))
                Next i
        End Select
        ' Clamps to the new list length. For example, switching from Hebrew month 13 to Gregorian
        ' gives 13 > 12, so the selection becomes 12 (index 11).
        If intI > cboMonth.Items.Count Then
            intI = cboMonth.Items.Count
        End If
        cboMonth.SelectedIndex = intI - 1
        If cboMonth.SelectedIndex >= cboMonth.Items.Count Then
            cboMonth.SelectedIndex = cboMonth.Items.Count - 1
        End If
        ' The day-number kinds take their value only from txtDayNo, so the calendar fields are
        ' locked for them.
        If cboType.SelectedIndex = DateType.Fixed Or cboType.SelectedIndex = DateType.JD Or cboType.SelectedIndex = DateType.JDE Or cboType.SelectedIndex = DateType.mjd Then
            txtDayNo.Enabled = True
            txtDate.Enabled = False
            cboMonth.Enabled = False
            txtYear.Enabled = False
        Else
            txtDayNo.Enabled = False
            txtDate.Enabled = True
            cboMonth.Enabled = True
            txtYear.Enabled = True
        End If
        ' The era buttons end up enabled for every type.
        If cboType.SelectedIndex = DateType.julian Then
            optBCE.Enabled = True
            optCE.Enabled = True
        Else
            optBCE.Enabled = True
            optCE.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Compares every control with udtDate, using the same conversions that Update_Renamed wrote.
    ''' If anything differs, the user confirms discarding the edits through MyMsgBox. If the user
    ''' declines, the dialog stays open with its entries.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If optCE.Checked <> udtDate.blnCE Or txtDayNo.Text <> CStr(udtDate.dblDayNumber) Or txtDate.Text <> CStr(udtDate.intDateOfMonth) Or cboMonth.SelectedIndex <> udtDate.intMonth - 1 Or cboMonth.Text <> MonthName_Renamed(udtDate.intMonth, cboType.SelectedIndex) Or txtYear.Text <> CStr(udtDate.intYear) Then
            strMsgBox = strTexts(18 + intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
                blnCancelled = True
                ' Cancelling after a confirmed discard also clears the shared changed flag.
                blnChangedInput = False
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Else
            blnCancelled = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Validates the entries and collects every failure into one message under a heading. Only if
    ''' nothing failed does it store the entries in udtDate, refresh dependent state and close with
    ''' OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim strMsg As String
        Dim blnError As Boolean
        Dim blnValid As Boolean
        Dim obj_Greg As New clsGregorian
        Dim obj_Heb As New clsHebrew
        Dim obj_Islam As New clsIslamic
        Dim obj_Jul As New clsJulian
        Dim i As Short
        blnError = False
        strMsg = strTexts(126 + intLanguage)
        ' A SelectedIndex of -1 means no type is chosen. Otherwise the index equals the DateType
        ' value, because frmDate_Load adds the type names in enum order.
        If cboType.SelectedIndex = -1 Then
            strMsg = strMsg & vbNewLine & strTexts(128 + intLanguage)
            blnError = True
        ElseIf cboType.SelectedIndex = DateType.Fixed Or cboType.SelectedIndex = DateType.JD Or cboType.SelectedIndex = DateType.JDE Or cboType.SelectedIndex = DateType.mjd Then
            If Not IsNumeric(txtDayNo.Text) Then
                strMsg = strMsg & vbNewLine & strTexts(130 + intLanguage)
                blnError = True
            End If
        Else
            If cboMonth.SelectedIndex = -1 Then
                strMsg = strMsg & vbNewLine & strTexts(132 + intLanguage)
                blnError = True
            End If
            If Not IsNumeric(txtYear.Text) Then
                strMsg = strMsg & vbNewLine & strTexts(134 + intLanguage)
                blnError = True
            ElseIf Abs(CDbl(txtYear.Text)) > 32766 Then
                strMsg = strMsg & vbNewLine & strTexts(136 + intLanguage)
                blnError = True
            ElseIf CDbl(txtYear.Text) < 1 And optBCE.Checked Then
                strMsg = strMsg & vbNewLine & strTexts(138 + intLanguage)
                blnError = True
            End If
            If Not IsNumeric(txtDate.Text) Then
                strMsg = strMsg & vbNewLine & strTexts(140 + intLanguage)
                blnError = True
            ElseIf (CDbl(txtDate.Text) < 1 Or CDbl(txtDate.Text) > 31) Then
                strMsg = strMsg & vbNewLine & strTexts(142 + intLanguage)
                blnError = True
            ElseIf CDbl(txtDate.Text) = 31 And (cboType.SelectedIndex = DateType.Hebrew Or cboType.SelectedIndex = DateType.Islamic) Then
                strMsg = strMsg & vbNewLine & strTexts(144 + intLanguage)
                blnError = True
            ElseIf (CDbl(txtDate.Text) > 29 And cboMonth.SelectedIndex = 1 Or CDbl(txtDate.Text) = 31 And (cboMonth.SelectedIndex = 3 Or cboMonth.SelectedIndex = 5 Or cboMonth.SelectedIndex = 8 Or cboMonth.SelectedIndex = 10)) And (cboType.SelectedIndex = DateType.gregorian Or cboType.SelectedIndex = DateType.julian) Or CDbl(txtDate.Text) = 30 And (cboMonth.SelectedIndex = 1 Or cboMonth.SelectedIndex = 3 Or cboMonth.SelectedIndex = 5 Or cboMonth.SelectedIndex = 9 Or cboMonth.SelectedIndex = 12) And cboType.SelectedIndex = DateType.Hebrew Or CDbl(txtDate.Text) = 30 And cboMonth.SelectedIndex Mod 2 = 1 And cboMonth.SelectedIndex < 11 And cboType.SelectedIndex = DateType.Islamic Then
                strMsg = strMsg & vbNewLine & strTexts(146 + intLanguage)
                blnError = True
            End If
            ' The leap-year checks run only when every earlier test passed, so the CDbl and CShort
            ' calls on the text fields have numeric input.
            If Not blnError Then
                If cboType.SelectedIndex = DateType.gregorian Then
                    ' A BCE year is turned into an astronomical year as 1 - year before the leap
                    ' test. For example, 1 BCE gives 0 and 5 BCE gives -4. The Julian test below
                    ' instead passes the era flag separately.
                    If CDbl(txtDate.Text) = 29 And cboMonth.SelectedIndex = 1 And Not obj_Greg.GregorianLeapYear(CShort(If(optCE.Checked, CDbl(txtYear.Text), 1 - CDbl(txtYear.Text)))) Then
                        strMsg = strMsg & vbNewLine & strTexts(148 + intLanguage)
                        blnError = True
                    End If
                ElseIf cboType.SelectedIndex = DateType.julian Then
                    If CDbl(txtDate.Text) = 29 And cboMonth.SelectedIndex = 1 And Not obj_Jul.JulianLeapYear(CShort(txtYear.Text), optCE.Checked) Then
                        strMsg = strMsg & vbNewLine & strTexts(148 + intLanguage)
                        blnError = True
                    End If
                ElseIf cboType.SelectedIndex = DateType.Hebrew Then
                    ' Index 12, the thirteenth Hebrew month, exists only in a leap year. Index 11
                    ' may have 30 days only in a leap year. Day 30 is allowed at index 7 only when
                    ' LongCheshvan is true, and refused at index 8 when ShortKislev is true.
                    If cboMonth.SelectedIndex = 12 And Not obj_Heb.HebrewLeapYear(CShort(txtYear.Text)) Then
                        strMsg = strMsg & vbNewLine & strTexts(150 + intLanguage)
                        blnError = True
                    ElseIf cboMonth.SelectedIndex = 11 And CDbl(txtDate.Text) = 30 And Not obj_Heb.HebrewLeapYear(CShort(txtYear.Text)) Then
                        strMsg = strMsg & vbNewLine & strTexts(148 + intLanguage)
                        blnError = True
                    ElseIf CDbl(txtDate.Text) = 30 And (cboMonth.SelectedIndex = 7 And Not obj_Heb.LongCheshvan(CShort(txtYear.Text)) Or cboMonth.SelectedIndex = 8 And obj_Heb.ShortKislev(CShort(txtYear.Text))) Then
                        strMsg = strMsg & vbNewLine & strTexts(152 + intLanguage)
                        blnError = True
                    End If
                ElseIf cboType.SelectedIndex = DateType.Islamic And CDbl(txtDate.Text) = 30 And cboMonth.SelectedIndex = 11 And Not obj_Islam.IslamicLeapYear(CShort(txtYear.Text)) Then
                    strMsg = strMsg & vbNewLine & strTexts(148 + intLanguage)
                    blnError = True
                End If
            End If
        End If
        If blnError Then
            MsgBox(strMsg)
            Exit Sub
        End If
        ' The date counts as changed if the type differs. For day-number types, only the number is
        ' compared. For calendar types, day, month and year are compared, and the era only for
        ' Julian dates.
        blnChangedInput = udtDate.enmDateType <> cboType.SelectedIndex Or (udtDate.dblDayNumber <> CDbl(txtDayNo.Text) And cboType.SelectedIndex < DateType.gregorian) Or (cboType.SelectedIndex >= DateType.gregorian And (udtDate.intDateOfMonth <> CDbl(txtDate.Text) Or udtDate.intMonth <> cboMonth.SelectedIndex + 1 Or udtDate.intYear <> CDbl(txtYear.Text) Or (cboType.SelectedIndex = DateType.julian And udtDate.blnCE <> optCE.Checked)))
        ' A changed date makes every saved visibility result stale: the bodies 0 to 6, then the
        ' stars.
        If blnChangedInput Then
            For i = 0 To 6 + intNStars
                udtVisibilitySave(i).blnUpdated = False
            Next i
        End If
        ' Every field is stored whatever the type, so udtDate keeps both the day number and the
        ' calendar fields as they stand in the form.
        udtDate.blnCE = optCE.Checked
        udtDate.dblDayNumber = CDbl(txtDayNo.Text)
        udtDate.enmDateType = cboType.SelectedIndex
        udtDate.intDateOfMonth = CShort(txtDate.Text)
        udtDate.intMonth = cboMonth.SelectedIndex + 1
        udtDate.intYear = CShort(txtYear.Text)
        ' The time-change button is enabled only when the date is held as a calendar date.
        frmMain.cmdChangeTime.Enabled = cboType.SelectedIndex = DateType.gregorian Or cboType.SelectedIndex = DateType.julian Or cboType.SelectedIndex = DateType.Hebrew Or cboType.SelectedIndex = DateType.Islamic
        ' Recomputes the shared fixed day number from the stored date. The validity flag returned
        ' is not acted on here.
        dblDate = EvaluateDate(udtDate, blnValid)
        ' Prevents FormClosed from running this handler a second time.
        blnCancelled = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads localized captions. Texts are read at a base index plus intLanguage, and the bases
    ''' here step by two.
    ''' </summary>
    Private Sub frmDate_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = strTexts(110 + intLanguage)
        lblType.Text = strTexts(112 + intLanguage)
        lblDayNo.Text = strTexts(114 + intLanguage)
        lblDate.Text = strTexts(116 + intLanguage)
        lblMonth.Text = strTexts(118 + intLanguage)
        lblYear.Text = strTexts(120 + intLanguage)
        optBCE.Text = strTexts(122 + intLanguage)
        optCE.Text = strTexts(124 + intLanguage)
        cmdOK.Text = strTexts(12 + intLanguage)
        cmdCancel.Text = strTexts(10 + intLanguage)
        cmdDefault.Text = strTexts(8 + intLanguage)
        ' The order of these eight entries must match the DateType values. Several handlers
        ' compare cboType.SelectedIndex directly with the enum.
        cboType.Items.Clear()
        cboType.Items.Add(strTexts(822 + intLanguage))
        cboType.Items.Add(strTexts(824 + intLanguage))
        cboType.Items.Add(strTexts(826 + intLanguage))
        cboType.Items.Add(strTexts(828 + intLanguage))
        cboType.Items.Add(strTexts(830 + intLanguage))
        cboType.Items.Add(strTexts(832 + intLanguage))
        cboType.Items.Add(strTexts(834 + intLanguage))
        cboType.Items.Add(strTexts(836 + intLanguage))
        ' Setting the type raises SelectedIndexChanged, which fills cboMonth before Update_Renamed
        ' selects a month in it.
        cboType.SelectedIndex = udtDate.enmDateType
        Update_Renamed()
        ' Reset last, so each showing of the dialog starts uncommitted.
        blnCancelled = False
    End Sub

    ''' <summary>
    ''' Returns a month name from the class for the calendar type. Only the Hebrew class receives
    ''' the year. Every type other than Hebrew and Islamic uses Gregorian names.
    ''' </summary>
    Private Function MonthName_Renamed(ByRef intMonth As Short, ByRef enmType As DateType, Optional ByRef intYear As Short = -32767) As String
        Dim obj_hebrew As New clsHebrew
        Dim obj_islamic As New clsIslamic
        Dim obj_greg As New clsGregorian
        Select Case enmType
            Case DateType.Hebrew
                MonthName_Renamed = obj_hebrew.MonthName_Renamed(intMonth, intYear)
            Case DateType.Islamic
                MonthName_Renamed = obj_islamic.MonthName_Renamed(intMonth)
            Case Else
                MonthName_Renamed = obj_greg.MonthName_Renamed(intMonth)
        End Select
    End Function

    ''' <summary>
    ''' Formats a date as text. Calendar types give either a numeric "year/month/day" form or a
    ''' worded form with an optional weekday, eve marker, ordinal and era. Day-number types give the
    ''' bare number. A type label is appended unless blnSuppressType is set. For Hebrew dates,
    ''' blnGregorianNo also appends the Gregorian equivalent.
    ''' </summary>
    Friend Function WriteDate(ByRef udtDateIn As MyDate, ByRef blnValid As Boolean, Optional ByRef blnSuppressType As Boolean = False, Optional ByRef blnNumberFormat As Boolean = False, Optional ByRef blnDayName As Boolean = True, Optional ByRef blnGregorianNo As Boolean = False) As String
        Dim obj_Heb As New clsHebrew
        Dim obj_Greg As New clsGregorian
        Dim lngHebDate As Integer
        Dim udtDateOut As MyDate

        On Error GoTo ErrHandler
        blnValid = True
        Dim strBCE As String = ""
        If udtDateIn.enmDateType = DateType.gregorian Or udtDateIn.enmDateType = DateType.julian Or udtDateIn.enmDateType = DateType.Hebrew Or udtDateIn.enmDateType = DateType.Islamic Then
            If blnNumberFormat Then
                If udtDateIn.blnCE Then
                    strBCE = ""
                Else
                    strBCE = "-"
                End If
                ' A minus sign marks BCE. Month and day are padded to two digits and the year is
                ' not padded. For example, day 15, month 3 of year 44 BCE gives "-44/03/15".
                WriteDate = strBCE & VB6.Format(udtDateIn.intYear, "######0") & "/" & VB6.Format(udtDateIn.intMonth, "00") & "/" & VB6.Format(udtDateIn.intDateOfMonth, "00")
            Else
                WriteDate = ""
                If blnDayName Then
                    ' GetDayOfWeek is the only step here that can clear blnValid before the check
                    ' below. A failed weekday lookup returns just the text built so far.
                    WriteDate = WriteDate & GetDayOfWeek(udtDateIn, blnValid)
                    If intLanguage = 0 Then
                        WriteDate = WriteDate & " "
                    Else
                        WriteDate = WriteDate & ", "
                    End If
                End If
                If Not blnValid Then
                    Exit Function
                End If
                ' The eve text is appended in language 0 and placed in front of everything built
                ' so far in language 1.
                If udtDateIn.blneve Then
                    Select Case intLanguage
                        Case 0
                            WriteDate = WriteDate & strTexts(154 + intLanguage)
                        Case 1
                            WriteDate = strTexts(154 + intLanguage) & WriteDate
                    End Select
                End If
                Select Case intLanguage
                    Case 0
                        WriteDate = WriteDate & udtDateIn.intDateOfMonth & Th(udtDateIn.intDateOfMonth) & " " & MonthName_Renamed(udtDateIn.intMonth, udtDateIn.enmDateType, udtDateIn.intYear) & " " & udtDateIn.intYear
                    Case 1
                        If udtDateIn.enmDateType = DateType.Hebrew Then
                            ' In language 1, Hebrew dates write the day and year through strHebInt
                            ' instead of as digits.
                            WriteDate = WriteDate & strHebInt(udtDateIn.intDateOfMonth) & " ב" & MonthName_Renamed(udtDateIn.intMonth, udtDateIn.enmDateType, udtDateIn.intYear) & " " & strHebInt(udtDateIn.intYear)
                        Else
                            WriteDate = WriteDate & udtDateIn.intDateOfMonth & Th(udtDateIn.intDateOfMonth) & " ב" & MonthName_Renamed(udtDateIn.intMonth, udtDateIn.enmDateType, udtDateIn.intYear) & " " & udtDateIn.intYear
                        End If
                End Select
                ' Only Gregorian and Julian dates get an era suffix. Any BCE date gets the BCE
                ' text, a Julian CE date with a positive year gets the CE text, and a Gregorian CE
                ' date gets none.
                If udtDateIn.enmDateType = DateType.julian Or udtDateIn.enmDateType = DateType.gregorian Then
                    If udtDateIn.blnCE And udtDateIn.enmDateType = DateType.julian And udtDateIn.intYear > 0 Then
                        WriteDate = WriteDate & strTexts(124 + intLanguage)
                    ElseIf Not udtDateIn.blnCE Then
                        WriteDate = WriteDate & strTexts(122 + intLanguage)
                    End If
                End If
            End If
        ElseIf udtDateIn.enmDateType = DateType.Fixed Or udtDateIn.enmDateType = DateType.JD Or udtDateIn.enmDateType = DateType.JDE Or udtDateIn.enmDateType = DateType.mjd Then
            WriteDate = CStr(udtDateIn.dblDayNumber)
        Else
            Err.Raise(vbObjectError + 1, "frmDate.WriteDate", "Invalid udtDateIn.enmDateType: " & udtDateIn.enmDateType)
        End If
        ' The type labels use the same text entries as the cboType list in frmDate_Load.
        If blnSuppressType Then
            'Do nothing
        Else
            Select Case udtDateIn.enmDateType
                Case DateType.Fixed
                    WriteDate = WriteDate & " " & strTexts(822 + intLanguage)
                Case DateType.JD
                    WriteDate = WriteDate & " " & strTexts(824 + intLanguage)
                Case DateType.JDE
                    WriteDate = WriteDate & " " & strTexts(826 + intLanguage)
                Case DateType.mjd
                    WriteDate = WriteDate & " " & strTexts(828 + intLanguage)
                Case DateType.gregorian
                    WriteDate = WriteDate & " " & strTexts(830 + intLanguage)
                Case DateType.julian
                    WriteDate = WriteDate & " " & strTexts(832 + intLanguage)
                Case DateType.Hebrew
                    WriteDate = WriteDate & " " & strTexts(834 + intLanguage)
                Case DateType.Islamic
                    WriteDate = WriteDate & " " & strTexts(836 + intLanguage)
            End Select
        End If
        ' Converts the Hebrew date to a fixed day number and then to Gregorian. The result is
        ' appended as "(DD.MM.YYYY)".
        If blnGregorianNo = True And udtDateIn.enmDateType = DateType.Hebrew Then
            lngHebDate = obj_Heb.hebrew_fixed(udtDateIn, blnValid)
            obj_Greg.fixed_gregorian(lngHebDate, udtDateOut, blnValid)
            WriteDate = WriteDate & " (" & VB6.Format(udtDateOut.intDateOfMonth, "00") & "." & VB6.Format(udtDateOut.intMonth, "00") & "." & VB6.Format(udtDateOut.intYear, "######0") & ")"
        End If
        Exit Function
ErrHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' Finds the weekday name from the integer part of the date's fixed day number, taken by MyMod
    ''' against 7. The text index is 110 + (23 + shtI) * 2 + intLanguage, so shtI = 0 reads entry
    ''' 156 + intLanguage and shtI = 6 reads 168 + intLanguage.
    ''' </summary>
    Friend Function GetDayOfWeek(ByRef udtDateIn As MyDate, ByRef blnValid As Boolean) As String
        Dim shtI As Short
        On Error GoTo ErrHandler
        blnValid = True
        shtI = MyMod(Int(EvaluateDate(udtDateIn, blnValid)), 7)
        GetDayOfWeek = ""
        ' EvaluateDate handles its own errors and reports them only through blnValid, so an
        ' invalid date gives an empty name.
        If Not blnValid Then Exit Function
        GetDayOfWeek = strTexts(110 + (23 + shtI) * 2 + intLanguage)
        Exit Function
ErrHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' Converts any MyDate to a fixed day number. A Fixed value is returned as it is, and every
    ''' other type goes through its class. The parameter named udtDate hides the shared record of
    ''' the same name inside this function.
    ''' </summary>
    Friend Function EvaluateDate(ByRef udtDate As MyDate, ByRef blnValid As Boolean) As Double
        Dim obj_JD As New clsJD
        Dim obj_JDE As New clsJDE
        Dim obj_MJD As New clsMJD
        Dim obj_greg As New clsGregorian
        Dim obj_Julian As clsJulian
        Dim obj_Hebrew As clsHebrew
        Dim obj_Islamic As clsIslamic
        obj_Julian = New clsJulian
        obj_Hebrew = New clsHebrew
        obj_Islamic = New clsIslamic

        On Error GoTo ErrHandler
        blnValid = True
        Select Case udtDate.enmDateType

            Case DateType.Fixed
                EvaluateDate = udtDate.dblDayNumber
            Case DateType.JD
                EvaluateDate = obj_JD.jd_fixed(udtDate.dblDayNumber, blnValid)
            Case DateType.JDE
                EvaluateDate = obj_JDE.jde_fixed(udtDate.dblDayNumber, blnValid)
            Case DateType.mjd
                EvaluateDate = obj_MJD.mjd_fixed(udtDate.dblDayNumber, blnValid)
            Case DateType.gregorian
                EvaluateDate = obj_greg.gregorian_fixed(udtDate, blnValid)
            Case DateType.julian
                EvaluateDate = obj_Julian.julian_fixed(udtDate, blnValid)
            Case DateType.Hebrew
                EvaluateDate = obj_Hebrew.hebrew_fixed(udtDate, blnValid)
            Case DateType.Islamic
                EvaluateDate = obj_Islamic.Islamic_Fixed(udtDate, blnValid)
            Case Else
                ' A type outside the eight known ones falls to this custom error. The handler
                ' turns it into a message and blnValid = False, and the function returns 0.
                Err.Raise(vbObjectError + 1, "frmDate.EvaluateDate", "Error in DateToFixed, Invalid date type: " & udtDate.enmDateType)
        End Select
        Exit Function
ErrHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function

    ''' <summary>
    ''' Returns the English ordinal suffix when intLanguage is 0, and nothing otherwise. Days 1, 21
    ''' and 31 give "st", 2 and 22 give "nd", 3 and 23 give "rd", and every other day, including 11
    ''' to 13, gives "th".
    ''' </summary>
    Private Function Th(ByRef intI As Short) As String
        If intLanguage = 0 Then
            If intI = 1 Or intI = 21 Or intI = 31 Then
                Th = "st"
            ElseIf intI = 2 Or intI = 22 Then
                Th = ("nd")
            ElseIf intI = 3 Or intI = 23 Then
                Th = "rd"
            Else
                Th = "th"
            End If
        Else
            Th = ""
        End If
    End Function

    ''' <summary>
    ''' Commits the entries when the form closes without OK or Cancel having run. If validation
    ''' fails here, the message is shown and nothing is stored, but the form still closes.
    ''' </summary>
    Private Sub frmDate_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not blnCancelled Then
            Call cmdOK_Click(cmdOK, New System.EventArgs())
        End If
    End Sub
	
	''' <summary>
	''' Turns dblDate into a whole day number using the zero-time boundaries from frmMain. It moves
	''' an offset forward or back one day at a time until the integer part sits between the
	''' surrounding boundaries. It returns early with blnValid False if any frmMain call fails.
	''' </summary>
	Friend Function ToLngDate(ByRef dblDate As Double, ByRef blnValid As Boolean) As Integer
        Dim dblEndOfDayZT As Double
        Dim dblStartOfDayZT As Double
        Dim dblEndOfDay As Double
        Dim dblStartOfDay As Double
        Dim shtOffset As Short
	
        On Error GoTo ErrHandler
        blnValid = True
	
        ' Only dblEndOfDay from this call is used further on. The offset it returns is overwritten
        ' just below.
        frmMain.StartEndOfDay(dblDate, udtDate.enmDateType, udtTime.enmTimeType, dblEndOfDay, dblStartOfDay, blnValid, shtOffset)
        If Not blnValid Then Exit Function
	
        shtOffset = 0
	
        dblEndOfDayZT = frmMain.ZeroTime(dblDate + 1 + shtOffset, udtTime.enmTimeType, blnValid)
        If Not blnValid Then Exit Function
		
        dblStartOfDayZT = frmMain.ZeroTime(dblDate + shtOffset, udtTime.enmTimeType, blnValid)
        If Not blnValid Then Exit Function
	
        'Step forward if necessary
        While Int(dblDate + 1 - dblEndOfDayZT) + shtOffset < dblDate - dblStartOfDayZT
            shtOffset = shtOffset + 1
            dblStartOfDayZT = frmMain.ZeroTime(dblDate + shtOffset, udtTime.enmTimeType, blnValid)
            If Not blnValid Then Exit Function
            dblEndOfDayZT = frmMain.ZeroTime(dblDate + 1 + shtOffset, udtTime.enmTimeType, blnValid)
            If Not blnValid Then Exit Function
        End While
	
        'Step back if necessary
        While Int(dblDate - dblStartOfDayZT) + shtOffset > dblDate - dblStartOfDayZT
            shtOffset = shtOffset - 1
            dblStartOfDayZT = frmMain.ZeroTime(dblDate + shtOffset, udtTime.enmTimeType, blnValid)
            If Not blnValid Then Exit Function
        End While
	
        ' Adds a final day when the end of day from StartEndOfDay lies beyond the next whole day.
        If dblEndOfDay > Int(dblDate - dblStartOfDayZT) + shtOffset + 1 Then shtOffset = shtOffset + 1
        ToLngDate = Int(dblDate - dblStartOfDayZT) + shtOffset
        Exit Function
ErrHandler: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
	
	''' <summary>
	''' Formats a date and time for a list of consecutive entries. The date is written only when it
	''' differs from strOldDate, which is updated by reference, or when the type is a day-number
	''' kind. Otherwise only the time is written, so repeated days show just their times. The
	''' parameters hide the shared udtDate and udtTime.
	''' </summary>
	Friend Function WriteDateTime(ByRef udtDate As MyDate, ByRef udtTime As Mytime, ByRef strOldDate As String, ByRef intPrec As Short, Optional ByRef blnTimeOnly As Boolean = False, Optional ByRef blnSuppressLocalGregorian As Boolean = False) As String
        Dim blnValid As Boolean
        Dim strDate As String
	
        WriteDateTime = ""
        strDate = WriteDate(udtDate, blnValid, False, False)
        ' blnTimeOnly forces the time-only form even when the date text changed.
        If (StrComp(strDate, strOldDate) <> 0 Or udtDate.enmDateType < DateType.gregorian) And Not blnTimeOnly Then
            WriteDateTime = strDate
            strOldDate = strDate
            ' Only calendar dates get the time appended. A day-number date is written alone.
            If udtDate.enmDateType >= DateType.gregorian Then
                ' The last argument is False only when local-Gregorian output is suppressed and
                ' the time type is local.
                WriteDateTime = WriteDateTime & " " & frmTime.WriteTime(udtTime, intPrec, blnValid, Not blnSuppressLocalGregorian Or udtTime.enmTimeType <> TimeType.localt)
            End If
        Else
            WriteDateTime = frmTime.WriteTime(udtTime, intPrec, blnValid, Not blnSuppressLocalGregorian Or udtTime.enmTimeType <> TimeType.localt)
        End If
        ' frmTime is closed after every call once its WriteTime has been used.
        frmTime.Close()
	End Function
	
    ''' <summary>
    ''' Lays out every control by one scale factor, measured against a design client area of 205 by
    ''' 216. It does nothing while the form is hidden or when the factor is below 0.1. Resize and
    ''' VisibleChanged both call it, so the layout is applied on first showing.
    ''' </summary>
    Private Sub MyRedraw()
        Dim newSize As Size
        Dim newLoc As Point
        Dim newFont As Font
        Dim intratio As Double

        If Not Me.Visible Then
            Exit Sub
        End If

        ' Since 205 / 216 is about 0.949, this picks the dimension that limits the layout. For
        ' example, a 410 by 600 client area gives 410 < 569.4, so the factor is 410 / 205 = 2 and
        ' the font becomes 16 point.
        If Me.ClientSize.Width < Me.ClientSize.Height * 0.949 Then
            intratio = Me.ClientSize.Width / 205
        Else
            intratio = Me.ClientSize.Height / 216
        End If
        If intratio < 0.1 Then
            Exit Sub
        End If

        newFont = New System.Drawing.Font("Arial", CSng(8 * intratio))
        ' Each setsize call gets the control's design rectangle, the factor and the client width,
        ' and returns the location and size to apply.
        Call setsize(8, 10, 76, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        lblType.Location = newLoc
        lblType.Size = newSize
        lblType.Font = newFont
        If blnRtl Then
            lblType.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            lblType.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(92, 8, 105, 22, intratio, Me.ClientSize.Width, newLoc, newSize)
        cboType.Location = newLoc
        cboType.Size = newSize
        cboType.Font = newFont
        If blnRtl Then
            cboType.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            cboType.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(8, 39, 76, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        lblDayNo.Location = newLoc
        lblDayNo.Size = newSize
        lblDayNo.Font = newFont
        If blnRtl Then
            lblDayNo.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            lblDayNo.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(92, 38, 105, 22, intratio, Me.ClientSize.Width, newLoc, newSize)
        txtDayNo.Location = newLoc
        txtDayNo.Size = newSize
        txtDayNo.Font = newFont
        If blnRtl Then
            txtDayNo.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            txtDayNo.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(8, 67, 76, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        lblDate.Location = newLoc
        lblDate.Size = newSize
        lblDate.Font = newFont
        If blnRtl Then
            lblDate.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            lblDate.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(92, 66, 105, 22, intratio, Me.ClientSize.Width, newLoc, newSize)
        txtDate.Location = newLoc
        txtDate.Size = newSize
        txtDate.Font = newFont
        If blnRtl Then
            txtDate.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            txtDate.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(8, 96, 76, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        lblMonth.Location = newLoc
        lblMonth.Size = newSize
        lblMonth.Font = newFont
        If blnRtl Then
            lblMonth.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            lblMonth.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(92, 94, 105, 22, intratio, Me.ClientSize.Width, newLoc, newSize)
        cboMonth.Location = newLoc
        cboMonth.Size = newSize
        cboMonth.Font = newFont
        If blnRtl Then
            cboMonth.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            cboMonth.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(8, 125, 76, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        lblYear.Location = newLoc
        lblYear.Size = newSize
        lblYear.Font = newFont
        If blnRtl Then
            lblYear.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            lblYear.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(92, 124, 105, 22, intratio, Me.ClientSize.Width, newLoc, newSize)
        txtYear.Location = newLoc
        txtYear.Size = newSize
        txtYear.Font = newFont
        If blnRtl Then
            txtYear.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            txtYear.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(92, 153, 48, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        optBCE.Location = newLoc
        optBCE.Size = newSize
        optBCE.Font = newFont
        If blnRtl Then
            optBCE.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            optBCE.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(148, 153, 49, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        optCE.Location = newLoc
        optCE.Size = newSize
        optCE.Font = newFont
        If blnRtl Then
            optCE.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            optCE.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(14, 180, 57, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        cmdDefault.Location = newLoc
        cmdDefault.Size = newSize
        cmdDefault.Font = newFont
        If blnRtl Then
            cmdDefault.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            cmdDefault.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(140, 180, 57, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        cmdOK.Location = newLoc
        cmdOK.Size = newSize
        cmdOK.Font = newFont
        If blnRtl Then
            cmdOK.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            cmdOK.RightToLeft = Windows.Forms.RightToLeft.No
        End If
        Call setsize(77, 180, 57, 17, intratio, Me.ClientSize.Width, newLoc, newSize)
        cmdCancel.Location = newLoc
        cmdCancel.Size = newSize
        cmdCancel.Font = newFont
        If blnRtl Then
            cmdCancel.RightToLeft = Windows.Forms.RightToLeft.Yes
        Else
            cmdCancel.RightToLeft = Windows.Forms.RightToLeft.No
        End If
    End Sub

    Private Sub frmdate_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        MyRedraw()
    End Sub

    Private Sub frmdate_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Call MyRedraw()
    End Sub

    ''' <summary>
    ''' Loads DefaultDate into the controls, after confirmation through MyMsgBox, only when the form
    ''' differs from it. The type and udtDate are left unchanged until OK is pressed. The comparison
    ''' uses the same conversions as cmdCancel_Click.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        If optCE.Checked <> DefaultDate.blnCE Or txtDayNo.Text <> CStr(DefaultDate.dblDayNumber) Or txtDate.Text <> CStr(DefaultDate.intDateOfMonth) Or cboMonth.SelectedIndex <> DefaultDate.intMonth - 1 Or cboMonth.Text <> MonthName_Renamed(DefaultDate.intMonth, cboType.SelectedIndex) Or txtYear.Text <> CStr(DefaultDate.intYear) Then
            strMsgBox = strTexts(20 + intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
                optCE.Checked = DefaultDate.blnCE
                optBCE.Checked = Not DefaultDate.blnCE
                txtDayNo.Text = CStr(DefaultDate.dblDayNumber)
                txtDate.Text = CStr(DefaultDate.intDateOfMonth)
                cboMonth.SelectedIndex = DefaultDate.intMonth - 1
                cboMonth.Text = MonthName_Renamed(DefaultDate.intMonth, cboType.SelectedIndex)
                txtYear.Text = CStr(DefaultDate.intYear)
            End If
        End If
    End Sub


End Class
