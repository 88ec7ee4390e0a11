' Loads the coefficient tables for a named body from the program's embedded resources into
' structures the caller passes by reference. The Moon gets a fixed grid of integers, the six
' planet names get series of amplitude, phase and frequency terms grouped by letter and power, and
' "Star" gets a list of star records. clsReadResource.ReadResource turns each resource into a flat
' array of string tokens, and a running index walks that array. GetValue checks each token's type
' and range before it is converted and stored. A bad or missing token raises a custom error, which
' the handler at the end shows in a message box before ending the program; other errors are
' printed and passed back to the caller, and VB6.TabLayout from this import formats that printout.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class clsHBody
    ''' <summary>
    ''' strName must match one of the names in the Select Case below, and only the output parameter
    ''' belonging to that kind of object is written. For the Moon, the caller's lngMoonLR must allow
    ''' indices up to (5,59) and lngMoonB up to (4,59); the method fills them but does not size
    ''' them.
    ''' </summary>
    Friend Sub ReadHBody(ByRef strName As String, ByRef udtPars As VSOP, ByRef lngMoonLR(,) As Int32, ByRef lngMoonB(,) As Int32, ByRef udtStar() As StarData)

        ' Read the coefficient data for the object whose name is passed in
        ' strName
        ' udtPars and lngMoonLR, lngMoonB should normally be passed
        ' by reference.

        Dim oReadFile As New clsReadResource

        ' Every Err.Raise below jumps straight to PARS_ERR instead of going on to the next
        ' statement, so the first failed check stops all further reading.
        On Error GoTo PARS_ERR
        ' On return, the parameters of the planet will be in udtPars
        ' unless the object is a star when the star
        ' parameters will be in udtStar.
        ' If the object is the Moon then these data are in lngMoonLR,
        ' lngMoonB for the longitude - distance and latitude components.
        ' All coefficients are read from the program's resources.

        Dim bOK As Boolean

        bOK = True
        Dim intCSO As Short  'The power of T
        Dim intRowC As Short  'The column counter
        Dim intRowN As Short  'The row counter
        ' Running index into strNData, shared by the record readers of the planet and star
        ' branches.
        Dim intCount As Int32
        Dim strSteerChar As Char    'The variable steering coeffifient data
        ' intCONo keeps the power of the block being filled while intCSO takes the power from each
        ' newly read header; the inner loops run only while the two agree and the letter is
        ' unchanged.
        Dim intCONo As Int32  'The old power of T
        Dim intCONn As Short  'The new power of T
        Dim lngNData As Int32
        Dim strOneChar As String = "" 'The character being processed
        Dim strNData() As String
        Dim strAryName As String
        ' Selects the resource and the token layout by object name; each branch reads its own
        ' tokens into strNData.
        Select Case strName
            Case "Moon"
                ReDim strNData(0)
                ' The longitude and distance table is read as one flat token stream in row order,
                ' with ReadResource filling strNData and setting lngNData.
                oReadFile.ReadResource(My.Resources.MoonLong, strNData, lngNData, "_"c, "'"c, True, ","c)
                ' 60 rows of 6 values: the token at index row*6+column, so row 2 column 3 is token
                ' 15, and it is stored transposed as lngMoonLR(3, 2).
                For intRowN = 0 To 59
                    For intRowC = 0 To 5
                        'Moon longitude and distance component
                        If Not GetValue(strNData(intRowN * 6 + intRowC), "Long", -1.0E+08, 1.0E+08, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid or missing data for Moon longitude and distance component" & CStr(intRowC) & ", " & CStr(intRowN) & vbCrLf & "Sorry cannot continue.")
                            bOK = False
                        Else
                            ' The ±1e8 bound checked just above keeps the value inside the Int32
                            ' range, so CInt cannot overflow here.
                            lngMoonLR(intRowC, intRowN) = CInt(strNData(intRowN * 6 + intRowC))
                        End If
                    Next intRowC
                Next intRowN

                ' strNData is reused for the latitude table, which has the same row layout but 5
                ' values per row.
                oReadFile.ReadResource(My.Resources.Moonlat, strNData, lngNData, "_"c, "'"c, True, ","c)
                For intRowN = 0 To 59
                    For intRowC = 0 To 4
                        'Moon latitude component
                        If Not GetValue(strNData(intRowN * 5 + intRowC), "Long", -1.0E+08, 1.0E+08, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid or missing data for Moon latitude and distance component" & CStr(intRowC) & ", " & _
                                        CStr(intRowN) & vbCrLf & "Sorry cannot continue.")
                            bOK = False
                            End
                        Else
                            ' With 5 values per row, row 2 column 3 is token 13 and goes to
                            ' lngMoonB(3, 2).
                            lngMoonB(intRowC, intRowN) = CInt(strNData(intRowN * 5 + intRowC))
                        End If
                    Next intRowC
                Next intRowN

                ' Leaves strNData as an empty array so the token strings are no longer held after
                ' the read.
                ReDim strNData(-1)


            ' Planet data is a stream of five-token records: a two-character header such as L0
            ' (letter L, B or R plus a single-digit power of T), then the term's ordinal,
            ' amplitude, phase and frequency. Records with the same header form one block. L
            ' blocks are read first, then B, then R, and reading stops at the first header whose
            ' letter does not fit that order.
            Case "Mercury", "Venus", "Mars", "Earth", "Jupiter", "Saturn"
                ReDim strNData(0)
                Select Case strName
                    ' Each planet name maps to its own resource text, which is passed on to
                    ' ReadResource.
                    Case "Mercury" : strAryName = My.Resources.Mercury
                    Case "Venus" : strAryName = My.Resources.Venus
                    Case "Earth" : strAryName = My.Resources.Earth
                    Case "Mars" : strAryName = My.Resources.Mars
                    Case "Jupiter" : strAryName = My.Resources.Jupiter
                    Case "Saturn" : strAryName = My.Resources.Saturn
                    Case Else : strAryName = ""
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "The value of strName has been corrupted: " & strName)
                End Select
                oReadFile.ReadResource(strAryName, strNData, lngNData, "_"c, "'"c, False, ","c)
                ' The tokens and count left by this second call, made with the True flag, are the
                ' ones parsed below.
                oReadFile.ReadResource(strAryName, strNData, lngNData, "_"c, "'"c, True, ","c)

                ' Index 0 must hold the first header.
                intCount = 0

                'first do L components
                ReDim udtPars.L(0)

                ' L, B and R are each cut back to one element, discarding coefficients from any
                ' earlier call; the loops below grow them with ReDim Preserve as new powers
                ' appear.
                ReDim udtPars.B(0)

                ReDim udtPars.R(0)

                ' An empty token stream is rejected before the first header is looked at.
                If Not intCount < lngNData Then
                    'short file length
                    Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                End If
                ' A header must be exactly two characters with a numeric second one, so powers run
                ' from 0 to 9. Its first character decides which of the three section loops takes
                ' the records.
                If Not GetValue(strNData(intCount), "String", 0, 0, True, True) Or Not (Len(strNData(intCount)) = 2) Or Not IsNumeric(Right(strNData(intCount), 1)) Then
                    Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid power coefficient for L in the data for " & _
                               strName & vbCrLf & "Sorry cannot continue.")
                End If
                strSteerChar = strNData(intCount).Chars(0)
                ' Each pass fills one power block of L. For a header L2, the array grows to L(2)
                ' and the inner loop reads records until a header with another power or letter
                ' appears.
                Do While strSteerChar = "L"
                    intCSO = CShort(Right(strNData(intCount), 1))
                    intCONo = intCSO
                    ' Blocks are expected to rise in power, since a lower power here would shrink
                    ' the array and drop the blocks above it.
                    ReDim Preserve udtPars.L(intCSO)
                    ' Term ordinals start at 1, so element 0 of A, B and C is never filled.
                    intRowN = 1
                    Do While intCONo = intCSO And strSteerChar = "L"
                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' The ordinal must equal the running term count, so a block's records are
                        ' numbered 1, 2, 3 with no gaps or repeats; a block reading 1, 2, 4 fails
                        ' on its third record.
                        If Not GetValue(strNData(intCount), "Long", 1, 32000, True, True) Or Not (intRowN = CDbl(strNData(intCount))) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid ordinal coefficient for L factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        ' The three term arrays grow by one element per record, keeping the index
                        ' equal to the ordinal.
                        ReDim Preserve udtPars.L(intCSO).A(intRowN)
                        ReDim Preserve udtPars.L(intCSO).B(intRowN)
                        ReDim Preserve udtPars.L(intCSO).C(intRowN)

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' The amplitude passes GetValue as a Long between 0 and 3e12 but is stored
                        ' as a Double.
                        If Not GetValue(strNData(intCount), "Long", 0, 3000000000000.0, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid amplitude coefficient for L factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.L(intCSO).A(intRowN) = CDbl(strNData(intCount))

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' The phase limit of 6.284 is just above 2π.
                        If Not GetValue(strNData(intCount), "Double", 0, 6.284, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid phase coefficient for L factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.L(intCSO).B(intRowN) = CDbl(strNData(intCount))

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' The frequency must lie between 0 and 300000.
                        If Not GetValue(strNData(intCount), "Double", 0, 300000, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid frequency coefficient for L factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.L(intCSO).C(intRowN) = CDbl(strNData(intCount))

                        intRowN += 1
                        ' After the frequency, the next token must be the header of the next
                        ' record, because every record repeats its header. For example
                        ' L0,1,a,b,c,L0,2,a,b,c,L1,1,... gives L(0).N = 2 and then starts L(1).
                        intCount += 1
                        ' Running out of tokens here raises an error, so the data cannot end
                        ' inside the L section.
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "String", 0, 0, True, True) Or Not (Len(strNData(intCount)) = 2) Or Not IsNumeric(Right(strNData(intCount), 1)) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid power coefficient for L in the data for " & _
                                       strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        strSteerChar = strNData(intCount).Chars(0)
                        ' The inner loop condition compares this new power with intCONo to decide
                        ' whether the block goes on.
                        intCSO = CShort(Right(strNData(intCount), 1))
                    Loop
                    ' intRowN has already moved one past the last ordinal, so N is the number of
                    ' terms in the block just finished.
                    udtPars.L(intCONo).N = CShort(intRowN - 1)
                    If strSteerChar = "L" Then intCONo = intCSO
                Loop
                ' NL holds the power of the last L block read, which is the highest power when
                ' blocks rise in order. intCONo still has that value because it is only moved on
                ' while the letter stays L.
                udtPars.NL = CShort(intCONo)


                'now do B components
                Do While strSteerChar = "B"
                    ' The B section starts from the header the L loop read last, so intCSO already
                    ' holds the first B power.
                    intCONo = intCSO
                    ReDim Preserve udtPars.B(intCSO)
                    intRowN = 1
                    ' Same record layout and checks as the L section, writing into udtPars.B.
                    Do While intCONo = intCSO And strSteerChar = "B"
                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' As for L, B ordinals must run 1, 2, 3 within each block.
                        If Not GetValue(strNData(intCount), "Long", 1, 32000, True, True) Or Not (intRowN = CDbl(strNData(intCount))) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid ordinal coefficient for B factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        ReDim Preserve udtPars.B(intCSO).A(intRowN)
                        ReDim Preserve udtPars.B(intCSO).B(intRowN)
                        ReDim Preserve udtPars.B(intCSO).C(intRowN)

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "Long", 0, 3000000000000.0, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid amplitude coefficient for B factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.B(intCSO).A(intRowN) = CDbl(strNData(intCount))

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "Double", 0, 6.284, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid phase coefficient for B factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.B(intCSO).B(intRowN) = CDbl(strNData(intCount))

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "Double", 0, 300000, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid frequency coefficient for B factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.B(intCSO).C(intRowN) = CDbl(strNData(intCount))

                        intRowN += 1
                        intCount += 1
                        ' Running out of tokens here also raises an error, so the data cannot end
                        ' inside the B section.
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "String", 0, 0, True, True) Or Not (Len(strNData(intCount)) = 2) Or Not IsNumeric(Right(strNData(intCount), 1)) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid power coefficient for B in the data for " & _
                                       strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        strSteerChar = strNData(intCount).Chars(0)
                        intCSO = CShort(Right(strNData(intCount), 1))
                    Loop
                    ' N is the number of terms read into this B block.
                    udtPars.B(intCONo).N = CShort(intRowN - 1)
                    If strSteerChar = "B" Then intCONo = intCSO
                Loop
                ' NB holds the power of the last B block read, set the same way as NL.
                udtPars.NB = CShort(intCONo)


                'now do R components
                Do While strSteerChar = "R"
                    ' The R section starts from the header the B loop read last and follows the
                    ' same record layout.
                    intCONo = intCSO
                    ReDim Preserve udtPars.R(intCSO)
                    intRowN = 1
                    Do While intCONo = intCSO And strSteerChar = "R"
                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' As in the other sections, R ordinals must run 1, 2, 3 within each block.
                        If Not GetValue(strNData(intCount), "Long", 1, 32000, True, True) Or Not (intRowN = CDbl(strNData(intCount))) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid ordinal coefficient for R factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        ReDim Preserve udtPars.R(intCSO).A(intRowN)
                        ReDim Preserve udtPars.R(intCSO).B(intRowN)
                        ReDim Preserve udtPars.R(intCSO).C(intRowN)

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "Long", 0, 3000000000000.0, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid amplitude coefficient for R factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.R(intCSO).A(intRowN) = CDbl(strNData(intCount))

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "Double", 0, 6.284, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid phase coefficient for R factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.R(intCSO).B(intRowN) = CDbl(strNData(intCount))

                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        If Not GetValue(strNData(intCount), "Double", 0, 300000, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid frequency coefficient for R factor " & _
                                        CStr(intCSO) & " component " & CStr(intRowN) & _
                                        " in the data for " & strName & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtPars.R(intCSO).C(intRowN) = CDbl(strNData(intCount))

                        intRowN += 1
                        intCount += 1
                        'allow data to terminate on R component
                        If Not intCount < lngNData Then
                            strSteerChar = vbNullChar
                            intCSO = 0
                        Else
                            ' When tokens remain, the next one must still be a valid header; a
                            ' header whose letter is not R ends the R section, and any tokens
                            ' after it are not read.
                            If Not GetValue(strNData(intCount), "String", 0, 0, True, True) Or Not (Len(strNData(intCount)) = 2) Or Not IsNumeric(Right(strNData(intCount), 1)) Then
                                Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid power coefficient for R in the data for " & _
                                           strName & vbCrLf & "Sorry cannot continue.")
                            Else
                                strSteerChar = strNData(intCount).Chars(0)
                                intCSO = CShort(Right(strNData(intCount), 1))
                            End If
                        End If
                    Loop
                    ' N is the number of terms read into this R block.
                    udtPars.R(intCONo).N = CShort(intRowN - 1)
                    If strSteerChar = "R" Then intCONo = intCSO
                Loop
                ' NR holds the power of the last R block read.
                udtPars.NR = CShort(intCONo)

                ' Releases the token strings once all sections have been parsed.
                ReDim strNData(-1)

                '=======================================================================

            Case "Star"
                'this has all been modified to read data from datafile
                ' rather than hard coded data
                ReDim strNData(0)
                ' The count left by this first call, made with the False flag, is taken below as
                ' the number of stars.
                oReadFile.ReadResource(My.Resources.Stars, strNData, lngNData, "_"c, "'"c, False, ","c)
                ' intNStars is not declared in this method, so the star count is kept outside it
                ' after the call.
                intNStars = CShort(lngNData)

                ' This second call fills strNData with the star tokens, and lngNData becomes the
                ' length of that token stream.
                oReadFile.ReadResource(My.Resources.Stars, strNData, lngNData, "_"c, "'"c, True, ","c)
                ' The array gets an upper bound of intNStars, and the loop below fills indices 0
                ' to intNStars-1.
                ReDim udtStar(intNStars)
                ' Starting at -1 makes the first pre-increment land on token 0.
                intCount = -1
                ' Each star uses 10 tokens: two names, right ascension, declination, distance,
                ' changes in right ascension, declination and distance, magnitude and diameter.
                ' Star k therefore starts at token 10k; for example star 3 starts at token 30, and
                ' its declination is token 33.
                For intRowN = 0 To intNStars - 1
                    ' Two name slots per star. Later error messages quote only the first one.
                    ReDim udtStar(intRowN).strName(1)
                    For intRowC = 0 To 1
                        intCount += 1
                        If Not intCount < lngNData Then
                            'short file length
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                        End If
                        ' A name token only has to pass the String check; no length is required.
                        If Not GetValue(strNData(intCount), "String", 0, 0, True, True) Then
                            Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star name number " & _
                                        CStr(intRowN) & vbCrLf & "Sorry cannot continue.")
                        End If
                        udtStar(intRowN).strName(intRowC) = strNData(intCount)
                    Next intRowC
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' Right ascension is checked against 0 to 360.
                    If Not GetValue(strNData(intCount), "Double", 0, 360, True, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star right ascension for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblRA = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' Declination must lie between -90 and 90.
                    If Not GetValue(strNData(intCount), "Double", -90, 90, True, True) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star declination for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblDec = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' Distance must lie between 0 and 1e10.
                    If Not GetValue(strNData(intCount), "Double", 0, 10000000000.0#, False, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star distance for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblDist = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' The change in right ascension must lie between -15 and 15.
                    If Not GetValue(strNData(intCount), "Double", -15, 15, False, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star change in right ascension for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblDRA = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' The change in declination has the same ±15 range as the change in right
                    ' ascension.
                    If Not GetValue(strNData(intCount), "Double", -15, 15, False, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star change in declination for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblDDec = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' The change in distance must lie between -300000 and 300000.
                    If Not GetValue(strNData(intCount), "Double", -300000, 300000, False, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star change in distance for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblDDist = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' Magnitude must lie between -1.5 and 30.
                    If Not GetValue(strNData(intCount), "Double", -1.5, 30, False, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star magnitude for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    udtStar(intRowN).dblMag = CDbl(strNData(intCount))
                    intCount += 1
                    If Not intCount < lngNData Then
                        'short file length
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Error in Stars file: File truncated at entry: " & CStr(intCount - 1))
                    End If
                    ' The diameter uses the same 0 to 1e10 range as the distance.
                    If Not GetValue(strNData(intCount), "Double", 0, 10000000000.0#, False, False) Then
                        Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid star diameter for " & _
                                        udtStar(intRowN).strName(0) & vbCrLf & "Sorry cannot continue.")
                    End If
                    ' The diameter is the last of the star's 10 tokens, so the next pass starts at
                    ' the following star's first name.
                    udtStar(intRowN).dblDiam = CDbl(strNData(intCount))

                Next intRowN
                ' Releases the star tokens once every record has been copied into udtStar.
                ReDim strNData(-1)
            ' Any name not listed above raises the same custom error as a bad token, so it also
            ' ends the program through the handler.
            Case Else
                'this should never happen, but has occurred with some of the datafiles
                Err.Raise(vbObjectError + 1, "cHBody.ReadHBody", "Invalid object name" & vbCrLf & "Sorry cannot continue.")

        End Select

        ' Keeps normal completion from falling into the error handler.
        Exit Sub
PARS_ERR:
        ' Errors raised by this method's own checks carry vbObjectError + 1. They are shown with
        ' their source and text, file number 1 is closed, and End stops the whole program.
        If Err.Number = vbObjectError + 1 Then
            MsgBox("Error in " & Err.Source & ", " & Err.Description)
            FileClose(1)
            End
        Else
            ' 53 is the Visual Basic runtime number for "File not found". It is handled like the
            ' custom errors: a message box, then the program ends.
            If Err.Number = 53 Then
                'file containing data missing
                MsgBox("Error in cHBody.ReadHBody " & Err.Description & vbCrLf & _
                       "File containing data missing. Sorry cannot continue")
                'This is fatal as no structure will exist

                FileClose(1)
                End
            Else
                'This may not be acceptable to attempt to continue with this !
                Debug.Print(VB6.TabLayout(Err.Number, Err.Description))
                ' Any other error, such as an index beyond the caller's Moon arrays, is printed to
                ' debug output and raised again with the same number for the caller to handle.
                Err.Raise(Err.Number)
            End If
        End If
    End Sub
End Class
