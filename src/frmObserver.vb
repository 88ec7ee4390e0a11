' A dialog that edits the shared observer record Main.udtObserver, which is either an overall
' choice or a personal numeric level. Loading copies the record into the controls. OK validates
' the level text, marks cached visibility results stale when something changed, and writes the
' controls back through EvaluateObserver. Cancel and Default ask for confirmation through MyMsgBox
' before discarding or resetting edits. WriteObserver turns the stored record into a localized
' description, and MyRedraw rescales every control whenever the form is resized or shown.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmObserver
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' When False, closing the form runs the OK path. Cancel and OK set it True before calling
    ''' Close so that path does not run a second time, and Update_Renamed clears it again.
    ''' </summary>
    Private blnCancelled As Boolean

	''' <summary>
	''' CDbl raises an error on non-numeric text, so callers must validate first. cmdOK_Click does
	''' this and, when overall is checked, restores the stored level into the text.
	''' </summary>
	Friend Sub EvaluateObserver()

		'dialog result will be evaluated elsewhere

		With Main.udtObserver
			.blnOverall = optOverall.Checked
			.dblLevel = CDbl(txtLevel.Text)
		End With

	End Sub

	''' <summary>
	''' blnValid is reset to True on entry and set False only for the custom range error. In that
	''' case a message is shown and the return value is left unset.
	''' </summary>
	Friend Function WriteObserver(ByRef blnValid As Boolean) As String

		On Error GoTo ErrorHandler

		Dim err_descr As String

		blnValid = True


		If Main.udtObserver.blnOverall Then
			WriteObserver = Main.strTexts(394 + Main.intLanguage)
		Else
			With Main.udtObserver
				' A level of 100 fails this check and goes to the handler below. Any level from
				' -99.99 to 99.99 passes.
				If Math.Abs(.dblLevel) > 99.99 Then
					err_descr = "Invalid udtObserver.dblLevel: " & .dblLevel
					Err.Raise(vbObjectError + 1, "frmObserver.WriteObserver", err_descr)
				End If
				' The "#0.00" format always gives two decimals, so 5 becomes "5.00" and 0.5
				' becomes "0.50".
				WriteObserver = Main.strTexts(400 + Main.intLanguage) & Space(1) & VB6.Format(.dblLevel, "#0.00")
			End With
		End If

		Exit Function


