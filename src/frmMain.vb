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

	''' <summary>
	''' Disposing is True only on an explicit Dispose call, not from the finalizer, so owned
	''' components are released only then. MyBase.Dispose runs in both cases.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			' components stays Nothing when the form owns no container-held components, and this
			' check avoids a null reference in that case.
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	''' <summary>
	''' WithEvents lets handlers bind to these controls through Handles clauses. The dialogs and
	''' ToolTip1 are declared without it, so their events cannot be bound that way.
	''' </summary>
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

	Private isChangingLanguage As Boolean

End Class
