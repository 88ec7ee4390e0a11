<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmObserver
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
  Public WithEvents cmdOK As System.Windows.Forms.Button
  Public WithEvents txtLevel As System.Windows.Forms.TextBox
  Public WithEvents optPersonal As System.Windows.Forms.RadioButton
  Public WithEvents optOverall As System.Windows.Forms.RadioButton
  Public WithEvents lblLevel As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.txtLevel = New System.Windows.Forms.TextBox
		Me.optPersonal = New System.Windows.Forms.RadioButton
		Me.optOverall = New System.Windows.Forms.RadioButton
		Me.lblLevel = New System.Windows.Forms.Label
		Me.cmdDefault = New System.Windows.Forms.Button
		Me.SuspendLayout()
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(82, 94)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
		Me.cmdCancel.TabIndex = 5
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(145, 94)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(57, 20)
		Me.cmdOK.TabIndex = 4
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		Me.txtLevel.AcceptsReturn = True
		Me.txtLevel.BackColor = System.Drawing.SystemColors.Window
		Me.txtLevel.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtLevel.Enabled = False
		Me.txtLevel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtLevel.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtLevel.Location = New System.Drawing.Point(137, 66)
		Me.txtLevel.MaxLength = 0
		Me.txtLevel.Name = "txtLevel"
		Me.txtLevel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtLevel.Size = New System.Drawing.Size(65, 20)
		Me.txtLevel.TabIndex = 3
		Me.txtLevel.Text = "0"
		Me.optPersonal.BackColor = System.Drawing.SystemColors.Control
		Me.optPersonal.Cursor = System.Windows.Forms.Cursors.Default
		Me.optPersonal.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optPersonal.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPersonal.Location = New System.Drawing.Point(8, 33)
		Me.optPersonal.Name = "optPersonal"
		Me.optPersonal.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optPersonal.Size = New System.Drawing.Size(121, 17)
		Me.optPersonal.TabIndex = 1
		Me.optPersonal.TabStop = True
		Me.optPersonal.Text = "Personal probability"
		Me.optPersonal.UseVisualStyleBackColor = False
		Me.optOverall.BackColor = System.Drawing.SystemColors.Control
		Me.optOverall.Checked = True
		Me.optOverall.Cursor = System.Windows.Forms.Cursors.Default
		Me.optOverall.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optOverall.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optOverall.Location = New System.Drawing.Point(8, 8)
		Me.optOverall.Name = "optOverall"
		Me.optOverall.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optOverall.Size = New System.Drawing.Size(121, 17)
		Me.optOverall.TabIndex = 0
		Me.optOverall.TabStop = True
		Me.optOverall.Text = "Overall probability"
		Me.optOverall.UseVisualStyleBackColor = False
		Me.lblLevel.BackColor = System.Drawing.SystemColors.Control
		Me.lblLevel.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLevel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLevel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLevel.Location = New System.Drawing.Point(8, 67)
		Me.lblLevel.Name = "lblLevel"
		Me.lblLevel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLevel.Size = New System.Drawing.Size(121, 17)
		Me.lblLevel.TabIndex = 2
		Me.lblLevel.Text = "Average preformance level"
		Me.cmdDefault.Location = New System.Drawing.Point(17, 94)
		Me.cmdDefault.Name = "cmdDefault"
		Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
		Me.cmdDefault.TabIndex = 6
		Me.cmdDefault.Text = "Default"
		Me.cmdDefault.UseVisualStyleBackColor = True
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(210, 122)
		Me.Controls.Add(Me.cmdDefault)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.txtLevel)
		Me.Controls.Add(Me.optPersonal)
		Me.Controls.Add(Me.optOverall)
		Me.Controls.Add(Me.lblLevel)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "frmObserver"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "Observer"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents cmdDefault As System.Windows.Forms.Button
#End Region 
End Class
