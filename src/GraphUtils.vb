''' <summary>
''' Computes spectral index values from the spectrum in slot gnSPCNum, or from its ratio to a
''' reference, and appends each value as a time point to that index's own chart slot in the shared
''' gWaveArray, gDataArray and gSpectra tables. The indexes are a ratio, a normalized difference, a
''' four-band combination, a derivative, an integral, an average and a voltage reading. It also runs
''' the chart marker: it finds the visible index range of a slot, moves DatPoint by key or mouse,
''' draws the marker line with its readout, and moves the marker between charts. ShowIndexChart
''' writes to every slot from gStartSPCNum up to its target, so callers set gStartSPCNum to the
''' target first, and CalculateIndexValues restores the saved value. ShowMarker and MoveMarker store
''' the drawn position in OldDatPoint, and MoveMarker later reads it to place the erase position,
''' which is why SwapActiveChart erases on the old chart before clearing its fields.
''' </summary>
Module GraphUtils

    ''' <summary>
    ''' Each index runs only when its menu item is checked, and most also need their band settings
    ''' to be nonzero. Each result is charted by pointing gStartSPCNum at that index's slot, calling
    ''' ShowIndexChart and then incrementing the index's own element counter. Errors are logged and
    ''' shown in a message box rather than rethrown, so the caller always regains control.
    ''' </summary>
    Public Sub CalculateIndexValues()
        ' Updated before each index is computed, so the error message in the Catch block names the
        ' index that failed.
        Dim FunctionName As String = "Index"
        Dim SaveStartSPCNum As Short

        Try
            Dim X As Single 'used to integrate average filter
            Dim Band3Average As Single 'used to integrate average filter
            Dim Y As Single 'used to integrate average filter
            Dim Band4Average As Single 'used to integrate average filter
            Dim Band2Average As Single 'used to integrate average filter
            Dim RefNumerator As Single 'used to integrate average filter
            Dim RefDenominator As Single 'used to integrate average filter
            Dim Band1Average As Single 'used to integrate average filter

            ' ShowIndexChart reads gStartSPCNum as the first slot to write, and every branch below
            ' overwrites it. The Finally block puts this saved value back on every exit, including
            ' the early Exit Sub and any exception.
            SaveStartSPCNum = gStartSPCNum
            ' Both flags stay 0 unless their branch below runs and sets them to -1, the VB value
            ' of True.
            gExperimentalValid = 0
            gNormDiffValid = 0

            ' With no bands configured nothing is computed or charted, though the Finally block
            ' still restores gStartSPCNum.
            If gIndexVal.NumBands = 0 Then Exit Sub

            Dim SPCNum As Short  'Index variable
            Dim SPCToView As Short

            ' In reflectance view, each raw point is divided by its reference point into scratch
            ' slot gkTempSPCNum, and the wavelengths are copied alongside, so every Integrate call
            ' below reads the ratio rather than raw counts. For example, data 500 over reference
            ' 1000 stores 0.5, and a zero reference stores 1 instead of dividing.
            If (gViewReflectanceOn And (Not gSpectra(gnSPCNum).ReflectanceOff)) Then
                'Get cals!!
                For SPCNum = 0 To gSpectra(gnSPCNum).NumPoints - 1
                    If gRefArray(gnSPCNum, SPCNum) <> 0 Then
                        gDataArray(gkTempSPCNum, SPCNum) = gDataArray(gnSPCNum, SPCNum) / gRefArray(gnSPCNum, SPCNum)
                    Else
                        gDataArray(gkTempSPCNum, SPCNum) = 1
                    End If
                    gWaveArray(gkTempSPCNum, SPCNum) = gWaveArray(gnSPCNum, SPCNum)
                Next
                SPCToView = gkTempSPCNum

            Else
                SPCToView = gnSPCNum
            End If

            ' A negative elapsed time has one day of seconds added, so -10 becomes 86390. This
            ' changes the global value itself, and every chart point below uses it.
            If gElapsedTime < 0 Then gElapsedTime += 3600 * 24

            Dim tResult1 As Single     'Temp variable
            Dim tResult2 As Single     'Temp variable
            Dim tResult3 As Single     'Temp variable
            Dim tResult4 As Single     'Temp variable
            Dim tResult5 As Single     'Temp variable
            Dim tResult6 As Single     'Temp variable
            Dim tResult7 As Single     'Temp variable
            Dim tResult8 As Single     'Temp variable
            Dim tResult9 As Single     'Temp variable
            Dim tResult10 As Single     'Temp variable
            Dim tResult11 As Single     'Temp variable
            Dim tResult12 As Single     'Temp variable
            Dim tResult14 As Single

            'Calculate Ratio Index
            If MDIForm1.DefInstance.miCalcRatio.Checked And (gIndexVal.RatioNumerator <> 0) And (gIndexVal.RatioDenominator <> 0) Then
                FunctionName = "Ratio Index"

                ' Band settings are 1-based, with 0 meaning unset, so one is subtracted to get an
                ' array index. The second argument is read back afterwards as the average when
                ' averaging is selected for this index.
                tResult2 = Integrate(gIndexVal.RatioNumerator - 1, RefNumerator, SPCToView)

                tResult1 = Integrate(gIndexVal.RatioDenominator - 1, RefDenominator, SPCToView)

                ' gUseAverage picks, per index, whether the band averages or the integrals
                ' returned by Integrate feed the formula.
                If gUseAverage(gkRatioIndex) Then
                    tResult8 = RefNumerator
                    tResult7 = RefDenominator
                Else
                    tResult8 = tResult2
                    tResult7 = tResult1
                End If

                ' With a zero denominator, gIndexVal.Ratio keeps its previous value, and that old
                ' value is still charted below.
                If (tResult7 <> 0) Then
                    gIndexVal.Ratio = tResult8 / tResult7
                End If

                ' The ratio is charted straight away, while the normalized difference and
                ' experimental values are charted only after both have been computed.
                gStartSPCNum = gkRatioSPCNum
                ShowIndexChart(gIndexVal.Ratio, gkRatioSPCNum, gRatioElementNum, gElapsedTime)
                ' ShowIndexChart takes this counter ByRef and lowers it by one when the chart is
                ' full. At 200 it becomes 199, the point lands at index 199, and the increment
                ' here brings it back to 200, so the counter never goes past 200.
                gRatioElementNum += 1

            End If 'if show ratio calculations

            'Calculate Normalized Differential Index
            If MDIForm1.DefInstance.miCalcNDI.Checked And (gIndexVal.NormDiffX <> 0) And (gIndexVal.NormDiffY <> 0) Then
                FunctionName = "Normalized Defference Index"
                gNormDiffValid = -1

                tResult3 = Integrate(gIndexVal.NormDiffX - 1, X, SPCToView)
                tResult4 = Integrate(gIndexVal.NormDiffY - 1, Y, SPCToView)

                If gUseAverage(gkNormDiffIndex) Then
                    tResult9 = X
                    tResult10 = Y
                Else
                    tResult9 = tResult3
                    tResult10 = tResult4
                End If

                ' NDI is (X - Y) / (X + Y). For example, X = 0.6 and Y = 0.2 give 0.4 / 0.8 = 0.5.
                ' A zero sum skips the update and keeps the previous NormDiff.
                If tResult9 + tResult10 <> 0 Then
                    gIndexVal.NormDiff = (tResult9 - tResult10) / (tResult9 + tResult10)
                End If

            End If 'if show Normalized Differential calculations

            'Calculate Experimental
            If MDIForm1.DefInstance.miCalcExper.Checked Then
                FunctionName = "Experimental Index"
                gExperimentalValid = -1

                ' Four band results are gathered, and tResult1 to tResult4 are then reused as the
                ' operands, replacing any values the ratio branch left in them.
                tResult5 = Integrate(gIndexVal.Band1 - 1, Band1Average, SPCToView)
                tResult6 = Integrate(gIndexVal.Band2 - 1, Band2Average, SPCToView)
                tResult11 = Integrate(gIndexVal.Band3 - 1, Band3Average, SPCToView)
                tResult12 = Integrate(gIndexVal.Band4 - 1, Band4Average, SPCToView)

                If gUseAverage(gkExperimentalIndex) Then
                    tResult1 = Band1Average
                    tResult2 = Band2Average
                    tResult3 = Band3Average
                    tResult4 = Band4Average
                Else
                    tResult1 = tResult5
                    tResult2 = tResult6
                    tResult3 = tResult11
                    tResult4 = tResult12
                End If

                ' Op1 combines bands 1 and 2 into tResult8: 0 adds, 1 subtracts, 2 multiplies, and
                ' any other value divides. When the divisor is zero the division is skipped and
                ' tResult8 keeps its previous value.
                Select Case gIndexVal.Op1
                    Case 0
                        tResult8 = tResult1 + tResult2
                    Case 1
                        tResult8 = tResult1 - tResult2
                    Case 2
                        tResult8 = tResult1 * tResult2
                    Case Else
                        If (tResult2 <> 0) Then tResult8 = tResult1 / tResult2
                End Select

                ' Op3 combines bands 3 and 4 into tResult7 with the same code meanings as Op1.
                Select Case gIndexVal.Op3
                    Case 0
                        tResult7 = tResult3 + tResult4
                    Case 1
                        tResult7 = tResult3 - tResult4
                    Case 2
                        tResult7 = tResult3 * tResult4
                    Case Else
                        If (tResult4 <> 0) Then tResult7 = tResult3 / tResult4
                End Select
                ' Op2 joins the two partial results. Codes 0 to 2 jump to Case_out, and any other
                ' code falls through to the guarded division below. For example, Op1 = 1, Op3 = 0
                ' and Op2 = 3 with bands 0.8, 0.2, 0.5 and 0.5 give (0.8 - 0.2) / (0.5 + 0.5) =
                ' 0.6.
                Select Case gIndexVal.Op2
                    Case 0
                        gIndexVal.Experimental = tResult8 + tResult7
                        GoTo Case_out
                    Case 1
                        gIndexVal.Experimental = tResult8 - tResult7
                        GoTo Case_out
                    Case 2
                        gIndexVal.Experimental = tResult8 * tResult7
                        GoTo Case_out
                End Select
                If tResult7 <> 0 Then
                    gIndexVal.Experimental = tResult8 / tResult7
                End If
