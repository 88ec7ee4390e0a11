' The main window sets its captions for the current language, rescales its controls when resized,
' and converts body names between internal and displayed form. setLanguage takes every caption
' from strTexts, where each text has one entry per language at consecutive indices, and then
' rebuilds the option combos so their entries match the new language. MyRedraw records the control
' layout the first time it runs after the window handle exists, and scales that layout on every
' later resize. TranslateHBody and UnTranslateHBody map names in opposite directions, using the
' same text offsets and star table.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			' Only the designer's component container is released here; the controls themselves
			' are handled by the base Dispose.
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdRand As System.Windows.Forms.Button
	Public WithEvents cmdTable As System.Windows.Forms.Button
	Public WithEvents cmdSave As System.Windows.Forms.Button
	Public WithEvents cmdOptions As System.Windows.Forms.Button
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
	Public CommonDialog1Font As System.Windows.Forms.FontDialog
	Public CommonDialog1Color As System.Windows.Forms.ColorDialog
	Public CommonDialog1Print As System.Windows.Forms.PrintDialog
	Public WithEvents cmdHelp As System.Windows.Forms.Button
	Public WithEvents cmdPrint As System.Windows.Forms.Button
	Public WithEvents cboOption2 As System.Windows.Forms.ComboBox
	Public WithEvents cboOption As System.Windows.Forms.ComboBox
	Public WithEvents optBody As System.Windows.Forms.RadioButton
	Public WithEvents optConvert As System.Windows.Forms.RadioButton
	Public WithEvents lblOutput3 As System.Windows.Forms.Label
	Public WithEvents lblOption2 As System.Windows.Forms.Label
	Public WithEvents lblOption As System.Windows.Forms.Label
	Public WithEvents fraOutput As System.Windows.Forms.GroupBox
	Public WithEvents cmdCriterion As System.Windows.Forms.Button
	Public WithEvents cmdObserver As System.Windows.Forms.Button
	Public WithEvents cmdChangeWeather As System.Windows.Forms.Button
	Public WithEvents cmdChangeLocation As System.Windows.Forms.Button
	Public WithEvents cmdChangeDate As System.Windows.Forms.Button
	Public WithEvents cmdChangeTime As System.Windows.Forms.Button
	Public WithEvents lblCriterion As System.Windows.Forms.Label
	Public WithEvents lblObserver As System.Windows.Forms.Label
	Public WithEvents lblWeather As System.Windows.Forms.Label
	Public WithEvents lblLocation As System.Windows.Forms.Label
	Public WithEvents lblDate As System.Windows.Forms.Label
	Public WithEvents lblTime As System.Windows.Forms.Label
	Public WithEvents fraInput As System.Windows.Forms.GroupBox
	Public WithEvents cmdCRight As System.Windows.Forms.Button
	Public WithEvents cmdT As System.Windows.Forms.Button
	Friend WithEvents lblLanguage As System.Windows.Forms.Label
	Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
	Friend WithEvents cmdExit As System.Windows.Forms.Button
