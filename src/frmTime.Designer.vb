<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTime
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents txtSeconds As System.Windows.Forms.TextBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents opt24Hr As System.Windows.Forms.RadioButton
	Public WithEvents optAmPm As System.Windows.Forms.RadioButton
	Public WithEvents fra24Hr As System.Windows.Forms.GroupBox
	Public WithEvents opt2 As System.Windows.Forms.RadioButton
	Public WithEvents opt1 As System.Windows.Forms.RadioButton
	Public WithEvents fraNTime As System.Windows.Forms.GroupBox
	Public WithEvents optAM As System.Windows.Forms.RadioButton
	Public WithEvents optPM As System.Windows.Forms.RadioButton
	Public WithEvents fraAMPM As System.Windows.Forms.GroupBox
	Public WithEvents txtMinutes As System.Windows.Forms.TextBox
	Public WithEvents txtHours As System.Windows.Forms.TextBox
	Public WithEvents cboTimeType As System.Windows.Forms.ComboBox
	Public WithEvents lblTimeType As System.Windows.Forms.Label
	Public WithEvents lblHours As System.Windows.Forms.Label
	Public WithEvents lblMinutes As System.Windows.Forms.Label
	Public WithEvents lblSeconds As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTime))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtSeconds = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.fra24Hr = New System.Windows.Forms.GroupBox
        Me.opt24Hr = New System.Windows.Forms.RadioButton
        Me.optAmPm = New System.Windows.Forms.RadioButton
        Me.fraNTime = New System.Windows.Forms.GroupBox
        Me.opt2 = New System.Windows.Forms.RadioButton
        Me.opt1 = New System.Windows.Forms.RadioButton
        Me.fraAMPM = New System.Windows.Forms.GroupBox
        Me.optAM = New System.Windows.Forms.RadioButton
        Me.optPM = New System.Windows.Forms.RadioButton
        Me.txtMinutes = New System.Windows.Forms.TextBox
        Me.txtHours = New System.Windows.Forms.TextBox
        Me.cboTimeType = New System.Windows.Forms.ComboBox
        Me.lblTimeType = New System.Windows.Forms.Label
        Me.lblHours = New System.Windows.Forms.Label
        Me.lblMinutes = New System.Windows.Forms.Label
        Me.lblSeconds = New System.Windows.Forms.Label
        Me.cmdDefault = New System.Windows.Forms.Button
        Me.fra24Hr.SuspendLayout()
        Me.fraNTime.SuspendLayout()
        Me.fraAMPM.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSeconds
        '
        Me.txtSeconds.AcceptsReturn = True
        Me.txtSeconds.BackColor = System.Drawing.SystemColors.Window
        Me.txtSeconds.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSeconds.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSeconds.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSeconds.Location = New System.Drawing.Point(73, 94)
        Me.txtSeconds.MaxLength = 0
        Me.txtSeconds.Name = "txtSeconds"
        Me.txtSeconds.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSeconds.Size = New System.Drawing.Size(81, 20)
        Me.txtSeconds.TabIndex = 18
        Me.txtSeconds.Text = "0"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(113, 196)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(178, 196)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(57, 20)
        Me.cmdOK.TabIndex = 16
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'fra24Hr
        '
        Me.fra24Hr.BackColor = System.Drawing.SystemColors.Control
        Me.fra24Hr.Controls.Add(Me.opt24Hr)
        Me.fra24Hr.Controls.Add(Me.optAmPm)
        Me.fra24Hr.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fra24Hr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fra24Hr.Location = New System.Drawing.Point(162, 38)
        Me.fra24Hr.Name = "fra24Hr"
        Me.fra24Hr.Padding = New System.Windows.Forms.Padding(0)
        Me.fra24Hr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fra24Hr.Size = New System.Drawing.Size(73, 66)
        Me.fra24Hr.TabIndex = 13
        Me.fra24Hr.TabStop = False
        Me.fra24Hr.Text = "Mode"
        '
        'opt24Hr
        '
        Me.opt24Hr.BackColor = System.Drawing.SystemColors.Control
        Me.opt24Hr.Checked = True
        Me.opt24Hr.Cursor = System.Windows.Forms.Cursors.Default
        Me.opt24Hr.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opt24Hr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.opt24Hr.Location = New System.Drawing.Point(8, 41)
        Me.opt24Hr.Name = "opt24Hr"
        Me.opt24Hr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.opt24Hr.Size = New System.Drawing.Size(57, 17)
        Me.opt24Hr.TabIndex = 15
        Me.opt24Hr.TabStop = True
        Me.opt24Hr.Text = "24 hr"
        Me.opt24Hr.UseVisualStyleBackColor = False
        '
        'optAmPm
        '
        Me.optAmPm.BackColor = System.Drawing.SystemColors.Control
        Me.optAmPm.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAmPm.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAmPm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAmPm.Location = New System.Drawing.Point(8, 16)
        Me.optAmPm.Name = "optAmPm"
        Me.optAmPm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAmPm.Size = New System.Drawing.Size(57, 17)
        Me.optAmPm.TabIndex = 14
        Me.optAmPm.TabStop = True
        Me.optAmPm.Text = "am/pm"
        Me.optAmPm.UseVisualStyleBackColor = False
        '
        'fraNTime
        '
        Me.fraNTime.BackColor = System.Drawing.SystemColors.Control
        Me.fraNTime.Controls.Add(Me.opt2)
        Me.fraNTime.Controls.Add(Me.opt1)
        Me.fraNTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraNTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraNTime.Location = New System.Drawing.Point(8, 122)
        Me.fraNTime.Name = "fraNTime"
        Me.fraNTime.Padding = New System.Windows.Forms.Padding(0)
        Me.fraNTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraNTime.Size = New System.Drawing.Size(146, 66)
        Me.fraNTime.TabIndex = 10
        Me.fraNTime.TabStop = False
        Me.fraNTime.Text = "Occurance"
        '
        'opt2
        '
        Me.opt2.BackColor = System.Drawing.SystemColors.Control
        Me.opt2.Cursor = System.Windows.Forms.Cursors.Default
        Me.opt2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opt2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.opt2.Location = New System.Drawing.Point(8, 41)
        Me.opt2.Name = "opt2"
        Me.opt2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.opt2.Size = New System.Drawing.Size(73, 17)
        Me.opt2.TabIndex = 12
        Me.opt2.TabStop = True
        Me.opt2.Text = "2nd time"
        Me.opt2.UseVisualStyleBackColor = False
        '
        'opt1
        '
        Me.opt1.BackColor = System.Drawing.SystemColors.Control
        Me.opt1.Checked = True
        Me.opt1.Cursor = System.Windows.Forms.Cursors.Default
        Me.opt1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opt1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.opt1.Location = New System.Drawing.Point(8, 16)
        Me.opt1.Name = "opt1"
        Me.opt1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.opt1.Size = New System.Drawing.Size(73, 17)
        Me.opt1.TabIndex = 11
        Me.opt1.TabStop = True
        Me.opt1.Text = "1st time"
        Me.opt1.UseVisualStyleBackColor = False
        '
        'fraAMPM
        '
        Me.fraAMPM.BackColor = System.Drawing.SystemColors.Control
        Me.fraAMPM.Controls.Add(Me.optAM)
        Me.fraAMPM.Controls.Add(Me.optPM)
        Me.fraAMPM.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraAMPM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraAMPM.Location = New System.Drawing.Point(162, 112)
        Me.fraAMPM.Name = "fraAMPM"
        Me.fraAMPM.Padding = New System.Windows.Forms.Padding(0)
        Me.fraAMPM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraAMPM.Size = New System.Drawing.Size(73, 76)
        Me.fraAMPM.TabIndex = 7
        Me.fraAMPM.TabStop = False
        Me.fraAMPM.Text = "am/pm"
        '
        'optAM
        '
        Me.optAM.BackColor = System.Drawing.SystemColors.Control
        Me.optAM.Checked = True
        Me.optAM.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAM.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAM.Location = New System.Drawing.Point(8, 16)
        Me.optAM.Name = "optAM"
        Me.optAM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAM.Size = New System.Drawing.Size(49, 17)
        Me.optAM.TabIndex = 9
        Me.optAM.TabStop = True
        Me.optAM.Text = "a.m."
        Me.optAM.UseVisualStyleBackColor = False
        '
        'optPM
        '
        Me.optPM.BackColor = System.Drawing.SystemColors.Control
        Me.optPM.Cursor = System.Windows.Forms.Cursors.Default
        Me.optPM.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optPM.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optPM.Location = New System.Drawing.Point(8, 41)
        Me.optPM.Name = "optPM"
        Me.optPM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optPM.Size = New System.Drawing.Size(49, 17)
        Me.optPM.TabIndex = 8
        Me.optPM.TabStop = True
        Me.optPM.Text = "p.m."
        Me.optPM.UseVisualStyleBackColor = False
        '
        'txtMinutes
        '
        Me.txtMinutes.AcceptsReturn = True
        Me.txtMinutes.BackColor = System.Drawing.SystemColors.Window
        Me.txtMinutes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinutes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMinutes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMinutes.Location = New System.Drawing.Point(73, 66)
        Me.txtMinutes.MaxLength = 0
        Me.txtMinutes.Name = "txtMinutes"
        Me.txtMinutes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinutes.Size = New System.Drawing.Size(81, 20)
        Me.txtMinutes.TabIndex = 6
        Me.txtMinutes.Text = "0"
        '
        'txtHours
        '
        Me.txtHours.AcceptsReturn = True
        Me.txtHours.BackColor = System.Drawing.SystemColors.Window
        Me.txtHours.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHours.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHours.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHours.Location = New System.Drawing.Point(73, 38)
        Me.txtHours.MaxLength = 0
        Me.txtHours.Name = "txtHours"
        Me.txtHours.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHours.Size = New System.Drawing.Size(81, 20)
        Me.txtHours.TabIndex = 5
        Me.txtHours.Text = "12"
        '
        'cboTimeType
        '
        Me.cboTimeType.BackColor = System.Drawing.SystemColors.Window
        Me.cboTimeType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboTimeType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTimeType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboTimeType.Location = New System.Drawing.Point(73, 8)
        Me.cboTimeType.Name = "cboTimeType"
        Me.cboTimeType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboTimeType.Size = New System.Drawing.Size(97, 22)
        Me.cboTimeType.TabIndex = 4
        Me.cboTimeType.Text = "UTC"
        '
        'lblTimeType
        '
        Me.lblTimeType.BackColor = System.Drawing.SystemColors.Control
        Me.lblTimeType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTimeType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimeType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTimeType.Location = New System.Drawing.Point(8, 10)
        Me.lblTimeType.Name = "lblTimeType"
        Me.lblTimeType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTimeType.Size = New System.Drawing.Size(57, 17)
        Me.lblTimeType.TabIndex = 3
        Me.lblTimeType.Text = "Time Type"
        '
        'lblHours
        '
        Me.lblHours.BackColor = System.Drawing.SystemColors.Control
        Me.lblHours.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHours.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHours.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHours.Location = New System.Drawing.Point(8, 39)
        Me.lblHours.Name = "lblHours"
        Me.lblHours.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHours.Size = New System.Drawing.Size(57, 17)
        Me.lblHours.TabIndex = 2
        Me.lblHours.Text = "Hours"
        '
        'lblMinutes
        '
        Me.lblMinutes.BackColor = System.Drawing.SystemColors.Control
        Me.lblMinutes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMinutes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinutes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMinutes.Location = New System.Drawing.Point(8, 67)
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMinutes.Size = New System.Drawing.Size(57, 17)
        Me.lblMinutes.TabIndex = 1
        Me.lblMinutes.Text = "Minutes"
        '
        'lblSeconds
        '
        Me.lblSeconds.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeconds.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSeconds.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeconds.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeconds.Location = New System.Drawing.Point(8, 95)
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeconds.Size = New System.Drawing.Size(57, 17)
        Me.lblSeconds.TabIndex = 0
        Me.lblSeconds.Text = "Seconds"
        '
        'cmdDefault
        '
        Me.cmdDefault.Location = New System.Drawing.Point(48, 196)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
        Me.cmdDefault.TabIndex = 19
        Me.cmdDefault.Text = "Default"
        Me.cmdDefault.UseVisualStyleBackColor = True
        '
        'frmTime
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(259, 221)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.txtSeconds)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fra24Hr)
        Me.Controls.Add(Me.fraNTime)
        Me.Controls.Add(Me.fraAMPM)
        Me.Controls.Add(Me.txtMinutes)
        Me.Controls.Add(Me.txtHours)
        Me.Controls.Add(Me.cboTimeType)
        Me.Controls.Add(Me.lblTimeType)
        Me.Controls.Add(Me.lblHours)
        Me.Controls.Add(Me.lblMinutes)
        Me.Controls.Add(Me.lblSeconds)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 24)
        Me.Name = "frmTime"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Time"
        Me.fra24Hr.ResumeLayout(False)
        Me.fraNTime.ResumeLayout(False)
        Me.fraAMPM.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
#End Region 
End Class
