' Runs a serial-connected spectrometer: key commands from SelectRoutine start dark, reference,
' data and overlay scans. Each scan fills a numbered slot of the shared gDataArray and gSpectra
' globals and redraws pbSpectraChart. Every scan passes through GetSpectralData, MMSPCAcqire,
' SerialAcquisition and ReadBytes; ReadBytes sets up the device once per port, requests a scan,
' and SerialPort_ParseDataReceived decodes the packed reply into gTemparray, which
' SerialAcquisition then corrects. Incoming bytes reach pComArrayList through the DataReceived
' event and are read by polling helpers, all under a Monitor lock on that list. SetDefCommParams
' creates the port, hooks those handlers and resets gScanAttempted, so the next scan repeats
' device setup.
Option Explicit On 

Imports System
Imports System.IO
Imports System.Threading
Imports System.Text

Module ACQUIRE

    Private ADData(256) As Int16 ' variable for acquired data.
    ''' <summary>
    ''' Queue of received byte arrays, one per DataReceived event. SerialPort_DataReceived appends
    ''' to it, while SerialPort_ScanByteRx removes from the front, CAL_Clear empties it and the two
    ''' CAL_WaitFor helpers only read it. Each of them holds Monitor on this list while touching it.
    ''' </summary>
    Private pComArrayList As System.Collections.ArrayList = New ArrayList(100) 'arraylist of comm buffers received from the serial port.
    ''' <summary>
    ''' Replaced by a new object on each SetDefCommParams call. The routines below close and reopen
    ''' it to move between 9600 and 19200 baud during device setup and scanning.
    ''' </summary>
    Public SerialPort As OpenNETCF.IO.Serial.Port
    Private ChanTags(256) As Int16      ' Array of channel tags for processing data  
    ''' <summary>
    ''' Serves both as the pixel count and as the radix that splits a value into high and low bytes.
    ''' For example, 1000 \ 256 = 3 and 1000 - 3 * 256 = 232.
    ''' </summary>
    Const NumPts As Int32 = 256      ' Nominal number of points from FW.

    ''' <summary>
    ''' Starts repeated scanning by enabling the main form's Timer1 at a 10 ms interval and updating
    ''' the button text and menu check to match. AutoScanOff undoes all three.
    ''' </summary>
    Sub AutoScanOn()
        MDIForm1.DefInstance.btnAutoScan.Text = "AutoScan On (9)"
        MDIForm1.DefInstance.miAutoScan.Checked = True
        MDIForm1.DefInstance.Timer1.Interval = 10
        MDIForm1.DefInstance.Timer1.Enabled = True
        ' -1 marks repeated scanning; SelectRoutine sets gStampTime to 0 before a single Next or
        ' Overlay scan.
        gStampTime = -1

    End Sub
    ''' <summary>
    ''' Turns off the label, the menu check and Timer1, and leaves the interval as it is.
    ''' SelectRoutine calls it before each key that talks to the instrument, and NextScan calls it
    ''' after a bad connection.
    ''' </summary>
    Sub AutoScanOff()

        MDIForm1.DefInstance.btnAutoScan.Text = "AutoScan Off (9)"
        MDIForm1.DefInstance.miAutoScan.Checked = False
        MDIForm1.DefInstance.Timer1.Enabled = False

    End Sub
    ''' <summary>
    ''' Returns the charts to an empty state. It marks no spectrum valid, zeroes the data of slots 0
    ''' through gkRefSPCNum, sets the point count of slots 0 through gkDiagnosticsSPCNum to 0, and
    ''' points each processing form back at its default slot.
    ''' </summary>
    Sub ClearCharts()
        gnValidSpectra = 0
        pbSpectraChart.Refresh()
        gnSPCNum = 0
        gNumOverlays = 0
        Dim SPCPtr As Int16, i As Int16

        For SPCPtr = 0 To gkRefSPCNum
            ' The data is zeroed using each slot's current NumPoints, so this loop has to come
            ' before the NumPoints reset below; with counts already 0, the inner loop would run
            ' zero times.
            For i = 0 To gSpectra(SPCPtr).NumPoints - 1
                gDataArray(SPCPtr, i) = 0
            Next i
        Next SPCPtr
        ' Makes the next NextScan reset the per-form element counters and restart the elapsed-time
        ' clock gTime0.
        gIndexReset = -1
        For SPCPtr = 0 To gkDiagnosticsSPCNum
            gSpectra(SPCPtr).NumPoints = 0
        Next SPCPtr
        ' gFormSPCArray maps each form to the slot it displays; the main form goes back to slot 0.
        gFormSPCArray(gkOnmdiform1) = 0
        gFormSPCArray(gkOnRatioForm) = gkRatioSPCNum
        gFormSPCArray(gkOnNormDiffForm) = gkNormDiffSPCNum
        gFormSPCArray(gkOnExperimentalForm) = gkExperimentalSPCNum
        gFormSPCArray(gkOnDerivativeForm) = gkDerivativeSPCNum
        gFormSPCArray(gkOnIntegralForm) = gkIntegralSPCNum
        gFormSPCArray(gkOnAverageForm) = gkAverageSPCNum
        gFormSPCArray(gkOnDiagnosticsForm) = gkDiagnosticsSPCNum
    End Sub

    ''' <summary>
    ''' Copies the source slot's data points, bounded by the source's NumPoints, and then everything
    ''' else that describes the spectrum through CopySpectraTypeExcludeData.
    ''' </summary>
    Sub CopySpectraType(ByRef SPCSource As Int16, ByRef SPCDest As Int16)
        Dim i As Int16

        For i = 0 To gSpectra(SPCSource).NumPoints - 1
            gDataArray(SPCDest, i) = gDataArray(SPCSource, i)
        Next i
        CopySpectraTypeExcludeData(SPCSource, SPCDest)
    End Sub

    ''' <summary>
    ''' Copies everything that describes a spectrum except its intensity values: point count,
    ''' wavelength axis, grid positions, axis ranges, integration time, gain, scale factors and grid
    ''' Y limits.
    ''' </summary>
    Sub CopySpectraTypeExcludeData(ByRef SPCSource As Int16, ByRef SPCDest As Int16)
        Dim i As Int16
        ' The destination's point count is set first because the wavelength copy below is bounded
        ' by it.
        gSpectra(SPCDest).NumPoints = gSpectra(SPCSource).NumPoints
        For i = 0 To gSpectra(SPCDest).NumPoints - 1
            gWaveArray(SPCDest, i) = gWaveArray(SPCSource, i)
        Next i
        gSpectra(SPCDest).RightGridPos = gSpectra(SPCSource).RightGridPos
        gSpectra(SPCDest).LeftGridPos = gSpectra(SPCSource).LeftGridPos
        gSpectra(SPCDest).UpperGridPos = gSpectra(SPCSource).UpperGridPos
        gSpectra(SPCDest).LowerGridPos = gSpectra(SPCSource).LowerGridPos
        gSpectra(SPCDest).MinX = gSpectra(SPCSource).MinX
        gSpectra(SPCDest).MaxX = gSpectra(SPCSource).MaxX
        gSpectra(SPCDest).MinY = gSpectra(SPCSource).MinY
        gSpectra(SPCDest).MaxY = gSpectra(SPCSource).MaxY
        gSpectra(SPCDest).IntegrationTime = gSpectra(SPCSource).IntegrationTime
        gSpectra(SPCDest).gain = gSpectra(SPCSource).gain
        gSpectra(SPCDest).XScaleFactor = gSpectra(SPCSource).XScaleFactor
        gSpectra(SPCDest).YScaleFactor = gSpectra(SPCSource).YScaleFactor
        gSpectra(SPCDest).GridMinY = gSpectra(SPCSource).GridMinY
        gSpectra(SPCDest).GridMaxY = gSpectra(SPCSource).GridMaxY
    End Sub
    ''' <summary>
    ''' Acquires into the dark slot and shows it on the main chart. Dark correction is not applied
    ''' to this slot. The dark slot is what NextScan, OverlayScan and ReferenceScan subtract when
    ''' gDarkCorrectionOn is set.
    ''' </summary>
    Sub DarkScan()
        Dim temporaryAutoScaleValue As Int16
        Dim lastmsg As String

        gDonotzoom = -1
        gProcessing = 0


        Try
            ' GetSpectralData makes the dark slot current and sets gnValidSpectra to -1 unless an
            ' exception escapes. When that happens, the display block runs after every acquisition
            ' that returns.
            GetSpectralData(gkDarkSPCNum)
            If gnValidSpectra = -1 Then
                ' Autoscale is forced on for the chart showing slot 8 only during this refresh.
                ' temporaryAutoScaleValue holds the old flag so it can be restored.
                temporaryAutoScaleValue = gAutoScaleOnArray(FormFromSPCNum(gkDarkSPCNum))
                gAutoScaleOnArray(FormFromSPCNum(gkDarkSPCNum)) = -1
                gnMainViewSpectraNumber = gkDarkSPCNum
                gstrMainViewXLabel = lastmsg
                gMarkerToView = gkDarkSPCNum
                pbSpectraChart.Refresh()
                gAutoScaleOnArray(FormFromSPCNum(gkDarkSPCNum)) = temporaryAutoScaleValue
            End If
        Catch ex As Exception
            Dim strmsg As String
            strmsg = String.Format("{0} Error doing Dark Scan. Please retry.", ex.Message)
            DebugLogWriteLine(strmsg, ETrace.eBreif)
            MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")
        End Try

    End Sub
    ''' <summary>
    ''' Busy-waits Ms milliseconds by polling Timer, the seconds since midnight, and blocks the
    ''' calling thread meanwhile. Because Ms is Int16, the longest wait is 32767 ms.
    ''' </summary>
    Public Sub delay(ByRef Ms As Int16)
        Dim secs As Single, Msecs As Single
        secs = Microsoft.VisualBasic.DateAndTime.Timer
        Msecs = CType((secs + (Ms / 1000)), Single)

        ' When the target falls past midnight it is wrapped, and the first loop spins until Timer
        ' drops below 1000, that is, until the clock has rolled over. Example: Timer 86399.9 with
        ' Ms 200 gives 86400.1, wrapped to 0.1. Without the wait, the second loop would see a
        ' target below the current time and return at once.
        If Msecs > 86399.94 Then
            Msecs = Msecs - 86400

            Do
                If Microsoft.VisualBasic.DateAndTime.Timer < 1000 Then Exit Do
            Loop While Microsoft.VisualBasic.DateAndTime.Timer > 0
        End If


        Do
        Loop While Msecs > Microsoft.VisualBasic.DateAndTime.Timer
    End Sub

    ''' <summary>
    ''' Sets gFlattopped to -1 when any point of the current slot exceeds 65534, otherwise to 0;
    ''' NextScan warns about saturation from this flag.
    ''' </summary>
    Sub CheckLightLevel()
        Dim i As Int16
        Dim ScanPixelMid As Int16
        Dim ScanPixelRange As Int16
        Dim ScanPixelLeft As Int16
        Dim ScanPixelRight As Int16
        Dim LowCount As Int16

        gFlattopped = 0

        For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
            If gDataArray(gnSPCNum, i) > 65534 Then
                gFlattopped = -1
            End If
        Next i

        ' This saves the Dark spectrum into the reference
        'Check to see if it is after a dark or reference scan
        If (gnSPCNum <> gkRefSPCNum) And (gnSPCNum <> gkDarkSPCNum) Then
            For i = 0 To gSpectra(gnSPCNum).NumPoints
                gRefArray(gnSPCNum, i) = gDataArray(gkRefSPCNum, i)
            Next i
        End If

        If gnSPCNum <> gkDarkSPCNum Then
            ScanPixelMid = gSpectra(gnSPCNum).NumPoints / 2
            ScanPixelRange = gSpectra(gnSPCNum).NumPoints / 10
            ScanPixelLeft = ScanPixelMid - ScanPixelRange
            ScanPixelRight = ScanPixelMid + ScanPixelRange

            For i = ScanPixelLeft To ScanPixelRight
                If gDataArray(gnSPCNum, i) < 10 Then LowCount = True
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Fills slot SPCNum with one acquisition. It copies the instrument wavelength table into the
    ''' slot's X values, sets the X range, point count and integration time, runs SerialAcquisition
    ''' into gTemparray, and then copies the counts into gDataArray.
    ''' </summary>
    Sub MMSPCAcqire(ByRef SPCNum As Int16)
        Dim lPointsAcquired As Int32 = NumPts
        Dim index As Int16

        For index = 0 To lPointsAcquired
            gWaveArray(SPCNum, index) = gInstrumentWavelengths(index)
        Next index
        ' MinX and MaxX are taken from the first and last of the 256 wavelengths.
        gSpectra(SPCNum).MinX = gWaveArray(SPCNum, 0)
        gSpectra(SPCNum).MaxX = gWaveArray(SPCNum, 255)
        gSpectra(SPCNum).NumPoints = CType(lPointsAcquired, Short)
        ' Stored as a tenth of gIntegTime; for example, 400 becomes 40.
        gSpectra(SPCNum).IntegrationTime = CType(gIntegTime / 10, Single)
        ' On a completed scan, ReadBytes decodes into gTemparray inside this call, and
        ' SerialAcquisition then averages and corrects it in place before the copy below.
        SerialAcquisition(gTemparray, lPointsAcquired, gNumToAverage)


        ' Points 1 through 255 are copied in the loop; point 0 is assigned separately after it.
        For index = 1 To lPointsAcquired - 1
            gDataArray(SPCNum, index) = gTemparray(index)
        Next index
        gDataArray(SPCNum, 0) = gDataArray(SPCNum, 1)
        gDataArray(SPCNum, 0) = gTemparray(0)
    End Sub
    ''' <summary>
    ''' One scan into slot SPCNum, which becomes the current slot. The spectrum counts as valid
    ''' even after a bad connection: NextScan reads gnBadConnection and gFlattopped afterwards.
    ''' </summary>
    Sub GetSpectralData(ByVal SPCNum As Int16)
        ' gnSPCNum is set before acquisition because CheckLightLevel reads it to know which slot
        ' to check.
        gnSPCNum = SPCNum
        MMSPCAcqire(gnSPCNum)
        CheckLightLevel()
        gnValidSpectra = -1
    End Sub
    ''' <summary>
    ''' Takes a fresh primary scan into slot 0 and drops any overlays. It then applies dark
    ''' correction, redraws, and warns about a bad connection, saturation or low battery. When the
    ''' connection is good it also computes the indices and, if auto-save is on, saves the spectrum.
    ''' </summary>
    Sub NextScan()
        Dim SPCPtr As Int16
        Dim strIndex As String
        Dim lNumDigits As Int16
        Dim Lastmsg, strmsg As String
        Dim AutoSaveIsOn As Boolean

        Lastmsg = ""
        gOLShown = False
        gDonotzoom = 0
        gDerivnumber = 0
        gProcessing = 0
        Try
            ' The auto-save index is raised before scanning, so a failed scan still uses up a
            ' number. The name is the prefix plus the index padded with zeros to five digits: if
            ' CleanInt gives "42" and the prefix is "run", the name is run00042.spu. A six-digit
            ' index makes the pad count negative, which throws into the Catch below.
            If gAutoSaveOn Then
                gAutoSaveIndex = gAutoSaveIndex + 1
                strIndex = CleanInt(gAutoSaveIndex)

                lNumDigits = Len(strIndex)
                ' A trailing backslash is stripped from the data path so that exactly one is put
                ' back when the full path is built.
                If Right(gstrDefaultDataPath, 1) = "\" Then
                    gstrDefaultDataPath = Left(gstrDefaultDataPath, Len(gstrDefaultDataPath) - 1)
                End If

                gstrNameOnly = gAutoSaveNamePrefix & New String("0"c, 5 - lNumDigits) & strIndex & ".spu"

                gAutoSaveFilePath = gstrDefaultDataPath & "\" & gstrNameOnly
                ' The "File: " form is made after gAutoSaveFilePath has been built from the bare
                ' name.
                gstrNameOnly = "File: " & gstrNameOnly
            End If

            ' On the first scan after ClearCharts, every per-form element counter goes back to 0
            ' and gTime0 starts the clock that gElapsedTime is measured from.
            If gIndexReset = -1 Then
                gIndexReset = 0
                gRatioElementNum = 0
                gNormDiffElementNum = 0
                gExperimentalElementnum = 0
                gDerivativeElementNum = 0
                gIntegralElementNum = 0
                gAverageElementNum = 0
                gDiagnosticsElementNum = 0
                gTime0 = Microsoft.VisualBasic.DateAndTime.Timer
            End If
            gElapsedTime = CType(Microsoft.VisualBasic.DateAndTime.Timer - gTime0, Single)
            ' A Next scan always targets slot 0 and clears the overlay count, so the chart shows
            ' only this spectrum.
            gnSPCNum = 0
            gNumOverlays = 0
            GetSpectralData(gnSPCNum)
            If gnValidSpectra = -1 Then
                gStartSPCNum = gnSPCNum
                ' Dark correction subtracts the dark slot point by point and clips below zero. For
                ' example, 1200 - 300 = 900, while 250 - 300 gives 0.
                If gDarkCorrectionOn Then
                    For SPCPtr = 0 To gSpectra(gnSPCNum).NumPoints
                        gDataArray(gnSPCNum, SPCPtr) = gDataArray(gnSPCNum, SPCPtr) - gDataArray(gkDarkSPCNum, SPCPtr)
                        If gDataArray(gnSPCNum, SPCPtr) < 0 Then gDataArray(gnSPCNum, SPCPtr) = 0
                    Next SPCPtr
                End If

                gnMainViewSpectraNumber = gnSPCNum
                gstrMainViewXLabel = Lastmsg
                gMarkerToView = gnSPCNum
                pbSpectraChart.Refresh()

                ' After a bad connection, auto-scan is stopped and the user is told; indices,
                ' overlays and auto-save are skipped for this scan.
                If gnBadConnection Then
                    If MDIForm1.DefInstance.Timer1.Enabled Then
                        AutoScanOff()
                    End If
                    strmsg = "Warning:" + vbCr + "Error during scan." + vbCr + "Check detector LED status. If solid green, try changing Integration Time, then re-scan." + vbCr + "If not solid green, power cycle Unispec"
                    MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")

                Else
                    ' gFlattopped was set by CheckLightLevel during GetSpectralData; saturation
                    ' only warns and does not stop saving.
                    If gFlattopped Then
                        MsgBox("Signal is saturating. Reduce integration time or light intensity", MsgBoxStyle.Exclamation, "UniSpec")
                    End If

                    ' Hysteresis: the low-battery warning shows at most twice while the voltage
                    ' stays under 6.4 V, and a reading above 6.4 resets the count. Between 6.2 and
                    ' 6.4, the count neither grows nor resets.
                    If gVoltage > 6.4 Then gLowVoltageCount = 0
                    If gVoltage < 6.2 And gLowVoltageCount < 2 Then
                        strmsg = "Warning:" + vbCr + "Battery voltage below 6.2v. Recharging needed soon."
                        MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")
                        gLowVoltageCount = gLowVoltageCount + 1
                    End If

                    CalculateIndexValues()
                    ' Counting slot 0 as the first overlay makes a following OverlayScan start at
                    ' slot 1.
                    gNumOverlays = 1

                    If gAutoSaveOn Then
                        ' With gUserSuppliedName = -1, the index goes back to 0 and SaveFile runs
                        ' with Timer1 paused, so no auto-scan tick can start another scan during
                        ' the save. The timer's earlier state is then restored. Otherwise
                        ' SaveAutoScan writes the file.
                        If gUserSuppliedName = -1 Then
                            gAutoSaveIndex = 0
                            AutoSaveIsOn = MDIForm1.DefInstance.Timer1.Enabled
                            MDIForm1.DefInstance.Timer1.Enabled = False    ' Turn off measuring spectra.

                            SaveFile(gnSPCNum)
                            MDIForm1.DefInstance.Timer1.Enabled = AutoSaveIsOn
                        Else
                            SaveAutoScan()
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            strmsg = String.Format("{0} Error doing Data Scan. Please retry.", (ex.Message))

            DebugLogWriteLine(strmsg, ETrace.eBreif)
            MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")
        End Try
    End Sub

    ''' <summary>
    ''' Acquires into the next slot of a ring made of slots 0 through gkMaxNumOverlays, overwriting
    ''' the oldest overlay. gStartSPCNum is set to the oldest slot that is still shown.
    ''' </summary>
    Sub OverlayScan()
        Dim i As Int16
        Dim CharDevice As String
        Dim strmsg As String

        gOLShown = True
        gDonotzoom = 0
        gProcessing = 0

        If gNumOverlays > gkMaxNumOverlays Then gNumOverlays = gkMaxNumOverlays      ' don't overlay more than 8 spectra.

        ' gNumOverlays works as a truth value here. Zero, after ClearCharts or after a NextScan
        ' that did not count itself, restarts the ring at slot 0.
        If gNumOverlays Then
            gnSPCNum = gnSPCNum + 1     ' Increment plot piointer so that it overwrites the 
            ' oldest plot.
        Else    ' This resets spectra number to overwrite the first.
            gnSPCNum = 0
        End If
        ' Assures that number of overlays does not exceed number of
        ' spectra available.
        If gnSPCNum > gkMaxNumOverlays Then gnSPCNum = 0

        ' The oldest visible slot is the current slot minus the overlay count, wrapped around the
        ' ring. If gkMaxNumOverlays were 8, slot 2 with 5 overlays gives 2 - 5 = -3, which wraps
        ' to -3 + 9 = 6.
        gStartSPCNum = gnSPCNum - gNumOverlays
        If gStartSPCNum < 0 Then gStartSPCNum = gStartSPCNum + gkMaxNumOverlays + 1

        Try
            GetSpectralData(gnSPCNum)
            If gnValidSpectra = -1 Then
                ' Same clip-at-zero dark subtraction as in NextScan.
                If gDarkCorrectionOn Then
                    For i = 0 To gSpectra(gnSPCNum).NumPoints
                        gDataArray(gnSPCNum, i) = gDataArray(gnSPCNum, i) - gDataArray(gkDarkSPCNum, i)
                        If gDataArray(gnSPCNum, i) < 0 Then gDataArray(gnSPCNum, i) = 0
                    Next i
                End If

                gnOnFormX = gkOnmdiform1
                gnMainViewSpectraNumber = gnSPCNum
                gstrMainViewXLabel = CharDevice
                gMarkerToView = gnSPCNum
                pbSpectraChart.Refresh()

                CalculateIndexValues()
                ' The count can pass gkMaxNumOverlays here; the clamp at the top of the next
                ' overlay call brings it back down.
                gNumOverlays = gNumOverlays + 1

            End If

        Catch ex As Exception
            strmsg = String.Format("{0} Error doing Overlay Scan. Please retry.", (ex.Message))
            DebugLogWriteLine(strmsg, ETrace.eBreif)
            MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")
        End Try

    End Sub
    ''' <summary>
    ''' Uses the same ring-slot choice as OverlayScan, but fills the next slot from a file picked
    ''' through ShowCMDDialog and ReadFile.
    ''' </summary>
    Sub OverlayFile()
        Dim CharDevice As String

        gOLShown = True
        gDonotzoom = 0
        gProcessing = 0
        If gNumOverlays > gkMaxNumOverlays Then gNumOverlays = gkMaxNumOverlays      ' don't overlay more than 8 spectra.

        ' The slot pointer and gStartSPCNum move before the dialog opens, so cancelling still
        ' advances them, while the overlay count stays the same.
        If gNumOverlays Then
            gnSPCNum = gnSPCNum + 1     ' Increment plot pointer so that it overwrites the 
            ' oldest plot.
        Else    ' This reset spectra number to overwrite the first.
            gnSPCNum = 0
        End If
        ' Assures that number of overlays does not exceed number of
        ' spectra available.
        If gnSPCNum > gkMaxNumOverlays Then gnSPCNum = 0

        gStartSPCNum = gnSPCNum - gNumOverlays
        If gStartSPCNum < 0 Then gStartSPCNum = gStartSPCNum + gkMaxNumOverlays + 1

        If ShowCMDDialog() Then
            Try


                ' gnValidSpectra = -1 after ReadFile is the only sign of success used here. Any
                ' other value leaves the slot undrawn and shows a prompt on the chart instead.
                ReadFile(gnSPCNum)
                If gnValidSpectra = -1 Then
                    If gBeepOn Then gSoundPlayer.Play()
                    gViewReflectanceOn = 0      'Switch off prefs for displaying R/A if switching to File.
                    gViewAbsorbanceOn = 0       'These switches will get set after return to wavelenfth display View

                    MDIForm1.DefInstance.SetRawReflectanceAbsorbanceUI()
                    ' SelectActiveChart takes the place of the explicit gnMainViewSpectraNumber
                    ' and gMarkerToView settings that the scan routines use.
                    SelectActiveChart(gnSPCNum)

                    gnOnFormX = gkOnmdiform1

                    gstrMainViewXLabel = CharDevice
                    pbSpectraChart.Refresh()

                    CalculateIndexValues()
                    gNumOverlays = gNumOverlays + 1
                Else
                    gShowSpectra = False
                    gstrUserMsg = "Please select a different file."
                    pbSpectraChart.Refresh()

                End If

            Catch ex As Exception
                DebugLogWriteLine("OverlayFile: " & ex.ToString, ETrace.eBreif)
                MsgBox((ex.Message & " reading file: " & gSpectra(gnSPCNum).FileName), MsgBoxStyle.Exclamation, "UniSpec")
                ' Cleared so that later code does not treat the partly read slot as a valid
                ' spectrum.
                gnValidSpectra = 0
                gShowSpectra = False
                gstrUserMsg = "Please select a different file."
                pbSpectraChart.Refresh()
            End Try

        Else
            ' A cancelled dialog clears the marker and redraws; the overlay count does not change.
            gMarkerToView = -1
            pbSpectraChart.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Acquires the reference spectrum and dark-corrects it if enabled. When a reference file is
    ''' set, it rescales the spectrum against that file, then redraws with the reference form's
    ''' autoscale flag temporarily set to -1.
    ''' </summary>
    Sub ReferenceScan()
        Dim i As Int16, temporaryAutoScaleValue As Int16, CharDevice As String
        Dim NewDarkCorrectionOn As Short = gDarkCorrectionOn
        Dim strmsg As String

        gDonotzoom = -1
        gProcessing = 0
        Try
            GetSpectralData(gkRefSPCNum)

            If gnValidSpectra = -1 Then      ' Replace Ref spectra
                If gDarkCorrectionOn Then
                    For i = 0 To gSpectra(gkRefSPCNum).NumPoints
                        gDataArray(gkRefSPCNum, i) = gDataArray(gkRefSPCNum, i) - gDataArray(gkDarkSPCNum, i)
                        If gDataArray(gkRefSPCNum, i) < 0 Then gDataArray(gkRefSPCNum, i) = 0
                    Next i
                End If

                If gReferenceFileOn Then

                    ' Cleared so that the rescale loop runs only if ReadFile marks its result
                    ' valid again. If the read fails, the reference slot keeps the measured,
                    ' dark-corrected data, but gnValidSpectra stays 0 after this routine.
                    gnValidSpectra = 0
                    gSpectra(gkTempSPCNum).FileName = gstrReferenceFileName
                    ' ReadFile puts the file's reference column into slot 9, so the scan waits in
                    ' gRefArray(9).
                    For i = 0 To gSpectra(gkRefSPCNum).NumPoints - 1
                        gRefArray(gkRefSPCNum, i) = gDataArray(gkRefSPCNum, i)
                    Next i

                    ' In this case, the reference spectra is an array file
                    ReadFile(gkTempSPCNum)
                    gDarkCorrectionOn = NewDarkCorrectionOn ' keep same state even if file says otherwise

                    If gnValidSpectra Then
                        For i = 0 To gSpectra(gkRefSPCNum).NumPoints - 1
                            ' Each pixel becomes measured / file data * file reference. Example:
                            ' 2000 / 1000 * 800 = 1600. A zero in the file's data gives 0.
                            If gDataArray(gkTempSPCNum, i) <> 0 Then
                                gDataArray(gkRefSPCNum, i) = gRefArray(gkRefSPCNum, i) / gDataArray(gkTempSPCNum, i)
                            Else
                                gDataArray(gkRefSPCNum, i) = 0
                            End If
                            gDataArray(gkRefSPCNum, i) = gDataArray(gkRefSPCNum, i) * gRefArray(gkTempSPCNum, i)
                            ' gnSPCNum still equals gkRefSPCNum from GetSpectralData, so the
                            ' rescaled value replaces the measured one in the reference row of
                            ' gRefArray.
                            gRefArray(gnSPCNum, i) = gDataArray(gkRefSPCNum, i)

                        Next i
                    End If
                End If

                ' Turn off autoscaling on refernce spectra
                temporaryAutoScaleValue = gAutoScaleOnArray(FormFromSPCNum(gkRefSPCNum))
                gAutoScaleOnArray(FormFromSPCNum(gkRefSPCNum)) = -1
                gnMainViewSpectraNumber = gkRefSPCNum
                gstrMainViewXLabel = CharDevice
                gMarkerToView = gkRefSPCNum
                pbSpectraChart.Refresh()
                ' The earlier flag is put back right after the redraw, so the override affects
                ' only this one refresh.
                gAutoScaleOnArray(FormFromSPCNum(gkRefSPCNum)) = temporaryAutoScaleValue
            End If

        Catch ex As Exception
            strmsg = String.Format("{0} Error doing Reference Scan. Please retry.", (ex.Message))
            DebugLogWriteLine(strmsg, ETrace.eBreif)
            MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")
        End Try

    End Sub
    ''' <summary>
    ''' Dispatches a key press, case-insensitively, to a marker, scan, file or erase action. Keys
    ''' that scan the instrument (N, D, R, O) stop auto-scan first; L, F and S leave it running.
    ''' XAxisLabel is not read.
    ''' </summary>
    Sub SelectRoutine(ByRef KeyAscii As Int16, ByRef XAxisLabel As String)
        Dim lCurrentKey As String

        lCurrentKey = UCase(Chr(KeyAscii))

        Select Case lCurrentKey
            Case "M"    ' Toggle marker.
                ' M turns the marker off through DeactivateMarker, or on by setting gMarkerActive
                ' to -1.
                If gMarkerActive Then
                    DeactivateMarker()
                Else
                    gMarkerActive = -1
                End If

            Case "N"
                gStampTime = 0
                AutoScanOff()
                NextScan()
                Exit Select

            Case "D" ' Dark scan.
                AutoScanOff()
                DarkScan()

            Case "R"    ' Reference scan.
                AutoScanOff()
                ReferenceScan()

            Case "A"    ' Automatically repeating Next scan.
                AutoScanOn()

            Case "O"    ' Overlay scan.
                gStampTime = 0
                AutoScanOff()
                OverlayScan()

            Case "L"    ' Load A file for overlay.
                OverlayFile()

            Case "S"    ' Save spectra data
                ' The main-view slot number is saved and put back around SaveFile, so the main
                ' view stays on the same slot whatever SaveFile does to it.
                Dim tmpSpectra As Short = gnMainViewSpectraNumber
                SaveFile(tmpSpectra)
                gnMainViewSpectraNumber = tmpSpectra

            ' F reads the chosen file into the current slot gnSPCNum, replacing its data, and
            ' redraws even when the read is not valid.
            Case "F" ' Load a file into the main measurement view.
                If ShowCMDDialog() Then
                    ReadFile(gnSPCNum)

                    If gnValidSpectra = -1 Then

                        SelectActiveChart(gnSPCNum)
                        CalculateIndexValues()
                    End If
                    pbSpectraChart.Refresh()
                End If

            Case "E" ' Erase spectra.
                ERASEFORM.DefInstance.Width = 300
                ERASEFORM.DefInstance.Height = 150
                ERASEFORM.DefInstance.Show()

            Case "I"
            ' Escape redraws and stops auto-scan if Timer1 is running.
            Case Chr(KEY_ESCAPE)
                pbSpectraChart.Refresh()
                If MDIForm1.DefInstance.Timer1.Enabled Then    'See if in measuring state
                    AutoScanOff()
                End If

        End Select


    End Sub

    ''' <summary>
    ''' Plays the sound three times, with 80 ms busy-wait delays between calls.
    ''' </summary>
    Sub ThreeBeep()
        gSoundPlayer.Play()
        delay(80)
        gSoundPlayer.Play()
        delay(80)
        gSoundPlayer.Play()
    End Sub
    ''' <summary>
    ''' Loads firmware in one blocking sequence that is paced by sleeps and reads replies straight
    ''' from Input. It sends an attention sequence at 9600 baud and looks for byte 49. If the byte
    ''' is missing, it flags a bad connection and leaves the port closed, set to 19200. Otherwise it
    ''' moves to 19200 and sends the S19 file one character every 20 ms. It then sends a jump
    ''' command, waits 10 s, and sends the start byte, then the command and six scan-parameter
    ''' bytes. Finally it waits out the measurement time.
    ''' </summary>
    Sub DownloadFW()

        Dim i As Int16
        Dim success As Boolean = False

        Dim fastforward As Boolean = False
        Dim Lsb, Msb, LsbsNumToAve, MsbsNumToAve, LsbsIntensity, MsbsIntensity, i_I As Int16
        Dim bytbuffer() As Byte

        With SerialPort
            ' set baud rate to 9600 and open the port
            .Close()
            Thread.Sleep(10)
            ' An RThreshold of 0 stops the port from raising DataReceived, so this routine reads
            ' replies itself through Input instead of through pComArrayList.
            .RThreshold = 0
            .Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_9600
            .Open()
        End With


        bytbuffer = New Byte() {27, 82, 255}

        SerialPort.Output = bytbuffer
        bytbuffer = New Byte() {27, 82}
        SerialPort.Output = bytbuffer
        Thread.Sleep(1000)

        ' The second attention sequence is sent before the 1 s pause, and the reply read after it
        ' is searched for byte 49 anywhere in the buffer.
        Dim UNILowBaudValue() As Byte = SerialPort.Input
        For i = 0 To UNILowBaudValue.Length - 1
            If UNILowBaudValue(i) = 49 Then
                success = True
                Exit For
            End If
        Next

        If Not success Then
            gnBadConnection = -1
            SerialPort.Close()
            SerialPort.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_19200
        Else
            gnBadConnection = 0

            ' Reading Input here throws away whatever arrived with the attention reply before the
            ' baud-change bytes go out.
            Dim errintbuf() As Byte = SerialPort.Input
            bytbuffer = New Byte() {27, 66, 50}
            SerialPort.Output = bytbuffer
            SerialPort.Close()
            Thread.Sleep(10)
            SerialPort.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_19200
            SerialPort.Open()

            bytbuffer = New Byte() {27, 76}
            SerialPort.Output = bytbuffer
            Dim FILE_NAME As String = "\FlashFX Disk\ValdeBex_v1.0\UNISPEC.S19"
            Dim myFile As StreamReader = New StreamReader(FILE_NAME, System.Text.Encoding.GetEncoding(1252))
            Dim mystr As String
            Dim charstr As String
            Dim templen As Int16
            Dim i_bytbuff(0) As Byte
            Do

                mystr = myFile.ReadLine

                templen = Len(mystr)

                errintbuf = SerialPort.Input
                SerialPort.InputLen = templen
                For i_I = 1 To templen Step 1
                    charstr = Mid(mystr, i_I, 1)
                    i_bytbuff(0) = CType(Asc(RTrim(charstr)), Byte)
                    SerialPort.Output = i_bytbuff
                    Thread.Sleep(20)
                Next

                Thread.Sleep(5)

                errintbuf = SerialPort.Input


                ' The loop stops after sending the line S804000000FB, which is compared whole
                ' after its characters have been written.
                If mystr = "S804000000FB" Then
                    Exit Do
                End If
            Loop

            myFile.Close()
            Dim bytbff(1) As Byte


            Thread.Sleep(70)
            bytbff(0) = 27
            bytbff(1) = &H4A
            SerialPort.Output = bytbff
            Thread.Sleep(10000)
            errintbuf = SerialPort.Input

            Dim prmptrslt As Int16
            For prmptrslt = 0 To errintbuf.Length - 1
                If errintbuf(prmptrslt) = &H29 Then
                    fastforward = True
                Else : fastforward = False
                End If
            Next
            Dim bytbffone(0) As Byte
            bytbffone(0) = &H53
            SerialPort.Output = bytbffone

            ' The floor of 40 is written back to the global setting as well as being used for this
            ' send.
            If gIntegTime < 40 Then
                gIntegTime = 40
            End If

            Dim integrationTime As Int16
            integrationTime = gIntegTime
            ' Same high/low split by 256 as in SendScanParameters. For example, 1000 gives 3 and
            ' 232.
            Msb = CType(integrationTime \ NumPts, Int16)
            Lsb = CType(integrationTime - (Msb * NumPts), Int16)

            MsbsNumToAve = CType(gNumToAverage \ NumPts, Int16)
            LsbsNumToAve = CType(gNumToAverage - (MsbsNumToAve * NumPts), Int16)

            MsbsIntensity = CType(gIntensity \ NumPts, Int16)
            LsbsIntensity = gIntensity - (MsbsIntensity * NumPts)

            bytbffone(0) = EUniSpecCommands.eSetScanParams

            SerialPort.Output = bytbffone
            SerialPort.InputLen = 0
            errintbuf = SerialPort.Input
            i_I = 0
            ' Polls Input up to 20000 times, without sleeping, for a reply whose first byte is 1.
            ' The six parameter bytes are sent whether or not it arrives.
            Do
                errintbuf = SerialPort.Input
                If errintbuf.Length > 0 Then
                    If errintbuf(0) = 1 Then
                        Exit Do
                    End If
                End If
                i_I += 1
                If i_I = 20000 Then
                    Exit Do
                End If
            Loop

            bytbffone(0) = CType(Msb, Byte)
            SerialPort.Output = bytbffone
            Thread.Sleep(5)
            bytbffone(0) = CType(Lsb, Byte)
            SerialPort.Output = bytbffone
            Thread.Sleep(5)
            bytbffone(0) = CType(MsbsNumToAve, Byte)
            SerialPort.Output = bytbffone
            Thread.Sleep(5)
            bytbffone(0) = CType(LsbsNumToAve, Byte)
            SerialPort.Output = bytbffone
            Thread.Sleep(5)
            bytbffone(0) = CType(MsbsIntensity, Byte)
            SerialPort.Output = bytbffone
            Thread.Sleep(5)
            bytbffone(0) = CType(LsbsIntensity, Byte)
            SerialPort.Output = bytbffone
            Thread.Sleep(5)
            SerialPort.Close()

            Dim secs As Int16
            'delay for measurement

            secs = CType((gIntegTime * gNumToAverage / 10), Int16)

            delay(secs)

        End If

    End Sub
    ''' <summary>
    ''' Requests one scan through ReadBytes into aTempArray and divides by the averaging count. It
    ''' then estimates and removes a timing offset between even and odd pixels and smooths isolated
    ''' spikes. Exceptions are logged and the array is returned as it is.
    ''' </summary>
    Public Sub SerialAcquisition(ByRef aTempArray() As Int32, ByRef aPoints As Int32, ByRef aNumToAverage As Int16)
        Dim i As Int16
        Dim ChT As Int32   'channel timing = time between odd and even channel measurements
        Dim Dir As Int16   'direction = +1 for convergent pair, -1 for divergent pair, 0 for bad pair
        Dim CompensateForPhase As Single   'compensation for phase shift

        Dim CompVelocity As Single  'Compensation Velocity
        Dim CompAccel As Int32      'Compensation Acceleration
        Dim Valid As Int16      'No. of valid channels with time-of-flight within limits

        If gBeepOn Then gSoundPlayer.Play()
        gStartTickCount = Environment.TickCount
        DebugLogWriteLineTS("*********** starting scan **************", ETrace.eVerbose)
        Try

            ReadBytes(aTempArray, aPoints)
            ' The counts arrive summed over aNumToAverage scans. The conversion back to Int32
            ' rounds halves to even, so 1003 / 2 = 501.5 becomes 502.
            If aNumToAverage > 1 Then
                For i = 0 To aPoints - 1
                    aTempArray(i) = CType((aTempArray(i) / aNumToAverage), Int32)
                Next i
            End If
            CompVelocity = 0        ' initialize parameters
            Dir = 0                 ' don't use their second value
            Valid = 0
            ' Each even pixel that is above 0 and below &HFFFF is paired with the following odd
            ' pixel. Dir changes by +1 or -1 for "even above odd", and again for "next even above
            ' odd". ChT is how much Dir changed in this pair. Only a change of +2 or -2, where
            ' both comparisons agree, counts, and only when the even/odd difference squared stays
            ' under 3000, meaning a difference under about 54.8. The last pair has no next even
            ' pixel, so its change is ±1 and it never counts.
            For i = 0 To aPoints / 2 - 1    ' Even channels full of values now, so find phase shift
                If (aTempArray(2 * i) < &HFFFF And aTempArray(2 * i) > 0) Then
                    ChT = Dir       ' save direction of last pair
                    If (aTempArray(2 * i) > aTempArray(2 * i + 1)) Then ' odd and even of this pair
                        Dir = Dir + 1  ' compute direction, convergent is +, divergent minus
                    Else    ' equal signal levels
                        Dir = Dir - 1
                    End If
                    If (i < aPoints / 2 - 1) Then  ' use preceding odd if it exists
                        If (aTempArray(2 * i + 2) > aTempArray(2 * i + 1)) Then
                            Dir = Dir + 1       ' direction using preceding pixel
                        Else
                            Dir = Dir - 1
                        End If
                    End If
                    CompensateForPhase = aTempArray(2 * i) - aTempArray(2 * i + 1)
                    ChT = Dir - ChT   ' channel timing, should be +2 or -2
                    If ((ChT * ChT) = 4 And (CompensateForPhase * CompensateForPhase) < 3000) Then
                        ' only use when direction is changing and not saturated
                        CompVelocity = CompVelocity + CompensateForPhase
                        Valid = Valid + 2
                    End If
                End If
            Next i

            ' At least six qualifying pairs are needed, since Valid grows by 2 per pair. With
            ' fewer, neither the offset correction nor the spike fix runs.
            If Valid > 10 Then
                ' The sum is divided by twice the pair count, so CompVelocity is half the mean
                ' even/odd difference, held between -30 and 30. Differences 20, 24, 16, 20, 22 and
                ' 18 sum to 120, and 120 / 12 gives 10. Subtracting 10 from each even pixel and
                ' adding 10 to each odd pixel closes the average gap of 20.
                CompVelocity = CompVelocity / Valid
                If CompVelocity > 30.0 Then
                    CompVelocity = 30.0
                End If
                If CompVelocity < -30.0 Then
                    CompVelocity = -30.0
                End If
                For i = 0 To aPoints / 2 - 1
                    If (aTempArray(2 * i) < &HFFFF And aTempArray(2 * i) > 0) Then
                        aTempArray(2 * i) = CType((aTempArray(2 * i) - CompVelocity), Int32)
                        aTempArray(2 * i + 1) = CType((aTempArray(2 * i + 1) + CompVelocity), Int32)
                    End If
                Next i
                ' Each inner pixel under 3000 that differs from both neighbours by more than 30 in
                ' the same direction is replaced by their mean. For example, 100, 200, 110 becomes
                ' 100, 105, 110. The work is done in place, so the left neighbour has already been
                ' corrected.
                For i = 1 To aPoints - 2  ' attempt to fix bad pixels from interference
                    If (aTempArray(i) < 3000) Then
                        CompAccel = aTempArray(i) - aTempArray(i - 1)   ' step backward
                        ChT = aTempArray(i) - aTempArray(i + 1)        ' and forward
                        If (CompAccel > 30 And ChT > 30) Or (CompAccel < -30 And ChT < -30) Then
                            aTempArray(i) = CType(((aTempArray(i - 1) + aTempArray(i + 1)) / 2), Int32)
                        End If
                    End If


                Next i

            End If

        Catch ex As Exception
            Dim reason As String
            reason = String.Format("SerialAcq: {0}", ex.Message)
            DebugLogWriteLine(reason, ETrace.eBreif)
        End Try

    End Sub

    ''' <summary>
    ''' Performs one scan over the serial port. Only while gScanAttempted is False does it first set
    ''' up the device. Setup listens for a broadcast, exchanges an attention sequence, moves both
    ''' ends to 19200 baud, loads the S19 file with an echo check per character, jumps into it, and
    ''' sends the start byte and scan parameters. It then requests a scan, feeds
    ''' SerialPort_ScanByteRx until the reply is complete, and parses it. Any failure sets
    ''' gnBadConnection to -1, gShowSpectra to False and gstrUserMsg.
    ''' </summary>
    Public Sub ReadBytes(ByRef temparray() As Int32, ByRef NumPoints As Int32)
        Dim StartTime As DateTime, EndTime As DateTime
        Dim scanRequest(0) As Byte
        Dim fileStream As StreamReader

        Dim WhileToDo As Int16
        Dim ksh As Int32

        ' A collection is forced so that the logged figure reflects live memory just before the
        ' scan.
        GC.Collect()
        Dim msg As String
        Dim TotalMemory As Long
        TotalMemory = GC.GetTotalMemory(False)

        msg = ("ReadBytes: pre-scan memory allocated= " + CType(TotalMemory, String))
        DebugLogWriteLineTS(msg, ETrace.eVerbose)

        Try


            gnBadConnection = 0
            gShowSpectra = True

            ' gScanAttempted becomes True only when a scan request goes out, and SetDefCommParams
            ' resets it, so setup runs at most once per port object unless it fails before the
            ' request.
            If gScanAttempted Then
                DebugLogWriteLine("ReadBytes: scan without listening for beacon", ETrace.eVerbose)
                ' do nothing but continue with scan

            Else
                DebugLogWriteLine("ReadBytes: listen for beacon.", ETrace.eVerbose)

                CAL_Clear()

                With SerialPort
                    If .IsOpen Then
                        .Close()
                        Thread.Sleep(2)
                    End If
                    .Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_9600
                    .Open()
                End With

                ' Any bytes at all within 1.2 s count as the firmware broadcast. If none arrive,
                ' setup is skipped, gnBadConnection stays 0, and the scan request is tried
                ' directly after the switch to 19200 below.
                If CAL_WaitForAny(1200) Then
                    gSerialStatus = ESerialRspStatus.eDone
                Else
                    gSerialStatus = ESerialRspStatus.ePending
                    DebugLogWriteLine("ReadBytes: no FW broadcast detected, attempting scan.", ETrace.eVerbose)
                End If

                If gSerialStatus = ESerialRspStatus.eDone Then
                    StartTime = DateTime.Now
                    CAL_Clear()
                    DebugLogWriteLine("ReadBytes: FW broadcast detected. Sending Attn cmd.", ETrace.eVerbose)
                    'Send attn command to send baud message.
                    Dim outbuf(0) As Byte
                    outbuf(0) = 27
                    SerialPort.Output = outbuf
                    outbuf(0) = 82
                    SerialPort.Output = outbuf
                    outbuf(0) = 255
                    SerialPort.Output = outbuf
                    outbuf(0) = 27
                    SerialPort.Output = outbuf
                    outbuf(0) = 82
                    SerialPort.Output = outbuf

                    ' CAL_WaitFor searches every queued array, so the reply byte is found even if
                    ' the reply arrives split across several DataReceived events.
                    If Not CAL_WaitFor(49, 5000) Then
                        DebugLogWriteLine("ReadBytes: timeout to Attn cmd.", ETrace.eBreif)
                        gnBadConnection = -1
                    Else

                        ' return the baud change cmd and a low baud.
                        DebugLogWriteLine("ReadBytes: Found 01.01 -- setting UniSpec to 19.2.", ETrace.eVerbose)

                        'This delay is mandatory for the new unidata3.3 to process the cmd
                        ' and get ready to change the baud.
                        Thread.Sleep(1000)

                        ' The queue is emptied before the baud-change bytes so that no earlier
                        ' reply is taken for a later echo.
                        CAL_Clear()
                        outbuf(0) = 27 ' Send low baud change cmd
                        SerialPort.Output = outbuf
                        Thread.Sleep(1)
                        outbuf(0) = 66
                        SerialPort.Output = outbuf
                        Thread.Sleep(1)
                        outbuf(0) = 50
                        SerialPort.Output = outbuf
                        Thread.Sleep(1)

                        'No need to circle about baudrate because this is a new 
                        'unispec in end-of product life.

                        SerialPort.Close()
                        Thread.Sleep(1)

                        SerialPort.Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_19200
                        DebugLogWriteLine("ReadBytes: setting serial port to 19.2.", ETrace.eVerbose)
                        SerialPort.Open()
                        Thread.Sleep(1)


                        ' Only echoes of the load command and of the file characters should be in
                        ' the queue from here on.
                        CAL_Clear()
                        DebugLogWriteLine("ReadBytes.FWLoad: start.", ETrace.eVerbose)

                        Try
                            'download code only if necessary
                            Dim s1, s2 As String
                            Dim s3 As Int16

                            Dim FWpath As Boolean = False

                            ' When UNISPEC.S19 is missing from gstrAppPath, a built-in record
                            ' followed by the end line is sent instead, still after the load
                            ' command.
                            FWpath = System.IO.File.Exists(gstrAppPath + "\UNISPEC.S19")
                            If FWpath Then
                                fileStream = New StreamReader(gstrAppPath + "\UNISPEC.S19", System.Text.Encoding.GetEncoding(1252))
                            Else
                                DebugLogWriteLine("ReadBytes: S19 file not found.", ETrace.eVerbose)
                            End If

                            outbuf(0) = 27

                            SerialPort.Output = outbuf

                            outbuf(0) = 76

                            SerialPort.Output = outbuf
                            If FWpath Then

                                Do
                                    s1 = fileStream.ReadLine
                                    s3 = Len(s1)
                                    ' Each character is sent alone and its echo is awaited for up
                                    ' to 500 ms. A missing echo is only logged, so a silent device
                                    ' makes the load take about half a second per character.
                                    For ksh = 1 To s3
                                        s2 = Mid(s1, ksh, 1)      ' get a character from the S-record
                                        outbuf(0) = CType(Asc(RTrim(s2)), Byte) ' convert it to a byte and fill buffer
                                        gSerialStatus = ESerialRspStatus.ePending  ' prep for RX of cmd echo 

                                        SerialPort.Output = outbuf ' send one character and wait for status change
                                        If Not CAL_WaitFor(outbuf(0), 500) Then
                                            s2 = String.Format("ReadBytes: target={0} not echoed..continuing..........", Chr(outbuf(0)))
                                            DebugLogWriteLine(s2, ETrace.eBreif)
                                            ' continue

                                        End If
                                        ' Clearing after each character stops an echo that is
                                        ' already queued from satisfying the wait for a later
                                        ' identical character.
                                        CAL_Clear()


                                    Next ksh
                                    If s1 = "S804000000FB" Then
                                        Exit Do
                                    End If
                                Loop
                            Else ' we are using a hard coded S19
                                s1 = "S2080100007A0030004CS804000000FB"
                                s3 = Len(s1)
                                For ksh = 1 To s3
                                    s2 = Mid(s1, ksh, 1)      ' get a character from the S-record
                                    outbuf(0) = CType(Asc(RTrim(s2)), Byte) ' convert it to a byte and fill buffer
                                    SerialPort.Output = outbuf ' send one character and wait for status change
                                    If Not CAL_WaitFor(outbuf(0), 500) Then
                                        s2 = String.Format("ReadBytes: target={0} not echoed..continuing..........", Chr(outbuf(0)))
                                        DebugLogWriteLine(s2, ETrace.eBreif)
                                        ' continue

                                    End If
                                    CAL_Clear()
                                Next ksh
                            End If
                        Catch ex As Exception
                            msg = String.Format("ReadBytes.FWLoad: error sending S19={0}", ex.ToString)
                            DebugLogWriteLine(msg, ETrace.eBreif)
                        Finally
                            ' The reader is closed whether the send finished or threw, and an
                            ' error while sending the S19 file does not stop the jump command
                            ' below.
                            If Not IsNothing(fileStream) Then fileStream.Close()
                        End Try

                        'jump into downloaded code only if was downloaded again
                        Thread.Sleep(50)
                        If gnBadConnection = 0 Then
                            DebugLogWriteLine("ReadBytes.FWJump: sending cmd.", ETrace.eVerbose)
                            outbuf(0) = 27
                            SerialPort.Output = outbuf
                            outbuf(0) = 74
                            SerialPort.Output = outbuf
                            ' See if anything but the two chars of jump cmd are echoed.
                            If gSerialStatus = ESerialRspStatus.eError Then
                                DebugLogWriteLine("ReadBytes: setting bad connection flag'", ETrace.eBreif)
                                gnBadConnection = -1
                            Else

                                'Wait until the jump success status is received
                                If Not CAL_WaitFor(41, 2000) Then
                                    DebugLogWriteLine("ReadBytes: timeout to Jump cmd.", ETrace.eBreif)
                                    gnBadConnection = -1
                                    'try to start anyway
                                    DebugLogWriteLine("ReadBytes: attempting to start anyway.", ETrace.eBreif)
                                    outbuf(0) = 83
                                    SerialPort.Output = outbuf
                                Else
                                    ' Send cmd to set up run parametersover the serial cable 
                                    ' and into firmware running in the detector
                                    DebugLogWriteLine("ReadBytes: sending S cmd.", ETrace.eVerbose)
                                    outbuf(0) = 83
                                    SerialPort.Output = outbuf
                                End If

                                ' Sends the current gIntegTime, gNumToAverage and gIntensity,
                                ' which the device needs before its first scan.
                                SendScanParameters()

                            End If
                        End If

                    End If
                End If
            End If


            ' Send actual scan command over the serial cable into firmware running in the detector.

            If gnBadConnection Then
                gShowSpectra = False
                gstrUserMsg = "Error initializing spectrometer..."

            Else
                ' Set before the request goes out, so a later call skips setup even if this scan
                ' times out.
                gScanAttempted = True
                With SerialPort
                    ' The port can still be at 9600 when setup was skipped for lack of a
                    ' broadcast.
                    If .Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_9600 Then
                        .Close()
                        Thread.Sleep(1)
                        .Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_19200
                        .Open()
                        Thread.Sleep(1)
                    End If
                End With

                CAL_Clear()
                DebugLogWriteLine("ReadBytes: sending scan request.", ETrace.eVerbose)
                ' SerialPort_ScanByteRx sets eDone once the whole scan has been seen, or eError
                ' when the packed buffer fills. This loop polls it every 1 ms for up to 10 s.
                gSerialStatus = ESerialRspStatus.ePending
                scanRequest(0) = EUniSpecCommands.eRequestScan
                SerialPort.Output = scanRequest
                ' The byte counter and the decoder state start fresh for each scan request.
                gScanBytesReceived = 0
                gNexBin = 0
                gNexByte = 0

                StartTime = DateTime.Now
                EndTime = StartTime.AddMilliseconds(10000)
                Do While (StartTime < EndTime) And (gSerialStatus = ESerialRspStatus.ePending)
                    SerialPort_ScanByteRx()
                    Thread.Sleep(1)
                    StartTime = DateTime.Now
                Loop

                If gSerialStatus = ESerialRspStatus.eDone Then
                    SerialPort_ParseDataReceived()
                Else
                    ' WhileToDo is set to NumPts only here and is 0 otherwise. The check below
                    ' therefore flags a bad connection exactly when the status is not eDone,
                    ' whether from a timeout or from eError.
                    WhileToDo = NumPts
                    DebugLogWriteLine("ReadBytes: timeout to Scan cmd.", ETrace.eBreif)
                    gShowSpectra = False
                    gstrUserMsg = "Timeout waiting for scan data..."
                End If

                If WhileToDo = NumPts Then
                    gnBadConnection = -1
                Else
                    gnBadConnection = 0
                End If

            End If 'no init errors

        Catch SerialException As OpenNETCF.IO.Serial.CommPortException
            msg = String.Format("ReadBytes: Serial port error={0}", SerialException.Message)
            DebugLogWriteLineTS(msg, ETrace.eBreif)
            gShowSpectra = False
            gstrUserMsg = "Serial port error......on COM:" + CType(gnPort, String)
            gnBadConnection = -1

        Catch ex As Exception
            msg = String.Format("ReadBytes: error={0}", ex.Message)
            DebugLogWriteLineTS(msg, ETrace.eBreif)
            gShowSpectra = False
            gstrUserMsg = ex.Message + " ..contact Example Instruments"
            gnBadConnection = -1

        Finally
            gswDebugLog.Flush()

        End Try

    End Sub
    ''' <summary>
    ''' Builds a new port object for the given number; port 3 gives "COM3:". An existing port first
    ''' has all eight handlers removed, is closed and disposed, so the new object receives the only
    ''' set of handlers.
    ''' </summary>
    Sub SetDefCommParams(ByVal aPortNum As Int16)
        Dim portName As String

        portName = String.Format("COM{0}:", aPortNum)

        Try
            If Not IsNothing(SerialPort) Then
                RemoveHandler SerialPort.OnError, AddressOf SerialPort_OnErrorHdler
                RemoveHandler SerialPort.DataReceived, AddressOf SerialPort_DataReceived
                RemoveHandler SerialPort.TxDone, AddressOf SerialPort_TxDone
                RemoveHandler SerialPort.CTSChange, AddressOf SerialPort_CTSChange
                RemoveHandler SerialPort.DSRChange, AddressOf SerialPort_DSRChange
                RemoveHandler SerialPort.HighWater, AddressOf SerialPort_HighWater
                RemoveHandler SerialPort.PowerEvent, AddressOf SerialPort_PowerEvent
                RemoveHandler SerialPort.RingChange, AddressOf SerialPort_RingChange

                If SerialPort.IsOpen Then
                    SerialPort.Close()
                    Thread.Sleep(5)
                End If

                SerialPort.Dispose()
                SerialPort = Nothing

            End If


            ' gScanAttempted is cleared so the next ReadBytes repeats the whole device setup on
            ' the new port.
            SerialPort = New OpenNETCF.IO.Serial.Port(portName)
            gScanAttempted = False

            If Not IsNothing(SerialPort) Then
                With SerialPort
                    ' An RThreshold of 1 raises DataReceived as data arrives, feeding
                    ' pComArrayList for the polling helpers. The port starts at 19200 baud, 8 data
                    ' bits, no parity and one stop bit.
                    .RThreshold = 1
                    .InputLen = 0
                    .SThreshold = 1
                    .Settings.BaudRate = OpenNETCF.IO.Serial.BaudRates.CBR_19200
                    .Settings.ByteSize = 8
                    .Settings.Parity = OpenNETCF.IO.Serial.Parity.none
                    .Settings.StopBits = OpenNETCF.IO.Serial.StopBits.one
                End With

                ' Exception handler for serial Port errors and status changes
                AddHandler SerialPort.OnError, AddressOf SerialPort_OnErrorHdler

                ' Serial Port data arrival.
                AddHandler SerialPort.DataReceived, AddressOf SerialPort_DataReceived

                '-----  None of the rest of the sub's are used because polling is used to
                ' determine when to send next command in download and configuration process.

                ' Tx buffer empty
                AddHandler SerialPort.TxDone, AddressOf SerialPort_TxDone

                ' sets or clears us depending on state of aPort.CTS when a CTS change event occurs.
                AddHandler SerialPort.CTSChange, AddressOf SerialPort_CTSChange

                ' sets or clears us depending on state of aPort.DSR when a DSR change event occurs.
                AddHandler SerialPort.DSRChange, AddressOf SerialPort_DSRChange

                ' notified when we exceed our HWATER value
                AddHandler SerialPort.HighWater, AddressOf SerialPort_HighWater

                ' handles when windows gives up quanta in order to save power
                AddHandler SerialPort.PowerEvent, AddressOf SerialPort_PowerEvent

                'handles Ring status change
                AddHandler SerialPort.RingChange, AddressOf SerialPort_RingChange

            Else
                Dim reason As String = "Could not create " + portName + " ,may already be in use."
                DebugLogWriteLine(reason, ETrace.eBreif)
                gShowSpectra = False
                gstrUserMsg = reason
            End If

        Catch ex As OpenNETCF.IO.Serial.CommPortException
            Dim reason As String
            reason = String.Format("SetDefCommParams: Serial port err={0}", ex.Message)
            DebugLogWriteLine(reason, ETrace.eBreif)
            gShowSpectra = False
            gstrUserMsg = "Problem setting " + portName + " Please power cycle UniSpec."
        Catch ex As Exception
            Dim reason As String
            reason = String.Format("SetDefCommParams: Serial port err={0}", ex.Message)
            DebugLogWriteLine(reason, ETrace.eBreif)
            gShowSpectra = False
            gstrUserMsg = "Problem setting " + portName + " Please power cycle UniSpec."
        End Try

    End Sub

    Private Sub SerialPort_FlagCharReceived()
        DebugLogWriteLine("Serial port flagchar handler invoked.", ETrace.eBreif)
    End Sub

    ''' <summary>
    ''' HighWater, PowerEvent, OnError, DSR, Ring, CTS and TxDone handlers only write to the debug
    ''' log and change no state.
    ''' </summary>
    Private Sub SerialPort_HighWater()
        DebugLogWriteLine("Serial port highwater handler invoked.", ETrace.eBreif)
    End Sub

    Private Sub SerialPort_PowerEvent()
        DebugLogWriteLine("Serial port powerevent handler invoked.", ETrace.eBreif)
    End Sub

    Private Sub SerialPort_OnErrorHdler(ByVal aErrMsg As String)
        Dim reason As String

        reason = String.Format("Serial port err handler invoked. Err={0}", (aErrMsg))
        DebugLogWriteLine(reason, ETrace.eBreif)
    End Sub

    Private Sub SerialPort_DSRChange(ByVal aVal As Boolean)
        DebugLogWriteLine("Serial port DSR handler invoked. Arg=" + CType(aVal, String), ETrace.eBreif)
    End Sub

    Private Sub SerialPort_RingChange(ByVal aVal As Boolean)
        DebugLogWriteLine("Serial port ring handler invoked. Arg=" + CType(aVal, String), ETrace.eBreif)
    End Sub
    Private Sub SerialPort_CTSChange(ByVal aVal As Boolean)
        DebugLogWriteLine("Serial port CTS handler invoked. Arg=" + CType(aVal, String), ETrace.eBreif)
    End Sub

    Private Sub SerialPort_RLSDChange(ByVal aVal As Boolean)
        DebugLogWriteLine("Serial port RLSD handler invoked. Arg=" + CType(aVal, String), ETrace.eBreif)
    End Sub

    ''' <summary>
    ''' Takes the oldest array from the queue, appends its bytes to gPackedByteArray, and moves a
    ''' decoder forward that counts pixel values to find where the scan ends. ReadBytes calls it in
    ''' a loop, and each call handles at most one array.
    ''' </summary>
    Private Sub SerialPort_ScanByteRx()
        Dim Ith As Int16
        Dim DataReceived() As Byte

        Dim bytestoprocess As Int16

        Try
            System.Threading.Monitor.Enter(pComArrayList)
            ' Exit Sub inside the Try still runs the Finally block, so the Monitor is always
            ' released.
            If pComArrayList.Count < 1 Then Exit Sub
            Dim msg As String

            msg = String.Format("SP_ScanByteRx: found {0} arrays.", pComArrayList.Count)
            DebugLogWriteLine(msg, ETrace.eVerbose)

            DataReceived = CType(pComArrayList(0), Byte())
            pComArrayList.RemoveAt(0)
            DebugLogWriteLine("SP_ScanByteRx: removing array(0).", ETrace.eVerbose)

            If IsNothing(DataReceived) Then Exit Sub

            bytestoprocess = DataReceived.Length - 1

            If bytestoprocess <= -1 Then Exit Sub

            For Ith = 0 To bytestoprocess    ' traverse array same size as binary data

                gPackedByteArray(gScanBytesReceived) = DataReceived(Ith)

                gScanBytesReceived = gScanBytesReceived + 1

                ' When gPackedByteArray is full, the status becomes eError and the rest of this
                ' array is dropped.
                If gScanBytesReceived >= gPackedByteArray.Length Then
                    gSerialStatus = ESerialRspStatus.eError
                    Exit For
                End If

                ' PCK scan data is decoded in this code
                If gNexBin < NumPts Then
                    Select Case gNexByte

                        Case 0, 1, 2
                            If (DataReceived(Ith) > 127) Then
                                gNexByte = gNexByte + 1

                            Else
                                gNexBin = gNexBin + 1
                                gNexByte = 0
                            End If

                        Case 3
                            gNexBin = gNexBin + 1
                            gNexByte = 0
                    End Select
                Else

                    ' After NumPts pixels, two more bytes are expected, the ones ParseDataReceived
                    ' reads as the voltage. The second of them sets eDone and resets the decoder.
                    If (gNexByte = 0) Then
                        gNexByte = gNexByte + 1
                    Else
                        gNexByte = 0
                        gNexBin = 0
                        gSerialStatus = ESerialRspStatus.eDone
                        DebugLogWriteLine("SP_ScanByteRx: found last byte of scan.", ETrace.eVerbose)
                    End If

                End If

            Next Ith
        Catch ex As Exception
            Dim reason As String
            reason = String.Format("SP_ScanByteRx: err={0}", Err.Description)
            DebugLogWriteLine(reason, ETrace.eBreif)
        Finally
            System.Threading.Monitor.Exit(pComArrayList)
        End Try

    End Sub

    ''' <summary>
    ''' Decodes the packed scan into 256 counts in gTemparray, plus the battery voltage in gVoltage.
    ''' Each pixel's bytes give a signed difference from the previous pixel, and the first
    ''' difference is taken as its value. The bytes are first copied into gCompBuf.
    ''' </summary>
    Private Sub SerialPort_ParseDataReceived()
        Dim Gross As Int32      'decoded data
        Dim i As Int32      ' loop counter variable
        Dim a1 As Int32     ' holds first byte of sample 16 bit value
        Dim a2 As Int32     ' holds  second byte of sample 16 bit  value
        Dim a3 As Int32     '   holds third byte of sample 16 bit  value
        Dim a4 As Int32     'holds fourth byte of sample value for 24 bit values
        Dim BinaryParams As Int32   ' holds 3 values read from a decoded pck file
        Dim reason As String

        reason = String.Format("SP_ParseDataRx: parsing {0} bytes.", gScanBytesReceived)
        DebugLogWriteLine(reason, ETrace.eVerbose)

        If (gScanBytesReceived > 0) Then

            For i = 0 To gScanBytesReceived - 1
                gCompBuf(i) = gPackedByteArray(i)            ' copy packed data into decoding
            Next i                         ' buffer one character at a time.
            ' now decode PCK files returned 
            ' from Satellite
            Dim pxl As Int16

            pxl = -1
            For i = 0 To 255
                a2 = 0
                a3 = 0
                a4 = 0
                pxl = pxl + 1

                ' In a continuing byte the high bit is dropped. The first byte carries a sign flag
                ' (64) and six low bits. The next bytes add 7 bits each at weights 64 and 8192,
                ' and a fourth byte adds all 8 bits at weight 1048576.
                If (gCompBuf(pxl) > 127) Then
                    a1 = gCompBuf(pxl) - 128
                    pxl = pxl + 1

                    If (gCompBuf(pxl) > 127) Then
                        a2 = gCompBuf(pxl) - 128
                        pxl = pxl + 1                ' need four bytes 
                        If (gCompBuf(pxl) > 127) Then
                            a3 = gCompBuf(pxl) - 128
                            pxl = pxl + 1                ' need four bytes 
                            a4 = gCompBuf(pxl)
                        Else                  ' we only have three bytes
                            a3 = gCompBuf(pxl)
                        End If

                    Else                  ' we dont need three bytes
                        a2 = gCompBuf(pxl)
                    End If
                Else
                    a1 = gCompBuf(pxl)
                End If

                BinaryParams = (a4 * 1048576) + (a3 * 8192) + (a2 * 64)

                ' With the sign flag set, the value is negative: magnitude = BinaryParams + (a1 -
                ' 64). A single byte 70 gives -6; bytes 200, 1 give -(64 + 8) = -72; bytes 130, 3
                ' give 3 * 64 + 2 = 194.
                If (a1 > 63) Then
                    Gross = ((0 - BinaryParams) - a1) + 64
                Else
                    Gross = BinaryParams + a1
                End If

                ' A running sum turns differences into counts; differences 1000, +5 and -6 give
                ' 1000, 1005 and 999.
                If i = 0 Then
                    gTemparray(i) = Gross
                Else
                    gTemparray(i) = gTemparray(i - 1) + Gross
                End If
            Next i

            ' The two bytes after the last pixel form a value equal to high times 256 plus low,
            ' scaled by 0.00975. Bytes 2 and 140 give 652 * 0.00975 ≈ 6.36, which NextScan checks
            ' against its 6.2 and 6.4 battery thresholds.
            pxl = pxl + 1

            gVoltage = gCompBuf(pxl) * NumPts
            pxl = pxl + 1
            gVoltage = gVoltage + gCompBuf(pxl)
            gVoltage = gVoltage * 0.00975
            ' pxl is the index of the last byte read, so a value at or above the received count
            ' means decoding went past what arrived; only a log line results.
            If pxl >= gScanBytesReceived Then
                DebugLogWriteLine("ParseDataRx: parse length differs from RX completion", ETrace.eBreif)
            End If

        End If  ' check for data 

    End Sub

    ''' <summary>
    ''' Port event handler that reads everything waiting in Input and queues it as a single array
    ''' under the same lock as the polling helpers. The lock is what lets it run alongside them.
    ''' </summary>
    Private Sub SerialPort_DataReceived()
        Dim DataReceived() As Byte
        Dim reason As String

        Try
            System.Threading.Monitor.Enter(pComArrayList)

            DataReceived = SerialPort.Input

            If IsNothing(DataReceived) Then
                reason = String.Format("SP_DataRx: rx nobuf list count={0}", pComArrayList.Count)
                DebugLogWriteLine(reason, ETrace.eVerbose)

            Else
                ' The ASCII text is used only in the log line.
                Dim rxdstrg As String = Encoding.ASCII.GetString(DataReceived, 0, DataReceived.Length)

                pComArrayList.Add(DataReceived)
                reason = String.Format("SP_DataRx: rx={0} list count={1}", (rxdstrg), pComArrayList.Count)
                DebugLogWriteLine(reason, ETrace.eVerbose)
            End If

        Catch ex As OpenNETCF.IO.Serial.CommPortException
            reason = String.Format("{0} SP_DataRx: Serial port err={1}", Now(), ex.Message)
            DebugLogWriteLine(reason, ETrace.eBreif)
        Catch ex As Exception
            reason = String.Format("SP_DataRx: err={0}", Err.Description)
            DebugLogWriteLine(reason, ETrace.eBreif)
        Finally
            System.Threading.Monitor.Exit(pComArrayList)
        End Try


    End Sub
    ''' <summary>
    ''' Clamps the requested settings into device ranges and sends them. Integration time goes to
    ''' 40..32767, the averaging count to at least 1, and intensity above 1023 becomes 1023 while
    ''' anything under 70 becomes 0.
    ''' </summary>
    Public Sub SetRequestedScanParams()
        If gReqIntTime > 32767 Then
            gIntegTime = 32767
        ElseIf gReqIntTime < 40 Then
            gIntegTime = 40
        Else
            gIntegTime = gReqIntTime
        End If

        If gReqNumtoa < 1 Then
            gNumToAverage = 1
        ElseIf ((gReqNumtoa * gIntegTime) > 40000) Then
            gNumToAverage = CType(40000 / gIntegTime, Short)
        Else
            gNumToAverage = CType(gReqNumtoa, Short)
        End If

        If gReqIntens > 1023 Then
            gIntensity = 1023
        ElseIf gReqIntens < 70 Then
            gIntensity = 0
        Else
            gIntensity = CType(gReqIntens, Short)
        End If

        ' When no scan has been requested on this port yet, a full acquisition into the temp slot
        ' runs first. That takes ReadBytes through device setup, and the parameters are sent
        ' afterwards.
        If gScanAttempted Then
            SendScanParameters()
        Else
            MMSPCAcqire(gkTempSPCNum)
            SendScanParameters()
        End If
        ' The chart is hidden behind a notice until the next scan redraws it.
        gShowSpectra = False
        gstrUserMsg = "New scan parameters used in next scan."

    End Sub
    ''' <summary>
    ''' Sends the scan-parameter command and waits up to 5 s for any reply. It then sends six bytes,
    ''' 2 ms apart: integration time, averaging count and intensity, each as a high byte and then a
    ''' low byte from division by 256. Integration 1000 gives 3, 232; intensity 1023 gives 3, 255.
    ''' With no reply, a message box appears and nothing more is sent.
    ''' </summary>
    Public Sub SendScanParameters()
        Dim Lsb As Int16
        Dim Msb As Int16
        Dim LsbsNumToAve As Int16
        Dim MsbsNumToAve As Int16
        Dim LsbsIntensity As Int16
        Dim MsbsIntensity As Int16
        Dim bytbufferone() As Byte

        Dim templine As String

        Dim integrationTime As Int16

        ' gIntegTime has to fit Int16; SetRequestedScanParams caps it at 32767 and
        ' AutoSetIntegration at 10000.
        integrationTime = gIntegTime

        Msb = CType(integrationTime \ NumPts, Int16)
        Lsb = CType(integrationTime - (Msb * NumPts), Int16)

        MsbsNumToAve = CType(gNumToAverage \ NumPts, Int16)
        LsbsNumToAve = CType(gNumToAverage - (MsbsNumToAve * NumPts), Int16)

        MsbsIntensity = CType(gIntensity \ NumPts, Int16)
        LsbsIntensity = gIntensity - (MsbsIntensity * NumPts)

        Try
            With SerialPort
                If Not .IsOpen Then
                    .Open()
                End If


                ReDim bytbufferone(0)
                DebugLogWriteLine("SendScanParams: sending cmd.", ETrace.eVerbose)
                bytbufferone(0) = EUniSpecCommands.eSetScanParams
                ' Emptying the queue first means only a reply to this command can end the wait
                ' below.
                CAL_Clear() ' get rid of any left over responses

                .Output = bytbufferone

                If Not CAL_WaitForAny(5000) Then ' TO in ms.
                    DebugLogWriteLine("SendScanParams: TO waiting for cmd echo", ETrace.eBreif)
                    MsgBox("UniSpec did not respond to command. Please power cycle UniSpec and then do a DataScan.", MsgBoxStyle.Critical, "UniSpec")
                Else
                    bytbufferone(0) = CType(Msb, Byte)
                    .Output = bytbufferone
                    Thread.Sleep(2)
                    bytbufferone(0) = CType(Lsb, Byte)
                    .Output = bytbufferone
                    Thread.Sleep(2)
                    bytbufferone(0) = CType(MsbsNumToAve, Byte)
                    .Output = bytbufferone
                    Thread.Sleep(2)
                    bytbufferone(0) = CType(LsbsNumToAve, Byte)
                    .Output = bytbufferone
                    Thread.Sleep(2)
                    bytbufferone(0) = CType(MsbsIntensity, Byte)
                    .Output = bytbufferone
                    Thread.Sleep(2)
                    bytbufferone(0) = CType(LsbsIntensity, Byte)
                    .Output = bytbufferone
                End If
            End With

        Catch ex As OpenNETCF.IO.Serial.CommPortException
            templine = "Serial port error sending scan params: " + ex.Message
            MsgBox(templine, MsgBoxStyle.Critical, "UniSpec")
            DebugLogWriteLine(templine, ETrace.eBreif)

        Catch ex As Exception
            templine = "Serial port error sending scan params: " + ex.Message
            MsgBox(templine, MsgBoxStyle.Critical, "UniSpec")
            DebugLogWriteLine(templine, ETrace.eBreif)

        Finally
            gswDebugLog.Flush()
        End Try

    End Sub
    ''' <summary>
    ''' Picks an integration time from a test scan. It scans at 40 with no averaging, autoscales the
    ''' temp slot, and scales 40 by 45000 divided by that slot's Y range. The result is rounded down
    ''' to a multiple of 100 and held to 40..10000. The earlier averaging count is restored and
    ''' capped, and everything is sent to the device.
    ''' </summary>
    Public Sub AutoSetIntegration()
        Dim MaxADVal As Single
        Dim lastNumToAverage As Int16
        Dim strmsg As String

        Try

            lastNumToAverage = gNumToAverage
            gNumToAverage = 1
            gIntegTime = 40

            ' Parameters are sent beforehand only after setup has happened; otherwise the first
            ' ReadBytes inside MMSPCAcqire runs setup, which sends them itself.
            If gScanAttempted Then
                SendScanParameters()
            End If

            MMSPCAcqire(gkTempSPCNum)
            Autoscale(gkTempSPCNum)

            If gBeepOn Then gSoundPlayer.Play()
            ' A Y range of 4000 gives 45000 / 4000 = 11.25, so 40 * 11.25 = 450, rounded down to
            ' 400. A range of 0 gives an infinite ratio; the conversion then throws, and the Catch
            ' restores the averaging count.
            MaxADVal = 45000 / (gSpectra(gkTempSPCNum).MaxY - gSpectra(gkTempSPCNum).MinY)

            ' Fool program into displaying all the data when auto setting integration.
            gIntegTime = CType((40 * MaxADVal), Int32)
            gIntegTime = CType((Int(gIntegTime / 100)) * 100, Int32)
            If gIntegTime > 10000 Then
                gIntegTime = 10000
            ElseIf gIntegTime < 40 Then
                gIntegTime = 40
            End If

            gNumToAverage = lastNumToAverage

            ' Same 40000 cap as in SetRequestedScanParams, applied to the restored averaging
            ' count.
            If (gNumToAverage * gIntegTime) > 40000 Then
                gNumToAverage = CType(40000 / gIntegTime, Short)
            End If

            SendScanParameters()


        Catch ex As Exception
            gNumToAverage = lastNumToAverage
            strmsg = String.Format("{0} Error doing auto set integration. Retry Preferences Dialog.", ex.Message)
            DebugLogWriteLine(strmsg + "Scan params probably not sent.", ETrace.eBreif)
            MsgBox(strmsg, MsgBoxStyle.Exclamation, "UniSpec")
        Finally
            ' The settings file is written whether or not the procedure succeeded.
            WriteIni()
        End Try

    End Sub

    Private Sub SerialPort_TxDone()
        DebugLogWriteLine("Serial port TxDone handler called.", ETrace.eVerbose)

    End Sub
    ''' <summary>
    ''' Discards every queued array under the lock. It is called before each command whose reply
    ''' must not be mixed up with earlier input.
    ''' </summary>
    Private Sub CAL_Clear()
        Dim msg As String

        Try
            System.Threading.Monitor.Enter(pComArrayList)

            msg = String.Format(" CAL_Clear: discarding {0} arrays", (pComArrayList.Count))
            DebugLogWriteLine(msg, ETrace.eVerbose)
            pComArrayList.Clear()

        Catch ex As Exception
            msg = String.Format("CAL_Clear: err={0}", ex.Message)
            DebugLogWriteLine(msg, ETrace.eBreif)

        Finally
            System.Threading.Monitor.Exit(pComArrayList)
        End Try

    End Sub
    ''' <summary>
    ''' Polls the queue every 1 ms until any queued array holds aTarget or aTOms milliseconds pass,
    ''' and returns True if the byte was found. Arrays are only read, never removed, so a byte
    ''' queued before the call also matches.
    ''' </summary>
    Private Function CAL_WaitFor(ByVal aTarget As Byte, ByVal aTOms As Int32) As Boolean
        Dim bRetval As Boolean = False
        Dim StartTime As DateTime, EndTime As DateTime
        Dim msg As String
        Dim i As Int32, arrayCount As Int32
        Dim rxArray() As Byte
        Dim j As Int32, byteCount As Int32

        StartTime = DateTime.Now
        EndTime = StartTime.AddMilliseconds(aTOms)

        Try

            ' gSerialStatus is set to pending on entry and to eDone when the byte is found, so
            ' callers can also check the global.
            gSerialStatus = ESerialRspStatus.ePending
            Do While (StartTime < EndTime) And (gSerialStatus = ESerialRspStatus.ePending)

                Try
                    System.Threading.Monitor.Enter(pComArrayList)
                    arrayCount = pComArrayList.Count

                    If arrayCount > 0 Then ' got something
                        For i = 0 To arrayCount - 1
                            rxArray = CType(pComArrayList(i), Byte())
                            byteCount = rxArray.Length
                            If byteCount > 0 Then

                                For j = 0 To byteCount - 1
                                    If rxArray(j) = aTarget Then
                                        gSerialStatus = ESerialRspStatus.eDone
                                        bRetval = True
                                        msg = String.Format("CAL_WaitFor: found ................. target={0}", Chr(aTarget))
                                        DebugLogWriteLine(msg, ETrace.eVerbose)
                                        Exit For
                                    End If
                                Next j

                            End If
                            'don't check more arrays if done
                            If gSerialStatus = ESerialRspStatus.eDone Then Exit For
                        Next i
                    End If

                Catch ex As Exception
                    msg = String.Format("CAL_WaitFor: err={0}", ex.Message)
                    DebugLogWriteLine(msg, ETrace.eBreif)
                Finally
                    System.Threading.Monitor.Exit(pComArrayList)
                End Try

                If gSerialStatus <> ESerialRspStatus.eDone Then Thread.Sleep(1)

                StartTime = DateTime.Now

            Loop


        Catch ex As OpenNETCF.IO.Serial.CommPortException
            msg = String.Format("CAL_WaitFor: Serial port err={0}", ex.Message)
            DebugLogWriteLine(msg, ETrace.eBreif)

        Catch ex As Exception
            msg = String.Format("CAL_WaitFor: err={0}", ex.Message)
            DebugLogWriteLine(msg, ETrace.eBreif)

        End Try

        Return bRetval

    End Function
    ''' <summary>
    ''' Returns True as soon as the queue holds any array, checking every 2 ms for up to aTOms
    ''' milliseconds. It sets gSerialStatus the same way CAL_WaitFor does and removes nothing.
    ''' </summary>
    Private Function CAL_WaitForAny(ByVal aTOms As Integer) As Boolean
        Dim bRetval As Boolean = False
        Dim StartTime As DateTime, EndTime As DateTime
        Dim msg As String
        Dim arrayCount As Int32

        StartTime = DateTime.Now
        EndTime = StartTime.AddMilliseconds(aTOms)

        gSerialStatus = ESerialRspStatus.ePending
        Do While (StartTime < EndTime) And (gSerialStatus = ESerialRspStatus.ePending)
            Try

                System.Threading.Monitor.Enter(pComArrayList)
                arrayCount = pComArrayList.Count

                If arrayCount > 0 Then
                    gSerialStatus = ESerialRspStatus.eDone
                    bRetval = True
                    msg = String.Format("CAL_WaitForAny: found {0} arrays.", arrayCount)
                    DebugLogWriteLine(msg, ETrace.eVerbose)
                End If

            Catch ex As Exception
                msg = String.Format("CAL_WaitForAny: err={0}", ex.Message)
                DebugLogWriteLine(msg, ETrace.eBreif)
            Finally
                System.Threading.Monitor.Exit(pComArrayList)
            End Try
            If gSerialStatus <> ESerialRspStatus.eDone Then Thread.Sleep(2)

            StartTime = DateTime.Now
        Loop

        Return bRetval

    End Function

End Module
