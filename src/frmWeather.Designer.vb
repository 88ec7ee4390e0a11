<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmWeather
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    Public WithEvents txtHA As System.Windows.Forms.TextBox
    Public WithEvents txtHD As System.Windows.Forms.TextBox
    Public WithEvents txtHM As System.Windows.Forms.TextBox
    Public WithEvents txtPA As System.Windows.Forms.TextBox
    Public WithEvents txtPD As System.Windows.Forms.TextBox
    Public WithEvents txtPM As System.Windows.Forms.TextBox
    Public WithEvents txtTA As System.Windows.Forms.TextBox
    Public WithEvents txtTD As System.Windows.Forms.TextBox
    Public WithEvents txtTM As System.Windows.Forms.TextBox
    Public WithEvents cboBasis As System.Windows.Forms.ComboBox
    Public WithEvents lblAnnual As System.Windows.Forms.Label
    Public WithEvents lblDaily As System.Windows.Forms.Label
    Public WithEvents lblMean As System.Windows.Forms.Label
    Public WithEvents lblHumidity As System.Windows.Forms.Label
    Public WithEvents lblPressure As System.Windows.Forms.Label
    Public WithEvents lblTemperature As System.Windows.Forms.Label
    Public WithEvents lblBasis As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWeather))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.txtHA = New System.Windows.Forms.TextBox
        Me.txtHD = New System.Windows.Forms.TextBox
        Me.txtHM = New System.Windows.Forms.TextBox
        Me.txtPA = New System.Windows.Forms.TextBox
        Me.txtPD = New System.Windows.Forms.TextBox
        Me.txtPM = New System.Windows.Forms.TextBox
        Me.txtTA = New System.Windows.Forms.TextBox
        Me.txtTD = New System.Windows.Forms.TextBox
        Me.txtTM = New System.Windows.Forms.TextBox
        Me.cboBasis = New System.Windows.Forms.ComboBox
        Me.lblAnnual = New System.Windows.Forms.Label
        Me.lblDaily = New System.Windows.Forms.Label
        Me.lblMean = New System.Windows.Forms.Label
        Me.lblHumidity = New System.Windows.Forms.Label
        Me.lblPressure = New System.Windows.Forms.Label
        Me.lblTemperature = New System.Windows.Forms.Label
        Me.lblBasis = New System.Windows.Forms.Label
        Me.cmdDefault = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(137, 159)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 20)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(202, 159)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(57, 20)
        Me.cmdOK.TabIndex = 17
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtHA
        '
        Me.txtHA.AcceptsReturn = True
        Me.txtHA.BackColor = System.Drawing.SystemColors.Window
        Me.txtHA.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHA.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHA.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHA.Location = New System.Drawing.Point(215, 131)
        Me.txtHA.MaxLength = 0
        Me.txtHA.Name = "txtHA"
        Me.txtHA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHA.Size = New System.Drawing.Size(44, 20)
        Me.txtHA.TabIndex = 16
        Me.txtHA.Text = "20"
        '
        'txtHD
        '
        Me.txtHD.AcceptsReturn = True
        Me.txtHD.BackColor = System.Drawing.SystemColors.Window
        Me.txtHD.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHD.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHD.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHD.Location = New System.Drawing.Point(163, 129)
        Me.txtHD.MaxLength = 0
        Me.txtHD.Name = "txtHD"
        Me.txtHD.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHD.Size = New System.Drawing.Size(44, 20)
        Me.txtHD.TabIndex = 15
        Me.txtHD.Text = "20"
        '
        'txtHM
        '
        Me.txtHM.AcceptsReturn = True
        Me.txtHM.BackColor = System.Drawing.SystemColors.Window
        Me.txtHM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHM.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHM.Location = New System.Drawing.Point(111, 131)
        Me.txtHM.MaxLength = 0
        Me.txtHM.Name = "txtHM"
        Me.txtHM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHM.Size = New System.Drawing.Size(44, 20)
        Me.txtHM.TabIndex = 14
        Me.txtHM.Text = "60"
        '
        'txtPA
        '
        Me.txtPA.AcceptsReturn = True
        Me.txtPA.BackColor = System.Drawing.SystemColors.Window
        Me.txtPA.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPA.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPA.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPA.Location = New System.Drawing.Point(215, 103)
        Me.txtPA.MaxLength = 0
        Me.txtPA.Name = "txtPA"
        Me.txtPA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPA.Size = New System.Drawing.Size(44, 20)
        Me.txtPA.TabIndex = 13
        Me.txtPA.Text = "7"
        '
        'txtPD
        '
        Me.txtPD.AcceptsReturn = True
        Me.txtPD.BackColor = System.Drawing.SystemColors.Window
        Me.txtPD.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPD.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPD.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPD.Location = New System.Drawing.Point(163, 103)
        Me.txtPD.MaxLength = 0
        Me.txtPD.Name = "txtPD"
        Me.txtPD.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPD.Size = New System.Drawing.Size(44, 20)
        Me.txtPD.TabIndex = 12
        Me.txtPD.Text = "0"
        '
        'txtPM
        '
        Me.txtPM.AcceptsReturn = True
        Me.txtPM.BackColor = System.Drawing.SystemColors.Window
        Me.txtPM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPM.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPM.Location = New System.Drawing.Point(111, 103)
        Me.txtPM.MaxLength = 0
        Me.txtPM.Name = "txtPM"
        Me.txtPM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPM.Size = New System.Drawing.Size(44, 20)
        Me.txtPM.TabIndex = 11
        Me.txtPM.Text = "922"
        '
        'txtTA
        '
        Me.txtTA.AcceptsReturn = True
        Me.txtTA.BackColor = System.Drawing.SystemColors.Window
        Me.txtTA.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTA.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTA.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTA.Location = New System.Drawing.Point(215, 75)
        Me.txtTA.MaxLength = 0
        Me.txtTA.Name = "txtTA"
        Me.txtTA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTA.Size = New System.Drawing.Size(44, 20)
        Me.txtTA.TabIndex = 10
        Me.txtTA.Text = "18"
        '
        'txtTD
        '
        Me.txtTD.AcceptsReturn = True
        Me.txtTD.BackColor = System.Drawing.SystemColors.Window
        Me.txtTD.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTD.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTD.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTD.Location = New System.Drawing.Point(163, 75)
        Me.txtTD.MaxLength = 0
        Me.txtTD.Name = "txtTD"
        Me.txtTD.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTD.Size = New System.Drawing.Size(44, 20)
        Me.txtTD.TabIndex = 9
        Me.txtTD.Text = "7"
        '
        'txtTM
        '
        Me.txtTM.AcceptsReturn = True
        Me.txtTM.BackColor = System.Drawing.SystemColors.Window
        Me.txtTM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTM.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTM.Location = New System.Drawing.Point(111, 75)
        Me.txtTM.MaxLength = 0
        Me.txtTM.Name = "txtTM"
        Me.txtTM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTM.Size = New System.Drawing.Size(44, 20)
        Me.txtTM.TabIndex = 8
        Me.txtTM.Text = "16"
        '
        'cboBasis
        '
        Me.cboBasis.BackColor = System.Drawing.SystemColors.Window
        Me.cboBasis.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboBasis.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboBasis.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboBasis.Location = New System.Drawing.Point(49, 8)
        Me.cboBasis.Name = "cboBasis"
        Me.cboBasis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboBasis.Size = New System.Drawing.Size(89, 22)
        Me.cboBasis.TabIndex = 0
        Me.cboBasis.Text = "Global"
        '
        'lblAnnual
        '
        Me.lblAnnual.BackColor = System.Drawing.SystemColors.Control
        Me.lblAnnual.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAnnual.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnnual.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAnnual.Location = New System.Drawing.Point(215, 38)
        Me.lblAnnual.Name = "lblAnnual"
        Me.lblAnnual.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAnnual.Size = New System.Drawing.Size(44, 29)
        Me.lblAnnual.TabIndex = 7
        Me.lblAnnual.Text = "Annual range"
        '
        'lblDaily
        '
        Me.lblDaily.BackColor = System.Drawing.SystemColors.Control
        Me.lblDaily.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDaily.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaily.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDaily.Location = New System.Drawing.Point(163, 38)
        Me.lblDaily.Name = "lblDaily"
        Me.lblDaily.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDaily.Size = New System.Drawing.Size(44, 29)
        Me.lblDaily.TabIndex = 6
        Me.lblDaily.Text = "Daily range"
        '
        'lblMean
        '
        Me.lblMean.BackColor = System.Drawing.SystemColors.Control
        Me.lblMean.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMean.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMean.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMean.Location = New System.Drawing.Point(111, 38)
        Me.lblMean.Name = "lblMean"
        Me.lblMean.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMean.Size = New System.Drawing.Size(44, 29)
        Me.lblMean.TabIndex = 5
        Me.lblMean.Text = "Mean"
        '
        'lblHumidity
        '
        Me.lblHumidity.BackColor = System.Drawing.SystemColors.Control
        Me.lblHumidity.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHumidity.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHumidity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHumidity.Location = New System.Drawing.Point(8, 132)
        Me.lblHumidity.Name = "lblHumidity"
        Me.lblHumidity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHumidity.Size = New System.Drawing.Size(95, 19)
        Me.lblHumidity.TabIndex = 4
        Me.lblHumidity.Text = "Humidity (%)"
        '
        'lblPressure
        '
        Me.lblPressure.BackColor = System.Drawing.SystemColors.Control
        Me.lblPressure.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPressure.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPressure.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPressure.Location = New System.Drawing.Point(8, 104)
        Me.lblPressure.Name = "lblPressure"
        Me.lblPressure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPressure.Size = New System.Drawing.Size(95, 19)
        Me.lblPressure.TabIndex = 3
        Me.lblPressure.Text = "Pressure (mbar)"
        '
        'lblTemperature
        '
        Me.lblTemperature.BackColor = System.Drawing.SystemColors.Control
        Me.lblTemperature.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTemperature.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTemperature.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTemperature.Location = New System.Drawing.Point(8, 76)
        Me.lblTemperature.Name = "lblTemperature"
        Me.lblTemperature.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTemperature.Size = New System.Drawing.Size(95, 19)
        Me.lblTemperature.TabIndex = 2
        Me.lblTemperature.Text = "Temperature (°C)"
        '
        'lblBasis
        '
        Me.lblBasis.BackColor = System.Drawing.SystemColors.Control
        Me.lblBasis.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBasis.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasis.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBasis.Location = New System.Drawing.Point(8, 10)
        Me.lblBasis.Name = "lblBasis"
        Me.lblBasis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBasis.Size = New System.Drawing.Size(33, 17)
        Me.lblBasis.TabIndex = 1
        Me.lblBasis.Text = "Basis"
        '
        'cmdDefault
        '
        Me.cmdDefault.Location = New System.Drawing.Point(72, 159)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(57, 20)
        Me.cmdDefault.TabIndex = 19
        Me.cmdDefault.Text = "Default"
        Me.cmdDefault.UseVisualStyleBackColor = True
        '
        'frmWeather
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(267, 187)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtHA)
        Me.Controls.Add(Me.txtHD)
        Me.Controls.Add(Me.txtHM)
        Me.Controls.Add(Me.txtPA)
        Me.Controls.Add(Me.txtPD)
        Me.Controls.Add(Me.txtPM)
        Me.Controls.Add(Me.txtTA)
        Me.Controls.Add(Me.txtTD)
        Me.Controls.Add(Me.txtTM)
        Me.Controls.Add(Me.cboBasis)
        Me.Controls.Add(Me.lblAnnual)
        Me.Controls.Add(Me.lblDaily)
        Me.Controls.Add(Me.lblMean)
        Me.Controls.Add(Me.lblHumidity)
        Me.Controls.Add(Me.lblPressure)
        Me.Controls.Add(Me.lblTemperature)
        Me.Controls.Add(Me.lblBasis)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmWeather"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Weather"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
End Class
