Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Math

Partial Friend Class frmLocation
    Inherits System.Windows.Forms.Form
    'UPGRADE_NOTE: DefInt A-Z statement was removed. Variables were explicitly declared as type Short. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="92AFC9B8-F9E5-47AF-B02E-22F69C0D5DAD"'

    ''' <summary>
    ''' Gets a Location by name.
    ''' </summary>
    ''' <param name="strCountry">the country in which the Location is located, in Main.intLanguage, or as a numeric string</param>
    ''' <param name="strCity">the name of the city in which the Location is located, in Main.intLanguage, or as a decimal latitude string.</param>
    ''' <param name="strNeighborhood">the name of the Neighborhood of the Location, in Main.intLanguage, or as a decimal height string.</param>
    ''' <param name="blnValid">a Boolean to confirm that the Location is valid.</param>
    ''' <param name="udtThisLocation">the Location to evaluate.</param>
    Public Sub GetPositionFromName(ByRef strCountry As String, ByRef strCity As String, ByRef strNeighborhood As String, ByRef blnValid As Boolean, ByRef udtThisLocation As Location, Optional ByRef blnForceTZLoad As Object = False)

        'variables
        Dim intC As Short
        Dim intCity As Short
        Dim intNeighborhood As Short
        Dim i As Integer
        Dim j As Short
        Dim strOldCountry As String = ""
        Dim udtTemp() As TimeZone
        Dim udtDMS As New clsDMS

        On Error GoTo ErrorHandler

        'check the Location name
        blnValid = True
        ' Numeric mode: strCountry carries the longitude, strCity the latitude and strNeighborhood
        ' the height. Both of the first two must be numeric, or all three are looked up as names.
        If IsNumeric(strCountry) And IsNumeric(strCity) Then

            ' Time zone history is stored per country/state, so coordinates alone give no history
            ' to load.
            If CBool(blnForceTZLoad) Then
                Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Cannot load time zone data without the name of a country")
            End If

            ' Coordinates do not identify a named place, so the name fields are left as they are.
            udtThisLocation.blnNameValid = False

            ' A non-numeric height, such as an empty string, means sea level (0).
            If IsNumeric(strNeighborhood) Then
                If CDbl(strNeighborhood) < HeightMin Or CDbl(strNeighborhood) > HeightMax Then
                    Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Height above sea level out of range: " & strNeighborhood)
                End If
                udtThisLocation.dblHeight = CDbl(strNeighborhood)
            Else
                udtThisLocation.dblHeight = 0
            End If

            ' The value is stored before the range check. On failure the handler only reports it
            ' and clears blnValid, so the rejected value stays in udtThisLocation.
            udtThisLocation.dblLatitude = CDbl(strCity)
            If CDbl(strCity) < -90 Or CDbl(strCity) > 90 Then
                Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Latitude out of range: " & strCity)
            End If

            udtThisLocation.dblLongitude = CDbl(strCountry)
            ' Half-open range: -180 is rejected and 180 is accepted, so each meridian has one
            ' value.
            If CDbl(strCountry) <= -180 Or CDbl(strCountry) > 180 Then
                Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Longitude out of range: " & strCountry)
            End If

            udtDMS.ToDMS(udtThisLocation.dblLatitude, udtThisLocation.udtLatitude, True)
            udtDMS.ToDMS(udtThisLocation.dblLongitude, udtThisLocation.udtLongitude, True)

            blnValid = True

        Else

            'find its location
            intC = 0
            blnValid = False
            ' StrComp with no compare argument compares binary, so a name must match exactly,
            ' including case.
            Do While Not blnValid And intC < udtLocationData.intNStatesCountries
                blnValid = StrComp(strCountry, udtLocationData.udtCountryState(intC).strCountryState(intLanguage)) = 0
                ' On no match intC ends at intNStatesCountries. That is past the last entry, so it
                ' is only used once blnValid is True.
                If Not blnValid Then intC = intC + 1S
            Loop

            ' Names not found are shown here rather than raised. Execution then goes on to the
            ' output checks below with blnValid False.
            If Not blnValid Then

                'error message
                MsgBox("Country/State not found in GetPositionFromName: " & strCountry)

            Else

                'find the city/town
                intCity = 0
                blnValid = False
                Do While Not blnValid And intCity < udtLocationData.udtCountryState(intC).intNCities
                    blnValid = StrComp(strCity, udtLocationData.udtCountryState(intC).udtCity(intCity).strCity(intLanguage)) = 0
                    If Not blnValid Then intCity = intCity + 1S
                Loop

                If Not blnValid Then

                    'error message
                    MsgBox("City/Town not found in GetPositionFromName: " & strCity & ", " & strCountry)

                Else

                    'find the neighborhood
                    intNeighborhood = 0
                    blnValid = False
                    Do While Not blnValid And intNeighborhood < udtLocationData.udtCountryState(intC).udtCity(intCity).intNNeighborhoods
                        blnValid = StrComp(strNeighborhood, udtLocationData.udtCountryState(intC).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intLanguage)) = 0
                        If Not blnValid Then intNeighborhood = intNeighborhood + 1S
                    Loop

                    If Not blnValid Then

                        'error message
                        MsgBox("Neighborhood not found in GetPositionFromName: " & strNeighborhood & ", " & strCity & ", " & strCountry)
                    End If

                End If

            End If

            ' Only when all three levels matched are intC, intCity and intNeighborhood valid
            ' indexes.
            If blnValid Then

                'read in the position
                udtThisLocation.blnNameValid = True
                With udtLocationData.udtCountryState(intC).udtCity(intCity).udtNeighborhood(intNeighborhood)
                    udtThisLocation.dblHeight = .udtPosition.dblHeight
                    udtThisLocation.dblLatitude = .udtPosition.dblLatitude
                    udtThisLocation.dblLongitude = .udtPosition.dblLongitude
                End With
                udtDMS.ToDMS(udtThisLocation.dblLatitude, udtThisLocation.udtLatitude, True)
                udtDMS.ToDMS(udtThisLocation.dblLongitude, udtThisLocation.udtLongitude, True)

                'keep the previous country name
                If udtThisLocation.strCountryState IsNot Nothing AndAlso udtThisLocation.strCountryState.Length > 0 Then strOldCountry = udtThisLocation.strCountryState(0)

                'read in the Location names
                ReDim udtThisLocation.strNeighborhood(1)
                ReDim udtThisLocation.strTownCity(1)
                ReDim udtThisLocation.strCountryState(1)
                For i = 0 To 1
                    udtThisLocation.strNeighborhood(i) = udtLocationData.udtCountryState(intC).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(i)
                    udtThisLocation.strTownCity(i) = udtLocationData.udtCountryState(intC).udtCity(intCity).strCity(i)
                    udtThisLocation.strCountryState(i) = udtLocationData.udtCountryState(intC).strCountryState(i)

                    'read in the time zone
                    If i = 0 And (udtThisLocation.strCountryState(i) <> strOldCountry Or blnForceTZLoad) Then

                        ' The history count comes from the country/state, so every city in it
                        ' shares one history.
                        udtThisLocation.intNTZ = udtLocationData.udtCountryState(intC).intNTZ
                        ' ReDim without Preserve discards any history the Location held before.
                        ReDim udtThisLocation.udtTZ(udtThisLocation.intNTZ - 1S)

                        udtTemp = udtLocationData.udtCountryState(intC).udtTZ

                        'read in the time zone date
                        For j = 0S To udtThisLocation.intNTZ - 1S
                            With udtThisLocation.udtTZ(j)
                                .blnLast = udtTemp(j).blnLast
                                ' dblLast is copied only when blnLast is set. Otherwise it keeps
                                ' the 0 from the ReDim above.
                                If .blnLast Then .dblLast = udtTemp(j).dblLast
                                .blnDST = udtTemp(j).blnDST
                                .dblTZ = udtTemp(j).dblTZ
                                .blnLast = udtTemp(j).blnLast
                                ' DST rule fields are copied only when blnDST is set. Otherwise
                                ' they stay 0.
                                If .blnDST Then
                                    .udtDSTStart.intDate = udtTemp(j).udtDSTStart.intDate
                                    .udtDSTStart.intDayOfWeek = udtTemp(j).udtDSTStart.intDayOfWeek
                                    .udtDSTStart.intHour = udtTemp(j).udtDSTStart.intHour
                                    .udtDSTStart.intMonthNo = udtTemp(j).udtDSTStart.intMonthNo
                                    .udtDSTStart.intWeekNo = udtTemp(j).udtDSTStart.intWeekNo
                                    .udtDSTStart.enmDateType = udtTemp(j).udtDSTStart.enmDateType
                                    .udtDSTEnd.intDate = udtTemp(j).udtDSTEnd.intDate
                                    .udtDSTEnd.intDayOfWeek = udtTemp(j).udtDSTEnd.intDayOfWeek
                                    .udtDSTEnd.intHour = udtTemp(j).udtDSTEnd.intHour
                                    .udtDSTEnd.intMonthNo = udtTemp(j).udtDSTEnd.intMonthNo
                                    .udtDSTEnd.intWeekNo = udtTemp(j).udtDSTEnd.intWeekNo
                                    .udtDSTEnd.enmDateType = udtTemp(j).udtDSTEnd.enmDateType
                                End If
                            End With
                        Next j
                    End If
                Next i

            End If

        End If

        ' These checks run on both the coordinate and the name path.
        If udtThisLocation.dblHeight < HeightMin Or udtThisLocation.dblHeight > HeightMax Then
            Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output height out of range: " & udtThisLocation.dblHeight)
        End If
        If udtThisLocation.dblLatitude < -90 Or udtThisLocation.dblLatitude > 90 Then
            Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output latitude out of range: " & udtThisLocation.dblLatitude)
        End If
        If udtThisLocation.dblLongitude < -180 Or udtThisLocation.dblLongitude > 180 Then
            Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output longitude out of range: " & udtThisLocation.dblLongitude)
        End If
        ' The Location's own offset must lie within ±14 hours, the same limit used for each
        ' history entry.
        If udtThisLocation.dblTZ < -14 Or udtThisLocation.dblTZ > 14 Then
            Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Output time zone out of range: " & udtThisLocation.dblTZ)
        End If

        ' This runs for coordinate input too, using whatever history the Location already holds.
        ' It can set blnValid False but never True, so an earlier failure is kept.
        CheckTZHistory("frmLocation.GetPositionFromName", udtThisLocation.intNTZ, udtThisLocation.udtTZ, blnValid)

        Exit Sub

