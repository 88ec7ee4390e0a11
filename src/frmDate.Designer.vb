<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmDate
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
	Public WithEvents optCE As System.Windows.Forms.RadioButton
	Public WithEvents optBCE As System.Windows.Forms.RadioButton
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents txtDayNo As System.Windows.Forms.TextBox
	Public WithEvents txtYear As System.Windows.Forms.TextBox
	Public WithEvents cboMonth As System.Windows.Forms.ComboBox
	Public WithEvents txtDate As System.Windows.Forms.TextBox
	Public WithEvents cboType As System.Windows.Forms.ComboBox
	Public WithEvents lblDayNo As System.Windows.Forms.Label
	Public WithEvents lblYear As System.Windows.Forms.Label
	Public WithEvents lblMonth As System.Windows.Forms.Label
	Public WithEvents lblDate As System.Windows.Forms.Label
	Public WithEvents lblType As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDate))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.optCE = New System.Windows.Forms.RadioButton
        Me.optBCE = New System.Windows.Forms.RadioButton
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.txtDayNo = New System.Windows.Forms.TextBox
        Me.txtYear = New System.Windows.Forms.TextBox
        Me.cboMonth = New System.Windows.Forms.ComboBox
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.lblDayNo = New System.Windows.Forms.Label
        Me.lblYear = New System.Windows.Forms.Label
        Me.lblMonth = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblType = New System.Windows.Forms.Label
        Me.cmdDefault = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'optCE
        '
        Me.optCE.BackColor = System.Drawing.SystemColors.Control
        Me.optCE.Checked = True
        Me.optCE.Cursor = System.Windows.Forms.Cursors.Default
        Me.optCE.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optCE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optCE.Location = New System.Drawing.Point(148, 153)
        Me.optCE.Name = "optCE"
        Me.optCE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optCE.Size = New System.Drawing.Size(49, 17)
        Me.optCE.TabIndex = 13
        Me.optCE.TabStop = True
        Me.optCE.Text = "CE"
        Me.optCE.UseVisualStyleBackColor = False
        '
        'optBCE
        '
        Me.optBCE.BackColor = System.Drawing.SystemColors.Control
        Me.optBCE.Cursor = System.Windows.Forms.Cursors.Default
        Me.optBCE.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optBCE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optBCE.Location = New System.Drawing.Point(92, 153)
        Me.optBCE.Name = "optBCE"
        Me.optBCE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optBCE.Size = New System.Drawing.Size(48, 17)
        Me.optBCE.TabIndex = 12
        Me.optBCE.TabStop = True
        Me.optBCE.Text = "BCE"
        Me.optBCE.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(77, 180)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(140, 180)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(57, 20)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtDayNo
        '
        Me.txtDayNo.AcceptsReturn = True
        Me.txtDayNo.BackColor = System.Drawing.SystemColors.Window
        Me.txtDayNo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDayNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDayNo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDayNo.Location = New System.Drawing.Point(92, 38)
        Me.txtDayNo.MaxLength = 0
        Me.txtDayNo.Name = "txtDayNo"
        Me.txtDayNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDayNo.Size = New System.Drawing.Size(105, 20)
        Me.txtDayNo.TabIndex = 9
        Me.txtDayNo.Text = "20000"
        '
        'txtYear
        '
        Me.txtYear.AcceptsReturn = True
        Me.txtYear.BackColor = System.Drawing.SystemColors.Window
        Me.txtYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtYear.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtYear.Location = New System.Drawing.Point(92, 124)
        Me.txtYear.MaxLength = 0
        Me.txtYear.Name = "txtYear"
        Me.txtYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtYear.Size = New System.Drawing.Size(105, 20)
        Me.txtYear.TabIndex = 7
        Me.txtYear.Text = "2000"
        '
        'cboMonth
        '
        Me.cboMonth.BackColor = System.Drawing.SystemColors.Window
        Me.cboMonth.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboMonth.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMonth.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboMonth.Location = New System.Drawing.Point(92, 94)
        Me.cboMonth.Name = "cboMonth"
        Me.cboMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboMonth.Size = New System.Drawing.Size(105, 22)
        Me.cboMonth.TabIndex = 5
        Me.cboMonth.Text = "January"
        '
        'txtDate
        '
        Me.txtDate.AcceptsReturn = True
        Me.txtDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtDate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDate.Location = New System.Drawing.Point(92, 66)
        Me.txtDate.MaxLength = 0
        Me.txtDate.Name = "txtDate"
        Me.txtDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDate.Size = New System.Drawing.Size(105, 20)
        Me.txtDate.TabIndex = 3
        Me.txtDate.Text = "1"
        '
        'cboType
        '
        Me.cboType.BackColor = System.Drawing.SystemColors.Window
        Me.cboType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboType.Location = New System.Drawing.Point(92, 8)
        Me.cboType.Name = "cboType"
        Me.cboType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboType.Size = New System.Drawing.Size(105, 22)
        Me.cboType.TabIndex = 1
        Me.cboType.Text = "Gregorian"
        '
        'lblDayNo
        '
        Me.lblDayNo.BackColor = System.Drawing.SystemColors.Control
        Me.lblDayNo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDayNo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDayNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDayNo.Location = New System.Drawing.Point(8, 39)
        Me.lblDayNo.Name = "lblDayNo"
        Me.lblDayNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDayNo.Size = New System.Drawing.Size(76, 17)
        Me.lblDayNo.TabIndex = 8
        Me.lblDayNo.Text = "Day number"
        '
        'lblYear
        '
        Me.lblYear.BackColor = System.Drawing.SystemColors.Control
        Me.lblYear.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblYear.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblYear.Location = New System.Drawing.Point(8, 125)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblYear.Size = New System.Drawing.Size(76, 17)
        Me.lblYear.TabIndex = 6
        Me.lblYear.Text = "Year"
        '
        'lblMonth
        '
        Me.lblMonth.BackColor = System.Drawing.SystemColors.Control
        Me.lblMonth.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMonth.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonth.Location = New System.Drawing.Point(8, 96)
        Me.lblMonth.Name = "lblMonth"
        Me.lblMonth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMonth.Size = New System.Drawing.Size(76, 17)
        Me.lblMonth.TabIndex = 4
        Me.lblMonth.Text = "Month"
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDate.Location = New System.Drawing.Point(8, 67)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDate.Size = New System.Drawing.Size(76, 17)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "Date of month"
        '
        'lblType
        '
        Me.lblType.BackColor = System.Drawing.SystemColors.Control
        Me.lblType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblType.Location = New System.Drawing.Point(8, 10)
        Me.lblType.Name = "lblType"
        Me.lblType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblType.Size = New System.Drawing.Size(76, 17)
        Me.lblType.TabIndex = 0
        Me.lblType.Text = "Date Type"
        '
        'cmdDefault
        '
        Me.cmdDefault.Location = New System.Drawing.Point(14, 180)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
        Me.cmdDefault.TabIndex = 14
        Me.cmdDefault.Text = "Default"
        Me.cmdDefault.UseVisualStyleBackColor = True
        '
        'frmDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(205, 208)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.optCE)
        Me.Controls.Add(Me.optBCE)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtDayNo)
        Me.Controls.Add(Me.txtYear)
        Me.Controls.Add(Me.cboMonth)
        Me.Controls.Add(Me.txtDate)
        Me.Controls.Add(Me.cboType)
        Me.Controls.Add(Me.lblDayNo)
        Me.Controls.Add(Me.lblYear)
        Me.Controls.Add(Me.lblMonth)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblType)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmDate"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Date"
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
#End Region
End Class
