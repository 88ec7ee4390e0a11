' Reads the compiled location resource into the form-level udtLocationData tree: countries or
' states, their time zone epochs, their cities, and each city's neighbourhoods with position and
' climate figures. The resource is split into a flat array of string entries, and a single cursor,
' lngi, walks it strictly in order, so the entry order in the file must match the nesting of the
' loops exactly. Every value is range-checked through GetValue. DST start and end rules are read
' by GetNTZ from the same array and cursor. Any format error raised here stops the application
' with a message.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Code to populate menu of countries/states and cities"
    ''' <summary>
    ''' Fills udtLocationData from scratch. Each array is resized to its count as upper bound, which
    ''' gives count+1 slots, and only slots 0 to count-1 are filled. The last slot of every level is
    ''' left at its default values.
    ''' </summary>
    Public Sub GetLocationData()
        'Load data on locations from compiled resource file
        Dim objLocal As New clsReadResource
        ' Every Err.Raise below jumps to errhand. Codes vbObjectError+1 to +20 are treated as
        ' file-format errors there, and anything else is passed on to the caller.
        On Error GoTo errhand

        ' Holds the largest half-range still allowed for the next climate figure. It is recomputed
        ' before each daily and annual range check.
        Dim dblTemp As Double

        Dim intCountryState As Short           'Country/state index number
        Dim intNEntries As Integer             'Number of entries in strLocationData

        Dim intCity As Short             'City index number

        ' Indexes the two names kept for each place, 0 and 1. It is reused for country or state,
        ' city and neighbourhood names. Element 0 is the one quoted in error messages.
        Dim intCityZero As Integer       'Index of the two names of a place

        Dim intTZ As Short
        ' Set by GetNTZ to report whether it read a DST rule successfully. It is only tested after
        ' the two GetNTZ calls.
        Dim blnCode As Boolean

        Dim intNeighborhood As Short     'Neighborhood within city

        ' The single read cursor into strLocationData. Each field advances it by one before
        ' reading, so it always points at the last entry consumed.
        Dim lngi As Integer              'Index for elements of strLocationData
        Dim strLocationData(0) As String 'Location Data

        'Read in all location data
        objLocal.ReadResource(My.Resources.Locations, strLocationData, intNEntries, "_"c, "'"c, True, ","c)
        ' Entry 0 is the country or state count. Every later field is found by pre-incrementing
        ' this cursor.
        lngi = 0    'This variable will be used as an index to refer to the elements of strLocationdata.

        ' Starts true so that the checks after each GetNTZ call reflect only what GetNTZ reports.
        blnCode = True

        'Read data on all countries/states
        If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
        ' The country or state count must pass GetValue as a Long between 0 and 32766. A count of
        ' 0 is accepted: the loop below then never runs, and the array keeps a single default
        ' slot.
        If Not (GetValue(strLocationData(lngi), "Long", 0, 32766, True, True)) Then
            Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: Invalid number of countries: " & strLocationData(lngi))
        Else
            ' The count is converted only after GetValue has accepted it, so CInt cannot fail on
            ' bad text here.
            udtLocationData.intNStatesCountries = CInt(strLocationData(lngi))
        End If
        ' Upper bound equals the count, so the array holds count+1 elements. Code elsewhere that
        ' scans udtCountryState should use intNStatesCountries, not the array length.
        ReDim udtLocationData.udtCountryState(udtLocationData.intNStatesCountries)

        ' Per country or state the entries come in this order: two names, a time zone epoch count,
        ' the epochs, a city count, then the cities.
        For intCountryState = 0 To udtLocationData.intNStatesCountries - 1
            'Get names of countries/states
            ReDim udtLocationData.udtCountryState(intCountryState).strCountryState(1)
            For intCityZero = 0 To 1
                lngi = lngi + 1
                ' Every read repeats this bounds test before indexing. A truncation error reports
                ' lngi - 1, the last entry that was actually present.
                If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                ' Names are rejected both when GetValue refuses them and when they are the empty
                ' string. A blank entry therefore raises an error rather than leaving an unnamed
                ' place.
                If Not (GetValue(strLocationData(lngi), "String", 0, 0, True, True)) Or strLocationData(lngi) = "" Then
                    Err.Raise(vbObjectError + 2, "GetLocationData", "Error in location file: Country/State name (" & CStr(intCountryState) & ") missing.")
                End If
                udtLocationData.udtCountryState(intCountryState).strCountryState(intCityZero) = strLocationData(lngi)
            Next intCityZero


            'Get Time zone history
            lngi = lngi + 1
            If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
            ' At least one time zone epoch is required, and at most 32766.
            If Not (GetValue(strLocationData(lngi), "Long", 1, 32766, True, True)) Then
                Err.Raise(vbObjectError + 3, "GetLocationData", "Error in location file: Invalid number of time zone histories for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ".")
            End If
            udtLocationData.udtCountryState(intCountryState).intNTZ = CInt(strLocationData(lngi))
            ' Sized like the other arrays, with one spare default element past the last epoch.
            ReDim udtLocationData.udtCountryState(intCountryState).udtTZ(udtLocationData.udtCountryState(intCountryState).intNTZ)

            ' Each epoch takes three entries, in order: the last applicable date, the UTC offset
            ' and the DST flag. When DST is TRUE, the two DST rules that GetNTZ reads follow at
            ' once.
            For intTZ = 0 To udtLocationData.udtCountryState(intCountryState).intNTZ - 1
                lngi = lngi + 1
                If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                ' Only the text FALSE marks an epoch with no last date, usually the one still in
                ' force. Any other entry is taken as a date.
                If strLocationData(lngi) = "FALSE" Then
                    udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).blnLast = False
                Else
                    udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).blnLast = True
                    ' A date entry must be numeric and have a magnitude of at most 10592250.
                    ' Either failure gives the same error, vbObjectError+4.
                    If Not (IsNumeric(strLocationData(lngi))) Then
                        Err.Raise(vbObjectError + 4, "GetLocationData", "Error in location file: Invalid last applicable date for time zone for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & " epoch " & CStr(intTZ) & ".")
                    ElseIf Math.Abs(CDbl(strLocationData(lngi))) > 10592250 Then 'If the last date was out of range
                        Err.Raise(vbObjectError + 4, "GetLocationData", "Error in location file: Invalid last applicable date for time zone for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & " epoch " & CStr(intTZ) & ".")
                    End If
                    ' Stored as a Double only after both checks above have passed.
                    udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).dblLast = CDbl(strLocationData(lngi))
                End If

                lngi = lngi + 1
                If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                ' The offset must lie between -14 and 14 as a Double, so fractional offsets such
                ' as 5.5 pass the check.
                If Not (GetValue(strLocationData(lngi), "Double", -14, 14, True, True)) Then
                    Err.Raise(vbObjectError + 5, "GetLocationData", "Error in location file: Invalid Time Zone for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & " epoch " & CStr(intTZ) & ".")
                End If
                udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).dblTZ = CDbl(strLocationData(lngi))
                'Load data on DST if it exists
                lngi = lngi + 1
                If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                ' Unlike the last-date entry, the DST flag must be exactly TRUE or FALSE. Any
                ' other text raises vbObjectError+5.
                If strLocationData(lngi) = "FALSE" Then
                    udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).blnDST = False
                ElseIf strLocationData(lngi) = "TRUE" Then
                    udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).blnDST = True
                Else
                    Err.Raise(vbObjectError + 5, "GetLocationData", "Error in location file: DST must be boolean for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & " epoch " & CStr(intTZ) & ".")
                End If
                'Get DST Start and End Criteria
                If udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).blnDST Then
                    ' Both rules are read with the same cursor and entry count. Reading continues
                    ' from lngi afterwards, so the start rule's entries must come directly before
                    ' the end rule's entries, and no DST entries appear when the flag is FALSE.
                    GetNTZ(udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).udtDSTStart, strLocationData, lngi, intNEntries, blnCode)
                    ' If GetNTZ reports failure through blnCode, a generic error is raised here.
                    ' It is labelled GetNTZ and uses code +5, so it is still handled as a format
                    ' error.
                    If Not blnCode Then
                        Err.Raise(vbObjectError + 5, "GetNTZ", "Error reading time zone.") 'GetNTZ will call more explicit errors  
                    End If
                    ' Reads the DST end rule, continuing from where the start rule finished.
                    GetNTZ(udtLocationData.udtCountryState(intCountryState).udtTZ(intTZ).udtDSTEnd, strLocationData, lngi, intNEntries, blnCode)
                    If Not blnCode Then
                        Err.Raise(vbObjectError + 5, "GetNTZ", "Error reading time zone.") 'GetNTZ will call more explicit errors  
                    End If
                End If
            Next

            'Get number of cities
            lngi = lngi + 1
            If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
            ' Each country or state must list at least one city, and at most 32766.
            If Not (GetValue(strLocationData(lngi), "Long", 1, 32766, True, True)) Then
                Err.Raise(vbObjectError + 6, "GetLocationData", "Error in location file: Invalid Number of cities for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ".")
            End If
            ' Converted with CShort, unlike the other counts, which use CInt. The 32766 ceiling
            ' checked just above keeps the value within Short range.
            udtLocationData.udtCountryState(intCountryState).intNCities = CShort(strLocationData(lngi))
            ' Again count+1 slots, with the last one left empty.
            ReDim udtLocationData.udtCountryState(intCountryState).udtCity(udtLocationData.udtCountryState(intCountryState).intNCities)

            ' Per city the entries come in this order: two names, a neighbourhood count, then the
            ' neighbourhood records.
            For intCity = 0 To udtLocationData.udtCountryState(intCountryState).intNCities - 1
                'Get names of city
                ReDim udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(1)
                For intCityZero = 0 To 1
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    If Not (GetValue(strLocationData(lngi), "String", 0, 0, True, True)) Or strLocationData(lngi) = "" Then
                        Err.Raise(vbObjectError + 7, "GetLocationData", "Error in location file: Town/City name missing for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & " city (" & CStr(intCity) & ").")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(intCityZero) = strLocationData(lngi)
                Next

                'Get number of intNeighborhoods
                lngi = lngi + 1
                If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                ' At least one neighbourhood is required per city. This check reuses error code
                ' +7, the same code as a missing city name.
                If Not (GetValue(strLocationData(lngi), "Long", 1, 32766, True, True)) Then
                    Err.Raise(vbObjectError + 7, "GetLocationData", "Error in location file: Invalid Number of neighborhoods for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & " city (" & CStr(intCity) & ").")
                End If
                udtLocationData.udtCountryState(intCountryState).udtCity(intCity).intNNeighborhoods = CInt(strLocationData(lngi))
                ' Sized to the neighbourhood count as upper bound, leaving one default element at
                ' the end.
                ReDim udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(udtLocationData.udtCountryState(intCountryState).udtCity(intCity).intNNeighborhoods)

                ' Each neighbourhood record is fixed: two names, latitude, longitude, height, then
                ' mean, daily range and annual range for temperature, pressure and humidity in
                ' turn. That makes 14 entries.
                For intNeighborhood = 0 To udtLocationData.udtCountryState(intCountryState).udtCity(intCity).intNNeighborhoods - 1
                    ReDim udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(1)
                    'Get name of local neighborhoods
                    For intCityZero = 0 To 1
                        lngi = lngi + 1
                        If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                        ' The message names the country, the city and the neighbourhood index, so
                        ' a bad entry can be found in the file.
                        If Not (GetValue(strLocationData(lngi), "String", 0, 0, True, True)) Or strLocationData(lngi) = "" Then
                            Err.Raise(vbObjectError + 8, "GetLocationData", "Error in location file: Neighborhood name missing for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & " neighborhood (" & CStr(intNeighborhood) & ".")
                        End If
                        udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(intCityZero) = strLocationData(lngi)
                    Next
                    'Get Latitude
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' Latitude must lie between -90 and 90 inclusive of the range GetValue
                    ' applies.
                    If Not (GetValue(strLocationData(lngi), "Double", -90, 90, True, True)) Then
                        Err.Raise(vbObjectError + 9, "GetLocationData", "Error in location file: Invalid Latitude for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtPosition.dblLatitude = CDbl(strLocationData(lngi))
                    'Get Longitude
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' Longitude must lie between -180 and 180. This is the only call in the method
                    ' whose fifth GetValue argument is False; every other check passes True.
                    If Not (GetValue(strLocationData(lngi), "Double", -180, 180, False, True)) Then
                        Err.Raise(vbObjectError + 10, "GetLocationData", "Error in location file: Invalid Longitude for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtPosition.dblLongitude = CDbl(strLocationData(lngi))
                    'Get Height above sea level
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' Height is bounded by the form's HeightMin and HeightMax values rather than
                    ' by literals.
                    If Not (GetValue(strLocationData(lngi), "Double", HeightMin, HeightMax, True, True)) Then
                        Err.Raise(vbObjectError + 11, "GetLocationData", "Error in location file: Invalid Height above sea-level for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtPosition.dblHeight = CDbl(strLocationData(lngi))

                    'Get Mean Temperature
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' The mean temperature must lie between TMin and TMax, and it sets the room
                    ' available to the ranges that follow.
                    If Not (GetValue(strLocationData(lngi), "Double", TMin, TMax, True, True)) Then
                        Err.Raise(vbObjectError + 12, "GetLocationData", "Error in location file: Invalid Mean Temperature for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean = CDbl(strLocationData(lngi))
                    'The magnitude of the Temperature range cannot be greater than the distance to the minimum temperature
                    dblTemp = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean - TMin
                    ' dblTemp becomes the smaller of the distance from the mean down to TMin and
                    ' the distance up to TMax. The daily range is then limited to twice that, so
                    ' the mean plus or minus half the range stays inside TMin to TMax.
                    If Math.Abs(TMax - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean) < dblTemp Then
                        dblTemp = Math.Abs(TMax - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean)
                    End If

                    'Get Daily Temperature range
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' The bound is symmetric, so a negative daily range is accepted within the
                    ' same magnitude as a positive one.
                    If Not (GetValue(strLocationData(lngi), "Double", -dblTemp * 2, dblTemp * 2, True, True)) Then
                        Err.Raise(vbObjectError + 13, "GetLocationData", "Error in location file: Invalid Daily Temperature range for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    ' Stored before the annual bound is computed, because that bound depends on
                    ' this value.
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblDailyRange = CDbl(strLocationData(lngi))
                    'Ensure that the halfdaily range have a magnitude equal to or less than dblTemp
                    dblTemp = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblDailyRange / 2 - TMin
                    ' The annual bound is measured from the mean minus half the daily range. Code
                    ' after this leans on the ordering: mean first, then daily range, then annual
                    ' range.
                    If Math.Abs(TMax - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblDailyRange / 2) < dblTemp Then
                        ' dblTemp is narrowed by the room left above the mean plus half the daily
                        ' range. The lower distance is recomputed first. For example, a mean of
                        ' 20 and a daily range of 40 give |70 - 20 - 20| = 30, which is under
                        ' 20 - 20 + 162 = 162, so the annual range must lie within -60..60.
                        dblTemp = Math.Abs(TMax - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblDailyRange / 2)
                    End If

                    'Get Annual Temperature Fluctuation range
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' The annual temperature range must lie within plus or minus twice the
                    ' narrowed dblTemp.
                    If Not (GetValue(strLocationData(lngi), "Double", -dblTemp * 2, dblTemp * 2, True, True)) Then
                        Err.Raise(vbObjectError + 14, "GetLocationData", "Error in location file: Invalid Annual Temperature range for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtTemperature.dblAnnualRange = CDbl(strLocationData(lngi))

                    'Get Mean Atmospheric Pressure
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' Mean pressure must lie between 0 and 1150. Those same two literals serve as
                    ' the floor and ceiling in the range bounds below.
                    If Not (GetValue(strLocationData(lngi), "Double", 0, 1150, True, True)) Then
                        Err.Raise(vbObjectError + 15, "GetLocationData", "Error in location file: Invalid Mean Pressure for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean = CDbl(strLocationData(lngi))
                    'The magnitude of the Pressure range cannot be greater than the distance to Minimum Pressure
                    dblTemp = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean - 0
                    ' Same narrowing as for temperature, with 0 and 1150 as the limits. For a mean
                    ' of 1000, the lower distance is 1000 and the upper is 150, so dblTemp is 150
                    ' and the daily range must lie within -300 to 300.
                    If Math.Abs(1150 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean) < dblTemp Then
                        dblTemp = Math.Abs(1150 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean)
                    End If

                    'Get Daily Pressure range
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' The daily pressure range is checked against twice the bound from the mean
                    ' alone.
                    If Not (GetValue(strLocationData(lngi), "Double", -dblTemp * 2, dblTemp * 2, True, True)) Then
                        Err.Raise(vbObjectError + 16, "GetLocationData", "Error in location file: Invalid Daily Pressure range for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblDailyRange = CDbl(strLocationData(lngi))
                    'Ensure that the daily pressure range have a magnitude equal to or less than dblTemp
                    dblTemp = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblDailyRange / 2 - 0
                    ' Continuing the example with a daily range of 20: the lower distance is 1000
                    ' - 10 = 990, and the upper is |1150 - 1000 - 10| = 140. So dblTemp becomes
                    ' 140, and the annual range must lie within -280 to 280.
                    If Math.Abs(1150 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblDailyRange / 2) < dblTemp Then
                        dblTemp = Math.Abs(1150 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblDailyRange / 2)
                    End If

                    'Get Annual Pressure Fluctuation range
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' The annual pressure range is checked against the bound narrowed by the daily
                    ' range.
                    If Not (GetValue(strLocationData(lngi), "Double", -dblTemp * 2, dblTemp * 2, True, True)) Then
                        Err.Raise(vbObjectError + 17, "GetLocationData", "Error in location file: Invalid Annual Pressure range for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtPressure.dblAnnualRange = CDbl(strLocationData(lngi))

                    'Get Mean Humidity
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' Mean humidity must lie between 0 and 100.
                    If Not (GetValue(strLocationData(lngi), "Double", 0, 100, True, True)) Then
                        Err.Raise(vbObjectError + 18, "GetLocationData", "Error in location file: Invalid Mean Humidity for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean = CDbl(strLocationData(lngi))
                    'The magnitude of the Humidity range cannot be greater than the distance to Minimum Humidity
                    dblTemp = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean - 0
                    ' For a mean humidity of 60, the lower distance is 60 and the upper is 40. So
                    ' dblTemp is 40, and the daily range must lie within -80 to 80.
                    If Math.Abs(100 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean) < dblTemp Then
                        dblTemp = Math.Abs(100 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean)
                    End If

                    'Get Daily Humidity range
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' The daily humidity range is checked against twice the bound from the mean.
                    If Not (GetValue(strLocationData(lngi), "Double", -dblTemp * 2, dblTemp * 2, True, True)) Then
                        Err.Raise(vbObjectError + 19, "GetLocationData", "Error in location file: Invalid Daily Humidity range for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblDailyRange = CDbl(strLocationData(lngi))
                    'Ensure that the daily humidity range have a magnitude equal to or less than dblTemp
                    dblTemp = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblDailyRange / 2 - 0
                    ' With a mean of 60 and a daily range of 30: the lower distance is 60 - 15 =
                    ' 45, and the upper is |100 - 60 - 15| = 25. So the annual range must lie
                    ' within -50 to 50.
                    If Math.Abs(100 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblDailyRange / 2) < dblTemp Then
                        dblTemp = Math.Abs(100 - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblMean - udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblDailyRange / 2)
                    End If
                    'Get Annual Humidity Fluctuation range
                    lngi = lngi + 1
                    If Not (lngi < intNEntries) Then Err.Raise(vbObjectError + 1, "GetLocationData", "Error in location file: File truncated at entry: " & CStr(lngi - 1))
                    ' This last entry of a neighbourhood record is followed directly by the next
                    ' neighbourhood, city or country, with no separator entry.
                    If Not (GetValue(strLocationData(lngi), "Double", -dblTemp * 2, dblTemp * 2, True, True)) Then
                        Err.Raise(vbObjectError + 20, "GetLocationData", "Error in location file: Invalid Annual Humidity range for " & udtLocationData.udtCountryState(intCountryState).strCountryState(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity(0) & ", " & udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood(0) & ".")
                    End If
                    ' This is the last field stored. Any entries left in strLocationData after the
                    ' final country are never read or checked.
                    udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtLocalClimate.udtHumidity.dblAnnualRange = CDbl(strLocationData(lngi))
                Next intNeighborhood
            Next intCity
        Next intCountryState


        ' A bound of -1 leaves a zero-length array, releasing the entry strings once everything
        ' has been copied into udtLocationData. This runs only on success, since the error path
        ' never returns here.
        ReDim strLocationData(-1) 'Gets rid of strLocationdata
        Exit Sub
errhand:
        ' Codes +1 to +20 are the format errors raised in this method, including the ones labelled
        ' GetNTZ. These are treated as fatal.
        If Err.Number >= vbObjectError + 1 And Err.Number <= vbObjectError + 20 Then
            ' End terminates the whole application straight after the message box, so a caller
            ' never receives a partly filled udtLocationData.
            MsgBox("Errot in GetLocationData " & Err.Description & vbCrLf & "Sorry must exit")
            End
        Else
            ' Any other error, for example from the resource reader or a conversion, is first
            ' written to the debug output with its number and description.
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            ' The error is re-raised with its number only, so the caller gets the standard text
            ' for that number rather than the original description.
            Err.Raise(Err.Number)
        End If
    End Sub


#End Region

End Class
