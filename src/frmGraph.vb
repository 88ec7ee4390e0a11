' Builds this form's graphs and paints them from a recorded list: body paths as altitude against
' azimuth (graph types 0 to 2), probability of visibility against time (type 3) or a brightness
' curve (other types). DrawGraph, DrawProb and LightCurve call CalcCurve to fill one MyArray slot
' per body with spline-interpolated samples, set the axis ranges, then call DrawScale and
' DrawLine, which append records to udtPath through WritePath. The Paint handler only replays
' udtPath. Load and Resize must set intXOffset, intYOffset and intFontSize and empty udtPath
' before rebuilding, since every recorded coordinate and font size depends on them.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
''' <summary>
''' Depends on shared program state: lngGraphType picks which graph is built, udtGraph.blnMode
''' switches DrawGraph between graph mode with scaled axes and a mode with a fixed 15 pixels per
''' degree, and captions come from strTexts(key + intLanguage), with keys spaced two apart so
''' intLanguage picks between neighbouring entries.
''' </summary>
Friend Class frmGraph
	Inherits System.Windows.Forms.Form

	'frmGraph is a general graphing form
	'used to draw graphs for
	'positions of the horizon bodies (moon, sun, planets, etc.)
	'visibility probability for the horizon bodies
	'brightness of the horizon bodies
	'Can be resized
	'All drawing is recorded in udtPath and painted in the Paint event.
	'Language-dependency of the scales and tick marks is handled by the sending routines.
	Private Structure MyArray 'structure used to draw graphs
		''' <summary>
		''' CalcCurve sizes MAZ and MAL to intN + 2 entries, but MyMin, MyMax and DrawLine read only
		''' indices 0 to intN. A fresh structure has intN = 0, so DrawGraph sets -1 on the slots it
		''' doesn't fill before its drawing loop, which treats intN &gt;= 0 as drawable.
		''' </summary>
		Public intN As Short
		'intN = number of intervals along the horizon body's path
		'intN = -1 if body has no position to output
		'intN = 0 if body has a single position
		Public dblT() As Double
		''' <summary>
		''' In graph types 0 to 2 MAZ holds azimuths in degrees and MAL altitudes with Time.Refract
		''' added; in type 3 CalcCurve stores the sample time in MAZ and the probability in percent
		''' in MAL; in type 4 MAZ holds the base-10 logarithm of Sky.BSky and MAL a value from
		''' Time.Magnitude plus Sky.DeltaM. dblT has six entries: CalcCurve takes the plotted span
		''' from dblT(4) to dblT(5), and DrawLine colours segments by where their time falls against
		''' dblT(0) to dblT(3).
		''' </summary>
		Public MAZ() As Double 'Defining Azimuths and Altitudes as Double instead of Long removes
		Public MAL() As Double ' the constraint of an integer number of radians per pixel, needed with Long.
	End Structure
	''' <summary>
	''' Each record is one primitive for frmGraph_Paint, which reads dblParameters by strType:
	''' String uses (0) a font scale times intFontSize and (1),(2) the text position; Line uses (0)
	''' pen width and (1),(2) to (3),(4) as endpoints; FillEllipse uses (1),(2) as top-left and
	''' (3),(4) as width and height; DrawArc uses (0) pen width, (1) to (4) the bounding rectangle,
	''' (5) the start and (6) the sweep angle in degrees.
	''' </summary>
	Public Structure MyDrawing
		'used to record paths to draw
		'and to redraw the graph when the form is painted
		Public strType As String
		''' <summary>
		''' Only String records use strContent; WritePath doesn't set it for the other types.
		''' </summary>
		Public strContent As String
		''' <summary>
		''' Paint reads alignment only for String records: l places the text at x, c centres it on x
		''' and r ends it at x, measured with the same font Paint draws with; any other value also
		''' places it at x.
		''' </summary>
		Public strAllignment As String 'l,  c  or r.
		''' <summary>
		''' Paint also maps Blue and Red; any other name is painted black.
		''' </summary>
		Public strColor As String 'black, gray or lightgray
		Public dblParameters() As Double 'array with number of double parameters depends on type
	End Structure
	''' <summary>
	''' Line widths are fractions of a length derived from the client size. In DrawLine a 600 by 400
	''' client gives Sqrt(240000) × 0.9 ≈ 440.9, so ThickLine yields a 3-pixel path and ThinLine
	''' 1.54, which CShort rounds to 2.
	''' </summary>
	Private Const ThinLine As Double = 0.0035
	Private Const VThinLine As Double = 0.00175
	Private Const ThickLine As Double = 0.007
	''' <summary>
	''' ObjSize and StarSize set, in DrawGraph, the room added at an edge for a one-point body: half
	''' the size times the geometric mean of plot width and height. DrawScale also adds ObjSize as a
	''' 0.1-minute nudge before truncating tick minutes.
	''' </summary>
	Private Const ObjSize As Double = 0.1 'of pic.ScaleWidth
	Private Const StarSize As Double = 0.02 'of pic.ScaleWidth
	''' <summary>
	''' Five percent of the client width is left on each side, so the plot area is 90 percent of the
	''' width; Paint fills that white rectangle.
	''' </summary>
	Private Const BorderWidth As Double = 5 'in percents 
	''' <summary>
	''' Both relative sizes multiply intFontSize: ScaleTextSize measures at 0.7 × intFontSize
	''' directly, and String records store LabelFontRelSize as their font scale.
	''' </summary>
	Private Const ScaleFontRelSize As Double = 0.7
	Private Const LabelFontRelSize As Double = 0.7
	'LabelFontRelSize is size of labels (and ticks) rel to scales
	Private intNPaths As Integer 'number of entries in udtPath
	''' <summary>
	''' Every appender increments intNPaths and then ReDim Preserves udtPath to that bound, so the
	''' upper bound of udtPath matches intNPaths; DrawScale gives back a reserved slot the same way
	''' when it drops a tick label. intNPaths is -1 when the list is empty.
	''' </summary>
	Private udtPath() As MyDrawing
	Private curDisp As Object
	''' <summary>
	''' Set during Load and Resize while udtPath is rebuilt; Paint then draws a wait message instead
	''' of replaying a half-filled list.
	''' </summary>
	Private blnIsCalculating As Boolean 'flag to avoid two calculations in same time
	''' <summary>
	''' Base font size in points for all text. Load and Resize take 5 percent of the height divided
	''' by 1.66 on wide clients and 5 percent of the width divided by 2.222 otherwise: an 800 by 400
	''' client is wide (800 &gt; 532), giving 400 × 0.05 / 1.66 ≈ 12.
	''' </summary>
	Private intFontSize As Integer 'font size, rel to smallest dimension of client area
	''' <summary>
	''' Five percent of the client width and height. DrawScale, DrawLine and the symbol routines add
	''' them to every recorded coordinate, so their layout can work from a (0,0) origin at the
	''' top-left corner of the white plot rectangle.
	''' </summary>
	Private intXOffset, intYOffset As Integer 'offset with respect to client area
	Private Const intEarly As Short = 30

	''' <summary>
	''' Graphs the probability of visibility of the body selected in frmMain.cboOption against time.
	''' It reads udtObj(bcv) after CalcCurve, which writes to the slot numbered by body name (Sun 0,
	''' Moon 1, planets, then stars from 7), so it relies on the combo index matching that
	''' numbering. It exits without drawing when the date conversion or Visibility reports no data.
	''' </summary>
	Friend Sub DrawProb(ByRef strHBody As String, Optional ByRef blnClear As Boolean = True, Optional ByRef dblYPosMin As Double = 0)
		'makes graph of probability of visibility for current day
		'strHBody is the body's name as cboOption shows it; TranslateHBody gives the internal name
		Dim blnExtended, bln24Hr, blnNoRise, blnEvening, blnInvisible, blnDATA As Boolean
		Dim Time As New clsHBody
		Dim localtime As New clsLocalTime
		Dim Sky As New clsSky
		Dim dblT5, dblYMax, dblYMin, dblXRangeMax, dblXRangeMin, dblAlt, dblMax, dblMin, dblYRangeMax, dblYRangeMin As Double
		Dim bcv, intStep, intTickLength, intXText, intYText As Short
		Dim lngFix As Integer
		' Indices 0 to 66 cover every body number CalcCurve can assign.
		Dim udtObj(66) As MyArray

		blnDATA = True
		bcv = frmMain.cboOption.SelectedIndex

		' Captions come from strTexts at key + intLanguage; the Sun and Moon get a different
		' leading text than other bodies.
		If strHBody = "Sun" Or strHBody = "Moon" Then Text = strTexts(1264 + intLanguage) & strHBody Else Text = strTexts(1266 + intLanguage) & strHBody
		'Record current Date and Time
		lngFix = frmDate.ToLngDate(dblDate + dblTime, blnDATA)
		' ToLngDate clears blnDATA when the current date and time can't be converted; nothing has
		' been recorded yet, so the form then paints only its background.
		If Not blnDATA Then Exit Sub

		' The arrays are sized before Visibility so it can fill the six dblT entries; CalcCurve
		' sizes dblT again and recomputes it.
		ReDim udtObj(bcv).dblT(5)
		ReDim udtObj(bcv).MAL(5)
		ReDim udtObj(bcv).MAZ(5)
		Time.Visibility(frmMain.TranslateHBody(strHBody), lngFix, blnEvening, dblAlt, udtObj(bcv).dblT, blnExtended, blnInvisible, dblT5, blnDATA, udtVisibilitySave(bcv).blnTopo, udtVisibilitySave(bcv).blnTopo, blnNoRise, (lngMoonCalcMode = 3), False)
		If Not blnDATA Then Exit Sub

		' Target and primary are the same slot here, so CalcCurve also sets blnEvening and chooses
		' intStep from the length of the path.
		Call CalcCurve(frmMain.TranslateHBody(strHBody), lngFix, udtObj, bcv, blnEvening, intStep)

		dblMin = MyMin(udtObj(bcv).MAL, udtObj(bcv).intN)
		dblMax = MyMax(udtObj(bcv).MAL, udtObj(bcv).intN)
		' Keeps the vertical range from being empty: a curve that stays at 0 percent gives dblMin
		' = dblMax = 0, and dblMax becomes 0.000001 so the divisions by dblMax - dblMin in
		' DrawScale and DrawLine have a non-zero divisor.
		If dblMax < dblMin + 0.00001 Then dblMax = dblMin + 0.000001
		dblYMin = MyMin(udtObj(bcv).MAZ, udtObj(bcv).intN)
		dblYMax = MyMax(udtObj(bcv).MAZ, udtObj(bcv).intN)

		'horizontal axis
		Call ScaleTextSize(dblYMin, dblYMax, intXText, intYText, strTexts(1270 + intLanguage))
		' The horizontal axis is measured first to reserve room below the plot: with client height
		' 400 and a label 20 pixels high, the tick is 10 and dblYRangeMax = 340 - 30 = 310.
		intTickLength = CShort(intYText / 2)
		dblYRangeMin = 0
		dblYRangeMax = ClientSize.Height * 0.85 - (intYText + intTickLength)
		'vertical axis
		Call ScaleTextSize(dblMin, dblMax, intXText, intYText, strTexts(1268 + intLanguage))
		' Measuring the vertical axis overwrites intXText, intYText and intTickLength, which the
		' later DrawScale and DrawLine calls use; dblXRangeMin leaves the widest tick text plus
		' one tick length left of the axis.
		intTickLength = CShort(intYText / 2)
		dblXRangeMin = intXText + intTickLength
		dblXRangeMax = ClientSize.Width * 0.9

		'draw vertical axis and label
		Call DrawScale(dblMin, dblMax, dblXRangeMin, dblYRangeMax, dblXRangeMin, 0, intTickLength, strTexts(1268 + intLanguage), 0, False, False, False)
		'draw horizontal axis and label
		Call DrawScale(dblYMin, dblYMax, dblXRangeMin, dblYRangeMax, dblXRangeMax, dblYRangeMax, intTickLength, strTexts(1270 + intLanguage), 0, False, False, True)

		' DrawLine is run with blnMode forced True so it plots every segment and spells the body's
		' name along the path; the flag is restored afterwards because udtGraph is shared with the
		' rest of the program.
		bln24Hr = udtGraph.blnMode
		udtGraph.blnMode = True

		Call DrawLine(udtObj(bcv).MAZ, udtObj(bcv).MAL, dblYMin, dblYMax, dblMin, dblMax, dblXRangeMin, dblXRangeMax, dblYRangeMin, dblYRangeMax, udtObj(bcv).intN, udtObj(bcv).dblT, "", blnEvening, intTickLength, intStep)
		udtGraph.blnMode = bln24Hr

	End Sub

	''' <summary>
	''' Plots the brightness curve of the selected body for the current evening: after CalcCurve in
	''' graph type 4 the vertical axis carries MAL and the horizontal axis MAZ, both on plain
	''' numeric scales. The caption is recorded before any calculation, so it stays even if
	''' CalcCurve stops early.
	''' </summary>
	Friend Sub LightCurve(ByRef strHBody As String)
		'makes curve of brightness of "body" (given by strHBody) for current evening
		'strHBody is the body's name as cboOption shows it; TranslateHBody gives the internal name
		Dim blnAverTimeSave, blnEvening, blnDATA As Boolean
		Dim Time As New clsHBody
		Dim localtime As New clsLocalTime
		Dim Sky As New clsSky
		Dim dblParameters() As Double
		Dim dblYMax, dblYMin, dblXRangeMax, dblXRangeMin, dblMax, dblMin, dblYRangeMax, dblYRangeMin As Double
		Dim intStep, intTickLength, intXText, intYText As Short
		Dim lngFix As Integer
		Dim udtObj(66) As MyArray

		If strHBody = "Sun" Or strHBody = "Moon" Then Text = strTexts(1272 + intLanguage) & strHBody Else Text = strTexts(1274 + intLanguage) & strHBody
		' Records a caption centred on half the client width at 90 percent of the height; the c
		' alignment is resolved in Paint by measuring the text.
		intNPaths = intNPaths + 1
		ReDim Preserve udtPath(intNPaths)

		ReDim dblParameters(2)
		dblParameters(0) = LabelFontRelSize
		dblParameters(1) = ClientSize.Width / 2
		dblParameters(2) = ClientSize.Height * 0.9
		WritePath(intNPaths, "String", "Black", strTexts(1276 + intLanguage), "c", dblParameters)

		'Record current Date and Time
		lngFix = frmDate.ToLngDate(dblDate + dblTime, blnDATA)

		' The combo index is passed as primary and then read back as the slot, with the same
		' reliance on index and body number matching as in DrawProb.
		Call CalcCurve(frmMain.TranslateHBody(strHBody), lngFix, udtObj, CShort(frmMain.cboOption.SelectedIndex), blnEvening, intStep)
		dblMin = MyMin(udtObj(frmMain.cboOption.SelectedIndex).MAL, udtObj(frmMain.cboOption.SelectedIndex).intN)
		dblMax = MyMax(udtObj(frmMain.cboOption.SelectedIndex).MAL, udtObj(frmMain.cboOption.SelectedIndex).intN)
		dblYMin = MyMin(udtObj(frmMain.cboOption.SelectedIndex).MAZ, udtObj(frmMain.cboOption.SelectedIndex).intN)
		dblYMax = MyMax(udtObj(frmMain.cboOption.SelectedIndex).MAZ, udtObj(frmMain.cboOption.SelectedIndex).intN)
		'horizontal axis
		Call ScaleTextSize(dblYMin, dblYMax, intXText, intYText, strTexts(1278 + intLanguage))
		intTickLength = CShort(intYText / 2)
		dblYRangeMin = 0
		dblYRangeMax = ClientSize.Height * 0.85 - (intYText + intTickLength)
		'vertical axis
		Call ScaleTextSize(dblMin, dblMax, intXText, intYText, strTexts(1280 + intLanguage))
		intTickLength = CShort(intYText / 2)
		dblXRangeMin = intXText + intTickLength
		dblXRangeMax = ClientSize.Width * 0.9

		Call DrawScale(dblMin, dblMax, dblXRangeMin, dblYRangeMax, dblXRangeMin, 0, intTickLength, strTexts(1280 + intLanguage), 0, False, False, False)
		' blnTimeScale stays False here because MAZ holds a sky-brightness logarithm rather than a
		' time.
		Call DrawScale(dblYMin, dblYMax, dblXRangeMin, dblYRangeMax, dblXRangeMax, dblYRangeMax, intTickLength, strTexts(1278 + intLanguage), 0, False, False, False)

		blnAverTimeSave = udtGraph.blnMode
		udtGraph.blnMode = True
		Call DrawLine(udtObj(frmMain.cboOption.SelectedIndex).MAZ, udtObj(frmMain.cboOption.SelectedIndex).MAL, dblYMin, dblYMax, dblMin, dblMax, dblXRangeMin, dblXRangeMax, dblYRangeMin, dblYRangeMax, udtObj(frmMain.cboOption.SelectedIndex).intN, udtObj(frmMain.cboOption.SelectedIndex).dblT, "", blnEvening, intTickLength, intStep)
		udtGraph.blnMode = blnAverTimeSave
	End Sub

	''' <summary>
	''' Draws body paths as altitude against azimuth for graph types 0 to 2. For the Moon it
	''' computes the Moon, then the Sun, and adds Mercury, Venus or Jupiter only when they pass
	''' closeness and phase tests against the Moon; for any other body it computes that body and, if
	''' it shows, the Sun. It then widens the axis ranges over slots 0 to 5 and records the scales
	''' and paths.
	''' </summary>
	Friend Sub DrawGraph(Optional ByRef blnClear As Boolean = True, Optional ByRef dblYPosMin As Double = 0)
		'makes graph of visibility of lunar crescent by altitude for current evening
		Dim blnEvening, blnDATA As Boolean
		Dim MyAngles As New clsMoon
		Dim Sun As New clsSun
		Dim Planet As New clsPlanet
		Dim Sky As New clsSky
		Dim Time As New clsHBody
		Dim SmallerLength As Double
		Dim dblSubtend(3) As Double
		Dim dblParameters() As Double
		Dim dblSB, SmallerAltitude, dblYMax, dblYMin, dblXMax, dblX0, dblMax, dblMin, dblYPosMax, dblYTop, dblHorizon As Double
		Dim intDeltaX, intDeltaY As Integer
		Dim intY, intStep, intTickLength, intXText, intYText, bcv As Short
		Dim lngFix As Integer
		Dim PS As HBody
		Dim udtObj(66) As MyArray
		Dim WS As WeatherNow
		Dim intBody, intPrimary As Integer

		blnDATA = True

		' Graph type 1 switches to the fixed-scale mode and every other type to graph mode; the
		' value stays in udtGraph after this method returns.
		If Not (lngGraphType = 1) Then udtGraph.blnMode = True Else udtGraph.blnMode = False

		intNPaths = intNPaths + 1
		ReDim Preserve udtPath(intNPaths)

		' Caption record at the bottom centre of the client area, with a different text for each
		' mode.
		ReDim dblParameters(2)
		dblParameters(0) = LabelFontRelSize
		dblParameters(1) = ClientSize.Width / 2
		dblParameters(2) = ClientSize.Height * 0.9

		If udtGraph.blnMode Then
			WritePath(intNPaths, "String", "Black", strTexts(1276 + intLanguage), "c", dblParameters)
		Else
			WritePath(intNPaths, "String", "Black", strTexts(1282 + intLanguage), "c", dblParameters)
		End If

		If frmMain.cboOption.Text = "Sun" Or frmMain.cboOption.Text = "Moon" Then Text = strTexts(1284 + intLanguage) & frmMain.cboOption.Text Else Text = strTexts(1286 + intLanguage) & frmMain.cboOption.Text
		lngFix = frmDate.ToLngDate(dblDate + dblTime, blnDATA)
		If Not blnDATA Then Exit Sub

		'only if evening sight is meaningful
		blnEvening = Time.EveningSight("Moon", lngFix, blnDATA)
		' blnEvening starts from EveningSight; the first CalcCurve call whose target is the
		' primary body replaces it.
		If Not blnDATA Then Exit Sub

		If frmMain.TranslateHBody(frmMain.cboOption.Text) = "Moon" Then
			' The Moon goes first because CalcCurve derives the Sun and planet spans from the
			' primary's dblT values and only computes them while the primary's intN is above -1.
			Call CalcCurve("Moon", lngFix, udtObj, 1, blnEvening, intStep) 'calculates visibility of moon
			If udtObj(1).intN > -1 Then
				Call CalcCurve("Sun", lngFix, udtObj, 1, blnEvening, intStep) 'calculates position of sun
				intBody = 2
				intY = 0
				' Start of the Moon's path rounded up to the next whole minute: a dblT(4) at
				' minute 1080.3 becomes 1081/1440 of a day, and one exactly at minute 1080 also
				' moves to 1081.
				dblSB = Int(udtObj(1).dblT(4) * 1440 + 1) / 1440
				' Mercury's position at dblSB is compared with the Moon's first sample: the ElseIf
				' below computes the cosine of the angle between them by the spherical law of
				' cosines on altitude and azimuth, and drops Mercury when that cosine is below
				' 0.766 or Mercury is no higher than that Moon sample.
				Call Time.TrueHBody("Mercury", dblSB, PS, blnDATA)
				If Not blnDATA Then Exit Sub
				If udtObj(1).intN < 0 Then
					udtObj(intBody).intN = -1
				ElseIf sinD(udtObj(1).MAL(intY)) * sinD(PS.AltRefr) + cosD(udtObj(1).MAL(intY)) * cosD(PS.AltRefr) * cosD(udtObj(1).MAZ(intY) - PS.AzTopo) < 0.766 Or PS.AltRefr <= udtObj(1).MAL(intY) Then 'Not visible in Sun's glare
					udtObj(intBody).intN = -1
				Else 'Sun more than 40 arc degrees from Mercury
					Call Time.TrueHBody("Moon", dblSB, PS, blnDATA)
					If Not blnDATA Then Exit Sub
					' When the angular test passes, Mercury is plotted only if the Moon's phase at
					' dblSB is at most 0.025; Venus and Jupiter use 0.05 and 0.035.
					If PS.Phase > 0.025 Then
						udtObj(intBody).intN = -1
					Else
						'draw line of Mercury not in Sun's glare
						Call CalcCurve("Mercury", lngFix, udtObj, 1, blnEvening, intStep)
					End If
				End If

				intBody = 3
				intY = 0
				dblSB = Int(udtObj(1).dblT(4) * 1440 + 1) / 1440
				Call Time.TrueHBody("Venus", dblSB, PS, blnDATA)
				If Not blnDATA Then Exit Sub
				If udtObj(1).intN < 0 Then
					udtObj(intBody).intN = -1
				ElseIf sinD(udtObj(1).MAL(intY)) * sinD(PS.AltRefr) + cosD(udtObj(1).MAL(intY)) * cosD(PS.AltRefr) * cosD(udtObj(1).MAZ(intY) - PS.AzTopo) < 0.766 Or PS.AltRefr <= udtObj(1).MAL(intY) - 5 Then 'Not visible in Sun's glare
					' Venus has a looser height test: it is kept when its altitude exceeds the
					' Moon's first altitude minus 5 degrees.
					udtObj(intBody).intN = -1
				Else
					Call Time.TrueHBody("Moon", dblSB, PS, blnDATA)
					If Not blnDATA Then Exit Sub
					If PS.Phase > 0.05 Then
						udtObj(intBody).intN = -1
					Else
						'draw line of Venus not in Sun's glare
						Call CalcCurve("Venus", lngFix, udtObj, 1, blnEvening, intStep)
					End If
				End If

				' Mars (slot 4) is not computed in the Moon graph.
				udtObj(4).intN = -1
				intBody = 5
				intY = 0
				dblSB = Int(udtObj(1).dblT(4) * 1440 + 1) / 1440
				Call Time.TrueHBody("Jupiter", dblSB, PS, blnDATA)
				If Not blnDATA Then Exit Sub
				If udtObj(1).intN < 0 Then
					udtObj(intBody).intN = -1
				ElseIf sinD(udtObj(1).MAL(intY)) * sinD(PS.AltRefr) + cosD(udtObj(1).MAL(intY)) * cosD(PS.AltRefr) * cosD(udtObj(1).MAZ(intY) - PS.AzTopo) < 0.766 Or PS.AltRefr <= udtObj(1).MAL(intY) Then 'Not visible in Sun's glare
					udtObj(intBody).intN = -1
				Else
					Call Time.TrueHBody("Moon", dblSB, PS, blnDATA)
					If Not blnDATA Then Exit Sub
					If PS.Phase > 0.035 Then
						udtObj(intBody).intN = -1
					Else
						'draw line of Jupiter not in Sun's glare
						Call CalcCurve("Jupiter", lngFix, udtObj, 1, blnEvening, intStep)
					End If
				End If
			End If

			' Slots left at the structure default have intN = 0 and no arrays, and the drawing
			' loop below draws every slot with intN >= 0, so unused slots must be set to -1.
			For intY = 6 To 66
				udtObj(intY).intN = -1
			Next intY
		Else
			For intY = 0 To 66
				udtObj(intY).intN = -1
			Next intY
			Call CalcCurve(frmMain.TranslateHBody(frmMain.cboOption.Text), lngFix, udtObj, CShort(frmMain.cboOption.SelectedIndex), blnEvening, intStep)
			' The Sun is added with the selected body as primary, so its span follows that body's
			' dblT values; it is skipped when the body doesn't show or is the Sun itself.
			If udtObj(frmMain.cboOption.SelectedIndex).intN > -1 And Not (frmMain.cboOption.Text = "Sun") Then
				'plot Sun line if body shows
				udtObj(0).intN = 0
				Call CalcCurve("Sun", lngFix, udtObj, CShort(frmMain.cboOption.SelectedIndex), blnEvening, intStep)
			End If
		End If

		' When the primary has no path, only the caption and any message CalcCurve recorded
		' remain.
		If udtObj(frmMain.cboOption.SelectedIndex).intN > -1 Then

			' record max and min of drawn paths
			intPrimary = frmMain.cboOption.SelectedIndex
			dblMin = MyMin(udtObj(intPrimary).MAL, udtObj(intPrimary).intN)
			dblMax = MyMax(udtObj(intPrimary).MAL, udtObj(intPrimary).intN)
			dblYMin = MyMin(udtObj(intPrimary).MAZ, udtObj(intPrimary).intN)
			dblYMax = MyMax(udtObj(intPrimary).MAZ, udtObj(intPrimary).intN)

			For intY = 0 To 3
				dblSubtend(intY) = 0 'dot size
			Next intY

			' Plot size in pixels: a 600 by 400 client gives intDeltaX = 540, intDeltaY = 340 and
			' SmallerLength = Sqrt(183600) ≈ 428.5, the base for the edge margins.
			intDeltaX = CInt(ClientSize.Width * (1 - 2 * BorderWidth / 100))
			intDeltaY = CInt(ClientSize.Height * 0.85)
			SmallerLength = Math.Sqrt(intDeltaX * intDeltaY)
			' Widens the ranges over the Sun, Moon and slots 2 to 5; star slots don't affect the
			' scales. Whenever a body sets a new extreme, dblSubtend records a pixel margin for
			' that edge: index 0 top, 1 right, 3 left; index 2 stays 0.
			For intY = 0 To 5
				bcv = intY
				If udtObj(bcv).intN > -1 Then
					dblSB = MyMin(udtObj(bcv).MAL, udtObj(bcv).intN)
					If dblSB < dblMin Then dblMin = dblSB 'Scale min
					dblSB = MyMax(udtObj(bcv).MAL, udtObj(bcv).intN)
					If dblSB > dblMax Then
						dblMax = dblSB 'Scale max
						dblSubtend(0) = ThinLine * SmallerLength / 2
					End If
					dblSB = MyMin(udtObj(bcv).MAZ, udtObj(bcv).intN)
					If dblSB < dblYMin Then
						dblYMin = dblSB 'Scale min
						dblSubtend(3) = ThinLine * SmallerLength / 2
					End If
					dblSB = MyMax(udtObj(bcv).MAZ, udtObj(bcv).intN)
					If dblSB > dblYMax Then
						dblYMax = dblSB 'Scale max
						dblSubtend(1) = ThinLine * SmallerLength / 2
					End If
				Else
					If udtObj(bcv).intN = 0 Then 'Only one datum
						If udtObj(bcv).MAL(0) < dblMin Then dblMin = udtObj(bcv).MAL(0)
						If udtObj(bcv).MAL(0) > dblMax Then
							dblMax = udtObj(bcv).MAL(0)
							If intY = 1 Then
								dblSubtend(0) = ObjSize * SmallerLength / 2
							Else
								dblSubtend(0) = StarSize * SmallerLength / 2
							End If
						End If
						If udtObj(bcv).MAZ(0) < dblYMin Then
							dblYMin = udtObj(bcv).MAZ(0)
							If intY = 1 Then
								dblSubtend(3) = ObjSize * SmallerLength / 2
							Else
								dblSubtend(3) = StarSize * SmallerLength / 2
							End If
						End If
						If udtObj(bcv).MAZ(0) > dblYMax Then
							dblYMax = udtObj(bcv).MAZ(0)
							If intY = 1 Then
								dblSubtend(1) = ObjSize * SmallerLength / 2
							Else
								dblSubtend(1) = StarSize * SmallerLength / 2
							End If
						End If
					End If
				End If
			Next intY

			'Add room on both sides of the horizontal axis
			dblYMin = dblYMin - dblSubtend(3) * (dblYMax - dblYMin + (dblSubtend(1) + dblSubtend(3)) / intDeltaX) / intDeltaX
			' With the line above, converts the pixel margins to azimuth units at the current
			' degrees per pixel, counting the margins in the width: for azimuths 250 to 270, 540
			' pixels and 0.75-pixel margins, dblYMin drops by 0.75 × (20 + 1.5/540) / 540 ≈ 0.028
			' degree. dblYMax is computed from the already lowered dblYMin.
			dblYMax = dblYMax + dblSubtend(1) * (dblYMax - dblYMin + (dblSubtend(1) + dblSubtend(3)) / intDeltaX) / intDeltaX
			' Preserving the aspect ratio pads the axis with fewer degrees per pixel until both
			' match. For 20 degrees over 540 pixels across and 10 degrees over 340 down, across is
			' coarser, so dblSB = (20 × 340 / 540 − 10) / 2 ≈ 1.30 degrees of altitude is added on
			' each side in total.
			If lngPlotMode = 2 Then 'Preserve aspect ratio
				If (dblYMax - dblYMin) / intDeltaX < (dblMax - dblMin) / intDeltaY Then
					dblSB = ((dblMax - dblMin) * intDeltaX / intDeltaY - (dblYMax - dblYMin)) / 2
					dblYMax = dblYMax + dblSB
					dblYMin = dblYMin - dblSB
				Else
					dblSB = ((dblYMax - dblYMin) * intDeltaY / intDeltaX - (dblMax - dblMin)) / 2
					frmWeather.GetWeatherNow(dblSB, WS, blnDATA)
					If Not blnDATA Then Exit Sub
					dblHorizon = Sky.SeaLevelHorizon(WS, blnDATA)
					SmallerAltitude = Time.Refract(dblHorizon, True, WS, True, blnDATA)
					If Not blnDATA Then Exit Sub
					' The vertical padding of 2 × dblSB is placed so the bottom doesn't drop below
					' SmallerAltitude, the sea-level horizon after Time.Refract: if dblMin is
					' already below it, all padding goes on top; if padding would cross it, dblMin
					' is set to it and the rest goes on top; otherwise it is split evenly. With
					' dblMin 2, horizon −0.5 and dblSB 3, dblMin becomes −0.5 and dblMax rises by
					' 3.5, still 6 in total.
					If dblMin < SmallerAltitude Then 'body above horizon
						dblMax = dblMax + (2 * dblSB)
					ElseIf dblMin - dblSB < SmallerAltitude Then 'body may be below horizon
						dblMax = dblMax + (2 * dblSB) - dblMin + SmallerAltitude
						dblMin = SmallerAltitude
					Else
						dblMax = dblMax + dblSB
						dblMin = dblMin - dblSB
					End If
				End If
			End If
			'Vertical added space for text
			If intDeltaY > 0 Then dblMax = dblMax + dblSubtend(0) * (dblMax - dblMin + (dblSubtend(0) + dblSubtend(2)) / intDeltaY) / intDeltaY

			'horizontal axis
			Call ScaleTextSize(dblYMin, dblYMax, intXText, intYText, strTexts(1288 + intLanguage))
			intTickLength = CShort(intYText / 2)

			dblYTop = dblYPosMin
			' Bottom of the plot in pixels, leaving room for horizontal tick labels and ticks;
			' dblYTop, the top, comes from dblYPosMin. Before this, dblMax was raised by the top
			' margin dblSubtend(0) converted to altitude units, as done for azimuth.
			dblYPosMax = intDeltaY - (intYText + intTickLength)

			If udtGraph.blnMode Then
				'vertical axis
				Call ScaleTextSize(dblMin, dblMax, intXText, intYText, strTexts(1290 + intLanguage))
				intTickLength = CShort(intYText / 2)
				' In graph mode the vertical axis sits right of its widest tick text; the other
				' mode has no vertical scale and its origin is set below.
				dblX0 = intXText + intTickLength
			Else
				dblX0 = 0
			End If
			dblXMax = intDeltaX
			If udtGraph.blnMode Then
				Call DrawScale(dblMin, dblMax, dblX0, dblYPosMax, dblX0, dblYTop, intTickLength, strTexts(1290 + intLanguage), dblYPosMin, False, False, False)
			End If

			If Not udtGraph.blnMode Then
				' Fixed-scale mode: pad azimuths by 4 degrees, make sure 270 (evening) or 90
				' (morning) is in range, and map 15 pixels per degree from a 30-pixel origin.
				' Azimuths 262 to 268 in the evening become 258 to 272, so dblXMax = 30 + 14 × 15
				' = 240. dblYPosMax is computed from dblMin before dblMin is set to 0.
				dblYMin = dblYMin - 4 ' Line up grid
				dblYMax = dblYMax + 4
				If blnEvening Then
					If dblYMin > 270 Then dblYMin = 270 ' and westerly line at 270 degrees
					If dblYMax < 270 Then dblYMax = 270
				Else
					If dblYMin > 90 Then dblYMin = 90 ' and easterly line at 90 degrees
					If dblYMax < 90 Then dblYMax = 90
				End If
				dblX0 = 30
				dblXMax = 30 + (dblYMax - dblYMin) * 15
				dblYTop = 30
				dblYPosMax = 30 + (dblMax - dblMin) * 15
				dblMin = 0 ' Lock vertical scale to zero
			End If
			' In fixed-scale mode blnFixStep gives ticks every 10 degrees; tick labels pass
			' through FracCirc in both modes.
			Call DrawScale(dblYMin, dblYMax, dblX0, dblYPosMax, dblXMax, dblYPosMax, intTickLength, strTexts(1288 + intLanguage), dblYPosMin, Not udtGraph.blnMode, True, False)

			' Each filled slot is drawn with its combo item, after TranslateHBody, as its label;
			' slots 0 to 5 are recorded a second time just below with fixed names.
			For intY = 0 To 65
				If udtObj(intY).intN >= 0 Then
					Call DrawLine(udtObj(intY).MAZ, udtObj(intY).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(intY).intN, udtObj(intY).dblT, frmMain.TranslateHBody(VB6.GetItemString(frmMain.cboOption, intY)), blnEvening, intTickLength, intStep)
				End If
			Next intY

			If udtObj(0).intN >= 0 Then DrawLine(udtObj(0).MAZ, udtObj(0).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(0).intN, udtObj(0).dblT, "Sun", blnEvening, intTickLength, intStep)
			If udtObj(1).intN >= 0 Then DrawLine(udtObj(1).MAZ, udtObj(1).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(1).intN, udtObj(1).dblT, "Moon", blnEvening, intTickLength, intStep)
			If udtObj(2).intN >= 0 Then DrawLine(udtObj(2).MAZ, udtObj(2).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(2).intN, udtObj(2).dblT, "Mercury", blnEvening, intTickLength, intStep)
			If udtObj(3).intN >= 0 Then DrawLine(udtObj(3).MAZ, udtObj(3).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(3).intN, udtObj(3).dblT, "Venus", blnEvening, intTickLength, intStep)
			If udtObj(4).intN >= 0 Then DrawLine(udtObj(4).MAZ, udtObj(4).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(4).intN, udtObj(4).dblT, "Mars", blnEvening, intTickLength, intStep)
			If udtObj(5).intN >= 0 Then DrawLine(udtObj(5).MAZ, udtObj(5).MAL, dblYMin, dblYMax, dblMin, dblMax, dblX0, dblXMax, dblYTop, dblYPosMax, udtObj(5).intN, udtObj(5).dblT, "Jupiter", blnEvening, intTickLength, intStep)
			' Stores in udtGraph whether Mercury, Venus and Jupiter got a path; this form doesn't
			' read these flags back.
			udtGraph.blnMercury = udtObj(2).intN >= 0
			udtGraph.blnVenus = udtObj(3).intN >= 0
			udtGraph.blnJupiter = udtObj(5).intN >= 0
		End If
	End Sub

	''' <summary>
	''' Fills slot intPath, which the caller must already have added with ReDim Preserve. Parameters
	''' are copied element by element, so callers can reuse or resize their own array afterwards;
	''' the count copied depends on strType (3, 5, 5 or 7). An unknown type gets only its type and
	''' colour, and Paint skips it.
	''' </summary>
	Friend Sub WritePath(ByVal intPath As Integer, ByVal strType As String, ByVal strColor As String, ByVal strContent As String, ByVal strAllignment As String, ByVal dblParameters() As Double)

		With udtPath(intPath)
			.strType = strType
			.strColor = strColor
			Select Case strType
				Case "String"
					.strAllignment = strAllignment
					.strContent = strContent
					ReDim .dblParameters(2)
					.dblParameters(0) = dblParameters(0)
					.dblParameters(1) = dblParameters(1)
					.dblParameters(2) = dblParameters(2)

				Case "Line"
					.strAllignment = strAllignment
					ReDim .dblParameters(4)
					.dblParameters(0) = dblParameters(0)
					.dblParameters(1) = dblParameters(1)
					.dblParameters(3) = dblParameters(3)
					.dblParameters(2) = dblParameters(2)
					.dblParameters(4) = dblParameters(4)
				Case "FillEllipse"
					.strAllignment = strAllignment
					ReDim .dblParameters(4)
					.dblParameters(0) = dblParameters(0)
					.dblParameters(1) = dblParameters(1)
					.dblParameters(3) = dblParameters(3)
					.dblParameters(2) = dblParameters(2)
					.dblParameters(4) = dblParameters(4)

				Case "DrawArc"
					.strAllignment = strAllignment
					ReDim .dblParameters(6)
					.dblParameters(0) = dblParameters(0)
					.dblParameters(1) = dblParameters(1)
					.dblParameters(2) = dblParameters(2)
					.dblParameters(3) = dblParameters(3)
					.dblParameters(4) = dblParameters(4)
					.dblParameters(5) = dblParameters(5)
					.dblParameters(6) = dblParameters(6)
			End Select
		End With

	End Sub

	''' <summary>
	''' Records one body's path: segments between samples, possibly a symbol, time ticks with
	''' labels, and the name spread along the path. Data maps to pixels linearly with y inverted:
	''' azimuth 265 on 260–270 over pixels 30–240 gives x = 0.5 × 210 + 30 = 135, and altitude 5 on
	''' 0–10 over pixels 30–180 gives y = (1 − 0.5) × 150 + 30 = 105. blnNew carries the evening
	''' flag.
	''' </summary>
	Private Sub DrawLine(ByRef dblX() As Double, ByRef dblY() As Double, ByRef dblXMin As Double, ByRef dblXMax As Double, ByRef dblYMin As Double, ByRef dblYMax As Double, ByRef dblXRangeMin As Double, ByRef dblXRangeMax As Double, ByRef dblYRangeMin As Double, ByRef dblYRangeMax As Double, ByRef intN As Short, ByRef dblT() As Double, ByRef strLabel2 As String, ByRef blnNew As Boolean, ByRef intTickLength As Short, ByRef intStep As Short)
		'draws the path of a body, with its symbol, time ticks and label
		Dim blnDT As Boolean
		Dim dblAlt, dblAngle, dblAz, dblSubtend As Double
		Dim udtTimeValue As Mytime
		Dim localtime As New clsLocalTime
		Dim Sun As New clsSun
		Dim Planet As New clsPlanet
		Dim MyAngles As New clsMoon
		Dim dblX2, dblY2, SmallerLength, dblDistance As Double
		Dim dblParameters() As Double
		Dim objTime As Double
		Dim intLineWidth, intXX, intIndex As Short
		Dim siz As SizeF
		Dim sngX1, sngX2, sngY1, sngY2 As Single
		Dim strColor, strLabel, strTime As String

		'Translate labels only for English version
		If intLanguage = 0 Then
			strLabel = strLabel2
		Else
			Select Case strLabel2
				Case "Sun"
					strLabel = "שמש"
				Case "Moon"
					strLabel = "חרי"
				Case "Mercury"
					strLabel = "המח בכוכ"
				Case "Venus"
					strLabel = "הגונ"
				Case "Jupiter"
					strLabel = "קדצ"
				Case Else
					strLabel = strLabel2
			End Select
		End If

		SmallerLength = Math.Sqrt(ClientSize.Width * ClientSize.Height) * 0.9
		intLineWidth = CShort(ThickLine * SmallerLength)

		' And binds tighter than Or, so a symbol is drawn for a one-point body, or in fixed-scale
		' mode for a Moon path with intN >= 0. The width then uses a fixed length of 450,
		' ThickLine × 450 = 3.15, so symbol lines are 3 pixels whatever the window size.
		If intN = 0 Or Not udtGraph.blnMode And strLabel2 = "Moon" And intN >= 0 Then
			SmallerLength = 450
			intLineWidth = CShort(ThickLine * SmallerLength)

			' The Sun's half disc sits on the bottom edge of the plot at its azimuth, whatever its
			' altitude.
			If strLabel2 = "Sun" Then
				dblX2 = (dblX(0) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin
				If dblYMax = dblYMin Then
					dblY2 = dblYRangeMax
				Else
					dblY2 = dblYRangeMax
				End If
				Call DrawHalfSun(75, dblX2, dblY2, intLineWidth)

			ElseIf strLabel2 <> "Moon" Then
				'Add small symbol (dot) for planet or star.
				dblX2 = (dblX(0) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin
				dblY2 = (1 - (dblY(0) - dblYMin) / (dblYMax - dblYMin)) * (dblYRangeMax - dblYRangeMin) + dblYRangeMin
				Call DrawStar(15, dblX2, dblY2)
			Else 'Draw new or old Moon
				' Evening (blnNew) puts the crescent at the first sample and takes the lit-limb
				' angles from BrightLimb at dblT(4); morning uses the last sample and dblT(5).
				If blnNew Then
					dblX2 = (dblX(0) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin
					dblY2 = (1 - (dblY(0) - dblYMin) / (dblYMax - dblYMin)) * (dblYRangeMax - dblYRangeMin) + dblYRangeMin
					MyAngles.BrightLimb(dblT(4), dblAngle, dblSubtend, dblAlt, dblAz, True, True)
					Call DrawMoon(37.5, dblAngle, dblSubtend, dblX2, dblY2, intLineWidth)
				Else 'Draw Old Moon
					dblX2 = (dblX(intN) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin
					dblY2 = (1 - (dblY(intN) - dblYMin) / (dblYMax - dblYMin)) * (dblYRangeMax - dblYRangeMin) + dblYRangeMin
					MyAngles.BrightLimb(dblT(5), dblAngle, dblSubtend, dblAlt, dblAz, True, True)
					Call DrawMoon(37.5, dblAngle, dblSubtend, dblX2, dblY2, intLineWidth)
				End If
			End If
		End If

		'draw a line from each point to the next
		If intN > 0 Then
			' A 0-pixel width from CShort on a small window is raised to 1.
			If intLineWidth < 1 Then intLineWidth = 1

			For intXX = 1 To intN
				' Time of point intXX, matching how CalcCurve timed its samples: dblT(4) is
				' floored to a multiple of intStep minutes and (intXX + 1) steps are added. At
				' minute 1083.4 with a 3-minute step the base is 1083, so point 1 is at minute
				' 1089.
				objTime = (Int(dblT(4) * 1440 / intStep) * intStep + (intXX + 1) * intStep) / 1440

				' Graph mode draws every segment; fixed-scale mode only those strictly between
				' dblT(0) and dblT(3).
				If udtGraph.blnMode Or objTime > dblT(0) And objTime < dblT(3) Then

					strColor = "Black"

					' Colours for graph types 0, 2 and 4: red outside dblT(0)–dblT(3), blue
					' between that and the inner span dblT(1)–dblT(2) in graph mode, black inside.
					' Types 1 and 3 stay black.
					If objTime < dblT(0) Or objTime > dblT(3) Then
						If lngGraphType = 0 Or lngGraphType = 2 Or lngGraphType = 4 Then
							strColor = "Red"
						End If

					ElseIf objTime < dblT(1) Or objTime > dblT(2) Then
						If udtGraph.blnMode Then
							If lngGraphType = 0 Or lngGraphType = 2 Or lngGraphType = 4 Then
								strColor = "Blue"
							End If
						Else
							If lngGraphType = 0 Or lngGraphType = 2 Or lngGraphType = 4 Then
								strColor = "Black"
							End If
						End If
					Else
						strColor = "Black"
					End If

					' Endpoints are converted to Single pixels here; the offsets are added when
					' the record is written.
					sngX1 = CSng((dblX(intXX - 1) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin)
					sngY1 = CSng((1 - (dblY(intXX - 1) - dblYMin) / (dblYMax - dblYMin)) * (dblYRangeMax - dblYRangeMin) + dblYRangeMin)
					sngX2 = CSng((dblX(intXX) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin)
					sngY2 = CSng((1 - (dblY(intXX) - dblYMin) / (dblYMax - dblYMin)) * (dblYRangeMax - dblYRangeMin) + dblYRangeMin)
					'draw a solid line through the current visibility
					If lngGraphType = 3 Or (intXX Mod 2 = 0 And objTime >= dblT(0) And objTime <= dblT(3) Or objTime > dblT(1) And objTime < dblT(2)) Then

						' Type 3 always gets solid lines. Otherwise And binds first: a segment is
						' solid inside dblT(1)–dblT(2), or when intXX is even and inside
						' dblT(0)–dblT(3). Odd segments between the two spans match neither branch
						' and are left out, which makes a dashed line; outside dblT(0)–dblT(3)
						' only a short stub is written, giving dots.
						intNPaths = intNPaths + 1
						ReDim Preserve udtPath(intNPaths)
						ReDim dblParameters(4)
						dblParameters(0) = intLineWidth
						dblParameters(1) = sngX1 + intXOffset
						dblParameters(2) = sngY1 + intYOffset
						dblParameters(3) = sngX2 + intXOffset
						dblParameters(4) = sngY2 + intYOffset
						Call WritePath(intNPaths, "Line", strColor, "", "l", dblParameters)

					ElseIf objTime < dblT(0) Or objTime > dblT(3) Then
						' dashed line outside the visibility period
						intNPaths = intNPaths + 1
						ReDim Preserve udtPath(intNPaths)
						ReDim dblParameters(4)
						dblParameters(0) = intLineWidth
						dblParameters(1) = sngX1 + intXOffset
						dblParameters(2) = sngY1 + intYOffset
						' Zero-length segment: the stub collapses to a point, avoiding a division
						' by zero.
						If Square(sngX2 - sngX1) + Square(sngY2 - sngY1) = 0 Then
							dblParameters(3) = sngX1 + intXOffset
							dblParameters(4) = sngY1 + intYOffset
						Else
							' Stub of length intLineWidth along the segment: width 3 on a segment
							' from (0,0) to (6,8), length 10, ends at (1.8, 2.4).
							dblParameters(3) = sngX1 + intLineWidth * (sngX2 - sngX1) / Math.Sqrt(Square(sngX2 - sngX1) + Square(sngY2 - sngY1)) + intXOffset
							dblParameters(4) = sngY1 + intLineWidth * (sngY2 - sngY1) / Math.Sqrt(Square(sngX2 - sngX1) + Square(sngY2 - sngY1)) + intYOffset
						End If
						Call WritePath(intNPaths, "Line", strColor, "", "l", dblParameters)
					End If

					'draw ticks every 10 steps and mark time at each tick
					If MyMod(objTime * 1440, 10 * intStep) = 0 And udtGraph.blnMode And Not (lngGraphType = 3) Then
						' Ticks fall on times where MyMod of the minute count by 10 × intStep is
						' 0, only in graph mode and never in type 3.
						dblDistance = Math.Sqrt(Square(sngX2 - sngX1) + Square(sngY2 - sngY1))
						intNPaths = intNPaths + 1
						ReDim Preserve udtPath(intNPaths)
						ReDim dblParameters(4)
						dblParameters(0) = intLineWidth
						dblParameters(1) = sngX1 + intXOffset
						dblParameters(2) = sngY1 + intYOffset
						' The tick is the segment direction turned a quarter turn and scaled to
						' intTickLength: direction (10,0) with length 8 gives (0,−8), upward on
						' screen, for north latitudes, and the opposite side for south.
						If udtLocation.dblLatitude >= 0 Then ' North latitude
							If dblDistance > 0 Then
								dblParameters(3) = sngX1 + (sngY2 - sngY1) * intTickLength / dblDistance + intXOffset
								dblParameters(4) = sngY1 - (sngX2 - sngX1) * intTickLength / dblDistance + intYOffset
							Else
								dblParameters(3) = sngX1 + intXOffset
								dblParameters(4) = sngY1 + intYOffset
							End If
						Else ' South latitude
							If dblDistance > 0 Then
								dblParameters(3) = sngX1 - (sngY2 - sngY1) * intTickLength / dblDistance + intXOffset
								dblParameters(4) = sngY1 + (sngX2 - sngX1) * intTickLength / dblDistance + intYOffset
							Else
								dblParameters(3) = sngX1 + intXOffset
								dblParameters(4) = sngY1 + intYOffset
							End If
						End If
						dblX2 = dblParameters(3)
						dblY2 = dblParameters(4)
						Call WritePath(intNPaths, "Line", strColor, "", "l", dblParameters)
						If udtGraph.blnMode Then
							' The tick time is shifted by 0.00048 day, about 0.69 minute, before
							' conversion to local time; only hours and minutes are shown.
							localtime.ToLocal(objTime + 0.00048, udtTimeValue, blnDT)
							strTime = CInt(udtTimeValue.udtDms.intDegreesHours) & ":" & VB6.Format(udtTimeValue.udtDms.intMinutes, "00")

							intNPaths = intNPaths + 1
							ReDim Preserve udtPath(intNPaths)
							ReDim dblParameters(2)
							dblParameters(0) = LabelFontRelSize
							' The time label ends above the tick's end; for the old Moon in the
							' north or the new Moon in the south it is moved left by its own
							' width.
							siz = TextSize(strTime, CInt(intFontSize * LabelFontRelSize))
							dblParameters(2) = dblY2 - siz.Height
							If Not blnNew And udtLocation.dblLatitude >= 0 Or blnNew And udtLocation.dblLatitude < 0 Then dblX2 = dblX2 - siz.Width
							dblParameters(1) = dblX2
							Call WritePath(intNPaths, "String", strColor, strTime, "l", dblParameters)
						End If
					End If
				End If
			Next intXX

			strColor = "Black"
			intLineWidth = CShort(ThinLine * SmallerLength)
			If intLineWidth < 1 Then intLineWidth = 1
			If udtGraph.blnMode Then
				'write the label of the body along its path
				For intXX = 1 To Len(strLabel)
					' Letter k of an L-letter name goes at sample intN × k / (L + 1) − 1, clamped
					' to 0: for intN 40 and a 4-letter name, samples 7, 15, 23 and 31. South of
					' the equator the letters are written in reverse order at the same points.
					intIndex = CShort((intN * intXX) / (Len(strLabel) + 1) - 1)
					If intIndex < 0 Then intIndex = 0
					dblX2 = (dblX(intIndex) - dblXMin) / (dblXMax - dblXMin) * (dblXRangeMax - dblXRangeMin) + dblXRangeMin
					If blnNew Then
						' In the evening each letter is shifted left by its own width.
						dblX2 = dblX2 - TextSize(Mid(strLabel, intXX, 1), CInt(intFontSize * LabelFontRelSize)).Width
					End If
					dblY2 = (1 - (dblY(intIndex) - dblYMin) / (dblYMax - dblYMin)) * (dblYRangeMax - dblYRangeMin) + dblYRangeMin
					intNPaths = intNPaths + 1
					ReDim Preserve udtPath(intNPaths)
					ReDim dblParameters(2)
					dblParameters(0) = LabelFontRelSize
					dblParameters(1) = dblX2 + intXOffset
					dblParameters(2) = dblY2 + intYOffset
					If udtLocation.dblLatitude >= 0 Then
						WritePath(intNPaths, "String", strColor, Mid(strLabel, intXX, 1), "l", dblParameters)
					Else
						WritePath(intNPaths, "String", strColor, Mid(strLabel, Len(strLabel) - intXX + 1, 1), "l", dblParameters)
					End If
				Next intXX
			End If
		End If
	End Sub

	''' <summary>
	''' Records an axis from (sngXmin, sngYMin) to (sngXMax, sngYMax), ticks, tick labels, the axis
	''' label and, in graph mode, grid lines. A value v sits at the fraction (v − dblMin) / (dblMax
	''' − dblMin) along the segment, so callers pass the bottom end as sngYMin to make vertical
	''' scales rise upward.
	''' </summary>
	Private Sub DrawScale(ByRef dblMin As Double, ByRef dblMax As Double, ByRef sngXmin As Double, ByRef sngYMin As Double, ByRef sngXMax As Double, ByRef sngYMax As Double, ByRef intTickLength As Short, ByRef strLabel As String, ByRef dblYPosMin As Double, Optional ByRef blnFixStep As Boolean = False, Optional ByRef blnFracCirC As Boolean = False, Optional ByRef blnTimeScale As Boolean = False)
		'draws a scale from (sngXmin, sngYMin) to (sngXMax, sngYMax) for the values dblMin to dblMax
		'with tick marks, tick labels and the scale's label strLabel
		'blnFixStep sets a fixed step of 10 between the ticks
		'blnTimeScale labels the ticks with the time of day
		'in graph mode grid lines are drawn at each whole value
		Dim blnDT As Boolean
		Dim dblHours As Double
		Dim intExponent As Short
		Dim udtDateValue As MyDate
		Dim udtTimeValue As Mytime
		Dim blnXY As Boolean
		Dim dblSaveDate, NN As Double
		Dim dblParameters() As Double
		Dim dblRange, dblStep, dblSB, dblTickTime, dblEndHours As Double
		Dim lngHR4 As Integer = 2 'line width of scale and ticks
		' The axis counts as vertical when it spans more in y than in x; that sets tick direction
		' and label placement.
		blnXY = Math.Abs(sngYMax - sngYMin) > Math.Abs(sngXMax - sngXmin) 'vertical scale
		Dim intNice, intSign As Short
		Dim intTicks As Integer
		Dim sizLabel, sizText As SizeF
		Dim sngXSmallTick, sngXCurrent, sngYSmallTick, sngYCurrent As Single
		Dim strText As String
		Dim dblArg As Double

		If blnTimeScale Then
			frmMain.ToDateTime(dblMin, udtDateValue, udtDate.enmDateType, udtTimeValue, udtTime.enmTimeType, blnDT)
			dblHours = udtTimeValue.udtDms.intDegreesHours + (udtTimeValue.udtDms.intMinutes / 60) + (udtTimeValue.udtDms.dblSeconds / 3600)
			frmMain.ToDateTime(dblMax, udtDateValue, udtDate.enmDateType, udtTimeValue, udtTime.enmTimeType, blnDT)
			dblEndHours = udtTimeValue.udtDms.intDegreesHours + (udtTimeValue.udtDms.intMinutes / 60) + (udtTimeValue.udtDms.dblSeconds / 3600)
			' Time scales measure the span in clock hours between the local times of dblMin and
			' dblMax; a span past midnight wraps, so 17.5 to 1.25 gives −16.25 + 24 = 7.75 hours.
			dblRange = dblEndHours - dblHours
			If dblRange <= 0 Then dblRange = dblRange + 24
		Else
			dblRange = dblMax - dblMin
		End If

		If dblRange >= 0 Then intSign = 1 Else intSign = -1

		'get the step between the ticks
		If blnFixStep Then
			dblStep = 10
		Else
			' A zero range would make Log10 fail, so it gets a step of 1.
			If dblRange = 0 Then
				intExponent = 0
				intNice = 1
			Else
				' Nice step: the range divided by 2.5, its power of ten from Log10, and the
				' mantissa NN picks 1, 2 or 5. Range 37 gives 14.8, NN 1.48, step 10; range 120
				' gives 48, NN 4.8, step 20. Time spans under 2.5 hours use 1, 2 or 3 sixths of an
				' hour: 1.5 hours gives NN = 3.6 and a 30-minute step.
				dblArg = intSign * dblRange / 2.5
				intExponent = CShort(Int(Log10(dblArg)))
				If blnTimeScale And intExponent < 0 Then
					intExponent = -1
					NN = dblRange / 2.5 * 6
					If Math.Abs(NN) < 2 Then
						intNice = 1
					ElseIf Math.Abs(NN) < 2 Then
						intNice = 2
					ElseIf Math.Abs(NN) < 3 Then
						intNice = 2
					Else
						intNice = 3
					End If
				Else
					NN = dblRange / 2.5 / 10 ^ intExponent
					If Math.Abs(NN) < 2 Then
						intNice = 1
					ElseIf Math.Abs(NN) < 5 Then
						intNice = 2
					Else
						intNice = 5
					End If
				End If
			End If
			If blnTimeScale And intExponent < 0 Then
				dblStep = (intSign * intNice) / 6
			Else
				dblStep = (intSign * intNice) * 10 ^ intExponent
			End If
		End If

		intNPaths = intNPaths + 1
		ReDim Preserve udtPath(intNPaths)

		' The axis line is 2 pixels wide (lngHR4), as are its ticks.
		ReDim dblParameters(4)
		dblParameters(0) = lngHR4
		dblParameters(1) = sngXmin + intXOffset
		dblParameters(2) = sngYMin + intYOffset
		dblParameters(3) = sngXMax + intXOffset
		dblParameters(4) = sngYMax + intYOffset
		Call WritePath(intNPaths, "Line", "Black", "", "l", dblParameters)

		If blnTimeScale Then
			' The global dblDate is set to the day of dblMin while ticks are converted and
			' restored at the end, so callers see it unchanged; crossing midnight moves it to the
			' next day.
			dblSaveDate = dblDate
			dblDate = frmDate.ToLngDate(dblMin, blnDT)
			udtTimeValue.udtDms.dblSeconds = 0
			' Ticks run from the first multiple of dblStep after the start hour to the last within
			' the span: start 17.3, span 1.5 and step 0.5 give 17.5, 18.0 and 18.5.
			For intTicks = CInt(Int(dblHours / dblStep + 1)) To CInt(Int((dblHours + dblRange) / dblStep))
				dblSB = intTicks * dblStep

				udtTimeValue.udtDms.intDegreesHours = CShort(Int(dblSB))
				udtTimeValue.udtDms.blnSign = True
				' Adding ObjSize (0.1 minute) before Int keeps a half hour computed as 29.9999
				' minutes at 30.
				udtTimeValue.udtDms.intMinutes = CShort(Int(60 * (dblSB - Int(dblSB)) + ObjSize))

				' Hours past the end of the day wrap: in 24-hour mode 24 or more drops by 24 and
				' the date advances; in 12-hour mode each pass through 12 flips blnPM, advancing
				' the date when leaving PM, and hours above 12, or 12 in seasonal time, drop by
				' 12; 0 shows as 12 for time types below 6.
				If udtTimeValue.udtDms.intDegreesHours >= 24 And udtTimeValue.bln24Hr Then
					udtTimeValue.udtDms.intDegreesHours = udtTimeValue.udtDms.intDegreesHours - 24
					dblDate = dblMin + 1
				ElseIf udtTimeValue.udtDms.intDegreesHours >= 12 And Not udtTimeValue.bln24Hr Then
					If udtTimeValue.udtDms.intDegreesHours > 12 Or udtTimeValue.enmTimeType = TimeType.seasonal Then
						udtTimeValue.udtDms.intDegreesHours = udtTimeValue.udtDms.intDegreesHours - 12
					End If
					If udtTimeValue.blnPM Then dblDate = dblMin + 1
					udtTimeValue.blnPM = Not udtTimeValue.blnPM
				ElseIf udtTimeValue.udtDms.intDegreesHours = 0 And Not udtTimeValue.bln24Hr And CInt(udtTimeValue.enmTimeType) < 6 Then
					udtTimeValue.udtDms.intDegreesHours = 12
				End If
				dblTickTime = frmMain.TimeToFixed(udtTimeValue, blnDT, udtTime.enmTimeType, False)

				' The tick's position comes from its fixed time converted back by TimeToFixed, not
				' from the hour value, so ticks line up with the plotted sample times.
				sngXCurrent = CSng((dblTickTime - dblMin) * (sngXMax - sngXmin) / (dblMax - dblMin) + sngXmin)
				sngYCurrent = CSng((dblTickTime - dblMin) * (sngYMax - sngYMin) / (dblMax - dblMin) + sngYMin)

				' Vertical axes get ticks pointing left, horizontal axes ticks pointing down.
				If blnXY Then
					sngXSmallTick = sngXCurrent - intTickLength
					sngYSmallTick = sngYCurrent
				Else
					sngXSmallTick = sngXCurrent
					sngYSmallTick = sngYCurrent + intTickLength
				End If

				intNPaths = intNPaths + 1
				ReDim Preserve udtPath(intNPaths)
				ReDim dblParameters(4)
				dblParameters(0) = lngHR4
				dblParameters(1) = sngXCurrent + intXOffset
				dblParameters(2) = sngYCurrent + intYOffset
				dblParameters(3) = sngXSmallTick + intXOffset
				dblParameters(4) = sngYSmallTick + intYOffset
				Call WritePath(intNPaths, "Line", "Black", "", "l", dblParameters)

				' The label slot is reserved before its text is checked; if the label would leave
				' the client area or overlap the axis label, the slot is removed again by
				' decrementing intNPaths and shrinking udtPath, keeping the two in step.
				intNPaths = intNPaths + 1
				ReDim Preserve udtPath(intNPaths)
				ReDim dblParameters(2)

				strText = VB6.Format(udtTimeValue.udtDms.intDegreesHours, "00")

				If udtGraph.blnMode Then
					dblParameters(0) = LabelFontRelSize
				Else
					' In fixed-scale mode labels use 24 points: Paint and TextSize multiply this
					' scale by intFontSize again.
					dblParameters(0) = 24 / intFontSize
				End If

				If blnXY Then
					sizText = TextSize(strText, CInt(dblParameters(0) * intFontSize))
					dblParameters(1) = sngXSmallTick - sizText.Width + intXOffset
					dblParameters(2) = sngYSmallTick - sizText.Height / 2 + intYOffset
				Else
					dblParameters(1) = sngXSmallTick - TextSize(strText, CInt(dblParameters(0) * intFontSize)).Width / 2 + intXOffset
					dblParameters(2) = sngYSmallTick + intYOffset
				End If

				' Minutes are added to the hour when the step is below an hour.
				If intExponent < 0 Then
					strText = strText & ":" & VB6.Format(udtTimeValue.udtDms.intMinutes, "00")
				End If

				If blnXY Then
					sizText = TextSize(strText, CInt(dblParameters(0) * intFontSize))
					If dblParameters(2) < ClientSize.Height - sizText.Height And dblParameters(2) >= sizText.Height Then
						Call WritePath(intNPaths, "String", "Black", strText, "l", dblParameters)
					Else
						intNPaths = intNPaths - 1
						ReDim Preserve udtPath(intNPaths)
					End If
				Else
					sizLabel = TextSize(strLabel, CInt(dblParameters(0) * intFontSize))
					sizText = TextSize(strText, CInt(dblParameters(0) * intFontSize))
					If (intLanguage = 0 And dblParameters(1) > sizLabel.Width + sngXmin Or intLanguage = 1 And dblParameters(1) > sngXmin) And _
					   (intLanguage = 0 And dblParameters(1) < ClientSize.Width - sizText.Width Or _
					    intLanguage = 1 And dblParameters(1) < ClientSize.Width - sizText.Width - sizLabel.Width) Then ' Do not overlap with the axis label
						Call WritePath(intNPaths, "String", "Black", strText, "l", dblParameters)
					Else
						intNPaths = intNPaths - 1
						ReDim Preserve udtPath(intNPaths)
					End If
				End If
			Next intTicks

			dblDate = dblSaveDate
		Else
			' Numeric ticks at multiples of dblStep strictly above dblMin: dblMin 2.3, dblMax 17
			' and step 5 give 5, 10 and 15.
			For intTicks = CInt(Int(dblMin / dblStep + 1)) To CInt(Int(dblMax / dblStep))
				dblSB = intTicks * dblStep

				sngXCurrent = CSng((dblSB - dblMin) * (sngXMax - sngXmin) / (dblMax - dblMin) + sngXmin)
				sngYCurrent = CSng((dblSB - dblMin) * (sngYMax - sngYMin) / (dblMax - dblMin) + sngYMin)
				If blnXY Then
					sngXSmallTick = sngXCurrent - intTickLength
					sngYSmallTick = sngYCurrent
				Else
					sngXSmallTick = sngXCurrent
					sngYSmallTick = sngYCurrent + intTickLength
				End If

				intNPaths = intNPaths + 1
				ReDim Preserve udtPath(intNPaths)
				ReDim dblParameters(4)
				dblParameters(0) = lngHR4
				dblParameters(1) = sngXCurrent + intXOffset
				dblParameters(2) = sngYCurrent + intYOffset
				dblParameters(3) = sngXSmallTick + intXOffset
				dblParameters(4) = sngYSmallTick + intYOffset
				Call WritePath(intNPaths, "Line", "Black", "", "l", dblParameters)

				intNPaths = intNPaths + 1
				ReDim Preserve udtPath(intNPaths)
				ReDim dblParameters(2)

				strText = VB6.Format(udtTimeValue.udtDms.intDegreesHours, "00")
				If udtGraph.blnMode Then
					dblParameters(0) = LabelFontRelSize
				Else
					dblParameters(0) = 24 / intFontSize
				End If

				If blnXY Then
					sizText = TextSize(CStr(dblSB), CInt(dblParameters(0) * intFontSize))
					dblParameters(1) = sngXSmallTick - sizText.Width + intXOffset
					dblParameters(2) = sngYSmallTick - sizText.Height / 2 + intYOffset
				Else
					dblParameters(1) = sngXSmallTick - TextSize(CStr(dblSB), CInt(dblParameters(0) * intFontSize)).Width / 2 + intXOffset
					dblParameters(2) = sngYSmallTick + intYOffset
				End If

				If blnXY Then
					sizText = TextSize(strText, CInt(dblParameters(0) * intFontSize))
					If dblParameters(2) < ClientSize.Height * 0.9 - sizText.Height And dblParameters(2) >= sizText.Height + intYOffset Then
						Call WritePath(intNPaths, "String", "Black", CStr(dblSB), "l", dblParameters)
					Else
						intNPaths = intNPaths - 1
						ReDim Preserve udtPath(intNPaths)
					End If
				Else
					sizText = TextSize(strText, CInt(dblParameters(0) * intFontSize))
					sizLabel = TextSize(strLabel, CInt(dblParameters(0) * intFontSize))
					' The first condition keeps the tick label right of the axis label
					' (intLanguage 0) or of the axis start (1); the second keeps it clear of the
					' right edge, also leaving room for the axis label when intLanguage is 1.
					If (intLanguage = 0 And dblParameters(1) - intXOffset > sizLabel.Width + sngXmin Or intLanguage = 1 And dblParameters(1) - intXOffset > sngXmin) And _
					   (intLanguage = 0 And dblParameters(1) < ClientSize.Width - intXOffset - sizText.Width Or _
					    intLanguage = 1 And dblParameters(1) < ClientSize.Width - intXOffset - sizText.Width - sizLabel.Width) Then ' Do not overlap with the axis label
						If blnFracCirC Then
							Call WritePath(intNPaths, "String", "Black", CStr(FracCirc(dblSB)), "l", dblParameters)
						Else
							Call WritePath(intNPaths, "String", "Black", CStr(dblSB), "l", dblParameters)
						End If
					Else
						intNPaths = intNPaths - 1
						ReDim Preserve udtPath(intNPaths)
					End If
				End If
			Next intTicks
		End If

		' A vertical axis has its label at the top-left corner at dblYPosMin; a horizontal one has
		' it under the ticks, left-aligned for intLanguage 0 and right-aligned at the axis end for
		' 1.
		If blnXY Then
			intNPaths = intNPaths + 1
			ReDim Preserve udtPath(intNPaths)
			ReDim dblParameters(2)

			If udtGraph.blnMode Then
				dblParameters(0) = LabelFontRelSize
			Else
				dblParameters(0) = 24 / intFontSize
			End If

			dblParameters(1) = intXOffset
			dblParameters(2) = dblYPosMin + intYOffset
			Call WritePath(intNPaths, "String", "Black", strLabel, "l", dblParameters)
		Else
			intNPaths = intNPaths + 1
			ReDim Preserve udtPath(intNPaths)
			ReDim dblParameters(2)

			If udtGraph.blnMode Then
				dblParameters(0) = LabelFontRelSize
			Else
				dblParameters(0) = 24 / intFontSize
			End If

			Select Case intLanguage
				Case 0
					dblParameters(1) = sngXmin + intXOffset
				Case 1 'Hebrew is Right-to-Left
					dblParameters(1) = sngXMax - TextSize(strLabel, CInt(dblParameters(0) * intFontSize)).Width + intXOffset
			End Select

			dblParameters(2) = sngYMin + intTickLength + intYOffset
			Call WritePath(intNPaths, "String", "Black", strLabel, "l", dblParameters)
		End If

		' Grid lines at each whole data value, running from the axis across the plot, 1 pixel
		' wide: every fifth is gray, the rest light gray. The step is 1 whatever the tick step, so
		' a range of 0 to 100 gives 99 lines.
		If udtGraph.blnMode Then
			'grid lines at every whole value
			For intTicks = CInt(Int(dblMin + 1)) To CInt(Int(dblMax))
				sngXCurrent = CSng((intTicks - dblMin) * (sngXMax - sngXmin) / (dblMax - dblMin) + sngXmin)
				sngYCurrent = CSng((intTicks - dblMin) * (sngYMax - sngYMin) / (dblMax - dblMin) + sngYMin)
				If blnXY Then
					sngXSmallTick = ClientSize.Width - 2 * intXOffset
					sngYSmallTick = sngYCurrent
				Else
					sngXSmallTick = sngXCurrent
					sngYSmallTick = CSng(dblYPosMin)
				End If

				intNPaths = intNPaths + 1
				ReDim Preserve udtPath(intNPaths)
				ReDim dblParameters(4)
				dblParameters(0) = 1
				dblParameters(1) = sngXCurrent + intXOffset
				dblParameters(2) = sngYCurrent + intYOffset
				dblParameters(3) = sngXSmallTick + intXOffset
				dblParameters(4) = sngYSmallTick + intYOffset

				If MyMod(intTicks, 5) = 0 Then
					WritePath(intNPaths, "Line", "Gray", "", "l", dblParameters)
				Else
					WritePath(intNPaths, "Line", "LightGray", "", "l", dblParameters)
				End If
			Next intTicks
		End If

	End Sub

	''' <summary>
	''' Measures text in bold Arial of the given point size, the font Paint draws String records
	''' with, on a 1 by 1 bitmap because layout happens outside Paint. The parameter intFontSize
	''' hides the form field of the same name here.
	''' </summary>
	Private Function TextSize(ByRef strText As String, ByVal intFontSize As Integer) As SizeF ' String, Font Size in points
		Dim fnt As Font
		Dim bmp As New Bitmap(1, 1)
		Dim graph As Graphics = Graphics.FromImage(bmp)
		fnt = New Font("Arial", intFontSize, FontStyle.Bold)
		TextSize = graph.MeasureString(strText, fnt)
	End Function

	''' <summary>
	''' Finds the widest and tallest text an axis will show: the label and each tick value at 0.7 ×
	''' intFontSize, with ticks chosen by the same nice-step rule as DrawScale's numeric scales. A
	''' range of 0 to 37 gives step 10, so 10, 20 and 30 are measured. Callers size the axes from
	''' these results before DrawScale runs.
	''' </summary>
	Private Sub ScaleTextSize(ByRef dblMin As Double, ByRef dblMax As Double, ByRef intXText As Short, ByRef intYText As Short, ByRef strLabel As String)
		'determines the largest width and height of the texts on a scale
		Dim NN, FirstDiff, DblNum As Double
		Dim SmallestNiceNumber As Short
		Dim Inc As Double
		Dim Sign As Short
		Dim x As Integer
		Dim siz As SizeF = TextSize(strLabel, CInt(0.7 * intFontSize))
		intXText = CShort(siz.Width)
		intYText = CShort(siz.Height)
		Dim dblDiff As Double = dblMax - dblMin
		Dim Exponent As Double

		' Ranges at or below 0.0001, reversed ones included, are raised to 0.0001 so Log10 gets a
		' positive argument; Sign is then always 1.
		If dblDiff <= 0.0001 Then dblDiff = 0.0001
		If dblDiff >= 0 Then Sign = 1 Else Sign = -1
		Exponent = Sign * dblDiff / 2.5
		SmallestNiceNumber = CShort(Int(Log10(Exponent)))
		NN = dblDiff / 2.5 / 10 ^ SmallestNiceNumber
		If Math.Abs(NN) < 2 Then
			Inc = 1
		ElseIf Math.Abs(NN) < 5 Then
			Inc = 2
		Else
			Inc = 5
		End If
		FirstDiff = Sign * Inc * 10 ^ SmallestNiceNumber
		For x = CInt(Int(dblMin / FirstDiff + 1)) To CInt(Int(dblMax / FirstDiff))
			DblNum = x * FirstDiff
			siz = TextSize(CStr(DblNum), CInt(0.7 * intFontSize))
			If siz.Width > intXText Then intXText = CShort(siz.Width)
			If siz.Height > intYText Then intYText = CShort(siz.Height)
		Next x

	End Sub

	''' <summary>
	''' Returns 0 when intN &lt; 0; otherwise reads dblArray(0) to dblArray(intN), so the array must
	''' hold at least intN + 1 entries.
	''' </summary>
	Public Function MyMax(ByRef dblArray() As Double, ByRef intN As Short) As Double
		'returns maximal value in dblArray(0 To intN)
		Dim intY As Short
		If intN < 0 Then
			MyMax = 0
		Else
			MyMax = dblArray(0)
			For intY = 1 To intN
				If MyMax < dblArray(intY) Then MyMax = dblArray(intY)
			Next intY
		End If
	End Function

	Public Function MyMin(ByRef dblArray() As Double, ByRef intN As Short) As Double
		'Same as MyMax above, returns minimal value in dblArray
		Dim intY As Short
		If intN < 0 Then
			MyMin = 0
		Else
			MyMin = dblArray(0)
			For intY = 1 To intN
				If MyMin > dblArray(intY) Then MyMin = dblArray(intY)
			Next intY
		End If
	End Function

	''' <summary>
	''' First build of the graph. Refresh runs while blnIsCalculating is True, so the wait message
	''' shows during the calculation. Offsets and intFontSize are set and udtPath emptied before any
	''' drawing routine, since every record depends on them. Clients of 300 pixels or less in either
	''' direction get a message instead of a graph.
	''' </summary>
	Private Sub frmGraph_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		blnIsCalculating = True
		Refresh()

		'Set client origin
		intXOffset = CInt(ClientSize.Width * 5 / 100) 'Offset for digits that tick overhangs
		intYOffset = CInt(ClientSize.Height * 5 / 100)
		If ClientSize.Width > (ClientSize.Height * 1.33) Then 'Wide screen
			intFontSize = CInt(ClientSize.Height * 5 / 100 / 1.66)
		Else
			intFontSize = CInt(ClientSize.Width * 5 / 100 / 2.222)
		End If

		intNPaths = -1 'will be incremented to 0 by the first path
		ReDim udtPath(-1)

		If ClientSize.Width > 300 And ClientSize.Height > 300 And Me.Visible Then
			Select Case lngGraphType
				Case 0 To 2 'Sighting time, Age, Brightness
					DrawGraph()
				Case 3 'Probability of apparition
					DrawProb(CStr(frmMain.cboOption.Text))
				Case Else 'Light curve
					LightCurve(CStr(frmMain.cboOption.Text))
			End Select

		ElseIf Me.Visible Then
			MsgBox("frmGraph too small to display")
		End If

		blnIsCalculating = False

	End Sub

	''' <summary>
	''' Replays udtPath: clears the form to beige, paints the plot rectangle white (5 percent in
	''' from left and top, 90 percent wide, 85 percent high), then draws each record in list order,
	''' so later records cover earlier ones. While blnIsCalculating is True it only writes the wait
	''' message.
	''' </summary>
	Private Sub frmGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		Dim Mycursorx, Mycursory As Single
		Dim LabelFontSize As New Font("Arial", intFontSize, FontStyle.Bold)
		Dim MyBrush As Brush
		Dim MyPen As Pen
		Dim MyFont As Font

		e.Graphics.FillRectangle(Brushes.Beige, 0, 0, ClientSize.Width, ClientSize.Height) ' Clear form
		'Clear graph
		e.Graphics.FillRectangle(Brushes.White, CInt(ClientSize.Width * 5 / 100), CInt(ClientSize.Height * 5 / 100), _
		                                        CInt(ClientSize.Width * (1 - 2 * BorderWidth / 100)), CInt(ClientSize.Height * 0.85))
		' Copy udtPath to screen
		If blnIsCalculating Then
			e.Graphics.DrawString("Calculating - please wait.", LabelFontSize, Brushes.Black, (ClientSize.Width - e.Graphics.MeasureString("Calculating - please wait.", LabelFontSize).Width) / 2, CSng(ClientSize.Height * 0.9))
		Else
			For intNP As Integer = 0 To intNPaths

				With udtPath(intNP)

					Select Case .strType
						Case "String"

							Select Case .strColor
								Case "Black"
									MyBrush = Brushes.Black
								Case "Gray"
									MyBrush = Brushes.Gray
								Case "LightGray"
									MyBrush = Brushes.LightGray
								Case "Blue"
									MyBrush = Brushes.Blue
								Case "Red"
									MyBrush = Brushes.Red
								Case Else
									MyBrush = Brushes.Black
							End Select

							' Font size is intFontSize times the record's scale, rounded by CInt:
							' 12 × 0.7 = 8.4 gives 8 points.
							MyFont = New Font("Arial", CInt(intFontSize * .dblParameters(0)), FontStyle.Bold)
							Select Case .strAllignment
								Case "l"
									Mycursorx = .dblParameters(1)
								Case "c"
									Mycursorx = .dblParameters(1) - e.Graphics.MeasureString(.strContent, MyFont).Width / 2
								Case "r"
									Mycursorx = .dblParameters(1) - e.Graphics.MeasureString(.strContent, MyFont).Width
								Case Else
									' Do not change X position
							End Select
							Mycursory = .dblParameters(2)
							e.Graphics.DrawString(.strContent, MyFont, MyBrush, Mycursorx, Mycursory)
						Case "Line"
							Select Case .strColor
								Case "Black"
									MyPen = New Pen(System.Drawing.Color.Black, .dblParameters(0))
								Case "Gray"
									MyPen = New Pen(System.Drawing.Color.Gray, .dblParameters(0))
								Case "LightGray"
									MyPen = New Pen(System.Drawing.Color.LightGray, .dblParameters(0))
								Case "Blue"
									MyPen = New Pen(System.Drawing.Color.Blue, .dblParameters(0))
								Case "Red"
									MyPen = New Pen(System.Drawing.Color.Red, .dblParameters(0))
								Case Else
									MyPen = New Pen(System.Drawing.Color.Black, .dblParameters(0))
							End Select

							' Line and shape coordinates are rounded to whole pixels.
							e.Graphics.DrawLine(MyPen, CInt(.dblParameters(1)), CInt(.dblParameters(2)), CInt(.dblParameters(3)), CInt(.dblParameters(4)))
						Case "FillEllipse"
							Select Case .strColor
								Case "Black"
									MyBrush = Brushes.Black
								Case "Gray"
									MyBrush = Brushes.Gray
								Case "LightGray"
									MyBrush = Brushes.LightGray
								Case "Blue"
									MyBrush = Brushes.Blue
								Case "Red"
									MyBrush = Brushes.Red
								Case Else
									MyBrush = Brushes.Black
							End Select
							e.Graphics.FillEllipse(MyBrush, CInt(.dblParameters(1)), CInt(.dblParameters(2)), CInt(.dblParameters(3)), CInt(.dblParameters(4)))
						Case "DrawArc"
							Select Case .strColor
								Case "Black"
									MyPen = New Pen(System.Drawing.Color.Black, .dblParameters(0))
								Case "Gray"
									MyPen = New Pen(System.Drawing.Color.Gray, .dblParameters(0))
								Case "LightGray"
									MyPen = New Pen(System.Drawing.Color.LightGray, .dblParameters(0))
								Case "Blue"
									MyPen = New Pen(System.Drawing.Color.Blue, .dblParameters(0))
								Case "Red"
									MyPen = New Pen(System.Drawing.Color.Red, .dblParameters(0))
								Case Else
									MyPen = New Pen(System.Drawing.Color.Black, .dblParameters(0))
							End Select
							e.Graphics.DrawArc(MyPen, CInt(.dblParameters(1)), CInt(.dblParameters(2)), CInt(.dblParameters(3)), _
							                   CInt(.dblParameters(4)), CInt(.dblParameters(5)), CInt(.dblParameters(6)))
					End Select
				End With
			Next intNP
		End If

	End Sub

	''' <summary>
	''' Rebuilds udtPath for the new size the same way Load does, then Refresh raises Paint. The
	''' size check converts the outer form size to twips; at 96 dots per inch a pixel is 15 twips,
	''' so 270 and 900 twips are 18 and 60 pixels.
	''' </summary>
	Friend Sub frmGraph_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

		blnIsCalculating = True

		If VB6.PixelsToTwipsX(Me.Width) > 270 And VB6.PixelsToTwipsY(Me.Height) > 900 And Me.Visible Then

			'Set client origin
			intXOffset = CInt(ClientSize.Width * 5 / 100) 'Offset for digits that tick overhangs
			intYOffset = CInt(ClientSize.Height * 5 / 100)
			If ClientSize.Width > (ClientSize.Height * 1.33) Then 'Wide screen
				intFontSize = CInt(ClientSize.Height * 5 / 100 / 1.66)
			Else
				intFontSize = CInt(ClientSize.Width * 5 / 100 / 2.222)
			End If

			intNPaths = -1 'will be incremented to 0 by the first path
			ReDim udtPath(-1)

			Select Case lngGraphType
				Case 0 To 2 'Sighting time, Age, Brightness
					DrawGraph()
				Case 3 'Probability of apparition
					DrawProb(CStr(frmMain.cboOption.Text))
				Case Else 'Light curve
					LightCurve(CStr(frmMain.cboOption.Text))
			End Select

		ElseIf Me.Visible Then
			MsgBox(strTexts(1292 + intLanguage))
		End If
		blnIsCalculating = False

		Refresh() ' This will call Paint event
	End Sub

	''' <summary>
	''' Computes one body's samples into udtObj(slot), with the slot numbered from the name and
	''' stars looked up in udtStar. Visibility fills dblT; for the Moon with primary 0 some cases
	''' record a message instead; RiseSet checks whether the body rises; the plotted span dblT(4) to
	''' dblT(5) is chosen from the body's own span and the primary's; values are computed at spline
	''' knots and interpolated every intStep minutes. The primary must be computed first, since
	''' other bodies read its dblT and intN.
	''' </summary>
	Private Sub CalcCurve(ByRef strHBody As String, ByRef lngFix As Integer, ByRef udtObj() As MyArray, ByRef intPrimary As Short, ByRef blnEvening As Boolean, ByRef intStep As Short)
		'strHBody is either "Moon", "Sun", "Mercury", "Venus", "Mars", "Jupiter", "Saturn" or a star
		'intTargetBody = 0 for Sun, 1 for Moon, 2 for Mercury and so on.
		'udtObj receives the times in dblT, the altitudes in MAL and the azimuths in MAZ
		'intPrimary = number of the primary body, on whose path the other bodies fall
		'intStep = step in minutes at which data will be recorded
		Dim blnExtended, blnNoRise, blnEveningFirstQSave, blnEvening1, blnInvisible, blnRefrTopo, blnData As Boolean
		Dim dblAge, dblT5, dblT4Temp, dblElongation, dblAlt As Double
		Dim PS, BodyPos, SunPos As HBody
		Dim WS As WeatherNow
		Dim Time As New clsHBody
		Dim localtime As New clsLocalTime
		Dim MyAngles As New clsMoon
		Dim Sky As New clsSky
		Dim dblSkyB As Double
		Dim dblKnotAl(), dblKnotAl2(), dblKnotAz(), dblKnotAz2(), dblKnotT() As Double
		Dim dblT5Temp, dblKnotTime As Double
		Dim intTargetBody, intIdx, intStep2, intJ As Short
		Dim strAllignment As String
		Dim dblParameters() As Double
		Dim intCount As Integer

		' Messages go at the top-right for right-to-left text and the top-left otherwise.
		If blnRtl Then
			strAllignment = "r"
		Else
			strAllignment = "l"
		End If

		Select Case strHBody
			Case "Moon"
				intTargetBody = 1
			Case "Sun"
				intTargetBody = 0
			Case "Mercury"
				intTargetBody = 2
			Case "Venus"
				intTargetBody = 3
			Case "Mars"
				intTargetBody = 4
			Case "Jupiter"
				intTargetBody = 5
			Case "Saturn"
				intTargetBody = 6
			Case Else
				intTargetBody = 7
				' Star names fill slots from 7, slot 7 + i holding udtStar(i); an unknown name
				' raises an error.
				Do While intTargetBody < 64 And Not strHBody = udtStar(intTargetBody - 7).strName(0)
					intTargetBody = intTargetBody + 1
				Loop
				If Not strHBody = udtStar(intTargetBody - 7).strName(0) Then
					Err.Raise(vbObjectError + 1, "frmGraph.CalcCurve", "Invalid heavenly body " & strHBody)
				End If
		End Select

		' Fill udtObj() with data, dates and other parameters
		ReDim udtObj(intTargetBody).dblT(5)

		If intPrimary = 1 Then
			Select Case lngMoonCalcMode
				Case 0
					Call Time.Visibility(strHBody, lngFix, blnEvening1, dblAlt, udtObj(intTargetBody).dblT, blnExtended, blnInvisible, dblT5, blnData, False, True, blnNoRise, False, blnEveningFirstQSave)
					If Not blnData Then Exit Sub
				Case 1
					Call Time.Visibility(strHBody, lngFix, blnEvening1, dblAlt, udtObj(intTargetBody).dblT, blnExtended, blnInvisible, dblT5, False, False, blnNoRise, False, False, False)
				Case 2
					Call Time.Visibility(strHBody, lngFix, blnEvening1, dblAlt, udtObj(intTargetBody).dblT, blnExtended, blnInvisible, dblT5, True, False, blnNoRise, False, False, False)
				Case 3
					Call Time.Visibility(strHBody, lngFix, blnEvening1, dblAlt, udtObj(intTargetBody).dblT, blnExtended, blnInvisible, dblT5, blnData, False, False, blnNoRise, True, blnEveningFirstQSave)
					If Not blnData Then Exit Sub
			End Select
		Else
			Call Time.Visibility(strHBody, lngFix, blnEvening1, dblAlt, udtObj(intTargetBody).dblT, blnExtended, blnInvisible, dblT5, blnData, True, True, blnNoRise, False, blnEveningFirstQSave)
			If Not blnData Then Exit Sub
		End If

		' Only the primary body's call decides blnEvening for the caller.
		If intTargetBody = intPrimary Then blnEvening = blnEvening1

		' With the Moon as target and primary 0, an extended or telescope-invisible result is
		' reported as text at the top of the client area; these branches compute no path.
		If blnExtended And strHBody = "Moon" And intPrimary = 0 Then
			intNPaths = intNPaths + 1
			ReDim Preserve udtPath(intNPaths)
			ReDim dblParameters(2)
			dblParameters(0) = LabelFontRelSize
			dblParameters(2) = ClientSize.Height * 5 / 100
			If blnRtl Then
				dblParameters(1) = ClientSize.Width * 0.95
			Else
				dblParameters(1) = ClientSize.Width * 5 / 100
			End If
			If blnEvening Then
				Call WritePath(intNPaths, "String", "Black", strLanguage("The new Moon is visible for an extended period.", "äéøç äîúçãù ðøàä ìæîï îîåùê."), strAllignment, dblParameters)
			Else
				Call WritePath(intNPaths, "String", "Black", strLanguage("The old Moon is visible for an extended period.", "äéøç äîúîòè ðøàä ìæîï îîåùê"), strAllignment, dblParameters)
			End If

		ElseIf blnInvisible And dblAlt <= -0.23 And strHBody = "Moon" And intPrimary = 0 Then
			intNPaths = intNPaths + 1
			ReDim Preserve udtPath(intNPaths)
			ReDim dblParameters(2)
			dblParameters(0) = LabelFontRelSize
			dblParameters(2) = ClientSize.Height * 5 / 100
			If blnRtl Then
				dblParameters(1) = ClientSize.Width * 0.95
			Else
				dblParameters(1) = ClientSize.Width * 5 / 100
			End If
			If blnEvening Then
				Call WritePath(intNPaths, "String", "Black", strLanguage("The new Moon is not visible even with a telescope.", "äéøç äçãù ìà ðøàä àôéìå áòæøú èìñ÷åô."), strAllignment, dblParameters)
			Else
				Call WritePath(intNPaths, "String", "Black", strLanguage("The old Moon is not visible even with a telescope.", "äéøç äîúîòè ìà ðøàä àôéìå áòæøú èìñ÷åô."), strAllignment, dblParameters)
			End If
		Else
			' RiseSet sets blnNoRise; dblT4Temp is overwritten below from dblT(4).
			Call Time.RiseSet(strHBody, lngFix, False, dblT4Temp, True, blnNoRise, blnEveningFirstQSave, False, -1, False, 0)
			' A primary body that doesn't rise gets a message and intN = -1; a secondary body that
			' doesn't rise falls to the last Else and also gets -1.
			If blnNoRise And intTargetBody = intPrimary Then
				intNPaths = intNPaths + 1
				ReDim Preserve udtPath(intNPaths)
				ReDim dblParameters(2)
				dblParameters(0) = LabelFontRelSize
				dblParameters(2) = ClientSize.Height * 5 / 100
				If blnRtl Then
					dblParameters(1) = ClientSize.Width * 0.95
				Else
					dblParameters(1) = ClientSize.Width * 5 / 100
				End If

				If strHBody = "Moon" Then
					If blnEvening Then
						Call WritePath(intNPaths, "String", "Black", strLanguage("The new Moon does not rise.", "äéøç äîúçãù ìà æåøç."), strAllignment, dblParameters)
					Else
						Call WritePath(intNPaths, "String", "Black", strLanguage("The old Moon does not rise.", "äéøç äîúîòè ìà æåøç."), strAllignment, dblParameters)
					End If
				ElseIf strHBody = "Sun" Then
					Call WritePath(intNPaths, "String", "Black", strLanguage("The Sun does not rise.", "äùîù ìà æåøçú."), strAllignment, dblParameters)
				Else
					Call WritePath(intNPaths, "String", "Black", strLanguage(" does not rise.", "ìà æåøç."), strAllignment, dblParameters)
				End If

				udtObj(intTargetBody).intN = -1 'body does not rise

			ElseIf Not blnNoRise And (intTargetBody = intPrimary Or udtObj(intPrimary).intN > -1) Then

				' dblT4Temp and dblT5Temp keep the span Visibility gave this body, used as limits
				' while the plotted span is reset. 0.0208333 day is 30 minutes (× 1440).
				intCount = intTargetBody
				dblT4Temp = udtObj(intCount).dblT(4)
				dblT5Temp = udtObj(intCount).dblT(5)
				If blnEvening Then
					If udtGraph.blnMode Or lngGraphType > 2 Then
						' Evening in graph mode or types 3 and up: start 30 minutes before the
						' primary's dblT(0), but at least 30 minutes before this body's own end
						' and not before its own start. Primary dblT(0) at minute 1100 and own end
						' at 1090 give min(1070, 1060) = 1060; an own start of 1065 then lifts it
						' to 1065.
						udtObj(intCount).dblT(4) = udtObj(intPrimary).dblT(0) - 0.020833333333333332
						If udtObj(intCount).dblT(4) > dblT5Temp - 0.020833333333333332 Then udtObj(intCount).dblT(4) = dblT5Temp - 0.020833333333333332
						If udtObj(intCount).dblT(4) < dblT4Temp Then udtObj(intCount).dblT(4) = dblT4Temp
						' Planets and stars that aren't the primary end at the primary's end,
						' capped at their own end.
						If intTargetBody > 0 And Not intTargetBody = intPrimary Then
							udtObj(intCount).dblT(5) = udtObj(intPrimary).dblT(5)
							If udtObj(intCount).dblT(5) > dblT5Temp Then udtObj(intCount).dblT(5) = dblT5Temp
						End If
						' With the first-quarter flag from RiseSet, the end moves to 30 minutes
						' after the primary's dblT(3), capped at the body's own end.
						If blnEveningFirstQSave Then
							udtObj(intCount).dblT(5) = udtObj(intPrimary).dblT(3) + 0.020833333333333332
							If udtObj(intCount).dblT(5) > dblT5Temp Then udtObj(intCount).dblT(5) = dblT5Temp
						End If
					Else
						' Fixed-scale evening: the primary runs from dblT(0) to at most dblT(3);
						' the Sun is a single point at the time RiseSet returns; other bodies a
						' single point at the primary's dblT(0).
						If intTargetBody = intPrimary Then
							udtObj(intCount).dblT(4) = udtObj(intCount).dblT(0)
							If udtObj(intCount).dblT(5) > udtObj(intCount).dblT(3) And Not blnEveningFirstQSave Then udtObj(intCount).dblT(5) = udtObj(intCount).dblT(3)
						ElseIf intTargetBody = 0 Then
							Call Time.RiseSet("Sun", lngFix, True, udtObj(intCount).dblT(4), True, blnNoRise, blnEveningFirstQSave, blnData, 0, False, 0)
							If Not blnData Then Exit Sub
							udtObj(intCount).dblT(5) = udtObj(intCount).dblT(4)
						Else
							udtObj(intCount).dblT(4) = udtObj(intPrimary).dblT(0)
							udtObj(intCount).dblT(5) = udtObj(intPrimary).dblT(0)
						End If
					End If
				Else
					' Morning mirrors the evening case: end 30 minutes after the primary's
					' dblT(3), at least 30 minutes after this body's own start and capped at its
					' own end; bodies numbered above the Moon start with the primary, not before
					' their own start.
					If udtGraph.blnMode Or lngGraphType > 2 Then
						udtObj(intCount).dblT(5) = udtObj(intPrimary).dblT(3) + 0.020833333333333332
						If udtObj(intCount).dblT(5) < dblT4Temp + 0.020833333333333332 Then udtObj(intCount).dblT(5) = dblT4Temp + 0.020833333333333332
						If udtObj(intCount).dblT(5) > dblT5Temp Then udtObj(intCount).dblT(5) = dblT5Temp
						If intTargetBody > 1 And Not intTargetBody = intPrimary Then
							udtObj(intCount).dblT(4) = udtObj(intPrimary).dblT(4)
							If udtObj(intCount).dblT(4) < dblT4Temp Then udtObj(intCount).dblT(4) = dblT4Temp
						End If
						If blnEveningFirstQSave Then
							udtObj(intCount).dblT(4) = udtObj(intPrimary).dblT(0) - 0.020833333333333332
							If udtObj(intCount).dblT(4) > dblT4Temp Then udtObj(intCount).dblT(4) = dblT4Temp
						End If
					Else
						' Fixed-scale morning: the primary spans dblT(0) to dblT(3); the Moon as a
						' secondary is a point at its own start; others a point at the primary's
						' dblT(3).
						If intTargetBody = intPrimary Then
							udtObj(intCount).dblT(5) = udtObj(intCount).dblT(3)
							udtObj(intCount).dblT(4) = udtObj(intCount).dblT(0)
						ElseIf intTargetBody = 1 Then
							udtObj(intCount).dblT(4) = dblT4Temp
							udtObj(intCount).dblT(5) = dblT4Temp
						Else
							udtObj(intCount).dblT(4) = udtObj(intPrimary).dblT(3)
							udtObj(intCount).dblT(5) = udtObj(intPrimary).dblT(3)
						End If
					End If
				End If

				' Bodies other than the Sun are finally clipped into the primary's span.
				If udtObj(intCount).dblT(4) < udtObj(intPrimary).dblT(4) And intTargetBody > 0 Then udtObj(intCount).dblT(4) = udtObj(intPrimary).dblT(4)
				If udtObj(intCount).dblT(5) > udtObj(intPrimary).dblT(5) And intTargetBody > 0 Then udtObj(intCount).dblT(5) = udtObj(intPrimary).dblT(5)

				'number of minutes in the path
				udtObj(intCount).intN = CShort(Int(udtObj(intCount).dblT(5) * 1440) - Int(udtObj(intCount).dblT(4) * 1440 + 1))
				' intN above counts whole minutes from the minute after dblT(4) to the minute of
				' dblT(5): minutes 1083.4 to 1143.9 give 1143 − 1084 = 59. Equal times give −1, so
				' they are caught here and become one point if HBProbVis is at least 0.05 or the
				' body is the Sun or Moon.
				If udtObj(intCount).dblT(4) = udtObj(intCount).dblT(5) And (Time.HBProbVis(strHBody, udtObj(intCount).dblT(4), blnData) >= 0.05 Or intTargetBody < 2) Then
					udtObj(intCount).intN = 0
					ReDim udtObj(intCount).MAL(0)
					ReDim udtObj(intCount).MAZ(0)
					If intTargetBody = 1 Then
						Call MyAngles.BrightLimb(udtObj(intCount).dblT(4), dblAge, dblElongation, udtObj(intCount).MAL(0), udtObj(intCount).MAZ(0), blnData, True)
						If Not blnData Then Exit Sub
					Else
						Call Time.TrueHBody(strHBody, udtObj(intCount).dblT(4), PS, blnData)
						If Not blnData Then Exit Sub
						udtObj(intCount).MAL(0) = PS.AltTopo
						udtObj(intCount).MAZ(0) = PS.AzTopo
					End If
				ElseIf udtObj(intCount).intN > -1 Then
					' The primary picks the step in minutes: intN \ 100 + 1, snapped to 1, 2, 3 or
					' 6 and capped at 6. 250 minutes give 3, and 420 give 5, snapped to 6. Other
					' bodies reuse the primary's step, raised to 1 if still 0; intN then becomes
					' the number of steps.
					If intTargetBody = intPrimary Then
						If udtGraph.blnMode Then
							intStep = udtObj(intCount).intN \ 100 + 1
							Select Case intStep
								Case 4
									intStep = 3
								Case 5, 7
									intStep = 6
								Case 8, 10
									intStep = 9
								Case 11, 13, 14, 15
									intStep = 12
							End Select
							If intStep > 6 Then intStep = 6
						Else
							intStep = 3 'lowest value
						End If
					End If
					If intStep = 0 Then intStep = 1
					udtObj(intCount).intN = udtObj(intCount).intN \ intStep
					' The arrays hold intN + 2 entries; the loop at the end fills indices 0 to
					' intN.
					ReDim udtObj(intCount).MAZ(udtObj(intCount).intN + 1)
					ReDim udtObj(intCount).MAL(udtObj(intCount).intN + 1)

					' Values are computed at every sample when the path is short, for type 3, or
					' when intNIntegrals is 128; otherwise at every tenth sample, and the spline
					' fills the rest.
					If udtObj(intCount).intN < 20 Or lngGraphType = 3 Or intNIntegrals = 128 Then
						intStep2 = 1
					Else
						intStep2 = 10
					End If

					'knots of the splines
					ReDim dblKnotAz((udtObj(intCount).intN + 1) \ intStep2)
					ReDim dblKnotAl((udtObj(intCount).intN + 1) \ intStep2)
					ReDim dblKnotAz2((udtObj(intCount).intN + 1) \ intStep2)
					ReDim dblKnotAl2((udtObj(intCount).intN + 1) \ intStep2)
					ReDim dblKnotT((udtObj(intCount).intN + 1) \ intStep2)

					For intIdx = 0 To CShort((udtObj(intCount).intN + 1) \ intStep2)
						' Knot times follow the sample times: the base minute from dblT(4) floored
						' to intStep, plus (intIdx × intStep2 + 1) steps. With base 1083, step 3
						' and intStep2 10, knots fall at minutes 1086, 1116, 1146.
						dblKnotTime = (Int(udtObj(intCount).dblT(4) * 1440 / intStep) * intStep + (intIdx * intStep2 + 1) * intStep) / 1440
						dblKnotT(intIdx) = dblKnotTime

						Select Case lngGraphType
							Case 0 To 2 'Sighting time, Age, Brightness
								If intTargetBody = 1 Then
									Call MyAngles.BrightLimb(dblKnotTime, dblAge, dblElongation, dblKnotAl(intIdx), dblKnotAz(intIdx), blnData, True)
									If Not blnData Then Exit Sub
								Else
									Call Time.TrueHBody(strHBody, dblKnotTime, PS, blnData)
									If Not blnData Then Exit Sub
									dblKnotAl(intIdx) = PS.AltTopo
									dblKnotAz(intIdx) = PS.AzTopo
								End If

							Case 3 'Probability
								dblKnotAz(intIdx) = dblKnotTime
								' Probability in percent: HBProbVis for every body except the Moon
								' in modes 1 and 2, where it is the product of two Norm terms
								' built from the Sun's and Moon's altitudes and Visibility's
								' dblAlt.
								If Not (intTargetBody = 1) Or lngMoonCalcMode = 0 Then
									dblKnotAl(intIdx) = Time.HBProbVis(strHBody, dblKnotTime, blnData) * 100
								Else
									If lngMoonCalcMode = 1 Then
										Time.TrueHBody(strHBody, dblKnotTime, BodyPos, blnData)
										If Not blnData Then Exit Sub
										Time.TrueHBody("Sun", dblKnotTime, SunPos, blnData)
										If Not blnData Then Exit Sub
										dblKnotAl(intIdx) = 100 * Norm((-5.2058 + 3.3852 * dblAlt - SunPos.AltTopo) / 1.543, blnData) * Norm(BodyPos.AltTopo - 2.8 * Math.Exp(-4 * dblAlt) - 1.5, blnData)
									Else
										Time.TrueHBody(strHBody, dblKnotTime, BodyPos, blnData)
										If Not blnData Then Exit Sub
										Time.TrueHBody("Sun", dblKnotTime, SunPos, blnData)
										If Not blnData Then Exit Sub
										dblKnotAl(intIdx) = 100 * Norm((-5.2003 + 0.3302 * dblAlt - SunPos.AltTopo) / 1.543, blnData) * Norm(BodyPos.AltTopo - 2.8 * Math.Exp(-0.4 * dblAlt) - 1.5, blnData)
									End If
								End If

							Case 4 'Brightness
								Time.TrueHBody(strHBody, dblKnotTime, BodyPos, blnData)
								If Not blnData Then Exit Sub
								dblKnotAl(intIdx) = Time.Magnitude(strHBody, BodyPos, dblKnotTime, blnData, 0, 0) + Sky.DeltaM(dblKnotTime, BodyPos.AltRefr, BodyPos.AzTopo, 2, blnData)
								If Not blnData Then Exit Sub
								dblSkyB = Sky.BSky(dblKnotTime, BodyPos.AltRefr, BodyPos.AzTopo, 2, blnData, False, 0)
								If Not blnData Then Exit Sub
								' Type 4 uses log10 of the sky brightness as the horizontal
								' coordinate.
								dblKnotAz(intIdx) = Log10(dblSkyB)
						End Select
					Next intIdx

					If lngGraphType < 3 Then
						' Azimuths are unwrapped so the spline sees a continuous curve: a jump of
						' more than 180 degrees shifts this and all later knots by 360, so 359
						' followed by 1 becomes 359, 361. Types 3 and 4 skip this because their
						' values aren't angles.
						For intIdx = 1 To CShort((udtObj(intCount).intN + 1) \ intStep2)
							'Azimuth should change smoothly,
							'or the spline doesn't work correctly.
							If dblKnotAz(intIdx) - dblKnotAz(intIdx - 1) > 180 Then
								For intJ = intIdx To CShort((udtObj(intCount).intN + 1) \ intStep2)
									dblKnotAz(intJ) = dblKnotAz(intJ) - 360
								Next intJ
							ElseIf dblKnotAz(intIdx - 1) - dblKnotAz(intIdx) > 180 Then
								For intJ = intIdx To CShort((udtObj(intCount).intN + 1) \ intStep2)
									dblKnotAz(intJ) = dblKnotAz(intJ) + 360
								Next intJ
							End If
						Next intIdx
					End If

					' Sky.spline prepares second derivatives for both curves over the knots;
					' splint then evaluates them at each sample time.
					Call Sky.spline(dblKnotT, dblKnotAz, dblKnotAz2, CShort((udtObj(intCount).intN + 1) \ intStep2 + 1))
					Call Sky.spline(dblKnotT, dblKnotAl, dblKnotAl2, CShort((udtObj(intCount).intN + 1) \ intStep2 + 1))

					For intIdx = 0 To udtObj(intCount).intN
						' Samples are timed exactly as DrawLine expects, base plus (intIdx + 1)
						' steps. For types 0 to 2, Time.Refract with the weather at that time is
						' added to the interpolated altitude.
						dblKnotTime = (Int(udtObj(intCount).dblT(4) * 1440 / intStep) * intStep + (intIdx + 1) * intStep) / 1440
						udtObj(intCount).MAZ(intIdx) = Sky.splint(dblKnotT, dblKnotAz, dblKnotAz2, CShort((udtObj(intCount).intN + 1) \ intStep2), dblKnotTime)
						udtObj(intCount).MAL(intIdx) = Sky.splint(dblKnotT, dblKnotAl, dblKnotAl2, CShort((udtObj(intCount).intN + 1) \ intStep2), dblKnotTime)
						frmWeather.GetWeatherNow(dblKnotTime, WS, blnData)
						If Not blnData Then Exit Sub

						If lngGraphType < 3 Then udtObj(intCount).MAL(intIdx) = udtObj(intCount).MAL(intIdx) + Time.Refract(udtObj(intCount).MAL(intIdx), True, WS, blnRefrTopo, blnData)
					Next intIdx
				End If
			Else
				udtObj(intTargetBody).intN = -1
			End If
		End If

	End Sub

	''' <summary>
	''' Records a filled circle sngSize pixels across, centred on the given plot point.
	''' </summary>
	Public Sub DrawStar(ByRef sngSize As Single, ByVal dblCurrentX As Double, ByVal dblCurrentY As Double)

		intNPaths = intNPaths + 1
		ReDim Preserve udtPath(intNPaths)
		Dim dblParameters(4) As Double

		dblParameters(0) = sngSize
		'draw star as circle in surrounding rectangle:
		dblParameters(1) = dblCurrentX - sngSize / 2 + intXOffset
		dblParameters(2) = dblCurrentY - sngSize / 2 + intYOffset
		dblParameters(3) = sngSize
		dblParameters(4) = sngSize

		Call WritePath(intNPaths, "FillEllipse", "Black", "", "l", dblParameters)
	End Sub

	''' <summary>
	''' Records the lit limb as an arc of dblSubtend degrees of a circle sngSize across, placed so
	''' the arc's middle lies on the point. With dblAngle 0 the circle's centre is sngSize / 2 above
	''' the point and the arc spans 90 ± dblSubtend / 2 degrees; GDI+ measures angles clockwise from
	''' the x-axis, so 90 is straight down and touches the point.
	''' </summary>
	Public Sub DrawMoon(ByRef sngSize As Single, ByRef dblAngle As Double, ByRef dblSubtend As Double, ByRef dblCurrentX As Double, ByRef dblCurrentY As Double, ByRef intDrawWidth As Integer)
		'draws the lit limb of the moon as an arc
		intNPaths = intNPaths + 1
		ReDim Preserve udtPath(intNPaths)
		Dim dblParameters(6) As Double

		dblParameters(0) = intDrawWidth 'line width
		'bounding rectangle of a circle
		dblParameters(1) = dblCurrentX - sngSize / 2 * (1 + sinD(dblAngle)) + intXOffset
		dblParameters(2) = dblCurrentY - sngSize / 2 * (1 + cosD(dblAngle)) + intYOffset

		'dimensions of bounding rectangle
		dblParameters(3) = sngSize ' in each dimension
		dblParameters(4) = sngSize
		'arc as section of an ellipse,
		dblParameters(5) = -dblAngle - dblSubtend / 2 + 90 ' start angle
		dblParameters(6) = dblSubtend ' sweep angle
		Call WritePath(intNPaths, "DrawArc", "Black", "", "l", dblParameters)

	End Sub

	''' <summary>
	''' Records the upper half of a circle sngSize / 2 across centred on the point (start 180, sweep
	''' 180, clockwise through the top) and five rays at 30 to 150 degrees. For size 75 the radius
	''' is 18.75 and each ray runs from 37.5 to 26.25 pixels from the centre, clear of the disc;
	''' subtracting the sine puts the rays above the point on screen.
	''' </summary>
	Public Sub DrawHalfSun(ByRef sngSize As Single, ByRef dblCurrentX As Double, ByRef dblCurrentY As Double, ByRef intDrawWidth As Integer)
		Dim ic As Short
		intNPaths = intNPaths + 1
		ReDim Preserve udtPath(intNPaths)
		Dim dblParameters(6) As Double

		dblParameters(0) = intDrawWidth 'line width
		'bounding rectangle of a circle, translated by intXOffset, intYOffset
		dblParameters(1) = dblCurrentX - sngSize / 4 + intXOffset
		dblParameters(2) = dblCurrentY - sngSize / 4 + intYOffset

		'dimensions of bounding rectangle
		dblParameters(3) = sngSize / 2 ' in each dimension
		dblParameters(4) = sngSize / 2

		'arc as section of an ellipse,
		dblParameters(5) = 180 ' start angle
		dblParameters(6) = 180 ' sweep angle
		Call WritePath(intNPaths, "DrawArc", "Black", "", "l", dblParameters)
		'rays
		For ic = 1 To 5
			intNPaths = intNPaths + 1
			ReDim Preserve udtPath(intNPaths)
			ReDim dblParameters(4)
			dblParameters(0) = intDrawWidth 'line width
			dblParameters(1) = dblCurrentX + sngSize / 2 * Math.Cos(ic * Math.PI / 6) + intXOffset
			dblParameters(2) = dblCurrentY - sngSize / 2 * Math.Sin(ic * Math.PI / 6) + intYOffset
			dblParameters(3) = dblCurrentX + sngSize * 0.35 * Math.Cos(ic * Math.PI / 6) + intXOffset
			dblParameters(4) = dblCurrentY - sngSize * 0.35 * Math.Sin(ic * Math.PI / 6) + intYOffset
			Call WritePath(intNPaths, "Line", "Black", "", "l", dblParameters)

		Next ic
	End Sub

End Class
