Option Strict Off
Option Explicit On

''' <summary>
''' The program's OK/Cancel prompt: shows Main.strMsgBox in the current language, right to left in
''' Hebrew. Callers read DialogResult after ShowDialog.
''' </summary>
Friend Class MyMsgBox
	Inherits System.Windows.Forms.Form

	Friend WithEvents lblMessage As New System.Windows.Forms.Label
	Friend WithEvents cmdOK As New System.Windows.Forms.Button
	Friend WithEvents cmdCancel As New System.Windows.Forms.Button

	Public Sub New()
		MyBase.New()
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.Font = New System.Drawing.Font("Arial", 8.0!)
		Me.ClientSize = New System.Drawing.Size(300, 110)
		lblMessage.SetBounds(12, 12, 276, 56)
		cmdOK.SetBounds(60, 78, 80, 24)
		' Clicking a button whose DialogResult is set closes the modal form and passes that value
		' to the form's DialogResult, so no click handler is needed.
		cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
		cmdCancel.SetBounds(160, 78, 80, 24)
		cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Controls.AddRange(New System.Windows.Forms.Control() {lblMessage, cmdOK, cmdCancel})
		' With these two set, Enter acts as OK and Escape acts as Cancel.
		Me.AcceptButton = cmdOK
		Me.CancelButton = cmdCancel
	End Sub

	''' <summary>
	''' Captions are filled each time the form is shown, so a new strMsgBox, language or text
	''' direction takes effect on the next ShowDialog. The event also fires when the form is hidden,
	''' which the first line skips.
	''' </summary>
	Private Sub MyMsgBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		If Not Me.Visible Then Exit Sub
		Me.Text = Application.ProductName
		lblMessage.Text = Main.strMsgBox
		' Each caption is read from strTexts at a fixed base index plus intLanguage.
		cmdOK.Text = Main.strTexts(12 + Main.intLanguage)
		cmdCancel.Text = Main.strTexts(10 + Main.intLanguage)
		If Main.blnRtl Then
			Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
		Else
			Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		End If
	End Sub

End Class
