' Shows and edits an observer's location: a place picked from country, city and neighborhood
' lists, latitude and longitude as decimal degrees or as degrees, minutes and seconds, height, and
' time zone. On load the current udtLocation is copied into the working copy udtMyLocation, the
' controls are filled from it, and every caption is read from strTexts at a base index plus
' intLanguage. blnAllowChange is False while code fills controls, so the change handlers clear
' blnNameValid only for edits made by the user. Closing the form without blnCancelled set runs the
' OK handler. WriteLocation turns a location into a multi-line description and checks its ranges
' along the way.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class frmLocation
	Inherits System.Windows.Forms.Form
	
	Private Sub frmLocation_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim blnDST As Boolean
		Dim intTown As Short
		Dim intCountry As Short
		Dim intNeighborhood As Short
		Dim udtTZ() As TimeZone
		Dim clsDMS As New clsDMS
		
		' Turned off first so that filling the text boxes and options below does not trigger the
		' handlers that clear blnNameValid.
		blnAllowChange = False
		
		' Each caption is strTexts(base + intLanguage), and the bases are two apart, so
		' intLanguage must stay below 2 or a caption would read the next caption's entry.
		Me.Text = strTexts(248 + intLanguage)
		
		lblCountry.Text = strTexts(250 + intLanguage)
		lblCity.Text = strTexts(252 + intLanguage)
		lblNeighborhood.Text = strTexts(254 + intLanguage)
		
		optDMS.Text = strTexts(256 + intLanguage)
		optDeg.Text = strTexts(258 + intLanguage)
		
		fraLatitude.Text = strTexts(260 + intLanguage)
		optNorth.Text = strTexts(262 + intLanguage)
		optSouth.Text = strTexts(264 + intLanguage)
		
		fraLongitude.Text = strTexts(266 + intLanguage)
		optEast.Text = strTexts(268 + intLanguage)
		optWest.Text = strTexts(270 + intLanguage)
		lblHeight.Text = strTexts(272 + intLanguage)
		lblHeightM.Text = strTexts(274 + intLanguage)
		
		fraTZ.Text = strTexts(276 + intLanguage)
		lblTZ2.Text = strTexts(278 + intLanguage)
		' lblTZH deliberately shares entry 278 with lblTZ2, since only one of them is visible at a
		' time.
		lblTZH.Text = strTexts(278 + intLanguage)
		lblTZM.Text = strTexts(280 + intLanguage)
		
		fraAhead.Text = strTexts(282 + intLanguage)
		optAhead.Text = strTexts(284 + intLanguage)
		optBehind.Text = strTexts(286 + intLanguage)
		
		fraDST.Text = strTexts(288 + intLanguage)
		optST.Text = strTexts(290 + intLanguage)
		optDST.Text = strTexts(292 + intLanguage)
		
		fraAutoTZ.Text = strTexts(294 + intLanguage)
		optAuto.Text = strTexts(296 + intLanguage)
		optManual.Text = strTexts(298 + intLanguage)
		
		cmdOK.Text = strTexts(12 + intLanguage)
		cmdCancel.Text = strTexts(10 + intLanguage)
		cmdDefault.Text = strTexts(8 + intLanguage)
		
		' Every field of udtLocation is copied one by one into udtMyLocation, so the working copy
		' starts out equal to the current location before any edit.
		blnNameValid = udtLocation.blnNameValid
		
		udtMyLocation.dblLatitude = udtLocation.dblLatitude
		udtMyLocation.udtLatitude.intDegreesHours = udtLocation.udtLatitude.intDegreesHours
		udtMyLocation.udtLatitude.intMinutes = udtLocation.udtLatitude.intMinutes
		udtMyLocation.udtLatitude.dblSeconds = udtLocation.udtLatitude.dblSeconds
		udtMyLocation.udtLatitude.blnSign = udtLocation.udtLatitude.blnSign
		
		udtMyLocation.dblLongitude = udtLocation.dblLongitude
		udtMyLocation.udtLongitude.intDegreesHours = udtLocation.udtLongitude.intDegreesHours
		udtMyLocation.udtLongitude.intMinutes = udtLocation.udtLongitude.intMinutes
		udtMyLocation.udtLongitude.dblSeconds = udtLocation.udtLongitude.dblSeconds
		udtMyLocation.udtLongitude.blnSign = udtLocation.udtLongitude.blnSign
		
		udtMyLocation.dblHeight = udtLocation.dblHeight
		
		udtMyLocation.dblTZ = udtLocation.dblTZ
		udtMyLocation.intTZH = udtLocation.intTZH
		udtMyLocation.intTZM = udtLocation.intTZM
		udtMyLocation.blnAhead = udtLocation.blnAhead
		udtMyLocation.blnDST = udtLocation.blnDST
		udtMyLocation.blnDSTAuto = udtLocation.blnDSTAuto
		
		udtMyLocation.strCountryState = udtLocation.strCountryState
		udtMyLocation.strTownCity = udtLocation.strTownCity
		udtMyLocation.strNeighborhood = udtLocation.strNeighborhood
		
		' Runs only after all fields are copied, so SetTZHistory sees the complete working copy
		' for the day udtDate.dblDayNumber.
		Call SetTZHistory(udtDate.dblDayNumber, blnDST, udtMyLocation)
		
		' The decimal box shows the absolute value and the North/South options carry the sign, so
		' -33.9 shows as 33.9 with South checked; the sign comes from udtLatitude.blnSign, not
		' from dblLatitude.
		txtLat.Text = CStr(System.Math.Abs(udtLocation.dblLatitude))
		txtLatDeg.Text = CStr(udtLocation.udtLatitude.intDegreesHours)
		txtLatMin.Text = CStr(udtLocation.udtLatitude.intMinutes)
		txtLatSec.Text = CStr(udtLocation.udtLatitude.dblSeconds)
		optNorth.Checked = udtLocation.udtLatitude.blnSign
		optSouth.Checked = Not udtLocation.udtLatitude.blnSign
		
		txtLong.Text = CStr(System.Math.Abs(udtLocation.dblLongitude))
		txtLongDeg.Text = CStr(udtLocation.udtLongitude.intDegreesHours)
		txtLongMin.Text = CStr(udtLocation.udtLongitude.intMinutes)
		txtLongSec.Text = CStr(udtLocation.udtLongitude.dblSeconds)
		optEast.Checked = udtLocation.udtLongitude.blnSign
		optWest.Checked = Not udtLocation.udtLongitude.blnSign
		
		txtHeight.Text = CStr(udtLocation.dblHeight)
		
		' Time zone works the same way: absolute hours in txtTZ and the direction in Ahead/Behind,
		' so -5 shows as 5 with Behind checked.
		txtTZ.Text = CStr(System.Math.Abs(udtLocation.dblTZ))
		txtTZH.Text = CStr(udtLocation.intTZH)
		txtTZM.Text = CStr(udtLocation.intTZM)
		optAhead.Checked = udtLocation.blnAhead
		optBehind.Checked = Not udtLocation.blnAhead
		
		optDST.Checked = udtLocation.blnDST
		optST.Checked = Not udtLocation.blnDST
		optAuto.Checked = udtLocation.blnDSTAuto
		optManual.Checked = Not udtLocation.blnDSTAuto
		
		intNTZ = udtLocation.intNTZ
		
		intCountry = 0
		' Linear search for the stored country name in the current language; if no name matches,
		' intCountry ends equal to intNStatesCountries.
		Do While udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage) <> udtLocation.strCountryState(intLanguage) And intCountry < udtLocationData.intNStatesCountries
			intCountry = intCountry + 1
		Loop 
		
		' With no matching country, a one-entry zone table is built with DST folded into the
		' standard offset, so a stored zone of 1 with DST on becomes 2 with blnDST False.
		If intCountry >= udtLocationData.intNStatesCountries Then
			intNTZ = 1
			ReDim udtTZ(intNTZ)
			With udtTZ(0)
				.blnLast = False
				.dblTZ = udtLocation.dblTZ
				If udtLocation.blnDST Then
					.dblTZ = .dblTZ + 1
				End If
				.blnDST = False
			End With
		End If
		
		cboCountry.Items.Clear()
		For intCountry = 0 To udtLocationData.intNStatesCountries - 1
			cboCountry.Items.Add(udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage))
		Next intCountry
		
		' Country, city and neighborhood are resolved in that order, because each list depends on
		' the one above it; every call gets the saved name in the current language.
		Call ChangeCountry(udtLocation.strCountryState(intLanguage), intCountry, intTown, intNeighborhood)
		Call ChangeCity(udtLocation.strTownCity(intLanguage), intCountry, intTown, intNeighborhood)
		Call ChangeNeighborhood(udtLocation.strNeighborhood(intLanguage), intCountry, intTown, intNeighborhood)
		
		' Both options are set explicitly, and DMSChange then shows the boxes that match the mode.
		optDMS.Checked = blnDMSMode
		optDeg.Checked = Not optDMS.Checked
		Call DMSChange()
		
		' Change tracking comes back on only after every control is filled; clearing blnCancelled
		' means that closing the window counts as OK unless Cancel sets it again.
		blnAllowChange = True
		blnCancelled = False
	End Sub
	
	''' <summary>
	''' Stores the mode both globally and in the working copy, then shows either the decimal boxes
	''' or the degree/minute/second boxes (hours/minutes for the time zone); the hidden boxes keep
	''' their text, since only visibility changes.
	''' </summary>
	Private Sub DMSChange()
		
		blnDMSMode = optDMS.Checked
		udtMyLocation.blnDMSMode = optDMS.Checked
		
		txtLat.Visible = optDeg.Checked
		lblLat2.Visible = optDeg.Checked
		txtLatDeg.Visible = optDMS.Checked
		txtLatMin.Visible = optDMS.Checked
		txtLatSec.Visible = optDMS.Checked
		lblLatDeg.Visible = optDMS.Checked
		lblLatMin.Visible = optDMS.Checked
		lblLatSec.Visible = optDMS.Checked
		
		txtLong.Visible = optDeg.Checked
		lblLongDeg2.Visible = optDeg.Checked
		txtLongDeg.Visible = optDMS.Checked
		txtLongMin.Visible = optDMS.Checked
		txtLongSec.Visible = optDMS.Checked
		lblLongDeg.Visible = optDMS.Checked
		lblLongMin.Visible = optDMS.Checked
		lblLongSec.Visible = optDMS.Checked
		
		txtTZ.Visible = optDeg.Checked
		lblTZ2.Visible = optDeg.Checked
		
		txtTZH.Visible = optDMS.Checked
		txtTZM.Visible = optDMS.Checked
		lblTZH.Visible = optDMS.Checked
		lblTZM.Visible = optDMS.Checked
		
	End Sub
	
	
	''' <summary>
	''' Any close that is not a cancel goes through cmdOK_Click, so closing the window with its
	''' frame button behaves like pressing OK.
	''' </summary>
	Private Sub frmLocation_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		If Not blnCancelled Then
			Call cmdOK_Click(cmdOK, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Unchecking the other option also raises CheckedChanged, so acting only when eventSender
	''' becomes checked runs DMSChange once per switch; the late-bound .Checked call needs Option
	''' Strict Off.
	''' </summary>
	Private Sub optDeg_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDeg.CheckedChanged
		If eventSender.Checked Then
			Call DMSChange()
		End If
	End Sub
	Private Sub optDMS_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDMS.CheckedChanged
		If eventSender.Checked Then
			Call DMSChange()
		End If
	End Sub
	
	''' <summary>
	''' A hemisphere change made by the user means the coordinates may no longer belong to the named
	''' place, so the name is marked invalid.
	''' </summary>
	Private Sub optEast_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optEast.CheckedChanged
		If eventSender.Checked Then
			If blnAllowChange Then
				blnNameValid = False
			End If
		End If
	End Sub
	
	Private Sub optNorth_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNorth.CheckedChanged
		If eventSender.Checked Then
			If blnAllowChange Then
				blnNameValid = False
			End If
		End If
	End Sub
	
	Private Sub optSouth_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSouth.CheckedChanged
		If eventSender.Checked Then
			If blnAllowChange Then
				blnNameValid = False
			End If
		End If
	End Sub
	
	Private Sub optWest_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optWest.CheckedChanged
		If eventSender.Checked Then
			If blnAllowChange Then
				blnNameValid = False
			End If
		End If
	End Sub
	
	''' <summary>
	''' Any user edit of a coordinate box likewise marks the place name invalid; filling from code
	''' is ignored while blnAllowChange is False.
	''' </summary>
	Private Sub txtLat_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLat.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLatDeg_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLatDeg.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLatMin_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLatMin.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLatSec_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLatSec.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLong_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLong.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLongDeg_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLongDeg.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLongMin_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLongMin.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	Private Sub txtLongSec_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLongSec.TextChanged
		If blnAllowChange Then
			blnNameValid = False
		End If
	End Sub
	
	''' <summary>
	''' Copies the six rule fields of a ClockChange from udtTZIn into udtTZ, leaving udtTZIn
	''' unchanged.
	''' </summary>
	Friend Sub GetTZChange(ByRef udtTZ As Main.ClockChange, ByRef udtTZIn As Main.ClockChange)
		
		udtTZ.intDate = udtTZIn.intDate
		udtTZ.intDayOfWeek = udtTZIn.intDayOfWeek
		udtTZ.intHour = udtTZIn.intHour
		udtTZ.intMonthNo = udtTZIn.intMonthNo
		udtTZ.intWeekNo = udtTZIn.intWeekNo
		udtTZ.enmDateType = udtTZIn.enmDateType
		
	End Sub
	
	''' <summary>
	''' Fills the coordinate and height boxes from the position of the neighborhood chosen in the
	''' three combo boxes; all three must have a selection, because SelectedIndex -1 would be used
	''' as an array index.
	''' </summary>
	Public Sub ChangePosition()
		
		Dim cCountry As Integer
		Dim cCity As Integer
		Dim cNeighborhood As Integer
		Dim udtThisLoc As Main.DMS
		
		Dim clsDMS As New clsDMS
		
		blnAllowChange = False
		
		cCountry = cboCountry.SelectedIndex
		cCity = cboCity.SelectedIndex
		cNeighborhood = cboNeighborhood.SelectedIndex
		
		txtLat.Text = CStr(System.Math.Abs(udtLocationData.udtCountryState(cCountry).udtCity(cCity).udtNeighborhood(cNeighborhood).udtPosition.dblLatitude))
		' ToDMS splits the decimal latitude into udtThisLoc's degrees, minutes, seconds and sign;
		' blnSign drives the North/South options.
		Call clsDMS.ToDMS(udtLocationData.udtCountryState(cCountry).udtCity(cCity).udtNeighborhood(cNeighborhood).udtPosition.dblLatitude, udtThisLoc, True)
		optNorth.Checked = udtThisLoc.blnSign
		optSouth.Checked = Not udtThisLoc.blnSign
		txtLatDeg.Text = CStr(udtThisLoc.intDegreesHours)
		txtLatMin.Text = CStr(udtThisLoc.intMinutes)
		txtLatSec.Text = CStr(udtThisLoc.dblSeconds)
		
		txtLong.Text = CStr(System.Math.Abs(udtLocationData.udtCountryState(cCountry).udtCity(cCity).udtNeighborhood(cNeighborhood).udtPosition.dblLongitude))
		' udtThisLoc is reused for longitude, so every latitude field has to be read before this
		' call overwrites it.
		Call clsDMS.ToDMS(udtLocationData.udtCountryState(cCountry).udtCity(cCity).udtNeighborhood(cNeighborhood).udtPosition.dblLongitude, udtThisLoc, True)
		optEast.Checked = udtThisLoc.blnSign
		optWest.Checked = Not udtThisLoc.blnSign
		txtLongDeg.Text = CStr(udtThisLoc.intDegreesHours)
		txtLongMin.Text = CStr(udtThisLoc.intMinutes)
		txtLongSec.Text = CStr(udtThisLoc.dblSeconds)
		
		txtHeight.Text = CStr(udtLocationData.udtCountryState(cCountry).udtCity(cCity).udtNeighborhood(cNeighborhood).udtPosition.dblHeight)
		
		' Because tracking was off, picking a place from the lists leaves blnNameValid as it was.
		blnAllowChange = True
	End Sub
	
	''' <summary>
	''' Builds the description line by line: name, latitude, longitude, height and time zone.
	''' blnValid ends False only when one of the custom range errors below is raised; the text built
	''' before that error is still returned.
	''' </summary>
	Friend Function WriteLocation(ByRef blnValid As Boolean, ByRef udtThisLocation As Main.Location) As String
		
		Dim clsNewLocalTime As New clsLocalTime
		
		Dim dblTZ As Double
		Dim strLocation As String
		Dim blnTZValid As Boolean
		
		On Error GoTo ErrorHandler
		
		blnValid = True
		
		If udtThisLocation.blnNameValid Then
			strLocation = strTexts(366 + intLanguage) & " " & udtThisLocation.strNeighborhood(intLanguage) & ", " & udtThisLocation.strTownCity(intLanguage) & ", " & udtThisLocation.strCountryState(intLanguage)
		Else
			strLocation = strTexts(368 + intLanguage)
		End If
		
		' Latitude must lie in [-90, 90]; the format follows the global blnDMSMode, not
		' udtThisLocation.blnDMSMode.
		If (udtThisLocation.dblLatitude < -90) Or (udtThisLocation.dblLatitude > 90) Then
			Err.Raise(vbObjectError + 1000, "frmLocation.WriteLocation", "udtLocation.dblLatitude out of range: " & udtThisLocation.dblLatitude)
		End If
		If blnDMSMode Then
			strLocation = strLocation & vbCrLf & CStr(udtThisLocation.udtLatitude.intDegreesHours) & "°" & CStr(udtThisLocation.udtLatitude.intMinutes) & "'" & CStr(udtThisLocation.udtLatitude.dblSeconds) & """"
		Else
			' Decimal mode prints the absolute value to four places, so -33.86785 gives "33.8679°"
			' followed by the south suffix; exactly 0 gets no hemisphere suffix.
			strLocation = strLocation & vbCrLf & VB6.Format(System.Math.Abs(udtThisLocation.dblLatitude), "##.####") & "°"
		End If
		If udtThisLocation.dblLatitude > 0 Then
			strLocation = strLocation & strTexts(370 + intLanguage)
		ElseIf udtThisLocation.dblLatitude < 0 Then 
			strLocation = strLocation & strTexts(372 + intLanguage)
		End If
		
		' Longitude must lie in (-180, 180]; 180 itself and 0 get no east or west suffix because
		' of the strict bounds on the next test.
		If (udtThisLocation.dblLongitude <= -180) Or (udtThisLocation.dblLongitude > 180) Then
			Err.Raise(vbObjectError + 1000, "frmLocation.WriteLocation", "udtLocation.dblLongitude out of range: " & udtThisLocation.dblLongitude)
		End If
		If blnDMSMode Then
			strLocation = strLocation & vbCrLf & CStr(udtThisLocation.udtLongitude.intDegreesHours) & "°" & CStr(udtThisLocation.udtLongitude.intMinutes) & "'" & CStr(udtThisLocation.udtLongitude.dblSeconds) & """"
		Else
			strLocation = strLocation & vbCrLf & VB6.Format(System.Math.Abs(udtThisLocation.dblLongitude), "###.####") & "°"
		End If
		If (udtThisLocation.dblLongitude > 0) And (udtThisLocation.dblLongitude < 180) Then
			strLocation = strLocation & strTexts(374 + intLanguage)
		ElseIf udtThisLocation.dblLongitude < 0 Then 
			strLocation = strLocation & strTexts(376 + intLanguage)
		End If
		
		' Height is checked against HeightMin and HeightMax, and the line ends with ", " ready for
		' the time zone text.
		If (udtThisLocation.dblHeight < HeightMin) Or (udtThisLocation.dblHeight > HeightMax) Then
			Err.Raise(vbObjectError + 1000, "frmLocation.WriteLocation", "udtLocation.dblHeight out of range: " & udtThisLocation.dblHeight)
		End If
		strLocation = strLocation & vbCrLf & strTexts(378 + intLanguage) & " " & CStr(udtThisLocation.dblHeight) & strTexts(380 + intLanguage) & ", "
		
		' The time zone comes from clsLocalTime.GetTZ for dblDate, not from udtThisLocation; if it
		' is not valid, the text is returned still ending in ", ".
		dblTZ = clsNewLocalTime.GetTZ(dblDate, blnTZValid)
		If Not blnTZValid Then
			WriteLocation = strLocation
			Exit Function
		End If
		' Offsets outside -14 to +15 hours raise the custom range error.
		If (dblTZ < -14) Or (dblTZ > 15) Then
			Err.Raise(vbObjectError + 1000, "frmLocation.WriteLocation", "dblTZ out of range: " & dblTZ)
		End If
		strLocation = strLocation & strTexts(382 + intLanguage) & " " & CStr(System.Math.Abs(dblTZ)) & strTexts(384 + intLanguage)
		' A positive offset gets suffix 386, a negative one gets 388, and zero gets neither, e.g.
		' -5 prints as 5 with suffix 388.
		If dblTZ > 0 Then
			WriteLocation = strLocation & " " & strTexts(386 + intLanguage)
		ElseIf dblTZ < 0 Then 
			WriteLocation = strLocation & " " & strTexts(388 + intLanguage)
		Else
			WriteLocation = strLocation
		End If
		
		Exit Function
ErrorHandler: 
		' Custom range errors are shown to the user and reported through blnValid; any other error
		' is printed to the debug output and raised again with the same number.
		If Err.Number = vbObjectError + 1000 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
			Err.Raise(Err.Number)
		End If
		
		WriteLocation = strLocation
		
	End Function
End Class
