Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Dialog that edits the shared udtTime. Its Friend routines also parse, convert, format and
''' subtract Mytime values. All user-facing text comes from strTexts at a base index plus
''' intLanguage.
''' </summary>
Friend Class frmTime
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Set True when Cancel or OK closes the form through its own handler. While it is False,
	''' closing the form runs the OK handler.
	''' </summary>
	Dim blnCancelled As Boolean
	
    ''' <summary>
    ''' Parses "hh:mm" or "hh:mm:ss" into the shared udtTime as a 24-hour, first-occurrence UTC
    ''' time. The type and mode fields are set before parsing, so they change even when the string
    ''' is rejected. An empty string, or one without a colon, sets blnValid False and leaves the
    ''' hour, minutes and seconds as they were.
    ''' </summary>
    Friend Sub TimeFromString(ByRef strTime As String, ByRef strTZ As String, ByRef intDayShift As Short, ByRef blnValid As Boolean)
        '------------------------------------------------------------------------------------
        'TimeFromString
        'Reads a time from a given time string into udtTime as UTC
        'Several elements are used.
        'Time 			  = input string containing start time in the form of hh:mm:ss
        '				    Seconds are optional
        'TimeZone		  = the number of hours from UCT of the time in the Time variable
        '			   -TimeZone is + east of Greenwich
        'DayShift        = receives the number of days, + or -, due to shifts in the
        '                   hours when the time zone is removed
        '------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------
        'Dimension variable & constants
        'indexc         = pointer copy
        '------------------------------------------------------------------------------------
        Dim indexc(1) As Short
        blnValid = True
        intDayShift = 0
        udtTime.enmTimeType = TimeType.utc
        udtTime.bln24Hr = True
        udtTime.blnSecondTime = False
        '------------------------------------------------------------------------------------
        'Get elements from colon delineated string
        'Get the hours part of the string
        '------------------------------------------------------------------------------------
        indexc(0) = 1
        ' Stops on the first colon or on the last character, and the check below tells the two
        ' apart. "12:34" gives indexc(0) = 3.
        Do While indexc(0) < Len(strTime) And StrComp(Mid(strTime, indexc(0), 1), ":") <> 0
            indexc(0) = indexc(0) + 1
        Loop
        If StrComp(Mid(strTime, indexc(0), 1), ":") <> 0 Then
            blnValid = False
            Exit Sub
        End If
        ' The zone offset is subtracted from the hour text, and CShort rounds the result to a
        ' whole hour, halves to even. For example, hour 10 with zone "5.5" gives 4.5, which
        ' becomes 4, and the minutes are not touched. With "01:15" and zone "3", -2 becomes 22
        ' with a day shift of -1. With "22:00" and zone "-5", 27 becomes 3 with +1. Only one
        ' 24-hour wrap is applied, so hours from 0 to 23 with an offset from -24 to 24 end within
        ' 0 to 23. Non-numeric hour or zone text raises a conversion error to the caller, as this
        ' routine has no error handler.
        udtTime.udtDms.intDegreesHours = CShort(CDbl(Mid(strTime, 1, indexc(0) - 1)) _
                                - CDbl(strTZ))
        If udtTime.udtDms.intDegreesHours > 23 Then
            udtTime.udtDms.intDegreesHours = udtTime.udtDms.intDegreesHours - 24
            intDayShift = 1
        ElseIf udtTime.udtDms.intDegreesHours < 0 Then
            udtTime.udtDms.intDegreesHours = udtTime.udtDms.intDegreesHours + 24
            intDayShift = -1
        End If
        'Find second colon, if it exists
        indexc(1) = indexc(0) + 1
        ' Searches for a second colon after the first. For "12:34" the loop ends on the last
        ' character, which is not a colon, so everything after the first colon is minutes. For
        ' "12:34:56.5", indexc(1) = 6, the minutes are "34" and the seconds "56.5".
        Do While indexc(1) < Len(strTime) And StrComp(Mid(strTime, indexc(1), 1), ":") <> 0
            indexc(1) = indexc(1) + 1
        Loop
        'Find length of minutes substring
        If StrComp(Mid(strTime, indexc(1), 1), ":") <> 0 Then
            '------------------------------------------------------------------------------------
            'Get minutes of string is no second colon
            '------------------------------------------------------------------------------------
            udtTime.udtDms.intMinutes = CShort(Mid(strTime, indexc(0) + 1, (Len(strTime) - indexc(0))))
            ' No seconds part means zero seconds, so an earlier value in udtTime does not carry
            ' over.
            udtTime.udtDms.dblSeconds = 0
        Else
            '------------------------------------------------------------------------------------
            'Get minutes and seconds if second colon present
            '------------------------------------------------------------------------------------
            udtTime.udtDms.intMinutes = CShort(Mid(strTime, indexc(0) + 1, indexc(1) - indexc(0) - 1))
            ' Seconds keep their fraction, while CShort rounds the minute text to a whole number.
            udtTime.udtDms.dblSeconds = CDbl(Mid(strTime, indexc(1) + 1, (Len(strTime) - indexc(1))))
        End If
    End Sub
	
    ''' <summary>
    ''' Converts udtTime to dblTime with the class matching its time type, passing the date type
    ''' from udtDate. An error numbered vbObjectError + 1 that reaches the handler is shown in a
    ''' message box and returns blnValid False. Any other error is printed to the debug output and
    ''' raised again with its number.
    ''' </summary>
    Friend Sub EvaluateTime(ByRef blnValid As Boolean)
        '------------------------------------------------------------------------------------
        'EvaluateTime
        'Enters the selected time using the appropriate time class
        '------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------
        'Declare Variables
        'Evaluate...    = Time routine used
        '------------------------------------------------------------------------------------
        Dim EvaluateUTC As New clsUTC
        Dim EvaluateLocal As New clsLocalTime
        Dim EvaluateMeanSolar As New clsMeanSolar
        Dim EvaluateGMST As New clsGMST
        Dim EvaluateLST As New clsLST
        Dim EvaluateTrueSolar As New clsTrueSolar
        Dim EvaluateSeasonal As New clsSeasonal
        '------------------------------------------------------------------------------------
        'Set equal to error-catching code
        '------------------------------------------------------------------------------------
        On Error GoTo EvaluateError
        '------------------------------------------------------------------------------------
        'Initialize variables
        '------------------------------------------------------------------------------------
        blnValid = True
        '------------------------------------------------------------------------------------
        'Select time routine
        '------------------------------------------------------------------------------------
        Select Case udtTime.enmTimeType
            Case TimeType.utc
                '------------------------------------------------------------------------------------
                'UTC time
                '------------------------------------------------------------------------------------
                dblTime = EvaluateUTC.FromUTC(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'Local time
                '------------------------------------------------------------------------------------
            Case TimeType.localt
                dblTime = EvaluateLocal.FromLocal(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'Mean solar time
                '------------------------------------------------------------------------------------
            Case TimeType.meanSolar
                dblTime = EvaluateMeanSolar.FromMeanSolar(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'Greenwich Mean Sidereal Time
                '------------------------------------------------------------------------------------
            Case TimeType.gmst
                dblTime = EvaluateGMST.FromGMST(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'Local Sidereal Time
                '------------------------------------------------------------------------------------
            Case TimeType.lst
                dblTime = EvaluateLST.FromLST(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'True solar time
                '------------------------------------------------------------------------------------
            Case TimeType.trueSolar
                dblTime = EvaluateTrueSolar.FromTrueSolar(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'Seasonal Hour
                '------------------------------------------------------------------------------------
            Case TimeType.seasonal
                dblTime = EvaluateSeasonal.FromSeasonal(udtTime, blnValid, udtDate.enmDateType)
                '------------------------------------------------------------------------------------
                'Error in time type
                '------------------------------------------------------------------------------------
            Case Else
                ' A time type outside the seven known values goes to the handler below, so dblTime
                ' is left unchanged and blnValid becomes False.
                Err.Raise(vbObjectError + 1, "frmTime.EvaluateTime", "Error in DateToFixed, Invalid time type: " & CStr(udtTime.enmTimeType))
        End Select

        Exit Sub
EvaluateError: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            System.Diagnostics.Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub
	
	''' <summary>
	''' Loads the controls from udtTime, setting both buttons of each pair explicitly. Seasonal time
	''' relabels the a.m./p.m. buttons as daytime and nighttime, matching the combo box handler.
	''' </summary>
	Private Sub Update_Renamed()
		'Update visibility of controls
		opt24Hr.Checked = udtTime.bln24Hr
		optAmPm.Checked = Not (udtTime.bln24Hr)
		optAM.Checked = Not (udtTime.blnPM)
		optPM.Checked = udtTime.blnPM
		opt1.Checked = Not (udtTime.blnSecondTime)
		opt2.Checked = udtTime.blnSecondTime
		txtHours.Text = CStr(udtTime.udtDms.intDegreesHours)
		txtMinutes.Text = CStr(udtTime.udtDms.intMinutes)
		txtSeconds.Text = CStr(udtTime.udtDms.dblSeconds)
		If cboTimeType.SelectedIndex = CShort(TimeType.seasonal) Then
			optAM.Text = strTexts(496 + intLanguage) '"nighttime"
			optPM.Text = strTexts(498 + intLanguage) '"daytime"
		Else
			'Revert to normal AM/PM label
			optAM.Text = strTexts(492 + intLanguage) '"a.m."
			optPM.Text = strTexts(494 + intLanguage) '"p.m."
		End If
	End Sub
	
	''' <summary>
	''' Only UTC, local, mean and true solar time can switch between 12 and 24 hours. Seasonal time
	''' keeps the a.m./p.m. pair enabled for daytime and nighttime, but not the mode. GMST and LST
	''' disable both pairs. With no selection (-1), everything is disabled. This also runs when Load
	''' or Default sets SelectedIndex.
	''' </summary>
	Private Sub cboTimeType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboTimeType.SelectedIndexChanged
		'Update visibility of controls
		opt24Hr.Enabled = CBool(CInt(cboTimeType.SelectedIndex = CShort(TimeType.utc)) Or CInt(cboTimeType.SelectedIndex = CShort(TimeType.localt)) Or CInt(cboTimeType.SelectedIndex = CShort(TimeType.meanSolar)) Or CInt(cboTimeType.SelectedIndex = CShort(TimeType.trueSolar)))
		optAmPm.Enabled = opt24Hr.Enabled
		optAM.Enabled = opt24Hr.Enabled Or (cboTimeType.SelectedIndex = CShort(TimeType.seasonal))
		optPM.Enabled = optAM.Enabled
		If cboTimeType.SelectedIndex = CShort(TimeType.seasonal) Then
			optAM.Text = strTexts(496 + intLanguage) '"nighttime"
			optPM.Text = strTexts(498 + intLanguage) '"daytime"
		Else
			'Revert to normal AM/PM label
			optAM.Text = strTexts(492 + intLanguage) '"a.m."
			optPM.Text = strTexts(494 + intLanguage) '"p.m."
		End If
	End Sub
	
	''' <summary>
	''' Asks for confirmation only if a control differs from udtTime. In the comparison, And binds
	''' tighter than Or: the mode counts only for indices below 4, and a.m./p.m. counts only in
	''' 12-hour mode and not for GMST or LST. The text boxes are read with Val, so a non-numeric box
	''' raises no error.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		'Cancel input of time
		If (udtTime.bln24Hr <> opt24Hr.Checked) And (cboTimeType.SelectedIndex < 4) Or (udtTime.blnPM <> optPM.Checked) And Not (opt24Hr.Checked) And (cboTimeType.SelectedIndex <> 4) And (cboTimeType.SelectedIndex <> 5) Or (udtTime.blnSecondTime <> opt2.Checked) Or (CInt(udtTime.enmTimeType) <> cboTimeType.SelectedIndex) Or (udtTime.udtDms.dblSeconds <> Val(txtSeconds.Text)) Or (udtTime.udtDms.intDegreesHours <> Val(txtHours.Text)) Or (udtTime.udtDms.intMinutes <> Val(txtMinutes.Text)) Then
			strMsgBox = strTexts(18 + intLanguage) '"Exit without accepting changes?"
			MyMsgBox.ShowDialog()
			If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
				' Set before DialogResult and Close so frmTime_FormClosed does not run the OK handler
				' and accept the edited values.
				blnCancelled = True
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
				' Cancel never reports a change, even when controls were edited.
				blnChangedInput = False
				Me.Close()
			End If
		Else
			'Just cancel with no query
			blnCancelled = True
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			blnChangedInput = False
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' Validates the controls and, if anything differs from udtTime, copies them into udtTime. Hour
	''' problems are checked in one chain, so only the first is listed. Minute and second problems
	''' are added independently, so one message can list several. On any error the form stays open
	''' and udtTime is unchanged.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		'Accept time
		Dim blnError As Boolean
		Dim intIndex As Short
		Dim strError As String
		
		blnError = False
		strError = strTexts(500 + intLanguage) '"One of the following has occurred:"
		
		If cboTimeType.SelectedIndex = -1 Then
			strError = strError & vbCrLf & strTexts(502 + intLanguage) '"-No time type is selected"
			blnError = True
		ElseIf Not IsNumeric(txtHours.Text) Then 
			strError = strError & vbCrLf & strTexts(504 + intLanguage) '"-The hour value must be numeric"
			blnError = True
		ElseIf (CDbl(txtHours.Text) >= 24) Or (CDbl(txtHours.Text) < 0) Then 
			strError = strError & vbCrLf & strTexts(506 + intLanguage) '"-The hour value must be numeric between 1 and 23"
			blnError = True
		ElseIf CDbl(txtHours.Text) <> Int(CDbl(txtHours.Text)) Then 
			strError = strError & vbCrLf & strTexts(508 + intLanguage) '"-The hour value must be integer"
			blnError = True
		ElseIf (optAmPm.Checked And (cboTimeType.SelectedIndex < 4) And ((CDbl(txtHours.Text) = 0) Or (CDbl(txtHours.Text) >= 13))) Or (cboTimeType.SelectedIndex = CShort(TimeType.seasonal) And CDbl(txtHours.Text) >= 12) Then 
			' Reached for a 12-hour UTC, local, mean or true solar entry outside 1 to 12, or for a
			' seasonal hour of 12 or more. Seasonal hours are accepted from 0 to 11 whichever mode
			' button is checked.
			If cboTimeType.SelectedIndex = CShort(TimeType.seasonal) Then
				strError = strError & vbCrLf & strTexts(510 + intLanguage) '"-The hour value must be numeric between 1 and 12 for daytime"
			Else
				strError = strError & vbCrLf & strTexts(512 + intLanguage) '"-The hour value must be numeric between 1 and 12 for a.m./p.m."
			End If
			blnError = True
		End If
		If Not (IsNumeric(txtMinutes.Text)) Then 
			strError = strError & vbCrLf & strTexts(514 + intLanguage) '"-The minute value must be numeric"
			blnError = True
		ElseIf (CDbl(txtMinutes.Text) < 0) Or (CDbl(txtMinutes.Text) >= 60) Then 
			strError = strError & vbCrLf & strTexts(516 + intLanguage) '"-The minute value must be numeric between 0 and 59"
			blnError = True
		ElseIf CDbl(txtMinutes.Text) <> Int(CDbl(txtMinutes.Text)) Then 
			strError = strError & vbCrLf & strTexts(518 + intLanguage) '"-The minute value must be integer"
			blnError = True
		End If
		If Not (IsNumeric(txtSeconds.Text)) Then 
			strError = strError & vbCrLf & strTexts(520 + intLanguage) '"-The second value must be numeric"
			blnError = True
		ElseIf (CDbl(txtSeconds.Text) < 0) Or (CDbl(txtSeconds.Text) >= 60) Then 
			' Seconds may be fractional, unlike hours and minutes, so 59.99 passes and 60 fails.
			strError = strError & vbCrLf & strTexts(522 + intLanguage) '"-The second value must be numeric between 0 and 59.99..."
			blnError = True
		End If
		
		'If there is a problem then show it
		If blnError Then
			MsgBox(strError)
		Else
			'Otherwise accept values
			blnChangedInput = ((udtTime.bln24Hr <> opt24Hr.Checked) And (cboTimeType.SelectedIndex < 4)) Or ((udtTime.blnPM <> optPM.Checked) And Not (opt24Hr.Checked) And (cboTimeType.SelectedIndex <> 4) And (cboTimeType.SelectedIndex <> 5)) Or (udtTime.blnSecondTime <> opt2.Checked) Or (CInt(udtTime.enmTimeType) <> cboTimeType.SelectedIndex) Or (udtTime.udtDms.dblSeconds <> CDbl(txtSeconds.Text)) Or (udtTime.udtDms.intDegreesHours <> CDbl(txtHours.Text)) Or (udtTime.udtDms.intMinutes <> CDbl(txtMinutes.Text))
			' Only changed input is written back and returns OK. Pressing OK with nothing changed
			' closes the form with Cancel, so the caller sees Cancel in that case too.
			If blnChangedInput Then
				Me.DialogResult = System.Windows.Forms.DialogResult.OK
				'Set time to updated
				For intIndex = 0 To 6 + intNStars
					udtVisibilitySave(intIndex).blnUpdated = False
				Next intIndex
				'Set time parameters
				udtTime.bln24Hr = opt24Hr.Checked
				udtTime.blnPM = optPM.Checked
				udtTime.blnSecondTime = opt2.Checked
				udtTime.enmTimeType = CType(cboTimeType.SelectedIndex, TimeType)
				' The mode is forced by time type because ToAMPM and FromAMPM raise an error for a
				' seasonal time in 24-hour mode or a GMST or LST time in 12-hour mode. The mode
				' buttons are disabled for these types but may still hold an earlier value.
				If udtTime.enmTimeType = TimeType.seasonal Then
					udtTime.bln24Hr = False
				ElseIf (udtTime.enmTimeType = TimeType.gmst) Or (udtTime.enmTimeType = TimeType.lst) Then 
					udtTime.bln24Hr = True
				End If
				' Times are stored unsigned. The hour is kept as entered, so in 12-hour mode it is
				' 1 to 12 with blnPM holding the half of the day, and FromAMPM does the conversion
				' to 0 to 24.
				udtTime.udtDms.blnSign = True
				udtTime.udtDms.dblSeconds = CDbl(txtSeconds.Text)
				udtTime.udtDms.intDegreesHours = CShort(txtHours.Text)
				udtTime.udtDms.intMinutes = CShort(txtMinutes.Text)
			Else
				'Return a cancel value
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End If

			' Set on the OK path as well, so frmTime_FormClosed does not run this handler a second
			' time.
			blnCancelled = True
			Me.Close()
		End If
	End Sub
	
    ''' <summary>
    ''' Formats udtTimeIn as hours, minutes, optional seconds, then optional a.m./p.m., second-time
    ''' and type labels, for example "7:05:09 p.m.". intPrec -1 drops the seconds (CorrectTime has
    ''' added 30 s, so whole minutes come out rounded), 0 prints whole seconds, 1 prints one
    ''' decimal, and 2 or more print two. Values below -1 print no
    ''' seconds. udtTimeIn is only read. An out-of-range field shows a message, sets blnValid False
    ''' and returns Nothing, because all checks run before the result is assigned.
    ''' </summary>
    Friend Function WriteTime(ByRef udtTimeIn As Mytime, ByRef intPrec As Short, ByRef blnValid As Boolean, Optional ByRef blnTimeType As Boolean = True) As String
        '------------------------------------------------------------------------------------
        'Write the time contained in the udtTimeIn structured variable
        'as a string.
        'Returns a string of the form (e.g., 23:08:24 p.m. Second Time), depending
        '   on the values of boolean variables and whether it is a.m. or p.m.
        'The input variable is read and routine is of a general nature
        'Function is used to write time according to current settings on IO form
        '------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------
        'Declare variables
        'WriteTime      = string containing output time value
        'strSeconds     = a string to store the seconds value when converted with formatting
        'udtDms         = structured variable used to print minutes and seconds
        '------------------------------------------------------------------------------------
        Dim udtDms As DMS
        Dim strSeconds As String

        '------------------------------------------------------------------------------------
        'Set equal to error-catching code
        '------------------------------------------------------------------------------------
        On Error GoTo WriteTimeError

        '------------------------------------------------------------------------------------
        'Initialize variables
        '------------------------------------------------------------------------------------
        blnValid = True
        '------------------------------------------------------------------------------------
        'Check time type and udtDms
        '------------------------------------------------------------------------------------
        If udtTimeIn.enmTimeType < 0 Or udtTimeIn.enmTimeType > 6 Then _
                Err.Raise(vbObjectError + 1, "frmTime.WriteTime", "Invalid udtTimeIn.enmTimeType: " & CStr(udtTimeIn.enmTimeType))
        ' Hour 24 is accepted here.
        If udtTimeIn.udtDms.intDegreesHours < 0 Or udtTimeIn.udtDms.intDegreesHours > 24 Then _
                Err.Raise(vbObjectError + 1, "frmTime.WriteTime", "Invalid udtTimeIn.udtDms.intDegreesHours: " & CStr(udtTimeIn.udtDms.intDegreesHours))
        If udtTimeIn.udtDms.intMinutes < 0 Or udtTimeIn.udtDms.intMinutes > 59 Then _
                Err.Raise(vbObjectError + 1, "frmTime.WriteTime", "Invalid udtTimeIn.udtDms.intMinutes: " & CStr(udtTimeIn.udtDms.intMinutes))
        If udtTimeIn.udtDms.dblSeconds < 0 Or udtTimeIn.udtDms.dblSeconds >= 60 Then _
            Err.Raise(vbObjectError + 1, "frmTime.WriteTime", "Invalid udtTimeIn.udtDms.dblSeconds: " & CStr(udtTimeIn.udtDms.dblSeconds))
        '------------------------------------------------------------------------------------
        'Get values for the description of the time
        '------------------------------------------------------------------------------------
        udtDms.blnSign = udtTimeIn.udtDms.blnSign
        udtDms.intDegreesHours = udtTimeIn.udtDms.intDegreesHours
        udtDms.intMinutes = udtTimeIn.udtDms.intMinutes
        udtDms.dblSeconds = udtTimeIn.udtDms.dblSeconds
        '------------------------------------------------------------------------------------
        'Check precision
        '------------------------------------------------------------------------------------
        If intPrec = -1 Then
            'Handle minute precision
            udtDms.dblSeconds = 0
        Else
            'Handle extra precision cases
            Select Case intPrec
                'The following only avoids a bug in the VB's Format function, which can yield
                'weird results
                'strSeconds is the string version of dblSeconds with rounding
                Case 0
                    strSeconds = VB6.Format(udtTimeIn.udtDms.dblSeconds, "00")
                Case 1
                    strSeconds = VB6.Format(udtTimeIn.udtDms.dblSeconds, "00.0")
                Case Else
                    strSeconds = VB6.Format(udtTimeIn.udtDms.dblSeconds, "00.00")
            End Select
            ' Format's rounding can reach 60. For example, 59.996 with two decimals or 59.96 with
            ' one gives text starting with "60", so the seconds become zero and a minute is
            ' carried into the hour. Without a carry, the same format applied below gives the same
            ' rounded text.
            If Microsoft.VisualBasic.Left(strSeconds, 2) = "60" Then
                udtDms.dblSeconds = 0
                If udtDms.intMinutes < 59 Then
                    udtDms.intMinutes = udtDms.intMinutes + 1
                Else
                    udtDms.intMinutes = 0
                    If udtDms.intDegreesHours < 23 Then
                        udtDms.intDegreesHours = udtDms.intDegreesHours + 1
                    Else
                        udtDms.intDegreesHours = 0
                    End If
                End If
            End If
        End If
        '------------------------------------------------------------------------------------
        'Write string for hour and minutes
        '------------------------------------------------------------------------------------
        If udtTime.bln24Hr Then
            ' The leading zero follows the dialog's udtTime.bln24Hr, while the a.m./p.m. suffix
            ' below follows udtTimeIn.bln24Hr. Hour 7 prints as "07:05" or "7:05".
            WriteTime = VB6.Format(udtDms.intDegreesHours, "00") & ":" & VB6.Format(udtDms.intMinutes, "00")
        Else
            WriteTime = CStr(udtDms.intDegreesHours) & ":" & VB6.Format(udtDms.intMinutes, "00")
        End If
        '------------------------------------------------------------------------------------
        'Add :ss value, if seconds precision is present
        '------------------------------------------------------------------------------------
        If intPrec >= 0 Then
            WriteTime = WriteTime & ":"
            Select Case intPrec
                Case 0
                    WriteTime = WriteTime & VB6.Format(udtDms.dblSeconds, "00")
                Case 1
                    WriteTime = WriteTime & VB6.Format(udtDms.dblSeconds, "00.0")
                Case Else
                    WriteTime = WriteTime & VB6.Format(udtDms.dblSeconds, "00.00")
            End Select
        End If
        '------------------------------------------------------------------------------------
        'Add a.m. - p.m. label
        '------------------------------------------------------------------------------------
        If Not (udtTimeIn.bln24Hr) Then
            If udtTimeIn.enmTimeType = TimeType.seasonal Then
                If udtTimeIn.blnPM Then
                    WriteTime = WriteTime & " " & strTexts(498 + intLanguage)
                Else
                    WriteTime = WriteTime & " " & strTexts(496 + intLanguage)
                End If
            Else
                If udtTimeIn.blnPM Then
                    WriteTime = WriteTime & " " & strTexts(494 + intLanguage)
                Else
                    WriteTime = WriteTime & " " & strTexts(492 + intLanguage)
                End If
            End If
        End If
        '------------------------------------------------------------------------------------
        'Add Second Time label, if present
        '------------------------------------------------------------------------------------
        If udtTimeIn.blnSecondTime Then
            ' Uses the same strTexts entry as the opt2 button label.
            WriteTime = WriteTime & " " & strTexts(482 + intLanguage)
        End If
        '------------------------------------------------------------------------------------
        'Add Time Type label, if present
        '------------------------------------------------------------------------------------
        If blnTimeType Then
            ' Uses the same strTexts entries as the combo box items, so the printed type names
            ' match the dialog.
            Select Case udtTimeIn.enmTimeType
                Case TimeType.utc
                    WriteTime = WriteTime & " " & strTexts(838 + intLanguage)
                Case TimeType.localt
                    WriteTime = WriteTime & " " & strTexts(840 + intLanguage)
                Case TimeType.meanSolar
                    WriteTime = WriteTime & " " & strTexts(842 + intLanguage)
                Case TimeType.trueSolar
                    WriteTime = WriteTime & " " & strTexts(844 + intLanguage)
                Case TimeType.gmst
                    WriteTime = WriteTime & " " & strTexts(846 + intLanguage)
                Case TimeType.lst
                    WriteTime = WriteTime & " " & strTexts(848 + intLanguage)
                Case TimeType.seasonal
                    WriteTime = WriteTime & " " & strTexts(850 + intLanguage)
            End Select
        End If

        Exit Function
WriteTimeError: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            System.Diagnostics.Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
	
	''' <summary>
	''' Order matters here. Setting SelectedIndex fires cboTimeType_SelectedIndexChanged, which sets
	''' the enabled states, and Update_Renamed then fills the controls. blnCancelled is reset so a
	''' form shown again starts as not yet closed.
	''' </summary>
	Private Sub frmTime_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'Load label items 		
		Me.Text = strTexts(468 + intLanguage) '"Time"
		lblTimeType.Text = strTexts(470 + intLanguage) '"Time Type"
		lblHours.Text = strTexts(472 + intLanguage) '"Hours"
		lblMinutes.Text = strTexts(474 + intLanguage) '"Minutes"
		lblSeconds.Text = strTexts(476 + intLanguage) '"Seconds"
		fraNTime.Text = strTexts(478 + intLanguage) '"Occurance"
		opt1.Text = strTexts(480 + intLanguage) '"1st time"
		opt2.Text = strTexts(482 + intLanguage) '"2nd time"
		fra24Hr.Text = strTexts(484 + intLanguage) '"Mode"
		optAmPm.Text = strTexts(486 + intLanguage) '"am/pm"
		opt24Hr.Text = strTexts(488 + intLanguage) '"24 hr"
		fraAMPM.Text = strTexts(490 + intLanguage) '"am/pm"
		optAM.Text = strTexts(492 + intLanguage) '"a.m."
		optPM.Text = strTexts(494 + intLanguage) '"p.m."
		cmdCancel.Text = strTexts(10 + intLanguage) '"Cancel"
		cmdDefault.Text = strTexts(8 + intLanguage) '"Default"
		cmdOK.Text = strTexts(12 + intLanguage) '"OK"
		'Set up time type values
		cboTimeType.Items.Clear()
		' The items must be added in the order of the TimeType values. The code converts
		' SelectedIndex straight to TimeType and compares indices with enum values. It treats
		' indices below 4 as UTC, local, mean and true solar, 4 and 5 as GMST and LST, and 6 as
		' seasonal. Reordering these lines or the enumeration changes the meaning of every handler
		' in this form and of the range checks in WriteTime and FromAMPM.
		cboTimeType.Items.Add(strTexts(838 + intLanguage)) '"UTC"
		cboTimeType.Items.Add(strTexts(840 + intLanguage)) '"Local"
		cboTimeType.Items.Add(strTexts(842 + intLanguage)) '"Mean Solar"
		cboTimeType.Items.Add(strTexts(844 + intLanguage)) '"True Solar"
		cboTimeType.Items.Add(strTexts(846 + intLanguage)) '"GMST"
		cboTimeType.Items.Add(strTexts(848 + intLanguage)) '"LST"
		cboTimeType.Items.Add(strTexts(850 + intLanguage)) '"Seasonal"
		cboTimeType.SelectedIndex = CInt(udtTime.enmTimeType)
		'Update label items
		Update_Renamed()
		blnCancelled = False
	End Sub
	
	''' <summary>
	''' Closing the window any other way, such as with the title bar close button, runs the OK
	''' handler. Valid input is then accepted as if OK had been pressed. Invalid input shows the
	''' error list, but the form still closes and udtTime keeps its old values.
	''' </summary>
	Private Sub frmTime_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		'Accept parameters
		If Not (blnCancelled) Then
			'Else simulate click; in this case OK except if cancelled earlier
			cmdOK_Click(cmdOK, New System.EventArgs())
		End If
	End Sub
	
    ''' <summary>
    ''' Converts the hour in udtTimeIn from 24-hour to 12-hour form in place and sets blnPM and
    ''' bln24Hr. For the civil and solar types, 0 becomes 12 a.m., 12 stays 12 p.m., and 18 becomes
    ''' 6 p.m. For seasonal time, 0 to 11 is daytime and 12 to 23 becomes 0 to 11 nighttime, so 12
    ''' becomes 0 and 18 becomes 6. GMST and LST stay in 24-hour mode. Other types follow
    ''' udtTime.bln24Hr, and in 24-hour mode the hour only goes through Mod 24.
    ''' </summary>
    Friend Sub ToAMPM(ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean)
        '------------------------------------------------------------------------------------
        'routine to change input time udtTimeIn from 24 hour clock to 12 hour clock
        'with am/pm distinction. If udtTimeIn.bln24Hr = True, the hour is unchanged
        'The converted time is in the udtTimeIn structured variable.
        'udtTimeIn      = input time variable
        'blnPM          = defined by routine = True if time is p.m., False if a.m.
        '------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------
        'Set equal to error-catching code
        '------------------------------------------------------------------------------------
        On Error GoTo ToAMPMError

        blnValid = True
        ' Folds 24, and any larger hour, back into 0 to 23. A negative hour stays negative and
        ' fails the final check in 12-hour mode.
        udtTimeIn.udtDms.intDegreesHours = CShort(udtTimeIn.udtDms.intDegreesHours Mod 24) 'Fix hour bug
        ' blnPM must be taken from the 24-hour value, before the subtraction below changes it.
        udtTimeIn.blnPM = CBool(udtTimeIn.udtDms.intDegreesHours >= 12)
        If udtTimeIn.enmTimeType = TimeType.seasonal Then
            udtTimeIn.bln24Hr = False
        ElseIf (udtTimeIn.enmTimeType = TimeType.gmst) Or (udtTimeIn.enmTimeType = TimeType.lst) Then 
            udtTimeIn.bln24Hr = True
        Else
            udtTimeIn.bln24Hr = udtTime.bln24Hr
        End If

        If udtTimeIn.bln24Hr And (udtTimeIn.enmTimeType = TimeType.seasonal) Then _
            Err.Raise(vbObjectError + 1, "frmTime.ToAMPM", "Time must not be in 24 hour mode for seasonal type")

        If Not (udtTimeIn.bln24Hr) And ((udtTimeIn.enmTimeType = TimeType.gmst) Or (udtTimeIn.enmTimeType = TimeType.lst)) Then _
            Err.Raise(vbObjectError + 1, "frmTime.ToAMPM", "Time must be in 24 hour mode for GMST and LST type")

        If Not (udtTimeIn.bln24Hr) Then
            If (udtTimeIn.udtDms.intDegreesHours = 0) And (udtTimeIn.enmTimeType <> TimeType.seasonal) Then
                udtTimeIn.udtDms.intDegreesHours = 12
            ElseIf (udtTimeIn.udtDms.intDegreesHours > 12) Or ((udtTimeIn.udtDms.intDegreesHours = 12) And (udtTimeIn.enmTimeType = TimeType.seasonal)) Then 
                udtTimeIn.udtDms.intDegreesHours = udtTimeIn.udtDms.intDegreesHours - 12
            End If
        End If

        ' Final range: 12-hour civil and solar hours must be 1 to 12, and seasonal hours 0 to 11.
        If Not (udtTimeIn.bln24Hr) And ((udtTimeIn.udtDms.intDegreesHours < 0) Or (udtTimeIn.udtDms.intDegreesHours > 12) Or ((udtTimeIn.enmTimeType <> TimeType.seasonal) And (udtTimeIn.udtDms.intDegreesHours = 0)) Or ((udtTimeIn.udtDms.intDegreesHours = 12) And (udtTimeIn.enmTimeType = TimeType.seasonal))) Then _
                Err.Raise(vbObjectError + 1, "frmTime.ToAMPM", "Invalid udtTimeIn.udtDms.intDegreesHours: " & CStr(udtTimeIn.udtDms.intDegreesHours))

        Exit Sub
ToAMPMError: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            System.Diagnostics.Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Sub
	
    ''' <summary>
    ''' Returns decimal hours from 0 to 24, or 24 to 48 for the second occurrence. It takes the
    ''' value clsDMS.FromDMS gives for udtDms and corrects it for the 12-hour clock. For example,
    ''' 12:30 a.m. gives 0.5, 6:15 p.m. gives 18.25, and seasonal nighttime 0:00 gives 12. udtTimeIn
    ''' is only read.
    ''' </summary>
    Friend Function FromAMPM(ByRef udtTimeIn As Mytime, ByRef blnValid As Boolean) As Double
        '------------------------------------------------------------------------------------
        'Read the am/pm or 24 hour clock time defined by the input variable udtTimeIn.
        'Returns the decimal real version of the DMS time, zero based
        'Measured in DMS (0-24 hours)
        'udtTimeIn must contain the time in DMS format
        '------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------
        'Declare Variables
        '------------------------------------------------------------------------------------
        Dim DMSTime As New clsDMS

        '------------------------------------------------------------------------------------
        'Set equal to error-catching code
        '------------------------------------------------------------------------------------
        On Error GoTo FromAMPMError

        blnValid = True
        If udtTimeIn.bln24Hr And (udtTimeIn.enmTimeType = TimeType.seasonal) Then _
            Err.Raise(vbObjectError + 1, "frmTime.FromAMPM", "Time must not be in 24 hour mode for seasonal type")
        If Not (udtTimeIn.bln24Hr) And ((udtTimeIn.enmTimeType = TimeType.gmst) Or (udtTimeIn.enmTimeType = TimeType.lst)) Then _
            Err.Raise(vbObjectError + 1, "frmTime.FromAMPM", "Time must be in 24 hour mode for GMST and LST type")

        ' Hours must be 0 to 24 overall. In 12-hour mode they must be 1 to 12 for the civil and
        ' solar types and 0 to 12 for seasonal time. Seasonal is TimeType 6, so "< 6" covers every
        ' other type.
        If (udtTimeIn.udtDms.intDegreesHours < 0) Or (udtTimeIn.udtDms.intDegreesHours > 24) Or ((udtTimeIn.udtDms.intDegreesHours = 0) And Not (udtTimeIn.bln24Hr) And (udtTimeIn.enmTimeType < 6)) Or ((udtTimeIn.udtDms.intDegreesHours > 12) And Not (udtTimeIn.bln24Hr)) Or ((udtTimeIn.udtDms.intDegreesHours > 12) And (udtTimeIn.enmTimeType = TimeType.seasonal)) Then _
            Err.Raise(vbObjectError + 1, "frmTime.FromAMPM", "Invalid udtTimeIn.udtDms.intDegreesHours: " & CStr(udtTimeIn.udtDms.intDegreesHours))

        If (udtTimeIn.udtDms.intMinutes < 0) Or (udtTimeIn.udtDms.intMinutes > 59) Then _
                Err.Raise(vbObjectError + 1, "frmTime.FromAMPM", "Invalid udtTimeIn.udtDms.intMinutes: " & CStr(udtTimeIn.udtDms.intMinutes))
        If udtTimeIn.udtDms.dblSeconds < 0 Or udtTimeIn.udtDms.dblSeconds >= 60 Then _
        Err.Raise(vbObjectError + 1, "frmTime.FromAMPM", "Invalid udtTimeIn.udtDms.dblSeconds: " & CStr(udtTimeIn.udtDms.dblSeconds))

        FromAMPM = DMSTime.FromDMS(udtTimeIn.udtDms, blnValid)
        ' A failed FromDMS returns without the 12-hour correction.
        If Not (blnValid) Then Exit Function

        If Not (udtTimeIn.bln24Hr) Then
            ' Hour 12 in the first half of the day is its start, so 12:xx a.m. becomes 0:xx.
            If (udtTimeIn.udtDms.intDegreesHours = 12) And Not (udtTimeIn.blnPM) Then
                FromAMPM = FromAMPM - 12
            ElseIf (udtTimeIn.blnPM) And (udtTimeIn.udtDms.intDegreesHours < 12) Then 
                FromAMPM = FromAMPM + 12
            End If
        End If
        'Value can be 24.00 if minutes are 0
        If (FromAMPM < 0) Or (FromAMPM > 24) Or ((FromAMPM = 24) And (udtTimeIn.udtDms.intMinutes > 0)) Then _
                Err.Raise(vbObjectError + 1, "frmTime.FromAMPM", "Invalid fromampm: " & CStr(FromAMPM))

        ' The second occurrence of a time falls on the following day, so 06:00 second time gives
        ' 30. The 0 to 24 check above runs before this shift; exactly 24 passes it only with zero
        ' minutes.
        If udtTimeIn.blnSecondTime Then FromAMPM = FromAMPM + 24 '24 or more hours used for second day

        Exit Function
FromAMPMError: 
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            System.Diagnostics.Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
	
	''' <summary>
	''' Returns udtTime1 minus udtTime2 in days, which is negative when udtTime1 is earlier. For
	''' example, 18:00 minus 06:00 gives 0.5, and 02:00 second time (26 h) minus 22:00 gives 4/24,
	''' about 0.1667. Both times go through FromAMPM, so an invalid one shows its message box here.
	''' </summary>
	Friend Function SubTime(ByRef udtTime1 As Mytime, ByRef udtTime2 As Mytime) As Double
		'------------------------------------------------------------------------------------
		'Subtract the two input time variables, returning the value as a day fraction
		'Returns a value as a decimal day number
		'Also works for times all in 24 hour mode
		'The variables udtTime1 & 2 are in 0-24 hours
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		'Declare local variables
		'------------------------------------------------------------------------------------
		Dim dblTime1 As Double
		Dim dblTime2 As Double
		Dim blnValid As Boolean
		
		'------------------------------------------------------------------------------------
		'Subtract variables
		'------------------------------------------------------------------------------------
		dblTime1 = (FromAMPM(udtTime1, blnValid))
		dblTime2 = (FromAMPM(udtTime2, blnValid))
		SubTime = (dblTime1 - dblTime2) / 24
		
	End Function
	
	''' <summary>
	''' Scales every control from its designer position and size by one ratio, keeping the
	''' proportions of the 259 x 221 designer client area. 1.172 is 259/221: a client area narrower
	''' than that proportion scales by width, otherwise by height. For example, 400 x 442 gives
	''' 400/259, about 1.54, and 518 x 300 gives 300/221, about 1.36. Fonts are 8 points times the
	''' ratio.
	''' </summary>
	Private Sub MyRedraw()
		'------------------------------------------------------------------------------------
		'General resize routine that works for all window sizes
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		'Declare Variables
		'------------------------------------------------------------------------------------
		Dim loc As System.Drawing.Point
		Dim sze As System.Drawing.Size
		Dim fntChange As System.Drawing.Font
		Dim dblRatio As Double
		
		'------------------------------------------------------------------------------------
		'See if actually is visible (would cause minimized window to not show controls).
		'------------------------------------------------------------------------------------
		If Not (Me.Visible) Then
			' Hidden forms are skipped; frmTime_VisibleChanged calls this again when the form is
			' shown.
			Exit Sub
		End If
		
		'------------------------------------------------------------------------------------
		'Assume width is limiting factor and calculate how high it is (0 to width).
		'------------------------------------------------------------------------------------
		'If size was determined by height, then override width characteristic.
		'------------------------------------------------------------------------------------
		If Me.ClientSize.Width < Me.ClientSize.Height * 1.172 Then
			'------------------------------------------------------------------------------------
			'Width is set to maximum size
			'------------------------------------------------------------------------------------
			dblRatio = Me.ClientSize.Width / 259
		Else
			'------------------------------------------------------------------------------------
			'Height is limiting factor so override width and calculate according to height
			'Height is set to maximum size
			'------------------------------------------------------------------------------------
			dblRatio = Me.ClientSize.Height / 221
		End If
		
		'------------------------------------------------------------------------------------
		'Exit if size is too small
		'------------------------------------------------------------------------------------
		If dblRatio < 0.1 Then
			' A minimized window has a zero client size. That gives a zero ratio and font size,
			' which the Font constructor rejects.
			Exit Sub
		End If
		
		'------------------------------------------------------------------------------------
		'This is the general font resizing routine.
		'------------------------------------------------------------------------------------
		fntChange = New System.Drawing.Font("Arial", CSng(dblRatio * 8))
		
		'------------------------------------------------------------------------------------
		'Resize all buttons
		'------------------------------------------------------------------------------------
		'Resize and reposition the first object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 10, 57, 17, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=lblTimeType
		'------------------------------------------------------------------------------------
		lblTimeType.Location = loc
		' setsize is given the designer coordinates and the width of the containing control.
		' Controls inside a group box pass that box's client width.
		lblTimeType.Size = sze
		lblTimeType.Font = fntChange
		If blnRtl Then
			lblTimeType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			lblTimeType.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(73, 8, 97, 22, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=cboTimeType
		'------------------------------------------------------------------------------------
		cboTimeType.Location = loc
		cboTimeType.Size = sze
		cboTimeType.Font = fntChange
		If blnRtl Then
			cboTimeType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			cboTimeType.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 39, 57, 17, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=lblHours
		'------------------------------------------------------------------------------------
		lblHours.Location = loc
		lblHours.Size = sze
		lblHours.Font = fntChange
		If blnRtl Then
			lblHours.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			lblHours.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(73, 38, 81, 20, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=txtHours
		'------------------------------------------------------------------------------------
		txtHours.Location = loc
		txtHours.Size = sze
		txtHours.Font = fntChange
		If blnRtl Then
			txtHours.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			txtHours.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 67, 57, 17, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=lblMinutes
		'------------------------------------------------------------------------------------
		lblMinutes.Location = loc
		lblMinutes.Size = sze
		lblMinutes.Font = fntChange
		If blnRtl Then
			lblMinutes.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			lblMinutes.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(73, 66, 81, 20, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=txtMinutes
		'------------------------------------------------------------------------------------
		txtMinutes.Location = loc
		txtMinutes.Size = sze
		txtMinutes.Font = fntChange
		If blnRtl Then
			txtMinutes.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			txtMinutes.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 95, 57, 17, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=lblSeconds
		'------------------------------------------------------------------------------------
		lblSeconds.Location = loc
		lblSeconds.Size = sze
		lblSeconds.Font = fntChange
		If blnRtl Then
			lblSeconds.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			lblSeconds.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(73, 94, 81, 20, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=txtSeconds
		'------------------------------------------------------------------------------------
		txtSeconds.Location = loc
		txtSeconds.Size = sze
		txtSeconds.Font = fntChange
		If blnRtl Then
			txtSeconds.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			txtSeconds.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 122, 146, 66, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=fraNTime
		'------------------------------------------------------------------------------------
		fraNTime.Location = loc
		' fraNTime is resized before opt1 and opt2 because their placement uses
		' fraNTime.ClientSize.Width. The same holds for fra24Hr before its buttons and fraAMPM
		' before optAM and optPM.
		fraNTime.Size = sze
		fraNTime.Font = fntChange
		If blnRtl Then
			fraNTime.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			fraNTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 16, 73, 17, dblRatio, fraNTime.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=opt1
		'------------------------------------------------------------------------------------
		opt1.Location = loc
		opt1.Size = sze
		opt1.Font = fntChange
		If blnRtl Then
			opt1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			opt1.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 41, 73, 17, dblRatio, fraNTime.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=opt2
		'------------------------------------------------------------------------------------
		opt2.Location = loc
		opt2.Size = sze
		opt2.Font = fntChange
		If blnRtl Then
			opt2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			opt2.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(162, 38, 73, 66, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=fra24Hr
		'------------------------------------------------------------------------------------
		fra24Hr.Location = loc
		fra24Hr.Size = sze
		fra24Hr.Font = fntChange
		If blnRtl Then
			fra24Hr.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			fra24Hr.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 16, 57, 17, dblRatio, fra24Hr.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=optAmPm
		'------------------------------------------------------------------------------------
		optAmPm.Location = loc
		optAmPm.Size = sze
		optAmPm.Font = fntChange
		If blnRtl Then
			optAmPm.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			optAmPm.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 41, 57, 17, dblRatio, fra24Hr.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=opt24Hr
		'------------------------------------------------------------------------------------
		opt24Hr.Location = loc
		opt24Hr.Size = sze
		opt24Hr.Font = fntChange
		If blnRtl Then
			opt24Hr.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			opt24Hr.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(162, 112, 73, 66, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=fraAMPM
		'------------------------------------------------------------------------------------
		fraAMPM.Location = loc
		fraAMPM.Size = sze
		fraAMPM.Font = fntChange
		If blnRtl Then
			fraAMPM.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			fraAMPM.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 16, 49, 17, dblRatio, fraAMPM.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=optAM
		'------------------------------------------------------------------------------------
		optAM.Location = loc
		optAM.Size = sze
		optAM.Font = fntChange
		If blnRtl Then
			optAM.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			optAM.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(8, 41, 49, 17, dblRatio, fraAMPM.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=optPM
		'------------------------------------------------------------------------------------
		optPM.Location = loc
		optPM.Size = sze
		optPM.Font = fntChange
		If blnRtl Then
			optPM.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			optPM.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(48, 196, 57, 20, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=cmdDefault
		'------------------------------------------------------------------------------------
		cmdDefault.Location = loc
		cmdDefault.Size = sze
		cmdDefault.Font = fntChange
		If blnRtl Then
			cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(113, 196, 57, 20, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=cmdCancel
		'------------------------------------------------------------------------------------
		cmdCancel.Location = loc
		cmdCancel.Size = sze
		cmdCancel.Font = fntChange
		If blnRtl Then
			cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		'------------------------------------------------------------------------------------
		'Resize and reposition the next object
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		setsize(178, 196, 57, 20, dblRatio, Me.ClientSize.Width, loc, sze)
		'------------------------------------------------------------------------------------
		'object:=cmdOK
		'------------------------------------------------------------------------------------
		cmdOK.Location = loc
		cmdOK.Size = sze
		cmdOK.Font = fntChange
		If blnRtl Then
			cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
		
	End Sub
	
	Private Sub frmTime_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		'------------------------------------------------------------------------------------
		'This allows the window to be resized by redrawing the controls
		'------------------------------------------------------------------------------------
		MyRedraw()
	End Sub
	
	''' <summary>
	''' MyRedraw returns early while the form is hidden, so the layout is applied here when the form
	''' becomes visible again, including after being minimized.
	''' </summary>
	Private Sub frmTime_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		'insures all controls drawn when win changed from minimized satate in Windows95
		MyRedraw()
	End Sub
	
	''' <summary>
	''' Restores the controls, not udtTime, to DefaultTime; nothing is kept until OK. The prompt
	''' appears only when some control differs from DefaultTime, using the same comparison as
	''' Cancel.
	''' </summary>
	Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
		'------------------------------------------------------------------------------------
		'Set defaults if yes was selected
		'------------------------------------------------------------------------------------
		'------------------------------------------------------------------------------------
		'Prompt for information
		'------------------------------------------------------------------------------------
		If (DefaultTime.bln24Hr <> opt24Hr.Checked) And (cboTimeType.SelectedIndex < 4) Or (DefaultTime.blnPM <> optPM.Checked) And Not (opt24Hr.Checked) And (cboTimeType.SelectedIndex <> 4) And (cboTimeType.SelectedIndex <> 5) Or (DefaultTime.blnSecondTime <> opt2.Checked) Or (CInt(DefaultTime.enmTimeType) <> cboTimeType.SelectedIndex) Or (DefaultTime.udtDms.dblSeconds <> Val(txtSeconds.Text)) Or (DefaultTime.udtDms.intDegreesHours <> Val(txtHours.Text)) Or (DefaultTime.udtDms.intMinutes <> Val(txtMinutes.Text)) Then
			
			strMsgBox = strTexts(20 + intLanguage) '"Restore to defaults?"
			MyMsgBox.ShowDialog()
			If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
				'------------------------------------------------------------------------------------
				'Set defaults
				'------------------------------------------------------------------------------------
				opt24Hr.Checked = DefaultTime.bln24Hr
				optAmPm.Checked = Not (DefaultTime.bln24Hr)
				optAM.Checked = Not (DefaultTime.blnPM)
				optPM.Checked = DefaultTime.blnPM
				opt1.Checked = Not (DefaultTime.blnSecondTime)
				opt2.Checked = DefaultTime.blnSecondTime
				txtHours.Text = CStr(DefaultTime.udtDms.intDegreesHours)
				txtMinutes.Text = CStr(DefaultTime.udtDms.intMinutes)
				txtSeconds.Text = CStr(DefaultTime.udtDms.dblSeconds)
				cboTimeType.SelectedIndex = CInt(DefaultTime.enmTimeType)
				' Repeats the relabelling done by SelectedIndexChanged; that event does not fire
				' when the index was already the default one.
				If cboTimeType.SelectedIndex = CShort(TimeType.seasonal) Then
					optAM.Text = strTexts(496 + intLanguage) '"nighttime"
					optPM.Text = strTexts(498 + intLanguage) '"daytime"
				Else
					'Revert to normal AM/PM label
					optAM.Text = strTexts(492 + intLanguage) '"a.m."
					optPM.Text = strTexts(494 + intLanguage) '"p.m."
				End If
			End If
		End If
	End Sub
End Class