' vbObjectError + 1 is the number raised for every validation failure in this form.
' Only those are shown to the user here.
ErrorHandler: 'error handling

        'format the error if it is a known error
        If Err.Number = vbObjectError + 1 Then

            'display it
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False

        Else

            'rethrow an unexpected error
            Debug.Print(Compatibility.VB6.TabLayout(Err.Number, Err.Source, Err.Description))
            ' Only the error number is passed on to the caller.
            Err.Raise(Err.Number)

        End If

    End Sub

    ''' <summary>
    ''' Confirms a time zone history.
    ''' </summary>
    ''' <param name="strSubroutine">the name of the subroutine in which the error occured</param>
    ''' <param name="intNTZ">the number of time zone histories</param>
    ''' <param name="udtTZ">the ClockChange data</param>
    ''' <param name="blnValid">a Boolean to say whether the entry is valid</param>
    Friend Sub CheckTZHistory(ByRef strSubroutine As String, ByRef intNTZ As Short, ByRef udtTZ() As TimeZone, ByRef blnValid As Boolean)

        'variables
        Dim intK As Short

        On Error GoTo ErrorHandler

        'check the time zone history
        If intNTZ < 1S Or intNTZ > 32766S Then
            Err.Raise(vbObjectError + 1, strSubroutine, "Number of time zone histories out of range: " & intNTZ)
        End If
        ' Every entry is checked, even after an earlier one fails, so one call can show several
        ' messages.
        For intK = 0S To intNTZ - 1S
            With udtTZ(intK)

                'check the time zone
                If .dblTZ < -14 Or .dblTZ > 14 Then
                    Err.Raise(vbObjectError + 1, strSubroutine, "Invalid time zone in time zone history " & intK & ": " & .dblTZ)
                End If
                ' This applies whether or not blnLast is set.
                If Abs(.dblLast) > 1.059225E+07 Then
                    Err.Raise(vbObjectError + 1, strSubroutine, "Invalid end date of zone in time zone history " & intK & ": " & .dblLast)
                End If

                If .blnDST Then

                    'check the DST change
                    CheckDSTChangeover(strSubroutine, .udtDSTStart, intK, False, blnValid)
                    CheckDSTChangeover(strSubroutine, .udtDSTEnd, intK, True, blnValid)

                    'check if it is a valid date
                    If .udtDSTEnd.enmDateType <> DateType.gregorian And Not .udtDSTEnd.enmDateType = DateType.Hebrew Then
                        Err.Raise(vbObjectError + 1, strSubroutine, "Invalid end date type in time zone history " & intK & ": " & .udtDSTEnd.enmDateType)
                    End If
                    If .udtDSTEnd.intMonthNo < 1S Or .udtDSTEnd.intMonthNo > 12S Then
                        Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Invalid end month in time zone history " & intK & ": " & .udtDSTEnd.intMonthNo)
                    End If
                    ' A date of 0 passes this check.
                    If .udtDSTEnd.intDate < 0S Or .udtDSTEnd.intDate > 31S Or _
                            ((.udtDSTEnd.intMonthNo = 2S Or .udtDSTEnd.intMonthNo = 4S Or .udtDSTEnd.intMonthNo = 6S Or .udtDSTEnd.intMonthNo = 9S Or .udtDSTEnd.intMonthNo = 11S) And .udtDSTEnd.intDate = 31S) Or _
                            (.udtDSTEnd.intMonthNo = 2S And .udtDSTEnd.intDate = 30S) Then
                        Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Invalid date of month in time zone history " & intK & ": " & .udtDSTEnd.intDate)
                    End If

                End If

            End With
        Next intK
        Exit Sub

ErrorHandler: 'error handling

        'format the error if it is a known error
        If Err.Number = vbObjectError + 1 Then

            'display it
            MsgBox("Error in " & Err.Source & ", " & Err.Description & vbCrLf)
            blnValid = False

        Else

            'rethrow an unexpected error
            Debug.Print(Compatibility.VB6.TabLayout(Err.Number, Err.Source, Err.Description))
            Err.Raise(Err.Number)

        End If

    End Sub

    ''' <summary>
    ''' Confirms a calendar DST entry.
    ''' </summary>
    ''' <param name="strSubroutine">the name of the subroutine in which the error occurred</param>
    ''' <param name="udtDSTChange">the time zone data</param>
    ''' <param name="intI">the index of the time zone to test</param>
    ''' <param name="blnEnd">a Boolean to say whether this is the end of DST</param>
    ''' <param name="blnValid">a Boolean to say whether it is valid</param>
    Friend Sub CheckDSTChangeover(ByRef strSubroutine As String, ByRef udtDSTChange As ClockChange, ByRef intI As Short, ByRef blnEnd As Boolean, ByRef blnValid As Boolean)

        'variables
        Dim strEnd As String

        On Error GoTo ErrorHandler

        'format the error message
        If blnEnd Then
            strEnd = "end"
        Else
            strEnd = "start"
        End If

        'check if it is a valid date
        With udtDSTChange
            ' Only Gregorian and Hebrew rules are accepted.
            If .enmDateType <> DateType.gregorian And Not .enmDateType = DateType.Hebrew Then
                Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEnd & " date type in time zone history " & intI & ": " & .enmDateType)
            End If
            If .intMonthNo < 1S Or .intMonthNo > 12S Then
                Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEnd & " month in time zone history " & intI & ": " & .intMonthNo)
            End If
            ' Day 31 is rejected for Hebrew months and for February, April, June, September and
            ' November. February 29 passes but 30 does not.
            If .intDate < 0S Or .intDate > 31S Or _
                    ((.enmDateType = DateType.Hebrew Or .intMonthNo = 2S Or .intMonthNo = 4S Or .intMonthNo = 6S Or .intMonthNo = 9S Or .intMonthNo = 11S) And .intDate = 31S) Or _
                    (.intMonthNo = 2S And .intDate = 30S) Then
                Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEnd & " date of month in time zone history " & intI & ": " & .intDate)
            End If
            ' Allowed ranges are day of week 0–6, hour 0–23 and week 0–5.
            If .intDayOfWeek < 0S Or .intDayOfWeek > 6S Then
                Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEnd & " day of week in time zone history " & intI & ": " & .intDayOfWeek)
            End If
            If .intHour < 0S Or .intHour > 23S Then
                Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEnd & " hour in time zone history " & intI & ": " & .intHour)
            End If
            If .intWeekNo < 0S Or .intWeekNo > 5S Then
                Err.Raise(vbObjectError + 1, strSubroutine, "Invalid " & strEnd & " week in time zone history " & intI & ": " & .intWeekNo)
            End If
        End With
        Exit Sub

ErrorHandler: 'error handling

        'format the error if it is a known error
        If Err.Number = vbObjectError + 1 Then

            'display it
            MsgBox("Error in " & Err.Source & ", " & Err.Description & vbCrLf)
            blnValid = False

        Else

            'rethrow an unexpected error
            Debug.Print(Compatibility.VB6.TabLayout(Err.Number, Err.Source, Err.Description))
            Err.Raise(Err.Number)

        End If

    End Sub

    'Active Changes

    Public Sub EvaluateLoc(ByRef udtThisLocation As Location)

        'move to this position
        udtPosition.dblHeight = udtThisLocation.dblHeight
        udtPosition.dblLatitude = udtThisLocation.dblLatitude
        udtPosition.dblLongitude = udtThisLocation.dblLongitude

    End Sub

    ''' <summary>
    ''' An empty or unknown name selects entry 0. The ByRef intCity is reused as the loop counter,
    ''' so it returns equal to the selected country's city count.
    ''' </summary>
    Private Sub ChangeCountry(ByRef strCountry As String, ByRef intCountry As Short, ByRef intCity As Short, ByRef intNeighborhood As Short)

        'seek the new country
        intCountry = 0S
        If strCountry <> "" Then
            ' The search stops at the last index, so intCountry never passes intNStatesCountries -
            ' 1. At least one country must be loaded.
            Do While udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage) <> strCountry And intCountry < udtLocationData.intNStatesCountries - 1S : intCountry = intCountry + 1S : Loop

            'if the country is not found then select no country
            If udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage) <> strCountry Then
                MsgBox(strTexts(300 + intLanguage))
                intCountry = 0S
            End If
        End If

        'select this country
        cboCountry.SelectedIndex = intCountry
        cboCountry.Text = udtLocationData.udtCountryState(intCountry).strCountryState(intLanguage)

        'add its cities
        If blnNameValid And blnAllowChange Then
            Call cboCountry_SelectedIndexChanged(cboCountry, New System.EventArgs())
        Else
            cboCity.Items.Clear()
            For intCity = 0S To udtLocationData.udtCountryState(cboCountry.SelectedIndex).intNCities - 1S
                cboCity.Items.Add(udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(intCity).strCity(intLanguage))
            Next intCity
        End If

    End Sub

End Class
