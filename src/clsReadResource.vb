Public Class clsReadResource
    'Divides a non-readable textfile into its lines and then divides these by chrDivider
    Friend Sub ReadResource(ByVal strResource As String, ByRef strLines() As String, ByRef intLine As Integer, _
                        Optional ByVal chrNotControl As Char = "_", Optional ByVal chrComment As Char = "'", _
                        Optional ByVal blnDivideLines As Boolean = False, Optional ByVal chrDivider As Char = ",")
        Dim strResourceTemp As String 'Temporary String for storing the text from the resource
        Dim intEntries As Integer 'Stores the amount of Entries made by DivideLine
        Dim i As Integer
        Dim j As Integer

        strResourceTemp = strResource 'Assigning the String to strResourceTemp keeps the original from being overwritten WPRun_Version 1.63
        ' DivideFile resets strLines and intLine, so whatever the caller passed in is discarded.
        DivideFile(strResourceTemp, strLines, intLine, chrNotControl, chrComment) 'Dividing the text into lines
        strResourceTemp = "" 'Clearing strResourceTemp since it's not needed any longer
        If blnDivideLines Then 'If wished the lines can be divided immediately by calling DivideLine
            'DivideLine divides a String for the occurrence of chrDivider
            'Following is necessary for the resizing of the arrays storing the lines WPRun_Version 1.2
            Dim strEntries() As String 'Stores the entries made by DivideLine
            ReDim strEntries(0)
            Dim strLinesTemp() As String
            ReDim strLinesTemp(0)
            Dim intStrLines As Integer = 0
            'With this for...Next loop with one variable the lines stored in strLines can be read out successively
            For i = 0 To intLine
                'Dividing every line
                DivideLine(strLines(i), strEntries, intEntries, chrDivider, chrNotControl)
                'Resizing strLinesTemp(): adding intStrLines prevents that the old lines are overwritten. WPRun_Version 1.2
                ReDim Preserve strLinesTemp(intStrLines + intEntries)
                'Storing the divided lines in strLinesTemp
                For j = 0 To intEntries - 1
                    strLinesTemp(intStrLines + j) = strEntries(j)
                Next j
                ' After the inner loop j equals intEntries, or 0 when a line gave no entries, so
                ' intStrLines is the running entry count.
                intStrLines += j 'For being able to resize strLinesTemp to the right size. WPRun_Version 1.2.
            Next i
            'Resizing (original) strLines and assigning the values of strLinesTemp to strLines
            ReDim strLines(intStrLines)
            For i = 0 To intStrLines - 1
                strLines(i) = strLinesTemp(i)
            Next i
            ' After dividing, intLine is the entry count, one more than the highest filled index,
            ' and strLines keeps an unset last element. Lines "a,b" and "c" give strLines(0..3) =
            ' a, b, c, Nothing with intLine = 3.
            intLine = intStrLines 'The function returning the value of intLine is ended, so I don't care about the value of intLine. WPRun_Version 1.2
            strLinesTemp = Nothing 'Clearing the no longer needed
        End If
    End Sub
    'DivideFile divides a String into a String() for lines; the value of intLine stands for the largest number in a from 0
    'beginning field of Strings
    Private Sub DivideFile(ByRef strText As String, ByRef strLines() As String, ByRef intLine As Integer, ByVal chrConcat As Char, _
        ByVal chrComment As Char)
        Dim intChr As Integer
        Dim blnEndOfText As Boolean
        'Like told above the first line beginning at 0 is 0. Therefore I set intLine to 0.
        ReDim strLines(0)
        ' intLine is the highest index of strLines, not the count.
        intLine = 0
        'Assigning starting values to intChr and blnEndOfText
        intChr = 0
        blnEndOfText = False

        'Reading line after line until the end is reached; an empty line is still a line
        Do While Not blnEndOfText
            'Necessary to get the following loop started
            strLines(intLine) = ""
            'The loop is run again when an empty line is found, because the condition strLines(intLine)="" remains valid
            Do While strLines(intLine) = "" And Not blnEndOfText
                ' Empty results are read over, including lines that held only a comment, so a
                ' blank line never gets its own entry. For "a" CrLf CrLf "b" CrLf the result is
                ' {"a", "b"} with intLine = 1.
                strLines(intLine) = ReadWholeLine(strText, intLine, intChr, chrConcat, chrComment)
                'As soon as intChr is greater than or equal to the amount of characters minus 1 blnEndOfText is set true
                'and the while called by blnEndOfText terminates.
                'WPRun_Version 1.3
                blnEndOfText = intChr >= Len(strText) - 1
            Loop
            'increasing the number of lines by 1 for the next cycle; due to the arrangement at the end of the Do...Loop
            'the increase of the number of lines is not done when blnEndOfText is true. WPRun_Version 1.3
            If Not blnEndOfText Then
                intLine += 1
                ReDim Preserve strLines(intLine)
            End If
        Loop
        'Fixing the value of intLine taking into account that the last character of the file is always a linefeed. WPRun_Version 1.5
        If strLines(intLine) = "" And intLine > 0 Then
            intLine -= 1
            ReDim Preserve strLines(intLine)
        End If
    End Sub
    'ReadWholeLine calls ReadLine for reading the line which absolute position in the text is stored in intChr, detects
    'lines concatenation that stops with chrNotControl and carries on with ReadLine.
    Private Function ReadWholeLine(ByRef strText As String, ByVal intLine As Integer, ByRef intChr As Integer, _
                    ByVal chrNotControl As Char, ByVal chrComment As Char) As String
        Dim blnConcat As Boolean
        Dim strWholeLine As String 'The line read so far
        Dim i As Integer
        'Assigning a value to blnConcat to make sure the coming Do ... Loop is run at least once
        blnConcat = True
        'Calling ReadLine
        strWholeLine = ReadLine(strText, intLine, intChr, chrComment, chrNotControl)

        Do While blnConcat
            Dim intCancel As Integer = 0

            'If at the end of the line there is a chrNonControl
            'the line will also be read without chrNonControl and the lines will be concatenated,
            'if there is at the end of the line chrNonControl & chrNonControl, only the NonControl will be
            'taken away and no concatenation occurs.
            Do While Len(strWholeLine) - intCancel > 0
                ' This counts the run of chrNotControl at the end of the line. An odd run means
                ' continuation, so "abc___" keeps "abc_" and is joined with the next line. An even
                ' run ends the line, so "abc__" becomes "abc_".
                If strWholeLine(Len(strWholeLine) - intCancel - 1) = chrNotControl And Len(strWholeLine) - intCancel > 0 Then
                    intCancel += 1
                Else
                    Exit Do
                End If
            Loop
            'the value of intCancel determines whether a "strike out" by chrNotControl occurs or not, and cancels the
            'the last number of "strived out" chrNotControls in order to avoid an infinite loop
            blnConcat = (intCancel Mod 2 = 1)
            ' Each pair of trailing chrNotControl is halved to one character before the
            ' continuation test is acted on.
            For i = 1 To intCancel \ 2
                strWholeLine = Microsoft.VisualBasic.Left(strWholeLine, Len(strWholeLine) - 1)
            Next i
            If blnConcat Then
                ' The joined text holds a vbNewLine and is tested again, so a continued line can
                ' itself continue.
                strWholeLine = Microsoft.VisualBasic.Left(strWholeLine, Len(strWholeLine) - 1) & vbNewLine _
                    & ReadLine(strText, intLine, intChr, chrComment, chrNotControl)
            End If
        Loop
        Return strWholeLine
    End Function
    'ReadLine deletes comments and takes out NonControls. It also takes care of NonControls not followed by
    'their number of occurrence minus 1 (minus because a NonControl can always be undone by another). WPRun_Version 1.2
    'WPRun_Version 1.4 means that ReadLine also checks whether the number of NonControls is even; when true NonControls are
    'followed only by the opposite of the require opposite without "closing NonControls". Incidentally the whole thing is
    'only valid for text files following the "beautifying process".
    Private Function ReadLine(ByRef strText As String, ByVal intLine As Integer, ByRef intChr As Integer, _
                    ByVal chrComment As Char, ByRef chrNotControl As Char) As String
        Dim strLine As String 'The line read from the text
        Dim i As Integer
        Dim intStartChr As Integer

        'Assigning the value of intChr to intStartChr
        intStartChr = intChr
        'If the end ot the text is reached nothing else is done
        If intChr >= Len(strText) - 1 Then
            ReadLine = ""
            Exit Function
        End If

        'The linefeed determines the end of the line
        Do While strText(intChr) <> ControlChars.Cr And intChr < Len(strText) - 1
            intChr += 1
        Loop
        'Since the last line or the whole text finished with a vbNewline (vbCr and vbLf) always the last 2 characters have
        'to be taken away (not just the last character), that's why len(strText)-1 is used to find the end of the text
        'intChr equals len(strText)-1
        If intChr = Len(strText) - 1 And strText(intChr) <> ControlChars.Cr Then intChr += 1

        'Assigning the string between intStartChr and intChr to strLine
        strLine = Mid(strText, intStartChr + 1, intChr - intStartChr)

        'Taking out NonControlled comments
        i = 0
        ' An unescaped chrComment cuts the line at that point, so "ab'c" becomes "ab". A
        ' chrComment preceded by chrNotControl or by another chrComment is kept once as text, so
        ' "ab''c" becomes "ab'c". The loop stops before the last character, and the check after
        ' the loop handles a comment there.
        Do While i < Len(strLine) - 1
            If strLine(i) = chrComment Or strLine(i) = chrNotControl Then
                'Dealing with the character following a chrNonControl. This has the goal that comments, commas or
                'spaces can be used as text with a lower chrNonControl in front of it.
                'Situation 1: Something is sandwiched by chrNonControls. Only one chrNotControl is taken away.
                If Len(strLine) > i + 2 Then
                    If strLine(i) = chrNotControl And strLine(i + 1) = " " Then
                        i = i + 1
                    ElseIf strLine(i + 1) = chrComment Then
                        'The following chrComment cannot denote a comment
                        i = i + 1
                        ' Left(i - 1) and Right(Len - i) drop the escaping character at i - 1. Now
                        ' i points past the kept chrComment, so that character is not read as a
                        ' comment.
                        strLine = Left(strLine, i - 1) & Right(strLine, Len(strLine) - i)
                    End If
                End If
            End If
            'Situation 2: A chrNonControl is put before an existing chrComment. So the chrComment is taken away
            If strLine(i) = chrComment And Len(strLine) = i + 2 Then
                If strLine(i + 1) = chrComment Then i = i + 1
            End If
            If strLine(i) = chrComment Then 'Taking away the comment if it has not been "closed" by a chrComment
                strLine = Microsoft.VisualBasic.Left(strLine, i)
            Else : i = i + 1      'Ignoring closed non-or-unclosed comments
            End If
        Loop
        ' The loop above never reaches the last character. A chrComment standing there, or a line
        ' that is only a chrComment, is cut here.
        If Len(strLine) > i Then 'Taking away the rest of the line, if it has only comments, after concatenation
            If strLine(i) = chrComment Then strLine = Microsoft.VisualBasic.Left(strLine, i)
        End If

        'Concatenating the rest of the text, if it has been all nonControlled comments, with the rest of the line
        Do While i < Len(strLine) - 1
            If strLine(i) = chrComment Then
                strLine = Microsoft.VisualBasic.Left(strLine, i) & Microsoft.VisualBasic.Right(strLine, _
                    Len(strLine - 1 - i))
            End If
        Loop

        ReadLine = strLine
        'Increasing intChr by 2, so that the next character to be read in ReadWholeLine is the first of the following line (,not linefeed)
        intChr += 2
    End Function
    'ExtractLine skips through strText line by line up to line intLineNo and returns an empty string
    Friend Function ExtractLine(ByVal strText As String, ByVal intLineNo As Integer) As String
        Dim intNewLines As Integer = 0
        Dim intPointer As Integer = 0

        Do While intNewLines < intLineNo And intPointer < Len(strText) - 1
            Dim intLinesBefore As Integer = intNewLines
            Do While strText(intPointer) = ControlChars.Lf And intPointer < Len(strText) - 1
                intPointer += 1
            Loop
            If Len(strText) - 1 > intPointer Then
                If strText(intPointer) = "'" Then
                    'Dealing with a comment character that is not doubled
                    Dim blnCancel As Boolean
                    If Not (Len(strText) - 1 > intPointer + 1) Then GoTo Increment
                    blnCancel = strText(intPointer + 1) <> "'"
                    If blnCancel Then
                        Do While strText(intPointer) <> ControlChars.Lf And intPointer < Len(strText) - 1
                            intPointer += 1
                        Loop
                        If strText(intPointer) = ControlChars.Lf Then intNewLines += 1 : intPointer += 1
                    End If
                End If
            End If