#End Region

	Private blnAllowChange As Boolean

	''' <summary>
	''' True only while cboLanguage is being cleared and refilled, so that selection change can be
	''' told apart from one made by the user.
	''' </summary>
	Private isChangingLanguage As Boolean

	''' <summary>
	''' Each scaled control mapped to its bounds at the first redraw, which are always the basis for
	''' scaling; entries are never removed.
	''' </summary>
	Private udtDesignBounds As New Dictionary(Of Control, Rectangle)
	Private udtDesignSize As Size

	''' <summary>
	''' Sets every caption of the main window from strTexts in intLanguage and fills cboLanguage
	''' with the language names (strTexts 0-7), keeping the chosen body or date type and option.
	''' </summary>
	Friend Sub setLanguage()
		isChangingLanguage = True
		cboLanguage.Items.Clear()
		' Only two items are added, so the SelectedIndex assignment below fails unless intLanguage
		' is 0 or 1. Language 1 shows texts 4 and 6.
		cboLanguage.Items.Add(strTexts(intLanguage * 4))
		cboLanguage.Items.Add(strTexts(intLanguage * 4 + 2))
		cboLanguage.SelectedIndex = intLanguage
		isChangingLanguage = False
		cmdHelp.Text = strTexts(14 + intLanguage)
		cmdExit.Text = strTexts(16 + intLanguage)
		Me.Text = strTexts(22 + intLanguage)
		fraInput.Text = strTexts(24 + intLanguage)
		cmdChangeTime.Text = strTexts(26 + intLanguage)
		cmdChangeDate.Text = strTexts(28 + intLanguage)
		cmdChangeLocation.Text = strTexts(30 + intLanguage)
		cmdChangeWeather.Text = strTexts(32 + intLanguage)
		cmdObserver.Text = strTexts(34 + intLanguage)
		cmdCriterion.Text = strTexts(36 + intLanguage)
		fraOutput.Text = strTexts(38 + intLanguage)
		optBody.Text = strTexts(40 + intLanguage)
		optConvert.Text = strTexts(42 + intLanguage)
		cmdOptions.Text = strTexts(44 + intLanguage)
		cmdPrint.Text = strTexts(46 + intLanguage)
		cmdSave.Text = strTexts(48 + intLanguage)
		cmdCRight.Text = strTexts(50 + intLanguage)
		lblLanguage.Text = strTexts(52 + intLanguage)
		' The criterion type's name is at 866 plus twice the type plus the language, so type 3 in
		' language 1 reads text 873.
		lblCriterion.Text = strTexts(70 + intLanguage) & ": " & strTexts(866 + udtCriterion.intType * 2 + intLanguage)
		' The current selections are saved in intLastPar and intLastPlanet or enmLastDateType
		' before the combos are refilled. When cboOption is empty, nothing is rebuilt.
		If cboOption.Items.Count > 0 Then
			intLastPar = cboOption2.SelectedIndex
			If optBody.Checked Then
				intLastPlanet = cboOption.SelectedIndex
				BodyNameCombo()
				BodyCombo()
			Else
				enmLastDateType = cboOption.SelectedIndex
				DateCombo()
				TimeCombo()
			End If
		End If
	End Sub

	''' <summary>
	''' Scales every control from its bounds when the window was loaded to the client size,
	''' as the dialogs' MyRedraw do, mirrored in right-to-left mode.
	''' </summary>
	Private Sub MyRedraw()
		Dim size As Double
		Dim thisfont As System.Drawing.Font
		Dim location As System.Drawing.Point
		Dim objsize As System.Drawing.Size

		' Until the handle exists the client size is not final, so neither recording nor scaling
		' happens.
		If Not Me.IsHandleCreated Then Exit Sub
		' Only direct children of the form, fraInput and fraOutput are recorded. Controls nested
		' deeper keep their size, and controls added later are never scaled.
		If udtDesignBounds.Count = 0 Then
			udtDesignSize = Me.ClientSize
			For Each ctl As Control In Me.Controls
				udtDesignBounds.Add(ctl, ctl.Bounds)
			Next
			For Each ctl As Control In fraInput.Controls
				udtDesignBounds.Add(ctl, ctl.Bounds)
			Next
			For Each ctl As Control In fraOutput.Controls
				udtDesignBounds.Add(ctl, ctl.Bounds)
			Next
		End If
		' The smaller of the two ratios keeps proportions. A 600 by 400 design shown at 900 by 500
		' gives min(1.5, 1.25) = 1.25, and thus a 10 point font.
		size = Math.Min(Me.ClientSize.Width / udtDesignSize.Width, Me.ClientSize.Height / udtDesignSize.Height)
		' A minimized or collapsed window yields a tiny or zero ratio; it is skipped so controls
		' and fonts are not shrunk to nothing.
		If size < 0.1 Then Exit Sub
		thisfont = New System.Drawing.Font("Arial", CSng(8 * size))
		For Each design As KeyValuePair(Of Control, Rectangle) In udtDesignBounds
			' The parent's client width is passed so that setsize can place controls mirrored when
			' right-to-left is on.
			Main.setsize(design.Value.X, design.Value.Y, design.Value.Width, design.Value.Height, size, design.Key.Parent.ClientSize.Width, location, objsize)
			design.Key.Location = location
			design.Key.Size = objsize
			' One new font object is shared by every control on each redraw.
			design.Key.Font = thisfont
			design.Key.RightToLeft = If(blnRtl, RightToLeft.Yes, RightToLeft.No)
		Next
	End Sub

	''' <summary>
	''' The body's internal name (Sun, Moon, ..., a star's English name) from its name in the list.
	''' </summary>
	Friend Function TranslateHBody(ByVal strName As String) As String
		' Displayed planet names sit at 852 + 2i + language; Mars (i = 4) in language 1 is text
		' 861. Unmatched names are looked up among the stars, then returned unchanged.
		Dim strBodies() As String = {"Sun", "Moon", "Mercury", "Venus", "Mars", "Jupiter", "Saturn"}
		Dim i As Short
		For i = 0 To 6
			If strName = strTexts(852 + 2 * i + intLanguage) Then Return strBodies(i)
		Next
		For i = 0 To intNStars - 1
			If strName = udtStar(i).strName(intLanguage) Then Return udtStar(i).strName(0)
		Next
		Return strName
	End Function

	''' <summary>
	''' The body's name in the current language from its internal name.
	''' </summary>
	Friend Function UnTranslateHBody(ByVal strHBody As String) As String
		Dim strBodies() As String = {"Sun", "Moon", "Mercury", "Venus", "Mars", "Jupiter", "Saturn"}
		' IndexOf gives -1 for names outside the seven bodies, which sends the lookup to the star
		' table.
		Dim i As Short = Array.IndexOf(strBodies, strHBody)
		If i >= 0 Then Return strTexts(852 + 2 * i + intLanguage)
		For i = 0 To intNStars - 1
			If strHBody = udtStar(i).strName(0) Then Return udtStar(i).strName(intLanguage)
		Next
		Return strHBody
	End Function

	''' <summary>
	''' Every resize rescales from the recorded design bounds, so sizes do not drift through
	''' repeated resizing.
	''' </summary>
	Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		MyRedraw()
	End Sub

	Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
		Me.Close()
	End Sub

End Class
