Option Explicit On 
Module CHART
    'Most of this module is similar to the original 1.1 C Functions
    Private Const ChartWidthPct As Single = 1.0!
    Private Const ChartHeightPct As Single = 1.0!
    Private Const ChartXPosPct As Single = 0.0!
    Private Const ChartYPosPct As Single = 0.0!
    'the 8 variables below are used as calculated sizes for placing lines on chart
    Private ChartXPos As Short, ChartYPos As Short, ChartWidth As Short, ChartHeight As Short, EightyPctPos As Short, SixtyPctPos As Short, FourtyPctPos As Short, TwentyPctPos As Short

    Sub Autoscale(ByRef aSPCNum As Short)
        'Set the data within the range wavelength range.
        '   Finds upper and lower indicies for the requested wavelength ranges
        '   where aSPCNum is the data associated with the chart (generally the gnMdiSPCNum variable)
        '   Finds the upper and lower ordinates for the requested riordinates
        '   sets the pen location
        '   creates the scale factor
        Dim lLowWavelength As Single, lHighWavelength As Single
        Dim lBaseLine As Single, lTop As Single
        Dim gele As Short
        Try
            ' The zoom range applies only to overlay slots 0 to 7. Higher slots always use their
            ' own MinX and MaxX.
            If (gZoomOn And (aSPCNum < gkDarkSPCNum)) <> 0 Then
                lHighWavelength = gHighWavelength
                lLowWavelength = gLowWavelength
            Else
                lLowWavelength = gSpectra(aSPCNum).MinX
                lHighWavelength = gSpectra(aSPCNum).MaxX
            End If
            gGridWidth = gSpectra(aSPCNum).RightGridPos - gSpectra(aSPCNum).LeftGridPos
            ' Fewer than two points cannot be scaled. The index estimate below also divides by the
            ' distance between the first and last wavelength.
            If gSpectra(aSPCNum).NumPoints < 2 Then
                Exit Sub
            End If

            ' A zero high limit means "up to the last sample".
            If lHighWavelength = 0.0! Then
                lHighWavelength = gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1)
            End If

            Dim lSpread As Single = lHighWavelength - lLowWavelength
            If lSpread = 0.0! Then
                'just in case of some bad luck
                lSpread = 10
            End If

            '   interpolate gEle value at wavelength
            If gWaveArray(aSPCNum, 0) <> lLowWavelength Then
                'get approximate gele value via interpolation  (purposfully 32767 )
                'zero is unknown then the first on is 1 (approximately)
                gLowerEle = CShort(((lLowWavelength - gWaveArray(aSPCNum, 0)) / (gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) - gWaveArray(aSPCNum, 0))) * gSpectra(aSPCNum).NumPoints)
                'make sure its really within the limit
                If gLowerEle < 0 Then gLowerEle = 0
                'bsearch is undefined if the number is out of range so make It go to the next one if its not in range
                If gWaveArray(aSPCNum, gLowerEle) > lLowWavelength Then
                    ' If the estimate lands past the low limit, the search restarts near the front
                    ' and walks forward.
                    gLowerEle = 1
                End If
                ' The walk stops at the first sample at or above the low limit. It has no upper
                ' bound, so the low limit must not exceed the last wavelength. Example: 601
                ' samples from 400 to 1000 nm with low 500 gives (100/600)*601 = 100.17, so 100,
                ' which needs no steps.
                While gWaveArray(aSPCNum, gLowerEle) < lLowWavelength
                    gLowerEle += CShort(1)
                End While
            Else
                gLowerEle = 0
            End If
            If gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) <> lHighWavelength Then
                'get approximate gele value via interpolation  (purposfully 32767 )
                gUpperEle = CShort(((gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) - lHighWavelength) / (gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) - gWaveArray(aSPCNum, 0))) * gSpectra(aSPCNum).NumPoints)
                'make sure its really within the limit
                If gWaveArray(aSPCNum, gUpperEle) > lHighWavelength Then gUpperEle = gLowerEle
                'bsearch is undefined if the number is out of range so make Ih go to the next one if its not in range
                'If you have several files displayed at once...gUpperele should 
                'be set to a local variable for each spectra marked for display
                While gWaveArray(aSPCNum, gUpperEle) < lHighWavelength - 0.4
                    ' The walk stops at the first sample within 0.4 of the high limit. A sample at
                    ' high minus 0.3 therefore already counts as the upper element.
                    gUpperEle += CShort(1)
                End While
            Else
                ' An exact match on the last wavelength uses the last index directly.
                gUpperEle = CShort(gSpectra(aSPCNum).NumPoints - 1)
            End If
            '   find high and low reflectance
            If lSpread > 100000.0! Then
                lSpread = 100000.0!
            End If
            If gSpectra(aSPCNum).NumPoints = 0 Then Exit Sub
            Dim iMinPos As Short = 0
            Dim iMaxPos As Short = 0
            Dim lMin As Single
            Dim lMax As Single
            ' Ratio modes apply only to slots 0 to 7 that have reflectance enabled. Other slots
            ' scale on raw data. CalcDraw uses the same test, so scaling and plotting agree.
            If (gViewReflectanceOn And (Not aSPCNum > gkMaxNumOverlays) And (Not gSpectra(aSPCNum).ReflectanceOff)) <> 0 Then
                Dim lCurVal As Single
                If (Not gViewAbsorbanceOn) Then
                    ' A zero reference counts as a ratio of 1 instead of dividing by zero.
                    If gRefArray(aSPCNum, gLowerEle) <> 0 Then
                        lMin = gDataArray(aSPCNum, gLowerEle) / gRefArray(aSPCNum, gLowerEle)
                        lMax = gDataArray(aSPCNum, gLowerEle) / gRefArray(aSPCNum, gLowerEle)
                    Else
                        lMin = 1
                        lMax = 1
                    End If
                    For gele = gLowerEle To gUpperEle
                        If gRefArray(aSPCNum, gele) <> 0 Then
                            lCurVal = gDataArray(aSPCNum, gele) / gRefArray(aSPCNum, gele)
                        Else
                            lCurVal = 1
                        End If
                        If lCurVal > lMax Then
                            lMax = lCurVal
                            iMaxPos = gele
                        ElseIf lCurVal < lMin Then
                            lMin = lCurVal
                            iMinPos = gele
                        End If
                    Next gele
                Else  'absorbance on
                    If gDataArray(aSPCNum, gLowerEle) <> 0 Then
                        lMin = gRefArray(aSPCNum, gLowerEle) / gDataArray(aSPCNum, gLowerEle)
                        lMax = gRefArray(aSPCNum, gLowerEle) / gDataArray(aSPCNum, gLowerEle)
                        If lMin > 0 Then
                            ' Example: a ratio of 10 gives Math.Log10(10) = 1.
                            ' Non-positive ratios and zero data values become 0.
                            lMin = CSng(Math.Log10(lMin))
                        End If
                        If lMax > 0 Then
                            lMax = CSng(Math.Log10(lMax))
                        End If
                    Else
                        lMin = 0
                        lMax = 0
                    End If
                    For gele = gLowerEle To gUpperEle
                        If gDataArray(aSPCNum, gele) <> 0 Then
                            lCurVal = gRefArray(aSPCNum, gele) / gDataArray(aSPCNum, gele)
                            If lCurVal > 0 Then
                                lCurVal = CSng(Math.Log10(lCurVal))
                            Else
                                lCurVal = 0
                            End If
                        Else
                            lCurVal = 0
                        End If
                        If lCurVal > lMax Then
                            lMax = lCurVal
                            iMaxPos = gele
                        ElseIf lCurVal < lMin Then
                            lMin = lCurVal
                            iMinPos = gele
                        End If
                    Next gele
                End If
            Else 'not transmittance
                lMin = gDataArray(aSPCNum, gLowerEle)
                lMax = gDataArray(aSPCNum, gLowerEle)
                For gele = gLowerEle To gUpperEle
                    If gDataArray(aSPCNum, gele) > lMax Then
                        lMax = gDataArray(aSPCNum, gele)
                        iMaxPos = gele
                    ElseIf gDataArray(aSPCNum, gele) < lMin Then
                        lMin = gDataArray(aSPCNum, gele)
                        iMinPos = gele
                    End If
                Next gele
            End If
            lBaseLine = lMin
            lTop = lMax

            ' A flat spectrum gets its top raised by a step sized to its magnitude so the range is
            ' not zero. Example: 5.0 becomes 5.005. Values below 0.01 other than 0 are not
            ' widened.
            If lTop <= lBaseLine + 0.00005 Then
                If lTop >= 10.0! Then
                    lTop += 0.05
                ElseIf lTop >= 1 Then
                    lTop += 0.005
                ElseIf lTop >= 0.1! Then
                    lTop += 0.0005
                ElseIf lTop >= 0.01! Then
                    If lTop <= lBaseLine + 0.000005 Then
                        lTop += 0.00005
                    End If
                ElseIf lTop = 0.0! Then
                    If lBaseLine = 0.0! Then
                        ' An all-zero spectrum gets a tiny top so the axis still has a range.
                        lTop = 0.0001!
                    End If
                End If
            End If

            ' Manual scale replaces only the axis bounds. MinY and MaxY below still hold the data
            ' extremes.
            If Not gAutoScaleOnArray(FormFromSPCNum(aSPCNum)) Then
                lBaseLine = gManScaleMinYArray(FormFromSPCNum(aSPCNum))
                lTop = gManScaleMaxYArray(FormFromSPCNum(aSPCNum))
            End If

            If lTop <> lBaseLine Then
                ' Example: gGridHeight 200 with an axis from 0 to 2 gives 100 pixels per unit.
                gSpectra(aSPCNum).YScaleFactor = gGridHeight / (lTop - lBaseLine)
            Else
                gSpectra(aSPCNum).YScaleFactor = 0.0001!
            End If
            gSpectra(aSPCNum).MinY = lMin
            gSpectra(aSPCNum).MaxY = lMax
            gSpectra(aSPCNum).GridMinY = lBaseLine
            gSpectra(aSPCNum).GridMaxY = lTop
        Catch e As Exception
            ' The method name becomes the message and the original error becomes the inner
            ' exception. ShowSpectra shows InnerException.Message for marker errors.
            Throw New Exception("AutoScale", e)
        End Try
    End Sub 'autoscale

    Sub CalcDraw(ByRef aSPCNum As Short)
        'For aSPCNum (gnMdiSPCNum variable) fills the appropriate chart point structure with ordinate values
        Dim lToVal As Double
        Dim lResult As Single
        Dim lToPos As Single
        Try
            ' Pixel y is LowerGridPos - (value - GridMinY) * YScaleFactor, so larger values plot
            ' higher. Example: LowerGridPos 300, GridMinY 0.5, scale 100, value 1.5 gives 300 + 50
            ' - 150 = 200.
            lToPos = gSpectra(aSPCNum).LowerGridPos + gSpectra(aSPCNum).GridMinY * gSpectra(aSPCNum).YScaleFactor
            ' This test must stay in step with Autoscale's mode test, or values get plotted with a
            ' scale computed for another quantity.
            If (gViewReflectanceOn = True) And (aSPCNum <= gkMaxNumOverlays) And (Not gSpectra(aSPCNum).ReflectanceOff) Then
                ' gValY is indexed by sample, so it must hold at least NumPoints entries.
                For gele As Short = 0 To (gSpectra(aSPCNum).NumPoints - 1)
                    'do reflectance or transmittance?
                    If (Not gViewAbsorbanceOn) Then
                        If gRefArray(aSPCNum, gele) <> 0 Then
                            lResult = gDataArray(aSPCNum, gele) / gRefArray(aSPCNum, gele)
                        Else
                            lResult = 1.0!
                        End If
                    Else      'absorbance on
                        If gDataArray(aSPCNum, gele) <> 0 Then
                            lResult = gRefArray(aSPCNum, gele) / gDataArray(aSPCNum, gele)
                            If lResult > 0.0! Then
                                lResult = CSng(Math.Log10(lResult))
                            Else
                                lResult = 0
                            End If
                        Else
                            lResult = 0
                        End If
                    End If
                    lToVal = lToPos - lResult * gSpectra(aSPCNum).YScaleFactor
                    ' Values are capped at +/-30000 so CShort cannot overflow the Short range
                    ' (32767) when the scale factor is huge, such as the 0.0001 fallback range.
                    If Math.Abs(lToVal) < 30000 Then
                        gValY(gele) = CShort(lToVal)
                    Else
                        If lToVal > 0 Then
                            gValY(gele) = 30000
                        Else
                            gValY(gele) = -30000
                        End If
                    End If
                Next gele
            Else
                For gele As Short = 0 To (gSpectra(aSPCNum).NumPoints - 1)
                    lToVal = lToPos - gDataArray(aSPCNum, gele) * gSpectra(aSPCNum).YScaleFactor
                    If Math.Abs(lToVal) < 30000 Then
                        gValY(gele) = CShort(lToVal)
                    Else
                        If lToVal > 0 Then
                            gValY(gele) = 30000
                        Else
                            gValY(gele) = -30000
                        End If
                    End If
                Next gele
            End If
        Catch e As Exception
            Throw New Exception("CalcDraw", e)
        End Try
    End Sub 'calcdraw

    Sub DrawDataOnChart(ByRef aGC As Graphics, ByRef aSPCNum As Short)
        'draws the incoming points (aSPCNum)
        'the basics is to check that the spcnum is ok
        'then get the global values for low and high wavelength corresponding to the form number (gmdispcnum)
        'it also calibrates the wavelength to a grid as well as draws each pixel to pixel line
        Dim myPen As New Pen(Color.Black)
        Try
            Dim lCount As Short
            Dim lResult As Single
            Dim lL As Single
            Dim lR As Single
            Dim lSpcOffsetLeft As Short
            '   Draw the points
            '   calculate both an excess of values Not visible and the amount of increment between the pixels
            Try
                Dim lIncrement As Single
                ' An empty spectrum leaves here. The outer Finally still disposes the pen.
                If gSpectra(aSPCNum).NumPoints > 0 Then
                    lIncrement = lResult / gSpectra(aSPCNum).NumPoints
                Else
                    Exit Sub
                End If

                Dim lHighWavelength As Single
                Dim lLowWavelength As Single
                If (gZoomOn And (aSPCNum < gkDarkSPCNum)) <> 0 Then
                    lHighWavelength = gHighWavelength
                    lLowWavelength = gLowWavelength
                Else
                    lLowWavelength = gSpectra(aSPCNum).MinX
                    lHighWavelength = gSpectra(aSPCNum).MaxX
                End If

                lR = lHighWavelength - lLowWavelength
                lSpcOffsetLeft = CShort(gSpectra(aSPCNum).LeftGridPos + lL)

                '   determine starting and ending array elements
                gStartElement = 0
                ' Finds the first sample at or above the low limit. There is no bound check, so
                ' the low limit must not lie past the last sample.
                While gWaveArray(aSPCNum, gStartElement) < lLowWavelength
                    gStartElement += CShort(1)
                End While
                '
                gEndElement = CShort(gSpectra(aSPCNum).NumPoints - 1)
                ' Walks back to the last sample at or below the high limit.
                While lHighWavelength < gWaveArray(aSPCNum, gEndElement)
                    gEndElement -= CShort(1)
                End While
                '
                Dim iSpread As Short = gEndElement - gStartElement
                ' A single visible sample would make the pixel step a division by zero.
                If iSpread = 0 Then
                    iSpread = 1
                End If
                ' Example: grid width 500 with elements 100 to 600 gives a spread of 500, so 1
                ' pixel per element.
                gPixPerElement = CSng(gGridWidth / iSpread)
                Dim lTempxpos As Single = gStartElement * gPixPerElement
                ' Shifts x so that gStartElement lands on the left grid edge. x = lCount *
                ' gPixPerElement + LeftGridPos - gStartElement * gPixPerElement.
                gLeftGridPosMinusOffset = lSpcOffsetLeft - lTempxpos
                '
                Select Case aSPCNum
                    Case 0
                        myPen.Color = Color.Black
                    Case 1
                        myPen.Color = Color.Green
                    Case 2
                        myPen.Color = Color.Yellow
                    Case 3
                        myPen.Color = Color.Red
                    Case 4
                        myPen.Color = Color.Blue
                    Case 5
                        myPen.Color = Color.Gray
                    Case 6
                        myPen.Color = Color.Cyan
                    Case 7
                        myPen.Color = Color.Magenta
                    Case Else
                        myPen.Color = Color.Black
                End Select
                ' One segment joins each pair of neighbouring samples. Stopping at gEndElement - 1
                ' keeps lCount + 1 in range, and one visible sample draws nothing.
                For lCount = gStartElement To gEndElement - 1
                    aGC.DrawLine(myPen, _
                                          CInt(lCount * gPixPerElement + gLeftGridPosMinusOffset), _
                                          gValY(lCount), _
                                          CInt((lCount + 1) * gPixPerElement + gLeftGridPosMinusOffset), _
                                          gValY(lCount + 1))
                Next
                
                '   Draw the line, line by line. Note that pixel to pixel lines are used
            Catch e As Exception
                DebugLogWriteLine("DrawDataOnChart: j=" & CStr(lCount) & " ValY siz=" & CStr(gValY.GetLength(0)) & " SPC=" & CStr(aSPCNum), ETrace.eBreif)
                Throw New Exception("DrawDataOnChart", e)
            End Try
        Finally
            If Not IsNothing(myPen) Then
                myPen.Dispose()
            End If
        End Try
    End Sub 'drawlineonchart

    Sub DrawGrid(ByRef aGC As Graphics, ByRef aSPCNum As Short)
        ' Be sure to set aSPCnum on call (gnMdiSPCNum variable)
        Dim myPen As New Pen(Color.Blue)
        Dim myBrush As Brush = New SolidBrush(Color.Black)
        Dim myFont As New Font("Arial", 11, FontStyle.Regular)
        Try
            'ChartXPos & ChartYPos contains the screenpixel locations of the inside upper left corner
            'of the chart
            'ChartWidth & ChartHeight are the pixel dimensions of the gridded portion of the chart

            '1st determine the size of the upper left corner of the chart (in pixels)
            '(they are widths of the pix below which times the pct gives you the starting poi
            ChartXPos = CShort(ChartXPosPct * pbSpectraChart.Width)
            ChartYPos = CShort(ChartYPosPct * pbSpectraChart.Height)
            ChartWidth = CShort(ChartWidthPct * pbSpectraChart.Width)
            ChartHeight = CShort(ChartHeightPct * pbSpectraChart.Height)
            'Here we intialize the left, upper, and  bottom grid pos' to the corner of the chart:CurYpos, ChartXPos
            'These before were updated when a SPC was drawn twice and it is now done before this routene is called
            Dim sName As String, sPath As String, sDrive As String
            MakePath(gSpectra(aSPCNum).FileName, sPath, sName)
            '4 lines because invalid argument when make path does not find backslash
            If (sName = sDrive And Not sDrive = "") Then
                Mid(sPath, Len(sName) - 1, 1) = ":"
            ElseIf (sName <> "" Or sPath <> "") Then
                sPath = "File: " + sPath
            End If
            Dim iStampPos As Short = 0
            ' One text line height, used as the unit for status-line spacing.
            iStampPos = CShort(aGC.MeasureString("0", myFont).Height)
            ' The left edge leaves room for the widest Y label.
            Dim iGridHWidth As Short = CShort(ChartXPos + aGC.MeasureString(" -0.000E+00", myFont).Width)
            Dim iGridJPos As Short = CShort(ChartXPos + ChartWidth - aGC.MeasureString("000", myFont).Width)
            Dim iGridGPos As Short = ChartYPos + iStampPos
            Dim iGridFPos As Short
            'This specifys the bottom part of the chart so that it can be released for control of the Integration
            'without effecting the displayed chart.
            If gSpectra(aSPCNum).IntegrationTime > 0.0! Then
                ' Leaves three text lines under the grid for tick labels, the axis label and the
                ' status lines.
                iGridFPos = CShort(ChartYPos + ChartHeight - 3 * iStampPos)
            Else
                iGridFPos = CShort(ChartYPos + ChartHeight - 3 * iStampPos)
            End If
            ' Slot 12 places the grid for both 11 and 12. Other slots above 7 place only their own
            ' grid. Slots 0 to 9 share one grid so that overlays line up.
            If aSPCNum = gkExperimentalSPCNum Then
                'exp
                gSpectra(gkNormDiffSPCNum).LeftGridPos = iGridHWidth
                gSpectra(gkNormDiffSPCNum).RightGridPos = iGridJPos
                gSpectra(gkNormDiffSPCNum).UpperGridPos = iGridGPos
                gSpectra(gkNormDiffSPCNum).LowerGridPos = iGridFPos
                gSpectra(gkExperimentalSPCNum).LeftGridPos = iGridHWidth
                gSpectra(gkExperimentalSPCNum).RightGridPos = iGridJPos
                gSpectra(gkExperimentalSPCNum).UpperGridPos = iGridGPos
                gSpectra(gkExperimentalSPCNum).LowerGridPos = iGridFPos
            ElseIf aSPCNum > gkMaxNumOverlays Then
                'derivative
                gSpectra(aSPCNum).LeftGridPos = iGridHWidth
                gSpectra(aSPCNum).RightGridPos = iGridJPos
                gSpectra(aSPCNum).UpperGridPos = iGridGPos
                gSpectra(aSPCNum).LowerGridPos = iGridFPos
            Else
                'raw,reference, integral, average, diagnostics. must be an integer or they dont get displayed
                For lActiveSPCNum As Short = 0 To gkRefSPCNum
                    gSpectra(lActiveSPCNum).LeftGridPos = iGridHWidth
                    gSpectra(lActiveSPCNum).RightGridPos = iGridJPos
                    gSpectra(lActiveSPCNum).UpperGridPos = iGridGPos
                    gSpectra(lActiveSPCNum).LowerGridPos = iGridFPos
                Next lActiveSPCNum
            End If


            ' gGridHeight is a shared global that Autoscale and ShowSpectra divide by. DrawGrid
            ' must run before them, which ShowSpectra does by calling it first.
            gGridHeight = gSpectra(aSPCNum).LowerGridPos - gSpectra(aSPCNum).UpperGridPos

            'Create 5 Tick marks for y axis.
            EightyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.19999999!)
            SixtyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.39999998!)
            FourtyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.6!)
            TwentyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.8!)

            'Draw the grid for Irate charts
            Dim XPos As Integer = iGridHWidth
            Dim YPos As Integer = ChartYPos
            Select Case aSPCNum 'gnMdiSPCNum
                    'This is added to make it like aset of constants for
                    'identifying special coordinates
                Case eSPC.DarkCurrent
                    gGrfx.DrawString("DarkCurrent", myFont, myBrush, XPos, YPos)
                Case eSPC.Reference
                    If gDarkCorrectionOn Then
                        aGC.DrawString("Reference (DC on)", myFont, myBrush, XPos, YPos)
                    Else
                        aGC.DrawString("Reference (DC off)", myFont, myBrush, XPos, YPos)
                    End If
                Case eSPC.RatioIndex
                    aGC.DrawString("Ratio Index", myFont, myBrush, XPos, YPos)
                Case eSPC.NormalIndex
                    aGC.DrawString("Normalized Difference Index", myFont, myBrush, XPos, YPos)
                Case eSPC.ExperimentalIndex
                    aGC.DrawString("Experimental Index", myFont, myBrush, XPos, YPos)
                Case eSPC.DerivativeIndex
                    aGC.DrawString("Derivative Index", myFont, myBrush, XPos, YPos)
                Case eSPC.IntegrateIndex
                    aGC.DrawString("Integral Index", myFont, myBrush, XPos, YPos)
                Case eSPC.AverageIndex
                    aGC.DrawString("Average Index", myFont, myBrush, XPos, YPos)
                Case eSPC.DiagnosticsIndex
                    aGC.DrawString("Diagnostics Index", myFont, myBrush, XPos, YPos)
            End Select
            If (aSPCNum < gkDarkSPCNum) Then 'not a derivative

                Dim lProcessingType As String
                If Not gProcessing Then
                    If gViewReflectanceOn Then
                        If gViewAbsorbanceOn Then
                            If gDarkCorrectionOn Then
                                aGC.DrawString("Absorbance (DC on)", myFont, myBrush, XPos, YPos)
                            Else
                                aGC.DrawString("Absorbance (DC off)", myFont, myBrush, XPos, YPos)
                            End If
                        Else
                            If gDarkCorrectionOn Then
                                aGC.DrawString("Refl/Transm. (DC on)", myFont, myBrush, XPos, YPos)
                            Else
                                aGC.DrawString("Refl/Transm. (DC off)", myFont, myBrush, XPos, YPos)
                            End If
                        End If
                    Else
                        If gDarkCorrectionOn Then
                            aGC.DrawString("Raw Data (DC on)", myFont, myBrush, XPos, YPos)
                        Else
                            aGC.DrawString("Raw Data (DC off)", myFont, myBrush, XPos, YPos)
                        End If
                    End If

                Else  'is processing 
                    ' The processing label follows the data type stored in the Integral slot.
                    Select Case gSpectra(eSPC.Integral).SpectraType
                        Case eProcessingType.eReflec
                            lProcessingType = "(Reflectance)"
                        Case eProcessingType.eRawData
                            lProcessingType = "(Raw Data)"
                        Case Else
                            lProcessingType = "(Reference)"
                    End Select
                    Select Case gMathOp
                        Case EUniSpecMath.eAdd
                            aGC.DrawString("ADD " & lProcessingType, myFont, myBrush, XPos, YPos)
                        Case EUniSpecMath.eSubtract
                            aGC.DrawString("SUBTRACT " & lProcessingType, myFont, myBrush, XPos, YPos)
                        Case EUniSpecMath.eMultiply
                            aGC.DrawString("MULTIPLY " & lProcessingType, myFont, myBrush, XPos, YPos)
                        Case EUniSpecMath.eDivide
                            aGC.DrawString("DIVIDE " & lProcessingType, myFont, myBrush, XPos, YPos)
                        Case EUniSpecMath.eTransform
                            aGC.DrawString("TRANSFORM " & lProcessingType, myFont, myBrush, XPos, YPos)
                        Case EUniSpecMath.eAverage
                            aGC.DrawString("AVERAGE (" & gFilesToAverage & ")", myFont, myBrush, XPos, YPos)
                        Case EUniSpecMath.eDeriv
                            aGC.DrawString("DERIVATIVE (" & gDerivnumber & ")", myFont, myBrush, XPos, YPos)
                    End Select
                End If

                'Done with top left corner (set by the chartxpos and details namely)
                'Now do the bottom left corner diagnosics
                YPos = ChartYPos + ChartHeight - iStampPos
                XPos = ChartXPos + 10

                If gSpectra(aSPCNum).IntegrationTime > 0.0! Then
                    gGrfx.DrawString("Integration time  : " & gSpectra(aSPCNum).IntegrationTime & " ms", myFont, myBrush, XPos, YPos)
                Else
                    gGrfx.DrawString("Integration time  : " & "0" & " ms", myFont, myBrush, XPos, YPos)
                End If

                XPos = CInt((ChartXPos + (ChartWidth / 2) - 20))

                'Draw name of data file in botton center of chart
                If gAutoSaveOn And (sPath = "") Then sPath = gstrNameOnly
                ' The file name and the battery voltage share the bottom centre. Right keeps the
                ' last 65 characters so the end of a long path stays visible.
                If sPath <> "" Then
                    aGC.DrawString(Right(sPath, 65), myFont, myBrush, XPos, YPos)
                Else
                    aGC.DrawString("Vbatt.   :  " + gVoltage.ToString("#.##"), myFont, myBrush, XPos, YPos)
                End If

                'Done with bottom center and on to the last location. On the right use the values originally setup as the constants
                'bottom right is to the left just a ways from the IGride JPos 
                XPos = (ChartXPos + ChartWidth) - 150
                aGC.DrawString("Overlay   :  " & CStr(aSPCNum), myFont, myBrush, XPos, YPos)
                ' The second status row sits one text line above the first.
                YPos = YPos - iStampPos
                ' Example: gIntensity 755 shows as 75.5%.
                aGC.DrawString("Vsource  :  " & gIntensity / 10 & "%", myFont, myBrush, XPos, YPos)
                XPos = ChartXPos + 10
                aGC.DrawString("Scans to Average: " & gNumToAverage, myFont, myBrush, XPos, YPos)

            End If 'reflectance
            '   draw rectangle
            '   draw grid points from point structure
            aGC.DrawRectangle(myPen, iGridHWidth, iGridGPos, iGridJPos - iGridHWidth, iGridFPos - iGridGPos)
            'draws the horizontal lines at every 20% of the height of the grid
            myPen.Color = Color.Gray
            aGC.DrawLine(myPen, gSpectra(aSPCNum).LeftGridPos, EightyPctPos, gSpectra(aSPCNum).RightGridPos, EightyPctPos)
            aGC.DrawLine(myPen, gSpectra(aSPCNum).LeftGridPos, SixtyPctPos, gSpectra(aSPCNum).RightGridPos, SixtyPctPos)
            aGC.DrawLine(myPen, gSpectra(aSPCNum).LeftGridPos, FourtyPctPos, gSpectra(aSPCNum).RightGridPos, FourtyPctPos)
            aGC.DrawLine(myPen, gSpectra(aSPCNum).LeftGridPos, TwentyPctPos, gSpectra(aSPCNum).RightGridPos, TwentyPctPos)
        Catch e As Exception
            Throw New Exception("DrawGrid", e)
        Finally
            If Not IsNothing(myPen) Then
                myPen.Dispose()
            End If
            If Not IsNothing(myFont) Then
                myFont.Dispose()
            End If
            If Not IsNothing(myBrush) Then
                myBrush.Dispose()
            End If
        End Try
    End Sub 'drawgrid

    Sub DrawScale(ByRef aGC As Graphics, ByRef aSPCNum As Short, ByRef XXAxisLabel As String)
        ' this subroutine draws the vertical lines and X axis values based on grid size (WIDTH) and Scale based on user defined wavelengths
        ' this, between autoScale (fills PDPTStruct array), CalcDraw (fills gValY array), and DrawDataOnCHart Draw line at typpixPerElement
        'Uses FindInterval 
        Dim myPen As New Pen(Color.Gray)
        Dim myBrush As Brush = New SolidBrush(Color.Black)
        Dim myFont As New Font("Arial", 11, FontStyle.Regular)
        Dim mynIncrement As Single
        Dim mynPPE As Single
        Dim mynXDelta As Single
        Dim myiTickX As Integer
        Dim mynxpos As Integer
        Dim myiV As Short
        Dim myLastDrawnTick As Integer
        Dim myTempString As String
        Try
            Dim lLowWavelength As Single
            Dim lHighWavelength As Single
            If (gZoomOn And (aSPCNum < gkDarkSPCNum)) <> 0 Then
                lHighWavelength = gHighWavelength
                lLowWavelength = gLowWavelength
            Else
                lLowWavelength = gSpectra(aSPCNum).MinX
                lHighWavelength = gSpectra(aSPCNum).MaxX
            End If
            ' This repeats Autoscale's index search and writes the same globals gGridWidth,
            ' gLowerEle and gUpperEle.
            gGridWidth = gSpectra(aSPCNum).RightGridPos - gSpectra(aSPCNum).LeftGridPos
            If gSpectra(aSPCNum).NumPoints < 2 Then
                Exit Sub
            End If
            If lHighWavelength = 0 Then
                lHighWavelength = gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1)
            End If
            Dim lSpread As Single = lHighWavelength - lLowWavelength
            If lSpread = 0.0! Then
                lSpread = 10.0!
            End If
            '   interpolate gEle value at wavelength
            If gWaveArray(aSPCNum, 0) <> lLowWavelength Then
                'get approximate gele value via interpolation  (purposfully 32767 )
                gLowerEle = CShort(((lLowWavelength - gWaveArray(aSPCNum, 0)) / (gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) - gWaveArray(aSPCNum, 0))) * gSpectra(aSPCNum).NumPoints)
                'make sure its really within the limit
                If gLowerEle < 0 Then gLowerEle = 0
                'bsearch is undefined if the number is out of range so make It go to the next one if its not in range
                If gWaveArray(aSPCNum, gLowerEle) > lLowWavelength Then
                    gLowerEle = 1
                End If
                While gWaveArray(aSPCNum, gLowerEle) < lLowWavelength
                    gLowerEle += CShort(1)
                End While
            Else
                gLowerEle = 0
            End If
            If gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) <> lHighWavelength Then
                'get approximate gele value via interpolation  (purposfully 32767 )
                gUpperEle = CShort(((gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) - lHighWavelength) / (gWaveArray(aSPCNum, gSpectra(aSPCNum).NumPoints - 1) - gWaveArray(aSPCNum, 0))) * gSpectra(aSPCNum).NumPoints)
                'make sure its really within the limit
                If gWaveArray(aSPCNum, gUpperEle) > lHighWavelength Then gUpperEle = gLowerEle
                'bsearch is undefined if the number is out of range so make It go to the next one if its not in range
                'If you have several files displayed at once...gUpperele should 
                'be set to a local variable for each spectra marked for display
                While gWaveArray(aSPCNum, gUpperEle) < lHighWavelength - 0.4
                    gUpperEle += CShort(1)
                End While
            Else
                gUpperEle = CShort(gSpectra(aSPCNum).NumPoints - 1)
            End If

            Dim idltaele As Short = gUpperEle - gLowerEle
            If lSpread > 100000.0! Then lSpread = 100000.0!

            '   find best interval for 20 ticks
            mynXDelta = FindInterval(lSpread)
            ' Tick k sits at wavelength k * mynXDelta. Example: high 1000, interval 50 gives 21.
            Dim myiFinalTick As Integer = CInt(Int(lHighWavelength / mynXDelta) + 1)
            myiV = 0
            '
            '   find first tick
            While gWaveArray(aSPCNum, myiV) < lLowWavelength
                myiV += CShort(1)
            End While
            '
            myiTickX = CInt(Int(gWaveArray(aSPCNum, myiV) / mynXDelta) + 1)
            '
            If idltaele = 0 Then
                idltaele = 1
            End If

            '   calculate offset needed to move first element to x=0
            Dim lLeftGridPosMinusOffset As Integer = CInt((gLowerEle - 1) / idltaele * gGridWidth)
            '
            'first element lies exactly on a tick
            If gWaveArray(aSPCNum, myiV) = (myiTickX - 1) * mynXDelta Then
                ' A first sample exactly on a tick starts one tick earlier so that tick is drawn.
                ' Example: interval 50, first wavelength 400 gives Int(8) + 1 = 9, and 8 * 50 =
                ' 400, so 8.
                myiTickX = myiTickX - 1
            End If
            'I think this bit could be done more efficiently with a logarithmic search rather than the ++
            'difficult to know without actual spectras
            '   loop displaying ticks
            For myiTickX = myiTickX To myiFinalTick - 1
                ' CInt rounds the tick wavelength to a whole number. That rounded value is both
                ' the search target and the label.
                mynxpos = CInt((myiTickX * mynXDelta))

                ' while wavelength is less than tick fluff up the x pos
                While gWaveArray(aSPCNum, myiV) < mynxpos And myiV < gSpectra(aSPCNum).NumPoints - 1
                    ' Jumps 40 samples at a time. On passing the end it steps back 39 and
                    ' continues one sample at a time.
                    myiV += CShort(40)
                    If myiV > gSpectra(aSPCNum).NumPoints - 1 Then
                        myiV = CShort(myiV - 39)
                        While gWaveArray(aSPCNum, myiV) < mynxpos And myiV < gSpectra(aSPCNum).NumPoints - 1
                            myiV += CShort(1)
                        End While
                    End If
                End While

                '   found a value gt tick, back up slightly
                While gWaveArray(aSPCNum, myiV) > mynxpos And myiV > 7
                    ' Backs up in steps of 7 while past the tick, then moves forward to within 0.3
                    ' of it.
                    myiV = CShort(myiV - 7)
                End While
                While gWaveArray(aSPCNum, myiV) < mynxpos - 0.3 And myiV < gSpectra(aSPCNum).NumPoints - 1
                    myiV += CShort(1)
                End While
                'Done with sanity checks
                '
                '   interpolate actual x value
                If myiV <> 0 Then
                    ' When myiV is 0 the previous step size is kept, and the next test ignores it.
                    mynPPE = gWaveArray(aSPCNum, myiV) - gWaveArray(aSPCNum, myiV - 1)
                End If
                If myiV <> 0 And mynPPE <> 0 Then
                    ' Fraction of a sample step between the tick and the sample. Example: samples
                    ' at 499 and 502 with a tick at 500 give (502 - 500) / 3 = 0.667.
                    mynIncrement = (gWaveArray(aSPCNum, myiV) - mynxpos) / mynPPE
                Else
                    mynIncrement = 0.0!
                End If
                ' Record last tick
                myLastDrawnTick = CInt(((myiV - 1 - mynIncrement) / idltaele * gGridWidth) + gSpectra(aSPCNum).LeftGridPos - lLeftGridPosMinusOffset + 1)
                ' Ticks are ascending, so the first one past the right edge ends the loop.
                If myLastDrawnTick > gSpectra(aSPCNum).RightGridPos Then
                    Exit For
                End If
                If (MDIForm1.DefInstance.miViewTS.Checked = True And (gStampTime = -1)) Or aSPCNum < gkRatioSPCNum Then
                    '   draw the tick and label
                    aGC.DrawLine(myPen, _
                        myLastDrawnTick, _
                        gSpectra(aSPCNum).UpperGridPos, myLastDrawnTick, gSpectra(aSPCNum).LowerGridPos)
                    myTempString = LTrim(Str(mynxpos))
                    aGC.DrawString(myTempString, _
                                    myFont, myBrush, myLastDrawnTick - gGrfx.MeasureString(myTempString, myFont).Width / 2, gSpectra(aSPCNum).LowerGridPos)
                End If
            Next
            If XXAxisLabel = "" Then
                ' At least two points are guaranteed above. A second wavelength of 3000 or more
                ' selects wavenumber units.
                If gWaveArray(aSPCNum, 1) < 3000 Then
                    XXAxisLabel = "Wavelength (nm)"
                Else
                    XXAxisLabel = "Wavenumbers (cm-1)"
                End If
            End If
            aGC.DrawString(XXAxisLabel, myFont, myBrush, CSng(ChartXPos + (ChartWidth / 2) - 20), CShort(ChartYPos + ChartHeight) - gGrfx.MeasureString("0", myFont).Height * 2)
            ' The label is passed ByRef and cleared, so the caller must set it again before each
            ' call or the default is used.
            XXAxisLabel = ""
        Catch e As Exception
            Throw New Exception("DrawScale", e)
        Finally
            If Not IsNothing(myPen) Then
                myPen.Dispose()
            End If
            If Not IsNothing(myBrush) Then
                myBrush.Dispose()
            End If
            If Not IsNothing(myFont) Then
                myFont.Dispose()
            End If
        End Try
    End Sub 'drawscale

    Function Format4Places(ByRef InNum As Single) As String
        Dim InNumSnglVal As Single = InNum
        Dim OutNumStr As String
        ' All tests use >=, so every negative value takes the exponent format.
        If (InNumSnglVal = 0.0!) Then
            OutNumStr = "0.0"
        ElseIf (InNumSnglVal >= 100000.0!) Then
            OutNumStr = "#.###E+00"
        ElseIf (InNumSnglVal >= 1000.0!) Then
            OutNumStr = "######"
        ElseIf (InNumSnglVal >= 100.0!) Then
            OutNumStr = "###.###"
        ElseIf (InNumSnglVal >= 10.0!) Then
            OutNumStr = "##.####"
        ElseIf (InNumSnglVal >= 1.0!) Then
            OutNumStr = "#.#####"
        ElseIf (InNumSnglVal >= 0.1!) Then
            OutNumStr = "#.#####"
        ElseIf (InNumSnglVal >= 0.001!) Then
            OutNumStr = "#.#####"
        Else
            OutNumStr = "#.###E+00"
        End If
        Format4Places = Format(InNum, OutNumStr)
    End Function 'format4places

    Sub LabelYAxis(ByRef aGC As Graphics, ByRef aSPCNum As Short)
        ' This routine, places the marker in the upper left corner
        ' saves the various locations for the marker be they integration or the date stamp so it can move them
        Dim myBrush As Brush = New SolidBrush(Color.Black)
        Dim myBlankBrush As Brush = New SolidBrush(pbSpectraChart.BackColor)
        Dim myFont As New Font("Arial", 11, FontStyle.Regular)
        Try
            Dim lData As Single
            Dim lBase As Single
            Dim myOFFSET As Short
            ' Both bounds at zero mean no scale was set, so no labels are drawn.
            If gSpectra(aSPCNum).GridMinY = 0 And gSpectra(aSPCNum).GridMaxY = 0 Then Exit Sub
            'fills back the rectangle with the background color in order to erase the last numbers
            myOFFSET = CShort(aGC.MeasureString("8", myFont).Height / 2)
            ' Paints over the previous Y labels with the background colour before new ones are
            ' written.
            aGC.FillRectangle(myBlankBrush, 0, gSpectra(aSPCNum).UpperGridPos - myOFFSET + 25, gSpectra(aSPCNum).LeftGridPos - 75, gSpectra(aSPCNum).LowerGridPos - gSpectra(aSPCNum).UpperGridPos - myOFFSET + 25)
            
            lBase = gSpectra(aSPCNum).GridMinY
            lData = gSpectra(aSPCNum).GridMaxY
            gGridHeight = gSpectra(aSPCNum).LowerGridPos - gSpectra(aSPCNum).UpperGridPos
            'calibrate all four corners on the chart.
            EightyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.19999999!)
            SixtyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.39999998!)
            FourtyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.6!)
            TwentyPctPos = CShort(gSpectra(aSPCNum).UpperGridPos + gGridHeight * 0.8!)
            If aSPCNum < gkDarkSPCNum Then
                ' ChartXPos and ChartYPos are module-level and act as the text cursor for
                ' WriteNumber. They are moved here for each label, and DrawGrid recalculates them
                ' on its next call.
                ChartXPos = 5
                ChartYPos = 0
                If gViewReflectanceOn Then
                    If gViewAbsorbanceOn Then
                        aGC.DrawString("log Io/I", myFont, myBrush, ChartXPos, ChartYPos)
                    Else
                        aGC.DrawString("I/Io", myFont, myBrush, ChartXPos, ChartYPos)
                    End If
                End If
            End If
            'Igrid is the y axis position
            ChartYPos = gSpectra(aSPCNum).UpperGridPos ' how and why are you calibrating to the upperGrid position?-----
            Dim lLabelValue As Single = lData
            WriteNumber(aGC, lLabelValue, lData, lBase)
            ChartYPos = EightyPctPos - myOFFSET
            ' Example: base 0, top 2 gives 1.6 on the 80% line.
            lLabelValue = lBase + (lData - lBase) * 0.8
            WriteNumber(aGC, lLabelValue, lData, lBase)
            ChartYPos = SixtyPctPos - myOFFSET
            lLabelValue = lBase + (lData - lBase) * 0.6
            WriteNumber(aGC, lLabelValue, lData, lBase)
            ChartYPos = FourtyPctPos - myOFFSET
            lLabelValue = lBase + (lData - lBase) * 0.4
            WriteNumber(aGC, lLabelValue, lData, lBase)
            ChartYPos = TwentyPctPos - myOFFSET
            lLabelValue = lBase + (lData - lBase) * 0.2
            WriteNumber(aGC, lLabelValue, lData, lBase)
            'Ipos is where the lower axis is
            ChartYPos = CShort(gSpectra(aSPCNum).LowerGridPos - myOFFSET * 1.8)
            lLabelValue = lBase
            WriteNumber(aGC, lLabelValue, lData, lBase)
        Catch e As Exception
            Throw New Exception("LabelYAxis", e)
        Finally
            If Not IsNothing(myBlankBrush) Then
                myBlankBrush.Dispose()
            End If
            If Not IsNothing(myBrush) Then
                myBrush.Dispose()
            End If
            If Not IsNothing(myFont) Then
                myFont.Dispose()
            End If
        End Try
    End Sub 'labelYaxis

    Sub WriteNumber(ByRef aGC As Graphics, ByVal valu As Single, ByVal gridmaxy As Single, ByVal gridminy As Single)
        'Prints the numbers on the Y  Left axis 
        'based on the formating.
        ' and correction for zeros
        Dim TooSmall As Short
        ' Values within a millionth of the range print as zero instead of float noise. Example: a
        ' range of 0 to 2 gives a threshold of 2E-06.
        If Math.Abs(valu) <= (gridmaxy - gridminy) / 1000000.0F Then
            valu = 0.0!
        End If
        Dim myBrush As Brush = New SolidBrush(Color.Black)
        Dim myFont As New Font("Arial", 11, FontStyle.Regular)
        ' CShort of True is -1, so any non-zero result means "use the exponent format". That
        ' covers values under 0.1 or over 9999.
        TooSmall = CShort(Math.Abs(valu) < 0.1 Or Math.Abs(valu) > 9999)
        If (valu <> 0.0!) And TooSmall Then
            aGC.DrawString(valu.ToString("#.##E+00"), myFont, myBrush, ChartXPos + 2, ChartYPos)
        Else
            ' Gives an encoded way to handle the varioous cases
            Dim NumLabel As String
            ' NumLabel is never assigned, so Len gives 0 and no units are appended.
            aGC.DrawString(FormatNumber(valu, NumLabel), myFont, myBrush, ChartXPos + 2, ChartYPos)
        End If

        myBrush.Dispose()
        myFont.Dispose()
    End Sub
    Function FormatNumber(ByRef anVal As Single, ByRef astrUnits As String) As String
        Dim lstrNumWithUnits As String
        Dim liSpaces As Short
        Dim lstrFMT As String
        Dim lstrNumOnly As String = ""
        Dim lstrUnits As String

        ' Units are capped at 9 characters.
        If Len(astrUnits) > 9 Then
            lstrUnits = Left(astrUnits, 9)
        Else
            lstrUnits = astrUnits
        End If

        ' The format is chosen from the magnitude but applied to the signed value.
        Dim nVal As Single = Math.Abs(anVal)

        If nVal = 0.0! Then
            lstrFMT = "   0.0 "
        ElseIf nVal >= 100000.0! Then
            lstrFMT = "#.##E+00"
        ElseIf nVal >= 1000.0! Then
            lstrFMT = " #####"
        ElseIf nVal >= 100.0! Then
            lstrFMT = "  ###.#"
        ElseIf nVal >= 10.0! Then
            lstrFMT = "  ##.##"
        ElseIf nVal >= 1.0! Then
            lstrFMT = "  #.###"
        ElseIf nVal >= 0.1! Then
            lstrFMT = " #.####"
        ElseIf nVal >= 0.001! Then
            lstrFMT = "#.#####"
        Else
            lstrFMT = "#.##E+00"
        End If

        lstrNumOnly = anVal.ToString(lstrFMT)
        ' Pads toward 10 characters. Example: "  #.###" is 7 long, giving 3 spaces. liSpaces stays
        ' 0 when the format is already 10 or longer.
        If (10 - Len(lstrFMT)) > 0 Then
            liSpaces = CShort(10 - Len(lstrFMT))
            ' " cm-1" takes 3 columns of the padding.
            If lstrUnits = " cm-1" And liSpaces >= 4 Then
                liSpaces = CShort(liSpaces - 3)
            End If
        End If
        lstrNumWithUnits = lstrNumOnly & lstrUnits & Space(liSpaces)
        Return lstrNumWithUnits
    End Function
    Sub ShowSpectra( _
        ByRef aGC As Graphics, ByRef aSPCNum As Short, ByRef XAxisLabel As String)
        'Spectra management (Redraw calls before this is called). This system keeps track of
        'the displayed spectras to the starting spc. When overwrite happens, it just resets the start number.(Autoscaling uses this)
        'If active marker then link it (writes a status line)
        Dim lCount As Short, lMinY As Single, lMaxY As Single, lYScaleFactor As Single
        Dim iStartSPCNum As Short
        ' Only overlay slots 0 to 7 record the overlay start.
        If aSPCNum < gkDarkSPCNum Then
            gMdiform1StartSPCNum = gStartSPCNum
        End If
        ' -1 means no marker slot was chosen, so this slot is used. It is reset at the end so each
        ' call starts fresh.
        If gMarkerToView = -1 Then
            gMarkerToView = aSPCNum
        End If
        If gSpectra(aSPCNum).NumPoints = 0 Then
            gMarkerToView = -1
            Exit Sub
        End If
        ' Index slots above 7 draw alone, except the experimental index, which overlays from
        ' gStartSPCNum like the raw slots.
        If (aSPCNum > gkMaxNumOverlays) And Not (aSPCNum = eSPC.ExperimentalIndex) Then
            'Indexes can be drawn two ways; individually with changed infor on the index or as an overlaoy and autoscaled to total size.
            iStartSPCNum = aSPCNum
        Else 'Reference, dark current, raw
            iStartSPCNum = gStartSPCNum
        End If
        'this draws the whole grid (Left, Top, Right, Bottom)
        'which offsets the autoscaleing which is done afterwards
        DrawGrid(aGC, aSPCNum)
        'drawn on the active PBX0
        'MOVE #-###_(Maybe this drawscale should be moved to see if renders better/ more efficiently?
        DrawScale(aGC, aSPCNum, XAxisLabel)
        'calculates and fills the appropriate point structure
        ' all the points are 1-7 are redraws and 8 is the gnMdiSPCNum which is its own outer loop save erase
        If iStartSPCNum > aSPCNum Then
            ' A start slot above the current slot means the overlays have wrapped around the eight
            ' slots. All of slots 0 to 7 are therefore rescaled to one common range.
            DebugLogWriteLine("ShowSpectra: scan overlays wrapped", ETrace.eVerbose)
            For lCount = 0 To gkMaxNumOverlays
                Autoscale(lCount)
            Next
            lMinY = gSpectra(iStartSPCNum).GridMinY
            lMaxY = gSpectra(iStartSPCNum).GridMaxY
            For lCount = 0 To gkMaxNumOverlays
                If gSpectra(lCount).GridMinY < lMinY Then
                    lMinY = gSpectra(lCount).GridMinY
                End If
                If gSpectra(lCount).GridMaxY > lMaxY Then
                    lMaxY = gSpectra(lCount).GridMaxY
                End If
            Next
            ' All overlays share one axis. Example: gGridHeight 200, common range 0 to 4 gives 50
            ' pixels per unit.
            lYScaleFactor = gGridHeight / (lMaxY - lMinY)

            For lCount = 0 To gkMaxNumOverlays
                gSpectra(lCount).GridMinY = lMinY
                gSpectra(lCount).GridMaxY = lMaxY
                gSpectra(lCount).YScaleFactor = lYScaleFactor
                ' The axis is labelled once, at the current slot, using the marker slot's bounds.
                ' All slots share those bounds by now.
                If lCount = aSPCNum Then
                    LabelYAxis(aGC, gMarkerToView)
                End If
                ' CalcDraw fills the shared gValY array and DrawDataOnChart reads it. Each slot
                ' needs both calls back to back, in this order, before the next slot overwrites
                ' gValY.
                CalcDraw(lCount)
                DrawDataOnChart(aGC, lCount)
            Next lCount
        Else 'scans in order
            'Get min and max 
            For lCount = iStartSPCNum To aSPCNum
                ' These calls run after DrawGrid, so grid positions and gGridHeight are already
                ' current. They also overwrite the gLowerEle and gUpperEle values that DrawScale
                ' left behind.
                Autoscale(lCount)
            Next lCount
            lMinY = gSpectra(iStartSPCNum).GridMinY
            lMaxY = gSpectra(iStartSPCNum).GridMaxY
            For lCount = iStartSPCNum To aSPCNum
                'is this being used to hold this data?What for-----you need the range overlay
                If gSpectra(lCount).GridMinY < lMinY Then
                    lMinY = gSpectra(lCount).GridMinY
                End If
                If gSpectra(lCount).GridMaxY > lMaxY Then
                    lMaxY = gSpectra(lCount).GridMaxY
                End If
            Next lCount
            lYScaleFactor = gGridHeight / (lMaxY - lMinY)
            For lCount = iStartSPCNum To aSPCNum
                gSpectra(lCount).GridMinY = lMinY
                gSpectra(lCount).GridMaxY = lMaxY
                gSpectra(lCount).YScaleFactor = lYScaleFactor
                If lCount = aSPCNum Then
                    'redundant? This happens on the autoscale as well
                    LabelYAxis(aGC, gMarkerToView)
                End If
                CalcDraw(lCount)
                'takes the gvaly values and draws the points from left to right across the screen on to the first line of the chart.
                DrawDataOnChart(aGC, lCount)
            Next lCount
        End If
        If (gMarkerActive) Then
            Try
                GraphUtils.ShowMarker(gMarkerToView, aGC)
            Catch e As Exception
                MsgBox("ShowSpectra: marker exception=" & e.InnerException.Message)
            End Try
        End If
        ' Clears the marker choice for the next call.
        gMarkerToView = -1
    End Sub
End Module
