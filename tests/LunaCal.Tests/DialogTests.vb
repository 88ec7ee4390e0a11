Imports System.Reflection

' The input dialogs, each opened as the main window opens it, changed and confirmed through its
' own OK handler.
Public Class DialogTests

    ' Runs an action and answers every modal box it opens (MsgBox or MyMsgBox) with the given
    ' result, returning the boxes' texts.
    Friend Shared Function Answering(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If box.Modal AndAlso box.Visible Then
                        Dim field As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        texts.Add(If(field Is Nothing, Main.strMsgBox, CStr(field.GetValue(box))))
                        box.DialogResult = answer
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return texts
    End Function

    Private Shared Function Opened(Of T As Form)(ByVal dialog As T) As T
        MainWindowTests.StartedMainWindow()
        dialog.Show()
        Application.DoEvents()
        Return dialog
    End Function

    <Fact>
    Public Sub DateDialogSetsTheDateAndRefusesImpossibleDates()
        Dim f As frmDate = Opened(LunaCal.My.MyProject.Forms.frmDate)
        f.cboType.SelectedIndex = Main.DateType.gregorian
        f.txtYear.Text = "2024"
        f.cboMonth.SelectedIndex = 1
        f.txtDate.Text = "30"
        Assert.Contains(Main.strTexts(146), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtYear.Text = "2023"
        f.txtDate.Text = "29"
        Assert.Contains(Main.strTexts(148), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.cboType.SelectedIndex = Main.DateType.Hebrew
        f.txtYear.Text = "5781"
        f.cboMonth.SelectedIndex = 8
        f.txtDate.Text = "30"
        Assert.Contains(Main.strTexts(152), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtDate.Text = "29"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(Main.DateType.Hebrew, Main.udtDate.enmDateType)
        Assert.Equal(9S, Main.udtDate.intMonth)
        Assert.Equal(New clsHebrew().hebrew_fixed(Main.udtDate, True), Main.dblDate)
    End Sub

    <Fact>
    Public Sub TimeDialogSetsTheTimeAndRefusesAnHourOutOfRange()
        Dim f As frmTime = Opened(LunaCal.My.MyProject.Forms.frmTime)
        f.cboTimeType.SelectedIndex = Main.TimeType.utc
        f.opt24Hr.Checked = True
        f.txtHours.Text = "24"
        Assert.Contains(Main.strTexts(506), Answering(AddressOf f.cmdOK.PerformClick).Single())
        f.txtHours.Text = "13"
        f.txtMinutes.Text = "5"
        f.txtSeconds.Text = "0"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal(Main.TimeType.utc, Main.udtTime.enmTimeType)
        Assert.Equal(13S, Main.udtTime.udtDms.intDegreesHours)
        Assert.Equal(5S, Main.udtTime.udtDms.intMinutes)
    End Sub

    <Fact>
    Public Sub LocationDialogSetsThePlaceAndRefusesLatitude95()
        Dim f As frmLocation = Opened(LunaCal.My.MyProject.Forms.frmLocation)
        f.cboCountry.SelectedIndex = 1
        Assert.Equal("London", f.cboCity.Text)
        Assert.Equal("51", f.txtLatDeg.Text)
        Assert.Equal("0", f.txtTZH.Text)
        f.txtLatDeg.Text = "95"
        Assert.NotEmpty(Answering(AddressOf f.cmdOK.PerformClick))
        f.txtLatDeg.Text = "51"
        Assert.Empty(Answering(AddressOf f.cmdOK.PerformClick))
        Assert.Equal("Greenwich", Main.udtLocation.strNeighborhood(0))
        Assert.Equal(51.48, Main.udtLocation.dblLatitude, 2)
        Dim f2 As frmLocation = Opened(LunaCal.My.MyProject.Forms.frmLocation)
        Answering(AddressOf f2.cmdDefault.PerformClick)
        Answering(AddressOf f2.cmdOK.PerformClick)
        Assert.Equal("Temple Mount", Main.udtLocation.strNeighborhood(0))
    End Sub

End Class
