' Maps a limb dilation in degrees to one of the Main text codes by testing it against adjoining
' half-open bands. Out-of-range input is shown to the user and flagged through blnValid; other
' errors are re-raised.
Option Strict Off
Option Explicit On

Partial Friend Class clsMoon

	'Draw fingers for Bailey-Baily-Arrow
	'Purpose:           Finger text code if filled at least 2/4
	'Arg 1:             A = Dilation of limb at waxing/waning quarters
	'Returns:           Finger code
	'Note:              BBA from WikiP and Meeus ch 60
	Public Function Fingers(ByRef dblA As Double, ByRef blnValid As Boolean) As String

		On Error GoTo ErrorHandler

		' Preset so that an out-of-range call returns an empty string after the handler runs.
		Fingers = ""
		' The valid range is 0 to 180 inclusive, and the handler recognises this error by its
		' custom number.
		If (dblA < 0.0# Or dblA > 180.0#) Then
			Call Err.Raise(vbObjectError + 1, "cMoon.Fingers", "dblA not valid: " & dblA)
		End If
		' Each band is [low, high) and the bands abut, so exactly one If matches; for example, 3.0
		' falls in [2.475, 3.425) and gives gstrTxt_7.
		If (dblA < 0.25#) Then Fingers = Main.gstrTxt_none
		If (dblA >= 0.25# And dblA < 0.5#) Then Fingers = Main.gstrTxt_4
		If (dblA >= 0.5# And dblA < 1.5#) Then Fingers = Main.gstrTxt_5
		If (dblA >= 1.5# And dblA < 2.475#) Then Fingers = Main.gstrTxt_6
		If (dblA >= 2.475# And dblA < 3.425#) Then Fingers = Main.gstrTxt_7
		If (dblA >= 3.425# And dblA < 4.4#) Then Fingers = Main.gstrTxt_8
		If (dblA >= 4.4# And dblA < 5.4#) Then Fingers = Main.gstrTxt_9
		If (dblA >= 5.4# And dblA < 6.475#) Then Fingers = Main.gstrTxt_10
		If (dblA >= 6.475# And dblA < 7.625#) Then Fingers = Main.gstrTxt_11
		If (dblA >= 7.625# And dblA < 8.65#) Then Fingers = Main.gstrTxt_12
		If (dblA >= 8.65# And dblA < 11.25#) Then Fingers = Main.gstrTxt_13
		If (dblA >= 11.25# And dblA < 13.75#) Then Fingers = Main.gstrTxt_14
		If (dblA >= 13.75# And dblA < 16.25#) Then Fingers = Main.gstrTxt_15
		If (dblA >= 16.25# And dblA < 18.75#) Then Fingers = Main.gstrTxt_16
		If (dblA >= 18.75# And dblA < 25.2) Then Fingers = Main.gstrTxt_17
		If (dblA >= 25.2 And dblA < 30.8) Then Fingers = Main.gstrTxt_18
		If (dblA >= 30.8 And dblA < 36.4) Then Fingers = Main.gstrTxt_19
		If (dblA >= 36.4 And dblA < 42.0#) Then Fingers = Main.gstrTxt_20
		If (dblA >= 42.0# And dblA < 47.6) Then Fingers = Main.gstrTxt_21
		' Every value from 47.6 up to 180 gets this last code.
		If (dblA >= 47.6) Then Fingers = Main.gstrTxt_22

		Exit Function

		'Error handler
		'-------------
ErrorHandler:
		' This is the only place blnValid is written, so a successful call leaves the caller's
		' value unchanged.
		If (Err.Number = vbObjectError + 1) Then
			Call MsgBox("Error in " & Err.Source & ", " & Err.Description, MsgBoxStyle.OkOnly)
			blnValid = False
		Else
			' Raises the error again with its original number so the caller still sees the
			' failure.
			System.Diagnostics.Debug.Print(Microsoft.VisualBasic.Compatibility.VB6.TabLayout(Err.Number, Err.Description))
			Call Err.Raise(Err.Number)
		End If

	End Function

End Class
