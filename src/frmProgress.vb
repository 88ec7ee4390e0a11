Option Strict Off
Option Explicit On

''' <summary>
''' Shows lblMessage while a long computation runs (clsHBody.Visibility). Refresh lets the window
''' paint at once, as the computation holds the message loop until it ends.
''' </summary>
Friend Class frmProgress
	Inherits System.Windows.Forms.Form

	Public WithEvents lblMessage As New System.Windows.Forms.Label

	Public Sub New()
		MyBase.New()
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.ShowInTaskbar = False
		Me.Font = New System.Drawing.Font("Arial", 8.0!)
		Me.ClientSize = New System.Drawing.Size(260, 50)
		lblMessage.SetBounds(12, 16, 236, 20)
		Me.Controls.Add(lblMessage)
	End Sub

	Public Overrides Sub Refresh()
		MyBase.Refresh()
		Application.DoEvents()
	End Sub

End Class