Case_out:
            End If

            ' Only the menu item gates this, so when NormDiffX or NormDiffY is unset, the previous
            ' NormDiff value is plotted again.
            If MDIForm1.DefInstance.miCalcNDI.Checked Then
                gStartSPCNum = gkNormDiffSPCNum
                ShowIndexChart(gIndexVal.NormDiff, gkNormDiffSPCNum, gNormDiffElementNum, gElapsedTime)
                gNormDiffElementNum += 1
            End If

            If MDIForm1.DefInstance.miCalcExper.Checked Then
                gStartSPCNum = gkExperimentalSPCNum
                ShowIndexChart(gIndexVal.Experimental, gkExperimentalSPCNum, gExperimentalElementnum, gElapsedTime)
                gExperimentalElementnum += 1
            End If

            'Calculate Derivative
            If MDIForm1.DefInstance.miCalcDeriv.Checked And (gIndexVal.Derivative <> 0) Then
                FunctionName = "Derivative Index"
                ' CalcDerivBand reads the same slot, raw or ratio, as the other indexes.
                gIndexVal.DerivResult = CalcDerivBand(SPCToView)
                gStartSPCNum = gkDerivativeSPCNum
                ShowIndexChart(gIndexVal.DerivResult, gkDerivativeSPCNum, gDerivativeElementNum, gElapsedTime)

                gDerivativeElementNum += 1
            End If

            'Calculate integral and show integral
            If MDIForm1.DefInstance.miCalcIntegral.Checked And (gIndexVal.Integral <> 0) Then
                FunctionName = "Integral Index"
                ' Here the integral is the charted value and the average written into tResult14 is
                ' discarded.
                gIndexVal.IntegralResult = Integrate(gIndexVal.Integral - 1, tResult14, SPCToView)
                gStartSPCNum = gkIntegralSPCNum
                ShowIndexChart(gIndexVal.IntegralResult, gkIntegralSPCNum, gIntegralElementNum, gElapsedTime)
                gIntegralElementNum += 1

            End If

            'Calculate average and show average
            If MDIForm1.DefInstance.miCalcAverage.Checked And (gIndexVal.Average <> 0) Then
                FunctionName = "Average Index"
                ' This is the reverse of the integral branch: the return value goes to tResult14
                ' and is ignored, while the average output lands in gIndexVal.AverageResult, which
                ' is what gets charted.
                tResult14 = Integrate(gIndexVal.Average - 1, gIndexVal.AverageResult, SPCToView)
                gStartSPCNum = gkAverageSPCNum
                ShowIndexChart(gIndexVal.AverageResult, gkAverageSPCNum, gAverageElementNum, gElapsedTime)
                gAverageElementNum += 1

            End If

            'Calculate diagnostic and show diagnostic
            If MDIForm1.DefInstance.miCalcDiag.Checked Then
                FunctionName = "Diagnostic Index"
                ' The diagnostic chart plots gVoltage directly, with no band calculation.
                gIndexVal.Diagnostics = gVoltage
                gStartSPCNum = gkDiagnosticsSPCNum
                ShowIndexChart(gVoltage, gkDiagnosticsSPCNum, gDiagnosticsElementNum, gElapsedTime)
                gDiagnosticsElementNum += 1

            End If

            FunctionName = ""

            Return

        Catch ex As Exception
            ' The exception is swallowed after it is logged and shown, so any index after the
            ' failing one is not charted on this call.
            Dim erString As String = String.Format("Error calculating {0} err={1}", FunctionName, ex.Message)
            DebugLogWriteLine(erString, ETrace.eBreif)
            MsgBox(erString, MsgBoxStyle.Exclamation, "UniSpec")
        Finally
            gStartSPCNum = SaveStartSPCNum
        End Try

    End Sub 'Calculate Index Values

    ''' <summary>
    ''' Returns the vertical pixel for point j of slot SPCNum. The baseline pixel is LowerGridPos +
    ''' GridMinY * YScaleFactor, and value * YScaleFactor is subtracted from it, so larger values
    ''' sit higher on screen. For example, LowerGridPos 400, GridMinY 0, scale 100 and value 0.5
    ''' give 400 - 50 = 350.
    ''' </summary>
    Public Function CalcYPixPos(ByRef j As Short, ByRef SPCNum As Short) As Short

        Dim func As Short
        Dim bTempCalc As Integer
        Dim TransSngl As Single
        Dim TempCalc As Single = gSpectra(SPCNum).LowerGridPos + _
                                gSpectra(SPCNum).GridMinY * _
                                gSpectra(SPCNum).YScaleFactor

        ' Reflectance is used only when the global view flag is on, the slot is at or below
        ' gkMaxNumOverlays, and the slot's ReflectanceOff is not set. Otherwise the raw value is
        ' plotted.
        If Not (CType(gViewReflectanceOn = -1 And (SPCNum <= gkMaxNumOverlays), Short) And Not gSpectra(SPCNum).ReflectanceOff) = 0 Then

            ' A zero reference point plots as a ratio of 1 instead of dividing by zero.
            If gRefArray(SPCNum, j) <> 0 Then
                TransSngl = gDataArray(SPCNum, j) / gRefArray(SPCNum, j)
            Else
                TransSngl = 1
            End If

            bTempCalc = CInt(TempCalc - (TransSngl * gSpectra(SPCNum).YScaleFactor))

            ' The result is clamped to ±30000 so that values far off the grid still fit in the
            ' Short return type without overflow.
            If Math.Abs(bTempCalc) < 30000 Then
                func = bTempCalc
            Else
                If bTempCalc > 0 Then func = 30000 Else func = -30000
            End If

        Else
            bTempCalc = CInt(TempCalc - (gDataArray(SPCNum, j) * gSpectra(SPCNum).YScaleFactor))
            If Math.Abs(bTempCalc) < 30000 Then
                func = bTempCalc
            Else
                If bTempCalc > 0 Then func = 30000 Else func = -30000
            End If
        End If

        Return func
    End Function

    Public Sub CrossHair(ByRef FormX As Form, ByRef X As Short, ByRef Y As Short)
        'put cross hair in chart

        If Y - 60 > gSpectra(gnSPCNum).UpperGridPos Then
        End If

    End Sub

    ''' <summary>
    ''' Clears the global marker flag and resets the marker fields of every slot from 0 through
    ''' gkDiagnosticsSPCNum whose marker is active, so the next activation starts again from the
    ''' left edge.
    ''' </summary>
    Public Sub DeactivateMarker()
        gMarkerActive = 0
        Dim bSPCNum As Short

        For bSPCNum = 0 To gkDiagnosticsSPCNum
            If gSpectra(bSPCNum).MarkerActive Then
                gSpectra(bSPCNum).DatPoint = 0
                gSpectra(bSPCNum).OldDatPoint = 0
                gSpectra(bSPCNum).MarkerActive = 0
            End If
        Next

    End Sub

    Public Sub GetScaleableFont()


        Dim FontName As String

        Dim Arial As Short
        Dim TimesNewRomn As Short

        Dim SmallFonts As Short
        Dim FontFound As Short

        If FontName = "Arial" Then
            Arial = FontFound
        End If

        If FontName = "Times New Roman" Then
            TimesNewRomn = FontFound
        End If

        If FontName = "Small Fonts" Then
            SmallFonts = FontFound
        End If

        If Arial Then

        ElseIf TimesNewRomn Then
        ElseIf SmallFonts Then
        End If

    End Sub
    ''' <summary>
    ''' Draws the vertical marker line at the slot's DatPoint on aG and a one-line readout across
    ''' the top: x value, units, y value and, for spectra, the pixel number. The pen, brush and font
    ''' are disposed in Finally on every exit, including the early Exit Sub, and any error is
    ''' rethrown wrapped with the name "ShowMarker".
    ''' </summary>
    Public Sub ShowMarker(ByVal aSPC As Short, ByVal aG As Graphics)
        Dim Marker As New Pen(Color.Black)
        Dim msFont As New Font("Arial", 9, FontStyle.Regular)
        Dim aX As Short
        Dim mybrush As Brush = New SolidBrush(Color.Black)
        Dim gridleft As Short

Try
        'it there enough point to show the marker
        If gSpectra(aSPC).NumPoints < 2 Then
            'no point so deactive marker
            gMarkerToView = -1
            Exit Sub
        End If
        Dim newx As Single
        Dim newy As Single
        Dim lastPt As Short
        Dim startScan As Short

        ' When zoom is on, slots below gkDarkSPCNum use the zoom wavelength window, and all other
        ' slots use their own MinX/MaxX.
        If gZoomOn And Not aSPC >= gkDarkSPCNum Then
            newy = gHighWavelength
            newx = gLowWavelength
        Else
            newx = gSpectra(aSPC).MinX
            newy = gSpectra(aSPC).MaxX
        End If

        startScan = 0

        'find the spectra element at the min x value
        While gWaveArray(aSPC, startScan) < newx
            startScan = startScan + 1
        End While


        'find the last element in the spectra if the max x value
        lastPt = gSpectra(aSPC).NumPoints - 1
        While newy < gWaveArray(aSPC, lastPt)
            lastPt -= 1
        End While

        Dim numPoints As Short

        numPoints = lastPt - startScan

        ' Forcing at least 1 prevents division by zero when the window holds a single point.
        If numPoints = 0 Then numPoints = 1


        gGridWidth = gSpectra(aSPC).RightGridPos - gSpectra(aSPC).LeftGridPos
        gridleft = gSpectra(aSPC).LeftGridPos
        Dim gridRange As Short = gSpectra(aSPC).DatPoint - startScan
        ' The marker's fraction of the visible range is mapped across the grid width. For example,
        ' startScan 10, numPoints 100, DatPoint 35, left 50 and width 400 give 25 / 100 = 0.25, so
        ' the line is drawn at 0.25 * 400 + 50 = 150.
        Dim percentToPoint As Single = gridRange / numPoints
        Dim lineposF As Single = percentToPoint * gGridWidth + gridleft
        Dim lineposS As Short = CType(lineposF, Short)
        'draw the marker on the spectra graph


        aG.DrawLine(Marker, lineposS, gSpectra(aSPC).UpperGridPos, lineposS, gSpectra(aSPC).LowerGridPos)
        ' The drawn pixel is converted back to an index and stored, so MoveMarker's later erase
        ' pass finds the same spot. With the numbers above, (150 - 50) / 400 * 100 + 10 = 35.
        gSpectra(aSPC).OldDatPoint = ((lineposS - gridleft) / gGridWidth * numPoints) + startScan


        Dim currStr As String
        Dim aY As Short = 0
        Dim strUnits As String
        Dim TextWidth As Integer

        If aSPC < gkDarkSPCNum Then
            ' The readout is centred using the width of a fixed template string, and each piece is
            ' then drawn in turn, with aX advanced by that piece's measured width.
            TextWidth = aG.MeasureString("000.0 nm, 0.000, pixel=100", msFont).Width
        Else
            TextWidth = aG.MeasureString("000.0 Seconds, 0.000", msFont).Width
        End If
        aX = gSpectra(aSPC).LeftGridPos + (gGridWidth - TextWidth) / 2

        currStr = String.Format("{0:F1} ", gWaveArray(aSPC, gSpectra(aSPC).DatPoint))
        aG.DrawString(currStr, msFont, mybrush, aX, aY)
        aX = aX + aG.MeasureString(currStr, msFont).Width

        ' Slots from gkRatioSPCNum upward are time-series index charts whose x values are elapsed
        ' seconds.
        If aSPC < gkRatioSPCNum Then
            currStr = "nm, "
        Else
            currStr = "Seconds, "
        End If
        aG.DrawString(currStr, msFont, mybrush, aX, aY)
        aX = aX + aG.MeasureString(currStr, msFont).Width

        Dim temp As Single
        ' In reflectance view, the y value is the slot's data divided by the gkRefSPCNum row, with
        ' 1 used for a zero reference. In absorbance view it becomes log10(1/R), so R = 0.1 shows
        ' 1. Non-positive ratios show 0.
        If (CType(gViewReflectanceOn = -1 And aSPC <= gkMaxNumOverlays, Short) And Not gSpectra(aSPC).ReflectanceOff) <> 0 Then
            If gDataArray(gkRefSPCNum, gSpectra(aSPC).DatPoint) <> 0 Then
                temp = gDataArray(aSPC, gSpectra(aSPC).DatPoint) / gDataArray(gkRefSPCNum, gSpectra(aSPC).DatPoint)
            Else
                temp = 1
            End If
            If gViewAbsorbanceOn Then
                If temp > 0 Then
                    temp = LOG10(1 / temp)
                Else
                    temp = 0
                End If
            End If
        Else
            temp = gDataArray(aSPC, gSpectra(aSPC).DatPoint)
        End If

        strUnits = ""
        currStr = CHART.FormatNumber(temp, strUnits)
        aG.DrawString(currStr, msFont, mybrush, aX, aY)
        aX = aX + aG.MeasureString(currStr, msFont).Width

        If aSPC < gkRatioSPCNum Then
            ' Pixel numbers are shown 1-based, so index 0 reads as Pixel=1.
            currStr = ", Pixel=" + CleanInt(gSpectra(aSPC).DatPoint + 1)
            aG.DrawString(currStr, msFont, mybrush, aX, aY)
            aX += aG.MeasureString(currStr, msFont).Width
        End If

        ' gMarkerToView is set to -1 only after a full draw.
        gMarkerToView = -1
Catch ex As Exception
    Throw New Exception("ShowMarker", ex)
Finally
    If Not IsNothing(Marker) Then Marker.Dispose()
    If Not IsNothing(mybrush) Then mybrush.Dispose()
    If Not IsNothing(msFont) Then msFont.Dispose()
End Try
    End Sub


    ''' <summary>
    ''' Moves the slot's marker index by keyboard without drawing anything, using the same
    ''' visible-range search as ShowMarker. An inactive marker is first switched on at startScan.
    ''' </summary>
    Public Sub MoveMarkerKey(ByVal aSPC As Short, ByVal aKeyCode As System.Windows.Forms.Keys)

        'This routine is to move the marker without display it
        'this is can use by software ActiveX

        'it there enough point to show the marker
        If gSpectra(aSPC).NumPoints < 2 Then
            'no point so deactive marker
            Exit Sub
        End If
        Dim newx As Single
        Dim newy As Single

        If gZoomOn And Not aSPC >= gkDarkSPCNum Then
            newy = gHighWavelength
            newx = gLowWavelength
        Else
            newx = gSpectra(aSPC).MinX
            newy = gSpectra(aSPC).MaxX
        End If
        Dim startScan As Short = 0

        'find the spectra element at the min x value
        While gWaveArray(aSPC, startScan) < newx
            startScan = startScan + 1
        End While

        'find the last element in the spectra if the max x value
        Dim lastPt As Short = gSpectra(aSPC).NumPoints - 1
        While newy < gWaveArray(aSPC, lastPt)
            lastPt -= 1
        End While
        Dim numPoints As Short
        numPoints = lastPt - startScan
        If numPoints = 0 Then numPoints = 1

        If Not gSpectra(aSPC).MarkerActive Then
            gSpectra(aSPC).MarkerActive = True
            gSpectra(aSPC).DatPoint = startScan
        End If

        ' Left and Right step by one point, Up/PageUp and Down/PageDown by 20, Home goes to the
        ' first visible point and End to the middle of the range. Any other key returns at once
        ' and leaves gMarkerToView unchanged.
        Select Case aKeyCode
            Case Windows.Forms.Keys.Left
                gSpectra(aSPC).DatPoint = gSpectra(aSPC).DatPoint - 1
            Case Windows.Forms.Keys.PageUp
                gSpectra(aSPC).DatPoint = gSpectra(aSPC).DatPoint - 20
            Case Windows.Forms.Keys.Up
                gSpectra(aSPC).DatPoint = gSpectra(aSPC).DatPoint - 20
            Case Windows.Forms.Keys.Right
                gSpectra(aSPC).DatPoint = gSpectra(aSPC).DatPoint + 1
            Case Windows.Forms.Keys.PageDown
                gSpectra(aSPC).DatPoint = gSpectra(aSPC).DatPoint + 20
            Case Windows.Forms.Keys.Down
                gSpectra(aSPC).DatPoint = gSpectra(aSPC).DatPoint + 20
            Case Windows.Forms.Keys.Home
                gSpectra(aSPC).DatPoint = startScan
            Case Windows.Forms.Keys.End
                gSpectra(aSPC).DatPoint = startScan + numPoints / 2
            Case Else
                Exit Sub
        End Select

        ' Moving past either end wraps to the other end instead of clamping. For example, with
        ' startScan 10, lastPt 110 and DatPoint 100, PageDown gives 120, which wraps to 10.
        If gSpectra(aSPC).DatPoint > lastPt Then
            gSpectra(aSPC).DatPoint = startScan
        End If

        If gSpectra(aSPC).DatPoint < startScan Then
            gSpectra(aSPC).DatPoint = lastPt
        End If

        gMarkerToView = -1
    End Sub
    ''' <summary>
    ''' Sets the slot's marker index from a clicked x pixel, using the same visible-range search and
    ''' wrap-around as MoveMarkerKey, without drawing.
    ''' </summary>
    Public Sub MoveMarkerMouse(ByVal aSPC As Short, ByVal aPos As Single)


        'This routine move the marker to the position where user clicked on the chart

        'it there enough point to show the marker
        If gSpectra(aSPC).NumPoints < 2 Then
            'no point so deactive marker
            Exit Sub
        End If
        Dim newx As Single
        Dim newy As Single

        If gZoomOn And Not aSPC >= gkDarkSPCNum Then
            newy = gHighWavelength
            newx = gLowWavelength
        Else
            newx = gSpectra(aSPC).MinX
            newy = gSpectra(aSPC).MaxX
        End If
        Dim startScan As Short = 0

        'find the spectra element at the min x value
        While gWaveArray(aSPC, startScan) < newx
            startScan = startScan + 1
        End While

        'find the last element in the spectra if the max x value
        Dim lastPt As Short = gSpectra(aSPC).NumPoints - 1
        While newy < gWaveArray(aSPC, lastPt)
            lastPt -= 1
        End While
        Dim numPoints As Short
        numPoints = lastPt - startScan
        If numPoints = 0 Then numPoints = 1

        If Not gSpectra(aSPC).MarkerActive Then
            gSpectra(aSPC).MarkerActive = True
            gSpectra(aSPC).DatPoint = startScan
        End If

        'get position in X to show the marker
        If aPos >= gSpectra(aSPC).LeftGridPos And _
            aPos <= gSpectra(aSPC).RightGridPos Then
            gGridWidth = gSpectra(aSPC).RightGridPos - gSpectra(aSPC).LeftGridPos
            ' The pixel's fraction of the grid width is scaled to the visible index range. For
            ' example, left 50, width 400, startScan 10, numPoints 100 and aPos 250 give 10 + 0.5
            ' * 100 = 60.
            gSpectra(aSPC).DatPoint = CType(startScan + ((aPos - gSpectra(aSPC).LeftGridPos) / gGridWidth) * numPoints, Short)
        End If

        If gSpectra(aSPC).DatPoint > lastPt Then
            gSpectra(aSPC).DatPoint = startScan
        End If

        If gSpectra(aSPC).DatPoint < startScan Then
            gSpectra(aSPC).DatPoint = lastPt
        End If

        gMarkerToView = -1
    End Sub

    ''' <summary>
    ''' Moves and draws the marker on gGrfx and writes the readout above the chart. X is either a
    ''' mouse pixel or one of the gkEraseMarker/gkRedrawMarker codes. Every path ends at
    ''' PointsFewer, where the pen, brush and font are disposed.
    ''' </summary>
    Public Sub MoveMarker(ByRef FormX As Form, ByRef SPCNum As Short, ByRef Inkey As Short, ByRef X As Single)
        Dim NewPos As Short  'Print positions for cursor
        Dim NewXPos As Short  'Print positions for cursor
        Dim NewYPos As Short  'Print positions for cursor
        'Make me a pen to draw the marker
        Dim Marker As New Pen(Color.Black)
        Dim msFont As New Font("Arial", 8, FontStyle.Regular)
        Dim MarkerXPos As Short
        Dim aX As Short
        Dim mybrush As Brush = New SolidBrush(Color.Black)
        Dim Border As Short
        Dim gridleft As Short


        'if the value XPos is -1 then the MoveMarker routine is called
        'from the DrawWin package it self and all parameters are skipped.
        'This is so the marker may be automatically displayed when
        'reading arrows spectra.

        '************************************************************************

        'only move the marker if a parameter is set
        '(actually x is set to -1 from Readarraws...)
        If (Inkey >= KEY_PAGEUP And Inkey <= KEY_DOWN Or Inkey = gkMouseCalled Or X = gkEraseMarker) Then
        Else
            'exit the routine if the value XPos is not -1 and Inkey is not
            'zero 1...
            GoTo PointsFewer
        End If

        'only do the stuff in this part of the routine if the
        'number of points >= 2.
        If Not gSpectra(SPCNum).NumPoints < 2 Then
        Else
            'if points <=1 then we don't need to go any further...
            GoTo PointsFewer
        End If

        'here we go...
        Dim newx As Single
        Dim newy As Single
        If gZoomOn And Not SPCNum >= gkDarkSPCNum Then
            newy = gHighWavelength
            newx = gLowWavelength
        Else
            newx = gSpectra(SPCNum).MinX
            newy = gSpectra(SPCNum).MaxX
        End If
        Dim startScan As Short = 0

        'find the spectra element at the min x value
        While gWaveArray(SPCNum, startScan) < newx
            startScan = startScan + 1
        End While


        'find the last element in the spectra if the max x value
        Dim lastPt As Short = gSpectra(SPCNum).NumPoints - 1
        While newy < gWaveArray(SPCNum, lastPt)
            lastPt -= 1
        End While

        Dim numPoints As Short
        numPoints = lastPt - startScan
        If numPoints = 0 Then numPoints = 1

        gGridWidth = gSpectra(SPCNum).RightGridPos - _
                gSpectra(SPCNum).LeftGridPos
        gridleft = gSpectra(SPCNum).LeftGridPos
        ' The previous marker index is turned into a grid fraction, and anything outside 0 to 1 is
        ' treated as 0. Border and NewPos are then the pixel position of the previously drawn
        ' marker.
        Dim percentToPointOffsetZero As Single = (gSpectra(SPCNum).OldDatPoint - startScan) / numPoints
        If percentToPointOffsetZero < 0 Or percentToPointOffsetZero > 1 Then _
        percentToPointOffsetZero = 0

        Border = (percentToPointOffsetZero * gGridWidth) + gridleft
        NewPos = CalcYPixPos(gSpectra(SPCNum).OldDatPoint, SPCNum)


        ' On the first paint the marker is activated at the first visible point and drawn at the
        ' grid's left edge.
        If Not gSpectra(SPCNum).MarkerActive Then
            'firstpaint

            If X = gkRedrawMarker Then X = 0
            gSpectra(SPCNum).MarkerActive = True
            gSpectra(SPCNum).DatPoint = startScan
            Border = gridleft
            gGrfx.DrawLine(Marker, Border, gSpectra(SPCNum).UpperGridPos, _
                                    Border, gSpectra(SPCNum).LowerGridPos)
            CrossHair(FormX, Border, NewPos)

        End If
        ' An OldDatPoint of 0 means no earlier position was recorded, so the previous position is
        ' taken as the left edge.
        If gSpectra(SPCNum).OldDatPoint = 0 Then Border = gridleft

        ' X = -1 draws no marker or readout; the pen, brush and font are released at PointsFewer.
        If X = gkEraseMarker Then


            CrossHair(FormX, Border, NewPos)

            NewXPos = CType(((FormX.Width) - aX) / 2, Short)

            NewYPos = 10
            'undraw the original line


        Else


            'First lets get the current value of the
            'marker position (gsSpectra(ISPCNum)...PtLoc)
            'and change it based on what's come in through the key code

            'move the marker using the up down, pgup etc...

            Select Case Inkey
                ' KEY_LEFT/KEY_RIGHT step by one and PageUp/PageDown by 20. The mouse case maps X
                ' to an index exactly as MoveMarkerMouse does. Inkey values that pass the earlier
                ' range test but have no case here also leave through PointsFewer.
                Case KEY_LEFT
                    gSpectra(SPCNum).DatPoint = gSpectra(SPCNum).DatPoint - 1
                Case KEY_RIGHT
                    gSpectra(SPCNum).DatPoint = gSpectra(SPCNum).DatPoint + 1
                Case Windows.Forms.Keys.PageUp
                    gSpectra(SPCNum).DatPoint = gSpectra(SPCNum).DatPoint - 20
                Case Windows.Forms.Keys.PageDown
                    gSpectra(SPCNum).DatPoint = gSpectra(SPCNum).DatPoint + 20
                Case Windows.Forms.Keys.Home
                    gSpectra(SPCNum).DatPoint = startScan
                Case Windows.Forms.Keys.End
                    gSpectra(SPCNum).DatPoint = startScan + numPoints / 2
                Case gkMouseCalled
                    If X >= gSpectra(SPCNum).LeftGridPos And _
                        X <= gSpectra(SPCNum).RightGridPos Then

                        MarkerXPos = CType(X, Short)
                        gSpectra(SPCNum).DatPoint = CType(startScan + ((MarkerXPos - gSpectra(SPCNum).LeftGridPos) / gGridWidth) * numPoints, Short)

                    End If
                Case Else
                    GoTo PointsFewer
            End Select

            'does the current marker pos pass the lastPt?
            If gSpectra(SPCNum).DatPoint > lastPt Then
                gSpectra(SPCNum).DatPoint = startScan
            End If

            'does the current marker pos pass the Z position?
            If gSpectra(SPCNum).DatPoint < startScan Then
                gSpectra(SPCNum).DatPoint = lastPt
            End If

            ' Index to pixel, the same as ShowMarker: (DatPoint - startScan) / numPoints of the
            ' grid width, offset by the left edge.
            percentToPointOffsetZero = (gSpectra(SPCNum).DatPoint - startScan) / numPoints

            NewXPos = CType(percentToPointOffsetZero * gGridWidth + gridleft, Short)

            'get postion on chart to draw line

            'in pixels
            NewYPos = CalcYPixPos(gSpectra(SPCNum).DatPoint, SPCNum)
            ' The redraw request draws the line at the new position without touching the old one.
            ' In every other case the old position is passed to CrossHair before the new line is
            ' drawn and recorded.
            If X = gkRedrawMarker Then
                gGrfx.DrawLine(Marker, _
                                NewXPos, gSpectra(SPCNum).UpperGridPos, NewXPos, gSpectra(SPCNum).LowerGridPos)

                'crosshair



                CrossHair(FormX, NewXPos, NewYPos)
                If SPCNum < gkDarkSPCNum Then
                    X = gGrfx.MeasureString("000.0 nm, 0.000, pixel=100", msFont).Width
                Else
                    X = gGrfx.MeasureString("000.0 Seconds, 0.000", msFont).Width
                End If

                NewXPos = CType(gSpectra(SPCNum).LeftGridPos + _
                                 ((gSpectra(SPCNum).RightGridPos - gSpectra(SPCNum).LeftGridPos) - _
                                 X) / 2, Short)
                NewYPos = 10
            Else

                CrossHair(FormX, Border, NewPos)
                gGrfx.DrawLine(Marker, _
                   NewXPos, gSpectra(SPCNum).UpperGridPos, NewXPos, gSpectra(SPCNum).LowerGridPos)
                'crosshair
                CrossHair(FormX, NewXPos, NewYPos)
                ' The drawn pixel is converted back to an index and stored for the next erase. For
                ' example, pixel 150, left 50, width 400, numPoints 100 and startScan 10 give 35.
                gSpectra(SPCNum).OldDatPoint = CType((NewXPos - gridleft) / gGridWidth * numPoints + startScan, Short)
            End If

            'get my lenghth and Height of the string for the drawstring function


            If SPCNum < gkDarkSPCNum Then
                ' X is ByRef, so a variable the caller passed in receives this text width once the
                ' call returns.
                X = gGrfx.MeasureString("000.0 nm, 0.000, pixel=100", msFont).Width
            Else
                X = gGrfx.MeasureString("000.0 Seconds, 0.000", msFont).Width
            End If

            ' The readout is centred over the grid using the template width measured into X.
            NewXPos = CType(gSpectra(SPCNum).LeftGridPos + _
                             ((gSpectra(SPCNum).RightGridPos - gSpectra(SPCNum).LeftGridPos) - _
                             X) / 2, Short)
            NewYPos = 0


            'displaying this stuff in the text box ontop of chart
            'variables to use with those calls..
            ' declare the variable justincase...
            Dim PrintX As Short
            Dim PrintY As Short
            Dim currStr As String
            PrintX = NewXPos
            PrintY = NewYPos

            ' The wavelength is converted with the default Single-to-String conversion, so unlike
            ' ShowMarker it has no fixed single decimal place.
            currStr = gWaveArray(SPCNum, gSpectra(SPCNum).DatPoint)
            'print the original layer to the screen

            gGrfx.DrawString(currStr, msFont, mybrush, PrintX, PrintY)
            'redeclare Printx since it changes
            PrintX = CType(PrintX + gGrfx.MeasureString(currStr, msFont).Width, Short)

            If SPCNum < gkRatioSPCNum Then
                currStr = "nm, "
            Else
                currStr = "Seconds, "
            End If

            gGrfx.DrawString(currStr, msFont, mybrush, PrintX, PrintY)
            'redeclare Printx since it changes
            PrintX = CType(PrintX + gGrfx.MeasureString(currStr, msFont).Width, Short)

            Dim num As Single
            ' This is the same reflectance and absorbance conversion as ShowMarker, reading the
            ' gkRefSPCNum row.
            If CType(gViewReflectanceOn = -1 And SPCNum <= gkMaxNumOverlays, Short) And Not gSpectra(SPCNum).ReflectanceOff Then
                If gDataArray(gkRefSPCNum, gSpectra(SPCNum).DatPoint) <> 0 Then
                    num = gDataArray(SPCNum, gSpectra(SPCNum).DatPoint) / gDataArray(gkRefSPCNum, gSpectra(SPCNum).DatPoint)
                Else
                    num = 1
                End If
                If gViewAbsorbanceOn Then
                    If num > 0 Then
                        Dim stemp As Single = 1 / num
                        num = LOG10(stemp)
                    Else
                        num = 0
                    End If
                End If
            Else
                num = gDataArray(SPCNum, gSpectra(SPCNum).DatPoint)
            End If

            currStr = ""
            currStr = CHART.FormatNumber(num, currStr)
            gGrfx.DrawString(currStr, msFont, mybrush, PrintX, PrintY)
            'redeclare Printx since it changes
            PrintX = CType(PrintX + gGrfx.MeasureString(currStr, msFont).Width, Int16)

            If SPCNum < gkRatioSPCNum Then
                currStr = ", Pixel=" + CleanInt(gSpectra(SPCNum).DatPoint + 1)
                gGrfx.DrawString(currStr, msFont, mybrush, PrintX, PrintY)
                'redeclare Printx since it changes
                PrintX = CType(PrintX + gGrfx.MeasureString(currStr, msFont).Width, Int16)
            End If

            gMarkerToView = -1
        End If
