' The Strings, Locations and Curlocdefault resources, read through the program's own readers.
Public Class TextsAndPlacesTests

    ''' <summary>
    ''' Returns the default frmMain instance, whose location readers the last two tests use.
    ''' </summary>
    Private Shared ReadOnly Property MainForm As frmMain
        Get
            Return LunaCal.My.MyProject.Forms.frmMain
        End Get
    End Property

    ''' <summary>
    ''' Fills Main.strTexts and Main.intNTexts from the Strings resource; it is Friend Shared so
    ''' other test classes can load the texts the same way.
    ''' </summary>
    Friend Shared Sub LoadTexts()
        Dim objRead As New clsReadResource
        objRead.ReadResource(LunaCal.My.Resources.Strings, Main.strTexts, Main.intNTexts, "_"c, "'"c, True, ","c)
    End Sub

    <Fact>
    Public Sub StringsHoldEveryTextInBothLanguages()
        LoadTexts()
        Assert.True(Main.intNTexts >= 1296)
        ' Main.intLanguage picks the language the month-name readers return, 0 for English and 1
        ' for Hebrew.
        Main.intLanguage = 0
        Assert.Equal("January", New clsGregorian().MonthName_Renamed(1))
        Main.intLanguage = 1
        Assert.Equal("ינואר", New clsGregorian().MonthName_Renamed(1))
        Assert.Equal("תשרי", New clsHebrew().MonthName_Renamed(7, 5785))
        ' Resets to English so later tests, which share Main's state, do not run in Hebrew.
        Main.intLanguage = 0
        Assert.Equal("Sun", Main.strTexts(852))
    End Sub

    <Fact>
    Public Sub LocationsHoldJerusalemWithItsZoneAndDstRule()
        LoadTexts()
        MainForm.GetLocationData()
        Dim udtIsrael As Main.CountryState = Main.udtLocationData.udtCountryState(0)
        Assert.Equal("ישראל", udtIsrael.strCountryState(1))
        Assert.Equal("ירושלים", udtIsrael.udtCity(0).strCity(1))
        Assert.Equal("הר הבית", udtIsrael.udtCity(0).udtNeighborhood(0).strNeighborhood(1))
        Assert.Equal(31.776, udtIsrael.udtCity(0).udtNeighborhood(0).udtPosition.dblLatitude)
        ' The country's last time zone entry is read, at index intNTZ - 1.
        With udtIsrael.udtTZ(udtIsrael.intNTZ - 1)
            Assert.Equal(2.0, .dblTZ)
            Assert.True(.blnDST)
            Assert.Equal(10S, .udtDSTEnd.intMonthNo)
            Assert.Equal(5S, .udtDSTEnd.intWeekNo)
        End With
    End Sub

    <Fact>
    Public Sub DefaultLastLocationIsTheTempleMount()
        LoadTexts()
        MainForm.GetLocationData()
        Dim dblFix As Double = 739162.5
        ' The file name does not exist, so GetLastLocation falls back to its default location,
        ' which the asserts check.
        MainForm.GetLastLocation(dblFix, "no such file")
        Assert.Equal("Temple Mount", Main.udtLocation.strNeighborhood(0))
        Assert.Equal(728.0, Main.udtLocation.dblHeight)
        Assert.Equal(2.0, Main.udtLocation.dblTZ)
    End Sub

End Class
