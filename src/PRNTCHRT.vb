''' <summary>
''' Lays out one printed spectrum chart and maps the data onto it. PrinterShowSpectra sizes the
''' chart from gPrinterScale, then calls PrinterDrawGrid, PrinterDrawScale and
''' PrinterDrawDataOnChart in that order. The order matters: PrinterDrawGrid stores the grid edges
''' in the gSpectra records, PrinterDrawScale derives gGridWidth from those edges, and
''' PrinterDrawDataOnChart divides gGridWidth among the visible points. PrinterLabelYAxis recomputes
''' the horizontal gridline positions for the marked spectrum and passes each level through
''' WriteNumber to PrinterPlace4, which chooses a numeric format by magnitude. Module fields hold
''' the chart geometry, and shared globals such as gGridWidth, gGridHeight, gLowerEle, gUpperEle and
''' gMarkerToView carry values between the calls.
''' </summary>
Module PRNTCHRT
    ''' <summary>
    ''' Chart position and size as fractions of the page; PrinterShowSpectra computes them from
    ''' gPrinterScale.
    ''' </summary>
    Private ChartXPosPct As Single
    Private ChartYPosPct As Single
    Private ChartWidthPct As Single
    Private ChartHeightPct As Single
    ''' <summary>
    ''' Chart geometry in printer units; PrinterDrawGrid and PrinterShowSpectra use it to choose
    ''' ChartSize.
    ''' </summary>
    Private ChartXPos As Short
    Private ChartYPos As Short
    Private ChartWidth As Short
    Private ChartHeight As Short
    ''' <summary>
    ''' Vertical positions of the 80/60/40/20 percent gridlines, measured down from UpperGridPos.
    ''' For example, with UpperGridPos 1000 and LowerGridPos 3000, gGridHeight is 2000, so
    ''' EightyPctPos is 1400 and TwentyPctPos is 2600.
    ''' </summary>
    Private EightyPctPos As Short
    Private SixtyPctPos As Short
    Private FourtyPctPos As Short
    Private TwentyPctPos As Short
    ''' <summary>
    ''' Finds which points of one spectrum fall inside the X window and how far apart they sit
    ''' horizontally. It needs the gGridWidth that PrinterDrawScale sets, so it must run after that
    ''' call.
    ''' </summary>
    Public Sub PrinterDrawDataOnChart(ByRef SPCNum As Short)
        Dim PtRange As Short
        Dim EndPt As Short
        Dim XOffSet As Short
        Dim YMinOffSet As Single
        Dim YMaxScale As Single
        Dim sngWaveToPixelFact As Single
        Dim PointIdx As Short
        Dim StartPt As Short
        Dim PixelPerPt As Single
        Dim sngRXAxisLblPos As Single
        Dim sngPointShift As Single
        Dim MinXval As Single
        Dim MaxXval As Single
        Dim sngDataRange As Single

        ' The NumPoints check keeps an empty spectrum from causing a division by zero.
        If [GLOBAL].gSpectra(SPCNum).NumPoints > 0 Then PixelPerPt = YMaxScale / [GLOBAL].gSpectra(SPCNum).NumPoints

        ' Only spectra numbered below gkDarkSPCNum use the zoom range; all others use their own
        ' MinX and MaxX.
        If [GLOBAL].gZoomOn And (SPCNum < [GLOBAL].gkDarkSPCNum) Then
            MaxXval = [GLOBAL].gHighWavelength
            MinXval = [GLOBAL].gLowWavelength
        Else
            MinXval = [GLOBAL].gSpectra(SPCNum).MinX
            MaxXval = [GLOBAL].gSpectra(SPCNum).MaxX
        End If
        ' A MaxX of 0 counts as unset, and the last stored wavelength takes its place.
        If MaxXval = 0 Then MaxXval = [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gSpectra(SPCNum).NumPoints - 1)
        sngDataRange = MaxXval - MinXval
        XOffSet = [GLOBAL].gSpectra(SPCNum).LeftGridPos + YMinOffSet
        StartPt = 0
        ' Walks up from index 0 to the first wavelength at or above MinXval. This relies on
        ' gWaveArray rising and on MinXval not lying above the last point.
        Do While [GLOBAL].gWaveArray(SPCNum, StartPt) < MinXval
            StartPt = StartPt + 1
        Loop
        EndPt = [GLOBAL].gSpectra(SPCNum).NumPoints - 1
        ' Walks down from the last index to the last wavelength at or below MaxXval.
        Do While MaxXval < [GLOBAL].gWaveArray(SPCNum, EndPt)
            EndPt = EndPt - 1
        Loop
        PtRange = EndPt - StartPt
        ' A window with a single point would otherwise divide by zero on the next line.
        If PtRange = 0 Then PtRange = 1
        ' For example, with gGridWidth 6000, StartPt 100 and EndPt 400, there are 20 units per
        ' point. The start offset is then 2000, so the shift places point StartPt at XOffSet and
        ' point i at i*20 plus the shift.
        sngWaveToPixelFact = [GLOBAL].gGridWidth / PtRange
        sngRXAxisLblPos = StartPt * sngWaveToPixelFact
        sngPointShift = XOffSet - sngRXAxisLblPos
        If SPCNum > [GLOBAL].gkMaxNumOverlays Then
        ElseIf [GLOBAL].gOLShown Then
            If (SPCNum <> 6) Then
            End If
        End If
        For PointIdx = StartPt To EndPt
        Next PointIdx
    End Sub
    ''' <summary>
    ''' Chooses a chart size, builds the title text, and writes the grid edges into the affected
    ''' spectrum records. It then derives gGridHeight and the gridline positions, and names the
    ''' printed title for derived spectra.
    ''' </summary>
    Public Sub PrinterDrawGrid(ByRef SPCNum As Short)
        Dim TitleLines As Short
        Dim GridLeft As Short
        Dim GridRight As Short
        Dim GridTop As Short
        Dim GridBottom As Short
        Dim i As Short
        Dim ChartSize As Short
        Dim TextYPos As Short
        Dim XAxisLabel As String
        Dim strDisplaMode As String
        Dim strUnit As String
        Dim strTitle As String

        ' ChartSize is the smaller of the width and 2.75 times the height. For example, height
        ' 2000 and width 7000 give 5500.
        If ChartHeight * 2.75 < ChartWidth Then
            ChartSize = ChartHeight * 2.75
        Else
            ChartSize = ChartWidth
        End If
        ' Errors are ignored only in this size-dependent section; normal handling resumes after
        ' the size bands.
        On Error Resume Next
        If (ChartSize > 5000) Then
        End If
        ' The bands are tested from the top down and the first match wins, so 5500 lands in the
        ' >5000 band.
        Select Case ChartSize
            Case Is > 6500
            Case Is > 5750
            Case Is > 5000
            Case Is > 3750
            Case Is > 3250
            Case Is > 2250
            Case Is > 2000
            Case Is > 1850
            Case Is > 800
            Case Else
        End Select
        If (ChartSize > 5000) Then
        End If
        On Error GoTo 0
        ' Mid as a statement replaces one character in place without changing the length of
        ' strTitle. Here it puts a colon at position Len(strUnit)-1.
        If (strUnit = strDisplaMode) And (strDisplaMode <> "") Then
            Mid(strTitle, Len(strUnit) - 1, 1) = ":"
        ElseIf strUnit <> "" Or strTitle <> "" Then
            strTitle = "File: " & strTitle
        End If
        TitleLines = 0
        ' The experimental spectrum shares its grid with the normalized difference record so both
        ' use the same box. Records above gkMaxNumOverlays get their own grid. Any other call
        ' gives every overlay 0..gkMaxNumOverlays the same edges so the overlays line up.
        If SPCNum = [GLOBAL].gkExperimentalSPCNum Then
            [GLOBAL].gSpectra([GLOBAL].gkNormDiffSPCNum).LeftGridPos = GridLeft
            [GLOBAL].gSpectra([GLOBAL].gkNormDiffSPCNum).RightGridPos = GridRight
            [GLOBAL].gSpectra([GLOBAL].gkNormDiffSPCNum).UpperGridPos = GridTop
            [GLOBAL].gSpectra([GLOBAL].gkNormDiffSPCNum).LowerGridPos = GridBottom
            [GLOBAL].gSpectra([GLOBAL].gkExperimentalSPCNum).LeftGridPos = GridLeft
            [GLOBAL].gSpectra([GLOBAL].gkExperimentalSPCNum).RightGridPos = GridRight
            [GLOBAL].gSpectra([GLOBAL].gkExperimentalSPCNum).UpperGridPos = GridTop
            [GLOBAL].gSpectra([GLOBAL].gkExperimentalSPCNum).LowerGridPos = GridBottom
        ElseIf SPCNum > [GLOBAL].gkMaxNumOverlays Then
            [GLOBAL].gSpectra(SPCNum).LeftGridPos = GridLeft
            [GLOBAL].gSpectra(SPCNum).RightGridPos = GridRight
            [GLOBAL].gSpectra(SPCNum).UpperGridPos = GridTop
            [GLOBAL].gSpectra(SPCNum).LowerGridPos = GridBottom
        Else
            For i = 0 To [GLOBAL].gkMaxNumOverlays
                [GLOBAL].gSpectra(i).LeftGridPos = GridLeft
                [GLOBAL].gSpectra(i).RightGridPos = GridRight
                [GLOBAL].gSpectra(i).UpperGridPos = GridTop
                [GLOBAL].gSpectra(i).LowerGridPos = GridBottom
            Next i
        End If
        ' Each branch above has just written SPCNum's own record, so this height reflects the new
        ' edges.
        [GLOBAL].gGridHeight = [GLOBAL].gSpectra(SPCNum).LowerGridPos - [GLOBAL].gSpectra(SPCNum).UpperGridPos
        EightyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.19999999F
        SixtyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.39999998F
        FourtyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.6F
        TwentyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.8F
        If SPCNum = [GLOBAL].gkRefSPCNum Then
            If [GLOBAL].gDarkCorrectionOn Then

            End If
        End If
        If SPCNum < [GLOBAL].gkDarkSPCNum Then
            If Not [GLOBAL].gProcessing Then
                If [GLOBAL].gViewReflectanceOn Then
                    If [GLOBAL].gViewAbsorbanceOn Then
                        If [GLOBAL].gDarkCorrectionOn Then

                        End If
                    ElseIf [GLOBAL].gDarkCorrectionOn Then

                    End If
                ElseIf [GLOBAL].gDarkCorrectionOn Then

                End If
            Else
                ' The label follows the type of spectrum 2; any type other than reflectance or raw
                ' is labelled "(Reference)".
                Select Case [GLOBAL].gSpectra(2).SpectraType
                    Case [GLOBAL].gkReflectanceSpectra
                        XAxisLabel = "(Reflectance)"
                    Case [GLOBAL].gkRawSpectra
                        XAxisLabel = "(Raw Data)"
                    Case Else
                        XAxisLabel = "(Reference)"
                End Select
                Select Case [GLOBAL].gMathOp
                    Case [GLOBAL].EUniSpecMath.eAdd
                    Case [GLOBAL].EUniSpecMath.eSubtract
                    Case [GLOBAL].EUniSpecMath.eMultiply
                    Case [GLOBAL].EUniSpecMath.eDivide
                    Case [GLOBAL].EUniSpecMath.eTransform
                    Case [GLOBAL].EUniSpecMath.eAverage
                    Case [GLOBAL].EUniSpecMath.eDeriv
                End Select
            End If
            ' Places the text 100 units above the chart bottom, raised by 2 for each title line.
            TextYPos = ChartYPos + ChartHeight - 2 * TitleLines - 100
            If [GLOBAL].gSpectra(SPCNum).IntegrationTime > 0 Then

            End If
            ' Outside processing, an empty title falls back to gstrNameOnly when auto-save is on.
            If ((strTitle = "") And (Not [GLOBAL].gProcessing)) Then
                If ([GLOBAL].gAutoSaveOn And (strTitle = "")) Then
                    strTitle = [GLOBAL].gstrNameOnly
                End If
                If strTitle <> "" Then

                End If
            End If
        End If
        ' Only the listed derived spectra set gPrintedTitle; for any other SPCNum it keeps its
        ' previous value.
        Select Case SPCNum
            Case [GLOBAL].gkRatioSPCNum
                [GLOBAL].gPrintedTitle = "Ratio"
            Case [GLOBAL].gkNormDiffSPCNum
                [GLOBAL].gPrintedTitle = "Normalized Difference"
            Case [GLOBAL].gkExperimentalSPCNum
                [GLOBAL].gPrintedTitle = "Experimental"
            Case [GLOBAL].gkDerivativeSPCNum
                [GLOBAL].gPrintedTitle = "Derivative"
            Case [GLOBAL].gkIntegralSPCNum
                [GLOBAL].gPrintedTitle = "Integral"
            Case [GLOBAL].gkAverageSPCNum
                [GLOBAL].gPrintedTitle = "Average per bin"
            Case [GLOBAL].gkDiagnosticsSPCNum
                [GLOBAL].gPrintedTitle = "Diagnostics"
        End Select
    End Sub
    ''' <summary>
    ''' Sets gGridWidth, finds the element range gLowerEle..gUpperEle inside the X window, and steps
    ''' through the tick values from FindInterval. For each tick it interpolates a horizontal
    ''' position between the neighbouring points. On return the caller's XXAxisLabel is empty.
    ''' </summary>
    Public Sub PrinterDrawScale(ByRef SPCNum As Short, ByRef XXAxisLabel As String)
        Dim MinPoint As Integer
        Dim Fraction As Single
        Dim EleRange As Short
        Dim CharWidth As Single
        Dim PointCt As Short
        Dim NumTics As Integer
        Dim CurTic As Integer
        Dim StartOffset As Short
        Dim TicSpacing As Single
        Dim AddTic As Integer
        Dim LblWidth As Short
        Dim TicLabel As String
        Dim MinXval As Single
        Dim MaxXval As Single
        Dim DataRange As Single
        If [GLOBAL].gZoomOn And (SPCNum < [GLOBAL].gkDarkSPCNum) Then
            MaxXval = [GLOBAL].gHighWavelength
            MinXval = [GLOBAL].gLowWavelength
        Else
            MinXval = [GLOBAL].gSpectra(SPCNum).MinX
            MaxXval = [GLOBAL].gSpectra(SPCNum).MaxX
        End If
        [GLOBAL].gGridWidth = [GLOBAL].gSpectra(SPCNum).RightGridPos - [GLOBAL].gSpectra(SPCNum).LeftGridPos
        ' The later estimates divide by the span between the first and last wavelengths, so fewer
        ' than two points ends the routine here, after gGridWidth is set.
        If [GLOBAL].gSpectra(SPCNum).NumPoints < 2 Then Exit Sub
        If MaxXval = 0 Then MaxXval = [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gSpectra(SPCNum).NumPoints - 1)
        DataRange = MaxXval - MinXval
        ' A zero range becomes 10 so FindInterval gets a positive span.
        If DataRange = 0 Then DataRange = 10
        If [GLOBAL].gWaveArray(SPCNum, 0) <> MinXval Then
            ' Estimates the index by linear proportion, then corrects it. For example, wavelengths
            ' 400..900 over 1000 points with MinXval 500 give (100/500)*1000 = 200. If that
            ' overshoots, the search restarts at 1 and steps up until it reaches MinXval.
            [GLOBAL].gLowerEle = (MinXval - [GLOBAL].gWaveArray(SPCNum, 0)) / ([GLOBAL].gWaveArray(SPCNum, [GLOBAL].gSpectra(SPCNum).NumPoints - 1) - [GLOBAL].gWaveArray(SPCNum, 0)) * [GLOBAL].gSpectra(SPCNum).NumPoints
            If [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gLowerEle) > MinXval Then [GLOBAL].gLowerEle = 1
            Do While [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gLowerEle) < MinXval
                [GLOBAL].gLowerEle = [GLOBAL].gLowerEle + 1
            Loop
        Else
            [GLOBAL].gLowerEle = 0
        End If
        If [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gSpectra(SPCNum).NumPoints - 1) <> MaxXval Then
            ' This proportion measures the distance from the top end. If the wavelength at that
            ' index already exceeds MaxXval, the climb restarts from gLowerEle.
            [GLOBAL].gUpperEle = ([GLOBAL].gWaveArray(SPCNum, [GLOBAL].gSpectra(SPCNum).NumPoints - 1) - MaxXval) / ([GLOBAL].gWaveArray(SPCNum, [GLOBAL].gSpectra(SPCNum).NumPoints - 1) - [GLOBAL].gWaveArray(SPCNum, 0)) * [GLOBAL].gSpectra(SPCNum).NumPoints
            If [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gUpperEle) > MaxXval Then [GLOBAL].gUpperEle = [GLOBAL].gLowerEle
            ' The 0.4 tolerance lets a point just below MaxXval end the climb.
            Do While [GLOBAL].gWaveArray(SPCNum, [GLOBAL].gUpperEle) < MaxXval - 0.4
                [GLOBAL].gUpperEle = [GLOBAL].gUpperEle + 1
            Loop
        Else
            [GLOBAL].gUpperEle = [GLOBAL].gSpectra(SPCNum).NumPoints - 1
        End If
        EleRange = [GLOBAL].gUpperEle - [GLOBAL].gLowerEle
        ' DataRange is capped at 100000 before it is passed to FindInterval.
        If DataRange > 100000 Then DataRange = 100000
        TicSpacing = FindInterval(DataRange)
        ' For example, with MaxXval 850 and a spacing of 100, NumTics is 9. If the first visible
        ' point is 500, CurTic starts at 6 and drops to 5 because 500 is an exact multiple, so
        ' ticks fall at 500 to 800.
        NumTics = Int(MaxXval / TicSpacing) + 1
        PointCt = 0
        Do While [GLOBAL].gWaveArray(SPCNum, PointCt) < MinXval
            PointCt = PointCt + 1
        Loop
        CurTic = Int([GLOBAL].gWaveArray(SPCNum, PointCt) / TicSpacing) + 1
        If EleRange = 0 Then EleRange = 1
        ' StartOffset is the position of index gLowerEle-1, so tick positions are measured from
        ' the start of the window.
        StartOffset = ([GLOBAL].gLowerEle - 1) / EleRange * [GLOBAL].gGridWidth
        If [GLOBAL].gWaveArray(SPCNum, PointCt) = (CurTic - 1) * TicSpacing Then CurTic = CurTic - 1
        Do While CurTic < NumTics
            MinPoint = CurTic * TicSpacing
            ' A coarse search in steps of 40. Near the end it backs off 39 and walks one point at
            ' a time so it stays inside the array.
            Do While ([GLOBAL].gWaveArray(SPCNum, PointCt) < MinPoint) And (PointCt < [GLOBAL].gSpectra(SPCNum).NumPoints - 1)
                PointCt = PointCt + 40
                If PointCt > [GLOBAL].gSpectra(SPCNum).NumPoints - 1 Then
                    PointCt = PointCt - 39
                    Do While ([GLOBAL].gWaveArray(SPCNum, PointCt) < MinPoint) And (PointCt < [GLOBAL].gSpectra(SPCNum).NumPoints - 1)
                        PointCt = PointCt + 1
                    Loop
                End If
            Loop
            ' Steps back by 7 while past the tick, then forward one at a time. This leaves PointCt
            ' at the first point no more than 0.3 below MinPoint.
            Do While ([GLOBAL].gWaveArray(SPCNum, PointCt) > MinPoint) And (PointCt > 7)
                PointCt = PointCt - 7
            Loop
            Do While ([GLOBAL].gWaveArray(SPCNum, PointCt) < MinPoint - 0.3) And (PointCt < [GLOBAL].gSpectra(SPCNum).NumPoints - 1)
                PointCt = PointCt + 1
            Loop
            If PointCt <> 0 Then
                ' Fraction is how far the tick lies back toward the previous point, in units of
                ' one point spacing. For example, points 499.4 and 500.4 with a tick at 500 give
                ' 0.4.
                Fraction = ([GLOBAL].gWaveArray(SPCNum, PointCt) - MinPoint) / ([GLOBAL].gWaveArray(SPCNum, PointCt) - [GLOBAL].gWaveArray(SPCNum, PointCt - 1))
            Else
                Fraction = 0
            End If
            ' For example, with gLowerEle 200, EleRange 600 and gGridWidth 6000, StartOffset is
            ' 1990. A tick at index 300 with Fraction 0 then lands at LeftGridPos + 2990 - 1990 +
            ' 1 = LeftGridPos + 1001.
            AddTic = (PointCt - 1 - Fraction) / EleRange * [GLOBAL].gGridWidth + [GLOBAL].gSpectra(SPCNum).LeftGridPos - StartOffset + 1
            ' Ticks stop once one passes the right grid edge.
            If AddTic > [GLOBAL].gSpectra(SPCNum).RightGridPos Then Exit Do
            ' Labels are prepared when the time-stamp view is checked with gStampTime at -1, or
            ' for spectra below gkRatioSPCNum.
            If (MDIForm1.DefInstance.miViewTS.Checked And ([GLOBAL].gStampTime = -1)) Or SPCNum < [GLOBAL].gkRatioSPCNum Then
                LblWidth = Int(Len(Str(Int([GLOBAL].gWaveArray(SPCNum, PointCt)))) * CharWidth)
                TicLabel = LTrim(Str(MinPoint))
            End If
            CurTic = CurTic + 1
        Loop
        If XXAxisLabel = "" Then
            ' A second wavelength below 3000 is treated as nm; anything else as cm-1.
            If [GLOBAL].gWaveArray(SPCNum, 1) < 3000 Then
                XXAxisLabel = "Wavelength (nm)"
            Else
                XXAxisLabel = "cm-1"
            End If
        End If
        XXAxisLabel = ""
    End Sub
    ''' <summary>
    ''' Recomputes the gridline positions from this spectrum's own record. It then writes six values
    ''' from GridMaxY down to GridMinY in 20 percent steps; for example, 0 to 2 gives 2, 1.6, 1.2,
    ''' 0.8, 0.4 and 0.
    ''' </summary>
    Public Sub PrinterLabelYAxis(ByRef SPCNum As Short)
        Dim MinY As Single
        Dim MaxY As Single
        Dim YValue As Single
        MinY = [GLOBAL].gSpectra(SPCNum).GridMinY
        MaxY = [GLOBAL].gSpectra(SPCNum).GridMaxY
        [GLOBAL].gGridHeight = [GLOBAL].gSpectra(SPCNum).LowerGridPos - [GLOBAL].gSpectra(SPCNum).UpperGridPos
        EightyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.19999999F
        SixtyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.39999998F
        FourtyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.6F
        TwentyPctPos = [GLOBAL].gSpectra(SPCNum).UpperGridPos + [GLOBAL].gGridHeight * 0.8F
        YValue = MaxY
        WriteNumber(YValue, MaxY, MinY)
        YValue = MinY + (MaxY - MinY) * 0.8
        WriteNumber(YValue, MaxY, MinY)
        YValue = MinY + (MaxY - MinY) * 0.6
        WriteNumber(YValue, MaxY, MinY)
        YValue = MinY + (MaxY - MinY) * 0.4
        WriteNumber(YValue, MaxY, MinY)
        YValue = MinY + (MaxY - MinY) * 0.2
        WriteNumber(YValue, MaxY, MinY)
        YValue = MinY
        WriteNumber(YValue, MaxY, MinY)

    End Sub
    ''' <summary>
    ''' Takes Object parameters, so comparisons are late-bound. Valu is converted to Single when it
    ''' is handed to PrinterPlace4.
    ''' </summary>
    Public Sub WriteNumber(ByVal Valu As Object, ByVal GridMaxY As Object, ByVal GridMinY As Object)
        Dim strLabel As String
        Dim SkipFlag As Short
        If (Valu <> 0) And SkipFlag Then Exit Sub
        PrinterPlace4(Valu, strLabel)

    End Sub
    ''' <summary>
    ''' Chooses a Format pattern by magnitude and works out a padding width of 10 minus the pattern
    ''' length.
    ''' </summary>
    Public Sub PrinterPlace4(ByRef InNum As Single, ByRef InNumUnits As String)
        Dim strNum As String
        Dim si As Short
        Dim strPattern As String
        Dim strUnits As String
        ' si is still 0 here, so any non-empty units text is cut to its first 9 characters.
        If Len(InNumUnits) > si Then
            strUnits = Left(InNumUnits, 9)
        Else
            strUnits = InNumUnits
        End If
        ' The bands are tested from the top down. An exact 0 gets fixed text, 1234 gets " #####",
        ' 0.05 gets "#.#####", and negatives fall through to scientific notation.
        Select Case InNum
            Case 0
                strPattern = "   0.0 "
            Case Is >= 100000
                strPattern = "#.##E+00"
            Case Is >= 1000
                strPattern = " #####"
            Case Is >= 100
                strPattern = "  ###.#"
            Case Is >= 10
                strPattern = "  ##.##"
            Case Is >= 1
                strPattern = "  #.###"
            Case Is >= 0.1F
                strPattern = " #.####"
            Case Is >= 0.001F
                strPattern = "#.#####"
            Case Else
                strPattern = "#.##E+00"
        End Select
        strNum = InNum
        ' For example, "  ###.#" gives padding 3 and "#.##E+00" gives 2. " #####" gives 4, which
        ' drops to 1 when the units are " cm-1".
        If (10 - Len(strPattern)) > 0 Then
            si = 10 - Len(strPattern)
            If (strUnits = " cm-1") And (si >= 4) Then si = si - 3
        End If
    End Sub
    ''' <summary>
    ''' Entry point for printing one chart. At scale 100 the chart is 0.8 of the page wide and 0.4
    ''' high, centred at X 0.1 and placed at Y 0.035; at scale 50 it is 0.4 by 0.2 at X 0.3.
    ''' </summary>
    Public Sub PrinterShowSpectra(ByRef SPCNum As Short, ByRef XAxisLabel As String, ByRef PageNum As Short)
        Dim j As Short
        Dim MinSPCNum As Short
        Dim ChartSize As Short
        ChartWidthPct = 0.8F * [GLOBAL].gPrinterScale / 100.0F
        ChartHeightPct = 0.4F * [GLOBAL].gPrinterScale / 100.0F
        ChartXPosPct = 0.5 - ChartWidthPct / 2.0F
        ChartYPosPct = 0.035F
        ' Real division equals integer division only when PageNum is even.
        If (PageNum / 2) = (PageNum \ 2) Then
        End If
        If ChartHeight * 2.75 < ChartWidth Then
            ChartSize = ChartHeight * 2.75
        Else
            ChartSize = ChartWidth
        End If
        On Error Resume Next
        If (ChartSize > 5000) Then
        End If
        On Error GoTo 0
        If SPCNum < [GLOBAL].gkDarkSPCNum Then [GLOBAL].gMdiform1StartSPCNum = [GLOBAL].gStartSPCNum
        ' A gMarkerToView of -1 means none is chosen, so it defaults to SPCNum. It is reset to -1
        ' at the end and on the empty exit, so each call starts fresh unless the caller sets it.
        If [GLOBAL].gMarkerToView = -1 Then
            [GLOBAL].gMarkerToView = SPCNum
        End If
        If [GLOBAL].gSpectra(SPCNum).NumPoints = 0 Then
            [GLOBAL].gMarkerToView = -1
            Exit Sub
        End If

        ' ********************************** Draw The Spectral Grid *****************************************
        If (SPCNum > [GLOBAL].gkMaxNumOverlays) And Not (SPCNum = [GLOBAL].gkExperimentalSPCNum) Then
            MinSPCNum = SPCNum
        Else
            MinSPCNum = [GLOBAL].gStartSPCNum
        End If
        PrinterDrawGrid(SPCNum)
        PrinterDrawScale(SPCNum, XAxisLabel)
        ' When the start lies above SPCNum, the drawing wraps around. For example, start 4, SPCNum
        ' 1 and maximum 5 draw 4, 5, 0, 1. The Y axis is labelled just before SPCNum itself is
        ' drawn.
        If MinSPCNum > SPCNum Then
            For j = MinSPCNum To [GLOBAL].gkMaxNumOverlays
                PrinterDrawDataOnChart(j)
            Next j
            For j = 0 To SPCNum

                If j = SPCNum Then PrinterLabelYAxis([GLOBAL].gMarkerToView)
                PrinterDrawDataOnChart(j)
            Next j
        Else
            For j = MinSPCNum To SPCNum

                ' With standard error shown, every overlay except 0 takes spectrum 0's Y range and
                ' scale so all share one vertical axis.
                If [GLOBAL].gShowStdError And (j <> 0) Then
                    [GLOBAL].gSpectra(j).GridMinY = [GLOBAL].gSpectra(0).GridMinY
                    [GLOBAL].gSpectra(j).GridMaxY = [GLOBAL].gSpectra(0).GridMaxY
                    [GLOBAL].gSpectra(j).YScaleFactor = [GLOBAL].gSpectra(0).YScaleFactor
                End If
                If j = SPCNum Then PrinterLabelYAxis([GLOBAL].gMarkerToView)
                PrinterDrawDataOnChart(j)
            Next j
        End If
        [GLOBAL].gMarkerToView = -1
    End Sub
End Module