ErrorHandler:
		' Only the range error raised above is handled here. Any other error is printed and
		' re-raised with its original number.
		If Err.Number = vbObjectError + 1 Then
			MsgBox("Error in " & Err.Source & ", " & Err.Description)
			blnValid = False
		Else
			Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
			Err.Raise(Err.Number)
		End If

	End Function

    Private Sub frmObserver_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        With Me
            ' Every caption is looked up in Main.strTexts at a fixed base index shifted by
            ' Main.intLanguage.
            .Text = Main.strTexts(392 + Main.intLanguage)
            optOverall.Text = Main.strTexts(394 + Main.intLanguage)
            optPersonal.Text = Main.strTexts(396 + Main.intLanguage)
            lblLevel.Text = Main.strTexts(398 + Main.intLanguage)
            cmdOK.Text = Main.strTexts(12 + Main.intLanguage)
            cmdCancel.Text = Main.strTexts(10 + Main.intLanguage)
            cmdDefault.Text = Main.strTexts(8 + Main.intLanguage)


            ' Setting Checked can fire the CheckedChanged handlers, which already call
            ' Update_Renamed. The explicit call below also covers the case where no option
            ' changes.
            optOverall.Checked = Main.udtObserver.blnOverall
            optPersonal.Checked = Not Main.udtObserver.blnOverall
            txtLevel.Text = CStr(Main.udtObserver.dblLevel)

            Update_Renamed()

        End With

    End Sub

    Private Sub Update_Renamed()
        ' The level can be edited only for the personal option. Each option switch also clears
        ' blnCancelled.
        txtLevel.Enabled = Not optOverall.Checked
        blnCancelled = False

    End Sub

    Private Sub frmObserver_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A close that does not come through OK or Cancel, such as the window's close box, applies
        ' the entries as if OK had been pressed.
        If Not blnCancelled Then
            cmdOK_Click(cmdOK, New System.EventArgs())
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' The text is compared with CStr of the stored double. With 5 stored, "5" counts as
        ' unchanged but "5.0" counts as changed, so a confirmation is asked.
        If (optOverall.Checked <> Main.udtObserver.blnOverall) Or (txtLevel.Text <> CStr(Main.udtObserver.dblLevel)) Then
            Main.strMsgBox = Main.strTexts(18 + Main.intLanguage)
            MyMsgBox.ShowDialog()
            ' If the confirmation is declined, the dialog stays open with the edits intact.
            If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
                blnCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Else
            blnCancelled = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim blnCancel As Boolean
        Dim err_descr As String
        Dim intI As Short

        err_descr = ""
        ' When overall is checked the level is not used, so invalid text is replaced silently
        ' instead of being reported.
        If Not IsNumeric(txtLevel.Text) Then
            If optOverall.Checked Then
                txtLevel.Text = CStr(Main.udtObserver.dblLevel)
            Else
                err_descr = Main.strTexts(402 + Main.intLanguage)
                blnCancel = True
            End If
        End If

        If blnCancel Then
            MsgBox(err_descr)
        Else
            ' A change returns OK and resets every cached entry from 0 to 6 + intNStars. With no
            ' change the result is Cancel, yet EvaluateObserver still runs below.
            If (optOverall.Checked <> Main.udtObserver.blnOverall) Or (txtLevel.Text <> CStr(Main.udtObserver.dblLevel)) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                ' The saved visibility results depend on the observer, so they are computed anew.
                For intI = 0 To 6 + Main.intNStars
                    Main.udtVisibilitySave(intI).blnUpdated = False
                Next intI
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
            EvaluateObserver()
            blnCancelled = True
            Me.Close()
        End If

    End Sub

    Private Sub optOverall_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optOverall.CheckedChanged
        ' eventSender is late-bound here. Reacting only to the option that became checked avoids a
        ' second call when the pair swaps.
        If eventSender.Checked Then
            Update_Renamed()
        End If

    End Sub

    Private Sub optPersonal_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optPersonal.CheckedChanged
        If eventSender.Checked Then
            Update_Renamed()
        End If
    End Sub

    Private Sub MyRedraw()
        Dim size As Double
        Dim thisfont As System.Drawing.Font
        Dim location As System.Drawing.Point
        Dim objsize As System.Drawing.Size

        ' The layout is designed for a 210 by 122 client area, and 1.721 is roughly 210/122. A
        ' client of 315x300 scales by width to 1.5, while 420x200 scales by height to about 1.64.
        If Not Me.Visible Then
            'nothing
        ElseIf Me.ClientSize.Width < Me.ClientSize.Height * 1.721 Then
            size = Me.ClientSize.Width / 210
        Else
            size = Me.ClientSize.Height / 122
        End If

        ' A hidden form leaves size at 0, so no layout happens.
        If size < 0.1 Then Exit Sub
        ' The font scales from 8 points, for example to 12 points at a scale of 1.5.
        thisfont = New System.Drawing.Font("Arial", CSng(8 * size))

        ' Each call passes a design rectangle (x, y, width, height) together with the scale and
        ' client width. The results are then read back from location and objsize.
        Main.setsize(8, 8, 121, 17, size, Me.ClientSize.Width, location, objsize)
        optOverall.Location = location
        optOverall.Size = objsize
        optOverall.Font = thisfont
        ' Right-to-left display is applied to each control from the shared Main.blnRtl flag.
        If Main.blnRtl Then
            optOverall.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optOverall.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        Main.setsize(8, 33, 121, 17, size, Me.ClientSize.Width, location, objsize)
        optPersonal.Location = location
        optPersonal.Size = objsize
        optPersonal.Font = thisfont
        If Main.blnRtl Then
            optPersonal.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            optPersonal.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If


        Main.setsize(8, 67, 121, 17, size, Me.ClientSize.Width, location, objsize)
        lblLevel.Location = location
        lblLevel.Size = objsize
        lblLevel.Font = thisfont
        If Main.blnRtl Then
            lblLevel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            lblLevel.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        ' The text box sits on the same row as its label, to the right of it.
        Main.setsize(137, 66, 65, 20, size, Me.ClientSize.Width, location, objsize)
        txtLevel.Location = location
        txtLevel.Size = objsize
        txtLevel.Font = thisfont
        If Main.blnRtl Then
            txtLevel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            txtLevel.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        ' The three buttons share the row at y 94, each 57 wide.
        Main.setsize(17, 94, 57, 20, size, Me.ClientSize.Width, location, objsize)
        cmdDefault.Location = location
        cmdDefault.Size = objsize
        cmdDefault.Font = thisfont
        If Main.blnRtl Then
            cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If


        Main.setsize(82, 94, 57, 20, size, Me.ClientSize.Width, location, objsize)
        cmdCancel.Location = location
        cmdCancel.Size = objsize
        cmdCancel.Font = thisfont
        If Main.blnRtl Then
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

        Main.setsize(145, 94, 57, 20, size, Me.ClientSize.Width, location, objsize)
        cmdOK.Location = location
        cmdOK.Size = objsize
        cmdOK.Font = thisfont
        If Main.blnRtl Then
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If

    End Sub

    Private Sub frmObserver_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        MyRedraw()
    End Sub

    Private Sub frmObserver_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        MyRedraw()
    End Sub


    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click

        ' The default is overall with level "0", and confirmation is asked only when the controls
        ' differ from that. Main.udtObserver is not changed until OK, and checking optOverall
        ' disables the text box through Update_Renamed.
        If (Not optOverall.Checked) Or (txtLevel.Text <> "0") Then
            Main.strMsgBox = Main.strTexts(20 + Main.intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = System.Windows.Forms.DialogResult.OK Then
                optOverall.Checked = True
                optPersonal.Checked = False
                txtLevel.Text = "0"
            End If
        End If


    End Sub
End Class
