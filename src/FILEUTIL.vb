' Reads and writes spectrum data files and the settings file, and provides the small parsing and
' formatting helpers they share. ReadFile validates the chosen path and calls ReadHeader, which
' hands fixed header lines to the Parse routines. It then reads three numeric columns per row into
' gWaveArray, gDataArray and gRefArray. SaveFile and SaveAutoScan write that same layout through
' WriteHeader, so the header line order in WriteHeader and ReadHeader must stay in step. ReadIni
' fills shared globals from key=value lines, or applies defaults when the file is missing, and
' WriteIni writes the same keys back. The Parse routines store into gSpectra(gnSPCNum), not the
' slot passed to ReadFile, so gnSPCNum must select the slot being read.
Imports System.IO

Module FILEUTIL
    'Purpose : This module provides the low-level file handling functions for
    '          the UniSpec/CE application.
    '
    Public Function CleanDouble(ByRef X As Double) As String
        CleanDouble = LTrim(Str(X))
    End Function

    ''' <summary>
    ''' Same trimming as CleanDouble. Callers also pass Boolean menu states, which convert to -1 for
    ''' True and 0 for False. The settings file therefore holds "-1" or "0", and ReadIni turns these
    ''' back into a Boolean with Val(...) &lt;&gt; 0.
    ''' </summary>
    Public Function CleanInt(ByRef X As Int16) As String
        CleanInt = LTrim(Str(X))
    End Function

    ''' <summary>
    ''' Same trimming as CleanDouble, for Single values such as band limits and grid values.
    ''' </summary>
    Public Function CleanSingle(ByRef X As Single) As String
        CleanSingle = LTrim(Str(X))
    End Function

    ''' <summary>
    ''' Fills elements 0 to 7 with successive numbers from astrItem, so the array needs at least
    ''' eight elements. Pos is shared across the calls because GetNextNumber leaves it just after
    ''' the number it read, and each call resumes from there. When the string holds fewer than eight
    ''' numbers, the remaining elements get 0.
    ''' </summary>
    Public Sub GetMinMaxValuesFromString(ByRef ArrayElement() As Single, ByRef astrItem As String)
        Dim Pos As Int16

        Pos = 1

        ArrayElement(0) = GetNextNumber(astrItem, Pos)
        ArrayElement(1) = GetNextNumber(astrItem, Pos)
        ArrayElement(2) = GetNextNumber(astrItem, Pos)
        ArrayElement(3) = GetNextNumber(astrItem, Pos)
        ArrayElement(4) = GetNextNumber(astrItem, Pos)
        ArrayElement(5) = GetNextNumber(astrItem, Pos)
        ArrayElement(6) = GetNextNumber(astrItem, Pos)
        ArrayElement(7) = GetNextNumber(astrItem, Pos)

    End Sub

    ''' <summary>
    ''' Works on 1-based positions, and a position of 0 is treated as 1. The first loop skips
    ''' characters until it reaches one in the range "-" to "9". Under binary ordering that range is
    ''' "-", ".", "/" and the digits. The second loop collects characters from that same range. Both
    ''' loops stop at the end of the string or at position 80, so later characters are never
    ''' examined. Example: "12 -3.5" from position 1 returns 12 and leaves aPos at 3. The next call
    ''' skips the space, returns -3.5 and leaves aPos at 8. If no number is found, the result is 0.
    ''' </summary>
    Public Function GetNextNumber(ByRef aConfigString As String, ByRef aPos As Int16) As Single
        Dim strNum As String, Dig As String

        If aPos = 0 Then aPos = 1
        Dig = Mid(aConfigString, aPos, 1)

        Do While (Dig < "-" Or Dig > "9") And aPos < 80 And Dig <> ""
            aPos = aPos + 1
            Dig = Mid(aConfigString, aPos, 1)
        Loop
        Do While (Dig > "," And Dig < ":") And aPos < 80 And Dig <> ""
            strNum = strNum & Dig
            aPos = aPos + 1
            Dig = Mid(aConfigString, aPos, 1)
        Loop
        GetNextNumber = Val(strNum)

    End Function

    ''' <summary>
    ''' Splits a path into a folder prefix, ending at the last "\" or ":", and the bare file name.
    ''' FileNameIn is trimmed in place because it is passed ByRef.
    ''' </summary>
    Public Sub MakePath(ByRef FileNameIn As String, ByRef FileNameOut As String, ByRef Prefix As String)

        Dim I As Int16, Digit As String
        FileNameIn = LTrim(RTrim(FileNameIn))

        For I = 1 To Len(FileNameIn)
            Digit = Mid(FileNameIn, Len(FileNameIn) - I + 1, 1)
            If Digit = "\" Or Digit = ":" Then Exit For
        Next I

        Prefix = Left(FileNameIn, Len(FileNameIn) - I + 1)
        FileNameOut = Right(FileNameIn, Len(FileNameIn) - Len(Prefix))
        ' Removes trailing Chr(0) padding from the name part, which is present when the input came
        ' from a null-padded buffer.
        Do While Len(FileNameOut) <> 0 And Right(FileNameOut, 1) = Chr(0)
            FileNameOut = Left(FileNameOut, Len(FileNameOut) - 1)
        Loop

    End Sub

    ''' <summary>
    ''' Returns -1 (True converted to Int16) for a character outside the allowed set and 0 for an
    ''' allowed one. Only uppercase letters fall in the A to Z range tested here, so lowercase
    ''' character codes also return -1.
    ''' </summary>
    Public Function NotValidFileChar(ByRef AsciiChar As Int16) As Int16
        'Purpose : This function returns True (-1) if the passed character is not a
        '           legal character, only letters (A-Z), numbers (0-9) and
        '           (_ $ ~ .) are allowed in a filename at UniSpec.
        '          It is used to prevent adding illegal characters to a comment
        '           string that is to be used in a filename.
        NotValidFileChar = CType(((AsciiChar < Asc("A") Or AsciiChar > Asc("Z")) And (AsciiChar < Asc("0") Or AsciiChar > Asc("9")) And AsciiChar <> Asc("_") And AsciiChar <> Asc("$") And AsciiChar <> Asc("~") And AsciiChar <> Asc(".")), Int16)

    End Function

    ''' <summary>
    ''' Sets up the display and processing flags for the new read, then rejects blank, missing or
    ''' unreadable file names and sets gnValidSpectra to 0. Otherwise it reads the header and data
    ''' rows into slot SPCNum. Any read failure is reported in a message box, and the X range falls
    ''' back to the instrument wavelength table.
    ''' </summary>
    Public Sub ReadFile(ByRef SPCNum As Int16)

        Dim I As Int16, AllSpaceStr As String, AllNullStr As String, Msg As String
        Dim anInputStream As StreamReader = Nothing

        gOLShown = False
        gDonotzoom = 0
        gDerivnumber = 0
        gProcessing = 0
        gSpectra(SPCNum).ReflectanceOff = 0
        gShowStdError = 0

        ' Names made only of padding are rejected. These are exactly 80 blanks or exactly 80
        ' Chr(0), or Nothing. Comparing Nothing with a string in VB treats it as "", so these
        ' comparisons cannot throw.
        AllSpaceStr = New String(" ", 80)
        AllNullStr = New String(Chr(0), 80)
        If gSpectra(SPCNum).FileName = AllSpaceStr Or _
            gSpectra(SPCNum).FileName = AllNullStr Or _
            IsNothing(gSpectra(SPCNum).FileName) Then
            MsgBox("Invalid File Name. " & gSpectra(SPCNum).FileName, MsgBoxStyle.Exclamation, "UniSpec")
            Call DebugLogWriteLine("ReadFile: invalid filename. " & gSpectra(SPCNum).FileName, ETrace.eBreif)
            gnValidSpectra = 0
            Exit Sub
        End If

        Try
            ' The FileInfo constructor can throw for a malformed path, and the Catch below turns
            ' that into a message instead of an unhandled error.
            Dim fi As New System.IO.FileInfo(gSpectra(SPCNum).FileName)
            If fi.Exists Then
                gnValidSpectra = True
            Else
                MsgBox("File not found. " & gSpectra(SPCNum).FileName, MsgBoxStyle.Exclamation, "UniSpec")
                Call DebugLogWriteLine("ReadFile: file not found. " & gSpectra(SPCNum).FileName, ETrace.eBreif)
                gnValidSpectra = 0
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Error testing for existence of selected file. Please make a different selection.", MsgBoxStyle.Exclamation, "UniSpec")
            Call DebugLogWriteLine("ReadFile: exception testing file existence. Err=" & ex.Message, ETrace.eBreif)
            gnValidSpectra = 0
            Exit Sub
        End Try

        Call DebugLogWriteLine("ReadFile: reading " & gSpectra(SPCNum).FileName, ETrace.eBreif)
        ' Flushing puts the "reading" line in the log before the read starts, so it is still there
        ' if the read fails.
        gswDebugLog.Flush()
        Try
            'open spectra file with appropriate encoding
            anInputStream = New StreamReader(gSpectra(SPCNum).FileName, System.Text.Encoding.GetEncoding(1252))
            ' ReadHeader consumes the ten header lines, including the blank one, so the next
            ' ReadLine returns the first data row.
            Call ReadHeader(anInputStream)
            Dim li As Int16 = 0
            Dim strLine As String = anInputStream.ReadLine
            ' VB treats Nothing as "" in string comparisons, so the loop ends at end of file
            ' (ReadLine returns Nothing) and also at the first empty line.
            While strLine <> Nothing
                If strLine = "" Then Exit While
                strLine = LTrim(strLine)
                ' Strips leading characters that sort below "(", such as spaces, tabs and control
                ' characters, so the first column starts at position 1.
                Do While Asc(Left(strLine, 1)) < Asc("(")
                    strLine = Right(strLine, Len(strLine) - 1)
                Loop
                For I = 1 To Len(strLine)
                    If Asc(Mid(strLine, I, 1)) < Asc("(") Then Exit For
                Next
                gWaveArray(SPCNum, li) = CSng(Val(Left(strLine, I)))
                I = I + 1
                strLine = Right(strLine, Len(strLine) - I)
                For I = 1 To Len(strLine)
                    If Asc(Mid(strLine, I, 1)) < Asc("(") Then Exit For
                Next
                Dim str As String = Left(strLine, I)
                Dim data As Double
                ' "0. " is the marker the savers write for a zero value, including its trailing
                ' space, because Left kept the separator.
                If str = "0. " Then
                    data = 0.0
                Else
                    data = Val(str)
                End If
                gDataArray(SPCNum, li) = data
                I = I + 1
                str = Right(strLine, Len(strLine) - I)
                If str = "0. " Then
                    data = 0.0
                Else
                    data = Val(str)
                End If
                'ok here is the wacky part.
                'This column always contains reference scan of 'other' instrument
                'and we make a kludge: storing the reference together with
                'the data array in order to be able to compare the two.
                gDataArray(gkRefSPCNum, li) = data
                'Here for Reflectance mode
                gRefArray(SPCNum, li) = gDataArray(gkRefSPCNum, li)
                ' A zero wavelength ends the read. That row's values are already stored at li, but
                ' li is not advanced, so the row is not counted in NumPoints.
                If gWaveArray(SPCNum, li) = 0 Then
                    Exit While
                End If
                li += 1
                strLine = anInputStream.ReadLine
            End While
            ' NumPoints is the number of rows read.
            gSpectra(SPCNum).NumPoints = li
            ' With data, MinX and MaxX come from the first and last wavelengths read. When
            ' gnSPCNum equals SPCNum, these replace the values ParseLimits took from the header.
            If li > 0 Then
                gShowSpectra = True
                gSpectra(SPCNum).MinX = gWaveArray(SPCNum, 0)
                gSpectra(SPCNum).MaxX = gWaveArray(SPCNum, li - 1)
                gDarkCorrectionOn = 0
            Else
                gShowSpectra = False
                gstrUserMsg = "No data found in file."
                gnValidSpectra = 0
                ' Without data, the X range falls back to entries 0 and 255 of
                ' gInstrumentWavelengths, so that table needs at least 256 entries.
                gSpectra(SPCNum).MinX = gInstrumentWavelengths(0)
                gSpectra(SPCNum).MaxX = gInstrumentWavelengths(255)
            End If

        Catch Except As System.Exception
            Call DebugLogWriteLine("ReadFile: " & Except.ToString, ETrace.eBreif)
            ' VB fills Err from the exception caught here. Error number 70 gets the "already open"
            ' wording, and any other error gets its description.
            Dim ErrDescription As String = Err.Description
            If Err.Number = 70 Then
                Msg = "The file" & Chr(13) & gSpectra(SPCNum).FileName & Chr(13) & _
                    "is already open, perhaps by another program."
            Else
                Msg = "Error: " & ErrDescription & " reading file: " & gSpectra(SPCNum).FileName
            End If
            MsgBox(Msg, MsgBoxStyle.Exclamation, "UniSpec")
            gnValidSpectra = 0
            gShowSpectra = False
            gstrUserMsg = "Please select a different file."
            gSpectra(SPCNum).MinX = gInstrumentWavelengths(0)
            gSpectra(SPCNum).MaxX = gInstrumentWavelengths(255)

        Finally
            Try
                ' Runs on every path, including the early returns inside the Try, so the reader is
                ' always closed once it has been opened.
                If anInputStream IsNot Nothing Then
                    anInputStream.Close()
                End If
            Catch Ex As Exception
                'eat it
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Consumes the ten header lines in the order WriteHeader writes them. The File, Remarks, Time
    ''' and Environment lines are read only to skip past them. Values from the other lines go to
    ''' gSpectra(gnSPCNum) through the Parse routines. At end of file ReadLine returns Nothing, and
    ''' each Parse routine ignores Nothing. Any failure is rethrown with " problem in header" and
    ''' the original exception as the inner exception, so ReadFile's handler reports it.
    ''' </summary>
    Public Sub ReadHeader(ByRef aSR As StreamReader)

        Try
            ' The ten header lines must be read in the order WriteHeader writes them: File,
            ' Remarks, Time, Limits, Environment, Minimum, Maximum, Integration, Number Scans,
            ' then a blank line.
            Dim FileName As String = aSR.ReadLine                   ' read in the header for the SPC file
            Dim Remarks As String = aSR.ReadLine
            Dim Time As String = aSR.ReadLine
            Dim limits As String = aSR.ReadLine
            Call ParseLimits(limits)
            Dim Environment As String = aSR.ReadLine
            Dim minimum As String = aSR.ReadLine
            Call ParseMinimum(minimum)
            Dim maximum As String = aSR.ReadLine
            Call ParseMaximum(maximum)
            Dim integration As String = aSR.ReadLine
            Call ParseIntegration(integration)
            Dim numberscans As String = aSR.ReadLine
            Call ParseScansToAverage(numberscans)
            Dim spaceline As String = aSR.ReadLine   ' blank line after the header


        Catch ex As Exception
            Throw New System.Exception(" problem in header", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Takes the text after the first ":" and splits it at the next "-". WriteHeader writes this
    ''' line as Str(MinX) &amp; " -" &amp; Str(MaxX) inside quotes. Example: MinX 300 and MaxX 1100
    ''' give "     300 " and " 1100"", which trim to 300 and 1100.
    ''' </summary>
    Public Sub ParseLimits(ByVal aLine As String)
        Dim i As Integer
        Try
            If Not aLine Is Nothing Then
                i = aLine.IndexOf(":")
                If i <> -1 Then
                    Dim value As String = aLine.Substring(i + 1)
                    i = value.IndexOf("-")
                    If i <> -1 Then
                        Dim name As String = value.Substring(0, i)
                        value = value.Substring(i + 1)
                        name = name.Trim(" "c, """"c)
                        value = value.Trim(" "c, """"c)
                        gSpectra(gnSPCNum).MinX = Val(name)
                        gSpectra(gnSPCNum).MaxX = Val(value)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(" ParseLimits", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for the first "m" after the colon, which belongs to the "nm" or "-cm" unit WriteHeader
    ''' attaches to the X position. Everything after that "m" is the minimum data value. Example:
    ''' "Minimum:    400.1nm  0.5" yields MinY = 0.5.
    ''' </summary>
    Public Sub ParseMinimum(ByVal aLine As String)
        Dim i As Integer
        Try
            If Not aLine Is Nothing Then
                i = aLine.IndexOf(":")
                If i <> -1 Then
                    Dim value As String = aLine.Substring(i + 1)
                    i = value.IndexOf("m")
                    If i <> -1 Then
                        Dim name As String = value.Substring(0, i - 1)
                        value = value.Substring(i + 1)
                        name = name.Trim(" "c, """"c)
                        value = value.Trim(" "c, """"c)
                        gSpectra(gnSPCNum).MinY = Val(value)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(" ParseMinimum", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout and parsing as ParseMinimum. The value after the unit's "m" goes to MaxY.
    ''' </summary>
    Public Sub ParseMaximum(ByVal aLine As String)
        Dim i As Integer
        Try
            If Not aLine Is Nothing Then
                i = aLine.IndexOf(":")
                If i <> -1 Then
                    Dim value As String = aLine.Substring(i + 1)
                    i = value.IndexOf("m")
                    If i <> -1 Then
                        Dim name As String = value.Substring(0, i - 1)
                        value = value.Substring(i + 1)
                        name = name.Trim(" "c, """"c)
                        value = value.Trim(" "c, """"c)
                        gSpectra(gnSPCNum).MaxY = Val(value)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(" ParseMaximum", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the number between the colon and the " ms" suffix WriteHeader appends. Example:
    ''' "Integration: 300 ms" gives IntegrationTime = 300.
    ''' </summary>
    Public Sub ParseIntegration(ByVal aLine As String)
        Dim i As Integer
        Try
            If Not aLine Is Nothing Then
                i = aLine.IndexOf(":")
                If i <> -1 Then
                    Dim value As String = aLine.Substring(i + 1)
                    i = value.IndexOf("ms")
                    If i <> -1 Then
                        Dim name As String = value.Substring(0, i)
                        name = name.Trim(" "c, """"c)
                        gSpectra(gnSPCNum).IntegrationTime = Val(name)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(" ParseIntegration", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A failure here is rethrown wrapped as " ParseSPA", which ReadHeader then wraps again.
    ''' </summary>
    Public Sub ParseScansToAverage(ByVal aLine As String)
        Dim i As Integer
        Try
            If Not aLine Is Nothing Then
                i = aLine.IndexOf(":")
                If i <> -1 Then
                    Dim value As String = aLine.Substring(i + 1)
                    'Not required in Pocket PC version as this version has constrained memory.
                    'to avoid storing all the spectra
                    value = value.Trim(" "c, """"c)
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(" ParseSPA", ex)
        End Try
    End Sub

    Public Sub ReadIni()
        'Purpose : This sub reads the settings information from the UniSpec.ini
        '          file. The file may have comments lines (start with ";") and may
        '          have empty lines.
        '          Each line may contain a single setting, stored in the following format:
        '             "Key Name" = "Data Item", where "Data Item" may be a string or number.
        '          If the file is not found, default settings are used and the
        '          default data folder is created.
        Dim strLine As String = ""
        Dim I As Int16
        ' gProgramInit is set before anything is read, so the settings are loaded once per
        ' session. Later calls return at once, even if the first read failed.
        If gProgramInit Then ' only read during init
            Exit Sub
        Else
            gProgramInit = True
        End If
        ' The file is looked for directly in gstrAppPath.
        Dim fi As FileInfo = New FileInfo(gstrAppPath & "\Unispec.ini")
        If fi.Exists() Then
            gIniFound = True
            Dim anInputStream As StreamReader = Nothing
            Try
                anInputStream = New StreamReader(fi.FullName, System.Text.Encoding.GetEncoding(1252))
                strLine = anInputStream.ReadLine()
                While strLine IsNot Nothing
                    Dim EqualPos As Int16, bandNum As Int16
                    Dim ItemValue As String, ItemName As String
                    ' InStr returns 0 when there is no "=", and 0 counts as False. Section lines
                    ' such as "[Index]" and blank lines are therefore skipped.
                    If InStr(strLine, "=") Then
                        EqualPos = InStr(strLine, "=")
                        ' The key is the text before the first "=" and the value is everything
                        ' after it, both trimmed. Example: "Band Start 3=450.5" gives ItemName
                        ' "Band Start 3" and ItemValue "450.5".
                        ItemName = LTrim(RTrim(Left(strLine, EqualPos - 1)))
                        ItemValue = LTrim(RTrim(Right(strLine, Len(strLine) - EqualPos)))
                        ' Band numbers in the file start at 1 and are stored at index number - 1.
                        ' The arrays must already be sized by "Number Of Bands", because its ReDim
                        ' clears them. WriteIni writes that key before the band lines.
                        If Left(ItemName, 4) = "Band" Then
                            If Left(ItemName, 8) = "Band End" Then
                                ' "Band End " is nine characters long, so what remains is the band
                                ' number. For "Band End 3", this gives 3, and the value goes to
                                ' gBandEndArray(2).
                                bandNum = CType(Val(Right(ItemName, Len(ItemName) _
                                                                    - Len("Band End "))), Int16)
                                gBandEndArray(bandNum - 1) = Val(ItemValue)
                            Else
                                bandNum = CType(Val(Right(ItemName, Len(ItemName) _
                                                - Len("Band Start "))), Int16)
                                gBandStartArray(bandNum - 1) = Val(ItemValue)
                            End If


                        Else
                            ' Keys are matched exactly as WriteIni spells them, and keys not
                            ' listed here are ignored.
                            Select Case ItemName
                                Case "Main Window"
                                    ' Only the main window's saved state is applied, through
                                    ' SetWindow.
                                    SetWindow(ItemValue, MDIForm1.DefInstance)
                                Case "Menu Window"
                                Case "Index Window"
                                Case "Ratio Window"
                                Case "NormDiff Window"
                                Case "Experimental Window"
                                Case "Derivative Window"
                                Case "Integral Window"
                                Case "Average Window"
                                Case "Diagnostics Window"
                                Case "Number Of Bands"
                                    gIndexVal.NumBands = CType(Val(ItemValue), Int16)
                                    ' ReDim without Preserve gives NumBands + 1 elements and
                                    ' discards any band values read before this line.
                                    ReDim gBandStartArray(gIndexVal.NumBands)
                                    ReDim gBandEndArray(gIndexVal.NumBands)
                                Case "Ratio Use Average"
                                    gUseAverage(gkRatioIndex) = CType(Val(ItemValue), Int16)
                                Case "NormDiff Use Average"
                                    gUseAverage(gkNormDiffIndex) = CType(Val(ItemValue), Int16)
                                Case "Experimental Use Average"
                                    gUseAverage(gkExperimentalIndex) = CType(Val(ItemValue), Int16)
                                Case "Ratio Numerator"
                                    gIndexVal.RatioNumerator = CType(Val(ItemValue), Int16)
                                ' The key is spelled "Denomintor" here and in WriteIni, and the
                                ' two must match for the value to survive a save and reload.
                                Case "Ratio Denomintor"
                                    gIndexVal.RatioDenominator = CType(Val(ItemValue), Int16)
                                Case "Norm. Diff. X"
                                    gIndexVal.NormDiffX = CType(Val(ItemValue), Int16)
                                Case "Norm. Diff. Y"
                                    gIndexVal.NormDiffY = CType(Val(ItemValue), Int16)
                                Case "Exp. Band 1"
                                    gIndexVal.Band1 = CType(Val(ItemValue), Int16)
                                Case "Exp. Band 2"
                                    gIndexVal.Band2 = CType(Val(ItemValue), Int16)
                                Case "Exp. Band 3"
                                    gIndexVal.Band3 = CType(Val(ItemValue), Int16)
                                Case "Exp. Band 4"
                                    gIndexVal.Band4 = CType(Val(ItemValue), Int16)
                                Case "Exp. Op 1"
                                    gIndexVal.Op1 = CType(Val(ItemValue), Int16)
                                Case "Exp. Op 2"
                                    gIndexVal.Op2 = CType(Val(ItemValue), Int16)
                                Case "Exp. Op 3"
                                    gIndexVal.Op3 = CType(Val(ItemValue), Int16)
                                Case "Derivative"
                                    gIndexVal.Derivative = CType(Val(ItemValue), Int16)
                                Case "Integral"
                                    gIndexVal.Integral = CType(Val(ItemValue), Int16)
                                Case "Average"
                                    gIndexVal.Average = CType(Val(ItemValue), Int16)
                                Case "Time Stamp Active"
                                    ' Any non-zero value checks the menu item. WriteIni stores a
                                    ' checked item as -1.
                                    MDIForm1.DefInstance.miViewTS.Checked = (Val(ItemValue) <> 0)
                                Case "Ratio Active"
                                    MDIForm1.DefInstance.miCalcRatio.Checked = (Val(ItemValue) <> 0)
                                Case "Norm Diff Active"
                                    MDIForm1.DefInstance.miCalcNDI.Checked = (Val(ItemValue) <> 0)
                                Case "Experimental Active"
                                    MDIForm1.DefInstance.miCalcExper.Checked = (Val(ItemValue) <> 0)
                                Case "Derivative Active"
                                    MDIForm1.DefInstance.miCalcDeriv.Checked = (Val(ItemValue) <> 0)
                                Case "Integral Active"
                                    MDIForm1.DefInstance.miCalcIntegral.Checked = (Val(ItemValue) <> 0)
                                Case "Average Active"
                                    MDIForm1.DefInstance.miCalcAverage.Checked = (Val(ItemValue) <> 0)
                                Case "Diagnostics Active"
                                    MDIForm1.DefInstance.miCalcDiag.Checked = (Val(ItemValue) <> 0)
                                Case "Auto Scale On"
                                    ' The eight flags are read in order with one shared position.
                                    ' Element 0 is then set to True whatever the file holds. The
                                    ' first number is still consumed, so elements 1 to 7 line up
                                    ' with the file.
                                    Dim nextPos As Int16 = 1
                                    gAutoScaleOnArray(0) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(0) = True
                                    gAutoScaleOnArray(1) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(2) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(3) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(4) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(5) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(6) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                    gAutoScaleOnArray(7) = CType(GetNextNumber(ItemValue, nextPos), Int16)
                                Case "Min Grid Value"
                                    ' The eight manual Y minimums share one line, separated by
                                    ' spaces, as WriteIni writes them.
                                    GetMinMaxValuesFromString(gManScaleMinYArray, ItemValue)
                                Case "Max Grid Value"
                                    GetMinMaxValuesFromString(gManScaleMaxYArray, ItemValue)
                                Case "Integration Time"
                                    gIntegTime = CType(Val(ItemValue), Int32)
                                    ' A value below 40 is replaced by 300. For example,
                                    ' "Integration Time=20" becomes 300. gReqIntTime gets the same
                                    ' final value.
                                    If gIntegTime < 40 Then gIntegTime = 300
                                    gReqIntTime = gIntegTime
                                Case "Number to Average"
                                    ' A count of 0 is raised to 1 after the loop.
                                    gNumToAverage = CType(Val(ItemValue), Int16)
                                    gReqNumtoa = gNumToAverage
                                Case "View Reflectance"
                                    gViewReflectanceOn = CType(Val(ItemValue), Int16)
                                    'force gViewReflectanceOn to "0" off since it is not supported in the PocketPC version of the software.
                                    gViewReflectanceOn = False
                                Case "Dark Correction"
                                    gDarkCorrectionOn = CType(Val(ItemValue), Int16)
                                Case "Reference On"
                                    gReferenceFileOn = CType(Val(ItemValue), Int16)
                                Case "Reference File Name"
                                    gstrReferenceFileName = ItemValue
                                Case "Default Path"
                                    gstrDefaultDataPath = ItemValue
                                    ' Setting the data folder also resets the default data file
                                    ' name.
                                    gstrDefaultDataFilename = "Default.spu"
                                Case "Default Path1"
                                    ' Paths 1 to 5 are appended in the order they appear in the
                                    ' file.
                                    gPathArrayList.Add(ItemValue)
                                Case "Default Path2"
                                    gPathArrayList.Add(ItemValue)
                                Case "Default Path3"
                                    gPathArrayList.Add(ItemValue)
                                Case "Default Path4"
                                    gPathArrayList.Add(ItemValue)
                                Case "Default Path5"
                                    gPathArrayList.Add(ItemValue)
                                Case "Cal Coeff A"
                                    gCoeffA = Val(ItemValue)
                                Case "Cal Coeff B"
                                    gCoeffB = Val(ItemValue)
                                Case "Cal Coeff C"
                                    gCoeffC = Val(ItemValue)
                                Case "Auto Scan Delay"
                                    ' Values below 4 are raised to 4 after the loop.
                                    gAutoScanDelay = CType(Val(ItemValue), Single)
                                Case "Auto Save On"
                                    gAutoSaveOn = CType(Val(ItemValue), Int16)
                                Case "User Supplied Name"
                                    gUserSuppliedName = CType(Val(ItemValue), Int16)
                                Case "Auto Save Name"
                                    gAutoSaveNamePrefix = ItemValue
                                Case "Beep On"
                                    gBeepOn = CType(Val(ItemValue), Int16)
                                Case "Serialport"
                                    gnPort = CType(Val(ItemValue), Int16)
                                Case "MaxComPort"
                                    gMaxComPort = CType(Val(ItemValue), Int16)
                                Case "Text Color"
                                    gColorOf.Text = CType(Val(ItemValue), Integer)
                                Case "Chart Color"
                                    gColorOf.CHART_Lines = CType(Val(ItemValue), Integer)
                                Case "Curve Color"
                                    gColorOf.Curve = CType(Val(ItemValue), Int32)
                                Case "DebugLog Level"
                                    ' DebugLogWriteLine compares each message's level with this
                                    ' value.
                                    gDebugLogLevel = CType(Val(ItemValue), ETrace)
                                Case "DebugLog Overwrite"
                                    gnDebugLogOverwrite = CType(Val(ItemValue), Integer)
                            End Select ' case
                        End If
                    End If
                    strLine = anInputStream.ReadLine()
                End While
            Catch e As System.Exception
                ' Settings parsed before the failing line stay in effect, and the message includes
                ' the last line read.
                Dim s As String = String.Format("Problem reading UniSpec.ini , may be in use by another program. Err={0} Value={1}", e.Message, strLine)
                Call DebugLogWriteLine(s, ETrace.eBreif)
                MsgBox(s, MsgBoxStyle.Exclamation, "UniSpec")
            Finally
                Try
                    If Not IsNothing(anInputStream) Then anInputStream.Close()
                Catch ex As Exception
                    ' do nothing
                End Try

            End Try
        Else
            ' No settings file: built-in defaults are used, and the default data folder under
            ' gstrAppPath is created if needed.
            gIniFound = False
            Try
                gstrDefaultDataPath = gstrAppPath & "\DATA"
                gstrDefaultDataFilename = "Default.spu"
                ' make default data folder
                Dim di As DirectoryInfo = New DirectoryInfo(gstrDefaultDataPath)
                ' If creating the folder fails, an error is shown, but the remaining defaults
                ' below are still applied.
                If Not di.Exists Then
                    di.Create()
                End If
            Catch e As System.Exception
                Dim s As String = String.Format("Error making default data dir {0} Error={1}", gstrDefaultDataPath, e.Message)
                Call DebugLogWriteLine(s, ETrace.eBreif)
                MsgBox(s, MsgBoxStyle.Critical, "UniSpec")
            End Try
            gAutoSaveNamePrefix = "vellabex"
            ' Eight display slots get auto-scale on and a manual range of 0 to 1.
            For I = 0 To 8 - 1
                gAutoScaleOnArray(I) = True
                gManScaleMinYArray(I) = 0.0
                gManScaleMaxYArray(I) = 1.0
            Next I
            gIndexVal.Op1 = 1
            gIndexVal.Op2 = 3
            gIndexVal.Op3 = 0
            gBeepOn = True
            gIntegTime = 300
            gReqIntTime = 300
            gNumToAverage = 1
            gReqNumtoa = 1
            ' Built-in values for the three calibration coefficients, used until a settings file
            ' supplies its own.
            gCoeffA = 303.6519101
            gCoeffB = 3.323046923
            gCoeffC = -0.000260279355
            gnPort = 2
            gDebugLogLevel = ETrace.eBreif
            gnDebugLogOverwrite = 1
        End If
        ' These checks run whether or not the file was found, so zero or too-small values from
        ' either path get usable values.
        If gNumToAverage = 0 Then
            gNumToAverage = 1
        End If
        If gAutoScanDelay < 4 Then
            gAutoScanDelay = 4
        End If
        ' A colour of 0 is treated as unset and replaced by the module's default colour constant.
        If gColorOf.Text = 0 Then
            gColorOf.Text = gkBLACK
        End If
        If gColorOf.CHART_Lines = 0 Then
            gColorOf.CHART_Lines = gkGREY
        End If
        If gColorOf.Curve = 0 Then
            gColorOf.Curve = gkBLUE
        End If

    End Sub

    ''' <summary>
    ''' Writes the current spectrum gnSPCNum to gAutoSaveFilePath during an automatic scan series.
    ''' It also appends one line to each open index log.
    ''' </summary>
    Public Sub SaveAutoScan()

        'Check for .SPU files from a previous series
        Dim PreviousSeries As String = ""
        Dim sw As StreamWriter = Nothing
        Dim comment As String
        Try
            ' gAutoSaveIndex = 1 marks the first file of a series. Only then is the default data
            ' folder searched for files matching the prefix.
            If gAutoSaveIndex = 1 Then
                ' GetFiles throws when the folder does not exist. The Catch then stops the auto
                ' scan and asks for a valid data folder.
                Dim dir() As String = System.IO.Directory.GetFiles(gstrDefaultDataPath & "\", gAutoSaveNamePrefix & "*" & ".spu")
                If dir.Length > 0 Then
                    PreviousSeries = dir(0)
                End If
            End If
        Catch exSave As System.Exception
            Dim str As String = "Warning:" & Chr(13) & "Path for AutoSave does not exist" _
                                 & Chr(13) & "Set Default Data Directory"
            AutoScanOff()
            MsgBox(str, MsgBoxStyle.Exclamation, "UniSpec")
            Exit Sub
        End Try
        If PreviousSeries <> "" Then
            Dim str2 As String = "AutoSave is ON, and files" & Chr(13) & _
                  "with the same series name exist." & Chr(13) & _
                  "Do you want to overwrite?"
            ' Timer1 is paused while the overwrite question is shown. On Yes it is restored to its
            ' earlier state. On No the series is stopped, autosave is turned off and the index is
            ' reset.
            Dim oldState As Boolean = MDIForm1.DefInstance.Timer1.Enabled
            MDIForm1.DefInstance.Timer1.Enabled = False
            Dim MsgResult As MsgBoxResult
            MsgResult = MsgBox(str2, CType((MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation), MsgBoxStyle), "UniSpec")
            If MsgResult = MsgBoxResult.No Then
                Call AutoScanOff()
                gAutoSaveOn = 0
                gAutoSaveIndex = 0
                gMarkerToView = gnSPCNum
                pbSpectraChart.Refresh()
                Exit Sub
            Else
                MDIForm1.DefInstance.Timer1.Enabled = oldState
            End If
        End If

        Dim StrT As String
        Try

            ' The label for index log lines is the last 35 characters of the path. The elapsed
            ' time is rounded to the nearest second by adding 0.5 before Int, so 12.6 becomes 13
            ' and 12.4 becomes 12.
            StrT = Right(gAutoSaveFilePath, 35)
            Dim ltime As Int16 = CType(Int(gElapsedTime + 0.5), Int16)

            ' Each checked calculation with an open writer gets a line with the label, date, time,
            ' seconds and the value to four places. Ratio and normalised difference also need both
            ' of their band numbers to be non-zero.
            If MDIForm1.DefInstance.miCalcRatio.Checked = True And gIndexVal.RatioNumerator <> 0 And gIndexVal.RatioDenominator <> 0 Then
                If Not IsNothing(gswRatio) Then
                    gswRatio.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.Ratio))
                End If
            End If
            If MDIForm1.DefInstance.miCalcNDI.Checked = True And gIndexVal.NormDiffX <> 0 And gIndexVal.NormDiffY <> 0 Then
                If Not IsNothing(gswNormDif) Then
                    gswNormDif.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.NormDiff))
                End If
            End If
            If MDIForm1.DefInstance.miCalcExper.Checked = True Then
                If Not IsNothing(gswExper) Then
                    gswExper.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.Experimental))
                End If
            End If
            If MDIForm1.DefInstance.miCalcDeriv.Checked = True Then
                If gIndexVal.Derivative <> 0 Then
                    If Not IsNothing(gswDeriv) Then
                        gswDeriv.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.DerivResult))
                    End If
                End If
            End If
            If MDIForm1.DefInstance.miCalcIntegral.Checked = True Then
                If gIndexVal.Integral <> 0 Then
                    If Not IsNothing(gswInteg) Then
                        gswInteg.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.IntegralResult))
                    End If
                End If
            End If
            If MDIForm1.DefInstance.miCalcAverage.Checked = True Then
                If gIndexVal.Average <> 0 Then
                    If Not IsNothing(gswAve) Then
                        gswAve.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.AverageResult))
                    End If
                End If
            End If
            If MDIForm1.DefInstance.miCalcDiag.Checked = True Then
                If gVoltage <> 0 Then
                    If Not IsNothing(gswDiag) Then
                        gswDiag.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gVoltage))
                    End If
                End If
            End If

            ' The file name is stored in the slot first, so WriteHeader's File line shows the path
            ' being written.
            gstrFileName = gAutoSaveFilePath
            gSpectra(gnSPCNum).FileName = gstrFileName
            ' Append is False, so an existing file with this name is overwritten.
            sw = New StreamWriter(gstrFileName, False, System.Text.Encoding.GetEncoding(1252))
            Call WriteHeader(gnSPCNum, sw, comment)
            Dim K As Int16
            ' Each row is wavelength, tab, data, tab, reference, which is the layout ReadFile
            ' parses. Zeros are written as "0. ", which ReadFile checks for. When gProcessing is
            ' non-zero, data gets up to five decimals instead of one. For example, 1234.56 is
            ' written as "1234.6 " when unprocessed.
            For K = 0 To gSpectra(gnSPCNum).NumPoints - 1
                sw.Write(Format(gWaveArray(gnSPCNum, K), "####.0 "))
                sw.Write(Chr(9))
                If gDataArray(gnSPCNum, K) = 0.0 Then
                    sw.Write("0. ")
                Else
                    If gProcessing Then
                        sw.Write(Format(gDataArray(gnSPCNum, K), "#####.##### "))
                    Else
                        sw.Write(Format(gDataArray(gnSPCNum, K), "#####.# "))
                    End If
                End If
                sw.Write(Chr(9))
                If gRefArray(gnSPCNum, K) = 0 Then
                    sw.WriteLine("0. ")
                Else
                    sw.WriteLine(Format(gRefArray(gnSPCNum, K), "#####.#"))
                End If
            Next K

        Catch e As System.Exception
            ' The error is logged with details. The user sees a shorter message, with Timer1
            ' paused while it is shown.
            Dim s As String = String.Format("SaveAutoScan: Error saving data file={0} err={1}", gstrFileName, e.Message)
            Call DebugLogWriteLine(s, ETrace.eBreif)
            s = String.Format("Error saving data file '{0}'. File may be write protected or in use by another program.", gstrFileName)
            Dim oldState As Boolean = MDIForm1.DefInstance.Timer1.Enabled
            MDIForm1.DefInstance.Timer1.Enabled = False
            MsgBox(s, MsgBoxStyle.Exclamation, "UniSpec")
            MDIForm1.DefInstance.Timer1.Enabled = oldState
            Exit Sub
        Finally
            Try
                ' Closing the writer also flushes it, and this runs on success and after the error
                ' message.
                If sw IsNot Nothing Then
                    sw.Close()
                End If
            Catch ex As Exception
                'ignore and exit
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user save spectrum slot aSPCNum as a data file, after checking the slot number and
    ''' that it holds points. The local variables are Static, so they keep their values between
    ''' calls.
    ''' </summary>
    Public Sub SaveFile(ByRef aSPCNum As Int16)

        Static StrT As String
        Static ltime As Int16
        Static comment As String
        Static I As Int16
        Static strSavedFileName As String

        ' Slot numbers above gkRefSPCNum hold index data, which is saved through a different menu.
        If aSPCNum > gkRefSPCNum Then
            MsgBox("Please use 'Indices - Save' menu to save index data.", MsgBoxStyle.Information, "UniSpec")
            Exit Sub
        End If

        If gSpectra(aSPCNum).NumPoints = 0 Then
            MsgBox("No data to save. Please do a scan or read a data file before saving.", MsgBoxStyle.Exclamation, "UniSpec")
            Exit Sub

        Else
            Dim SaveFileDialog1 As New SaveFileDialog
            SaveFileDialog1.InitialDirectory = gstrDefaultDataPath
            SaveFileDialog1.FileName = gstrDefaultDataFilename
            SaveFileDialog1.Filter = "UniSpec Files (*.spu)|*.spu"

            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then
                ' On cancel, gMarkerToView is set to this slot before returning, so its curve can
                ' be shown.
                gMarkerToView = aSPCNum  'added to allow the curves to be shown
                Exit Sub
            End If
            If SaveFileDialog1.FileName = "" Then
                Exit Sub
            End If
            Dim sw As StreamWriter = Nothing
            Try
                ' ".spu" is appended only when the chosen name has no extension at all.
                If Not IO.Path.HasExtension(SaveFileDialog1.FileName) Then
                    gstrFileName = SaveFileDialog1.FileName & ".spu"
                Else
                    gstrFileName = SaveFileDialog1.FileName
                End If
                gSpectra(aSPCNum).FileName = gstrFileName
                ' The label and rounded time for the index log lines are built the same way as in
                ' SaveAutoScan.
                StrT = Right(gstrFileName, 35)
                ltime = CType(Int(gElapsedTime + 0.5), Int16)
                If MDIForm1.DefInstance.miCalcRatio.Checked = True And gIndexVal.RatioNumerator <> 0 And gIndexVal.RatioDenominator <> 0 Then
                    If Not IsNothing(gswRatio) Then
                        gswRatio.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.Ratio))
                    End If
                End If
                If MDIForm1.DefInstance.miCalcNDI.Checked = True And gIndexVal.NormDiffX <> 0 And gIndexVal.NormDiffY <> 0 Then
                    If Not IsNothing(gswNormDif) Then
                        gswNormDif.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.NormDiff))
                    End If
                End If
                If MDIForm1.DefInstance.miCalcExper.Checked = True Then
                    If Not IsNothing(gswExper) Then
                        gswExper.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.Experimental))
                    End If
                End If
                If MDIForm1.DefInstance.miCalcDeriv.Checked = True Then
                    If gIndexVal.Derivative <> 0 Then
                        If Not IsNothing(gswDeriv) Then
                            gswDeriv.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.DerivResult))
                        End If
                    End If
                End If
                If MDIForm1.DefInstance.miCalcIntegral.Checked = True Then
                    If gIndexVal.Integral <> 0 Then
                        If Not IsNothing(gswInteg) Then
                            gswInteg.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.IntegralResult))
                        End If
                    End If
                End If
                If MDIForm1.DefInstance.miCalcAverage.Checked = True Then
                    If gIndexVal.Average <> 0 Then
                        If Not IsNothing(gswAve) Then
                            gswAve.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gIndexVal.AverageResult))
                        End If
                    End If
                End If
                If MDIForm1.DefInstance.miCalcDiag.Checked = True Then
                    If gVoltage <> 0 Then
                        If Not IsNothing(gswDiag) Then
                            gswDiag.WriteLine(StrT & " " & DateString & " " & TimeString & " " & ltime & " Secs  " & Format4Places(gVoltage))
                        End If
                    End If
                End If
                sw = New StreamWriter(gstrFileName, False, System.Text.Encoding.GetEncoding(1252))
                Call WriteHeader(aSPCNum, sw, comment)
                ' Slots below gkDarkSPCNum are written with their reference column. Other slots
                ' write "0. " as the third column, so ReadFile still finds three columns.
                If aSPCNum < gkDarkSPCNum Then
                    For I = 0 To gSpectra(aSPCNum).NumPoints - 1
                        sw.Write(Format(gWaveArray(aSPCNum, I), "####.0 "))
                        sw.Write(Chr(9))
                        If gDataArray(aSPCNum, I) = 0.0 Then
                            sw.Write("0. ")
                        Else
                            If gProcessing Then
                                sw.Write(Format(gDataArray(aSPCNum, I), "#####.##### "))
                            Else
                                sw.Write(Format(gDataArray(aSPCNum, I), "#####.# "))
                            End If
                        End If
                        sw.Write(Chr(9))
                        If gRefArray(aSPCNum, I) = 0 Then
                            sw.WriteLine("0. ")
                        Else
                            sw.WriteLine(Format(gRefArray(aSPCNum, I), "#####.#"))
                        End If
                    Next I
                Else
                    For I = 0 To gSpectra(aSPCNum).NumPoints - 1
                        sw.Write(Format(gWaveArray(aSPCNum, I), "####.0 "))
                        sw.Write(Chr(9))
                        If gDataArray(aSPCNum, I) = 0.0 Then
                            sw.Write("0. ")
                        Else
                            If gProcessing Then
                                sw.Write(Format(gDataArray(aSPCNum, I), "#####.##### "))
                            Else
                                sw.Write(Format(gDataArray(aSPCNum, I), "#####.# "))
                            End If
                        End If
                        sw.Write(Chr(9))
                        sw.WriteLine("0. ")
                    Next I

                End If
                ' strSavedFileName is Static, so the last saved path is kept after the call
                ' returns.
                strSavedFileName = gstrFileName
                gMarkerToView = aSPCNum  'added to allow the curves to be shown

                ' Refreshing the chart redraws the curve selected by gMarkerToView.
                pbSpectraChart.Refresh()

            Catch ex As Exception
                Dim s As String = String.Format("SaveFile: error writing {0} err={1}", gstrFileName, ex.Message)
                Call DebugLogWriteLine(s, ETrace.eBreif)
                s = String.Format("Error saving file '{0}'. May be write protected or in use by another program.", gstrFileName)
                MsgBox(s, MsgBoxStyle.Exclamation, "UniSpec")
            Finally
                Try
                    If sw IsNot Nothing Then
                        sw.Close()
                    End If
                Catch ex As Exception
                    'ignore and exit
                End Try
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Copies the kinetic log file in gstrAppPath to a .dat file the user chooses, then starts the
    ''' log over. aSW is the caller's open writer for that log.
    ''' </summary>
    Public Sub SaveKineticData(ByRef aKineticFileName As String, ByRef aSW As StreamWriter)
        'flush the writer
        If Not IsNothing(aSW) Then
            ' Flushing first pushes buffered lines into the file, so the length check below sees
            ' them.
            aSW.Flush()
        End If
        'open and check file for data
        Dim fi As FileInfo = New FileInfo(gstrAppPath & "\" & aKineticFileName)
        ' A missing writer, a missing file or an empty file all count as no data, and no dialog is
        ' shown.
        If IsNothing(aSW) OrElse Not fi.Exists OrElse fi.Length = 0 Then
            Dim str As String = "No data to save. " & gstrAppPath & "\" & aKineticFileName & " does not exist or is empty."
            MsgBox(str, MsgBoxStyle.Exclamation, "UnisSpec")
        Else
            Dim SaveFileDialog1 As SaveFileDialog = New SaveFileDialog
            SaveFileDialog1.InitialDirectory = gstrDefaultDataPath
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.Filter = "Kinetic Files (*.dat)|*.dat"
            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            Else
                ' ".dat" is appended whenever the extension is anything else, so "run.txt" becomes
                ' "run.txt.dat".
                If Path.GetExtension(SaveFileDialog1.FileName) <> ".dat" Then
                    SaveFileDialog1.FileName = SaveFileDialog1.FileName & ".dat"
                End If
                Try
                    ' The writer is closed before the copy, which can't read a file held open
                    ' for writing. After a successful copy the file is recreated empty (append
                    ' False); after a failed one it is reopened for appending, so the kinetic file
                    ' goes on as it was. Because aSW is ByRef, the caller's variable receives the
                    ' new writer.
                    aSW.Close() 'close it
                    File.Copy(gstrAppPath & "\" & aKineticFileName, SaveFileDialog1.FileName, True)
                    aSW = New StreamWriter(gstrAppPath & "\" & aKineticFileName, False, System.Text.Encoding.GetEncoding(1252))
                Catch ex As Exception
                    aSW = New StreamWriter(gstrAppPath & "\" & aKineticFileName, True, System.Text.Encoding.GetEncoding(1252))
                    Dim s As String = String.Format("SaveKineticData: Error saving file: {0} err={1}", SaveFileDialog1.FileName, ex.Message)
                    Call DebugLogWriteLine(s, ETrace.eBreif)
                    s = String.Format("Error saving file '{0}'. May be write protected or in use by another program.", SaveFileDialog1.FileName)
                    MsgBox(s, MsgBoxStyle.Exclamation, "UniSpec")
                End Try
            End If
            ' Reached after a save attempt, but not after a cancelled dialog. Marker -1 is what
            ' this routine sets so the curve is shown on the refresh.
            gMarkerToView = -1 'added so curve will be shown
            pbSpectraChart.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Reads six numbers from a saved window entry: top, left, height, width, state and a maximised
    ''' flag. Only the state is applied to FormX, and the sixth number is returned. A missing number
    ''' reads as 0.
    ''' </summary>
    Public Function SetWindow(ByRef ItemValue As String, ByRef FormX As Form) As Int16

        Dim pos As Int16 = 1
        Dim top As Integer = CType(GetNextNumber(ItemValue, pos), Int32)
        Dim left As Integer = CType(GetNextNumber(ItemValue, pos), Int32)
        Dim height As Integer = CType(GetNextNumber(ItemValue, pos), Int32)
        Dim Width As Integer = CType(GetNextNumber(ItemValue, pos), Int32)
        Dim sState As Int16 = CType(GetNextNumber(ItemValue, pos), Int16)
        Dim Maximized As Int16 = CType(GetNextNumber(ItemValue, pos), Int16)
        ' Only Normal and Maximized are applied, and only when they differ from the current state.
        ' A saved Minimized state is not applied.
        If FormX.WindowState <> sState And (sState = FormWindowState.Normal Or sState = FormWindowState.Maximized) Then
            FormX.WindowState = sState
        End If

        Return Maximized

    End Function

    ''' <summary>
    ''' On OK, the chosen path goes into gSpectra(gnSPCNum).FileName, which is the field ReadFile
    ''' reads for that slot. On cancel it returns False and leaves the name unchanged.
    ''' </summary>
    Public Function ShowCMDDialog() As Boolean
        'This function brings up the file open dialog for selecting a UniSpec data file.
        Dim openFileDialog1 As New OpenFileDialog
        openFileDialog1.InitialDirectory = gstrDefaultDataPath
        openFileDialog1.FileName = gstrDefaultDataFilename
        openFileDialog1.Filter = "UniSpec Files (*.spu)|*.spu"
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            gSpectra(gnSPCNum).FileName = openFileDialog1.FileName
            ShowCMDDialog = True
        Else
            ShowCMDDialog = False
        End If
    End Function

    Public Sub SizeForm(ByRef FormX As Form, ByRef FormDimX As FormSizeType)

        ' Size and position are applied only when all four saved values are non-zero. A form whose
        ' top or left really is 0 therefore keeps its current bounds.
        If FormDimX.Top <> 0 And FormDimX.Left_Pos <> 0 And FormDimX.Height <> 0 And FormDimX.Width <> 0 Then
            FormX.Top = FormDimX.Top
            FormX.Left = FormDimX.Left_Pos
            Dim nWidth As Int16
            ' Width passes through an Int16 before it is assigned.
            nWidth = FormDimX.Width
            FormX.Height = FormDimX.Height
            FormX.Width = nWidth
        End If

    End Sub

    ''' <summary>
    ''' Only FormX is used: it is closed.
    ''' </summary>
    Public Sub SwitchForm(ByRef FormX As Form, ByRef FormY As Form)

        FormX.Close()

    End Sub

    ''' <summary>
    ''' Writes the ten header lines that ReadHeader expects, in the same order, each wrapped in
    ''' double quotes that the Parse routines trim off.
    ''' </summary>
    Public Sub WriteHeader(ByRef SPCNum As Int16, ByRef aSW As StreamWriter, ByRef astrComment As String)

        Dim I As Int16, MaxIndex As Int16
        Dim max As Single
        Dim min As Single

        Dim StrT As String
        Dim StrP As String
        Dim StrS As String
        Dim strMinX, strMaxX, st As String
        Dim MinIndex As Int16

        ' DateString returns month-day-year separated by hyphens. Overwriting characters 3 and 6
        ' turns the separators into slashes.
        StrT = DateString
        Mid$(StrT, 3, 1) = "/"
        Mid$(StrT, 6, 1) = "/"
        min = gDataArray(SPCNum, 0)
        max = gDataArray(SPCNum, 0)
        ' MaxIndex and MinIndex end as the positions of the largest and smallest data values. Both
        ' stay 0 when the first point is the extreme. With NumPoints 0 the loop does not run, and
        ' min and max are the value at position 0.
        For I = 0 To gSpectra(SPCNum).NumPoints - 1
            If gDataArray(SPCNum, I) > max Then
                max = gDataArray(SPCNum, I)
                MaxIndex = I
            Else
                If gDataArray(SPCNum, I) < min Then
                    min = gDataArray(SPCNum, I)
                    MinIndex = I
                End If
            End If
        Next I

        ' The unit is chosen from the second wavelength: below 5000 it is "nm", otherwise "-cm".
        ' ParseMinimum and ParseMaximum rely on the "m" in either unit.
        If gWaveArray(SPCNum, 1) < 5000 Then
            st = "nm"
        Else
            st = "-cm"
        End If
        ' Adding 0.05 and cutting the text one digit after the point rounds to one decimal. For
        ' example, 532.47 becomes " 532.52" and then " 532.5", followed by the unit.
        StrS = Str$(gWaveArray(SPCNum, MinIndex) + 0.05)
        strMinX = Left(StrS, InStr(StrS, ".") + 1) & st
        StrP = Str$(gWaveArray(SPCNum, MaxIndex) + 0.05)
        strMaxX = Left(StrP, InStr(StrP, ".") + 1) & st

        Try

            aSW.WriteLine("""File:       " & gSpectra(SPCNum).FileName & """")
            aSW.WriteLine("""Remarks:    SW=UniSpec Single Channel NETCF Version=1.2 Comment=" & astrComment & """")
            aSW.WriteLine("""Time:       " & Left(StrT, 10) & "  " & TimeString & """")
            ' The " -" between the two limits is the separator ParseLimits splits on.
            aSW.WriteLine("""Limits:    " & Str(gSpectra(SPCNum).MinX) & " -" & Str(gSpectra(SPCNum).MaxX) & """")
            aSW.WriteLine("""Environment:  BattV=" & gVoltage.ToString("#.##") & """")
            aSW.WriteLine("""Minimum:   " & strMinX & " " & Str(min) & """")
            aSW.WriteLine("""Maximum:   " & strMaxX & " " & Str(max) & """")
            ' The " ms" suffix is what ParseIntegration searches for.
            aSW.WriteLine("""Integration:" & Str(gSpectra(SPCNum).IntegrationTime) & " ms""")
            aSW.WriteLine("""Number Scans:" & Str(gNumToAverage) & """")
            aSW.WriteLine()
        Catch Ex As Exception
            ' A write failure is only logged, not rethrown, so the caller goes on to write the
            ' data rows.
            Call DebugLogWriteLine("Error writing INI header: " & Ex.ToString, ETrace.eBreif)
        End Try


    End Sub

    ''' <summary>
    ''' Rewrites the settings file in full with the keys ReadIni recognises. The bracketed section
    ''' lines contain no "=", so ReadIni skips them.
    ''' </summary>
    Public Sub WriteIni()
        Dim sw As StreamWriter = Nothing
        Dim I As Int16
        Try
            ' Checks for a trailing "\" so the path does not get a doubled separator.
            If Right(gstrAppPath, 1) = "\" Then
                sw = New StreamWriter(gstrAppPath & "Unispec.ini", False, System.Text.Encoding.GetEncoding(1252))
            Else
                sw = New StreamWriter(gstrAppPath & "\Unispec.ini", False, System.Text.Encoding.GetEncoding(1252))
            End If
            sw.WriteLine("[Windows]")
            sw.WriteLine()
            sw.WriteLine("[Index]")
            ' Number Of Bands must come before the band lines, because ReadIni's ReDim for that
            ' key clears the band arrays.
            sw.WriteLine("Number Of Bands=" & CleanInt(gIndexVal.NumBands))
            ' Bands are numbered from 1 in the file. With NumBands 0, no band lines are written.
            For I = 0 To gIndexVal.NumBands - 1
                sw.WriteLine("Band Start " & CleanInt(I + 1) & "=" & CleanSingle(gBandStartArray(I)))
                sw.WriteLine("Band End " & CleanInt(I + 1) & "=" & CleanSingle(gBandEndArray(I)))
            Next I
            sw.WriteLine("Ratio Use Average=" & CleanInt(gUseAverage(gkRatioIndex)))
            sw.WriteLine("NormDiff Use Average=" & CleanInt(gUseAverage(gkNormDiffIndex)))
            sw.WriteLine("Experimental Use Average=" & CleanInt(gUseAverage(gkExperimentalIndex)))
            sw.WriteLine("Ratio Numerator=" & CleanInt(gIndexVal.RatioNumerator))
            sw.WriteLine("Ratio Denomintor=" & CleanInt(gIndexVal.RatioDenominator))
            sw.WriteLine("Norm. Diff. X=" & CleanInt(gIndexVal.NormDiffX))
            sw.WriteLine("Norm. Diff. Y=" & CleanInt(gIndexVal.NormDiffY))
            sw.WriteLine("Exp. Band 1=" & CleanInt(gIndexVal.Band1))
            sw.WriteLine("Exp. Band 2=" & CleanInt(gIndexVal.Band2))
            sw.WriteLine("Exp. Band 3=" & CleanInt(gIndexVal.Band3))
            sw.WriteLine("Exp. Band 4=" & CleanInt(gIndexVal.Band4))
            sw.WriteLine("Exp. Op 1=" & CleanInt(gIndexVal.Op1))
            sw.WriteLine("Exp. Op 2=" & CleanInt(gIndexVal.Op2))
            sw.WriteLine("Exp. Op 3=" & CleanInt(gIndexVal.Op3))
            sw.WriteLine("Derivative=" & CleanInt(gIndexVal.Derivative))
            sw.WriteLine("Integral=" & CleanInt(gIndexVal.Integral))
            sw.WriteLine("Average=" & CleanInt(gIndexVal.Average))
            ' Menu states are written as -1 or 0 through CleanInt.
            sw.WriteLine("Time Stamp Active=" & CleanInt(MDIForm1.DefInstance.miViewTS.Checked))
            sw.WriteLine("Ratio Active=" & CleanInt(MDIForm1.DefInstance.miCalcRatio.Checked))
            sw.WriteLine("Norm Diff Active=" & CleanInt(MDIForm1.DefInstance.miCalcNDI.Checked))
            sw.WriteLine("Experimental Active=" & CleanInt(MDIForm1.DefInstance.miCalcExper.Checked))
            sw.WriteLine("Derivative Active=" & CleanInt(MDIForm1.DefInstance.miCalcDeriv.Checked))
            sw.WriteLine("Integral Active=" & CleanInt(MDIForm1.DefInstance.miCalcIntegral.Checked))
            sw.WriteLine("Average Active=" & CleanInt(MDIForm1.DefInstance.miCalcAverage.Checked))
            sw.WriteLine("Diagnostics Active=" & CleanInt(MDIForm1.DefInstance.miCalcDiag.Checked))
            sw.WriteLine()
            sw.WriteLine("[Acquisition]")
            ' The eight values are separated by spaces, so ReadIni can read them back in order
            ' with GetNextNumber.
            sw.WriteLine("Auto Scale On=" & CleanInt(gAutoScaleOnArray(0)) & " " & _
                          CleanInt(gAutoScaleOnArray(1)) & " " & _
                          CleanInt(gAutoScaleOnArray(2)) & " " & _
                          CleanInt(gAutoScaleOnArray(3)) & " " & _
                          CleanInt(gAutoScaleOnArray(4)) & " " & _
                          CleanInt(gAutoScaleOnArray(5)) & " " & _
                          CleanInt(gAutoScaleOnArray(6)) & " " & _
                          CleanInt(gAutoScaleOnArray(7)))
            sw.WriteLine("Min Grid Value=" & CleanSingle(gManScaleMinYArray(0)) & " " & _
                          CleanSingle(gManScaleMinYArray(1)) & " " & _
                          CleanSingle(gManScaleMinYArray(2)) & " " & _
                          CleanSingle(gManScaleMinYArray(3)) & " " & _
                          CleanSingle(gManScaleMinYArray(4)) & " " & _
                          CleanSingle(gManScaleMinYArray(5)) & " " & _
                          CleanSingle(gManScaleMinYArray(6)) & " " & _
                          CleanSingle(gManScaleMinYArray(7)))
            sw.WriteLine("Max Grid Value=" & CleanSingle(gManScaleMaxYArray(0)) & " " & _
                          CleanSingle(gManScaleMaxYArray(1)) & " " & _
                          CleanSingle(gManScaleMaxYArray(2)) & " " & _
                          CleanSingle(gManScaleMaxYArray(3)) & " " & _
                          CleanSingle(gManScaleMaxYArray(4)) & " " & _
                          CleanSingle(gManScaleMaxYArray(5)) & " " & _
                          CleanSingle(gManScaleMaxYArray(6)) & " " & _
                          CleanSingle(gManScaleMaxYArray(7)))
            sw.WriteLine("Integration Time=" & LTrim(Str(gIntegTime)))
            sw.WriteLine("Number to Average=" & CleanInt(gNumToAverage))
            sw.WriteLine("View Reflectance=" & CleanInt(gViewReflectanceOn))
            sw.WriteLine("Dark Correction=" & CleanInt(gDarkCorrectionOn))
            sw.WriteLine("Reference On=" & gReferenceFileOn)
            sw.WriteLine("Reference File Name=" & gstrReferenceFileName)
            sw.WriteLine("Default Path=" & gstrDefaultDataPath)
            Dim numPath As Int16 = gPathArrayList.Count
            If numPath > 0 Then
                ' At most five extra paths are written, as Default Path1 to Default Path5, which
                ' are the five keys ReadIni accepts.
                If numPath > 5 Then numPath = 5
                For I = 1 To numPath
                    sw.WriteLine("Default Path" & I & "=" & gPathArrayList(I - 1))
                Next I
            End If

            sw.WriteLine("Cal Coeff A=" & CleanDouble(gCoeffA))
            sw.WriteLine("Cal Coeff B=" & CleanDouble(gCoeffB))
            sw.WriteLine("Cal Coeff C=" & CleanDouble(gCoeffC))
            sw.WriteLine("Auto Scan Delay=" & CleanSingle(gAutoScanDelay))
            ' Always written as 0, so autosave starts switched off in the next session.
            sw.WriteLine("Auto Save On=" & CleanInt(False))
            sw.WriteLine("User Supplied Name=" & CleanInt(gUserSuppliedName))
            sw.WriteLine("Auto Save Name=" & gAutoSaveNamePrefix)
            sw.WriteLine("Beep On=" & CleanInt(gBeepOn))
            sw.WriteLine("Serialport=" & CleanInt(gnPort))
            ' The key is written only when a positive value is set.
            If gMaxComPort > 0 Then
                sw.WriteLine("MaxComPort=" & CleanInt(gMaxComPort))
            End If
            sw.WriteLine()
            sw.WriteLine("[Colors]")
            sw.WriteLine("Text Color=" & gColorOf.Text)
            sw.WriteLine("Chart Color=" & gColorOf.CHART_Lines)
            sw.WriteLine("Curve Color=" & gColorOf.Curve)
            sw.WriteLine()
            sw.WriteLine("[Debug]")
            sw.WriteLine("DebugLog Level=" & gDebugLogLevel)
            sw.WriteLine("DebugLog Overwrite=" & gnDebugLogOverwrite)
        Catch e As Exception
            ' Err holds the exception caught here, so its description is the failure's message.
            Dim msg As String = String.Format("Error writing ini file. Err={0}", Err.Description)
            MsgBox(msg, MsgBoxStyle.Exclamation, "UniSpec")
            Call DebugLogWriteLine(msg, ETrace.eBreif)
            Exit Sub
        Finally
            Try
                ' Closing the writer flushes it. This runs after both success and the error exit.
                If sw IsNot Nothing Then
                    sw.Close()
                End If
            Catch ex As Exception
                'ignore it
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Writes aMsg only when the log writer is open and aLevel is at or below gDebugLogLevel. A
    ''' message with no level uses eNone. The Static flag is set on the first write failure and then
    ''' silences this routine for the rest of the session. Each line is flushed at once so it
    ''' reaches the file.
    ''' </summary>
    Public Sub DebugLogWriteLine(ByVal aMsg As String, Optional ByVal aLevel As ETrace = ETrace.eNone)
        Static bLogFailed As Boolean = False
        If Not bLogFailed Then
            Try
                If Not IsNothing(gswDebugLog) AndAlso aLevel <= gDebugLogLevel Then
                    gswDebugLog.WriteLine(aMsg)
                    gswDebugLog.Flush()
                End If
            Catch ex As Exception
                'stop logging after a failure
                bLogFailed = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Like DebugLogWriteLine, but prefixes each message with the current date and time and, in
    ''' parentheses, the milliseconds since gStartTickCount. It has its own Static failure flag, so
    ''' a failure in one routine does not stop the other.
    ''' </summary>
    Public Sub DebugLogWriteLineTS(ByVal aMsg As String, Optional ByVal aLevel As ETrace = ETrace.eNone)
        Dim strMsg As String, strTime As String
        Dim elapsed As Integer = System.Environment.TickCount - gStartTickCount
        Static bLogFailed As Boolean = False
        If Not bLogFailed Then
            Try
                If Not IsNothing(gswDebugLog) AndAlso aLevel <= gDebugLogLevel Then
                    strTime = Format(Now, "yyyy/MM/dd HH:mm:ss")
                    strMsg = String.Format("{0}({1})  {2}", strTime, elapsed, aMsg)
                    gswDebugLog.WriteLine(strMsg)
                    gswDebugLog.Flush()
                End If
            Catch ex As Exception
                'stop logging after a failure
                bLogFailed = True
            End Try
        End If
    End Sub

 End Module
