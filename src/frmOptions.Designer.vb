Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmOptions
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents chkWomen As System.Windows.Forms.CheckBox
	Public WithEvents txtPopulation As System.Windows.Forms.TextBox
	Public WithEvents txtNWitnesses As System.Windows.Forms.TextBox
	Public WithEvents lblwit As System.Windows.Forms.Label
	Public WithEvents lblPopulation As System.Windows.Forms.Label
	Public WithEvents lblNWitnesses As System.Windows.Forms.Label
	Public WithEvents fraTestimony As System.Windows.Forms.GroupBox
	Public WithEvents optS3 As System.Windows.Forms.RadioButton
	Public WithEvents optS2 As System.Windows.Forms.RadioButton
	Public WithEvents optS1 As System.Windows.Forms.RadioButton
	Public WithEvents optS0 As System.Windows.Forms.RadioButton
	Public WithEvents fraSpeed As System.Windows.Forms.GroupBox
	Public WithEvents optP2 As System.Windows.Forms.RadioButton
	Public WithEvents optP1 As System.Windows.Forms.RadioButton
	Public WithEvents optP0 As System.Windows.Forms.RadioButton
	Public WithEvents fraPlotMode As System.Windows.Forms.GroupBox
	Public WithEvents OptG1 As System.Windows.Forms.RadioButton
	Public WithEvents optG0 As System.Windows.Forms.RadioButton
	Public WithEvents fraGraph As System.Windows.Forms.GroupBox
	Public WithEvents cmdDefault As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents opt2 As System.Windows.Forms.RadioButton
	Public WithEvents opt1 As System.Windows.Forms.RadioButton
	Public WithEvents opt0 As System.Windows.Forms.RadioButton
	Public WithEvents fraPrecision As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.fraTestimony = New System.Windows.Forms.GroupBox
		Me.chkWomen = New System.Windows.Forms.CheckBox
		Me.txtPopulation = New System.Windows.Forms.TextBox
		Me.txtNWitnesses = New System.Windows.Forms.TextBox
		Me.lblwit = New System.Windows.Forms.Label
		Me.lblPopulation = New System.Windows.Forms.Label
		Me.lblNWitnesses = New System.Windows.Forms.Label
		Me.fraSpeed = New System.Windows.Forms.GroupBox
		Me.optS3 = New System.Windows.Forms.RadioButton
		Me.optS2 = New System.Windows.Forms.RadioButton
		Me.optS1 = New System.Windows.Forms.RadioButton
		Me.optS0 = New System.Windows.Forms.RadioButton
		Me.fraPlotMode = New System.Windows.Forms.GroupBox
		Me.optP2 = New System.Windows.Forms.RadioButton
		Me.optP1 = New System.Windows.Forms.RadioButton
		Me.optP0 = New System.Windows.Forms.RadioButton
		Me.fraGraph = New System.Windows.Forms.GroupBox
		Me.OptG1 = New System.Windows.Forms.RadioButton
		Me.optG0 = New System.Windows.Forms.RadioButton
		Me.cmdDefault = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.fraPrecision = New System.Windows.Forms.GroupBox
		Me.opt2 = New System.Windows.Forms.RadioButton
		Me.opt1 = New System.Windows.Forms.RadioButton
		Me.opt0 = New System.Windows.Forms.RadioButton
		Me.fraTestimony.SuspendLayout()
		Me.fraSpeed.SuspendLayout()
		Me.fraPlotMode.SuspendLayout()
		Me.fraGraph.SuspendLayout()
		Me.fraPrecision.SuspendLayout()
		Me.SuspendLayout()
		'
		'fraTestimony
		'
		Me.fraTestimony.BackColor = System.Drawing.SystemColors.Control
		Me.fraTestimony.Controls.Add(Me.chkWomen)
		Me.fraTestimony.Controls.Add(Me.txtPopulation)
		Me.fraTestimony.Controls.Add(Me.txtNWitnesses)
		Me.fraTestimony.Controls.Add(Me.lblwit)
		Me.fraTestimony.Controls.Add(Me.lblPopulation)
		Me.fraTestimony.Controls.Add(Me.lblNWitnesses)
		Me.fraTestimony.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraTestimony.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraTestimony.Location = New System.Drawing.Point(258, 8)
		Me.fraTestimony.Name = "fraTestimony"
		Me.fraTestimony.Padding = New System.Windows.Forms.Padding(0)
		Me.fraTestimony.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraTestimony.Size = New System.Drawing.Size(162, 122)
		Me.fraTestimony.TabIndex = 18
		Me.fraTestimony.TabStop = False
		Me.fraTestimony.Text = "Testimony"
		'
		'chkWomen
		'
		Me.chkWomen.BackColor = System.Drawing.SystemColors.Control
		Me.chkWomen.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkWomen.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkWomen.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkWomen.Location = New System.Drawing.Point(8, 16)
		Me.chkWomen.Name = "chkWomen"
		Me.chkWomen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkWomen.Size = New System.Drawing.Size(97, 17)
		Me.chkWomen.TabIndex = 25
		Me.chkWomen.Text = "Include Women"
		Me.chkWomen.UseVisualStyleBackColor = False
		'
		'txtPopulation
		'
		Me.txtPopulation.AcceptsReturn = True
		Me.txtPopulation.BackColor = System.Drawing.SystemColors.Window
		Me.txtPopulation.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPopulation.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPopulation.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPopulation.Location = New System.Drawing.Point(64, 69)
		Me.txtPopulation.MaxLength = 0
		Me.txtPopulation.Name = "txtPopulation"
		Me.txtPopulation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPopulation.Size = New System.Drawing.Size(89, 20)
		Me.txtPopulation.TabIndex = 22
		Me.txtPopulation.Text = "700000"
		'
		'txtNWitnesses
		'
		Me.txtNWitnesses.AcceptsReturn = True
		Me.txtNWitnesses.BackColor = System.Drawing.SystemColors.Window
		Me.txtNWitnesses.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtNWitnesses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtNWitnesses.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtNWitnesses.Location = New System.Drawing.Point(113, 41)
		Me.txtNWitnesses.MaxLength = 0
		Me.txtNWitnesses.Name = "txtNWitnesses"
		Me.txtNWitnesses.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtNWitnesses.Size = New System.Drawing.Size(41, 20)
		Me.txtNWitnesses.TabIndex = 19
		Me.txtNWitnesses.Text = "2"
		'
		'lblwit
		'
		Me.lblwit.BackColor = System.Drawing.SystemColors.Control
		Me.lblwit.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblwit.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblwit.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblwit.Location = New System.Drawing.Point(8, 97)
		Me.lblwit.Name = "lblwit"
		Me.lblwit.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblwit.Size = New System.Drawing.Size(145, 17)
		Me.lblwit.TabIndex = 23
		Me.lblwit.Text = "Likely obs."
		'
		'lblPopulation
		'
		Me.lblPopulation.BackColor = System.Drawing.SystemColors.Control
		Me.lblPopulation.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPopulation.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPopulation.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPopulation.Location = New System.Drawing.Point(8, 70)
		Me.lblPopulation.Name = "lblPopulation"
		Me.lblPopulation.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPopulation.Size = New System.Drawing.Size(57, 17)
		Me.lblPopulation.TabIndex = 21
		Me.lblPopulation.Text = "Population"
		'
		'lblNWitnesses
		'
		Me.lblNWitnesses.BackColor = System.Drawing.SystemColors.Control
		Me.lblNWitnesses.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblNWitnesses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNWitnesses.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblNWitnesses.Location = New System.Drawing.Point(8, 42)
		Me.lblNWitnesses.Name = "lblNWitnesses"
		Me.lblNWitnesses.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblNWitnesses.Size = New System.Drawing.Size(97, 17)
		Me.lblNWitnesses.TabIndex = 20
		Me.lblNWitnesses.Text = "No. of Witnesses"
		'
		'fraSpeed
		'
		Me.fraSpeed.BackColor = System.Drawing.SystemColors.Control
		Me.fraSpeed.Controls.Add(Me.optS3)
		Me.fraSpeed.Controls.Add(Me.optS2)
		Me.fraSpeed.Controls.Add(Me.optS1)
		Me.fraSpeed.Controls.Add(Me.optS0)
		Me.fraSpeed.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraSpeed.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraSpeed.Location = New System.Drawing.Point(8, 107)
		Me.fraSpeed.Name = "fraSpeed"
		Me.fraSpeed.Padding = New System.Windows.Forms.Padding(0)
		Me.fraSpeed.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraSpeed.Size = New System.Drawing.Size(137, 116)
		Me.fraSpeed.TabIndex = 12
		Me.fraSpeed.TabStop = False
		Me.fraSpeed.Text = "Speed probability calc."
		'
		'optS3
		'
		Me.optS3.BackColor = System.Drawing.SystemColors.Control
		Me.optS3.Cursor = System.Windows.Forms.Cursors.Default
		Me.optS3.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optS3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optS3.Location = New System.Drawing.Point(8, 91)
		Me.optS3.Name = "optS3"
		Me.optS3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optS3.Size = New System.Drawing.Size(121, 17)
		Me.optS3.TabIndex = 16
		Me.optS3.TabStop = True
		Me.optS3.Text = "V. Slow, not better"
		Me.optS3.UseVisualStyleBackColor = False
		'
		'optS2
		'
		Me.optS2.BackColor = System.Drawing.SystemColors.Control
		Me.optS2.Checked = True
		Me.optS2.Cursor = System.Windows.Forms.Cursors.Default
		Me.optS2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optS2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optS2.Location = New System.Drawing.Point(8, 66)
		Me.optS2.Name = "optS2"
		Me.optS2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optS2.Size = New System.Drawing.Size(121, 17)
		Me.optS2.TabIndex = 15
		Me.optS2.TabStop = True
		Me.optS2.Text = "Normal, accurate"
		Me.optS2.UseVisualStyleBackColor = False
		'
		'optS1
		'
		Me.optS1.BackColor = System.Drawing.SystemColors.Control
		Me.optS1.Cursor = System.Windows.Forms.Cursors.Default
		Me.optS1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optS1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optS1.Location = New System.Drawing.Point(8, 41)
		Me.optS1.Name = "optS1"
		Me.optS1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optS1.Size = New System.Drawing.Size(121, 17)
		Me.optS1.TabIndex = 14
		Me.optS1.TabStop = True
		Me.optS1.Text = "Fast, less accurate"
		Me.optS1.UseVisualStyleBackColor = False
		'
		'optS0
		'
		Me.optS0.BackColor = System.Drawing.SystemColors.Control
		Me.optS0.Cursor = System.Windows.Forms.Cursors.Default
		Me.optS0.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optS0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optS0.Location = New System.Drawing.Point(8, 16)
		Me.optS0.Name = "optS0"
		Me.optS0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optS0.Size = New System.Drawing.Size(121, 17)
		Me.optS0.TabIndex = 13
		Me.optS0.TabStop = True
		Me.optS0.Text = "V. fast, inaccurate"
		Me.optS0.UseVisualStyleBackColor = False
		'
		'fraPlotMode
		'
		Me.fraPlotMode.BackColor = System.Drawing.SystemColors.Control
		Me.fraPlotMode.Controls.Add(Me.optP2)
		Me.fraPlotMode.Controls.Add(Me.optP1)
		Me.fraPlotMode.Controls.Add(Me.optP0)
		Me.fraPlotMode.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraPlotMode.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraPlotMode.Location = New System.Drawing.Point(153, 82)
		Me.fraPlotMode.Name = "fraPlotMode"
		Me.fraPlotMode.Padding = New System.Windows.Forms.Padding(0)
		Me.fraPlotMode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraPlotMode.Size = New System.Drawing.Size(97, 91)
		Me.fraPlotMode.TabIndex = 9
		Me.fraPlotMode.TabStop = False
		Me.fraPlotMode.Text = "Plot Mode"
		'
		'optP2
		'
		Me.optP2.BackColor = System.Drawing.SystemColors.Control
		Me.optP2.Cursor = System.Windows.Forms.Cursors.Default
		Me.optP2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optP2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optP2.Location = New System.Drawing.Point(8, 41)
		Me.optP2.Name = "optP2"
		Me.optP2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optP2.Size = New System.Drawing.Size(81, 17)
		Me.optP2.TabIndex = 17
		Me.optP2.TabStop = True
		Me.optP2.Text = "Proportional"
		Me.optP2.UseVisualStyleBackColor = False
		'
		'optP1
		'
		Me.optP1.BackColor = System.Drawing.SystemColors.Control
		Me.optP1.Cursor = System.Windows.Forms.Cursors.Default
		Me.optP1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optP1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optP1.Location = New System.Drawing.Point(8, 66)
		Me.optP1.Name = "optP1"
		Me.optP1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optP1.Size = New System.Drawing.Size(81, 17)
		Me.optP1.TabIndex = 11
		Me.optP1.TabStop = True
		Me.optP1.Text = "Sketch"
		Me.optP1.UseVisualStyleBackColor = False
		'
		'optP0
		'
		Me.optP0.BackColor = System.Drawing.SystemColors.Control
		Me.optP0.Checked = True
		Me.optP0.Cursor = System.Windows.Forms.Cursors.Default
		Me.optP0.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optP0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optP0.Location = New System.Drawing.Point(8, 16)
		Me.optP0.Name = "optP0"
		Me.optP0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optP0.Size = New System.Drawing.Size(81, 17)
		Me.optP0.TabIndex = 10
		Me.optP0.TabStop = True
		Me.optP0.Text = "Full graph"
		Me.optP0.UseVisualStyleBackColor = False
		'
		'fraGraph
		'
		Me.fraGraph.BackColor = System.Drawing.SystemColors.Control
		Me.fraGraph.Controls.Add(Me.OptG1)
		Me.fraGraph.Controls.Add(Me.optG0)
		Me.fraGraph.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraGraph.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraGraph.Location = New System.Drawing.Point(153, 8)
		Me.fraGraph.Name = "fraGraph"
		Me.fraGraph.Padding = New System.Windows.Forms.Padding(0)
		Me.fraGraph.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraGraph.Size = New System.Drawing.Size(97, 66)
		Me.fraGraph.TabIndex = 7
		Me.fraGraph.TabStop = False
		Me.fraGraph.Text = "Moon calc. mode"
		'
		'OptG1
		'
		Me.OptG1.BackColor = System.Drawing.SystemColors.Control
		Me.OptG1.Cursor = System.Windows.Forms.Cursors.Default
		Me.OptG1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OptG1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptG1.Location = New System.Drawing.Point(8, 41)
		Me.OptG1.Name = "OptG1"
		Me.OptG1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OptG1.Size = New System.Drawing.Size(81, 17)
		Me.OptG1.TabIndex = 24
		Me.OptG1.TabStop = True
		Me.OptG1.Text = "By criterion"
		Me.OptG1.UseVisualStyleBackColor = False
		'
		'optG0
		'
		Me.optG0.BackColor = System.Drawing.SystemColors.Control
		Me.optG0.Checked = True
		Me.optG0.Cursor = System.Windows.Forms.Cursors.Default
		Me.optG0.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optG0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optG0.Location = New System.Drawing.Point(8, 16)
		Me.optG0.Name = "optG0"
		Me.optG0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optG0.Size = New System.Drawing.Size(81, 17)
		Me.optG0.TabIndex = 8
		Me.optG0.TabStop = True
		Me.optG0.Text = "Photometric"
		Me.optG0.UseVisualStyleBackColor = False
		'
		'cmdDefault
		'
		Me.cmdDefault.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDefault.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDefault.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDefault.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDefault.Location = New System.Drawing.Point(233, 203)
		Me.cmdDefault.Name = "cmdDefault"
		Me.cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
		Me.cmdDefault.TabIndex = 6
		Me.cmdDefault.Text = "Default"
		Me.cmdDefault.UseVisualStyleBackColor = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(298, 203)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
		Me.cmdCancel.TabIndex = 5
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(363, 203)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(57, 20)
		Me.cmdOK.TabIndex = 4
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'fraPrecision
		'
		Me.fraPrecision.BackColor = System.Drawing.SystemColors.Control
		Me.fraPrecision.Controls.Add(Me.opt2)
		Me.fraPrecision.Controls.Add(Me.opt1)
		Me.fraPrecision.Controls.Add(Me.opt0)
		Me.fraPrecision.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraPrecision.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraPrecision.Location = New System.Drawing.Point(8, 8)
		Me.fraPrecision.Name = "fraPrecision"
		Me.fraPrecision.Padding = New System.Windows.Forms.Padding(0)
		Me.fraPrecision.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraPrecision.Size = New System.Drawing.Size(137, 91)
		Me.fraPrecision.TabIndex = 0
		Me.fraPrecision.TabStop = False
		Me.fraPrecision.Text = "Precision"
		'
		'opt2
		'
		Me.opt2.BackColor = System.Drawing.SystemColors.Control
		Me.opt2.Cursor = System.Windows.Forms.Cursors.Default
		Me.opt2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.opt2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.opt2.Location = New System.Drawing.Point(8, 66)
		Me.opt2.Name = "opt2"
		Me.opt2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.opt2.Size = New System.Drawing.Size(121, 17)
		Me.opt2.TabIndex = 3
		Me.opt2.TabStop = True
		Me.opt2.Text = "Way overprecise"
		Me.opt2.UseVisualStyleBackColor = False
		'
		'opt1
		'
		Me.opt1.BackColor = System.Drawing.SystemColors.Control
		Me.opt1.Cursor = System.Windows.Forms.Cursors.Default
		Me.opt1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.opt1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.opt1.Location = New System.Drawing.Point(8, 41)
		Me.opt1.Name = "opt1"
		Me.opt1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.opt1.Size = New System.Drawing.Size(121, 17)
		Me.opt1.TabIndex = 2
		Me.opt1.TabStop = True
		Me.opt1.Text = "Overprecise"
		Me.opt1.UseVisualStyleBackColor = False
		'
		'opt0
		'
		Me.opt0.BackColor = System.Drawing.SystemColors.Control
		Me.opt0.Checked = True
		Me.opt0.Cursor = System.Windows.Forms.Cursors.Default
		Me.opt0.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.opt0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.opt0.Location = New System.Drawing.Point(8, 16)
		Me.opt0.Name = "opt0"
		Me.opt0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.opt0.Size = New System.Drawing.Size(121, 17)
		Me.opt0.TabIndex = 1
		Me.opt0.TabStop = True
		Me.opt0.Text = "Normal"
		Me.opt0.UseVisualStyleBackColor = False
		'
		'frmOptions
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(428, 231)
		Me.Controls.Add(Me.fraTestimony)
		Me.Controls.Add(Me.fraSpeed)
		Me.Controls.Add(Me.fraPlotMode)
		Me.Controls.Add(Me.fraGraph)
		Me.Controls.Add(Me.cmdDefault)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.fraPrecision)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "frmOptions"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "Options"
		Me.fraTestimony.ResumeLayout(False)
		Me.fraTestimony.PerformLayout()
		Me.fraSpeed.ResumeLayout(False)
		Me.fraPlotMode.ResumeLayout(False)
		Me.fraGraph.ResumeLayout(False)
		Me.fraPrecision.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
