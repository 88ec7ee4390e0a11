#Region "Imports"
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports System.Text
#End Region

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

    ''' <summary>Reads the required fields (as written in routine SaveLastASciiLocation) from '_' and ',' separated fieldsin the last location file or string.
    ''' The first field, being a human readable and almost self explanatory country/state, city, neighborhood sequence, is verified
    ''' against the internal tree of data held in udtLocationData. The loading of the location data is reflected by the setting of Boolean
    ''' variable udtLocation.blnNameValid. This variable is used to determine which of the data items, i.e the location name data
    ''' or the Lat/Long data are transfered into the program central data structure udtLocation.</summary>
    Public Sub GetLastLocation(ByRef dblFix As Double, Optional ByRef strFName As String = "Curloc.txt")
        Dim blnErrCode As Boolean
        Dim udtDMS2 As DMS
        Dim i As Integer, IOuter As Short
        Dim ii As Short, jj As Short
        Dim udtUtils As New clsDMS
        Dim objReadResource As New clsReadResource
        ' Every validation failure below is raised as vbObjectError + 1. The handler treats only
        ' that number as bad location data and falls back to the default; any other error is
        ' printed and passed up.
        On Error GoTo errhandler
        Dim strtextIN As String, intIN As Integer
        Dim NFFLength As Integer

        ' The file is read only when the caller kept the default name. Any other strFName,
        ' including the default text passed back in by the handler, makes the built-in default be
        ' parsed instead, and strFName then only appears in messages.
        If My.Computer.FileSystem.FileExists(strFName) And strFName = "Curloc.txt" Then
            'data in file recorded from user's previous location data
            strtextIN = My.Computer.FileSystem.ReadAllText("Curloc.txt", System.Text.Encoding.UTF8)
        Else
            strtextIN = My.Resources.Curlocdefault
        End If

        Dim strText(0 To 0) As String
        objReadResource.ReadResource(strtextIN, strText, NFFLength, "_"c, "'"c, True, ","c)

        ' Fields are read in a fixed order: two country/state names, two city names, two
        ' neighborhood names, place validity, latitude, longitude, height, time zone, DST, DST
        ' auto and DMS mode. Each name pair is indexed by language, as
        ' strCountryState(intLanguage) below shows.
        intIN = 0
        ReDim udtLocation.strCountryState(1)

        For i = 0 To 1
            If GetValue(strText(intIN), "String", 0, 0, True, True) = False Then
                Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                          ". Invalid country/state name.")
            Else 'Check to see whether the country name exists
                udtLocation.strCountryState(i) = strText(intIN) 'country name

                ' Only the first name searches the list. The second name must match the same
                ' entry, so both names have to belong to one country/state.
                If i = 0 Then
                    ' When no entry matches, the loop leaves IOuter at intNStatesCountries - 1.
                    ' The check below then compares against the last entry and raises if that one
                    ' does not match either.
                    For IOuter = 0 To udtLocationData.intNStatesCountries - 2
                        If udtLocation.strCountryState(i) = udtLocationData.udtCountryState(IOuter).strCountryState(i) Then
                            Exit For  'Outer index is found
                        End If
                    Next IOuter
                End If

                If udtLocation.strCountryState(i) _
                    <> udtLocationData.udtCountryState(IOuter).strCountryState(i) Then
                    'udtlocation.strCountryState(i) is not in the list of countries/states
                    Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & _
                    strFName & ". Unknown country/state name.")
                End If

                intIN = intIN + 1
                ' Each advance is bounds-checked before the next field is read, so a short list
                ' raises instead of reading past strText.
                If intIN >= NFFLength Then
                    Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
                End If

            End If
        Next

        ReDim udtLocation.strTownCity(1)

        For i = 0 To 1
            If GetValue(strText(intIN), "String", 0, 0, True, True) = False Then
                Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                             ". Invalid city/town/place name: " & udtLocation.strCountryState(0))
            Else 'Check to see whether the city name is a member of the outer index
                'udtlocation.strTownCity(i) must be a member of the list of cities/towns/places IOuter index
                udtLocation.strTownCity(i) = strText(intIN) 'city name

                ' As with the country, ii is found from the first name and reused for the second.
                ' An unmatched search ends at intNCities - 1, which the test below checks.
                If i = 0 Then
                    'Identify which inner city or town index holds since i = 0
                    For ii = 0 To udtLocationData.udtCountryState(IOuter).intNCities - 2
                        If udtLocation.strTownCity(i) = udtLocationData.udtCountryState(IOuter).udtCity(ii).strCity(i) Then
                            Exit For 'Found first of two inner city index
                        End If
                    Next ii
                End If

                If udtLocation.strTownCity(i) _
                    <> udtLocationData.udtCountryState(IOuter).udtCity(ii).strCity(i) Then
                    'udtlocation.strTownCity(i) is not in the outer index
                    Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & _
                    strFName & ". Unknown city/town/place name: " & udtLocation.strTownCity(i))
                End If

            End If

            intIN = intIN + 1
            If intIN >= NFFLength Then
                Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
            End If

        Next

        ReDim udtLocation.strNeighborhood(1)

        For i = 0 To 1
            If GetValue(strText(intIN), "String", 0, 0, True, True) = False Then
                Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & _
                        strFName & ". Invalid city/town/place name: " & udtLocation.strCountryState(0))
            Else 'Check to see whether the neighborhood name exists
                'udtlocation.strNeighborhood(i) must be a member of the list of neighborhoods for the
                'current combination of IOuter and ii
                udtLocation.strNeighborhood(i) = strText(intIN)

                ' jj is searched only under the IOuter, ii pair chosen above, so the neighborhood
                ' must belong to that city.
                If i = 0 Then
                    For jj = 0 To udtLocationData.udtCountryState(IOuter).udtCity(ii).intNNeighborhoods - 2
                        If udtLocation.strNeighborhood(i) = _
                        udtLocationData.udtCountryState(IOuter).udtCity(ii).udtNeighborhood(jj).strNeighborhood(i) Then
                            Exit For 'Found the inner index for the current IOuter, ii combination
                        End If
                    Next jj
                End If
                ' The index advances here and is bounds-checked before the name lookup, so a short
                ' list raises instead of reading past strText.
                intIN = intIN + 1
                If intIN >= NFFLength Then
                    Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
                End If
                If udtLocation.strNeighborhood(i) = _
                  udtLocationData.udtCountryState(IOuter).udtCity(ii).udtNeighborhood(jj).strNeighborhood(i) Then
                    'Found the inner index for the current IOuter, ii combination
                Else 'udtlocation.strNeighborhood(i) is not in the outer index otherwise
                    Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & _
                               strFName & ". Unknown neighborhood name: " & udtLocation.strNeighborhood(0))
                End If
            End If
        Next

        ' All six names must resolve even when the validity flag read next is False, because this
        ' lookup runs before that flag is known.
        frmLocation.GetPositionFromName(udtLocation.strCountryState(intLanguage), udtLocation.strTownCity(intLanguage), udtLocation.strNeighborhood(intLanguage), _
                            blnErrCode, udtLocation, True)

        If blnErrCode = False Then
            Err.Raise(vbObjectError + 1, "frmLocation.GetPositionFromName", "Error in last location file: " & _
            strFName & ". Failed to convert name: " & udtLocation.strCountryState(0) & ", " & _
            udtLocation.strTownCity(0) & ", " & udtLocation.strNeighborhood(0))
        End If

        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        If GetValue(strText(intIN), "Boolean", 0, 0, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                   ". Invalid place validity.")
        Else
            'This flag is set to false in the event the user chooses the Browse option
            udtLocation.blnNameValid = (strText(intIN) = "True" Or strText(intIN) = "#TRUE#")
        End If 'Final result, a legal place name/location
        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        If GetValue(strText(intIN), "Double", -90.0#, 90.0#, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                  ". Invalid latitude.")
        Else
            ' With a valid name, the latitude set by GetPositionFromName is kept. The file value
            ' only triggers a warning when it differs by more than 0.0005 degrees, about 1.8 arc
            ' seconds.
            If udtLocation.blnNameValid = True And _
              Math.Abs(CDbl(strText(intIN)) - udtLocation.dblLatitude) > 5 * 10 ^ -4 Then
                MsgBox("Warning: latitude in last location file inconsistent with place name, replacing with correct latitude.")

            ElseIf udtLocation.blnNameValid = False Then
                'Browse option, last latitude used, not available in database
                udtLocation.dblLatitude = CDbl(strText(intIN))
                udtUtils.ToDMS(udtLocation.dblLatitude, udtLocation.udtLatitude, True)
            End If
        End If 'Final result, udtlatitude in DMS format expressly supplied

        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        If GetValue(strText(intIN), "Double", -180.0#, 180.0#, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
        ". Invalid longitude.")
        Else

            ' The same rule applies to longitude: with a valid name the looked-up value is kept
            ' and the file value is used only for a browsed place.
            If udtLocation.blnNameValid = True And _
            Math.Abs(CDbl(strText(intIN)) - udtLocation.dblLongitude) > 5 * 10 ^ -4 Then
                MsgBox("Warning: longitude in last location file inconsistent with place name, replacing with correct longitude.")

            ElseIf udtLocation.blnNameValid = False Then
                udtLocation.dblLongitude = CDbl(strText(intIN))
                udtUtils.ToDMS(udtLocation.dblLongitude, udtLocation.udtLongitude, True)
            End If
        End If 'Final result, udtlongitude in DMS format expressly supplied

        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        ' Height is accepted from -1000 to 100000 meters and is always taken from the file,
        ' whether or not the name is valid.
        If GetValue(strText(intIN), "Double", -1000.0#, 100000.0#, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "invalid last location file: " & strFName & _
                   ". Invalid height above sea level.")
        Else
            udtLocation.dblHeight = CDbl(strText(intIN))
        End If 'Final result, udtlocation.dblheight, expressly supplied measured in meters
        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        ' The time zone must lie within -14 to 14 hours. It is split into hours, minutes and sign,
        ' e.g. 5.5 gives 5 h 30 min.
        If GetValue(strText(intIN), "Double", -14.0#, 14.0#, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                   ". Invalid time zone.")
        Else
            udtLocation.dblTZ = CDbl(strText(intIN))

            udtUtils.ToDMS(udtLocation.dblTZ, udtDMS2, False)
            With udtLocation
                .intTZH = udtDMS2.intDegreesHours
                .intTZM = udtDMS2.intMinutes
                .blnAhead = udtDMS2.blnSign
            End With
        End If 'Implicit final result, udtlocation.dblTZ or considered a read only variable
        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        If GetValue(strText(intIN), "Boolean", 0, 0, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "error in last location file: " & strFName & _
                   ". Invalid DST mode.")
        Else
            ' Unlike the validity flag, only the exact text "True" sets the DST, DST auto and DMS
            ' flags; every other accepted value reads as False.
            udtLocation.blnDST = (strText(intIN) = "True")
        End If 'Final result, daylight saving time is expressly supplied

        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        If GetValue(strText(intIN), "Boolean", 0, 0, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                   ". Invalid DST auto mode.")
        Else
            udtLocation.blnDSTAuto = (strText(intIN) = "True")
        End If

        intIN = intIN + 1
        If intIN >= NFFLength Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: File truncated at entry: " & (intIN - 1))
        End If

        If GetValue(strText(intIN), "Boolean", 0, 0, True, True) = False Then
            Err.Raise(vbObjectError + 1, "GetLastLocation", "Error in last location file: " & strFName & _
                   ". Invalid DMS mode.")
        Else
            udtLocation.blnDMSMode = (strText(intIN) = "True")
        End If
        ' Empties the parsed field array once every field has been copied.
        ReDim strText(-1)

        ' Runs only after the time zone and DST settings are in udtLocation.
        frmLocation.SetTZHistory(dblFix, blnErrCode, udtLocation)

        Exit Sub

errhandler:
        If Err.Number = vbObjectError + 1 Then
            If strFName = "Curloc.txt" Then
                MsgBox("Error in " & Err.Source & ", " & Err.Description _
                 & vbCrLf & "Data from last saved location corrupted or missing. Loading default location.")
                ' The default text itself is passed as the file name, so this second call parses
                ' the built-in default. If that also fails, the Else branch below ends the
                ' program, so this recursion happens at most once.
                GetLastLocation(dblFix, My.Resources.Curlocdefault)
            Else
                MsgBox("Error in " & Err.Source & Err.Description _
                 & vbCrLf & "Default location data is also missing or corrupt. Sorry cannot continue.")
                End
            End If
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Source, Err.Description))
            ' Re-raises with the same number so callers still see errors other than bad location
            ' data.
            Err.Raise(Err.Number) 'propagate the error up the stack
        End If

    End Sub

    Private Sub cmdTable_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTable.Click
        Dim moonc As New clsMoon
        moonc.NewMoonTable()
    End Sub

    ''' <summary>
    ''' Step order matters. Texts must load before setLanguage and the criterion label, the location
    ''' database before GetLastLocation checks names against it, and the last location's time zone
    ''' before the clock is converted.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim udtGreg As New clsGregorian
        Dim udtLocalt As New clsLocalTime
        Dim objReadText As New clsReadResource

        objReadText.ReadResource(My.Resources.Strings, strTexts, intNTexts, "_"c, "'"c, True, ","c)
        intLanguage = 0 'English for startup

        setLanguage()
        Call MyRedraw()

        cmdT.Visible = False 'Auxiliary button for debugging
        cmdTable.Visible = False 'Auxiliary button for debugging 2
        cmdRand.Visible = False 'Used to hide random data generation debugging button
        ran1(gidum, True) 'seeds the generator that cmdRand draws from

        Dim blnErrCode As Boolean
        Dim sngTZ As Single

        frmCriterion.SetDefaults()
        ' Criterion names come in language pairs at 866 + 2 * type + intLanguage, e.g. type 1 in
        ' English is entry 868. SetDefaults must run first so udtCriterion.intType is set.
        lblCriterion.Text = strTexts(70 + intLanguage) & ": " & strTexts(866 + udtCriterion.intType * 2 + intLanguage) ' Standard visibility criterion is:

        'default format in several consequtive fields
        strFormat(0) = "#########0"
        ' strFormat(k) shows k decimal places.
        strFormat(1) = "#########0.0"
        strFormat(2) = "#########0.00"
        strFormat(3) = "#########0.000"
        strFormat(4) = "#########0.0000"
        strFormat(5) = "#########0.00000"
        strFormat(6) = "#########0.000000"
        strFormat(7) = "#########0.0000000"
        strFormat(8) = "#########0.00000000"
        lngPrecision = 0


        'Initialize moon calculation mode
        lngMoonCalcMode = 3

        lngPlotMode = 0 'Start with screen display

        'Initial garph settings
        udtGraph.blnMode = True
        intNIntegrals = 64

        'Initial condition setting in analysis screen
        udtAnalyze.blnEvening = True
        udtAnalyze.intApparition = 0
        udtAnalyze.intCriterion = 0
        udtAnalyze.intDataBase = 1

        'Get decimal symbol from user's regional settings
        strDecimalSymbol = VB.Mid(VB6.Format(0.0#, "0.0"), 2, 1)

        'Flags to determine whether the moon or sun source data file has been read into memory
        blnMoonMagRead = False
        blnDeltaTRead = False
        blnMoonRead = False
        blnBTwi = False

        'Change in data consequently invalidating existing computations
        blnChangedInput = True

        'Weather data
        udtLastWeatherPosition.dblHeight = 0 'Impossible height
        udtLastWeatherPosition.dblLatitude = 100 'Impossible Latitude
        udtLastWeatherPosition.dblLongitude = 0 'Longitude not usefull in search

        ' Must precede GetLastLocation, which checks the saved names against udtLocationData.
        GetLocationData()

        With udtDate
            'get system date and time and put all the parts in the right place
            .dblDayNumber = Today.ToOADate + TimeOfDay.ToOADate + 693594
        End With
        blnDMSMode = True 'Start with DMS data entry ased users are familiar with
        ' The day number built above is whole days plus the fraction of the current local time,
        ' e.g. 18:00 adds 0.75. It is passed ByRef through GetLastLocation to SetTZHistory.
        GetLastLocation(udtDate.dblDayNumber)
        udtDate.blneve = False 'Suppress startup twilight warning if set at startup to evening
        udtTime.bln24Hr = True
        udtTime.blnSecondTime = False

        ToDateTime(udtDate.dblDayNumber, udtDate, DateType.gregorian, udtTime, TimeType.localt, blnErrCode)
        If blnErrCode = False Then _
          Err.Raise(vbObjectError + 1, "Form_Load", "Problem converting system time." & vbCrLf & "Sorry cannot continue")
        'Express the present time in the last location's time zone
        sngTZ = udtLocalt.GetTZ(udtDate.dblDayNumber, blnErrCode)

        If blnErrCode = False Then _
          Err.Raise(vbObjectError + 1, "Form_Load", "Problem converting system time." & vbCrLf & "Sorry cannot continue")

        ' Removes the zone offset as a fraction of a day, e.g. sngTZ = 3 removes 0.125 day. sngTZ
        ' is a Single, so half-hour zones are applied in full.
        udtDate.dblDayNumber = udtDate.dblDayNumber - sngTZ / 24 'important for detecting a daily date rollver later

        ToDateTime(udtDate.dblDayNumber, udtDate, DateType.gregorian, udtTime, TimeType.localt, blnErrCode)
        'Can depend on user selected time zone from  now on
        If blnErrCode = False Then _
          Err.Raise(vbObjectError + 1, "Form_Load", "Problem converting system time." & vbCrLf & "Sorry cannot continue")

        'TEST is to allow for possibility that LocaltTimeZone information has been changed
        'in the interrum between the last ToDateTime revision above and the Eval calculation at form load
        If udtLocalt.GetTZ(udtDate.dblDayNumber, blnErrCode) <> sngTZ Then _
            udtDate.dblDayNumber = udtDate.dblDayNumber + (sngTZ - udtLocalt.GetTZ(udtDate.dblDayNumber, blnErrCode)) / 24

        ' This tests the error flag left by the last GetTZ call in the adjustment above.
        If blnErrCode = False Then _
          Err.Raise(vbObjectError + 1, "Form_Load", "Problem with time zone conversion." & vbCrLf & "Sorry cannot continue")

        'Save the global time/date constants
        With DefaultDate
            ' DefaultDate and DefaultTime keep a copy of the startup date and time taken after the
            ' zone correction.
            .blnCE = udtDate.blnCE
            .blneve = udtDate.blneve
            .dblDayNumber = udtDate.dblDayNumber
            .enmDateType = udtDate.enmDateType
            .intDateOfMonth = udtDate.intDateOfMonth
            .intMonth = udtDate.intMonth
            .intYear = udtDate.intYear
        End With

        With DefaultTime
            .bln24Hr = udtTime.bln24Hr
            .blnPM = udtTime.blnPM
            .blnSecondTime = udtTime.blnSecondTime
            .enmTimeType = udtTime.enmTimeType
            .udtDms.blnSign = udtTime.udtDms.blnSign
            .udtDms.dblSeconds = udtTime.udtDms.dblSeconds
            .udtDms.intDegreesHours = udtTime.udtDms.intDegreesHours
            .udtDms.intMinutes = udtTime.udtDms.intMinutes
        End With
        'End initialization of global constants

        udtWeather.udtBasis = WeatherBasis.LocalW

        'Initialize the local values for desert valleys close to the US-Mexico border as 
        '   representative hot climate values.
        udtWeather.udtClimate.udtHumidity.dblAnnualRange = 20.1
        udtWeather.udtClimate.udtHumidity.dblDailyRange = -18
        udtWeather.udtClimate.udtHumidity.dblMean = 68.5
        udtWeather.udtClimate.udtPressure.dblAnnualRange = -5.9
        udtWeather.udtClimate.udtPressure.dblDailyRange = 0
        udtWeather.udtClimate.udtPressure.dblMean = 923.4
        udtWeather.udtClimate.udtTemperature.dblAnnualRange = 8.6
        udtWeather.udtClimate.udtTemperature.dblDailyRange = 8.9
        udtWeather.udtClimate.udtTemperature.dblMean = 16
        'End of local default initialization


        'Data for interval in which the observer is trying to see newly born crescent
        '   in the yearly first of Muharrum-Already observed crescent survey
        '       in 1988-1998 sites around the world
        udtObserver.blnOverall = True
        udtObserver.dblLevel = 0 'degrees of altitude to be sensetive to
        udtObserver.blnWomen = False 'Not needed for analytics
        udtObserver.lngNWitnesses = 2
        udtObserver.lngPopulation = 700000 'Makkah's population size
        ' End of default data about interval in which the observer is trying to see newly born crescent

        intLastPar = 10
        intLastPlanet = 1 'The planet or star parameter Body strName in Eval matrix
        enmLastDateType = DateType.gregorian 'Initialize global enm date setting
        enmLastTimeType = TimeType.localt 'Initialize global enm time setting

        ' The option buttons and both combo boxes must be set inside this window, before
        ' blnAllowChange becomes True again.
        blnAllowChange = False  'Don't allow eval while initializing settings
        enmLastDateType = DateType.gregorian '#INDEX LastDateType#
        enmLastTimeType = TimeType.localt '#INDEX LastTimeType#

        optConvert.Checked = False
        optBody.Checked = True

        BodyNameCombo() 'Initialize the Body scroll boxes

        BodyCombo() 'Initialize body selection boxes (moons only)

        blnAllowChange = True 'Now  you may set change flag and evaluate
        ' Runs only once all defaults, the location and the date are in place; a False error flag
        ' stops startup.
        Evaluate(blnErrCode) 'Give startup screen values for astronomical parameters

        If blnErrCode = False Then Err.Raise(vbObjectError + 1, "Form_Load", "Problem with initial evaluation." & vbCrLf & "Sorry cannot continue")

    End Sub
End Class
