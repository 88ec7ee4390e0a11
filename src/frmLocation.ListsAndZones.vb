' Keeps the location form's country, city and neighborhood combo boxes in step with the loaded
' location table, and fills the time-zone fields for the chosen country or state. Choosing a
' country copies that country's zone history into udtMyLocation through SetTZHistory, refills the
' city list and picks a city through ChangeCity. ChangeCity either fires the city handler or fills
' the neighborhoods itself. The city handler refills the neighborhoods and calls
' ChangeNeighborhood, whose selection then leads to ChangePosition. The flags blnAllowChange and
' blnNameValid decide whether these handlers run and cascade.
Option Strict Off
Option Explicit On
Partial Class frmLocation
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Finds strCity by a linear search in the current language and returns the found index through
	''' intCity. An empty name, or a name that is not found, selects city 0. For example, with 3
	''' cities and an unknown name, the loop stops at index 2, the check fails, the message is shown
	''' and intCity becomes 0.
	''' </summary>
	Private Sub ChangeCity(ByRef strCity As String, ByRef intCountry As Short, ByRef intCity As Short, ByRef intNeighborhood As Short)
		
		intCity = 0
		
		'search for input city
		If strCity <> "" Then
			
			' The loop ends on a match or at the last city index, so intCity never goes past
			' intNCities - 1.
			Do While (udtLocationData.udtCountryState(intCountry).udtCity(intCity).strCity(intLanguage) <> strCity) And (intCity < udtLocationData.udtCountryState(intCountry).intNCities - 1)
				intCity = intCity + 1
			Loop 
			
			' The name is tested again because stopping at the last index does not by itself mean
			' a match.
			If udtLocationData.udtCountryState(intCountry).udtCity(intCity).strCity(intLanguage) <> strCity Then
				MsgBox(strTexts(302 + intLanguage))
				intCity = 0
			End If
		End If
		
		cboCity.SelectedIndex = intCity
		cboCity.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCity).strCity(intLanguage)
		' With both flags set, the city handler refills the neighborhoods and moves the position.
		' Otherwise the list is refilled here and no position change follows.
		If blnNameValid And blnAllowChange Then 
			cboCity_SelectedIndexChanged(cboCity, New System.EventArgs())
		Else
			
			cboNeighborhood.Items.Clear()
			' Reads the indices from the combo boxes rather than the parameters, so it relies on
			' cboCity.SelectedIndex having been set above.
			For intNeighborhood = 0 To udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).intNNeighborhoods - 1
				cboNeighborhood.Items.Add((udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage)))
			Next intNeighborhood
			
			'and select first one
			cboNeighborhood.SelectedIndex = 0
			cboNeighborhood.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(0).strNeighborhood(intLanguage)
		End If
	End Sub
	
	''' <summary>
	''' Uses the same search-and-fallback pattern as ChangeCity, but for neighborhoods. The index
	''' parameters are Object, so the array access is resolved late under Option Strict Off.
	''' </summary>
	Private Sub ChangeNeighborhood(ByRef strNeighborhood As String, ByRef intCountry As Object, ByRef intCity As Object, ByRef intNeighborhood As Object)
		Dim dmsWork As New clsDMS
		
		intNeighborhood = 0
		
		'search for input neighborhood
		If strNeighborhood <> "" Then
			
			Do While (udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage) <> strNeighborhood) And (intNeighborhood < udtLocationData.udtCountryState(intCountry).udtCity(intCity).intNNeighborhoods - 1)
				intNeighborhood = intNeighborhood + 1
			Loop 
			
			If udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage) <> strNeighborhood Then
				MsgBox(strTexts(304 + intLanguage))
				intNeighborhood = 0
			End If
		End If
		cboNeighborhood.SelectedIndex = intNeighborhood
		cboNeighborhood.Text = udtLocationData.udtCountryState(intCountry).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage)
		' The position is updated only when the current name has been marked valid.
		If blnNameValid Then
			cboNeighborhood_SelectedIndexChanged(cboNeighborhood, New System.EventArgs())
		End If
	End Sub
	
	Private Sub cboCity_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cboCity.SelectedIndexChanged
		If blnAllowChange Then
			blnNameValid = True
			
			cboNeighborhood.Items.Clear()
			Dim intNeighborhood As Short
			For intNeighborhood = 0 To udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).intNNeighborhoods - 1
				cboNeighborhood.Items.Add((udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage)))
			Next intNeighborhood
			
			' An empty name makes ChangeNeighborhood select the first neighborhood of the new
			' city.
			ChangeNeighborhood("", cboCountry.SelectedIndex, cboCity.SelectedIndex, intNeighborhood)
		End If
	End Sub

    ''' <summary>
    ''' Looks up the location's country or state by exact string comparison in the current language.
    ''' It then copies that entry's time-zone history into udtThisLocation and shows the offset in
    ''' effect at dblFix as hours and minutes, ahead or behind. If no entry matches, blnValid stays
    ''' False and nothing is copied.
    ''' </summary>
    Sub SetTZHistory(ByRef dblFix As Double, ByRef blnValid As Boolean, ByRef udtThisLocation As Main.Location)
        Dim i As Short
        Dim intNTZ As Short
        Dim intCountryState As Integer
        Dim loctimeWork As New clsLocalTime

        intCountryState = 0
        blnValid = False

        Do While blnValid = False And intCountryState < udtLocationData.intNStatesCountries
            blnValid = (StrComp(udtThisLocation.strCountryState(intLanguage), udtLocationData.udtCountryState(intCountryState).strCountryState(intLanguage)) = 0)
            If blnValid = False Then
                intCountryState = intCountryState + 1
            End If
        Loop

        If blnValid = False Then
            MsgBox(strTexts(306 + intLanguage))
            Exit Sub
        End If

        'get next tz changes
        intNTZ = udtLocationData.udtCountryState(intCountryState).intNTZ
        udtThisLocation.intNTZ = intNTZ
        ' ReDim gives an upper bound of intNTZ, so only elements 0 to intNTZ - 1 are filled below.
        ReDim udtThisLocation.udtTZ(intNTZ)

        For i = 0 To intNTZ - 1
            udtThisLocation.udtTZ(i).blnLast = udtLocationData.udtCountryState(intCountryState).udtTZ(i).blnLast
            If udtThisLocation.udtTZ(i).blnLast Then
                udtThisLocation.udtTZ(i).dblLast = udtLocationData.udtCountryState(intCountryState).udtTZ(i).dblLast
            End If
            udtThisLocation.udtTZ(i).dblTZ = udtLocationData.udtCountryState(intCountryState).udtTZ(i).dblTZ
            udtThisLocation.udtTZ(i).blnDST = udtLocationData.udtCountryState(intCountryState).udtTZ(i).blnDST
            If udtThisLocation.udtTZ(i).blnDST Then
                GetTZChange(udtThisLocation.udtTZ(i).udtDSTStart, udtLocationData.udtCountryState(intCountryState).udtTZ(i).udtDSTStart)
                GetTZChange(udtThisLocation.udtTZ(i).udtDSTEnd, udtLocationData.udtCountryState(intCountryState).udtTZ(i).udtDSTEnd)
            End If
        Next i

        'set/display tz for fix (normally current time); GetTZ reads the zone of udtLocation
        Dim udtShownLocation As Main.Location = udtLocation
        ' The shown location is restored right after the call, so the swap does not change which
        ' location the form displays.
        udtLocation = udtThisLocation
        txtTZ.Text = loctimeWork.GetTZ(dblFix, blnValid)
        udtLocation = udtShownLocation

        ' The sign of the offset goes into the ahead/behind buttons and only its magnitude stays
        ' in the text box.
        optAhead.Checked = CDbl(txtTZ.Text) >= 0
        optBehind.Checked = CDbl(txtTZ.Text) < 0
        txtTZ.Text = CStr(System.Math.Abs(CDbl(txtTZ.Text)))

        ' Adding half a minute (1/120 hour) before Int keeps values just under a whole hour from
        ' losing an hour. For 5.5 this gives hours Int(5.5083) = 5 and minutes Int(30 + 0.5) = 30.
        txtTZH.Text = CStr(Int(CDbl(txtTZ.Text) + 0.008333333333333333#))
        txtTZM.Text = CStr(Int((CDbl(txtTZ.Text) - CDbl(txtTZH.Text)) * 60.0# + 0.5))

        ' If the latest zone entry has no daylight saving, standard time is forced.
        If udtThisLocation.udtTZ(intNTZ - 1).blnDST = False Then
            optDST.Checked = False
            optST.Checked = True
        End If

    End Sub

    Private Sub cboCountry_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cboCountry.SelectedIndexChanged
        Dim i As Short
        Dim intNeighborhood As Short
        Dim blnValid As Boolean

        If blnAllowChange Then

            ' The name must be copied first, because SetTZHistory searches for the entry by this
            ' name.
            udtMyLocation.strCountryState = udtLocationData.udtCountryState(cboCountry.SelectedIndex).strCountryState
            SetTZHistory(udtDate.dblDayNumber, blnValid, udtMyLocation)

            cboCity.Items.Clear()

            ' The city list is rebuilt before ChangeCity selects city 0, and ChangePosition then
            ' updates the position.
            For i = 0 To udtLocationData.udtCountryState(cboCountry.SelectedIndex).intNCities - 1
                cboCity.Items.Add(udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(i).strCity(intLanguage))
            Next i

            'and select first one
            ChangeCity("", cboCountry.SelectedIndex, i, intNeighborhood)
            ChangePosition()

        End If

    End Sub

    Private Sub cboNeighborhood_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cboNeighborhood.SelectedIndexChanged
        Dim dmsWork As New clsDMS

        If blnAllowChange Then
            blnNameValid = True
            ChangePosition()
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        'if changes made, return original location

        If blnChanged() Then
            ' Closing with unsaved edits needs confirmation, and only OK discards them.
            strMsgBox = strTexts(18 + intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
                blnCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                blnCancelled = True
                blnChangedInput = False
                Me.Close()
            End If
        Else
            ' With no edits, the form closes at once as cancelled.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            blnCancelled = True
            blnChangedInput = False
            Me.Close()
        End If

    End Sub
End Class
