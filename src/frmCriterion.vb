' Edits one shared criterion record, Main.udtCriterion, through a dialog of combo boxes and one
' number field. On load the lists are filled from the Main.strTexts language table, and MyRefresh
' copies the stored record into the controls. The type and darkness handlers then enable the
' dependent controls only where they apply. Evaluate checks the controls and writes them back into
' the record only if they pass, so OK and Test both store the edits on success. blnCancelled tells
' OK and Cancel apart from other ways of closing, and Default restores the SetDefaults values
' after a confirmation.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmCriterion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the default criterion straight into the shared record without touching the controls,
    ''' so a MyRefresh call must follow to show it. cmdDefault_Click compares the controls against
    ''' these same seven values, so a change here must be made there too. With intType 2, every
    ''' control except the type list is disabled once refreshed.
    ''' </summary>
    Friend Sub SetDefaults()
        Main.udtCriterion.intType = 2
        Main.udtCriterion.intDarkness = 2
        Main.udtCriterion.intMeasTo = 0
        Main.udtCriterion.intBrightness = 3
        Main.udtCriterion.intMeasFrom = 3
        Main.udtCriterion.dblWhen = 0.6
        Main.udtCriterion.intWhen = 2
    End Sub

    ''' <summary>
    ''' Set to True by each close that is already decided: OK accepted, or Cancel confirmed or not
    ''' needed. If it is still False in FormClosed, the close is handled as an OK press. Load resets
    ''' it to False.
    ''' </summary>
    Dim blnCancelled As Boolean

    ''' <summary>
    ''' Returns True when the input is invalid, with the messages gathered in strError, and False
    ''' when it passes. Only in the False case are the controls stored into Main.udtCriterion, so
    ''' callers test Not Evaluate(...) before going on. Checks are made only for type index 0; any
    ''' other type passes and stores whatever the other controls hold.
    ''' </summary>
    Function Evaluate(ByRef strError As String) As Boolean
        Evaluate = False
        strError = ""
        If Me.cboType.SelectedIndex = 0 Then
            ' A From index above 1 is accepted only with a brightness index of 3 or 4. For
            ' example, From 2 with brightness 5 adds message 100, while From 2 with brightness 3
            ' passes.
            If Not (Me.cboMoonBright.SelectedIndex >= 3 And Me.cboMoonBright.SelectedIndex <= 4) And Me.cboFrom.SelectedIndex > 1 Then
                Evaluate = True
                strError = Main.strTexts(100 + Main.intLanguage)
            End If
            ' Non-numeric text skips the range check below, because CDbl cannot convert it.
            If Not IsNumeric(Me.txtWhen.Text) Then
                If Not Evaluate Then
                    strError = strError & vbNewLine
                    Evaluate = True
                End If
                strError = strError & Main.strTexts(102 + Main.intLanguage)
            Else
                ' The allowed range depends on the unit chosen in cboWhen: 0 to 10 for index 0, 0
                ' to 60 for index 1, 0 to 1 for index 2, and no limit for index 3. For example,
                ' index 1 with "75" fails (75 > 60) and adds message 106, while index 2 with "0.6"
                ' passes.
                Select Case Me.cboWhen.SelectedIndex
                    Case 0
                        If CDbl(Me.txtWhen.Text) < 0 Or CDbl(Me.txtWhen.Text) > 10 Then
                            If Not Evaluate Then
                                strError = strError & vbNewLine
                                Evaluate = True
                            End If
                            strError = strError & Main.strTexts(104 + Main.intLanguage)
                        End If
                    Case 1
                        If CDbl(Me.txtWhen.Text) < 0 Or CDbl(Me.txtWhen.Text) > 60 Then
                            If Not Evaluate Then
                                strError = strError & vbNewLine
                                Evaluate = True
                            End If
                            strError = strError & Main.strTexts(106 + Main.intLanguage)
                        End If
                    Case 2
                        If CDbl(Me.txtWhen.Text) < 0 Or CDbl(Me.txtWhen.Text) > 1 Then
                            If Not Evaluate Then
                                strError = strError & vbNewLine
                                Evaluate = True
                            End If
                            strError = strError & Main.strTexts(108 + Main.intLanguage)
                        End If
                End Select
            End If
        End If
        ' Nothing is written back unless every check passed, so a failed OK or Test leaves the
        ' stored criterion as it was.
        If Not Evaluate Then
            Main.udtCriterion.intType = cboType.SelectedIndex
            Main.udtCriterion.intDarkness = cboDarkness.SelectedIndex
            Main.udtCriterion.intMeasTo = cboMoonPart.SelectedIndex
            Main.udtCriterion.intBrightness = cboMoonBright.SelectedIndex
            Main.udtCriterion.intMeasFrom = cboFrom.SelectedIndex
            ' For a type other than 0 the number is never checked. Non-numeric text then keeps the
            ' previous dblWhen, while the other fields are still stored.
            If IsNumeric(Me.txtWhen.Text) Then Main.udtCriterion.dblWhen = CDbl(txtWhen.Text)
            Main.udtCriterion.intWhen = cboWhen.SelectedIndex
        End If
    End Function

    Private Sub cboDarkness_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDarkness.SelectedIndexChanged
        ' The part list applies only for type index 0 together with darkness index 2. The type
        ' handler and MyRefresh use the same rule.
        Me.cboMoonPart.Enabled = (Me.cboType.SelectedIndex = 0) And (Me.cboDarkness.SelectedIndex = 2)
    End Sub

    ''' <summary>
    ''' All detail controls depend on the type, and only index 0 enables them. This also runs when
    ''' MyRefresh changes cboType.SelectedIndex.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboType.SelectedIndexChanged
        Me.cboDarkness.Enabled = Me.cboType.SelectedIndex = 0
        Me.cboMoonPart.Enabled = (Me.cboType.SelectedIndex = 0) And (Me.cboDarkness.SelectedIndex = 2)
        Me.cboMoonBright.Enabled = Me.cboType.SelectedIndex = 0
        Me.cboFrom.Enabled = Me.cboType.SelectedIndex = 0
        Me.txtWhen.Enabled = Me.cboType.SelectedIndex = 0
        Me.cboWhen.Enabled = Me.cboType.SelectedIndex = 0
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Compares every control with the stored record. The number is compared as text against
        ' CStr(dblWhen), so typing "0.60" over a stored 0.6 counts as a change and asks for
        ' confirmation.
        If Not (Me.cboType.SelectedIndex = Main.udtCriterion.intType) Or _
            Not (Me.cboDarkness.SelectedIndex = Main.udtCriterion.intDarkness) Or _
            Not (Me.cboMoonPart.SelectedIndex = Main.udtCriterion.intMeasTo) Or _
            Not (Me.cboMoonBright.SelectedIndex = Main.udtCriterion.intBrightness) Or _
            Not (Me.cboFrom.SelectedIndex = Main.udtCriterion.intMeasFrom) Or _
            Not (Me.txtWhen.Text = CStr(Main.udtCriterion.dblWhen)) Or _
            Not (Me.cboWhen.SelectedIndex = Main.udtCriterion.intWhen) Then
            ' Any difference asks through MyMsgBox. Only its OK closes the form; otherwise the
            ' dialog stays open with the edits still in the controls.
            Main.strMsgBox = Main.strTexts(18 + Main.intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = Windows.Forms.DialogResult.OK Then
                blnCancelled = True
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        Else
            ' Nothing was changed, so the form closes at once. Setting blnCancelled keeps
            ' FormClosed from running the OK path.
            blnCancelled = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' On success Evaluate has already stored the criterion, and blnCancelled is set before Close
    ''' so FormClosed does not evaluate a second time. On failure the collected messages are shown
    ''' and the form stays open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim strError As String = ""
        If Not Evaluate(strError) Then
            blnCancelled = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' The saved visibility results depend on the criterion, so they are computed anew.
            For intI As Integer = 0 To 6 + Main.intNStars
                Main.udtVisibilitySave(intI).blnUpdated = False
            Next intI
            Me.Close()
        Else
            MsgBox(strError)
        End If
    End Sub

    ''' <summary>
    ''' Runs AnalyzeCriterion on a new clsMoon only after Evaluate passes. Evaluate has then already
    ''' stored the controls into the shared record, so testing also stores the edits. Load hides
    ''' this button.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTest.Click

        Dim MyMoon As New clsMoon
        Dim strError As String = ""
        If Not Evaluate(strError) Then
            MyMoon.AnalyzeCriterion()
        Else
            MsgBox(strError)
        End If
    End Sub

    ''' <summary>
    ''' Copies the shared record into the controls. cboType is set first, so its change handler runs
    ''' before the Enabled settings below, which apply the same rules to the stored values. The
    ''' lists must already be filled, because setting SelectedIndex beyond the item count throws.
    ''' </summary>
    Private Sub MyRefresh()
        Me.cboType.SelectedIndex = Main.udtCriterion.intType
        Me.cboType.Text = VB6.GetItemString(Me.cboType, Main.udtCriterion.intType)
        Me.cboDarkness.Text = VB6.GetItemString(Me.cboDarkness, Main.udtCriterion.intDarkness)
        Me.cboDarkness.Enabled = Main.udtCriterion.intType = 0
        Me.cboMoonPart.SelectedIndex = CInt(Main.udtCriterion.intMeasTo)
        Me.cboMoonPart.Text = VB6.GetItemString(Me.cboMoonPart, Main.udtCriterion.intMeasTo)
        Me.cboMoonPart.Enabled = Main.udtCriterion.intType = 0 And Main.udtCriterion.intDarkness = 2
        Me.cboMoonBright.SelectedIndex = CInt(Main.udtCriterion.intBrightness)
        Me.cboMoonBright.Text = VB6.GetItemString(Me.cboMoonBright, Main.udtCriterion.intBrightness)
        Me.cboMoonBright.Enabled = Main.udtCriterion.intType = 0
        Me.cboFrom.SelectedIndex = CInt(Main.udtCriterion.intMeasFrom)
        Me.cboFrom.Text = VB6.GetItemString(Me.cboFrom, Main.udtCriterion.intMeasFrom)
        Me.cboFrom.Enabled = Main.udtCriterion.intType = 0
        ' Option Strict Off lets the Double go into Text by implicit conversion.
        Me.txtWhen.Text = Main.udtCriterion.dblWhen
        Me.txtWhen.Enabled = Main.udtCriterion.intType = 0
        Me.cboWhen.SelectedIndex = CInt(Main.udtCriterion.intWhen)
        Me.cboWhen.Text = VB6.GetItemString(Me.cboWhen, Main.udtCriterion.intWhen)
    End Sub

    ''' <summary>
    ''' Each text is read from Main.strTexts at a base index plus Main.intLanguage. The order of the
    ''' Add calls fixes the integer stored for each choice. Reordering or inserting items therefore
    ''' changes the meaning of stored records and of the index tests in Evaluate and the handlers.
    ''' </summary>
    Private Sub frmCriterion_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        blnCancelled = False
        Me.Text = Main.strTexts(84 + Main.intLanguage)
        Me.lblType.Text = Main.strTexts(86 + Main.intLanguage)
        Me.lblDark.Text = Main.strTexts(88 + Main.intLanguage)
        Me.lblMoonPart.Text = Main.strTexts(90 + Main.intLanguage)
        Me.lblMoonBright.Text = Main.strTexts(92 + Main.intLanguage)
        Me.lblFrom.Text = Main.strTexts(94 + Main.intLanguage)
        Me.lblWhen.Text = Main.strTexts(96 + Main.intLanguage)
        Me.cmdDefault.Text = Main.strTexts(8 + Main.intLanguage)
        Me.cmdOK.Text = Main.strTexts(12 + Main.intLanguage)
        Me.cmdCancel.Text = Main.strTexts(10 + Main.intLanguage)
        Me.cmdTest.Text = Main.strTexts(98 + Main.intLanguage)
        Me.cmdTest.Visible = False

        cboType.Items.Clear()
        cboType.Items.Add(Main.strTexts(866 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(868 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(870 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(872 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(874 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(876 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(878 + Main.intLanguage))
        cboType.Items.Add(Main.strTexts(880 + Main.intLanguage))
        cboDarkness.Items.Clear()
        cboDarkness.Items.Add(Main.strTexts(882 + Main.intLanguage))
        cboDarkness.Items.Add(Main.strTexts(884 + Main.intLanguage))
        cboDarkness.Items.Add(Main.strTexts(886 + Main.intLanguage))
        cboDarkness.Items.Add(Main.strTexts(888 + Main.intLanguage))
        cboMoonPart.Items.Clear()
        cboMoonPart.Items.Add(Main.strTexts(890 + Main.intLanguage))
        cboMoonPart.Items.Add(Main.strTexts(892 + Main.intLanguage))
        cboMoonPart.Items.Add(Main.strTexts(894 + Main.intLanguage))
        cboMoonBright.Items.Clear()
        cboMoonBright.Items.Add(Main.strTexts(896 + Main.intLanguage))
        cboMoonBright.Items.Add(Main.strTexts(898 + Main.intLanguage))
        cboMoonBright.Items.Add(Main.strTexts(900 + Main.intLanguage))
        cboMoonBright.Items.Add(Main.strTexts(902 + Main.intLanguage))
        cboMoonBright.Items.Add(Main.strTexts(904 + Main.intLanguage))
        cboMoonBright.Items.Add(Main.strTexts(906 + Main.intLanguage))
        cboMoonBright.Items.Add(Main.strTexts(908 + Main.intLanguage))
        cboFrom.Items.Clear()
        cboFrom.Items.Add(Main.strTexts(910 + Main.intLanguage))
        cboFrom.Items.Add(Main.strTexts(912 + Main.intLanguage))
        cboFrom.Items.Add(Main.strTexts(914 + Main.intLanguage))
        cboFrom.Items.Add(Main.strTexts(916 + Main.intLanguage))
        cboWhen.Items.Clear()
        cboWhen.Items.Add(Main.strTexts(918 + Main.intLanguage))
        cboWhen.Items.Add(Main.strTexts(920 + Main.intLanguage))
        cboWhen.Items.Add(Main.strTexts(922 + Main.intLanguage))
        cboWhen.Items.Add(Main.strTexts(924 + Main.intLanguage))
        ' Must come after the lists are filled, as noted at MyRefresh.
        MyRefresh()
    End Sub

    Private Sub frmCriterion_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' A close that did not come through OK or Cancel, such as the title-bar button, goes
        ' through the OK path, which checks and stores the controls.
        If Not blnCancelled Then cmdOK_Click(cmdOK, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Lays out every control from a fixed design grid, scaled by one ratio so the proportions
    ''' hold. setsize receives each control's design position and size, the ratio and the client
    ''' width. It hands back the scaled location and size through NewPos and NewSize, which are
    ''' applied right after.
    ''' </summary>
    Private Sub MyRedraw()
        Dim SizeRatio As Double
        Dim NewPos As System.Drawing.Point
        Dim NewSize As System.Drawing.Size
        ' Resize can fire before the form is shown, so layout waits for VisibleChanged.
        If Me.Visible = False Then
            Exit Sub
        ElseIf Me.ClientSize.Width < Me.ClientSize.Height * 1.194 Or Me.ClientSize.Width < Me.ClientSize.Height * 1.058 Then
            SizeRatio = Me.ClientSize.Width / 258
        ElseIf True Then
            SizeRatio = Me.ClientSize.Height / 216
        Else
            SizeRatio = Me.ClientSize.Height / 242
        End If
        ' Very small ratios are skipped, since the font below is 8 × SizeRatio points and a font
        ' size must be above zero.
        If SizeRatio < 0.1 Then Exit Sub
        ' A single Font object is shared by all the controls.
        Dim myFont As New System.Drawing.Font("Arial", 8 * SizeRatio)
        ' Labels sit at design x 8 and lists at x 150, with rows about 30 apart. Each control also
        ' takes its right-to-left setting from blnRtl.
        setsize(8, 9, 134, 17, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.lblType.Location = NewPos
        Me.lblType.Size = NewSize
        Me.lblType.Font = myFont
        If blnRtl Then
            Me.lblType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.lblType.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(150, 8, 97, 22, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cboType.Location = NewPos
        Me.cboType.Size = NewSize
        Me.cboType.Font = myFont
        If blnRtl Then
            Me.cboType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cboType.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 39, 134, 17, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.lblDark.Location = NewPos
        Me.lblDark.Size = NewSize
        Me.lblDark.Font = myFont
        If blnRtl Then
            Me.lblDark.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.lblDark.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(150, 38, 97, 22, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cboDarkness.Location = NewPos
        Me.cboDarkness.Size = NewSize
        Me.cboDarkness.Font = myFont
        If blnRtl Then
            Me.cboDarkness.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cboDarkness.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 69, 134, 17, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.lblMoonPart.Location = NewPos
        Me.lblMoonPart.Size = NewSize
        Me.lblMoonPart.Font = myFont
        If blnRtl Then
            Me.lblMoonPart.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.lblMoonPart.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(150, 68, 97, 22, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cboMoonPart.Location = NewPos
        Me.cboMoonPart.Size = NewSize
        Me.cboMoonPart.Font = myFont
        If blnRtl Then
            Me.cboMoonPart.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cboMoonPart.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 99, 134, 17, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.lblMoonBright.Location = NewPos
        Me.lblMoonBright.Size = NewSize
        Me.lblMoonBright.Font = myFont
        If blnRtl Then
            Me.lblMoonBright.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.lblMoonBright.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(150, 98, 97, 22, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cboMoonBright.Location = NewPos
        Me.cboMoonBright.Size = NewSize
        Me.cboMoonBright.Font = myFont
        If blnRtl Then
            Me.cboMoonBright.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cboMoonBright.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 129, 134, 17, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.lblFrom.Location = NewPos
        Me.lblFrom.Size = NewSize
        Me.lblFrom.Font = myFont
        If blnRtl Then
            Me.lblFrom.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.lblFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(150, 128, 97, 22, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cboFrom.Location = NewPos
        Me.cboFrom.Size = NewSize
        Me.cboFrom.Font = myFont
        If blnRtl Then
            Me.cboFrom.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cboFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(8, 160, 33, 17, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.lblWhen.Location = NewPos
        Me.lblWhen.Size = NewSize
        Me.lblWhen.Font = myFont
        If blnRtl Then
            Me.lblWhen.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.lblWhen.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(49, 159, 33, 20, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.txtWhen.Location = NewPos
        Me.txtWhen.Size = NewSize
        Me.txtWhen.Font = myFont
        If blnRtl Then
            Me.txtWhen.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.txtWhen.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(90, 158, 157, 22, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cboWhen.Location = NewPos
        Me.cboWhen.Size = NewSize
        Me.cboWhen.Font = myFont
        If blnRtl Then
            Me.cboWhen.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cboWhen.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        ' The buttons share one row at design y 188: Default at x 36, Cancel at 109 and OK at 182.
        setsize(36, 188, 65, 20, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cmdDefault.Location = NewPos
        Me.cmdDefault.Size = NewSize
        Me.cmdDefault.Font = myFont
        If blnRtl Then
            Me.cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(182, 188, 65, 20, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cmdOK.Location = NewPos
        Me.cmdOK.Size = NewSize
        Me.cmdOK.Font = myFont
        If blnRtl Then
            Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        setsize(109, 188, 65, 20, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
        Me.cmdCancel.Location = NewPos
        Me.cmdCancel.Size = NewSize
        Me.cmdCancel.Font = myFont
        If blnRtl Then
            Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Else
            Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        End If
        If False Then
            setsize(8, 216, 65, 20, SizeRatio, Me.ClientSize.Width, NewPos, NewSize)
            Me.cmdTest.Location = NewPos
            Me.cmdTest.Size = NewSize
            Me.cmdTest.Font = myFont
            If blnRtl Then
                Me.cmdTest.RightToLeft = System.Windows.Forms.RightToLeft.Yes
            Else
                Me.cmdTest.RightToLeft = System.Windows.Forms.RightToLeft.No
            End If
        End If
    End Sub

    Private Sub frmCriterion_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        MyRedraw()
    End Sub

    Private Sub frmCriterion_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        MyRedraw()
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when some control differs from the SetDefaults values; if all
    ''' match, nothing happens. On OK the defaults go into the shared record at once, before OK or
    ''' Cancel is pressed. A later Cancel then finds no difference, closes without asking, and the
    ''' defaults stay stored.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        If Not (Me.cboType.SelectedIndex = 2) Or _
            Not (Me.cboDarkness.SelectedIndex = 2) Or _
            Not (Me.cboMoonPart.SelectedIndex = 0) Or _
            Not (Me.cboMoonBright.SelectedIndex = 3) Or _
            Not (Me.cboFrom.SelectedIndex = 3) Or _
            Not (Me.txtWhen.Text = "0.6") Or _
            Not (Me.cboWhen.SelectedIndex = 2) Then
            Main.strMsgBox = Main.strTexts(20 + Main.intLanguage)
            MyMsgBox.ShowDialog()
            If MyMsgBox.DialogResult = Windows.Forms.DialogResult.OK Then
                Me.SetDefaults()
                MyRefresh()
            End If
        End If
    End Sub

End Class
