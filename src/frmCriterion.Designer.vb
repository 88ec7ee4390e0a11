Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmCriterion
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
	Public WithEvents cmdTest As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents txtWhen As System.Windows.Forms.TextBox
	Public WithEvents cboWhen As System.Windows.Forms.ComboBox
	Public WithEvents cboFrom As System.Windows.Forms.ComboBox
	Public WithEvents cboMoonPart As System.Windows.Forms.ComboBox
	Public WithEvents cboMoonBright As System.Windows.Forms.ComboBox
	Public WithEvents cboDarkness As System.Windows.Forms.ComboBox
	Public WithEvents cboType As System.Windows.Forms.ComboBox
	Public WithEvents lblWhen As System.Windows.Forms.Label
	Public WithEvents lblFrom As System.Windows.Forms.Label
	Public WithEvents lblMoonPart As System.Windows.Forms.Label
	Public WithEvents lblMoonBright As System.Windows.Forms.Label
	Public WithEvents lblDark As System.Windows.Forms.Label
	Public WithEvents lblType As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdTest = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.txtWhen = New System.Windows.Forms.TextBox
		Me.cboWhen = New System.Windows.Forms.ComboBox
		Me.cboFrom = New System.Windows.Forms.ComboBox
		Me.cboMoonPart = New System.Windows.Forms.ComboBox
		Me.cboMoonBright = New System.Windows.Forms.ComboBox
		Me.cboDarkness = New System.Windows.Forms.ComboBox
		Me.cboType = New System.Windows.Forms.ComboBox
		Me.lblWhen = New System.Windows.Forms.Label
		Me.lblFrom = New System.Windows.Forms.Label
		Me.lblMoonPart = New System.Windows.Forms.Label
		Me.lblMoonBright = New System.Windows.Forms.Label
		Me.lblDark = New System.Windows.Forms.Label
		Me.lblType = New System.Windows.Forms.Label
		Me.cmdDefault = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'cmdTest
		'
		Me.cmdTest.BackColor = System.Drawing.SystemColors.Control
		Me.cmdTest.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdTest.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTest.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdTest.Location = New System.Drawing.Point(8, 216)
		Me.cmdTest.Name = "cmdTest"
		Me.cmdTest.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdTest.Size = New System.Drawing.Size(65, 20)
		Me.cmdTest.TabIndex = 15
		Me.cmdTest.Text = "Test"
		Me.cmdTest.UseVisualStyleBackColor = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(109, 188)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(65, 20)
		Me.cmdCancel.TabIndex = 14
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(182, 188)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(65, 20)
		Me.cmdOK.TabIndex = 13
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'txtWhen
		'
		Me.txtWhen.AcceptsReturn = True
		Me.txtWhen.BackColor = System.Drawing.SystemColors.Window
		Me.txtWhen.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtWhen.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtWhen.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtWhen.Location = New System.Drawing.Point(49, 159)
		Me.txtWhen.MaxLength = 0
		Me.txtWhen.Name = "txtWhen"
		Me.txtWhen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtWhen.Size = New System.Drawing.Size(33, 20)
		Me.txtWhen.TabIndex = 12
		Me.txtWhen.Text = "20"
		'
		'cboWhen
		'
		Me.cboWhen.BackColor = System.Drawing.SystemColors.Window
		Me.cboWhen.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboWhen.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboWhen.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboWhen.Location = New System.Drawing.Point(90, 158)
		Me.cboWhen.Name = "cboWhen"
		Me.cboWhen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboWhen.Size = New System.Drawing.Size(157, 22)
		Me.cboWhen.TabIndex = 11
		Me.cboWhen.Text = "min after/before sunset/rise"
		'
		'cboFrom
		'
		Me.cboFrom.BackColor = System.Drawing.SystemColors.Window
		Me.cboFrom.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboFrom.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboFrom.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboFrom.Location = New System.Drawing.Point(150, 128)
		Me.cboFrom.Name = "cboFrom"
		Me.cboFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboFrom.Size = New System.Drawing.Size(97, 22)
		Me.cboFrom.TabIndex = 8
		Me.cboFrom.Text = "Geocentric"
		'
		'cboMoonPart
		'
		Me.cboMoonPart.BackColor = System.Drawing.SystemColors.Window
		Me.cboMoonPart.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboMoonPart.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboMoonPart.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboMoonPart.Location = New System.Drawing.Point(150, 68)
		Me.cboMoonPart.Name = "cboMoonPart"
		Me.cboMoonPart.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboMoonPart.Size = New System.Drawing.Size(97, 22)
		Me.cboMoonPart.TabIndex = 6
		Me.cboMoonPart.Text = "Center"
		'
		'cboMoonBright
		'
		Me.cboMoonBright.BackColor = System.Drawing.SystemColors.Window
		Me.cboMoonBright.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboMoonBright.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboMoonBright.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboMoonBright.Location = New System.Drawing.Point(150, 98)
		Me.cboMoonBright.Name = "cboMoonBright"
		Me.cboMoonBright.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboMoonBright.Size = New System.Drawing.Size(97, 22)
		Me.cboMoonBright.TabIndex = 4
		Me.cboMoonBright.Text = "Orech Rishon"
		'
		'cboDarkness
		'
		Me.cboDarkness.BackColor = System.Drawing.SystemColors.Window
		Me.cboDarkness.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboDarkness.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboDarkness.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboDarkness.Location = New System.Drawing.Point(150, 38)
		Me.cboDarkness.Name = "cboDarkness"
		Me.cboDarkness.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboDarkness.Size = New System.Drawing.Size(97, 22)
		Me.cboDarkness.TabIndex = 1
		Me.cboDarkness.Text = "Keshet Reiyah"
		'
		'cboType
		'
		Me.cboType.BackColor = System.Drawing.SystemColors.Window
		Me.cboType.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboType.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboType.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboType.Location = New System.Drawing.Point(150, 8)
		Me.cboType.Name = "cboType"
		Me.cboType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboType.Size = New System.Drawing.Size(97, 22)
		Me.cboType.TabIndex = 0
		Me.cboType.Text = "Rambam"
		'
		'lblWhen
		'
		Me.lblWhen.BackColor = System.Drawing.SystemColors.Control
		Me.lblWhen.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblWhen.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblWhen.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblWhen.Location = New System.Drawing.Point(8, 160)
		Me.lblWhen.Name = "lblWhen"
		Me.lblWhen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblWhen.Size = New System.Drawing.Size(33, 17)
		Me.lblWhen.TabIndex = 10
		Me.lblWhen.Text = "When"
		'
		'lblFrom
		'
		Me.lblFrom.BackColor = System.Drawing.SystemColors.Control
		Me.lblFrom.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFrom.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFrom.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFrom.Location = New System.Drawing.Point(8, 129)
		Me.lblFrom.Name = "lblFrom"
		Me.lblFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFrom.Size = New System.Drawing.Size(134, 17)
		Me.lblFrom.TabIndex = 9
		Me.lblFrom.Text = "Measured from"
		'
		'lblMoonPart
		'
		Me.lblMoonPart.BackColor = System.Drawing.SystemColors.Control
		Me.lblMoonPart.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMoonPart.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMoonPart.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMoonPart.Location = New System.Drawing.Point(8, 69)
		Me.lblMoonPart.Name = "lblMoonPart"
		Me.lblMoonPart.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblMoonPart.Size = New System.Drawing.Size(134, 17)
		Me.lblMoonPart.TabIndex = 7
		Me.lblMoonPart.Text = "Measured to part of Moon"
		'
		'lblMoonBright
		'
		Me.lblMoonBright.BackColor = System.Drawing.SystemColors.Control
		Me.lblMoonBright.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMoonBright.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMoonBright.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMoonBright.Location = New System.Drawing.Point(8, 99)
		Me.lblMoonBright.Name = "lblMoonBright"
		Me.lblMoonBright.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblMoonBright.Size = New System.Drawing.Size(134, 17)
		Me.lblMoonBright.TabIndex = 5
		Me.lblMoonBright.Text = "Moon's brightness"
		'
		'lblDark
		'
		Me.lblDark.BackColor = System.Drawing.SystemColors.Control
		Me.lblDark.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDark.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDark.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDark.Location = New System.Drawing.Point(8, 39)
		Me.lblDark.Name = "lblDark"
		Me.lblDark.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDark.Size = New System.Drawing.Size(134, 17)
		Me.lblDark.TabIndex = 3
		Me.lblDark.Text = "Sky darkness"
		'
		'lblType
		'
		Me.lblType.BackColor = System.Drawing.SystemColors.Control
		Me.lblType.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblType.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblType.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblType.Location = New System.Drawing.Point(8, 9)
		Me.lblType.Name = "lblType"
		Me.lblType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblType.Size = New System.Drawing.Size(134, 17)
		Me.lblType.TabIndex = 2
		Me.lblType.Text = "Criterion type"
		'
		'cmdDefault
		'
		Me.cmdDefault.Location = New System.Drawing.Point(36, 188)
		Me.cmdDefault.Name = "cmdDefault"
		Me.cmdDefault.Size = New System.Drawing.Size(65, 20)
		Me.cmdDefault.TabIndex = 16
		Me.cmdDefault.Text = "Default"
		Me.cmdDefault.UseVisualStyleBackColor = True
		'
		'frmCriterion
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(255, 242)
		Me.Controls.Add(Me.cmdDefault)
		Me.Controls.Add(Me.cmdTest)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.txtWhen)
		Me.Controls.Add(Me.cboWhen)
		Me.Controls.Add(Me.cboFrom)
		Me.Controls.Add(Me.cboMoonPart)
		Me.Controls.Add(Me.cboMoonBright)
		Me.Controls.Add(Me.cboDarkness)
		Me.Controls.Add(Me.cboType)
		Me.Controls.Add(Me.lblWhen)
		Me.Controls.Add(Me.lblFrom)
		Me.Controls.Add(Me.lblMoonPart)
		Me.Controls.Add(Me.lblMoonBright)
		Me.Controls.Add(Me.lblDark)
		Me.Controls.Add(Me.lblType)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(3, 18)
		Me.Name = "frmCriterion"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "Criterion"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
#End Region 
End Class
