''' <summary>
''' Runs the program's main window. Main lets only one copy run by means of a named OS event, then
''' runs the form. The form's Load sizes the shared spectrum arrays, reads settings, opens the debug
''' log and the kinetic temp files, and adds a picture box that Paint draws the chart into. Menu
''' items, panel buttons and digit keys call the same scan, view and math routines, which work
''' through module-level globals; each handler then sets view flags and calls pbSpectraChart.Refresh
''' so Paint redraws from that state. Timer1 drives auto scanning, and Closed saves settings and
''' releases the files, the port and finally the debug log.
''' </summary>
Public Class MDIForm1

    ''' <summary>
    ''' When no default instance exists yet, the form being built becomes it, so the window that
    ''' Main runs is normally the one DefInstance returns to the handlers below.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            m_vb6FormDefInstance = Me
        End If
        InitializeComponent()
    End Sub

#Region "VB6FormDefInstance"
    '===================================================================
    ' The following code handles the default instance of the form
    ' so that you can treat the form as a class, if you'd like.
    '
    '===================================================================
    Private Shared m_vb6FormDefInstance As MDIForm1
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Entry point for a single running copy: the named event exists while this copy holds its
    ''' handle, and any later copy detects it and quits.
    ''' </summary>
    Public Shared Sub Main()
        Dim ufMain As MDIForm1
        Try

            '/* Attempt to create a unique event handle. This  is expected to fail is another UniSpec app is running.
            '/*
            gEventHandle = Bitsy.CreateEvent(IntPtr.Zero, 0, 0, "PelreZoUniSpec")
            Dim err As Integer

            ' The last Win32 error must be read straight after CreateEvent. When the named event
            ' already exists, CreateEvent still returns a handle to it but sets
            ' ERROR_ALREADY_EXISTS, and that is how a second copy is detected below.
            err = Runtime.InteropServices.Marshal.GetLastWin32Error()
            ' A zero handle means the event could be neither created nor opened, so nothing can
            ' run.
            If gEventHandle.Equals(IntPtr.Zero) Then
                MsgBox("Failed to create OS event object.  Try rebooting UniSpec-SC.", MsgBoxStyle.Critical, "UniSpec")
                Exit Sub
            End If

            ' A second copy exits here. The Finally still closes this copy's own handle to the
            ' event, which leaves the first copy's handle open.
            If err = ERROR_ALREADY_EXISTS Then
                'Once all resources are freed the loader checksi of the event
                'handle has already been created and opening the second instance of 
                'UniSpec will most likely fail from low memory.
                MsgBox("UniSpec is already running. Please use TaskBar to activate.", MsgBoxStyle.Information, "UniSpec")
                Exit Sub
            End If

            ' Application.Run blocks until this form closes, so the Finally runs only after the
            ' main window has shut down.
            ufMain = New MDIForm1
            Application.Run(ufMain)
        Catch e As Exception
            MsgBox("Unhandled exception: " & e.Message, MsgBoxStyle.OkOnly, "UniSpec")
            ' ufMain is Nothing when the failure came before the form was built, so there is then
            ' no form to close or dispose.
            If Not IsNothing(ufMain) Then
                DebugLogWriteLineTS("MDIForm1.Main: " & e.Message, ETrace.eNone)
                ufMain.Close()
                ufMain.Dispose()
            Else
                '/*do not close if the form was never started!
            End If
        Finally
            '/* close the global mutex event
            If Not gEventHandle.Equals(IntPtr.Zero) Then
                ' Closing the handle after Run returns releases this copy's hold on the named
                ' event. Once the last handle is closed, a new copy can create the event afresh.
                Bitsy.CloseHandle(gEventHandle)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns the shared form and creates one on first use; the setter lets other code replace or
    ''' clear it.
    ''' </summary>
    Public Shared Property DefInstance() As MDIForm1
        Get
            If m_vb6FormDefInstance Is Nothing Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New MDIForm1
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As MDIForm1)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Takes a single new scan. Auto scanning is switched off first, so a manual scan ends any
    ''' running auto scan, and afterwards the view controls are reset to match the display flags.
    ''' </summary>
    Private Sub BtnScan_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnNextScan.Click
        gStampTime = 0
        AutoScanOff()
        MDIForm1.DefInstance.Show()
        NextScan()
        SetRawReflectanceAbsorbanceUI()
    End Sub

    Private Sub MDIForm1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' ReDim takes upper bounds, so 257 points give 258 elements (0 to 257) per spectrum, and
        ' 18 spectra give 19 slots (0 to 18).
        Dim nSupportedPts As Short = 257
        Dim nNumberofSpectra As Short = 18


        ReDim gSpectra(nNumberofSpectra)
        ReDim gValY(nSupportedPts)
        ReDim gDerivArray(nSupportedPts)

        ' The 2-D arrays are indexed (slot, point). For example, gDataArray(gkRefSPCNum, ptr) is
        ' point ptr of the reference slot.
        ReDim gRefArray(nNumberofSpectra, nSupportedPts)
        ReDim gDataArray(nNumberofSpectra, nSupportedPts)
        ReDim gWaveArray(nNumberofSpectra, nSupportedPts)
        ReDim gInstrumentWavelengths(256)
        ReDim gUseAverage(3)
        ' The per-view scale arrays have indexes 0 to 8; the preferences dialog reads and writes
        ' indexes 0 to 7.
        ReDim gAutoScaleOnArray(8)
        ReDim gManScaleMinYArray(8)
        ReDim gManScaleMaxYArray(8)

        ' gFormSPCArray has indexes 0 to 7 and records which spectrum slot each form shows. The
        ' three entries below fill it for gkOnmdiform1, gkOnNormDiffForm and gkOnAverageForm.
        ReDim gFormSPCArray(7)
        ReDim gTemparray(nSupportedPts)

        Try
            ' The folder of the running executable is the base for the settings, the log and the
            ' temp files. If it cannot be found, a fixed device path is used instead.
            gstrAppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        Catch e As Exception
            gstrAppPath = "\FlashFX Disk\DalvoDorCfv1_2"

        End Try

        gIndexReset = -1
        gPrinterScale = 100

        gFormSPCArray(gkOnmdiform1) = 0
        gFormSPCArray(gkOnNormDiffForm) = gkNormDiffSPCNum
        gFormSPCArray(gkOnAverageForm) = gkAverageSPCNum

        ' Requested scan settings start from these defaults. Integration time and intensity are
        ' held in tenths of the unit the preferences dialog shows, so 2000 appears there as 200.
        gReqIntTime = 2000
        gReqNumtoa = 1
        gReqIntens = 0

        ' ReadIni runs after the defaults above, so any value it assigns replaces them. The
        ' coefficient call comes after it so that it sees whatever coefficient globals ReadIni
        ' set.
        ReadIni()
        MATHUTIL.UseZeissCoeffs()

        '/*
        '/* open debug log
        '/*
        Try
            ' With overwrite off (0) the log is appended to, which is the True argument. Otherwise
            ' the old log is first copied to debugOLD.txt and a fresh log is started. Code page
            ' 1252 is the Windows Western single-byte encoding, used for every file written here.
            If gnDebugLogOverwrite = 0 Then
                gswDebugLog = New System.IO.StreamWriter(gstrAppPath + "\debuglog.txt", True, System.Text.Encoding.GetEncoding(1252))
            Else
                If System.IO.File.Exists(gstrAppPath + "\debuglog.txt") Then
                    Try

                        ' A failed backup only warns; the log is still truncated in the next step.
                        System.IO.File.Copy(gstrAppPath + "\debuglog.txt", gstrAppPath + "\debugOLD.txt", True)
                    Catch ex As Exception
                        MsgBox("Not enough room for backup copy of error log.", MsgBoxStyle.Information, "UniSpec")

                    End Try


                End If

                gswDebugLog = New System.IO.StreamWriter(gstrAppPath + "\debuglog.txt", False, System.Text.Encoding.GetEncoding(1252))
            End If

            DebugLogWriteLineTS("***** starting UniSpec Single Channel NETCF version 1.2", ETrace.eNone)
        Catch e As Exception
            Dim strTemp As String = "Error openning debug log. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")

        End Try

        '/*
        '/* 20 November 1998
        '/* Note that the current DebugLog module takes into account user preference
        '/*
        '/* debug spreadsheet files for kinetic information
        '/*
        Try
            ' Each kinetic temp file is opened with truncation (False), so every session starts
            ' with empty files. Each open has its own Try, so one failure does not stop the rest.
            ' The same writer is later passed to SaveKineticData and closed in MDIForm1_Closed.
            gswRatio = New System.IO.StreamWriter(gstrAppPath + "\~Ratio.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~Ratio.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~Ratio.tmp err={0}", e.Message)
            ' These failures are written through the debug log opened above, which is why the log
            ' is opened before any temp file.
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try
        Try
            gswNormDif = New System.IO.StreamWriter(gstrAppPath + "\~NormDif.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~NormDif.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~NormDif.tmp err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try

        Try
            gswExper = New System.IO.StreamWriter(gstrAppPath + "\~Exper.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~Exper.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~Exper.tmp err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try

        Try
            gswDeriv = New System.IO.StreamWriter(gstrAppPath + "\~Deriv.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~Deriv.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~Deriv.tmp err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try

        Try
            gswInteg = New System.IO.StreamWriter(gstrAppPath + "\~Integ.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~Integ.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~Integ.tmp err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try

        Try
            gswAve = New System.IO.StreamWriter(gstrAppPath + "\~Average.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~Average.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~Average.tmp err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try

        Try
            gswDiag = New System.IO.StreamWriter(gstrAppPath + "\~Diagnost.Tmp", False, System.Text.Encoding.GetEncoding(1252))
        Catch e As Exception
            Dim strTemp As String = "Error openning '~Diagnost.Tmp'. May be write protected or in use by another program."

            MsgBox(strTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            strTemp = String.Format("MDIForm1.Load: error openning ~Diagnost.tmp err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try
        ' The chart handlers are attached at run time with AddHandler, which is why
        ' SpectraChart_Click, SpectraChart_MouseDown and SpectraChart_Paint carry no Handles
        ' clause.
        pbSpectraChart.BackColor = Color.White
        AddHandler pbSpectraChart.Click, AddressOf SpectraChart_Click
        AddHandler pbSpectraChart.MouseDown, AddressOf SpectraChart_MouseDown
        AddHandler pbSpectraChart.Paint, AddressOf SpectraChart_Paint

        MyBase.Controls.Add(pbSpectraChart)

        ' The chart fills the client area below a 25-pixel strip. For a 240 by 320 client area the
        ' bounds are (0, 25, 240, 295).
        pbSpectraChart.Bounds = New Rectangle(0, 25, Me.ClientSize.Width, Me.ClientSize.Height - 25)

        gProgramInit = 0

        Try
            ' A port setup failure is only logged. The form still loads, and the port can be
            ' chosen again in the system parameter dialog.
            SetDefCommParams(gnPort)
        Catch e As Exception
            Dim strTemp As String = String.Format("MDIForm1.Load: error set def com params. err={0}", e.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
        End Try

        ' This is set again after ReadIni and the port setup, so it is -1 whatever those calls
        ' left in it.
        gIndexReset = -1

        ' When gIniFound is still False after ReadIni, the system parameter dialog opens straight
        ' away so the detector coefficients can be entered before any wavelengths are shown.
        If gIniFound = False Then
            MsgBox("Before accurate wavelengths can be displayed on the spectrometer,the detector coeffiecients from the included calibration sheet must be entered into the System Parameter Dialog.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "UniSpec")
            DoSysParamDlg()
        End If

    End Sub

    ''' <summary>
    ''' Redraws the whole chart on every paint: the spectra, or the text in gstrUserMsg when
    ''' gShowSpectra is False.
    ''' </summary>
    Private Sub SpectraChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gr As Graphics = e.Graphics
        Dim scanMessageLength As Integer
        Dim scanMessage As String = "Auto Scan in Progress"

        ' The banner is measured first so that it can be right-aligned against the grid.
        scanMessageLength = _
            gr.MeasureString(scanMessage, _
            New Font("Arial", 10, FontStyle.Bold)).Width

        ' The paint Graphics is stored in gGrfx so that drawing routines called during this paint
        ' can reach it. It is valid only until this handler returns.
        gGrfx = gr

        '/*  gr.clear causes an exception if auto scan has not been set and erase has been executed
        gr.Clear(pbSpectraChart.BackColor)


        If gShowSpectra Then

            Try
                ' ShowSpectra draws the slot chosen by the last view handler, with the x-axis
                ' label that handler set.
                ShowSpectra(gr, gnMainViewSpectraNumber, gstrMainViewXLabel)

                ' Timer1 is enabled while auto scanning runs, so the banner appears only then. Its
                ' x is RightGridPos minus the text width minus the panel width, for example 300 -
                ' 140 - 60 = 100.
                If Timer1.Enabled = True Then
                    gr.DrawString(scanMessage, _
                        New Font("Arial", 10, FontStyle.Bold), _
                        New SolidBrush(System.Drawing.Color.Black), gSpectra(gnSPCNum).RightGridPos - scanMessageLength - ButtonPanel.Width, 0)
                End If

            Catch ex As Exception
                ' A drawing failure is logged in full, and the chart area is replaced by a plain
                ' error message instead of a half-drawn chart.
                Dim strTemp As String

                strTemp = String.Format("Paint: {0}", ex.ToString)
                DebugLogWriteLine(strTemp, ETrace.eBreif)
                gr.Clear(pbSpectraChart.BackColor)
                gr.DrawString("Error drawing chart.", _
                    New Font("Arial", 13, FontStyle.Bold), _
                    New SolidBrush(System.Drawing.Color.Black), 20, 20)

            End Try

        Else
            ' gstrUserMsg is set, for example, by DoSysParamDlg when dark correction changes.
            gr.DrawString(gstrUserMsg, _
                New Font("Arial", 13, FontStyle.Bold), _
                New SolidBrush(System.Drawing.Color.Black), 20, 20)
        End If
        ' Handlers set the wait cursor before long work, so resetting it here clears it once the
        ' chart has been redrawn.
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Cleanup runs in a fixed order: settings are saved, the temp writers closed, intensity
    ''' returned to zero and the port released. The debug log is closed last so every earlier step
    ''' can still write to it.
    ''' </summary>
    Private Sub MDIForm1_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed

        WriteIni()

        ' Each Close has its own empty Try, so a writer that never opened in Load does not stop
        ' the others from closing.
        Try
            gswRatio.Close()
        Catch ex As Exception

        End Try
        Try
            gswNormDif.Close()
        Catch ex As Exception

        End Try
        Try
            gswExper.Close()
        Catch ex As Exception

        End Try
        Try
            gswDeriv.Close()
        Catch ex As Exception

        End Try
        Try
            gswInteg.Close()
        Catch ex As Exception

        End Try
        Try
            gswAve.Close()
        Catch ex As Exception

        End Try
        Try
            gswDiag.Close()
        Catch ex As Exception

        End Try

        Try

            ' Intensity is sent back to zero before the port is disposed, so the parameters go out
            ' while the port still exists.
            If gReqIntens > 0 Then

                gReqIntens = 0
                gIntensity = CType(gReqIntens, Short)
                SendScanParameters()
            End If

            SerialPort.Dispose()
            SerialPort = Nothing
        Catch ex As Exception

        End Try
        Try
            DebugLogWriteLineTS("MDIForm1_Closed: UniSpec Single Channel NETCF 1.2", ETrace.eNone)
            ' The blank line separates this session from the next one when the log is appended to.
            gswDebugLog.WriteLine()
            gswDebugLog.Flush()
            gswDebugLog.Close()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Toggles the shutter and sends a one-byte command over the serial port. Only port exceptions
    ''' are caught here, whereas miSetupShutter_Click also logs every other exception.
    ''' </summary>
    Public Sub Shutter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnShutter.Click
        Dim strBuffer As String
        Try
            Dim byteBuffer(0) As Byte

            ' If no scan has been attempted yet, MMSPCAcqire runs once into the scratch slot before
            ' the shutter command.
            If Not gScanAttempted Then
                MMSPCAcqire(gkTempSPCNum)
            End If
            ' Not flips the flag, and the menu check and the button text follow the new state, so
            ' both controls show the same thing.
            gCloseShutter = Not gCloseShutter
            If gCloseShutter <> 0 Then
                miShutter.Checked = True
                btnShutter.Text = "Shutter Closed (8)"
                DebugLogWriteLineTS("btnShutter_Click: sending close", ETrace.eVerbose)

                ' Output takes a byte array, so the one-byte shutter command goes into a
                ' one-element buffer.
                byteBuffer(0) = EUniSpecCommands.eCloseShutter
                SerialPort.Output = byteBuffer
            Else
                miShutter.Checked = False
                btnShutter.Text = "Shutter Open (8)"
                DebugLogWriteLineTS("btnShutter_Click: sending open", ETrace.eVerbose)

                byteBuffer(0) = EUniSpecCommands.eOpenShutter
                SerialPort.Output = byteBuffer
            End If

        Catch SerialException As OpenNETCF.IO.Serial.CommPortException
            strBuffer = String.Format("btnShutter_Click: Serial port err={0}", SerialException.Message)
            DebugLogWriteLine(strBuffer, ETrace.eBreif)

        Finally
        End Try

    End Sub


    ''' <summary>
    ''' The erase form is given a fixed size of 300 by 150 before each show.
    ''' </summary>
    Public Sub ClearMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClearMenu.Click
        ERASEFORM.DefInstance.Width = 300
        ERASEFORM.DefInstance.Height = 150
        ERASEFORM.DefInstance.Show()
    End Sub

    ''' <summary>
    ''' With a scan delay set, ticks alternate between timing and scanning. The scanning tick waits
    ''' for the next whole second, records that time and scans. Later ticks measure the elapsed time
    ''' and shorten the interval as the delay nears, then clear the start time so the following tick
    ''' scans again on a second boundary.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' Static keeps the start time between ticks. Zero means the next tick should scan.
        Static AutoScanStartTime As Single

        If gAutoScanDelay <> 0 Then

            '/* Determine time until next Scan
            If AutoScanStartTime = 0 Then
                ' Microsoft.VisualBasic.Timer gives seconds since midnight. The empty loop spins
                ' until its whole part changes, so each scan starts just after a second boundary.
                Dim CurrentTimerSecond As Double = Int(Microsoft.VisualBasic.Timer)

                Do
                Loop While Int(Microsoft.VisualBasic.Timer) = CurrentTimerSecond

                AutoScanStartTime = Microsoft.VisualBasic.Timer

            Else
                Dim t1 As Single
                Dim ElapsedTime As Single

                '/* Logic to calibrate timer interval value
                t1 = Microsoft.VisualBasic.Timer
                ElapsedTime = t1 - AutoScanStartTime
                ' Timer wraps to zero at midnight, and adding 86400 keeps the difference correct.
                ' For example, start 86399.5 and now 2.0 give 2.5 seconds.
                If ElapsedTime < 0 Then ElapsedTime = ElapsedTime + 86400

                '/* CalibrateTimer
                If ElapsedTime < (gAutoScanDelay - 1.5) Then
                    Timer1.Interval = 1000
                    Exit Sub
                ElseIf ElapsedTime < gAutoScanDelay Then

                    ' Within the last 1.5 seconds, the next tick is aimed 300 ms before the
                    ' deadline, and the busy-wait finishes on the second boundary. For a 10 s
                    ' delay at 9.0 s elapsed, the interval is 1000 - 300 = 700 ms. The 65.535
                    ' limit keeps the millisecond value within 65535, and a remainder of 0.3 s or
                    ' less uses 1 ms.
                    If (gAutoScanDelay - ElapsedTime) < 65.535 And (gAutoScanDelay - ElapsedTime - 0.3) > 0 Then
                        Timer1.Interval = CInt(((gAutoScanDelay - ElapsedTime) * 1000) - 300)
                    Else
                        Timer1.Interval = 1
                    End If
                Else
                    ' Once the delay has already passed, the next tick comes at once.
                    Timer1.Interval = 1
                End If
                ' Clearing the start time makes the next tick take the scanning branch.
                AutoScanStartTime = 0
                Exit Sub
            End If

        End If

        ' With no delay set, every tick scans. The chart is refreshed before the scan starts.
        pbSpectraChart.Refresh()
        NextScan()

    End Sub

    Private Sub MDIForm1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
    End Sub

    Private Sub miParams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miInstrumentParams.Click
        DoSysParamDlg()
    End Sub

    ''' <summary>
    ''' Opening this popup runs the same Next Scan action as clicking it.
    ''' </summary>
    Private Sub miNextScan_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNextScan.Popup
        miNextScan_Click(sender, e)
    End Sub

    Private Sub miNextScan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNextScan.Click
        Dim ScanType As Short

        ' ScanType is the character code of the key's letter, which SelectRoutine dispatches on
        ' (78 is "N").
        ScanType = 78
        MDIForm1.DefInstance.Show()
        SelectRoutine(ScanType, Nothing)

        SetRawReflectanceAbsorbanceUI()

    End Sub

    ''' <summary>
    ''' Shows or hides the button panel, with the menu check matching its visibility.
    ''' </summary>
    Private Sub miControls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewControls.Click
        If ButtonPanel.Visible Then
            ButtonPanel.Visible = False
            miViewControls.Checked = False
        Else
            ButtonPanel.Visible = True
            miViewControls.Checked = True
        End If

    End Sub

    Private Sub miReferenceScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReferenceScan.Click
        Dim ScanType As Short


        ' 82 is the character code of "R", which SelectRoutine dispatches on in the same way as
        ' the Next Scan code.
        ScanType = 82
        MDIForm1.DefInstance.Show()
        SelectRoutine(ScanType, Nothing)

        ' The view checks are set by hand rather than through SetRawReflectanceAbsorbanceUI, which
        ' would check Raw. Only Reference is checked, and reflectance is turned off.
        miViewRaw.Checked = False
        miViewReflectance.Checked = False
        miViewAbsorbance.Checked = False
        miViewDark.Checked = False
        miViewReference.Checked = True
        gViewReflectanceOn = 0
        btnToggleRawView.Text = "Raw Data On (7)"

    End Sub


    Private Sub BtnReference_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReferenceScan.Click
        ' Same result as the menu item, except that auto scanning is stopped first and
        ' ReferenceScan is called directly rather than through SelectRoutine.
        AutoScanOff()
        MDIForm1.DefInstance.Show()
        ReferenceScan()
        miViewRaw.Checked = False
        miViewReflectance.Checked = False
        miViewAbsorbance.Checked = False
        miViewDark.Checked = False
        miViewReference.Checked = True
        gViewReflectanceOn = 0
        btnToggleRawView.Text = "Raw Data On (7)"

    End Sub

    Private Sub miDarkScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDarkScan.Click
        Dim ScanType As Short

        ' 68 is the character code of "D".
        ScanType = 68
        MDIForm1.DefInstance.Show()
        SelectRoutine(ScanType, Nothing)


        ' As after a reference scan, only the Dark view item is checked and reflectance is turned
        ' off.
        miViewRaw.Checked = False
        miViewReflectance.Checked = False
        miViewAbsorbance.Checked = False
        miViewDark.Checked = True
        miViewReference.Checked = False
        gViewReflectanceOn = 0
        btnToggleRawView.Text = "Raw Data On (7)"

    End Sub

    Private Sub BtnDarkscan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDarkScan.Click
        ' Button version: stops auto scanning, then calls DarkScan directly.
        AutoScanOff()
        MDIForm1.DefInstance.Show()
        DarkScan()
        miViewRaw.Checked = False
        miViewReflectance.Checked = False
        miViewAbsorbance.Checked = False
        miViewDark.Checked = True
        miViewReference.Checked = False
        gViewReflectanceOn = 0
        btnToggleRawView.Text = "Raw Data On (7)"

    End Sub

    Private Sub miOverlayScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miOverlayScan.Click
        Dim ScanType As Short

        ' 79 is the character code of "O". Unlike the other menu scans, the default form is not
        ' shown first.
        ScanType = 79
        SelectRoutine(ScanType, Nothing)

        SetRawReflectanceAbsorbanceUI()

    End Sub

    Private Sub BtnOverlay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOverlayScan.Click
        ' Here the overlay scan runs before the form is shown, the reverse of the order in
        ' BtnScan_Click.
        gStampTime = 0
        AutoScanOff()
        OverlayScan()          'gets the next overlay scan
        MDIForm1.DefInstance.Show()

        SetRawReflectanceAbsorbanceUI()

    End Sub

    Private Sub miRawData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewRaw.Click

        ' Slots numbered gkDarkSPCNum or higher are not used for this view. In that case the main
        ' view falls back to slot 0; otherwise it shows the current slot.
        If gnSPCNum >= gkDarkSPCNum Then
            gnMainViewSpectraNumber = 0
        Else
            gnMainViewSpectraNumber = gnSPCNum
        End If

        gMarkerToView = CShort(gnMainViewSpectraNumber)
        gstrMainViewXLabel = ""

        gFormSPCArray(gkOnmdiform1) = gnSPCNum
        ' 0 and -1 are the False and True values used for these flags, and raw means both are off.
        gViewReflectanceOn = 0
        gViewAbsorbanceOn = 0
        SetRawReflectanceAbsorbanceUI()
        pbSpectraChart.Refresh()

    End Sub

    Private Sub miReflectance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewReflectance.Click
        If gnSPCNum >= gkDarkSPCNum Then
            gnMainViewSpectraNumber = 0
        Else
            gnMainViewSpectraNumber = gnSPCNum
        End If

        gMarkerToView = CShort(gnMainViewSpectraNumber)
        gstrMainViewXLabel = ""

        gFormSPCArray(gkOnmdiform1) = gnSPCNum
        ' Reflectance means the reflectance flag on and the absorbance flag off.
        gViewReflectanceOn = -1
        gViewAbsorbanceOn = 0
        SetRawReflectanceAbsorbanceUI()
        pbSpectraChart.Refresh()

    End Sub

    Private Sub miAbsorbance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewAbsorbance.Click
        If gnSPCNum >= gkDarkSPCNum Then
            gnMainViewSpectraNumber = 0
        Else
            gnMainViewSpectraNumber = gnSPCNum
        End If

        gMarkerToView = CShort(gnMainViewSpectraNumber)
        gstrMainViewXLabel = ""

        gFormSPCArray(gkOnmdiform1) = gnSPCNum
        ' Absorbance needs both flags on, because SetRawReflectanceAbsorbanceUI tests reflectance
        ' first and only then absorbance.
        gViewReflectanceOn = -1
        gViewAbsorbanceOn = -1
        SetRawReflectanceAbsorbanceUI()
        pbSpectraChart.Refresh()

    End Sub

    Private Sub miDarkView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewDark.Click
        Dim temporaryAutoScaleValue As Short

        ' The auto-scale flag of the form that owns the dark slot is saved and forced on. Refresh
        ' paints synchronously, so the dark spectrum is auto-scaled for this redraw, and restoring
        ' the flag afterwards leaves later paints unchanged.
        temporaryAutoScaleValue = gAutoScaleOnArray(FormFromSPCNum(gkDarkSPCNum))
        gAutoScaleOnArray(FormFromSPCNum(gkDarkSPCNum)) = True

        gnMainViewSpectraNumber = gkDarkSPCNum
        gMarkerToView = gkDarkSPCNum
        gstrMainViewXLabel = ""

        gViewReflectanceOn = 0
        gViewAbsorbanceOn = 0

        SetRawReflectanceAbsorbanceUI()

        ' CheckViewItem comes after SetRawReflectanceAbsorbanceUI, which checks Raw, so Dark ends
        ' up as the only checked item.
        CheckViewItem(miViewDark)
        pbSpectraChart.Refresh()
        gAutoScaleOnArray(FormFromSPCNum(gkDarkSPCNum)) = temporaryAutoScaleValue

    End Sub

    Private Sub miReferenceView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewReference.Click
        Dim temporaryAutoScaleValue As Short

        ' Same save, force and restore of the auto-scale flag as in miDarkView_Click, here for the
        ' form that owns the reference slot.
        temporaryAutoScaleValue = gAutoScaleOnArray(FormFromSPCNum(gkRefSPCNum))
        gAutoScaleOnArray(FormFromSPCNum(gkRefSPCNum)) = True

        gnMainViewSpectraNumber = gkRefSPCNum
        gMarkerToView = gkRefSPCNum
        gstrMainViewXLabel = ""

        gViewReflectanceOn = 0
        gViewAbsorbanceOn = 0

        SetRawReflectanceAbsorbanceUI()

        CheckViewItem(miViewReference)
        pbSpectraChart.Refresh()
        gAutoScaleOnArray(FormFromSPCNum(gkRefSPCNum)) = temporaryAutoScaleValue

    End Sub

    Private Sub btnPrefs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrefs.Click
        ' The panel button opens the same preferences dialog as the menu item.
        miMeasurePrefs_Click(sender, e)
    End Sub

    Private Sub miMeasurePrefs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miMeasurePrefs.Click
        Dim MeasurePrefsForm As MeasurePrefsDlg = New MeasurePrefsDlg

        ' Eight entries, one per view index 0 to 7, each carry that view's auto-scale flag and
        ' manual y range. The OK branch writes them back by index.
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Main", 0, gAutoScaleOnArray(0), gManScaleMinYArray(0), gManScaleMaxYArray(0)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Ratio", 1, gAutoScaleOnArray(1), gManScaleMinYArray(1), gManScaleMaxYArray(1)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("NDI", 2, gAutoScaleOnArray(2), gManScaleMinYArray(2), gManScaleMaxYArray(2)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Experimental", 3, gAutoScaleOnArray(3), gManScaleMinYArray(3), gManScaleMaxYArray(3)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Derivative", 4, gAutoScaleOnArray(4), gManScaleMinYArray(4), gManScaleMaxYArray(4)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Integral", 5, gAutoScaleOnArray(5), gManScaleMinYArray(5), gManScaleMaxYArray(5)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Average", 6, gAutoScaleOnArray(6), gManScaleMinYArray(6), gManScaleMaxYArray(6)))
        MeasurePrefsForm.cbxView.Items.Add(New YScaleStructure("Diagnostic", 7, gAutoScaleOnArray(7), gManScaleMinYArray(7), gManScaleMaxYArray(7)))

        ' This is overwritten below from gUserSuppliedName, and the two radio buttons are always
        ' set as opposites.
        MeasurePrefsForm.rbAskForFileName.Checked = True


        ' Integration time and intensity are stored in tenths of the unit shown. A stored 2000 is
        ' shown as 200, and an entered 150 becomes 1500 on OK.
        MeasurePrefsForm.udIntegrationTime.Value = CDec(gIntegTime / 10)
        MeasurePrefsForm.udScansToAverage.Value = CInt(gNumToAverage)
        MeasurePrefsForm.udIntensity.Value = CDec(gIntensity / 10)

        ' The text joins the current folder and file name with a backslash; for example, \Data and
        ' scan1.spu give \Data\scan1.spu.
        MeasurePrefsForm.udDefaultDirectory.Text = gstrDefaultDataPath & "\" & gstrDefaultDataFilename

        'Make sure that the first directory listed is the the default data path file.
        MeasurePrefsForm.udDefaultDirectory.Items.Clear()

        Dim i As Integer
        Dim nNumPaths As Integer = gPathArrayList.Count

        ' Each remembered folder is listed with the current file name appended. With an empty
        ' list, nothing is added.
        If nNumPaths > 0 Then

            For i = 0 To nNumPaths - 1
                MeasurePrefsForm.udDefaultDirectory.Items.Add(gPathArrayList.Item(i) & "\" & gstrDefaultDataFilename)
            Next

        End If

        MeasurePrefsForm.tbRCF.Text = gstrReferenceFileName
        MeasurePrefsForm.ckbxRCF.Checked = CBool(gReferenceFileOn)

        MeasurePrefsForm.udScanDelay.Value = CDec(gAutoScanDelay)
        MeasurePrefsForm.ckbxAutoSave.Checked = CBool(gAutoSaveOn)
        MeasurePrefsForm.rbAskForFileName.Checked = CBool(gUserSuppliedName)
        MeasurePrefsForm.rbUsePrefix.Checked = CBool(Not gUserSuppliedName)
        MeasurePrefsForm.tbFilePrefix.Text = gAutoSaveNamePrefix
        ' With auto-save off (0), the file naming controls are disabled.
        If gAutoSaveOn = 0 Then
            MeasurePrefsForm.rbAskForFileName.Enabled = False
            MeasurePrefsForm.rbUsePrefix.Enabled = False
            MeasurePrefsForm.tbFilePrefix.Enabled = False
        End If

        If MeasurePrefsForm.ShowDialog() = DialogResult.OK Then
            Dim YScaleStruct As YScaleStructure

            ' nFormIndex sends each entry back to its own array index.
            For i = 0 To 7
                YScaleStruct = CType(MeasurePrefsForm.cbxView.Items(i), YScaleStructure)
                With YScaleStruct
                    gAutoScaleOnArray(.nFormIndex) = .nAutoOn
                    gManScaleMinYArray(.nFormIndex) = .nMin
                    gManScaleMaxYArray(.nFormIndex) = .nMax
                End With
            Next

            gReqIntTime = CInt(MeasurePrefsForm.udIntegrationTime.Value * 10)
            gReqNumtoa = CInt(MeasurePrefsForm.udScansToAverage.Value)
            gReqIntens = CInt(MeasurePrefsForm.udIntensity.Value * 10)
            ' Scan parameters are sent only when at least one requested value differs from the
            ' current one.
            If (gIntegTime <> gReqIntTime) Or (gNumToAverage <> gReqNumtoa) Or (gIntensity <> gReqIntens) Then
                SetRequestedScanParams()
            End If
            gReferenceFileOn = CShort(MeasurePrefsForm.ckbxRCF.Checked)
            gstrReferenceFileName = MeasurePrefsForm.tbRCF.Text

            ' The combined text is split back into parts: \Data\scan1.spu gives the folder \Data
            ' and the file name scan1.spu.
            gstrDefaultDataPath = System.IO.Path.GetDirectoryName(MeasurePrefsForm.udDefaultDirectory.Text)
            gstrDefaultDataFilename = System.IO.Path.GetFileName(MeasurePrefsForm.udDefaultDirectory.Text)

            ' The chosen folder goes to the front of the path list, once, which fills the dialog's
            ' list next time.
            gPathArrayList.Remove(gstrDefaultDataPath)
            gPathArrayList.Insert(0, gstrDefaultDataPath)

            gAutoScanDelay = CSng(MeasurePrefsForm.udScanDelay.Value)
            gUserSuppliedName = CShort(MeasurePrefsForm.rbAskForFileName.Checked)
            ' A new prefix restarts auto-save numbering at 0; an unchanged prefix keeps counting.
            If MeasurePrefsForm.tbFilePrefix.Text <> gAutoSaveNamePrefix Then
                gAutoSaveNamePrefix = MeasurePrefsForm.tbFilePrefix.Text
                gAutoSaveIndex = 0
            End If
            gAutoSaveOn = CShort(MeasurePrefsForm.ckbxAutoSave.Checked)

            ' Settings are written only on OK. Cancel leaves the globals as they were.
            WriteIni()
        End If
        ' gMarkerToView is set to -1 on both OK and cancel before the chart is redrawn.
        gMarkerToView = -1
        pbSpectraChart.Refresh()

    End Sub


    Private Sub miSaveData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveData.Click
        Dim SaveNum As Short

        ' SaveFile receives the viewed slot, and the viewed slot is put back afterwards, so any
        ' change SaveFile makes to gnMainViewSpectraNumber does not last.
        SaveNum = CType(gnMainViewSpectraNumber, Short)
        SaveFile(SaveNum)
        gnMainViewSpectraNumber = SaveNum


    End Sub

    Private Sub miReadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReadData.Click
        Dim result As DialogResult

        ' The overlay count and the slot are reset before the dialog opens, so they stay reset
        ' even when the user cancels.
        gNumOverlays = 0
        gnSPCNum = 0
        gStartSPCNum = 0

        Dim myDlg As OpenFileDialog = New OpenFileDialog

        myDlg.InitialDirectory = gstrDefaultDataPath
        myDlg.FileName = gstrDefaultDataFilename
        myDlg.Filter = "UniSpec Files (*.spu)|*.spu|All files (*.*)|*.*"
        result = myDlg.ShowDialog()

        If result = DialogResult.OK Then
            ' The chosen path is stored on slot 0 before ReadFile reads it into that slot.
            gSpectra(gnSPCNum).FileName = myDlg.FileName
            ReadFile(gnSPCNum)
            ' The views are reset to raw and the index values recalculated only when ReadFile
            ' leaves gnValidSpectra nonzero.
            If gnValidSpectra <> 0 Then


                gViewReflectanceOn = 0
                gViewAbsorbanceOn = 0
                SetRawReflectanceAbsorbanceUI()
                SelectActiveChart(gnSPCNum)
                CalculateIndexValues()
                gNumOverlays = 1
            End If

            pbSpectraChart.Refresh()
        Else
            gMarkerToView = -1
            pbSpectraChart.Refresh()
        End If

    End Sub

    Private Sub btnToggleRawView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToggleRawView.Click
        ' Not flips the flag between 0 and -1. The absorbance flag is left as it is, so turning
        ' reflectance back on also brings absorbance back if it was on.
        gViewReflectanceOn = Not gViewReflectanceOn

        SetRawReflectanceAbsorbanceUI()

        gFormSPCArray(gkOnmdiform1) = gnSPCNum
        gMarkerToView = gnSPCNum
        pbSpectraChart.Refresh()

    End Sub


    Private Sub miSetupShutter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miShutter.Click
        Dim strBuffer As String
        Try

            Dim byteBuffer(0) As Byte

            If Not gScanAttempted Then
                MMSPCAcqire(gkTempSPCNum)
            End If

            gCloseShutter = Not gCloseShutter
            ' Any nonzero value counts as closed here, the same test as the <> 0 check in
            ' Shutter_Click.
            If gCloseShutter Then
                miShutter.Checked = True
                btnShutter.Text = "Shutter Closed (8)"

                DebugLogWriteLineTS("miShutter_Click: sending close", ETrace.eVerbose)
                byteBuffer(0) = EUniSpecCommands.eCloseShutter
                SerialPort.Output = byteBuffer
            Else
                miShutter.Checked = False
                btnShutter.Text = "Shutter Open (8)"
                DebugLogWriteLineTS("miShutter_Click: sending open", ETrace.eVerbose)
                byteBuffer(0) = EUniSpecCommands.eOpenShutter
                SerialPort.Output = byteBuffer
            End If


        Catch SerialException As OpenNETCF.IO.Serial.CommPortException
            strBuffer = String.Format("miShutter_Click: Serial port err={0}", SerialException.Message)
            DebugLogWriteLine(strBuffer, ETrace.eBreif)

        Catch ex As Exception
            strBuffer = String.Format("miShutter_Click: Serial port err={0}", ex.Message)
            DebugLogWriteLine(strBuffer, ETrace.eBreif)

        Finally
        End Try

    End Sub

    Private Sub miExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miExit.Click

        ' The timer is stopped first so no auto scan starts during the close. Closing the default
        ' form then runs MDIForm1_Closed.
        Timer1.Enabled = False
        MDIForm1.DefInstance.Close()
    End Sub


    Private Sub miPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPrint.Click
        ' The dialog's scaling starts from gPrinterScale, which is 100 unless it has been changed.
        PrinterForm.DefInstance.udPrintScaling.Value = CInt(gPrinterScale)
        PrinterForm.DefInstance.ShowDialog()

    End Sub


    Private Sub miReadOverlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReadOverlay.Click
        Dim ScanType As Short

        ' 76 is the character code of "L".
        ScanType = 76
        SelectRoutine(ScanType, Nothing)
    End Sub

    Private Sub miAutoScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAutoScan.Click
        ' The menu check serves as the current auto scan state: checked turns scanning off,
        ' unchecked turns it on.
        If miAutoScan.Checked Then
            AutoScanOff()
            ' Once auto scanning stops, the chart is redrawn without the banner, with
            ' gMarkerToView set to -1.
            gMarkerToView = -1

            pbSpectraChart.Refresh()

        Else
            AutoScanOn()
        End If

    End Sub

    Private Sub btnAutoScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoScan.Click
        ' Same toggle as the menu item, for the panel button and digit key 9.
        If miAutoScan.Checked Then
            AutoScanOff()
            gMarkerToView = -1

            pbSpectraChart.Refresh()

        Else
            AutoScanOn()
        End If

    End Sub

    Private Sub miAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAbout.Click
        Aboutform.DefInstance.ShowDialog()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub miPDataDerivative_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPDataDerivative.Click
        ' Replaces slot 0 with the derivative of the current spectrum. On the first derivative,
        ' the data is first converted in place to reflectance or absorbance when that view is on.
        ' CalcDerivative then fills gDerivArray, and the result, with its wavelengths, becomes the
        ' only spectrum shown.
        Dim ptr, maxpts, startpts As Short

        Try

            ' Without valid spectra nothing is computed, but the chart is still refreshed.
            If gnValidSpectra Then
                ' CalcDerivative covers points 1 to NumPoints - 2, and the two end points are
                ' filled from their neighbours below. With 256 points, maxpts is 254.
                startpts = 1
                maxpts = CShort(gSpectra(gnSPCNum).NumPoints - 2)

                ' Only the first derivative converts the data. gDerivnumber is raised after each
                ' derivative, so repeated derivatives skip this step.
                If (gViewReflectanceOn And (gDerivnumber = 0)) Then

                    'CONVERT TO REFLECTANCE
                    If Not gViewAbsorbanceOn Then
                        For ptr = 0 To (gSpectra(gnSPCNum).NumPoints - 1)
                            ' Reflectance is data divided by reference, for example 500 / 1000 =
                            ' 0.5. A zero reference gives 1 instead of a division by zero. The
                            ' stored data for the slot is overwritten.
                            If gDataArray(gkRefSPCNum, ptr) Then
                                gDataArray(gnSPCNum, ptr) = gDataArray(gnSPCNum, ptr) / gDataArray(gkRefSPCNum, ptr)
                            Else
                                gDataArray(gnSPCNum, ptr) = 1
                            End If
                        Next ptr
                    Else
                        For ptr = 0 To (gSpectra(gnSPCNum).NumPoints - 1)
                            ' Absorbance divides the reference by the data. Zero data, or a ratio
                            ' of 0 or less, gives 0. For example, reference 1000 and data 500 give
                            ' a ratio of 2, which becomes about 0.301.
                            If gDataArray(gnSPCNum, ptr) Then
                                gDataArray(gnSPCNum, ptr) = gDataArray(gkRefSPCNum, ptr) / gDataArray(gnSPCNum, ptr)
                                If gDataArray(gnSPCNum, ptr) > 0 Then
                                    ' The base-10 log. Example: reference/data = 10 gives 1.
                                    gDataArray(gnSPCNum, ptr) = CSng(Math.Log10(gDataArray(gnSPCNum, ptr)))
                                Else
                                    gDataArray(gnSPCNum, ptr) = 0
                                End If

                            Else
                                gDataArray(gnSPCNum, ptr) = 0
                            End If

                        Next ptr
                    End If

                End If

                CalcDerivative(gnSPCNum, startpts, maxpts)
                ' The end points copy their neighbours. With 256 points, element 0 takes element 1
                ' and element 255 takes element 254.
                gDerivArray(0) = gDerivArray(1)
                gDerivArray(gSpectra(gnSPCNum).NumPoints - 1) = gDerivArray(gSpectra(gnSPCNum).NumPoints - 2)

                ' The derivative is copied into slot 0 along with the source slot's wavelengths
                ' and x range, so slot 0 can be drawn like any other spectrum.
                For ptr = 0 To (gSpectra(gnSPCNum).NumPoints - 1)
                    gDataArray(0, ptr) = gDerivArray(ptr)
                    gWaveArray(0, ptr) = gWaveArray(gnSPCNum, ptr)
                Next ptr
                gSpectra(0).NumPoints = gSpectra(gnSPCNum).NumPoints
                gSpectra(0).MinX = gSpectra(gnSPCNum).MinX
                gSpectra(0).MaxX = gSpectra(gnSPCNum).MaxX

                ' Slot 0 becomes the only spectrum. The views are reset to raw because any
                ' conversion is already in the data.
                gNumOverlays = 0
                gnSPCNum = 0
                gStartSPCNum = 0

                gnMainViewSpectraNumber = 0
                gMarkerToView = 0

                gstrMainViewXLabel = "Wavelength (nm)"

                gProcessing = -1
                gViewReflectanceOn = 0
                gViewAbsorbanceOn = 0
                SetRawReflectanceAbsorbanceUI()
                gMathOp = EUniSpecMath.eDeriv
                ' Counting derivatives makes the next one skip the conversion and work from the
                ' values now in slot 0.
                gDerivnumber += 1
                If gBeepOn Then gSoundPlayer.Play()
                gNumOverlays = 1

                ' With auto-save on, the result is saved the same way as an auto scan.
                If gAutoSaveOn Then SaveAutoScan()

            End If

            pbSpectraChart.Refresh()

        Catch ex As Exception
            ' Any failure is logged and shown, and the user is asked to retry.
            Dim strTemp As String
            strTemp = String.Format("{0} Error doing derivative of Scan. Please retry.", ex.Message)
            DebugLogWriteLine(strTemp, ETrace.eBreif)
            MsgBox(strTemp, MsgBoxStyle.Exclamation, "UniSpec")

        End Try

    End Sub

    Private Sub miPDataAverage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPDataAverage.Click
        Dim MultiFileMath As New MultiFileMathDlg
        Dim i As Integer

        ' Names from earlier averaging, if any, are listed in the dialog again.
        If Not IsNothing(gAverageNameArray) Then
            If gAverageNameArray.Length > 0 Then
                For i = 0 To gAverageNameArray.Length - 1
                    MultiFileMath.lbMFiles.Items.Add(gAverageNameArray(i))
                Next
            End If
        End If

        '/* set check box to remembered setting
        MultiFileMath.chkbxStdError.Checked = CBool(gShowStdError)


        ' On OK, gMarkerToView is set to 0. The chart is redrawn after either OK or cancel.
        If MultiFileMath.ShowDialog() = DialogResult.OK Then
            gMarkerToView = 0

        End If
        pbSpectraChart.Refresh()
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Five menu items share this handler and open the same dialog, which is not told which item
    ''' was chosen.
    ''' </summary>
    Private Sub miPDataAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miPDataAdd.Click, miPDataSubtract.Click, miPDataMultiply.Click, miPDataDevide.Click, miPDataTForm.Click
        Dim BiFileMath As New BiFileMathDlg
        If BiFileMath.ShowDialog() = DialogResult.OK Then
            gMarkerToView = 0
        End If
        pbSpectraChart.Refresh()

    End Sub

    Private Sub miViewCursor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewCursor.Click
        ' Turning the cursor off deactivates the marker and clears the mouse marker flag. Turning
        ' it on only sets gMarkerActive; the marker is then moved with the keys or the mouse.
        If gMarkerActive Then
            DeactivateMarker()
            gMouseMarkerActive = False
            miViewCursor.Checked = False
            btnCursor.Text = "Cursor Off (6)"


        Else

            gMarkerActive = True
            miViewCursor.Checked = True
            btnCursor.Text = "Cursor On (6)"


        End If
        gMarkerToView = -1

        pbSpectraChart.Refresh()
        Cursor.Current = Cursors.Default
        ' Focus goes back to the main form so that the arrow keys reach OnKeyDown and move the
        ' marker.
        MDIForm1.DefInstance.Focus()

    End Sub

    Private Sub btnCursor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCursor.Click
        If gMarkerActive Then
            ' Same toggle as miViewCursor_Click, for the panel button and digit key 6.
            DeactivateMarker()
            gMouseMarkerActive = False
            miViewCursor.Checked = False
            btnCursor.Text = "Cursor Off (6)"


        Else

            gMarkerActive = True
            miViewCursor.Checked = True
            btnCursor.Text = "Cursor On (6)"

        End If
        gMarkerToView = -1

        pbSpectraChart.Refresh()
        Cursor.Current = Cursors.Default
        MDIForm1.DefInstance.Focus()

    End Sub

    '/* VB.NET Conversion note - this function will trap shortcut keys that will not trap with the key press event.
    '/* Shortcut keys only work with the MDIForm - not with MDIChild form
    Protected Overrides Sub OnKeyDown(ByVal kea As System.Windows.Forms.KeyEventArgs)

        ' Only the arrow and paging keys are handled, and only while the marker is on; they move
        ' the marker on the spectrum in the main view. MyBase.OnKeyDown is not called, so no
        ' KeyDown event is raised for the form.
        Select Case kea.KeyCode
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                If gMarkerActive Then
                    MoveMarkerKey(CShort(gnMainViewSpectraNumber), kea.KeyCode)
                    pbSpectraChart.Refresh()

                End If
        End Select


    End Sub

    ''' <summary>
    ''' On the desktop framework the arrow and paging keys move the focus between the panel buttons
    ''' before any key down event; while the cursor is on they go to OnKeyDown, as on the device.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If gMarkerActive Then
            Select Case keyData
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    ' Returning True marks the key as handled, so the framework does not also move
                    ' focus to another button.
                    OnKeyDown(New KeyEventArgs(keyData))
                    Return True
            End Select
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    '/* * VB.NET Conversion note - changed to use key down event in order to trap the arrow keys
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Keys.D1 to Keys.D9 equal the character codes of "1" to "9", so Asc of the typed
        ' character matches them. Each digit runs the panel button whose label shows that number.
        Select Case Asc(e.KeyChar)

            Case Keys.D1
                btnPrefs_Click(Me, e)

            Case Keys.D2 'OK
                BtnScan_Click(Me, e)


            Case Keys.D3
                BtnOverlay_Click(Me, e)

            Case Keys.D4
                BtnDarkscan_Click(Me, e)

            Case Keys.D5
                BtnReference_Click(Me, e)


            Case Keys.D6 'MarkerForm
                btnCursor_Click(Me, e)

            Case Keys.D7
                btnToggleRawView_Click(Me, e)

            Case Keys.D8
                Shutter_Click(Me, e)

            Case Keys.D9
                btnAutoScan_Click(Me, e)

        End Select
    End Sub


    Private Sub ButtonPanel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ButtonPanel.KeyPress, btnNextScan.KeyPress, btnPrefs.KeyPress, btnToggleRawView.KeyPress, btnOverlayScan.KeyPress, btnCursor.KeyPress, btnReferenceScan.KeyPress, btnDarkScan.KeyPress, btnShutter.KeyPress, btnAutoScan.KeyPress
        ' Same digit mapping while a panel button has focus, with the control that got the key
        ' passed on as sender.
        Select Case Asc(e.KeyChar)

            Case Keys.D1
                btnPrefs_Click(sender, e)

            Case Keys.D2 'OK
                BtnScan_Click(sender, e)


            Case Keys.D3
                BtnOverlay_Click(sender, e)

            Case Keys.D4
                BtnDarkscan_Click(sender, e)

            Case Keys.D5
                BtnReference_Click(sender, e)


            Case Keys.D6 'MarkerForm
                btnCursor_Click(sender, e)

            Case Keys.D7
                btnToggleRawView_Click(sender, e)

            Case Keys.D8
                Shutter_Click(sender, e)

            Case Keys.D9
                btnAutoScan_Click(sender, e)

        End Select
    End Sub


    Private Sub SpectraChart_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub SpectraChart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A tap on the chart turns the cursor on and moves the marker to the tap's x position.
        gMouseMarkerActive = True
        gMarkerActive = True
        miViewCursor.Checked = True
        btnCursor.Text = "Cursor On (6)"


        MoveMarkerMouse(CShort(gnMainViewSpectraNumber), e.X)
        pbSpectraChart.Refresh()

        Cursor.Current = Cursors.Default
        MDIForm1.DefInstance.Focus()


    End Sub


    Private Sub miSaveAverage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveAverage.Click
        ' Each save passes a temp file name together with the writer opened for that name in
        ' MDIForm1_Load.
        SaveKineticData("~Average.Tmp", gswAve)

    End Sub

    Private Sub miSaveDeriv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveDeriv.Click
        SaveKineticData("~Deriv.Tmp", gswDeriv)

    End Sub
    Private Sub miSaveDiag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveDiag.Click
        SaveKineticData("~Diagnost.Tmp", gswDiag)

    End Sub

    Private Sub miSaveExper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveExper.Click
        SaveKineticData("~Exper.Tmp", gswExper)

    End Sub

    Private Sub miSaveIntegral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveIntegral.Click
        SaveKineticData("~Integ.Tmp", gswInteg)

    End Sub

    Private Sub miSaveNDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveNDI.Click
        SaveKineticData("~NormDif.Tmp", gswNormDif)

    End Sub

    Private Sub miSaveRatio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSaveRatio.Click
        SaveKineticData("~Ratio.Tmp", gswRatio)

    End Sub

    Private Sub miBandDefs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBandDefs.Click
        BandDefsForm.DefInstance.ShowDialog()
    End Sub


    Private Sub miKineticDefs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miKineticDefs.Click

        KineticDefsForm.DefInstance.ShowDialog()
        gMarkerToView = -1

        pbSpectraChart.Refresh()

    End Sub

    Private Sub miCalcAverage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcAverage.Click
        ' Each calculation option can be switched on only once its band is set, and a band value
        ' of 0 counts as not set. Switching an option off needs no check.
        If miCalcAverage.Checked Then
            miCalcAverage.Checked = False
        Else
            If gIndexVal.Average = 0 Then
                MsgBox("You must specify the band to average before using this option!", MsgBoxStyle.Exclamation, "UniSpec")
            Else
                miCalcAverage.Checked = True
            End If

        End If
    End Sub

    Private Sub miCalcDeriv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcDeriv.Click
        If miCalcDeriv.Checked Then
            miCalcDeriv.Checked = False
        Else
            If gIndexVal.Derivative = 0 Then
                MsgBox("You must specify the band before using this option!", MsgBoxStyle.Exclamation, "UniSpec")
            Else
                miCalcDeriv.Checked = True
            End If

        End If
    End Sub

    Private Sub miCalcDiag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcDiag.Click
        ' The diagnostic option needs no band, so it toggles freely.
        If miCalcDiag.Checked Then
            miCalcDiag.Checked = False
        Else
            miCalcDiag.Checked = True
        End If

    End Sub

    Private Sub miCalcExper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcExper.Click

        If miCalcExper.Checked Then
            miCalcExper.Checked = False
        Else

            ' At least one of the four bands must be nonzero.
            If gIndexVal.Band1 = 0 And gIndexVal.Band2 = 0 And gIndexVal.Band3 = 0 And gIndexVal.Band4 = 0 Then
                MsgBox("You must specify the bands before using this option!", MsgBoxStyle.Exclamation, "UniSpec")

            Else
                miCalcExper.Checked = True
            End If

        End If

    End Sub

    Private Sub miCalcIntegral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcIntegral.Click
        If miCalcIntegral.Checked Then
            miCalcIntegral.Checked = False
        Else
            If gIndexVal.Integral = 0 Then
                MsgBox("You must specify the band to integrate before using this option!", MsgBoxStyle.Exclamation, "UniSpec")
            Else
                miCalcIntegral.Checked = True
            End If
        End If
    End Sub

    Private Sub miCalcNDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcNDI.Click

        If miCalcNDI.Checked Then
            miCalcNDI.Checked = False
        Else
            ' At least one of the two bands must be nonzero.
            If gIndexVal.NormDiffX = 0 And gIndexVal.NormDiffY = 0 Then
                MsgBox("You must specify the bands before using this option!", MsgBoxStyle.Exclamation, "UniSpec")
            Else
                miCalcNDI.Checked = True
            End If
        End If

    End Sub

    Private Sub miCalcRatio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCalcRatio.Click

        If miCalcRatio.Checked Then
            miCalcRatio.Checked = False
        Else
            ' Both the numerator band and the denominator band must be nonzero.
            If gIndexVal.RatioNumerator = 0 Or gIndexVal.RatioDenominator = 0 Then
                MsgBox("You must specify the bands to ratio before using this option!", MsgBoxStyle.Exclamation, "UniSpec")
            Else
                miCalcRatio.Checked = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Unchecks all twelve view items and then checks the given one, so the View menu acts like a
    ''' set of radio buttons.
    ''' </summary>
    Private Sub CheckViewItem(ByRef aMI As MenuItem)
        miViewRaw.Checked = False
        miViewReflectance.Checked = False
        miViewAbsorbance.Checked = False
        miViewDark.Checked = False
        miViewReference.Checked = False
        miViewRatio.Checked = False
        miViewNDI.Checked = False
        miViewExper.Checked = False
        miViewDeriv.Checked = False
        miViewIntegral.Checked = False
        miViewAverage.Checked = False
        miViewDiag.Checked = False

        aMI.Checked = True

    End Sub

    ''' <summary>
    ''' Maps the two flags to the button text, the checked view item and gnMainViewModifier.
    ''' Reflectance off gives raw whatever the absorbance flag is; reflectance on gives absorbance
    ''' when that flag is on, and reflectance otherwise.
    ''' </summary>
    Public Sub SetRawReflectanceAbsorbanceUI()
        If gViewReflectanceOn = 0 Then
            'Not certain if btn should be set to raw or reflectance when absorbance is on
            btnToggleRawView.Text = "Raw Data On (7)"
            CheckViewItem(miViewRaw)
            gnMainViewModifier = EDisplayMode.eDisplayRaw
        Else
            btnToggleRawView.Text = "Raw Data Off (7)"
            If gViewAbsorbanceOn Then
                CheckViewItem(miViewAbsorbance)
                gnMainViewModifier = EDisplayMode.eDisplayAbsorbance
            Else
                CheckViewItem(miViewReflectance)
                gnMainViewModifier = EDisplayMode.eDisplayReflectance
            End If

        End If
    End Sub

    ''' <summary>
    ''' For kinetic views the slot becomes both the start slot and the viewed slot, with a time
    ''' axis. gMarkerToView points at the slot only during the synchronous Refresh and is set to -1
    ''' after it.
    ''' </summary>
    Private Sub miViewAverage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewAverage.Click

        CheckViewItem(miViewAverage)
        gMarkerToView = gkAverageSPCNum
        gStartSPCNum = gkAverageSPCNum
        gnMainViewSpectraNumber = gkAverageSPCNum
        gstrMainViewXLabel = "Time (s)"
        ' Setting gShowSpectra also ends the message-only display that DoSysParamDlg can turn on.
        gShowSpectra = True
        pbSpectraChart.Refresh()

        gMarkerToView = -1

    End Sub

    Private Sub miViewRatio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewRatio.Click

        ' Same pattern as miViewAverage_Click, for the ratio slot.
        CheckViewItem(miViewRatio)
        gMarkerToView = gkRatioSPCNum
        gStartSPCNum = gkRatioSPCNum
        gnMainViewSpectraNumber = gkRatioSPCNum
        gstrMainViewXLabel = "Time (s)"
        gShowSpectra = True
        pbSpectraChart.Refresh()
        gMarkerToView = -1
    End Sub

    Private Sub miViewNDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewNDI.Click
        ' Same pattern, for the gkNormDiffSPCNum slot.
        CheckViewItem(miViewNDI)
        gMarkerToView = gkNormDiffSPCNum
        gStartSPCNum = gkNormDiffSPCNum
        gnMainViewSpectraNumber = gkNormDiffSPCNum
        gstrMainViewXLabel = "Time (s)"
        gShowSpectra = True
        pbSpectraChart.Refresh()
        gMarkerToView = -1

    End Sub

    Private Sub miViewExper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewExper.Click
        ' Same pattern, for the experimental slot.
        CheckViewItem(miViewExper)
        gMarkerToView = gkExperimentalSPCNum
        gStartSPCNum = gkExperimentalSPCNum
        gnMainViewSpectraNumber = gkExperimentalSPCNum
        gstrMainViewXLabel = "Time (s)"
        gShowSpectra = True
        pbSpectraChart.Refresh()
        gMarkerToView = -1

    End Sub


    Private Sub miViewDeriv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewDeriv.Click

        ' Same pattern, for the derivative slot, which shares the time axis of the other kinetic
        ' views.
        CheckViewItem(miViewDeriv)
        gMarkerToView = gkDerivativeSPCNum
        gStartSPCNum = gkDerivativeSPCNum
        gnMainViewSpectraNumber = gkDerivativeSPCNum
        gstrMainViewXLabel = "Time (s)"
        gShowSpectra = True
        pbSpectraChart.Refresh()
        gMarkerToView = -1

    End Sub


    Private Sub miViewIntegral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewIntegral.Click
        ' Same pattern, for the integral slot.
        CheckViewItem(miViewIntegral)
        gMarkerToView = gkIntegralSPCNum
        gStartSPCNum = gkIntegralSPCNum
        gnMainViewSpectraNumber = gkIntegralSPCNum
        gstrMainViewXLabel = "Time (s)"
        gShowSpectra = True
        pbSpectraChart.Refresh()
        gMarkerToView = -1

    End Sub

    Private Sub miViewDiag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewDiag.Click
        ' Same pattern, for the diagnostics slot.
        CheckViewItem(miViewDiag)
        gMarkerToView = gkDiagnosticsSPCNum
        gStartSPCNum = gkDiagnosticsSPCNum
        gnMainViewSpectraNumber = gkDiagnosticsSPCNum
        gstrMainViewXLabel = "Time (s)"
        gShowSpectra = True
        pbSpectraChart.Refresh()
        gMarkerToView = -1

    End Sub

    ''' <summary>
    ''' Fills the system parameter dialog from the globals. On OK it reads back the coefficients,
    ''' port, beep and dark-correction settings, reconfigures the port if it changed, recalculates
    ''' the coefficients and writes the settings.
    ''' </summary>
    Private Sub DoSysParamDlg()

        Dim SysParamForm As New SysParamDlg
        Dim tempStr As String
        Dim strBuffer As String
        Dim strPortDigit As String

        '/* 20041018
        Dim i As Integer
        ' The old dark correction value is kept so that a change can be detected after the dialog.
        Dim tempDarkCorrection As Short = gDarkCorrectionOn

        Dim key As OpenNETCF.Win32.RegistryKey
        Dim key2 As OpenNETCF.Win32.RegistryKey
        Dim currentUserKey As OpenNETCF.Win32.RegistryKey = OpenNETCF.Win32.Registry.CurrentUser

        ' The registry keys are opened before the dialog and closed after it, whether the user
        ' chose OK or cancel.
        key = currentUserKey.OpenSubKey("ControlPanel", True)
        key2 = key.OpenSubKey("Volume", True)

        Cursor.Current = Cursors.WaitCursor

        With SysParamForm
            .tbCoefA.Text = CType(gCoeffA, String)
            .tbCoefB.Text = CType(gCoeffB, String)
            .tbCoefC.Text = CType(gCoeffC, String)

            Try

                tempStr = "COM1: external port"
                .cbxComPort.Items.Add(tempStr)
                tempStr = "COM2: integrated sensor"
                .cbxComPort.Items.Add(tempStr)
                tempStr = "COM3: debug port"
                .cbxComPort.Items.Add(tempStr)

                '///* added 1/6/04 list more ports
                If gMaxComPort > 0 And (gMaxComPort - 3) > 0 Then
                    For i = 4 To gMaxComPort
                        tempStr = "COM" & CStr(i) & ":"
                        .cbxComPort.Items.Add(tempStr)
                    Next
                End If
            Catch MyException As Exception
                strBuffer = String.Format("DoSysParamDlg: error showing ports. Err={0}", MyException.Message)
                DebugLogWriteLine(strBuffer, ETrace.eBreif)
            End Try

            ' The list order follows the port numbers, so index gnPort - 1 selects the current
            ' port, with COM1 at index 0.
            .cbxComPort.SelectedIndex = gnPort - 1
            .ckbxBeep.Checked = CBool(gBeepOn)
            .ckbxDarkCorrection.Checked = CBool(gDarkCorrectionOn)
        End With
        Cursor.Current = Cursors.Default

        If SysParamForm.ShowDialog = DialogResult.OK Then

            '/* get user entered coeff a b c
            Try

                '/* user might enter not numbers
                gCoeffA = Val(SysParamForm.tbCoefA.Text)

            Catch ex As Exception
                gCoeffA = 0
                DebugLogWriteLine("User set Coef A to nonnumber, using 0", ETrace.eBreif)

            End Try

            Try
                ' Val reads the leading number of the text and gives 0 when there is none; for
                ' example, "1.5x" gives 1.5.
                gCoeffB = Val(SysParamForm.tbCoefB.Text)
            Catch ex As Exception
                gCoeffB = 0
                DebugLogWriteLine("User set Coef B to nonnumber, using 0", ETrace.eBreif)

            End Try
            Try
                gCoeffC = Val(SysParamForm.tbCoefC.Text)
            Catch ex As Exception
                gCoeffC = 0
                DebugLogWriteLine("User set Coef C to nonnumber, using 0", ETrace.eBreif)

            End Try
            ' The digits run from index 3 to the colon; for example, "COM3: debug port" gives "3"
            ' and "COM12:" gives "12".
            tempStr = CType(SysParamForm.cbxComPort.SelectedItem, String)

            '/* only retrieve the port digits
            strPortDigit = tempStr.Substring(3, tempStr.IndexOf(":") - 3)
            Dim portNumber As Short

            Try

                ' CType raises an exception when the digits do not make a valid Short, and the
                ' catch below reports it.
                portNumber = CType(strPortDigit, Short)
                '/* check to see if user set to different com port
                If gnPort <> portNumber Then
                    gnPort = portNumber


                    ' The port is reconfigured only when its number changed.
                    SetDefCommParams(gnPort)

                End If

            Catch DoSysParamException As Exception
                strBuffer = String.Format("DoSysParamDlg: error setting com port {0}. Err={1}", gnPort, DoSysParamException.Message)
                DebugLogWriteLine(strBuffer, ETrace.eBreif)
                MsgBox("Error setting COM" & strPortDigit & ". Please power cycle UniSpec.", MsgBoxStyle.Critical, "UniSpec")

            End Try


            gBeepOn = CShort(SysParamForm.ckbxBeep.Checked)
            ' When beeping is on, a beep on OK confirms the setting.
            If gBeepOn Then gSoundPlayer.Play()
            gDarkCorrectionOn = CShort(SysParamForm.ckbxDarkCorrection.Checked)

            ' A change in dark correction hides the chart and shows gstrUserMsg until a view
            ' handler sets gShowSpectra again, because the data on screen was taken with the old
            ' setting.
            If Not (tempDarkCorrection = gDarkCorrectionOn) Then
                gShowSpectra = False
                gstrUserMsg = "Scan needed before change in dark correction applied"
                pbSpectraChart.Refresh()

            End If


            ' Coefficients are recalculated from the values just entered before the settings are
            ' written.
            UseZeissCoeffs()

            WriteIni()
        End If
        ' The keys are closed on OK and cancel alike.
        key2.Close()

        key.Close()

        Cursor.Current = Cursors.Default


    End Sub

    Private Sub miViewTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miViewTS.Click
        ' Toggles the check, then redraws the viewed slot with a time-axis label.
        If miViewTS.Checked Then
            miViewTS.Checked = False
        Else
            miViewTS.Checked = True
        End If


        gMarkerToView = CType(gnMainViewSpectraNumber, Short)


        gstrMainViewXLabel = "Time (s)"

        pbSpectraChart.Refresh()

    End Sub

    Private Sub miTopics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTopics.Click

        ' CreateProcess starts the help viewer with the help page as its argument, and the
        ' 129-byte buffer is passed as startup information.
        Dim startupInfo As Byte()
        Dim procInfo As ProcessInfo

        ReDim startupInfo(128)
        procInfo = New ProcessInfo

        Bitsy.CreateProcess("peghelp.exe", gstrAppPath & "\DalvoDorHelp.htm", IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, startupInfo, procInfo)
        ' Both returned handles are closed at once because the process is not waited on; the
        ' viewer keeps running.
        Bitsy.CloseHandle(procInfo.hProcess)
        Bitsy.CloseHandle(procInfo.hThread)

    End Sub

    Private Sub miBacklight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBacklight.Click

        ' Static keeps the saved timeout between clicks. Turning the light on restores this
        ' in-memory value, not the copy written to the registry.
        Static oldACTimeout As UInt32
        Dim key As OpenNETCF.Win32.RegistryKey
        Dim currentUserKey As OpenNETCF.Win32.RegistryKey = OpenNETCF.Win32.Registry.CurrentUser
        Dim hBlightevent As IntPtr


        key = currentUserKey.OpenSubKey("ControlPanel\Backlight", True)

        Try

            ' Turning off switches the light off, sets UseExt to 0, and moves ACTimeout (60 when
            ' missing) into OldACTimeout.
            If miBacklight.Checked Then
                '/* go to off state
                miBacklight.Checked = False
                Bitsy.SIOBackLightOFF()
                key.SetValue("UseExt", Convert.ToUInt32(0))
                oldACTimeout = CType(key.GetValue("ACTimeout", 60), UInt32)
                key.SetValue("OldACTimeout", oldACTimeout)
                key.DeleteValue("ACTimeout")

            Else
                'clear the event to allow for power management change
                miBacklight.Checked = True
                ' Turning on reverses this: ACTimeout is restored, OldACTimeout is removed and
                ' UseExt is set back to 1.
                Bitsy.SIOBackLightON()


                key.SetValue("ACTimeout", oldACTimeout)
                key.DeleteValue("OldACTimeout")
                key.SetValue("UseExt", Convert.ToUInt32(1))

            End If

            '/*
            '/* create a new PM event and then set it to allow the display policy to take effect
            '/*
            hBlightevent = Bitsy.CreateEvent(IntPtr.Zero, 0, -1, "BackLightChangeEvent")
            If Not IsNothing(hBlightevent) Then
                ' Set followed by Reset pulses the named event once, and the handle is closed
                ' right afterwards.
                OpenNETCF.Win32.Core.SetEvent(hBlightevent)
                OpenNETCF.Win32.Core.ResetEvent(hBlightevent)
                Bitsy.CloseHandle(hBlightevent)
            End If

        Catch ex As Exception
            DebugLogWriteLine("Backlight: error=" & ex.Message, ETrace.eBreif)
        Finally
            Try
                ' The key is closed in the Finally so it is released even when a registry call
                ' fails; a failure to close it is only logged.
                key.Close()

            Catch ex As Exception
                DebugLogWriteLine("Backlight: exception closing reg key", ETrace.eBreif)

            End Try


            Cursor.Current = Cursors.Default
        End Try

    End Sub

End Class
