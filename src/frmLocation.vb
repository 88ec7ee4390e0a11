' Designer half of a Windows Forms dialog for entering a place. It holds combo boxes for country,
' city and neighborhood, and text boxes for latitude and longitude with hemisphere radio buttons.
' It also holds a height box, time-zone hour and minute boxes with ahead or behind choices,
' daylight or standard time and automatic or manual options, plus OK, Cancel and Default buttons.
' The constructor builds the controls, Dispose releases them, and the private fields after the
' region keep the dialog's own state.
Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmLocation
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	''' <summary>
	''' The base Form constructor must run first, so that InitializeComponent creates and attaches
	''' the controls to a fully set-up form.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' Managed components are released only on an explicit Dispose, when Disposing is True, and
		' not during finalization, when they may already have been collected.
		If Disposing Then
			' components stays Nothing when no designer component needed a container, so the check
			' avoids a null reference.
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		' The base call always runs, whichever branch was taken, so the form's own window
		' resources are freed.
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	''' <summary>
	''' ToolTip1 is declared without WithEvents, so no Handles clause can bind to its events.
	''' </summary>
	Public ToolTip1 As System.Windows.Forms.ToolTip
	''' <summary>
	''' WithEvents on each control lets event handlers attach through Handles clauses, and Public
	''' exposes the controls to code outside the form.
	''' </summary>
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cboCountry As System.Windows.Forms.ComboBox
	Public WithEvents cboCity As System.Windows.Forms.ComboBox
	Public WithEvents optManual As System.Windows.Forms.RadioButton
	Public WithEvents optAuto As System.Windows.Forms.RadioButton
	Public WithEvents fraAutoTZ As System.Windows.Forms.GroupBox
	Public WithEvents optDST As System.Windows.Forms.RadioButton
	Public WithEvents optST As System.Windows.Forms.RadioButton
	Public WithEvents fraDST As System.Windows.Forms.GroupBox
	Public WithEvents optBehind As System.Windows.Forms.RadioButton
	Public WithEvents optAhead As System.Windows.Forms.RadioButton
	Public WithEvents fraAhead As System.Windows.Forms.GroupBox
	Public WithEvents txtTZM As System.Windows.Forms.TextBox
	Public WithEvents txtTZH As System.Windows.Forms.TextBox
	Public WithEvents txtTZ As System.Windows.Forms.TextBox
	Public WithEvents lblTZM As System.Windows.Forms.Label
	Public WithEvents lblTZ2 As System.Windows.Forms.Label
	Public WithEvents lblTZH As System.Windows.Forms.Label
	Public WithEvents fraTZ As System.Windows.Forms.GroupBox
	Public WithEvents txtHeight As System.Windows.Forms.TextBox
	Public WithEvents optWest As System.Windows.Forms.RadioButton
	Public WithEvents optEast As System.Windows.Forms.RadioButton
	Public WithEvents txtLongSec As System.Windows.Forms.TextBox
	Public WithEvents txtLongMin As System.Windows.Forms.TextBox
	Public WithEvents txtLongDeg As System.Windows.Forms.TextBox
	Public WithEvents txtLong As System.Windows.Forms.TextBox
	Public WithEvents lblLongDeg2 As System.Windows.Forms.Label
	Public WithEvents lblLongSec As System.Windows.Forms.Label
	Public WithEvents lblLongMin As System.Windows.Forms.Label
	Public WithEvents lblLongDeg As System.Windows.Forms.Label
	Public WithEvents fraLongitude As System.Windows.Forms.GroupBox
	Public WithEvents optSouth As System.Windows.Forms.RadioButton
	Public WithEvents optNorth As System.Windows.Forms.RadioButton
	Public WithEvents txtLatDeg As System.Windows.Forms.TextBox
	Public WithEvents txtLatMin As System.Windows.Forms.TextBox
	Public WithEvents txtLatSec As System.Windows.Forms.TextBox
	Public WithEvents txtLat As System.Windows.Forms.TextBox
	Public WithEvents lblLat2 As System.Windows.Forms.Label
	Public WithEvents lblLatDeg As System.Windows.Forms.Label
	Public WithEvents lblLatMin As System.Windows.Forms.Label
	Public WithEvents lblLatSec As System.Windows.Forms.Label
	Public WithEvents fraLatitude As System.Windows.Forms.GroupBox
	Public WithEvents optDeg As System.Windows.Forms.RadioButton
	Public WithEvents optDMS As System.Windows.Forms.RadioButton
	Public WithEvents cboNeighborhood As System.Windows.Forms.ComboBox
	Public WithEvents lblCountry As System.Windows.Forms.Label
	Public WithEvents lblCity As System.Windows.Forms.Label
	Public WithEvents lblHeightM As System.Windows.Forms.Label
	Public WithEvents lblHeight As System.Windows.Forms.Label
	Public WithEvents lblNeighborhood As System.Windows.Forms.Label
	Public WithEvents cmdDefault As System.Windows.Forms.Button
#End Region
	''' <summary>
	''' These fields have no initializers, so the Boolean fields start as False and intNTZ starts at
	''' 0 until code assigns them.
	''' </summary>
	Private blnAllowChange As Boolean
	Private intNTZ As Short
	' number of time zones from GMT
	Private blnNameValid As Boolean
	Private blnCancelled As Boolean
	Private udtMyLocation As Main.Location
End Class
