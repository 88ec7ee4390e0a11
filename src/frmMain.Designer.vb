Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdRand = New System.Windows.Forms.Button
        Me.cmdTable = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdOptions = New System.Windows.Forms.Button
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
        Me.CommonDialog1Font = New System.Windows.Forms.FontDialog
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog
        Me.CommonDialog1Print = New System.Windows.Forms.PrintDialog
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.fraOutput = New System.Windows.Forms.GroupBox
        Me.cboOption2 = New System.Windows.Forms.ComboBox
        Me.cboOption = New System.Windows.Forms.ComboBox
        Me.optBody = New System.Windows.Forms.RadioButton
        Me.optConvert = New System.Windows.Forms.RadioButton
        Me.lblOutput3 = New System.Windows.Forms.Label
        Me.lblOption2 = New System.Windows.Forms.Label
        Me.lblOption = New System.Windows.Forms.Label
        Me.fraInput = New System.Windows.Forms.GroupBox
        Me.cmdCriterion = New System.Windows.Forms.Button
        Me.cmdObserver = New System.Windows.Forms.Button
        Me.cmdChangeWeather = New System.Windows.Forms.Button
        Me.cmdChangeLocation = New System.Windows.Forms.Button
        Me.cmdChangeDate = New System.Windows.Forms.Button
        Me.cmdChangeTime = New System.Windows.Forms.Button
        Me.lblCriterion = New System.Windows.Forms.Label
        Me.lblObserver = New System.Windows.Forms.Label
        Me.lblWeather = New System.Windows.Forms.Label
        Me.lblLocation = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblTime = New System.Windows.Forms.Label
        Me.cmdCRight = New System.Windows.Forms.Button
        Me.cmdT = New System.Windows.Forms.Button
        Me.lblLanguage = New System.Windows.Forms.Label
        Me.cboLanguage = New System.Windows.Forms.ComboBox
        Me.cmdExit = New System.Windows.Forms.Button
        Me.fraOutput.SuspendLayout()
        Me.fraInput.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRand
        '
        Me.cmdRand.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRand.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRand.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRand.Location = New System.Drawing.Point(73, 335)
        Me.cmdRand.Name = "cmdRand"
        Me.cmdRand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRand.Size = New System.Drawing.Size(84, 20)
        Me.cmdRand.TabIndex = 28
        Me.cmdRand.Text = "Random Test"
        Me.cmdRand.UseVisualStyleBackColor = False
        '
        'cmdTable
        '
        Me.cmdTable.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTable.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTable.Location = New System.Drawing.Point(165, 335)
        Me.cmdTable.Name = "cmdTable"
        Me.cmdTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTable.Size = New System.Drawing.Size(70, 20)
        Me.cmdTable.TabIndex = 27
        Me.cmdTable.Text = "Make table"
        Me.cmdTable.UseVisualStyleBackColor = False
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSave.Location = New System.Drawing.Point(135, 268)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(85, 20)
        Me.cmdSave.TabIndex = 26
        Me.cmdSave.Text = "Save to out.txt"
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'cmdOptions
        '
        Me.cmdOptions.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOptions.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOptions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOptions.Location = New System.Drawing.Point(8, 268)
        Me.cmdOptions.Name = "cmdOptions"
        Me.cmdOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOptions.Size = New System.Drawing.Size(57, 20)
        Me.cmdOptions.TabIndex = 21
        Me.cmdOptions.Text = "Options"
        Me.cmdOptions.UseVisualStyleBackColor = False
        '
        'CommonDialog1Open
        '
        '
        'CommonDialog1Save
        '
        '
        'CommonDialog1Font
        '
        '
        'CommonDialog1Color
        '
        '
        'CommonDialog1Print
        '
        '
        'cmdHelp
        '
        Me.cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHelp.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHelp.Location = New System.Drawing.Point(228, 268)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHelp.Size = New System.Drawing.Size(54, 20)
        Me.cmdHelp.TabIndex = 20
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.UseVisualStyleBackColor = False
        '
        'cmdPrint
        '
        Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrint.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrint.Location = New System.Drawing.Point(73, 268)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrint.Size = New System.Drawing.Size(54, 20)
        Me.cmdPrint.TabIndex = 19
        Me.cmdPrint.Text = "Print"
        Me.cmdPrint.UseVisualStyleBackColor = False
        '
        'fraOutput
        '
        Me.fraOutput.BackColor = System.Drawing.SystemColors.Control
        Me.fraOutput.Controls.Add(Me.cboOption2)
        Me.fraOutput.Controls.Add(Me.cboOption)
        Me.fraOutput.Controls.Add(Me.optBody)
        Me.fraOutput.Controls.Add(Me.optConvert)
        Me.fraOutput.Controls.Add(Me.lblOutput3)
        Me.fraOutput.Controls.Add(Me.lblOption2)
        Me.fraOutput.Controls.Add(Me.lblOption)
        Me.fraOutput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraOutput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraOutput.Location = New System.Drawing.Point(290, 8)
        Me.fraOutput.Name = "fraOutput"
        Me.fraOutput.Padding = New System.Windows.Forms.Padding(0)
        Me.fraOutput.Size = New System.Drawing.Size(305, 349)
        Me.fraOutput.TabIndex = 11
        Me.fraOutput.TabStop = False
        Me.fraOutput.Text = "Output"
        '
        'cboOption2
        '
        Me.cboOption2.BackColor = System.Drawing.SystemColors.Window
        Me.cboOption2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOption2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOption2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOption2.Location = New System.Drawing.Point(81, 86)
        Me.cboOption2.Name = "cboOption2"
        Me.cboOption2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOption2.Size = New System.Drawing.Size(145, 22)
        Me.cboOption2.TabIndex = 17
        '
        'cboOption
        '
        Me.cboOption.BackColor = System.Drawing.SystemColors.Window
        Me.cboOption.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOption.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOption.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOption.Location = New System.Drawing.Point(81, 56)
        Me.cboOption.Name = "cboOption"
        Me.cboOption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOption.Size = New System.Drawing.Size(145, 22)
        Me.cboOption.TabIndex = 15
        '
        'optBody
        '
        Me.optBody.BackColor = System.Drawing.SystemColors.Control
        Me.optBody.Checked = True
        Me.optBody.Cursor = System.Windows.Forms.Cursors.Default
        Me.optBody.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optBody.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optBody.Location = New System.Drawing.Point(8, 16)
        Me.optBody.Name = "optBody"
        Me.optBody.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optBody.Size = New System.Drawing.Size(120, 16)
        Me.optBody.TabIndex = 13
        Me.optBody.TabStop = True
        Me.optBody.Text = "Moon, Sun, Planets"
        Me.optBody.UseVisualStyleBackColor = False
        '
        'optConvert
        '
        Me.optConvert.BackColor = System.Drawing.SystemColors.Control
        Me.optConvert.Cursor = System.Windows.Forms.Cursors.Default
        Me.optConvert.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optConvert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optConvert.Location = New System.Drawing.Point(8, 32)
        Me.optConvert.Name = "optConvert"
        Me.optConvert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optConvert.Size = New System.Drawing.Size(120, 16)
        Me.optConvert.TabIndex = 12
        Me.optConvert.TabStop = True
        Me.optConvert.Text = "Convert Date"
        Me.optConvert.UseVisualStyleBackColor = False
        '
        'lblOutput3
        '
        Me.lblOutput3.BackColor = System.Drawing.SystemColors.Window
        Me.lblOutput3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOutput3.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOutput3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutput3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOutput3.Location = New System.Drawing.Point(8, 116)
        Me.lblOutput3.Name = "lblOutput3"
        Me.lblOutput3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOutput3.Size = New System.Drawing.Size(289, 225)
        Me.lblOutput3.TabIndex = 18
        '
        'lblOption2
        '
        Me.lblOption2.BackColor = System.Drawing.SystemColors.Control
        Me.lblOption2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOption2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOption2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOption2.Location = New System.Drawing.Point(8, 88)
        Me.lblOption2.Name = "lblOption2"
        Me.lblOption2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOption2.Size = New System.Drawing.Size(65, 17)
        Me.lblOption2.TabIndex = 16
        Me.lblOption2.Text = "Option2"
        '
        'lblOption
        '
        Me.lblOption.BackColor = System.Drawing.SystemColors.Control
        Me.lblOption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOption.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOption.Location = New System.Drawing.Point(8, 58)
        Me.lblOption.Name = "lblOption"
        Me.lblOption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOption.Size = New System.Drawing.Size(65, 17)
        Me.lblOption.TabIndex = 14
        Me.lblOption.Text = "Option"
        '
        'fraInput
        '
        Me.fraInput.BackColor = System.Drawing.SystemColors.Control
        Me.fraInput.Controls.Add(Me.cmdCriterion)
        Me.fraInput.Controls.Add(Me.cmdObserver)
        Me.fraInput.Controls.Add(Me.cmdChangeWeather)
        Me.fraInput.Controls.Add(Me.cmdChangeLocation)
        Me.fraInput.Controls.Add(Me.cmdChangeDate)
        Me.fraInput.Controls.Add(Me.cmdChangeTime)
        Me.fraInput.Controls.Add(Me.lblCriterion)
        Me.fraInput.Controls.Add(Me.lblObserver)
        Me.fraInput.Controls.Add(Me.lblWeather)
        Me.fraInput.Controls.Add(Me.lblLocation)
        Me.fraInput.Controls.Add(Me.lblDate)
        Me.fraInput.Controls.Add(Me.lblTime)
        Me.fraInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraInput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraInput.Location = New System.Drawing.Point(8, 8)
        Me.fraInput.Name = "fraInput"
        Me.fraInput.Padding = New System.Windows.Forms.Padding(0)
        Me.fraInput.Size = New System.Drawing.Size(274, 250)
        Me.fraInput.TabIndex = 2
        Me.fraInput.TabStop = False
        Me.fraInput.Text = "Input"
        '
        'cmdCriterion
        '
        Me.cmdCriterion.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCriterion.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCriterion.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCriterion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCriterion.Location = New System.Drawing.Point(8, 222)
        Me.cmdCriterion.Name = "cmdCriterion"
        Me.cmdCriterion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCriterion.Size = New System.Drawing.Size(57, 20)
        Me.cmdCriterion.TabIndex = 24
        Me.cmdCriterion.Text = "Change"
        Me.cmdCriterion.UseVisualStyleBackColor = False
        '
        'cmdObserver
        '
        Me.cmdObserver.BackColor = System.Drawing.SystemColors.Control
        Me.cmdObserver.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdObserver.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdObserver.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdObserver.Location = New System.Drawing.Point(8, 192)
        Me.cmdObserver.Name = "cmdObserver"
        Me.cmdObserver.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdObserver.Size = New System.Drawing.Size(57, 20)
        Me.cmdObserver.TabIndex = 22
        Me.cmdObserver.Text = "Change"
        Me.cmdObserver.UseVisualStyleBackColor = False
        '
        'cmdChangeWeather
        '
        Me.cmdChangeWeather.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChangeWeather.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeWeather.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChangeWeather.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangeWeather.Location = New System.Drawing.Point(8, 154)
        Me.cmdChangeWeather.Name = "cmdChangeWeather"
        Me.cmdChangeWeather.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChangeWeather.Size = New System.Drawing.Size(57, 20)
        Me.cmdChangeWeather.TabIndex = 9
        Me.cmdChangeWeather.Text = "Change"
        Me.cmdChangeWeather.UseVisualStyleBackColor = False
        '
        'cmdChangeLocation
        '
        Me.cmdChangeLocation.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChangeLocation.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeLocation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChangeLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangeLocation.Location = New System.Drawing.Point(8, 79)
        Me.cmdChangeLocation.Name = "cmdChangeLocation"
        Me.cmdChangeLocation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChangeLocation.Size = New System.Drawing.Size(57, 20)
        Me.cmdChangeLocation.TabIndex = 7
        Me.cmdChangeLocation.Text = "Change"
        Me.cmdChangeLocation.UseVisualStyleBackColor = False
        '
        'cmdChangeDate
        '
        Me.cmdChangeDate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChangeDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChangeDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangeDate.Location = New System.Drawing.Point(8, 44)
        Me.cmdChangeDate.Name = "cmdChangeDate"
        Me.cmdChangeDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChangeDate.Size = New System.Drawing.Size(57, 20)
        Me.cmdChangeDate.TabIndex = 5
        Me.cmdChangeDate.Text = "Change"
        Me.cmdChangeDate.UseVisualStyleBackColor = False
        '
        'cmdChangeTime
        '
        Me.cmdChangeTime.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChangeTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChangeTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangeTime.Location = New System.Drawing.Point(8, 16)
        Me.cmdChangeTime.Name = "cmdChangeTime"
        Me.cmdChangeTime.Size = New System.Drawing.Size(57, 20)
        Me.cmdChangeTime.TabIndex = 3
        Me.cmdChangeTime.Text = "Change"
        Me.cmdChangeTime.UseVisualStyleBackColor = False
        '
        'lblCriterion
        '
        Me.lblCriterion.BackColor = System.Drawing.SystemColors.Control
        Me.lblCriterion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCriterion.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCriterion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCriterion.Location = New System.Drawing.Point(73, 223)
        Me.lblCriterion.Name = "lblCriterion"
        Me.lblCriterion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCriterion.Size = New System.Drawing.Size(193, 17)
        Me.lblCriterion.TabIndex = 25
        Me.lblCriterion.Text = "Criterion"
        '
        'lblObserver
        '
        Me.lblObserver.BackColor = System.Drawing.SystemColors.Control
        Me.lblObserver.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblObserver.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObserver.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblObserver.Location = New System.Drawing.Point(73, 193)
        Me.lblObserver.Name = "lblObserver"
        Me.lblObserver.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblObserver.Size = New System.Drawing.Size(193, 17)
        Me.lblObserver.TabIndex = 23
        Me.lblObserver.Text = "Observer"
        '
        'lblWeather
        '
        Me.lblWeather.BackColor = System.Drawing.SystemColors.Control
        Me.lblWeather.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWeather.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeather.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeather.Location = New System.Drawing.Point(73, 155)
        Me.lblWeather.Name = "lblWeather"
        Me.lblWeather.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWeather.Size = New System.Drawing.Size(193, 29)
        Me.lblWeather.TabIndex = 10
        Me.lblWeather.Text = "Weather"
        '
        'lblLocation
        '
        Me.lblLocation.BackColor = System.Drawing.SystemColors.Control
        Me.lblLocation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLocation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLocation.Location = New System.Drawing.Point(73, 80)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLocation.Size = New System.Drawing.Size(193, 65)
        Me.lblLocation.TabIndex = 8
        Me.lblLocation.Text = "Location"
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDate.Location = New System.Drawing.Point(73, 45)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDate.Size = New System.Drawing.Size(193, 29)
        Me.lblDate.TabIndex = 6
        Me.lblDate.Text = "Date"
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.SystemColors.Control
        Me.lblTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTime.Location = New System.Drawing.Point(73, 17)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(193, 17)
        Me.lblTime.TabIndex = 4
        Me.lblTime.Text = "Time"
        '
        'cmdCRight
        '
        Me.cmdCRight.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCRight.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCRight.Location = New System.Drawing.Point(8, 296)
        Me.cmdCRight.Name = "cmdCRight"
        Me.cmdCRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCRight.Size = New System.Drawing.Size(101, 33)
        Me.cmdCRight.TabIndex = 1
        Me.cmdCRight.Text = "(C) Jane Example 2000-9"
        Me.cmdCRight.UseVisualStyleBackColor = False
        '
        'cmdT
        '
        Me.cmdT.BackColor = System.Drawing.SystemColors.Control
        Me.cmdT.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdT.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdT.Location = New System.Drawing.Point(243, 335)
        Me.cmdT.Name = "cmdT"
        Me.cmdT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdT.Size = New System.Drawing.Size(39, 20)
        Me.cmdT.TabIndex = 0
        Me.cmdT.Text = "Test"
        Me.cmdT.UseVisualStyleBackColor = False
        '
        'lblLanguage
        '
        Me.lblLanguage.Location = New System.Drawing.Point(117, 298)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(57, 17)
        Me.lblLanguage.TabIndex = 29
        Me.lblLanguage.Text = "Language"
        '
        'cboLanguage
        '
        Me.cboLanguage.FormattingEnabled = True
        Me.cboLanguage.Location = New System.Drawing.Point(182, 296)
        Me.cboLanguage.Name = "cboLanguage"
        Me.cboLanguage.Size = New System.Drawing.Size(100, 22)
        Me.cboLanguage.TabIndex = 30
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(8, 335)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(57, 20)
        Me.cmdExit.TabIndex = 31
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(603, 365)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cboLanguage)
        Me.Controls.Add(Me.lblLanguage)
        Me.Controls.Add(Me.cmdRand)
        Me.Controls.Add(Me.cmdTable)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdOptions)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.fraOutput)
        Me.Controls.Add(Me.fraInput)
        Me.Controls.Add(Me.cmdCRight)
        Me.Controls.Add(Me.cmdT)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(9, 28)
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "LunaCal 4.0"
        Me.fraOutput.ResumeLayout(False)
        Me.fraInput.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
