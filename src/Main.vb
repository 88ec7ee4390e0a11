' Holds the program's shared record types and globals plus numeric and text helpers: degree
' trigonometry that reduces angles with FracCirc and converts through RADCON, table interpolation,
' normal-distribution and regression math, a seeded random generator, and English or Hebrew
' formatting. Localized strings sit in the flat strTexts array and are read at a block base plus
' entry times intNLanguages plus intLanguage, so the base constants must match the order strTexts
' is filled in. Settings are read field by field with GetNextLine and checked with GetValue.
' Routines with an L0 handler raise codes based on vbObjectError for their own checks, catch them
' there and show a message, clearing blnValid where they have one, and re-raise other errors by
' number.
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Module Main

    Structure AnalyzeOptions
        Dim intDataBase As Short '0 = main , 1 = moart
        Dim blnEvening As Boolean
        Dim intApparition As Short
        Dim intCriterion As Short
    End Structure
    ''' <summary>
    ''' Per-slot visibility results held in udtVisibilitySave. A Structure's array field is not
    ''' allocated when the structure is created, so Initialize must run on an element before its
    ''' dblT is indexed; VBFixedArray(5) only fixes the length used by VB file I/O.
    ''' </summary>
    Structure VisibilitySave
        Dim lngFix As Integer
        Dim blnTopo As Boolean
        <VBFixedArray(5)> Dim dblT() As Double
        Dim dblQ As Double
        Dim blnEasy As Boolean
        Dim blnNotVisible As Boolean
        Dim dblProbVis As Double
        Dim blnNew As Boolean
        Dim blnPhotometric As Boolean
        Dim blnUpdated As Boolean
        Dim blnNeverRises As Boolean
        Dim blnNeverSets As Boolean
        Public Sub Initialize()
            ' ReDim without Preserve gives six zeroed elements, indices 0 to 5, and discards any
            ' earlier values if called again.
            ReDim dblT(5)
        End Sub
    End Structure
    Structure City
        Dim strCity() As String
        Dim intNNeighborhoods As Short
        Dim udtNeighborhood() As Neighborhood

    End Structure
    Structure ClockChange
        Dim intHour As Short
        Dim intDayOfWeek As Short 'For Gregorian, Julian Dates
        'all days are in month
        Dim intWeekNo As Short
        Dim intDate As Short 'For Fixed 
        Dim intMonthNo As Short
        Dim enmDateType As DateType
    End Structure
    Structure Climate
        Dim udtTemperature As Range
        Dim udtPressure As Range
        Dim udtHumidity As Range
    End Structure
    Structure CriterionOptions
        Dim intType As Short 'easy, photometric,, scotopic, telescopic, mag limit
        Dim intDarkness As Short 'depression of darkest part of night
        'below horizon
        Dim intMeasTo As Short 'same during twilight
        Dim intBrightness As Short  'same during the day
        Dim intMeasFrom As Short  'measure from apparent sunset; 1 = True Sunset
        Dim dblWhen As Double 'time if set at time (local time)
        Dim intWhen As Short 'when to check criterion: 0=daily, 1=at local time, 2= at sunset, 3=darkness
    End Structure
    ''' <summary>
    ''' These values are stored as Short in CriterionOptions and must stay in step with the listed
    ''' combo box order; reordering either a list or these members changes what a stored number
    ''' means.
    ''' </summary>
    Enum udtWhen 'CriterionOptions.intWhen, in the order of frmCriterion's cboWhen
        udtBefore = 0
        udtAt = 1
        udtWhenMoonDown = 2
        udtWhenMoonSet = 3
    End Enum
    Enum udtDarkness 'CriterionOptions.intDarkness, in the order of cboDarkness
        udtDark = 0
        udtMuchDark = 1
        udtAstr = 2
        udtSkyBr = 3
    End Enum
    ''' <summary>
    ''' udtGeoCentre is 0 here but 1 in udtTermFrom, so members of the two enums are not
    ''' interchangeable and must be qualified by enum name.
    ''' </summary>
    Enum udtTermTo 'CriterionOptions.intMeasTo, in the order of cboMoonPart
        udtGeoCentre = 0
        udtGeoLimb = 1
        udtGeoPhase = 2
    End Enum
    Enum udtBrightness 'CriterionOptions.intBrightness, in the order of cboMoonBright
        udtPhaseAngle = 0
        udtEclElong = 1
        udtRAElong = 2
        udtOverlap = 3
        udtRelIllum = 4
        udtAppIllum = 5
        udtBr = 6
    End Enum
    Enum udtTermFrom 'CriterionOptions.intMeasFrom, in the order of cboFrom
        udtGeoSurf = 0
        udtGeoCentre = 1
        udtTopoSurf = 2
        udtTopoBottom = 3
    End Enum
    ''' <summary>
    ''' FileFormat yields error number vbObjectError + 1, the same number NormInv raises for an
    ''' argument outside 0 to 1, so a handler testing that number sees both.
    ''' </summary>
    Enum LunaError 'added to vbObjectError
        FileFormat = 1
    End Enum
    ''' <summary>
    ''' Location data form a tree: LocationData holds countries or states, each holding time-zone
    ''' changes and cities, each city holding neighborhoods with a position and a climate. Each
    ''' level keeps a separate count beside its array, so the count has to be updated whenever the
    ''' array is resized.
    ''' </summary>
    Structure CountryState
        Dim strCountryState() As String
        Dim intNTZ As Short 'number of time zone changes
        Dim udtTZ() As TimeZone
        Dim intNCities As Short
        Dim udtCity() As City
    End Structure
    Structure DMS
        Dim intDegreesHours As Short
        Dim intMinutes As Short
        Dim dblSeconds As Double
        Dim blnSign As Boolean 'if True, negative unless 0,0,0, due to rounding error
    End Structure
    Enum DateType
        Fixed = 0
        JD = 1
        JDE = 2
        mjd = 3
        gregorian = 4
        julian = 5
        Hebrew = 6
        Islamic = 7
    End Enum
    Structure GraphSave
        Dim blnMode As Boolean
        Dim blnMercury, blnVenus, blnJupiter As Boolean
    End Structure
    Structure HBody
        Dim EclLong As Double
        Dim EclDecl As Double
        Dim EclElong As Double
        Dim EclLongTopo As Double
        Dim EclDeclTopo As Double
        Dim EclElongTopo As Double
        Dim DistanceGeo As Double
        Dim DistanceTopo As Double
        Dim RAGeo As Double
        Dim RATopo As Double
        Dim DeclGeo As Double
        Dim DeclTopo As Double
        Dim HourAngGeo As Double
        Dim HourAngTopo As Double
        Dim AltGeo As Double
        Dim AzGeo As Double
        Dim AltTopo As Double
        Dim AzTopo As Double
        Dim AltRefr As Double 'refraction corrected altitude
        Dim RefrValid As Boolean
        Dim Radius As Double
        Dim Phase As Double 'illuminated fraction
        Dim WidthTopo As Double
        Dim ElongationGeo As Double
        Dim ElongationTopo As Double
        Dim Fix_Renamed As Double
    End Structure
    Structure HelioPlanetSave
        Dim Fix_Renamed As Double
        Dim L As Double
        Dim B As Double
        Dim R As Double
    End Structure
    Structure Location
        Dim blnDMSMode As Boolean
        Dim blnNameValid As Boolean
        Dim strCountryState() As String
        Dim strTownCity() As String
        Dim strNeighborhood() As String
        Dim dblLatitude As Double 'positive north of equator
        Dim udtLatitude As DMS
        Dim dblLongitude As Double 'postive west of prime meridan
        Dim udtLongitude As DMS
        Dim dblHeight As Double 'altitude above mean sea level
        Dim dblTZ As Double 'time zone, positive west of Greenwich
        Dim intTZH As Short
        Dim intTZM As Short 'Greenwidth ahead of local zone
        Dim blnAhead As Boolean 'Daylight Savings Time correction
        Dim blnDST As Boolean
        Dim blnDSTAuto As Boolean
        Dim intNTZ As Short
        Dim udtTZ() As TimeZone
    End Structure
    Structure LocationData
        Dim intNStatesCountries As Short
        Dim udtCountryState() As CountryState
    End Structure
    Structure MyDate
        Dim enmDateType As DateType
        Dim dblDayNumber As Double 'Fixed, JD, MJD, ...)
        Dim intDateOfMonth As Short
        Dim intMonth As Short
        Dim intYear As Short
        Dim blnCE As Boolean 'True=Common Era, False=BCE
        Dim blneve As Boolean 'Use new day after sunset?
    End Structure
    Structure Mytime
        Dim enmTimeType As TimeType
        Dim bln24Hr As Boolean 'True for 24 hour mode
        Dim blnPM As Boolean 'true for PM, False for AM or 24 hour mode
        Dim udtDms As DMS
        Dim blnSecondTime As Boolean 'True for second hour of duplicated local time
    End Structure
    Structure Neighborhood
        Dim strNeighborhood() As String
        Dim udtPosition As Position
        Dim udtLocalClimate As Climate
    End Structure
    Structure Observer
        Dim blnOverall As Boolean 'observer best vision (vs average)
        Dim dblLevel As Double 'how many std dev below observer is missing celestial object
        Dim blnWomen As Boolean
        Dim lngNWitnesses As Integer
        Dim lngPopulation As Double
    End Structure
    Structure Position
        Dim dblLatitude As Double
        Dim dblLongitude As Double
        Dim dblHeight As Double
    End Structure
    Structure Range
        Dim dblMean As Double
        Dim dblAnnualRange As Double 'annual
        Dim dblDailyRange As Double 'daily range
    End Structure
    Structure Sighting
        Dim Year_Renamed As Short
        Dim Month_Renamed As Short
        Dim Day_Renamed As Short
        Dim Longitude As Double
        Dim Latitude As Double
        Dim Height As Double
    End Structure
    Structure StarData
        Dim strName() As String
        Dim dblRA As Double
        Dim dblDec As Double
        Dim dblDist As Double
        Dim dblDRA As Double
        Dim dblDDec As Double
        Dim dblDDist As Double
        Dim dblMag As Double
        Dim dblDiam As Double
    End Structure
    Enum TimeType
        utc = 0
        localt = 1 'local time
        meansolar = 2
        truesolar = 3
        gmst = 4
        lst = 5 'Local Sidereal Time
        seasonal = 6
    End Enum
    Structure TimeZone 'zone change
        Dim blnLast As Boolean 'till last (otherwise to first, Daylight Savings Time
        Dim dblLast As Double 'time to last
        Dim dblTZ As Double 'non-DST
        Dim blnDST As Boolean ' this is DST
        Dim udtDSTStart As ClockChange
        Dim udtDSTEnd As ClockChange
    End Structure
    Structure TwiData
        Dim intNHS As Short
        Dim intNAlt As Short
        Dim intNDAZ As Short
        Dim HS() As Double
        Dim H() As Double
        Dim DAZ() As Double
        Dim LogB() As Double
        Dim Y2() As Double
    End Structure
    Structure VSOP
        Dim NL As Short 'number of longitude terms
        Dim NB As Short 'number of longitude terms
        Dim NR As Short 'number of radial terms
        Dim L() As Vector 'longitude
        Dim B() As Vector 'latitude
        Dim R() As Vector 'radial
    End Structure
    Structure Vector
        Dim N As Short
        Dim A() As Double
        Dim B() As Double
        Dim C() As Double
    End Structure
    Structure Weather
        Dim udtBasis As WeatherBasis
        Dim udtClimate As Climate
    End Structure
    Enum WeatherBasis
        GlobalW = 0
        LocalW = 1
        manual = 2
        fixedw = 3
    End Enum
    Structure WeatherNow
        Dim dblTemperature As Double
        Dim dblPressure As Double
        Dim dblHumidity As Double
    End Structure
    Structure BSkySave
        Dim dblFixSave, dblAltSave, dblAzSave As Double
        Dim dblKA, dblKR, dblKOz, dblKW As Double
        Dim dblX, dblXM, dblXS, dblRhoM, dblRhoS, dblRhoS2 As Double
        Dim dblMoonMag As Double
        Dim dblSunAlt As Double
        Dim dblZ As Double
        Dim dblBNightBase As Double
        Dim dblBMoonBase As Double
        Dim dblBTwiBase As Double
        Dim dblBDayBase As Double
    End Structure


    ''' <summary>
    ''' Sixty-seven slots, indices 0 to 66; each element's dblT stays unallocated until Initialize
    ''' is called on that element.
    ''' </summary>
    Public udtVisibilitySave(0 To 66) As VisibilitySave
    Public Const ReleaseVersion As Boolean = True
    Public udtMercury As VSOP, blnMercury As Boolean
    Public udtVenus As VSOP, blnVenus As Boolean
    Public udtEarth As VSOP, blnEarth As Boolean
    Public udtMars As VSOP, blnMars As Boolean
    Public udtJupiter As VSOP, blnJupiter As Boolean
    Public udtSaturn As VSOP, blnSaturn As Boolean

    Public udtMercurySave, udtVenusSave, udtEarthSave, udtMarsSave, udtJupiterSave, udtSaturnSave As HelioPlanetSave
    Public udtMoonSave, udtSunSave As HBody
    Public blnBTwi As Boolean
    Public dblBTwiData As TwiData

    Public blnDMSMode As Boolean 'Mode for entering lat, long, height
    ''' <summary>
    ''' gidum is the idum argument that ran2 and blnran hand to ran1; gix1 to gix3 are the generator
    ''' states that ran1 rewrites on each call, alongside the gr table.
    ''' </summary>
    Public gidum, gix1, gix2, gix3 As Integer 'random number seeds
    Public blnChangedInput As Boolean
    Public Const FixMax As Integer = 10592250
    Public udtTime As Mytime
    Public udtDate As MyDate
    Public dblDate As Double  'the standard day number
    Public dblTime As Double
    Public udtLocation As Location
    Public udtWeather As Weather
    Public udtObserver As Observer
    Public udtLocationData As LocationData, udtPosition As Position
    Public udtLastWeatherPosition As Position, intLastWeatherCountry As Short
    Public intLastWeatherCity As Short, intLastWeatherNeighborhood As Short

    ''' <summary>
    ''' Degrees per radian, 180 divided by pi; the D-suffixed trig helpers divide by it to get
    ''' radians and multiply by it to get degrees.
    ''' </summary>
    Public Const RADCON As Double = 57.2957795130823#
    Public Const TwoPi As Double = 6.28318530717959
    Public Const DEG180 As Double = 180.0#
    Public Const DEG360 As Double = 360.0#
    Public Const SQRT2 As Double = 1.4142135623731

    Public Const TMin As Short = -162
    Public Const TSetMin As Short = -90
    Public Const TMax As Short = 70
    Public Const PMin As Short = 0
    Public Const PSetMax As Short = 1150
    Public Const PMax As Short = 1550
    Public Const HMin As Short = 0
    Public Const HMax As Short = 100
    Public Const HeightMin As Short = -1000
    Public Const HeightMax As Integer = 100000
    Public Const LongMax As Double = 2147483647.0
    Public Const LunAcc As Double = -25.858#
    Public Const LunAccDTTables As Short = -26
    Public Const LunAccPast As Double = -25.7376 ' Moon way off ahead, Earth slow
    Public Const LunAccMoon As Double = -23.8946
    Public strDecimalSymbol As String
    ''' <summary>
    ''' Matches the 196 elements of dblDeltaT, declared 0 To 195.
    ''' </summary>
    Public Const NDeltaTModern As Short = 196
    Public Const intNLanguages As Short = 2
    ''' <summary>
    ''' Start of a chain of string-block offsets into strTexts: each block holds its entry count
    ''' times intNLanguages strings, so the next base equals this base plus count times 2. For
    ''' example 8 + 38 x 2 = 84 = intfrmCriterionBase, and 84 + 13 x 2 = 110 = intfrmDateBase.
    ''' Inserting or resizing a block means shifting every later base as well as the order in which
    ''' strTexts is filled.
    ''' </summary>
    Public Const intStringBase As Integer = 8
    Public Const intNDatevbLabels As Integer = 38
    Public Const intfrmCriterionBase As Integer = 84
    Public Const intNCriterionLabels As Integer = 13
    Public Const intfrmDateBase As Integer = 110
    Public Const intNDateLabels As Integer = 69
    Public Const intfrmLocationBase As Integer = 248
    Public Const intNLocationLabels As Integer = 72
    Public Const intfrmObserverBase As Integer = 392
    Public Const intNObserverLabels As Integer = 6
    Public Const intfrmOptionsBase As Integer = 404
    Public Const intNOptionsLabels As Integer = 32
    Public Const intfrmTimeBase As Integer = 468
    Public Const intNTimeLabels As Integer = 28
    Public Const intfrmWeatherBase As Integer = 524
    Public Const intNWeatherLabels As Integer = 34
    Public Const intAnalyzeBase As Integer = 592
    Public Const intNAnalyzeLabels As Integer = 17
    Public Const intclsMoonBase As Integer = 626
    Public Const intNclsMoonLabels As Integer = 20
    Public Const intclsHBodyBase As Integer = 666
    Public Const intNclsHBodyLabels As Integer = 61
    ''' <summary>
    ''' The list blocks continue the same chain: 666 + 61 x 2 = 788, and 788 + 39 x 2 = 866 =
    ''' intListfrmCriterionBase.
    ''' </summary>
    Public Const intListBase As Integer = 788
    Public Const intNListDatevb As Integer = 39
    Public Const intListfrmCriterionBase As Integer = 866
    Public Const intNListCriterion As Integer = 30
    Public Const intListfrmWeatherBase As Integer = 926
    Public Const intNListWeather As Integer = 4
    Public Const intListAnalyzeBase As Integer = 934
    Public Const intNListAnalyze As Integer = 15
    Public Const intListclsMoonFirstVisibleBase As Integer = 964
    Public Const intNListMoonFirstVisible As Integer = 81
    Public Const intListclsMoonWriteDMSTimeBase As Integer = 1126
    Public Const intNListMoonWriteDMSTime As Integer = 3
    Public Const intListclsMoonBackToBackTextBase As Integer = 1132
    Public Const intNListMoonBackToBackText As Integer = 6
    Public Const intListclsMoonConjunctionTextBase As Integer = 1144
    Public Const intNListMoonConjunctionText As Integer = 4
    Public Const intListclsMoonFullTextBase As Integer = 1152
    Public Const intNListMoonFullText As Integer = 4
    Public Const intListclsMoonNewMoonTableBase As Integer = 1160
    Public Const intNListMoonNewMoonTable As Integer = 4
    Public Const intListclsMoonAnalyzeSightingsBase As Integer = 1168
    Public Const intNListMoonAnalyzeSightings As Integer = 12
    Public Const intListclsMoonFingersBase As Integer = 1192
    Public Const intNListMoonFingers As Integer = 20
    Public Const intListclsMoonCriterionTextBase As Integer = 1232
    Public Const intNListMoonCriterionText As Integer = 8
    ''' <summary>
    ''' Eight entries, one per 45-degree sector used by strDirection, which indexes this block with
    ''' the literal 1248 rather than this constant.
    ''' </summary>
    Public Const intListMainDirectionBase As Integer = 1248
    Public Const intNListMainDirectionText As Integer = 8
    Public Const intListfrmGraphDrawProbBase As Integer = 1264
    Public Const intNListfrmGraphDrawProb As Integer = 4
    Public Const intListfrmGraphLightcurveBase As Integer = 1272
    Public Const intNListfrmGraphLightcurve As Integer = 5
    Public Const intListfrmGraphDrawgraphBase As Integer = 1282
    Public Const intNListfrmGraphDrawgraph As Integer = 5
    Public Const intListfrmGraphGraphResizeBase As Integer = 1292
    Public Const intNListfrmGraphResize As Integer = 1
    ''' <summary>
    ''' Ends the chain at 1292 + 1 x 2; no entry count for this block is declared here.
    ''' </summary>
    Public Const intListclsSunBase As Integer = 1294
    ''' <summary>
    ''' Every lookup in this module reads entries as adjacent pairs, English at the even offset and
    ''' Hebrew at the next, matching intLanguage 0 and 1, since all block bases are even.
    ''' </summary>
    Public strTexts() As String
    ' Finger codes of clsMoon.Fingers, in the current language
    Public ReadOnly Property gstrTxt_none As String
        Get
            ' Entry 0 of the fingers block: index 1192 + intLanguage.
            Return strTexts(intListclsMoonFingersBase + intLanguage)
        End Get
    End Property
    ''' <summary>
    ''' Each gstrTxt_k reads entry k - 3 of the fingers block, so gstrTxt_4 in Hebrew is 1192 + 1 x
    ''' 2 + 1 = 1195, and gstrTxt_22 reads entry 19, the last of the intNListMoonFingers = 20
    ''' entries.
    ''' </summary>
    Public ReadOnly Property gstrTxt_4 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 1 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_5 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 2 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_6 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 3 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_7 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 4 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_8 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 5 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_9 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 6 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_10 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 7 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_11 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 8 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_12 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 9 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_13 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 10 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_14 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 11 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_15 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 12 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_16 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 13 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_17 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 14 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_18 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 15 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_19 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 16 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_20 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 17 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_21 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 18 * intNLanguages + intLanguage)
        End Get
    End Property
    Public ReadOnly Property gstrTxt_22 As String
        Get
            Return strTexts(intListclsMoonFingersBase + 19 * intNLanguages + intLanguage)
        End Get
    End Property
    Public intNTexts As Integer
    Public udtCriterion As CriterionOptions
    Public udtAnalyze As AnalyzeOptions
    Public blnDeltaTRead As Boolean
    Public blnMoonMagRead As Boolean
    Public blnMoonRead As Boolean
    Public blnStarRead As Boolean
    Public udtStar() As StarData
    Public blnRefractRead As Boolean
    Public intNStars As Short

    Public enmLastDateType As DateType
    Public enmLastTimeType As TimeType
    Public intLastPar As Short
    Public intLastPlanet As Short
    Public udtGraph As GraphSave

    Public blnCancel As Boolean
    'parameters to be written to the file
    Public lngPrecision As Integer
    Public lngGraphType As Integer
    Public lngMoonCalcMode As Integer
    Public lngPlotMode As Integer
    Public intNIntegrals As Short
    'system-global variables
    Public intLanguage As Short '0 = English, 1 = Hebrew
    Public strMsgBox As String,
    blnRtl As Boolean 'True for Hebrew (and other Right-to-Left languages)
    Public udtBSky As BSkySave
    Public DefaultTime As Mytime
    Public DefaultDate As MyDate
    ''' <summary>
    ''' Shuffle table for ran1, which fills and reads indices 1 to 97.
    ''' </summary>
    Public gr(98) As Double
    Public dblPastDeltaT(42) As Double
    Public dblDeltaT(195) As Double
    Public dblMoonMag(2, 180) As Double
    Public lngMoonLR(5, 59) As Integer
    Public lngMoonB(4, 59) As Integer
    Public dblRefA(15) As Double
    Public dblRefR(15) As Double
    Public dblRefR2(15) As Double
    Public strFormat(8) As String

    ''' <summary>
    ''' Gives a non-negative remainder for positive lngB even when lngA is negative: MyMod(-7, 3)
    ''' gets -7 Mod 3 = -1, then 3 + (-1) = 2. The parameters are untyped, so the arithmetic is
    ''' late-bound, and the Double from the large-value branch is rounded to Integer on return.
    ''' </summary>
    Public Function MyMod(ByRef lngA, ByRef lngB) As Integer
        'replacement for vb MOD, which handles large values poorly
        'improvements: for very large values, use vb Mod (lngA - lngB int(lngA/lngB)
        'need to put vb mod first time it's called.
        If Math.Abs(lngA) > 1000000000.0# Then
            ' Above 1e9 in magnitude the remainder comes from the fractional part of the quotient:
            ' for 3e9 and 7, 3e9 / 7 = 428571428.571..., and 0.571... times 7 gives 4.
            MyMod = (lngA / lngB - Int(lngA / lngB)) * lngB
        Else
            MyMod = lngA Mod lngB
            If MyMod < 0 Then MyMod = lngB + MyMod
        End If
    End Function
    ''' <summary>
    ''' Int rounds toward minus infinity, so the result lies in [0, 1): Frac(-1.25) = -1.25 - (-2) =
    ''' 0.75.
    ''' </summary>
    Function Frac(ByRef dblX As Double) As Double
        'takes positive remainer
        Frac = dblX - Int(dblX)
    End Function
    ''' <summary>
    ''' Remainder taken from the fraction of the quotient, so it carries the sign of intI:
    ''' dblMod(-5, 3) = Frac(-1.667) x 3 = 0.333 x 3 = 1. An intI of 0 divides by zero.
    ''' </summary>
    Function dblMod(ByRef dblX As Double, ByRef intI As Short) As Double
        dblMod = Frac(dblX / intI) * intI
    End Function
    ''' <summary>
    ''' Same floor-based reduction with a 360 period, giving [0, 360): -30 becomes -30 - (-1 x 360)
    ''' = 330.
    ''' </summary>
    Function FracCirc(ByRef dblX) As Double
        'range 0 - 360
        FracCirc = dblX - Int(dblX / 360#) * 360
    End Function
    ''' <summary>
    ''' Reduces to [0, 360) first, then moves values above 180 down by 360, so the range is (-180,
    ''' 180]: 200 becomes -160 while exactly 180 stays 180.
    ''' </summary>
    Function FracCirc2(ByRef dblX) As Double
        'range -180 - 180
        Dim dblY As Double
        dblY = dblX - Int(dblX / 360#) * 360
        If dblY > 180.0# Then dblY = dblY - 360.0#
        FracCirc2 = dblY
    End Function
    ''' <summary>
    ''' Radian counterpart of FracCirc, giving [0, 2 pi).
    ''' </summary>
    Function FracRadCirc(ByRef dblX) As Double
        FracRadCirc = dblX - Int(dblX / TwoPi) * TwoPi
    End Function
    ''' <summary>
    ''' sinD, cosD and tanD take degrees, reduce them to [0, 360) with FracCirc, then convert to
    ''' radians by dividing by RADCON.
    ''' </summary>
    Function sinD(ByRef dblX As Double) As Double
        sinD = Math.Sin(FracCirc(dblX) / RADCON)
    End Function
    Function cosD(ByRef dblX As Double) As Double
        cosD = Math.Cos(FracCirc(dblX) / RADCON)
    End Function
    Function tanD(ByRef dblX As Double) As Double
        tanD = Math.Tan(FracCirc(dblX) / RADCON)
    End Function
    ''' <summary>
    ''' Inverse cosine in degrees built from Atan with acos(x) = 90 - atan(x / sqrt(1 - x^2)).
    ''' Inputs at or beyond +1 or -1 are clamped to 0 or 180 first, which also keeps the square root
    ''' from reaching zero or a negative; acosD(0.5) gives atan(-0.577) = -30, plus 90 = 60.
    ''' </summary>
    Function acosD(ByRef dblX As Double) As Double
        If dblX >= 1 Then
            acosD = 0
        ElseIf dblX <= -1 Then
            acosD = 180
        Else
            acosD = Math.Atan(-dblX / Math.Sqrt(1 - Square(dblX))) * RADCON + 90
        End If
    End Function
    ''' <summary>
    ''' Same Atan identity without the 90 degree shift, clamped to 90 or -90 at or beyond +1 or -1:
    ''' asinD(0.5) = atan(0.5 / 0.866) = 30.
    ''' </summary>
    Function asinD(ByRef dblX As Double) As Double
        If dblX >= 1 Then
            asinD = 90
        ElseIf dblX <= -1 Then
            asinD = -90
        Else
            asinD = Math.Atan(dblX / Math.Sqrt(1 - Square(dblX))) * RADCON
        End If
    End Function
    ''' <summary>
    ''' Angle of the point (dblX, dblY) in degrees, with dblY passed first, returned in [0, 360):
    ''' Atan of the ratio gives the angle modulo 180 and the signs pick the offset. For y = -1, x =
    ''' -1, atan(1) = 45 plus 180 gives 225; for y = -1, x = 1, -45 plus 360 gives 315.
    ''' </summary>
    Function atn2D(ByRef dblY As Double, ByRef dblX As Double) As Double
        ' On the vertical axis the ratio is undefined, so 90 or 270 is returned directly; the
        ' origin (0, 0) also yields 90.
        If dblX = 0 Then
            If dblY >= 0 Then
                atn2D = 90
            Else
                atn2D = 270
            End If
        Else
            ' Both branches compute the same value, because for negative dblX adding 180 to Atan
            ' of the ratio already lands in the correct half-turn for either sign of dblY.
            If dblX < 0 Then
                If dblY < 0 Then
                    atn2D = Math.Atan(dblY / dblX) * RADCON + 180
                Else
                    atn2D = Math.Atan(dblY / dblX) * RADCON + 180
                End If
            Else
                If dblY < 0 Then
                    atn2D = Math.Atan(dblY / dblX) * RADCON + 360
                Else
                    atn2D = Math.Atan(dblY / dblX) * RADCON
                End If
            End If
        End If
    End Function
    Function Square(ByRef dblX As Double) As Double
        Square = dblX * dblX
    End Function
    ''' <summary>
    ''' Evaluates an interpolating polynomial through intN equally spaced table values, with dblX
    ''' measured in table steps from dblY(0). Only 2 (linear), 3 (quadratic) and 5 (fourth order,
    ''' centred on dblY(2)) points are handled; any other count raises vbObjectError, which the
    ''' handler turns into a message and program termination. blnVerbose only adds a warning box
    ''' when dblX lies outside the interval the code treats as ideal; the value is still computed.
    ''' </summary>
    Function Interp(ByRef dblY() As Double, ByRef dblX As Double, ByRef intN As Short, Optional ByRef blnVerbose As Boolean = False) As Double
        'Interpolate between values given in a table. Intervals must be of length 1
        'linear interpolate
        'VB won't let me have variable length parameters, which is annoying
        'time saver; program will work without it
        On Error GoTo L0
        Select Case intN
            Case 2
                If (dblX < 0 Or dblX > 1) And blnVerbose Then MsgBox("X not in ideal range: " & dblX)
                ' Straight line through dblY(0) and dblY(1): dblX = 0.25 gives dblY(0) + 0.25 x
                ' (dblY(1) - dblY(0)).
                Interp = (dblY(1) - dblY(0)) * dblX + dblY(0)
            Case 3
                If (dblX < 0.5 Or dblX > 1.5) And blnVerbose Then MsgBox("X not in ideal range: " & dblX)
                ' Lagrange quadratic through points 0, 1 and 2; at dblX = 1 the first and last
                ' terms vanish and -dblY(1) x 1 x (-1) leaves exactly dblY(1).
                Interp = dblY(0) * (dblX - 1) * (dblX - 2) / 2.0# - dblY(1) * dblX * (dblX - 2) + dblY(2) * _
                    dblX * (dblX - 1) / 2.0#
            Case 5
                If (dblX < 1.5 Or dblX > 2.5) And blnVerbose Then MsgBox("X not in ideal range: " & dblX)
                'interpolate
                Dim n As Double
                ' n is the offset from the middle point dblY(2) and the series uses central
                ' differences of the five values: n = 0 returns dblY(2), and at n = 1 the last two
                ' terms vanish, leaving dblY(2) + (dblY(3) - dblY(1))/2 + (dblY(3) - 2 dblY(2) +
                ' dblY(1))/2 = dblY(3).
                n = dblX - 2
                Interp = dblY(2) + _
                    n / 2.0# * (dblY(3) - dblY(1)) + _
                    n * n / 2.0# * (dblY(3) - 2 * dblY(2) + dblY(1)) + _
                    n * (n * n - 1) / 12.0# * (dblY(4) - 2 * dblY(3) + 2 * dblY(1) - dblY(0)) + _
                    n * n * (n * n - 1) / 24.0# * (dblY(4) - 4 * dblY(3) + 6 * dblY(2) - 4 * dblY(1) + dblY(0))
            Case Else
                Err.Raise(vbObjectError, "Main.Interp", "Incorrect number of points in Interp: " & intN)
        End Select
        Exit Function
' Only the error raised above ends the program through End after the message; any other error,
' such as an index outside dblY, is re-raised with its number alone.
L0:     If Err.Number = vbObjectError Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            End
        Else
            Err.Raise(Err.Number)
        End If
    End Function
    ''' <summary>
    ''' Normal cumulative probability of dblX, built from an approximation of the complementary
    ''' error function at z = |dblX| / sqrt 2 written as dblY times Exp of a polynomial in dblY. At
    ''' dblX = 0, z = 0 and dblY = 1, the constant and coefficients sum to about 3e-8, Exp of that
    ''' is about 1, and the result is 1 - 1/2 = 0.5.
    ''' </summary>
    Function Prob(ByRef dblX As Double) As Double
        'calculates the probability of event if at standard deviations above mean
        Dim dblZ As Double
        Dim dblY As Double
        dblZ = Math.Abs(dblX / SQRT2)
        dblY = 1 / (1 + dblZ / 2)
        Prob = (-dblZ * dblZ) - 1.26551223 + dblY * _
            (1.00002368 + dblY * (0.37409196 + dblY * (0.09678418 + _
            dblY * (-0.18628806 + dblY * (0.27886807 + _
            dblY * (-1.13520398 + dblY * (1.48851587 + _
            dblY * (-0.82215223 + dblY * 0.17087277))))))))
        ' Exponents below -80 set the tail to exactly 0, so a very large |dblX| gives exactly 1 or
        ' 0.
        If Prob < -80 Then
            Prob = 0
        Else
            Prob = dblY * Math.Exp(Prob)
        End If
        ' The tail term covers both sides of the mean, so half of it is the one-sided tail:
        ' subtracted from 1 at or above the mean, used directly below it.
        If dblX >= 0 Then
            Prob = 1 - Prob / 2
        Else
            Prob = Prob / 2
        End If
    End Function
    ''' <summary>
    ''' Natural logarithm divided by ln 10; zero and negative inputs give what Math.Log gives,
    ''' negative infinity or NaN.
    ''' </summary>
    Function Log10(ByRef dblX As Double) As Double
        Log10 = Math.Log(dblX) / 2.302585092994
    End Function
    ''' <summary>
    ''' Each match rebuilds the result from the unchanged strLine, so only the last '.' found is
    ''' replaced, and the loop stops before the final character, so a trailing '.' is left as is.
    ''' With a comma as strDecimalSymbol, '12.5' becomes '12,5'.
    ''' </summary>
    Function ToIntNum(ByRef strLine As String) As String
        'replaces decimal seperator with other system's desimal seperator, for VB.net function that are numeric-locale sensitive.
        'don't use on str with non-nuemric characters.
        Dim intI As Short
        ToIntNum = strLine
        For intI = 1 To Len(strLine) - 1
            If StrComp(Mid(strLine, intI, 1), ".") = 0 Then ToIntNum = Mid(strLine, 1, intI - 1) & _
                strDecimalSymbol & Mid(strLine, intI + 1, Len(strLine) - intI)
        Next intI
    End Function
    ''' <summary>
    ''' Validates a text field against a type name and bounds and returns only whether it fits, not
    ''' the parsed value. Both bounds default to 0, so a numeric check without bounds accepts only
    ''' zero. An unknown type name shows a message and returns False.
    ''' </summary>
    Function GetValue(ByRef strLine As String, ByRef strType As String, Optional ByRef dblMin As Double = 0, _
      Optional ByRef dblMax As Double = 0, Optional ByRef blnIncludeMin As Boolean = True, _
      Optional ByRef blnIncludeMax As Boolean = True) As Boolean
        'checks that GetLine has appropriate type of object
        '/ok for string
        'Check(string, type, min, max, bincmin, bincmax) bincmin, bincmax are optional
        'checks if that type of value
        Select Case strType
            Case "String"
                GetValue = True
            Case "Long"
                If IsNumeric(strLine) Then
                    ' Long ignores the include flags: both bounds are inclusive and the value must
                    ' be whole, so '3.5' fails for 0 to 10 while '10' passes.
                    GetValue = (CDbl(strLine) >= dblMin And CDbl(strLine) <= dblMax And CDbl(strLine) = Int(CDbl(strLine)))
                Else
                    GetValue = False
                End If
            Case "Double"
                If IsNumeric(strLine) Then
                    ' And binds tighter than Or, so each side reads as strictly inside, or equal
                    ' to the bound when that bound is included: with dblMin = 0 and blnIncludeMin
                    ' = False, '0' fails but '0.001' passes.
                    GetValue = (CDbl(strLine) > dblMin Or CDbl(strLine) = dblMin And blnIncludeMin) _
                        And (CDbl(strLine) < dblMax Or CDbl(strLine) = dblMax And blnIncludeMax)
                Else
                    GetValue = False
                End If
            Case "Boolean"
                ' Accepts the plain and #-delimited spellings in exactly this case, so 'true'
                ' fails.
                GetValue = (strLine = "True" Or strLine = "False" Or strLine = "#TRUE#" Or strLine = "#FALSE#")
            Case Else
                MsgBox("Invalid or unsupported type in GetValue")
        End Select
    End Function
    ''' <summary>
    ''' Input reads one comma- or line-delimited field from file number intFNo, so a line here is
    ''' really a field. Empty fields and fields whose first character is strComment are skipped
    ''' until a value appears or the file ends. With blnDecimal set, '.' is turned into the system
    ''' decimal symbol through ToIntNum so later CDbl and IsNumeric parse it under the current
    ''' locale.
    ''' </summary>
    Function GetNextLine(Optional ByRef intFNo As Short = 1, Optional ByRef strComment As String = "#", Optional ByRef blnDecimal As Boolean = True) As String
        'reads the first non-blank line after intFNo that isn't a comment
        Dim blnValue As Boolean
        Dim strLine As String
        blnValue = False
        strLine = ""
        Do While Not EOF(intFNo) And Not blnValue
            Input(intFNo, strLine)
            If strLine <> "" And Not Mid(strLine, 1, 1) = strComment Then blnValue = True
        Loop
        If blnDecimal Then strLine = ToIntNum(strLine)
        ' Needed because strLine still holds the last skipped comment or blank when the file ends
        ' before a value is found, so the caller gets an empty string instead.
        If Not blnValue Then strLine = ""
        GetNextLine = strLine
    End Function
    ''' <summary>
    ''' Copies all 26 HBody fields one by one; a field added to HBody is not copied unless a line is
    ''' added here too.
    ''' </summary>
    Sub CopyHBody(ByRef udtFrom As HBody, ByRef udtTo As HBody)
        udtTo.AltGeo = udtFrom.AltGeo
        udtTo.AltRefr = udtFrom.AltRefr
        udtTo.AltTopo = udtFrom.AltTopo
        udtTo.AzGeo = udtFrom.AzGeo
        udtTo.AzTopo = udtFrom.AzTopo
        udtTo.DeclGeo = udtFrom.DeclGeo
        udtTo.DeclTopo = udtFrom.DeclTopo
        udtTo.DistanceGeo = udtFrom.DistanceGeo
        udtTo.DistanceTopo = udtFrom.DistanceTopo
        udtTo.EclDecl = udtFrom.EclDecl
        udtTo.EclElong = udtFrom.EclElong
        udtTo.EclLong = udtFrom.EclLong
        udtTo.EclDeclTopo = udtFrom.EclDeclTopo
        udtTo.EclElongTopo = udtFrom.EclElongTopo
        udtTo.EclLongTopo = udtFrom.EclLongTopo
        udtTo.ElongationGeo = udtFrom.ElongationGeo
        udtTo.ElongationTopo = udtFrom.ElongationTopo
        udtTo.HourAngGeo = udtFrom.HourAngGeo
        udtTo.HourAngTopo = udtFrom.HourAngTopo
        udtTo.Phase = udtFrom.Phase
        udtTo.Radius = udtFrom.Radius
        udtTo.RAGeo = udtFrom.RAGeo
        udtTo.RATopo = udtFrom.RATopo
        udtTo.RefrValid = udtFrom.RefrValid
        udtTo.Fix_Renamed = udtFrom.Fix_Renamed
        udtTo.WidthTopo = udtFrom.WidthTopo
    End Sub
    ''' <summary>
    ''' Formats an angle in decimal degrees as degrees, minutes and seconds at precision intDP: -2
    ''' whole degrees, -1 to minutes, 0 to whole seconds, 1 to 6 decimals of seconds. Half of the
    ''' last shown unit is added away from zero before clsDMS.ToDMS splits the value, and the
    ''' second-level formats then drop the remaining fraction with Int. An invalid intDP or
    ''' intLanguage raises vbObjectError, which the handler reports while clearing blnValid, leaving
    ''' the result unassigned.
    ''' </summary>
    Public Function strAngle(ByRef dblAngle As Double, ByRef blnValid As Boolean, _
         Optional ByRef intDP As Short = 0) As String
        'blnValid = false if value invalid
        Dim strS As String
        Dim dblRoundEr As Double
        Dim udtER As DMS
        Dim CalcEngine As clsDMS = New clsDMS
        'set default values
        On Error GoTo L0
        strS = ""
        blnValid = True

        'calculate rounding error
        Select Case intDP
            ' Half a unit in degrees: 0.5 for whole degrees, 1/120 for half an arcminute, 1/7200
            ' for half an arcsecond, and that divided by 10^intDP for decimals. With intDP = 0,
            ' 12.99990 becomes 13.00004 before it is split.
            Case -2
                dblRoundEr = 0.5
            Case -1
                dblRoundEr = 1 / 120.0# 'minutes
            Case 0
                dblRoundEr = 1 / 120.0# / 60.0# 'seconds
            Case 1 To 6
                dblRoundEr = 1 / 120.0# / 60.0# / (10 ^ intDP)
            Case Else
                Err.Raise(vbObjectError, "Main.strAngle", "Invalid number of decimal places: " & intDP)
        End Select
        ' Math.Sign makes the offset push negative angles further negative and leaves an angle of
        ' exactly 0 unchanged.
        CalcEngine.ToDMS(dblAngle + dblRoundEr * Math.Sign(dblAngle), udtER, True)

        Select Case intLanguage
            Case 0 'English (proper)
                ' A minus sign is written only when the angle is below -dblRoundEr and the degree
                ' field is 0; angles within half a unit of zero print without a sign.
                If dblAngle < -dblRoundEr And udtER.intDegreesHours = 0 Then
                    strS = "-"
                Else
                    strS = ""
                End If
                Select Case intDP
                    Case -2
                        strAngle = strS & CStr(udtER.intDegreesHours) & "°"
                    Case -1
                        strAngle = strS & CStr(udtER.intDegreesHours) & "°" & _
                            Format(udtER.intMinutes, "00") & "'"
                    Case 0
                        strAngle = strS & CStr(udtER.intDegreesHours) & "°" & _
                            Format(udtER.intMinutes, "00") & "'" & Format(Int(udtER.dblSeconds), "00") & """"
                    Case 1 To 6
                        ' Unlike the formats above, minutes here are not padded to two digits, and
                        ' seconds are cut to intDP decimals by Int after the offset was added.
                        strAngle = strS & CStr(udtER.intDegreesHours) & "°" & _
                            CStr(udtER.intMinutes) & "'" & _
                            CStr(Int(udtER.dblSeconds * 10 ^ intDP) / 10 ^ intDP) & """"
                End Select
            Case 1 'Hebrew
                ' Hebrew output builds the same fields in reverse order, seconds first and degrees
                ' last, with each unit mark placed before its number for right-to-left display;
                ' the minus-sign rule matches the English branch.
                strAngle = ""
                Select Case intDP
                    Case -2 'degree only
                        strAngle = strAngle & "°" & CStr(udtER.intDegreesHours)
                    Case -1 'degrees minutes
                        strAngle = "'" + Format(udtER.intMinutes, "00") & "°" & CStr(udtER.intDegreesHours)
                    Case 0 'seconds
                        strAngle = """" + Format(Int(udtER.dblSeconds), "00") + "'" & _
                            Format(udtER.intMinutes, "00") & "°" & CStr(udtER.intDegreesHours)
                    Case 1 To 6 'fractions of arcminutes and arcseconds
                        strAngle = """" + CStr(Int(udtER.dblSeconds * 10 ^ intDP) / 10 ^ intDP) & "'" & _
                            CStr(udtER.intMinutes) & "°" & CStr(udtER.intDegreesHours)
                End Select
                If dblAngle < -dblRoundEr And udtER.intDegreesHours = 0 Then
                    strAngle = "-" + strAngle
                End If

            Case Else
                Err.Raise(vbObjectError, "Main.strAngle", "Invalid intLanguage: " & intLanguage)
        End Select
        Exit Function
L0:     If Err.Number = vbObjectError Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
    ''' <summary>
    ''' Adds half of the smallest shown time unit, in days: -1 adds 30 seconds, 0 half a second, 1 a
    ''' twentieth and 2 a two-hundredth of a second. strTime calls it with one less than
    ''' lngPrecision. Any other precision matches no case and returns 0, not dblTime.
    ''' </summary>
    Public Function CorrectTime(ByRef dblTime As Double, ByRef lngPrecision As Integer) As Double
        Select Case lngPrecision
            Case -1
                CorrectTime = dblTime + 30 / 60.0# / 60.0# / 24.0#
            Case 0
                CorrectTime = dblTime + 1 / 2.0# / 60.0# / 60.0# / 24.0#
            Case 1
                CorrectTime = dblTime + 1 / 2.0# / 60.0# / 60.0# / 24.0# / 10
            Case 2
                CorrectTime = dblTime + 1 / 2.0# / 60.0# / 60.0# / 24.0# / 100
        End Select
    End Function
    ''' <summary>
    ''' Converts a day number into date and time text through frmMain.ToDateTime and then
    ''' frmDate.WriteDate or WriteDateTime, using the global date and time types and one less than
    ''' the global lngPrecision, after CorrectTime has been applied. With blnSuppressLocalGregorian,
    ''' the global udtDate.enmDateType is switched for the call, to Gregorian for English or Hebrew
    ''' for Hebrew. A failed conversion yields the fixed English text 'Date out of range.'.
    ''' </summary>
    Public Function strTime(ByRef dblTime As Double, ByRef strOldDate As String, _
        Optional ByRef blnDateOnly As Boolean = False, Optional ByRef blnTimeOnly As Boolean = False, _
        Optional ByRef blnSuppressLocalGregorian As Boolean = False, Optional ByRef blnIncludeDay As Boolean = False) As String
        'returns string formatted for current language
        Dim blnOK As Boolean, TempDateType As DateType
        Dim udtTempDate As MyDate
        Dim udtTempTime As Mytime
        Dim strDate As String
        'Called by frmObserver, analyze, options, main
        blnOK = True
        TempDateType = udtDate.enmDateType
        If blnSuppressLocalGregorian Then
            Select Case intLanguage
                Case 0
                    udtDate.enmDateType = DateType.gregorian
                Case 1
                    udtDate.enmDateType = DateType.Hebrew
            End Select
        End If
        ' The global udtDate.enmDateType, not TempDateType, is passed, so the switch above takes
        ' effect here.
        frmMain.ToDateTime(CorrectTime(dblTime, lngPrecision - 1), udtTempDate, udtDate.enmDateType, _
                   udtTempTime, udtTime.enmTimeType, blnOK)
        If blnOK Then
            If blnDateOnly Then
                strDate = frmDate.WriteDate(udtTempDate, blnOK, blnSuppressLocalGregorian, False, blnIncludeDay, blnSuppressLocalGregorian)
            Else
                strDate = frmDate.WriteDateTime(udtTempDate, udtTempTime, strOldDate, lngPrecision - 1, blnTimeOnly, blnSuppressLocalGregorian)
            End If
        Else
            strDate = "Date out of range."
        End If
        ' Restores the date type saved at the start, so the switch is not seen after the call
        ' returns.
        udtDate.enmDateType = TempDateType
        strTime = strDate
    End Function
    ''' <summary>
    ''' Same normal-probability approximation as Prob, with sqrt 2 written as 1.4142135 and the tail
    ''' cut off at an exponent of -70 instead of -80. A result outside [0, 1] raises vbObjectError;
    ''' the handler shows a message and clears blnValid, and the computed value is still returned.
    ''' </summary>
    Public Function Norm(ByRef dblX As Double, ByRef blnValid As Boolean) As Double
        Dim dblZ As Double, dblY As Double
        On Error GoTo L0
        blnValid = True
        dblZ = Math.Abs(dblX) / 1.4142135
        dblY = 1 / (1 + dblZ / 2)
        Norm = (-dblZ * dblZ) - 1.26551223 + dblY * (1.00002368 + dblY * _
        (0.37409196 + dblY * (0.09678418 + dblY * (-0.18628806 + dblY * (0.27886807 + dblY * _
        (-1.13520398 + dblY * (1.48851587 + dblY * (-0.82215223 + dblY * 0.17087277))))))))
        If Norm < -70 Then
            Norm = 0
        Else
            Norm = dblY * Math.Exp(Norm)
        End If
        If dblX >= 0 Then
            Norm = 1 - Norm / 2
        Else
            Norm = Norm / 2
        End If
        If Norm < 0 Or Norm > 1 Then Err.Raise(vbObjectError, "Main.Norm", "Norm out of range: " & Norm)
        Exit Function
L0:     If Err.Number = vbObjectError Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
    ''' <summary>
    ''' Finds z with Norm(z) close to dblX by bisection over [-8, 8], keeping the bracket ends and
    ''' midpoint in dblM and their probabilities in dblN. The width of 16 halves each pass until it
    ''' is at most 0.01, which takes 11 passes and ends at 16/2048 = 0.0078; the final midpoint is
    ''' returned. For dblX = 0.8413 the bracket goes [0, 8], [0, 4], [0, 2], [0, 1], [0.5, 1] and
    ''' closes in near 1.
    ''' </summary>
    Public Function NormInv(ByRef dblX As Double, ByRef blnValid As Boolean) As Double
        'bisection search for 
        Dim dblN(0 To 2) As Double, dblM(0 To 2) As Double
        'z = Norm Inv
        On Error GoTo L0
        blnValid = True
        ' Out-of-range input raises vbObjectError + 1; the handler shows a message, clears
        ' blnValid and the function returns 0.
        If dblX < 0 Or dblX > 1 Then Err.Raise(vbObjectError + 1, "Main.NormInv", "dblX out of range: " & dblX)
        dblN(0) = 0.0#
        dblM(0) = -8.0#
        dblN(1) = 0.5
        dblM(1) = 0.0#
        dblN(2) = 1.0#
        dblM(2) = 8.0#
        Do While dblM(2) - dblM(0) > 0.01
            If dblX > dblN(1) Then
                dblN(0) = dblN(1)
                dblM(0) = dblM(1)
            Else
                dblN(2) = dblN(1)
                dblM(2) = dblM(1)
            End If
            dblM(1) = (dblM(0) + dblM(2)) / 2.0#
            dblN(1) = Norm(dblM(1), blnValid)
            ' If Norm fails, blnValid is already False and 0 is returned.
            If Not blnValid Then Exit Function
        Loop
        NormInv = dblM(1)
        Exit Function
L0:     If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            blnValid = False
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
    ''' <summary>
    ''' Least-squares fit y = dblA + dblB x over the first intN points, from running sums of x, x^2,
    ''' xy, y and y^2. dblSD is the root-mean-square residual divided by intN, and dblR2 the squared
    ''' correlation. For (0, 1), (1, 3), (2, 5): the sums are 3, 5, 13, 9, 35, dblD = 3 x 5 - 9 = 6,
    ''' dblA = (45 - 39)/6 = 1, dblB = (39 - 27)/6 = 2, dblSD = 0, dblR2 = 144/6/24 = 1 and dblCOV =
    ''' -3/6 = -0.5.
    ''' </summary>
    Public Sub Regress(ByRef dblX() As Double, ByRef dblY() As Double, _
        ByRef intN As Short, ByRef dblA As Double, _
    ByRef dblB As Double, ByRef dblSD As Double, ByRef dblR2 As Double, ByRef dblCOV As Double)
        'calculates best fit straight line for arrays dblX and dblY
        Dim dblD As Double, dblTrX As Double, i As Short
        Dim dblTrX2 As Double = 0.0#
        dblTrX = 0
        Dim dblTrByY As Double = 0.0#
        Dim dblTrY As Double = 0.0#
        Dim dblTrY2 As Double = 0.0#
        For i = 0 To intN - 1
            dblTrX2 += Square(dblX(i))
            dblTrX += dblX(i)
            dblTrByY += dblX(i) * dblY(i)
            dblTrY += dblY(i)
            dblTrY2 += Square(dblY(i))
        Next i
        ' dblD is zero when fewer than two distinct x values are given, and the last factor of
        ' dblR2 is zero when all y values are equal; the Double divisions then yield infinities or
        ' NaN rather than an error.
        dblD = intN * dblTrX2 - Square(dblTrX)
        dblA = (dblTrX2 * dblTrY - dblTrX * dblTrByY) / dblD
        dblB = (intN * dblTrByY - dblTrX * dblTrY) / dblD
        dblSD = 0.0#
        For i = 0 To intN - 1
            dblSD = dblSD + Square(dblY(i) - dblA - dblB * dblX(i))
        Next i
        dblSD = Math.Sqrt(dblSD / intN)
        dblR2 = Square(intN * dblTrByY - dblTrX * dblTrY) / dblD / (intN * dblTrY2 - Square(dblTrY))
        dblCOV = -dblTrX / dblD

    End Sub
    ''' <summary>
    ''' Writes a positive number in Hebrew letters by adding letter values for hundreds, tens and
    ''' units, with the thousands written recursively in front. A single-letter group gets an
    ''' apostrophe after it; otherwise a double quote goes before the last letter. For 5784: 5784 \
    ''' 1000 = 5 gives ה', then 784 adds תשפד, and the quote makes ה'תשפ"ד.
    ''' </summary>
    Function strHebInt(ByRef intI As Short) As String
        'prints out integers in Hebrew style
        'Alafim (thousands) have ויו item; otherwise no letters connect them
        'numbers that can be one character plus vav: ה,ו,ז = 5,6,7 or 10,11, ... or 50.60,70
        'numbers with one quotation mark: 10x, x0, 1000x
        'numbers with two: 15=9+6
        Dim intK As Short
        ' Zero and negative values fall back to Str, which gives ' 0' with a leading space for 0
        ' and a minus sign for negatives.
        If intI <= 0 Then
            strHebInt = Str(intI)
        Else
            If intI >= 1000 Then
                intK = intI \ 1000
                strHebInt = strHebInt(intK)
                ' From 10000 up, the recursively written thousands get an extra apostrophe when a
                ' nonzero remainder follows.
                If intI >= 10000 And intI Mod 1000 > 0 Then
                    strHebInt = strHebInt & "'"
                End If
            Else
                strHebInt = ""
            End If
            ' An exact multiple of 1000 ends with the word for thousands after the thousands
            ' letters, so 2000 gives ב' followed by that word.
            If intI Mod 1000 = 0 Then
                strHebInt = strHebInt & " אלפים"
            Else
                Select Case (intI Mod 1000) \ 100
                    Case 1
                        strHebInt = strHebInt & "ק"
                    Case 2
                        strHebInt = strHebInt & "ר"
                    Case 3
                        strHebInt = strHebInt & "ש"
                    Case 4
                        strHebInt = strHebInt & "ת"
                    Case 5
                        strHebInt = strHebInt & "תק"
                    Case 6
                        strHebInt = strHebInt & "תר"
                    Case 7
                        strHebInt = strHebInt & "תש"
                    Case 8
                        strHebInt = strHebInt & "תת"
                    Case 9
                        strHebInt = strHebInt & "תתק"
                End Select
                ' These two endings skip the tens and units letters and the punctuation step,
                ' since their text already carries the double quote.
                If intI Mod 100 = 15 Then
                    strHebInt = strHebInt & "ט""ו"
                ElseIf intI Mod 100 = 16 Then
                    strHebInt = strHebInt & "ט""ז"
                Else
                    Select Case (intI Mod 100) \ 10
                        Case 1
                            strHebInt = strHebInt & "י"
                        Case 2
                            strHebInt = strHebInt & "כ"
                        Case 3
                            strHebInt = strHebInt & "ל"
                        Case 4
                            strHebInt = strHebInt & "מ"
                        Case 5
                            strHebInt = strHebInt & "נ"
                        Case 6
                            strHebInt = strHebInt & "ס"
                        Case 7
                            strHebInt = strHebInt & "ע"
                        Case 8
                            strHebInt = strHebInt & "פ"
                        Case 9
                            strHebInt = strHebInt & "צ"
                    End Select
                    Select Case intI Mod 10
                        Case 1
                            strHebInt = strHebInt & "א"
                        Case 2
                            strHebInt = strHebInt & "ב"
                        Case 3
                            strHebInt = strHebInt & "ג"
                        Case 4
                            strHebInt = strHebInt & "ד"
                        Case 5
                            strHebInt = strHebInt & "ה"
                        Case 6
                            strHebInt = strHebInt & "ו"
                        Case 7
                            strHebInt = strHebInt & "ז"
                        Case 8
                            strHebInt = strHebInt & "ח"
                        Case 9
                            strHebInt = strHebInt & "ט"
                    End Select
                    ' A group that is one letter takes an apostrophe: round hundreds below 500,
                    ' round tens below 100, or units below 10. So 100 gives ק' and 400 gives ת',
                    ' while 500 is the two letters תק and takes the double quote instead.
                    If intI Mod 100 = 0 And intI Mod 1000 < 500 Or intI Mod 10 = 0 And intI Mod 1000 < 100 Or intI Mod 1000 < 10 Then
                        strHebInt = strHebInt & "'"
                    Else
                        ' Inserts the double quote before the last letter: 123 builds קכג and
                        ' becomes קכ"ג.
                        strHebInt = Left(strHebInt, Len(strHebInt) - 1) & """" & Right(strHebInt, 1)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Any intLanguage other than 0 or 1 raises vbObjectError, which is caught here and shown with
    ''' the English text in the message, leaving the result unassigned.
    ''' </summary>
    Public Function strLanguage(ByRef strEnglish As String, ByRef strHebrew As String) As String
        'This function returns the appropriate form for the language
        'Inputs: the English and Hebrew Language Options
        'Returns: strLanguage = the current processor language option
        Dim strE As String
        On Error GoTo L0
        Select Case intLanguage
            Case 0 'English
                strLanguage = strEnglish
            Case 1 'Hebrew
                strLanguage = strHebrew
            Case Else
                strE = strEnglish
                Err.Raise(vbObjectError, "main.strLanguage", "Invalid value of strLanguage: " & strE)
        End Select
        Exit Function
L0:     If Err.Number = vbObjectError Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
        Else
            Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
            Err.Raise(Err.Number)
        End If
    End Function
    ''' <summary>
    ''' Splits the circle into eight 45-degree sectors centred on multiples of 45 by adding 22.5
    ''' before dividing, then reads entry 0 to 7 of the direction block, two strings per entry.
    ''' Azimuth 100 gives FracCirc(122.5) / 45 = 2.72, entry 2, index 1248 + 4 + intLanguage;
    ''' azimuth 350 wraps to 12.5, entry 0, the same as azimuth 10.
    ''' </summary>
    Public Function strDirection(ByRef dblAzimuth As Double) As String
        strDirection = strTexts(1248 + Int((FracCirc(dblAzimuth + 22.5) / 45)) * 2 + intLanguage)
    End Function
    ''' <summary>
    ''' Shuffled combination of three linear congruential generators. gix1 and gix2 are mixed into
    ''' values (gix1 + gix2/134456)/259200 in [0, 1) that fill slots 1 to 97 of gr; each later call
    ''' steps all three states, returns the value in the slot chosen by gix3 and refills that slot
    ''' with a fresh value. Every product stays below the Integer limit, e.g. 7141 x 259199 + 54773
    ''' = 1850994832.
    ''' </summary>
    Function ran1(ByRef idum As Integer, ByRef initialize As Boolean) As Double
        'random number generator
        'returns a uniform random deviate between 0.0 and 1.0.  Set idum
        ' to any negative value to initialize or reinitialize the sequence
        'Must have idum and
        'gix1, gix2, gix3, and dbl never altered between calls in sequence
        Dim intJ As Integer
        ' An initializing call seeds the three states from idum, fills the table, sets idum to 1
        ' and initialize to False through ByRef, and returns 0 rather than a random value, so the
        ' next call is the first real draw. idum = -1 starts gix1 at 54774.
        If initialize Or idum < 0 Then    'initialize
            initialize = False
            gix1 = (54773 - idum) Mod 259200
            gix1 = (7141 * gix1 + 54773) Mod 259200
            gix2 = gix1 Mod 134456
            gix1 = (7141 * gix1 + 54773) Mod 259200
            gix3 = gix1 Mod 243000
            For intJ = 1 To 97
                gix1 = (7141 * gix1 + 54773) Mod 259200
                gix2 = (8121 * gix2 + 28411) Mod 134456
                gr(intJ) = (gix1 + gix2 * (1 / 134456)) * (1 / 259200)
            Next intJ
            idum = 1
            ran1 = 0
        Else    'generate next rabdom number
            gix1 = (7141 * gix1 + 54773) Mod 259200
            gix2 = (8121 * gix2 + 28411) Mod 134456
            gix3 = (4561 * gix3 + 51349) Mod 243000
            ' Multiplication binds before integer division, so this is (97 x gix3) \ 243000, which
            ' lies in 0 to 96 for gix3 in 0 to 242999, giving slots 1 to 97.
            intJ = 1 + 97 * gix3 \ 243000
            If intJ > 97 Or intJ < 1 Then MsgBox("Error in ran1")
            ran1 = gr(intJ)
            gr(intJ) = (gix1 + gix2 * (1 / 134456)) * (1 / 259200)
        End If    'random number generator
    End Function
    ''' <summary>
    ''' Scales a value in [0, 1) to the intHigh - intLow + 1 integers and shifts it: with 1 and 6, a
    ''' draw of 0.7 gives Int(4.2) + 1 = 5. Draws come from gr, so a ran1 initialization must have
    ''' run first for them to follow the seeded sequence.
    ''' </summary>
    Function ran2(ByRef intLow As Integer, ByRef intHigh As Integer) As Integer
        'returns a random integer between intlow and inthigh
        'Makes use of gidum
        ran2 = Int(ran1(gidum, False) * (intHigh - intLow + 1)) + intLow
    End Function
    ''' <summary>
    ''' True for draws in [0.5, 1), half of the range ran1 returns.
    ''' </summary>
    Function blnran() As Boolean
        'randomly returns true or false
        blnran = ran1(gidum, False) >= 0.5
    End Function
    ''' <summary>
    ''' Scales a control's rectangle by dblScale and, when blnRtl is set, mirrors it horizontally so
    ''' its right edge sits as far from the client's right side as its left edge would sit from the
    ''' left. With intX = 10, width 50, scale 2 and client width 400, left-to-right gives X = 20 and
    ''' right-to-left gives 400 - 60 x 2 = 280. intClientWidth is used as given, not scaled.
    ''' </summary>
    Sub setsize(ByVal intX As Single, ByVal intY As Single, ByVal intWidth As Single, ByVal intHeight As Single,
                ByVal dblScale As Double, ByVal intClientWidth As Single,
                ByRef sngScalePoint As System.Drawing.Point, ByRef sngScaleSize As System.Drawing.Size)
        'scales and sets the location of a control
        'Input; Position (from Rectangle), Scale Factor, Client (Font) Width
        'Output: Scaled Location, Size
        'used for labels and text boxes
        If blnRtl Then
            sngScalePoint.X = intClientWidth - (intX + intWidth) * dblScale
        Else
            sngScalePoint.X = intX * dblScale
        End If
        sngScalePoint.Y = intY * dblScale
        sngScaleSize.Width = intWidth * dblScale
        sngScaleSize.Height = intHeight * dblScale

    End Sub

End Module
