' Fills the form's shared state with random values, writes the on-screen results to a text file,
' and runs a sighting analysis on demand. The random handler sets date, location, time zone,
' calendar and time types, climate, observer, criterion and program options in that order, because
' later steps read earlier ones: the time zone history needs the date and place, and the date text
' needs the chosen types. It then rebuilds the option combo boxes and calls Evaluate with the same
' overall flag passed through SetTZHistory and ToDateTime.
#Region "Option Statements"
Option Strict Off
Option Explicit On
#End Region

Partial Friend Class frmMain
  Inherits System.Windows.Forms.Form

#Region "Control Event Handlers"

  ''' <summary>
  ''' Each random draw below writes straight into form-level structures, so the values left here are
  ''' what Evaluate and the save handler later see.
  ''' </summary>
  Private Sub cmdRand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRand.Click
    
    Dim blnOverall As Boolean
    
    Dim DMS As New clsDMS
    
    'Set date
    dblDate = 21184500 * ran1(gidum, False) - 10592250
    
    'Set location
    udtLocation.blnAhead = blnran()
    udtLocation.blnDMSMode = blnran()
    udtLocation.blnDST = blnran()
    udtLocation.blnDSTAuto = blnran()
    udtLocation.blnNameValid = blnran()
    With udtLocation
      
      .intTZH = ran2(0, 14)
      ' An offset of 14 hours forces the minutes to 0, so dblTZ never exceeds 14; for example, 5
      ' hours and 30 minutes gives 5.5.
      If udtLocation.intTZH < 14 Then
        .intTZM = ran2(0, 59)
      Else
        .intTZM = 0
      End If
      
      .dblTZ = .intTZH + .intTZM / 60
      
    End With
    
    Dim intCountryState As Integer
    Dim intCity As Integer
    Dim intNeighborhood As Integer
    ' The indices are drawn top-down so each one falls inside the counts of the country or state
    ' and city already chosen.
    intCountryState = ran2(0, udtLocationData.intNStatesCountries - 1)
    intCity = ran2(0, udtLocationData.udtCountryState(intCountryState).intNCities - 1)
    intNeighborhood = ran2(0, udtLocationData.udtCountryState(intCountryState).udtCity(intCity).intNNeighborhoods - 1)
    
    With udtLocation
      .strCountryState = udtLocationData.udtCountryState(intCountryState).strCountryState
      .strTownCity = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).strCity
      .strNeighborhood = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).strNeighborhood
    End With
    
    frmLocation.SetTZHistory(dblDate, blnOverall, udtLocation)
    
    ' The flag is drawn again here, and this second value decides whether the coordinates come
    ' from the chosen neighbourhood's table entry or are random.
    udtLocation.blnNameValid = blnran()
    With udtLocation
      ' Height spans -1000 to 100000.
      .dblHeight = ran1(gidum, False) * 101000 - 1000
      If .blnNameValid Then
        .dblLatitude = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtPosition.dblLatitude
        .dblLongitude = udtLocationData.udtCountryState(intCountryState).udtCity(intCity).udtNeighborhood(intNeighborhood).udtPosition.dblLongitude
      Else
        .dblLatitude = ran1(gidum, False) * 180 - 90
        .dblLongitude = ran1(gidum, False) * 360 - 180
      End If
    End With
    
    DMS.ToDMS(udtLocation.dblLatitude, udtLocation.udtLatitude, True)
    DMS.ToDMS(udtLocation.dblLongitude, udtLocation.udtLongitude, True)
    
    'Set new moon date
    udtDate.enmDateType = ran2(0, 7)
    udtTime.enmTimeType = ran2(0, 6)
    ' Seasonal time is forced to 12-hour display, GMST and LST to 24-hour, and every other type
    ' picks at random.
    If udtTime.enmTimeType = TimeType.seasonal Then
      udtTime.bln24Hr = False
    ElseIf udtTime.enmTimeType = TimeType.gmst Or udtTime.enmTimeType = TimeType.lst Then
      udtTime.bln24Hr = True
    Else
      udtTime.bln24Hr = blnran()
    End If
    ToDateTime(dblDate, udtDate, udtDate.enmDateType, udtTime, udtTime.enmTimeType, blnOverall)
    
    With udtWeather
      
      .udtBasis = ran2(0, 2)
      
      With .udtClimate
        
        With .udtHumidity
          
          Dim dblMax As Double
          
          ' The daily range is capped at twice the distance from the mean to the nearer bound, so
          ' mean plus or minus half the range stays inside 0 to 100. With a mean of 30 the cap is
          ' 60, giving a range of 0 to 60.
          .dblMean = ran1(gidum, False) * (100 - 0) + 0
          If 100 - .dblMean > .dblMean - 0 Then
            dblMax = 2 * (.dblMean - 0)
          Else
            dblMax = 2 * (100 - .dblMean)
          End If
          .dblDailyRange = ran1(gidum, False) * dblMax
          ' The annual cap uses the room left after the daily band. With a mean of 30 and a daily
          ' range of 20 the cap is 2 × (30 − 10) = 40, so both bands together still reach only 0
          ' to 60.
          If 100 - .dblMean - .dblDailyRange / 2 > .dblMean - .dblDailyRange / 2 - 0 Then
            dblMax = 2 * (.dblMean - .dblDailyRange / 2 - 0)
          Else
            dblMax = 2 * (100 - .dblMean - .dblDailyRange / 2)
          End If
          .dblAnnualRange = ran1(gidum, False) * dblMax
          
        End With
        
        With .udtPressure
          
          Dim dblMax As Double
          
          ' The same capping as humidity, over 0 to 1150.
          .dblMean = ran1(gidum, False) * (1150 - 0) + 0
          If 1150 - .dblMean > .dblMean - 0 Then
            dblMax = 2 * (.dblMean - 0)
          Else
            dblMax = 2 * (1150 - .dblMean)
          End If
          .dblDailyRange = ran1(gidum, False) * dblMax
          If 1150 - .dblMean - .dblDailyRange / 2 > .dblMean - .dblDailyRange / 2 - 0 Then
            dblMax = 2 * (.dblMean - .dblDailyRange / 2 - 0)
          Else
            dblMax = 2 * (1150 - .dblMean - .dblDailyRange / 2)
          End If
          .dblAnnualRange = ran1(gidum, False) * dblMax
          
        End With
        
        With .udtTemperature
          
          Dim dblMax As Double
          
          ' The same capping over -90 to 70.
          .dblMean = ran1(gidum, False) * (70 - -90) + -90
          If 70 - .dblMean > .dblMean - -90 Then
            dblMax = 2 * (.dblMean - -90)
          Else
            dblMax = 2 * (70 - .dblMean)
          End If
          .dblDailyRange = ran1(gidum, False) * dblMax
          If 70 - .dblMean - .dblDailyRange / 2 > .dblMean - .dblDailyRange / 2 - -90 Then
            dblMax = 2 * (.dblMean - .dblDailyRange / 2 - -90)
          Else
            dblMax = 2 * (70 - .dblMean - .dblDailyRange / 2)
          End If
          .dblAnnualRange = ran1(gidum, False) * dblMax
          
        End With
        
      End With
      
    End With
    
    'Set observer
    udtObserver.blnOverall = blnran()
    udtObserver.dblLevel = ran1(gidum, False) * 6 - 3
    udtObserver.blnWomen = blnran()
    udtObserver.lngPopulation = ran1(gidum, False) * 99999999999# + 1
    If udtObserver.blnWomen Then
      ' The witness count runs from 1 up to a fraction of the population, and that fraction is
      ' doubled when blnWomen is set. For a population of 1,000,000 the upper end is 46 with the
      ' flag set and 23 without.
      udtObserver.lngNWitnesses = Int(ran1(gidum, False) * (udtObserver.lngPopulation * 0.000046 - 1) + 1)
    Else
      udtObserver.lngNWitnesses = Int(ran1(gidum, False) * (udtObserver.lngPopulation * 0.000023 - 1) + 1)
    End If
    
    'Set criterion
    udtCriterion.intType = ran2(0, 7)
    If udtCriterion.intType = 0 Then
      udtCriterion.intBrightness = ran2(0, 6)
      ' Only brightness 3 or 4 can draw intMeasFrom 2; other brightness values draw 0, 1 or 2 and
      ' move 2 up to 3.
      If udtCriterion.intBrightness = 3 Or udtCriterion.intBrightness = 4 Then
        udtCriterion.intMeasFrom = ran2(0, 3)
      Else
        udtCriterion.intMeasFrom = ran2(0, 2)
        If udtCriterion.intMeasFrom > 1 Then udtCriterion.intMeasFrom = udtCriterion.intMeasFrom + 1
      End If
      udtCriterion.intDarkness = ran2(0, 2)
      udtCriterion.intWhen = ran2(0, 2)
      Select Case udtCriterion.intWhen
        Case 0
          udtCriterion.dblWhen = ran1(gidum, False) * 10
        Case 1
          udtCriterion.dblWhen = ran1(gidum, False) * 60
        Case 2
          udtCriterion.dblWhen = ran1(gidum, False)
      End Select
      udtCriterion.intMeasTo = ran2(0, 2)
    End If
    
    'Set program options
    lngPrecision = ran2(0, 2)
    If blnran() Then
      lngMoonCalcMode = 3
    Else
      lngMoonCalcMode = 0
    End If
    lngPlotMode = ran2(0, 2)
    ' Each of the four cases maps to a power of two from 16 to 128.
    Select Case ran2(0, 3)
      Case 0
        intNIntegrals = 16
      Case 1
        intNIntegrals = 32
      Case 2
        intNIntegrals = 64
      Case 3
        intNIntegrals = 128
    End Select
    
    ' The flag stays False while the combo lists are refilled and their selections changed, and is
    ' set True again before Evaluate runs.
    blnAllowChange = False
    
    optConvert.Checked = blnran()
    optBody.Checked = Not optConvert.Checked
    
    If optConvert.Checked Then
      DateCombo()
    Else
      BodyNameCombo()
    End If
    
    If optConvert.Checked Then
      cboOption.SelectedIndex = ran2(0, 7)
      ' Text is copied from the selected item so the caption matches the index just set.
      cboOption.Text = Compatibility.VB6.GetItemString(cboOption, cboOption.SelectedIndex)
      TimeCombo()
      ' In convert mode a second combo selection is made only for date types above index 3.
      If cboOption.SelectedIndex > 3 Then
        cboOption2.SelectedIndex = ran2(0, 6)
        cboOption2.Text = Compatibility.VB6.GetItemString(cboOption2, cboOption2.SelectedIndex)
      End If
    Else
      ' The body list holds six fixed entries plus the stars, and the range of the parameter index
      ' depends on which body was picked.
      cboOption.SelectedIndex = ran2(0, 6 + intNStars)
      cboOption.Text = Compatibility.VB6.GetItemString(cboOption, cboOption.SelectedIndex)
      BodyCombo()
      If cboOption.SelectedIndex = 0 Then
        cboOption2.SelectedIndex = ran2(0, 10)
      ElseIf cboOption.SelectedIndex = 1 Then
        cboOption2.SelectedIndex = ran2(0, 15)
      Else
        cboOption2.SelectedIndex = ran2(0, 9)
      End If
      cboOption2.Text = Compatibility.VB6.GetItemString(cboOption2, cboOption2.SelectedIndex)
    End If
    
    blnAllowChange = True
    
    Evaluate(blnOverall)
    
  End Sub

  Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
    
    Dim objFSO As Object
    Dim objFile As Object
    
    objFSO = CreateObject("Scripting.FileSystemObject")
    ' With FileSystemObject, mode 2 opens the file for writing and replaces what it held, True
    ' creates it if absent, and -1 writes Unicode; the path is relative to the current directory.
    objFile = objFSO.OpenTextFile("Output.txt", 2, True, -1)
    objFile.writeLine(Text)
    
    objFile.writeLine()
    
    ' The heading string is picked by adding the language index to a base position in strTexts.
    objFile.writeLine(strTexts(80 + intLanguage))
    objFile.writeLine("    " & lblTime.Text)
    objFile.writeLine("    " & lblDate.Text)
    objFile.writeLine("    " & lblLocation.Text)
    objFile.writeLine("    " & lblWeather.Text)
    
    objFile.writeLine()
    
    objFile.writeLine(strTexts(82 + intLanguage))
    ' The mode line and labels follow whichever option button is checked, matching how the combos
    ' were filled.
    If optConvert.Checked Then
      objFile.writeLine("    Convert date")
      objFile.writeLine("    Date type: " & cboOption.Text)
      objFile.writeLine("    Time type: " & cboOption2.Text)
    Else
      objFile.writeLine("    Moon, Sun, Planets")
      objFile.writeLine("    Heavenly body: " & cboOption.Text)
      objFile.writeLine("    Parameter: " & cboOption2.Text)
    End If
    objFile.writeLine(lblOutput3.Text)
    
    objFile.close()
    
  End Sub

  Private Sub cmdT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdT.Click
    
    Dim oldOverall As Boolean
    
    Dim p As clsPlanet
    Dim m As clsMoon
    
    p = New clsPlanet
    m = New clsMoon
    
    ' The overall flag is forced True only for AnalyzeSightings and then put back, so the user's
    ' setting survives the run.
    oldOverall = udtObserver.blnOverall
    udtObserver.blnOverall = True
    m.AnalyzeSightings()
    udtObserver.blnOverall = oldOverall
    
  End Sub

#End Region

End Class
