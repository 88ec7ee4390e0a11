<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnalyze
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
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdYearTable As System.Windows.Forms.Button
	Public WithEvents DeltaT As System.Windows.Forms.Button
	Public WithEvents optbothDB As System.Windows.Forms.RadioButton
	Public WithEvents optSAAO As System.Windows.Forms.RadioButton
	Public WithEvents optINMS As System.Windows.Forms.RadioButton
	Public WithEvents fraDB As System.Windows.Forms.GroupBox
	Public WithEvents optMorning As System.Windows.Forms.RadioButton
	Public WithEvents optEvening As System.Windows.Forms.RadioButton
	Public WithEvents fraMornEve As System.Windows.Forms.GroupBox
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cboCriterion As System.Windows.Forms.ComboBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdYearTable = New System.Windows.Forms.Button
        Me.DeltaT = New System.Windows.Forms.Button
        Me.fraDB = New System.Windows.Forms.GroupBox
        Me.optbothDB = New System.Windows.Forms.RadioButton
        Me.optSAAO = New System.Windows.Forms.RadioButton
        Me.optINMS = New System.Windows.Forms.RadioButton
        Me.fraMornEve = New System.Windows.Forms.GroupBox
        Me.optMorning = New System.Windows.Forms.RadioButton
        Me.optEvening = New System.Windows.Forms.RadioButton
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cboCriterion = New System.Windows.Forms.ComboBox
        Me.cmdDefault = New System.Windows.Forms.Button
        Me.cboApparition = New System.Windows.Forms.ComboBox
        Me.lblCriterion = New System.Windows.Forms.Label
        Me.lblApparition = New System.Windows.Forms.Label
        Me.fraDB.SuspendLayout()
        Me.fraMornEve.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(186, 153)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdYearTable
        '
        Me.cmdYearTable.BackColor = System.Drawing.SystemColors.Control
        Me.cmdYearTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdYearTable.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdYearTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdYearTable.Location = New System.Drawing.Point(186, 68)
        Me.cmdYearTable.Name = "cmdYearTable"
        Me.cmdYearTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdYearTable.Size = New System.Drawing.Size(57, 40)
        Me.cmdYearTable.TabIndex = 21
        Me.cmdYearTable.Text = "Year Table"
        Me.cmdYearTable.UseVisualStyleBackColor = False
        '
        'DeltaT
        '
        Me.DeltaT.BackColor = System.Drawing.SystemColors.Control
        Me.DeltaT.Cursor = System.Windows.Forms.Cursors.Default
        Me.DeltaT.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DeltaT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DeltaT.Location = New System.Drawing.Point(121, 68)
        Me.DeltaT.Name = "DeltaT"
        Me.DeltaT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DeltaT.Size = New System.Drawing.Size(57, 40)
        Me.DeltaT.TabIndex = 20
        Me.DeltaT.Text = "DeltaT test"
        Me.DeltaT.UseVisualStyleBackColor = False
        '
        'fraDB
        '
        Me.fraDB.BackColor = System.Drawing.SystemColors.Control
        Me.fraDB.Controls.Add(Me.optbothDB)
        Me.fraDB.Controls.Add(Me.optSAAO)
        Me.fraDB.Controls.Add(Me.optINMS)
        Me.fraDB.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraDB.Location = New System.Drawing.Point(8, 82)
        Me.fraDB.Name = "fraDB"
        Me.fraDB.Padding = New System.Windows.Forms.Padding(0)
        Me.fraDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDB.Size = New System.Drawing.Size(105, 91)
        Me.fraDB.TabIndex = 15
        Me.fraDB.TabStop = False
        Me.fraDB.Text = "Database"
        '
        'optbothDB
        '
        Me.optbothDB.BackColor = System.Drawing.SystemColors.Control
        Me.optbothDB.Cursor = System.Windows.Forms.Cursors.Default
        Me.optbothDB.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optbothDB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optbothDB.Location = New System.Drawing.Point(8, 66)
        Me.optbothDB.Name = "optbothDB"
        Me.optbothDB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optbothDB.Size = New System.Drawing.Size(89, 17)
        Me.optbothDB.TabIndex = 18
        Me.optbothDB.TabStop = True
        Me.optbothDB.Text = "Both"
        Me.optbothDB.UseVisualStyleBackColor = False
        '
        'optSAAO
        '
        Me.optSAAO.BackColor = System.Drawing.SystemColors.Control
        Me.optSAAO.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSAAO.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSAAO.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSAAO.Location = New System.Drawing.Point(8, 41)
        Me.optSAAO.Name = "optSAAO"
        Me.optSAAO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSAAO.Size = New System.Drawing.Size(89, 17)
        Me.optSAAO.TabIndex = 17
        Me.optSAAO.TabStop = True
        Me.optSAAO.Text = "SAAO"
        Me.optSAAO.UseVisualStyleBackColor = False
        '
        'optINMS
        '
        Me.optINMS.BackColor = System.Drawing.SystemColors.Control
        Me.optINMS.Checked = True
        Me.optINMS.Cursor = System.Windows.Forms.Cursors.Default
        Me.optINMS.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optINMS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optINMS.Location = New System.Drawing.Point(8, 16)
        Me.optINMS.Name = "optINMS"
        Me.optINMS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optINMS.Size = New System.Drawing.Size(89, 17)
        Me.optINMS.TabIndex = 16
        Me.optINMS.TabStop = True
        Me.optINMS.Text = "New Moon Soc"
        Me.optINMS.UseVisualStyleBackColor = False
        '
        'fraMornEve
        '
        Me.fraMornEve.BackColor = System.Drawing.SystemColors.Control
        Me.fraMornEve.Controls.Add(Me.optMorning)
        Me.fraMornEve.Controls.Add(Me.optEvening)
        Me.fraMornEve.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraMornEve.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraMornEve.Location = New System.Drawing.Point(8, 8)
        Me.fraMornEve.Name = "fraMornEve"
        Me.fraMornEve.Padding = New System.Windows.Forms.Padding(0)
        Me.fraMornEve.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraMornEve.Size = New System.Drawing.Size(105, 66)
        Me.fraMornEve.TabIndex = 2
        Me.fraMornEve.TabStop = False
        Me.fraMornEve.Text = "Morning/Evening"
        '
        'optMorning
        '
        Me.optMorning.BackColor = System.Drawing.SystemColors.Control
        Me.optMorning.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMorning.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMorning.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMorning.Location = New System.Drawing.Point(8, 41)
        Me.optMorning.Name = "optMorning"
        Me.optMorning.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMorning.Size = New System.Drawing.Size(89, 17)
        Me.optMorning.TabIndex = 4
        Me.optMorning.TabStop = True
        Me.optMorning.Text = "Old/Morning"
        Me.optMorning.UseVisualStyleBackColor = False
        '
        'optEvening
        '
        Me.optEvening.BackColor = System.Drawing.SystemColors.Control
        Me.optEvening.Checked = True
        Me.optEvening.Cursor = System.Windows.Forms.Cursors.Default
        Me.optEvening.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optEvening.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optEvening.Location = New System.Drawing.Point(8, 16)
        Me.optEvening.Name = "optEvening"
        Me.optEvening.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optEvening.Size = New System.Drawing.Size(89, 17)
        Me.optEvening.TabIndex = 3
        Me.optEvening.TabStop = True
        Me.optEvening.Text = "New/Evening"
        Me.optEvening.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(251, 153)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(57, 20)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cboCriterion
        '
        Me.cboCriterion.BackColor = System.Drawing.SystemColors.Window
        Me.cboCriterion.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboCriterion.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCriterion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboCriterion.Location = New System.Drawing.Point(186, 8)
        Me.cboCriterion.Name = "cboCriterion"
        Me.cboCriterion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboCriterion.Size = New System.Drawing.Size(113, 22)
        Me.cboCriterion.TabIndex = 0
        Me.cboCriterion.Text = "None, table only"
        '
        'cmdDefault
        '
        Me.cmdDefault.Location = New System.Drawing.Point(121, 153)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
        Me.cmdDefault.TabIndex = 23
        Me.cmdDefault.Text = "Default"
        Me.cmdDefault.UseVisualStyleBackColor = True
        '
        'cboApparition
        '
        Me.cboApparition.FormattingEnabled = True
        Me.cboApparition.Location = New System.Drawing.Point(186, 38)
        Me.cboApparition.Name = "cboApparition"
        Me.cboApparition.Size = New System.Drawing.Size(113, 22)
        Me.cboApparition.TabIndex = 24
        Me.cboApparition.Text = "Higher"
        '
        'lblCriterion
        '
        Me.lblCriterion.Location = New System.Drawing.Point(121, 10)
        Me.lblCriterion.Name = "lblCriterion"
        Me.lblCriterion.Size = New System.Drawing.Size(57, 17)
        Me.lblCriterion.TabIndex = 25
        Me.lblCriterion.Text = "Criterion"
        '
        'lblApparition
        '
        Me.lblApparition.Location = New System.Drawing.Point(121, 40)
        Me.lblApparition.Name = "lblApparition"
        Me.lblApparition.Size = New System.Drawing.Size(57, 17)
        Me.lblApparition.TabIndex = 26
        Me.lblApparition.Text = "Appatition"
        '
        'frmAnalyze
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(316, 181)
        Me.Controls.Add(Me.lblApparition)
        Me.Controls.Add(Me.lblCriterion)
        Me.Controls.Add(Me.cboApparition)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdYearTable)
        Me.Controls.Add(Me.DeltaT)
        Me.Controls.Add(Me.fraDB)
        Me.Controls.Add(Me.fraMornEve)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cboCriterion)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 24)
        Me.Name = "frmAnalyze"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Analyze Sightings"
        Me.fraDB.ResumeLayout(False)
        Me.fraMornEve.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
    Friend WithEvents cboApparition As System.Windows.Forms.ComboBox
    Friend WithEvents lblCriterion As System.Windows.Forms.Label
    Friend WithEvents lblApparition As System.Windows.Forms.Label
#End Region
End Class
