' Validates and applies the location dialog when OK is pressed. If nothing differs from
' Main.udtLocation, the dialog closes as cancelled. Otherwise every field is checked, all failures
' are gathered into one localized message, and only a fully valid form is written into the shared
' Main.udtLocation. There are two input modes, degrees-minutes-seconds and decimal degrees, and
' each validates its own boxes and then derives the other representation so both stay in step.
' Height and the place names apply in both modes, and SetTZHistory is called last with the
' finished location.
Option Strict Off
Option Explicit On
Partial Friend Class frmLocation
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validates the visible boxes for the current mode and then either shows every error in one
    ''' message box, leaving the dialog open and the stored location untouched, or commits the
    ''' values and closes with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Set by any failed check but never cleared, so later checks still run and the user sees
        ' every problem at once.
        Dim blnBad As Boolean
        Dim udtDMS As New clsDMS
        ' Starts as a localized heading, and each failed check appends one line, so the order of
        ' the checks is the order of the message.
        Dim strError As String
        ' Index over the saved visibility entries, from 0 to 6 + Main.intNStars.
        Dim intI As Short
        Dim blnDenied As Boolean

        blnBad = False
        ' An unchanged form skips validation entirely, and setting DialogResult closes the modal
        ' dialog. blnCancelled is set True on this path and on both successful paths as well.
        If blnChanged() = False Then
            blnCancelled = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        'Start validating user input.
        strError = Main.strTexts(308 + Main.intLanguage)
        'HEIGHT: ALL MODES.
        If IsNumeric(txtHeight.Text) = False Then
            ' Each message is looked up at a fixed base index offset by Main.intLanguage, so the
            ' same check gives text in the current language.
            strError = strError & vbNewLine & Main.strTexts(310 + Main.intLanguage)
            blnBad = True
        Else
            ' Height is the only field checked in both modes. A non-numeric box never reaches CDbl
            ' because IsNumeric is tested first.
            If CDbl(txtHeight.Text) < HeightMin Or CDbl(txtHeight.Text) > HeightMax Then
                ' The range shown to the user is built from literal numbers, not from HeightMin
                ' and HeightMax.
                strError = strError & vbNewLine & Main.strTexts(312 + Main.intLanguage) & " " & -1000 & " " & Main.strTexts(314 + Main.intLanguage) & " " & 100000 & "."
                blnBad = True
            End If
        End If

        ' The DMS boxes are read only in this branch and the decimal boxes only in the other; the
        ' sign in both modes comes from the North/South, East/West and Ahead/Behind buttons.
        If optDMS.Checked = True Then   'DMS MODE.
            'LAT DEG: DMS MODE.
            If IsNumeric(txtLatDeg.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(316 + Main.intLanguage)
                blnBad = True
            Else
                ' Degrees are unsigned here, from 0 to 90 inclusive, and the hemisphere is carried
                ' by optNorth instead.
                If CDbl(txtLatDeg.Text) < 0 Or CDbl(txtLatDeg.Text) > 90 Then
                    strError = strError & vbNewLine & Main.strTexts(318 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LAT MIN: DMS MODE.
            If IsNumeric(txtLatMin.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(320 + Main.intLanguage)
                blnBad = True
            Else
                ' Whole minutes run from 0 to 59 inclusive, while seconds below allow a fraction
                ' up to but not including 60, e.g. 59.9 passes and 60 fails.
                If CDbl(txtLatMin.Text) < 0 Or CDbl(txtLatMin.Text) > 59 Then
                    strError = strError & vbNewLine & Main.strTexts(322 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LAT SEC: DMS MODE.
            If IsNumeric(txtLatSec.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(324 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtLatSec.Text) < 0 Or CDbl(txtLatSec.Text) >= 60 Then
                    strError = strError & vbNewLine & Main.strTexts(326 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LAT: 90 DEG EXACTLY.
            If IsNumeric(txtLatDeg.Text) = True And IsNumeric(txtLatMin.Text) = True And IsNumeric(txtLatSec.Text) = True Then
                ' Runs only when all three parts are numeric, so it never duplicates a parse
                ' error. For example, 90° 0' 0" passes, but 90° 0' 1" adds this message even
                ' though each part was in range on its own.
                If CDbl(txtLatDeg.Text) = 90 And (CDbl(txtLatMin.Text) > 0 Or CDbl(txtLatSec.Text) > 0) Then
                    strError = strError & vbNewLine & Main.strTexts(328 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LON DEG: DMS MODE.
            If IsNumeric(txtLongDeg.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(330 + Main.intLanguage)
                blnBad = True
            Else
                ' Longitude degrees are 0 to 180 unsigned, with the sign taken from optEast.
                If CDbl(txtLongDeg.Text) < 0 Or CDbl(txtLongDeg.Text) > 180 Then
                    strError = strError & vbNewLine & Main.strTexts(332 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LONG MIN: DMS MODE.
            If IsNumeric(txtLongMin.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(334 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtLongMin.Text) < 0 Or CDbl(txtLongMin.Text) > 59 Then
                    strError = strError & vbNewLine & Main.strTexts(336 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LONG SEC: DMS MODE.
            If IsNumeric(txtLongSec.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(338 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtLongSec.Text) < 0 Or CDbl(txtLongSec.Text) >= 60 Then
                    strError = strError & vbNewLine & Main.strTexts(340 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LONG: 180 DEG EXACTLY.
            If IsNumeric(txtLongDeg.Text) = True And IsNumeric(txtLongMin.Text) = True And IsNumeric(txtLongSec.Text) = True Then
                ' Same rule at the antimeridian: 180° 0' 0" passes, and any nonzero minute or
                ' second past 180 is rejected.
                If CDbl(txtLongDeg.Text) = 180 And (CDbl(txtLongMin.Text) > 0 Or CDbl(txtLongSec.Text) > 0) Then
                    strError = strError & vbNewLine & Main.strTexts(342 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'TZ HRS: DMS MODE.
            If IsNumeric(txtTZH.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(344 + Main.intLanguage)
                blnBad = True
            Else
                ' Time zone hours are unsigned from 0 to 14, and optAhead or optBehind gives the
                ' direction.
                If CDbl(txtTZH.Text) < 0 Or CDbl(txtTZH.Text) > 14 Then
                    strError = strError & vbNewLine & Main.strTexts(346 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'TZ MIN: DMS MODE.
            If IsNumeric(txtTZM.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(348 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtTZM.Text) < 0 Or CDbl(txtTZM.Text) > 59 Then
                    strError = strError & vbNewLine & Main.strTexts(350 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'TZ: 14 HRS EXACTLY.
            If IsNumeric(txtTZH.Text) = True And IsNumeric(txtTZM.Text) = True Then
                ' 14:00 is accepted, while 14:01 fails even though 14 hours and 1 minute each
                ' passed their own checks.
                If CDbl(txtTZH.Text) = 14 And CDbl(txtTZM.Text) > 0 Then
                    strError = strError & vbNewLine & Main.strTexts(352 + Main.intLanguage)
                    blnBad = True
                End If
            End If

            'UPDATE USER CHOICES IF UNITS ALLOW.
            If blnBad = False Then
                ' Nothing is written until every check has passed, so a rejected form leaves
                ' Main.udtLocation exactly as it was.
                Main.udtLocation.udtLatitude.intDegreesHours = CShort(txtLatDeg.Text)
                Main.udtLocation.udtLatitude.intMinutes = CShort(txtLatMin.Text)
                Main.udtLocation.udtLatitude.dblSeconds = CDbl(txtLatSec.Text)
                Main.udtLocation.udtLatitude.blnSign = optNorth.Checked
                Main.udtLocation.udtLongitude.intDegreesHours = CShort(txtLongDeg.Text)
                Main.udtLocation.udtLongitude.intMinutes = CShort(txtLongMin.Text)
                Main.udtLocation.udtLongitude.dblSeconds = CDbl(txtLongSec.Text)
                Main.udtLocation.udtLongitude.blnSign = optEast.Checked
                ' In DMS mode any confirmed change counts as an input change, with no finer
                ' comparison as in the decimal branch.
                Main.blnChangedInput = True
                If Main.blnChangedInput = True Then
                    ' Marks every saved visibility result (the bodies 0 to 6, then the stars) as out
                    ' of date, so they are recomputed for the new location.
                    For intI = 0 To 6 + Main.intNStars
                        Main.udtVisibilitySave(intI).blnUpdated = False
                    Next intI
                End If
                ' The decimal latitude and longitude are derived from the DMS parts just stored,
                ' including blnSign, so the two representations agree.
                Main.udtLocation.dblLatitude = udtDMS.FromDMS(Main.udtLocation.udtLatitude, blnDenied)
                Main.udtLocation.dblLongitude = udtDMS.FromDMS(Main.udtLocation.udtLongitude, blnDenied)
                Main.udtLocation.intTZH = CShort(txtTZH.Text)
                Main.udtLocation.intTZM = CShort(txtTZM.Text)
                Main.udtLocation.blnAhead = optAhead.Checked
                ' Hours and minutes combine into fractional hours, e.g. 5 h 30 m gives 5.5; the
                ' next lines store height and then negate the value for Behind, giving -5.5.
                Main.udtLocation.dblTZ = CDbl(txtTZH.Text) + CDbl(txtTZM.Text) / 60
                Main.udtLocation.dblHeight = CDbl(txtHeight.Text)
                If optBehind.Checked = True Then Main.udtLocation.dblTZ = -Main.udtLocation.dblTZ
                Main.udtLocation.blnDSTAuto = optAuto.Checked
                ' Records in the form's intNTZ the time zone count of the selected country or
                ' state.
                intNTZ = Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).intNTZ
                Main.udtLocation.blnDMSMode = udtMyLocation.blnDMSMode
                Main.udtLocation.blnDST = optDST.Checked
                Main.udtLocation.blnDSTAuto = optAuto.Checked
                Main.udtLocation.blnNameValid = blnNameValid
                ' The names are copied from the catalog entries at the selected combo indexes,
                ' which requires a selection in all three combos.
                Main.udtLocation.strCountryState = Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).strCountryState
                Main.udtLocation.strTownCity = Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).strCity
                Main.udtLocation.strNeighborhood = Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).udtNeighborhood(cboNeighborhood.SelectedIndex).strNeighborhood
                ' Called after every field is set, so it works from the finished location and the
                ' current Main.dblDate.
                SetTZHistory(Main.dblDate, blnDenied, Main.udtLocation)
                blnCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                MsgBox(strError)
            End If
        Else    'DEC DEG MODE.
            'LAT: 0 TO 90 DEGREES.
            If IsNumeric(txtLat.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(354 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtLat.Text) < 0 Or CDbl(txtLat.Text) > 90 Then
                    strError = strError & vbNewLine & Main.strTexts(356 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'LON: 0 TO 180 DEGREES.
            If IsNumeric(txtLong.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(358 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtLong.Text) < 0 Or CDbl(txtLong.Text) > 180 Then
                    strError = strError & vbNewLine & Main.strTexts(360 + Main.intLanguage)
                    blnBad = True
                End If
            End If
            'TZ: 0 TO 14 HOURS.
            If IsNumeric(txtTZ.Text) = False Then
                strError = strError & vbNewLine & Main.strTexts(362 + Main.intLanguage)
                blnBad = True
            Else
                If CDbl(txtTZ.Text) < 0 Or CDbl(txtTZ.Text) > 14 Then
                    strError = strError & vbNewLine & Main.strTexts(364 + Main.intLanguage)
                    blnBad = True
                End If
            End If

            'UPDATE USER CHOICES IF UNITS ALLOW.
            If blnBad = False Then
                ' Compares the stored signed values with the box values signed by their buttons,
                ' before anything is overwritten. For example, stored latitude -12.5 with South
                ' checked and 12.5 in the box gives -(-12.5) = 12.5, so latitude does not count as
                ' changed.
                Main.blnChangedInput = (Main.udtLocation.dblLatitude <> CDbl(txtLat.Text) And optNorth.Checked = True) Or _
                    (-Main.udtLocation.dblLatitude <> CDbl(txtLat.Text) And optSouth.Checked = True) Or _
                    (Main.udtLocation.dblLongitude <> CDbl(txtLong.Text) And optEast.Checked = True) Or _
                    (-Main.udtLocation.dblLongitude <> CDbl(txtLong.Text) And optWest.Checked = True) Or _
                    (Main.udtLocation.dblTZ <> CDbl(txtTZ.Text) And optAhead.Checked = True) Or _
                    (-Main.udtLocation.dblTZ <> CDbl(txtTZ.Text) And optBehind.Checked = True) Or _
                    (Main.udtLocation.blnDSTAuto <> optAuto.Checked)
                ' As in DMS mode, a new place makes the saved visibility results out of date.
                If Main.blnChangedInput Then
                    For intI = 0 To 6 + Main.intNStars
                        Main.udtVisibilitySave(intI).blnUpdated = False
                    Next intI
                End If
                Main.udtLocation.dblLatitude = CDbl(txtLat.Text)
                ' The boxes hold unsigned magnitudes, so South and West turn them into negative
                ' stored values.
                If optSouth.Checked = True Then Main.udtLocation.dblLatitude = -Main.udtLocation.dblLatitude
                ' Fills the DMS parts from the signed decimal value so that DMS mode shows the
                ' same place next time.
                udtDMS.ToDMS(Main.udtLocation.dblLatitude, Main.udtLocation.udtLatitude, True)
                Main.udtLocation.dblLongitude = CDbl(txtLong.Text)
                If optWest.Checked = True Then Main.udtLocation.dblLongitude = -Main.udtLocation.dblLongitude
                ' West 180 and East 180 are the same meridian, so both are stored as +180.
                If Main.udtLocation.dblLongitude = -180 Then Main.udtLocation.dblLongitude = 180
                udtDMS.ToDMS(Main.udtLocation.dblLongitude, Main.udtLocation.udtLongitude, True)
                Main.udtLocation.dblTZ = CDbl(txtTZ.Text)
                ' The stored zone is signed (Behind is negative), but blnAhead, intTZH and intTZM
                ' below keep the direction and the unsigned magnitude separately.
                If optBehind.Checked = True Then Main.udtLocation.dblTZ = -Main.udtLocation.dblTZ
                Main.udtLocation.blnAhead = optAhead.Checked
                Main.udtLocation.intTZH = Int(CDbl(txtTZ.Text))
                ' Adding 0.5 before Int rounds the fraction to the nearest minute, e.g. 5.75 gives
                ' 60 × 0.75 + 0.5 = 45.5, so 45 minutes, with intTZH = 5.
                Main.udtLocation.intTZM = Int(60 * (CDbl(txtTZ.Text) - Int(CDbl(txtTZ.Text))) + 0.5)
            End If

            'Present any errors to the user.
            If blnBad = True Then
                MsgBox(strError)
            Else
                Main.udtLocation.blnNameValid = blnNameValid
                ' Here this is always False, so the stored mode follows the dialog.
                Main.udtLocation.blnDMSMode = optDMS.Checked
                Main.udtLocation.blnDST = optDST.Checked
                Main.udtLocation.blnDSTAuto = optAuto.Checked
                Main.udtLocation.dblHeight = CDbl(txtHeight.Text)
                ' Unlike the DMS branch, only the slot for the current language is written, using
                ' the text shown in each combo.
                Main.udtLocation.strCountryState(Main.intLanguage) = cboCountry.Text
                Main.udtLocation.strTownCity(Main.intLanguage) = cboCity.Text
                Main.udtLocation.strNeighborhood(Main.intLanguage) = cboNeighborhood.Text
                ' intNTZ is the form's own field, since this branch does not read it from the
                ' selected country.
                Main.udtLocation.intNTZ = intNTZ
                SetTZHistory(Main.dblDate, blnDenied, Main.udtLocation)
                blnCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any form field differs from the stored location. DMS mode compares the
    ''' separate parts and the time zone in hours and minutes; decimal mode compares the decimal
    ''' values, each box signed by its direction buttons. The shared fields below are compared in
    ''' both modes. The boxes are read with Val, so an empty box counts as a change and reaches
    ''' cmdOK_Click's checks.
    ''' </summary>
    Private Function blnChanged() As Boolean

        ' Each mode compares only the boxes it shows, so values typed in the hidden mode's boxes
        ' do not register as a change.
        If optDMS.Checked = True Then
            'In DMS mode.
            blnChanged = _
                Main.udtLocation.udtLatitude.intDegreesHours <> Val(txtLatDeg.Text) Or _
                Main.udtLocation.udtLatitude.intMinutes <> Val(txtLatMin.Text) Or _
                Main.udtLocation.udtLatitude.dblSeconds <> Val(txtLatSec.Text) Or _
                Main.udtLocation.udtLatitude.blnSign <> optNorth.Checked Or _
                Main.udtLocation.udtLongitude.intDegreesHours <> Val(txtLongDeg.Text) Or _
                Main.udtLocation.udtLongitude.intMinutes <> Val(txtLongMin.Text) Or _
                Main.udtLocation.udtLongitude.dblSeconds <> Val(txtLongSec.Text) Or _
                Main.udtLocation.udtLongitude.blnSign <> optEast.Checked Or _
                Main.udtLocation.intTZH <> Val(txtTZH.Text) Or _
                Main.udtLocation.intTZM <> Val(txtTZM.Text) Or _
                Main.udtLocation.blnAhead <> optAhead.Checked
        Else
            'In Decimal Degrees mode.
            blnChanged = _
                Main.udtLocation.dblLatitude <> IIf(optSouth.Checked, -1, 1) * Val(txtLat.Text) Or _
                Main.udtLocation.dblLongitude <> IIf(optWest.Checked, -1, 1) * Val(txtLong.Text) Or _
                Main.udtLocation.dblTZ <> IIf(optBehind.Checked, -1, 1) * Val(txtTZ.Text)
        End If

        ' Val reads only the leading number, so "12abc" in a box compares as 12. Names are
        ' compared only in the current language against the catalog entries at the selected combo
        ' indexes.
        blnChanged = blnChanged Or _
                Main.udtLocation.dblHeight <> Val(txtHeight.Text) Or _
                Main.udtLocation.blnDSTAuto <> optAuto.Checked Or _
                Main.udtLocation.blnDMSMode <> optDMS.Checked Or _
                Main.udtLocation.blnDST <> optDST.Checked Or _
                Main.udtLocation.blnDSTAuto <> optAuto.Checked Or _
                Main.udtLocation.blnNameValid <> blnNameValid Or _
                Main.udtLocation.strCountryState(CInt(Main.intLanguage)) <> Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).strCountryState(CInt(Main.intLanguage)) Or _
                Main.udtLocation.strTownCity(CInt(Main.intLanguage)) <> Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).strCity(CInt(Main.intLanguage)) Or _
                Main.udtLocation.strNeighborhood(CInt(Main.intLanguage)) <> Main.udtLocationData.udtCountryState(cboCountry.SelectedIndex).udtCity(cboCity.SelectedIndex).udtNeighborhood(cboNeighborhood.SelectedIndex).strNeighborhood(CInt(Main.intLanguage))
    End Function
End Class