Increment:
            If intNewLines = intLinesBefore Then
                Do While strText(intPointer) <> ControlChars.Lf And intPointer < Len(strText) - 1
                    intPointer += 1
                Loop
                If strText(intPointer) = ControlChars.Lf Then intNewLines += 1
                intPointer += 1
            End If
        Loop
        Return ""
    End Function
    'DivideLine divides a user-defined line with chrNonControl to control commas and chrDivider used in
    'function calls as divider; WPRun_Version 1.4
    'DivideLine divides a string every occurrence of chrDivider; WPRun_Version 1.1
    Private Sub DivideLine(ByRef strLine As String, ByRef strEntries() As String, ByRef intEntries As Integer, _
            ByVal chrDivider As Char, ByRef chrNonControl As Char)
        Dim j As Integer        'Used by the for...Next loop
        Dim intStartChr As Integer       'Temporarily saves the end of the last entry
        Dim intChr As Integer       'Position in the line

        'Assigning the starting values
        intStartChr = 0
        If Len(strLine) > 0 Then intChr = -1 Else intChr = 0
        intEntries = 0
        ReDim strEntries(0)
        j = 0
        'Updating intChr to the position of the next divider that is not controlled, or - if nO occurrency of chrDivider - the
        'length of the line is reached WPRun_Version 1.4
        Do While intChr < Len(strLine)
            ' A chrNotControl and the character after it are stepped over together, so an escaped
            ' divider never splits. "a_,b" stays one entry and later becomes "a,b".
            If intChr >= 0 AndAlso strLine(intChr) = chrNonControl Then
                If Len(strLine) > intChr + 2 Then intChr += 2 Else intChr = Len(strLine)
            Else
                intChr += 1
            End If
            ' Only the character reached after a step is tested as a divider. Stepping starts
            ' before index 0 and at each divider, so ",b" gives "" and "b" and
            ' "a,,b" gives "a", "" and "b".
            If intChr < Len(strLine) Then
                If strLine(intChr) = chrDivider Then
                    intEntries += 1
                    ReDim Preserve strEntries(intEntries)
                    strEntries(intEntries - 1) = Mid(strLine, intStartChr + 1, intChr - intStartChr)
                    intStartChr = intChr + 1
                End If
            Else
                ' Reaching the end closes the last entry. An empty line gives intEntries = 0 and
                ' adds nothing.
                intEntries += 1
                ReDim Preserve strEntries(intEntries)
                strEntries(intEntries - 1) = Mid(strLine, intStartChr + 1, intChr - intStartChr)
                intStartChr = intChr
            End If
        Loop
        'Checking whether the strEntries begin with a tab or a space and removing NonControls from all strEntries
        For j = 0 To intEntries - 1
            ' Leading spaces and tabs are removed, but one character always remains. A lone space
            ' or tab left over is cleared on the next line.
            If Len(strEntries(j)) > 1 Then
                Do While (strEntries(j)(0) = " " Or strEntries(j)(0) = vbTab) And Len(strEntries(j)) > 1
                    strEntries(j) = Microsoft.VisualBasic.Right(strEntries(j), Len(strEntries(j)) - 1)
                Loop
            End If
            If strEntries(j) = " " Or strEntries(j) = vbTab Then strEntries(j) = ""
            ' NonControls are removed only after splitting, because the split needs them to
            ' recognise escaped dividers.
            RemoveNonControls(strEntries(j), chrNonControl)
        Next j
    End Sub
    'NextCharacter reads the next character in a string in regard to the next character being vbCrLf
    Function NextCharacter(ByRef strLine As String, ByRef intChar As Integer) As Char
        ' At the last index vbCr is returned in place of a character past the end.
        If intChar = Len(strLine) - 1 Then
            NextCharacter = vbCr
        Else
            NextCharacter = strLine(intChar + 1)
        End If
    End Function
    'PreviousCharacter reads the previous character in a string in regard to the previous character being the first character
    Function PreviousCharacter(ByRef strLine As String, ByRef intChar As Integer) As Char
        ' At index 0 vbCr stands for the missing previous character.
        If intChar = 0 Then
            PreviousCharacter = vbCr
        Else
            PreviousCharacter = strLine(intChar - 1)
        End If
    End Function
    'RemoveNonControls removes NonControl that should not be used in a string for function interpretation WPRun_Version 1.3
    Sub RemoveNonControls(ByRef strLine As String, ByVal chrNonControl As Char)
        Dim i As Integer = 0

        ' Each chrNotControl is dropped and the character after it is kept untested, so "__"
        ' yields "_" and "_x" yields "x". The last character is never examined, so a final
        ' chrNotControl stays.
        Do While i < Len(strLine) - 1 'WPRun_Version 1.4
            If strLine(i) = chrNonControl Then
                If NextCharacter(strLine, i) = chrNonControl Then
                    strLine = Microsoft.VisualBasic.Left(strLine, i) & Microsoft.VisualBasic.Right(strLine, Len(strLine) - i - 1)
                    i += 1 'Increasing i by 1 steps over the kept chrNonControl of vbNonControl & vbNonControl
                Else
                    strLine = Microsoft.VisualBasic.Left(strLine, i) & Microsoft.VisualBasic.Right(strLine, Len(strLine) - i - 1)
                    i += 1
                End If
            Else
                i += 1
            End If
        Loop
    End Sub
End Class