' Every path joins here, so the GDI objects created at the top are always disposed.
PointsFewer:
        Marker.Dispose()
        mybrush.Dispose()
        msFont.Dispose()
        Exit Sub
    End Sub


    Public Sub PickForm(ByRef KeyCode As Short)
        Select Case (KeyCode)

            'matched to the toolbox
            Case Windows.Forms.Keys.F1
                ' F1 brings up the main MDI form.
                MDIForm1.DefInstance.Show()
            Case Windows.Forms.Keys.F2
            Case Windows.Forms.Keys.F3
            Case Windows.Forms.Keys.F4
            Case Windows.Forms.Keys.F5
            Case Windows.Forms.Keys.F6
            Case Windows.Forms.Keys.F7
            Case Windows.Forms.Keys.F8
            Case Windows.Forms.Keys.F9

        End Select

    End Sub

    ''' <summary>
    ''' Makes SPCNum the chart shown on the main form. The old number is read before gFormSPCArray
    ''' is overwritten, so SwapActiveChart can move the marker from it.
    ''' </summary>
    Public Sub SelectActiveChart(ByRef SPCNum As Short)
        Dim NewNum As Short

        NewNum = SPCNum
        Dim OldNum As Short
        OldNum = gFormSPCArray(gkOnmdiform1)
        gFormSPCArray(gkOnmdiform1) = NewNum

        If NewNum <> OldNum Then
            SwapActiveChart(MDIForm1.DefInstance, NewNum, OldNum)
        End If

        gMarkerToView = NewNum
        gnMainViewSpectraNumber = NewNum

    End Sub

    ''' <summary>
    ''' Exits when SPCNum equals gStartSPCNum. Otherwise it asks CalcNewSPCNum for the next chart on
    ''' the current form and swaps only if the number changed. Both numbers start at 0, so a form
    ''' CalcNewSPCNum does not handle leaves them equal and nothing swaps.
    ''' </summary>
    Public Sub SetNextChartActive(ByRef FormX As Form, ByRef KeyCode As Short, ByRef SPCNum As Short)
        Dim NewNum As Short
        Dim OldNum As Short


        If gStartSPCNum = SPCNum Then Exit Sub

        CalcNewSPCNum(NewNum, OldNum)


        If OldNum <> NewNum Then
            SwapActiveChart(FormX, NewNum, OldNum)
        End If

    End Sub

    ''' <summary>
    ''' Picks the next chart for the form named by gnOnFormX and records it in gFormSPCArray for
    ''' that form. The outputs are Object, so the callers' Short variables are boxed and converted
    ''' back.
    ''' </summary>
    Public Sub CalcNewSPCNum(ByRef NewSPCNum As Object, ByRef OldSPCNum As Object)

        Select Case gnOnFormX
            Case gkOnmdiform1
                If gStartSPCNum < gnSPCNum Then
                    Dim maximumSPCnum As Short = gStartSPCNum
                    Dim minimumSPCnum As Short = gnSPCNum


                    ' This cycles downward through the slots, wrapping below gStartSPCNum back to
                    ' gnSPCNum.
                    RotateSPCNum(OldSPCNum, NewSPCNum, maximumSPCnum, minimumSPCnum)
                Else

                    OldSPCNum = gFormSPCArray(gnOnFormX)

                    ' This steps down from the form's current chart, wraps below 0 to
                    ' gNumOverlays, and skips any slot lying strictly between gnSPCNum and
                    ' gStartSPCNum. For example, with gnSPCNum 3, gStartSPCNum 8 and current 0,
                    ' the step gives -1, which wraps to gNumOverlays; if that is 5, it lies
                    ' between 3 and 8 and becomes 3.
                    NewSPCNum = OldSPCNum - 1
                    If NewSPCNum < 0 Then NewSPCNum = gNumOverlays
                    If NewSPCNum < gStartSPCNum And NewSPCNum > gnSPCNum Then
                        NewSPCNum = gnSPCNum
                    End If

                    gFormSPCArray(gnOnFormX) = NewSPCNum
                End If
            Case gkOnNormDiffForm
                 ' Rotation happens only when both the normalized difference and experimental
                 ' charts are enabled, wrapping below gkNormDiffSPCNum to gkExperimentalSPCNum.
                 If MDIForm1.DefInstance.miCalcNDI.Checked And _
                    MDIForm1.DefInstance.miCalcExper.Checked Then
                    Dim maximumSPCnum As Short = gkNormDiffSPCNum
                    Dim minimumSPCnum As Short = gkExperimentalSPCNum

                    RotateSPCNum(OldSPCNum, NewSPCNum, maximumSPCnum, minimumSPCnum)
                End If

            Case gkOnAverageForm
                    Dim maximumSPCnum As Short = gkAverageSPCNum
                    Dim minimumSPCnum As Short = gkAverageSPCNum


                    ' Both bounds are gkAverageSPCNum, so a form already showing that chart keeps
                    ' it, and SetNextChartActive then swaps nothing.
                    RotateSPCNum(OldSPCNum, NewSPCNum, maximumSPCnum, minimumSPCnum)

        End Select
    End Sub

    ''' <summary>
    ''' The old and new chart numbers go back to the caller, and the new one is kept in
    ''' gFormSPCArray(gnOnFormX). With minimum 11 and maximum 12, current chart 11 becomes 12.
    ''' </summary>
    Public Sub RotateSPCNum(ByRef oldspcnum As Object, ByRef newspcnum As Object, ByVal minimumspcnum As Object, ByVal maximumspcnum As Object)

        oldspcnum = gFormSPCArray(gnOnFormX)

        newspcnum = oldspcnum - 1
        ' The parameters are Object, so the subtraction and comparison are late bound. For
        ' example, current 20 with minimum 20 and maximum 22 gives 19, which is below 20, so the
        ' result is 22.
        If newspcnum < minimumspcnum Then newspcnum = maximumspcnum
        gFormSPCArray(gnOnFormX) = newspcnum

    End Sub

    ''' <summary>
    ''' Appends one (time, value) point to every slot from gStartSPCNum to aSPCNum and updates each
    ''' slot's point count and x range. Callers set gStartSPCNum equal to aSPCNum, so normally only
    ''' one slot is written.
    ''' </summary>
    Public Sub ShowIndexChart(ByRef Value As Single, _
                                ByRef aSPCNum As Short, _
                                ByRef ArrayElementNum As Short, _
                                ByRef aElapsedTime As Single)


        ' If no chart is marked for the marker, this chart takes it.
        If gMarkerToView = -1 Then
            gMarkerToView = aSPCNum
        End If

        Dim SPC As Short
        Dim ShiftIndex As Short


        'determine if there is enough room to stick this NewSPCNumber on the end
        'of the massive spectral arrays.  If not, shift everything back down to
        'elem'ement0, throwing away the first one.
        If (ArrayElementNum + 1) > 200 Then    'enough space already left?
            'there wasnt enough space, so cull the first element off
            ArrayElementNum -= 1
            For SPC = gStartSPCNum To aSPCNum

                For ShiftIndex = 0 To ArrayElementNum - 1   'New array starts where olde second element was
                    gWaveArray(SPC, ShiftIndex) = gWaveArray(SPC, ShiftIndex + 1)
                    gDataArray(SPC, ShiftIndex) = gDataArray(SPC, ShiftIndex + 1)
                Next ShiftIndex
            Next SPC
        End If


        'add the single point to the end of the array
        'now that we know we have enough space.
        For SPC = gStartSPCNum To aSPCNum
            gWaveArray(SPC, ArrayElementNum) = aElapsedTime

            ' The experimental slot always stores gIndexVal.Experimental, whatever Value was
            ' passed in.
            Select Case SPC
                Case gkExperimentalSPCNum
                    gDataArray(SPC, ArrayElementNum) = gIndexVal.Experimental
                Case Else
                    gDataArray(SPC, ArrayElementNum) = Value
            End Select


            'get the new number of points in the array

            gSpectra(SPC).NumPoints = ArrayElementNum + 1
            gSpectra(SPC).MaxX = aElapsedTime
            gSpectra(SPC).MinX = gWaveArray(SPC, 0)

        Next SPC

    End Sub

    Public Sub SwapActiveChart(ByRef FormX As Form, ByRef NewSPCNum As Short, ByRef OldSPCNum As Short)

        'flash active form's caption to show user which one is active

        If NewSPCNum <> 6 Then

        End If

        If gNumOverlays Then

        End If

        ' The old chart's marker is erased before its fields are cleared, because MoveMarker reads
        ' that chart's OldDatPoint to find the erase position. The position is then copied across
        ' and redrawn on the new chart.
        If gMarkerActive Then

            MoveMarker(FormX, OldSPCNum, gkMouseCalled, gkEraseMarker)
            gSpectra(NewSPCNum).DatPoint = gSpectra(OldSPCNum).DatPoint
            gSpectra(NewSPCNum).OldDatPoint = gSpectra(OldSPCNum).OldDatPoint
            gSpectra(NewSPCNum).MarkerActive = True

            gSpectra(OldSPCNum).DatPoint = 0
            gSpectra(OldSPCNum).OldDatPoint = 0
            gSpectra(OldSPCNum).MarkerActive = False

            MoveMarker(FormX, NewSPCNum, gkMouseCalled, gkRedrawMarker)
        Else
            ' With no active marker, the new chart simply starts with a cleared, inactive marker.
            gSpectra(NewSPCNum).DatPoint = 0
            gSpectra(NewSPCNum).OldDatPoint = 0
            gSpectra(NewSPCNum).MarkerActive = False
        End If

    End Sub

    Public Sub UpdateFormSize(ByRef FormX As Form, ByRef FormDimX As FormSizeType)

        ' Bounds are stored only in the normal window state, so minimizing or maximizing leaves
        ' the saved normal-size bounds untouched.
        If FormX.WindowState = FormWindowState.Normal Then
            FormDimX.Top = CType(FormX.Top, Short)
            FormDimX.Left_Pos = CType(FormX.Left, Short)
            FormDimX.Width = CType(FormX.Width, Short)
            FormDimX.Height = CType(FormX.Height, Short)
        End If

    End Sub
End Module
