''' <summary>
''' Drives the program's scan features through key presses and menu and button clicks on the main
''' window, then checks its global arrays and flags on the UI thread. Each expected value at pixel
''' 140 is built from the dark level plus a light term that grows with integration time and
''' intensity. All tests share one running program. A test that changes scan parameters, dark
''' correction, reference use or the serial port therefore puts them back in a Finally block. The
''' private helpers wrap the sequences that several tests repeat.
''' </summary>
Public Class ScanTests

    Public Sub New()
        ' EnsureStarted starts the program only once, so every test in this class finds the
        ' program already running from the first start.
        EnsureStarted()
    End Sub

    ' The stand-in's peak is at pixel 140, over a dark level of 128 counts there.
    Private Const Peak As Integer = 140
    Private Const DarkAtPeak As Single = 128

    ''' <summary>
    ''' Reads the current globals, so the expected value follows whatever settings are in force: at
    ''' integration 300 and intensity 0 it is 300 * 8 * 1 = 2400.
    ''' </summary>
    Private Shared Function LightAtPeak() As Single
        Return CSng(gIntegTime * 8 * (1 + gIntensity / 1023))
    End Function

    Private Shared Sub SetScanParameters(ByVal integration As Integer, ByVal averages As Integer, ByVal intensity As Integer)
        ' The requested values only take effect through SetRequestedScanParams, so the assignments
        ' and the call run together in one UI-thread call.
        Run(Sub()
                gReqIntTime = integration
                gReqNumtoa = averages
                gReqIntens = intensity
                SetRequestedScanParams()
            End Sub)
    End Sub

    ''' <summary>Runs the action with COM2 on another pseudo-terminal, then goes back to the spectrometer.</summary>
    Private Shared Sub OnPort(ByVal device As String, ByVal action As Action)
        ' COM2 is set before SetDefCommParams(2) so that reopening port 2 picks up the new device.
        ' The Finally block restores the path and reopens the port, so a failed assertion cannot
        ' leave later tests on the other device.
        Environment.SetEnvironmentVariable("COM2", device)
        Try
            Run(Sub() SetDefCommParams(2))
            action()
        Finally
            Environment.SetEnvironmentVariable("COM2", Com2)
            Run(Sub() SetDefCommParams(2))
        End Try
    End Sub

    ''' <summary>
    ''' Key 8 closes the shutter, 4 takes the dark scan, and 8 opens the shutter again so the next
    ''' scan sees light.
    ''' </summary>
    Private Shared Sub DarkScanWithShutterClosed()
        Key("8"c)
        Key("4"c)
        Key("8"c)
    End Sub

    <Fact>
    Public Sub DataScanShowsTheSpectrumOverTheCoefficientWavelengths()
        Key("2"c)
        Run(Sub()
                Assert.True(gShowSpectra)
                Assert.Equal(0, gnMainViewSpectraNumber)
                Assert.Equal(256, gSpectra(0).NumPoints)
                ' Index 199 is checked against the polynomial at 200, so index i uses i + 1.
                Assert.Equal(gCoeffA + gCoeffB * 200 + gCoeffC * 200 * 200, gWaveArray(0, 199), 2)
                Assert.Equal(DarkAtPeak + LightAtPeak(), gDataArray(0, Peak))
                ' Zeroing the peak first proves that Next Scan really rewrote slot 0.
                gDataArray(0, Peak) = 0
                MDIForm1.DefInstance.miNextScan.PerformClick()
                Assert.Equal(DarkAtPeak + LightAtPeak(), gDataArray(0, Peak))
            End Sub)
    End Sub

    <Fact>
    Public Sub DarkCorrectionSubtractsTheDarkScan()
        DarkScanWithShutterClosed()
        ' The flag uses -1 for on and 0 for off.
        Run(Sub() gDarkCorrectionOn = -1)
        Try
            Key("2"c)
            ' With correction on, the 128 dark counts are removed and only the light term remains,
            ' e.g. 2400.
            Run(Sub() Assert.Equal(LightAtPeak(), gDataArray(0, Peak)))
        Finally
            Run(Sub() gDarkCorrectionOn = 0)
        End Try
    End Sub

    <Fact>
    Public Sub SaturatedSpectrumWarns()
        ' The light term alone becomes 20000 * 8 = 160000 counts, which the program must report as
        ' saturating.
        SetScanParameters(20000, 1, 0)
        Try
            Assert.Contains("Signal is saturating. Reduce integration time or light intensity", DialogsOf(Sub() Key("2"c)))
        Finally
            SetScanParameters(300, 1, 0)
        End Try
    End Sub

    <Fact>
    Public Sub LowBatteryWarnsAtMostTwice()
        ' This device reports 6.0 V, below the 6.2 V named in the warning, on every scan.
        OnPort(Spectrometer("LowBattery", "6.0"),
               Sub()
                   Dim shown As List(Of String) = DialogsOf(Sub()
                                                                For scan As Integer = 1 To 3
                                                                    MDIForm1.DefInstance.btnNextScan.PerformClick()
                                                                Next
                                                            End Sub)
                   ' Three scans but exactly two matching warnings; the match includes the
                   ' carriage return after "Warning:".
                   Assert.Equal(2, shown.Where(Function(m) m = "Warning:" & vbCr & "Battery voltage below 6.2v. Recharging needed soon.").Count())
                   Run(Sub() Assert.Equal(6.0, gVoltage, 1))
               End Sub)
    End Sub

    <Fact>
    Public Sub OverlayScansFillSlotsZeroToSevenThenOverwriteTheOldest()
        ' Key 2 fills slot 0, then seven overlay scans (key 3) fill slots 1 through 7.
        Key("2"c)
        For scan As Integer = 1 To 7
            Key("3"c)
        Next
        Run(Sub()
                Assert.Equal(7, gnSPCNum)
                ' Slot 0 is still the oldest after seven overlays.
                Assert.Equal(0, gStartSPCNum)
                Assert.Equal(DarkAtPeak + LightAtPeak(), gDataArray(7, Peak))
                ' Zeroing slot 0 shows that the eighth overlay rewrites it; the oldest then moves
                ' to slot 1.
                gDataArray(0, Peak) = 0
                MDIForm1.DefInstance.btnOverlayScan.PerformClick()
                Assert.Equal(0, gnSPCNum)
                Assert.Equal(1, gStartSPCNum)
                Assert.Equal(DarkAtPeak + LightAtPeak(), gDataArray(0, Peak))
            End Sub)
    End Sub

    <Fact>
    Public Sub DarkScanFillsSlotEightAndShowsIt()
        DarkScanWithShutterClosed()
        Run(Sub()
                Assert.Equal(8, gnSPCNum)
                Assert.Equal(eSPC.DarkCurrent, gnMainViewSpectraNumber)
                ' With the shutter closed, the dark slot holds the dark level alone.
                Assert.Equal(DarkAtPeak, gDataArray(8, Peak))
                Assert.True(MDIForm1.DefInstance.miViewDark.Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReferenceScanIsDarkCorrectedAndRescaledAgainstTheReferenceFile()
        DarkScanWithShutterClosed()
        Run(Sub() gDarkCorrectionOn = -1)
        Try
            ' Key 5 takes the reference scan into slot 9, with the dark level already subtracted.
            Key("5"c)
            Run(Sub()
                    Assert.Equal(9, gnSPCNum)
                    Assert.Equal(9, gnMainViewSpectraNumber)
                    Assert.Equal(LightAtPeak(), gDataArray(9, Peak))
                End Sub)
            ' Data column 1000 everywhere except 0 at index 10; reference column 800.
            Dim file As String = Spu.Write("reference.spu", Function(i) If(i = 10, 0, 1000), Function(i) 800)
            Run(Sub()
                    gReferenceFileOn = -1
                    gstrReferenceFileName = file
                    MDIForm1.DefInstance.btnReferenceScan.PerformClick()
                    ' The slot is rescaled by reference over data: 2400 / 1000 * 800 = 1920 at the
                    ' default settings.
                    Assert.Equal(LightAtPeak() / 1000 * 800, gDataArray(9, Peak), 1)
                    ' At index 10, where the file's data column is 0, the result is expected to be
                    ' 0.
                    Assert.Equal(0, gDataArray(9, 10))
                End Sub)
        Finally
            Run(Sub()
                    gDarkCorrectionOn = 0
                    gReferenceFileOn = 0
                End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub AutoScanRepeatsDataScansWithTheScanDelayUntilPressedAgain()
        Dim times As New List(Of Single)
        Run(Sub()
                ' A delay of 4 between scans; times will hold each distinct elapsed-time reading.
                gAutoScanDelay = 4
                gElapsedTime = -1
            End Sub)
        Key("9"c)
        Try
            Run(Sub()
                    Assert.True(MDIForm1.DefInstance.Timer1.Enabled)
                    Assert.Equal("AutoScan On (9)", MDIForm1.DefInstance.btnAutoScan.Text)
                End Sub)
            ' Polls on the UI thread every 20 ms, appending each new reading, until three distinct
            ' ones are seen or 12 seconds pass.
            Assert.True(WaitFor(Function()
                                    If times.Count = 0 OrElse times.Last() <> gElapsedTime Then times.Add(gElapsedTime)
                                    Return times.Count = 3
                                End Function, 12))
            ' The last two readings must lie 4 apart, compared to zero decimal places.
            Assert.Equal(4, times(2) - times(1), 0)
        Finally
            ' Pressing 9 again stops auto scanning even when an assertion failed, so Timer1 does
            ' not keep scanning into later tests.
            Key("9"c)
        End Try
        Run(Sub() Assert.False(MDIForm1.DefInstance.Timer1.Enabled))
    End Sub

    <Fact>
    Public Sub ShutterClosedGivesTheDarkLevel()
        Key("8"c)
        Try
            Run(Sub() Assert.Equal("Shutter Closed (8)", MDIForm1.DefInstance.btnShutter.Text))
            Key("2"c)
            Run(Sub() Assert.Equal(DarkAtPeak, gDataArray(0, Peak)))
        Finally
            ' Reopens the shutter through the menu item, so the next scan sees light again.
            Run(Sub() MDIForm1.DefInstance.miShutter.PerformClick())
        End Try
        Run(Sub()
                Assert.False(MDIForm1.DefInstance.miShutter.Checked)
                MDIForm1.DefInstance.btnNextScan.PerformClick()
                Assert.Equal(DarkAtPeak + LightAtPeak(), gDataArray(0, Peak))
            End Sub)
    End Sub

    <Fact>
    Public Sub MeasurementPreferencesAreClampedSentAndKept()
        Dim folder As String = Path.Combine(RunDir, "prefs")
        Directory.CreateDirectory(folder)
        Answer(Fill(Of MeasurePrefsDlg)(Sub(d)
                                            d.udIntegrationTime.Value = 200
                                            d.udScansToAverage.Value = 30
                                            d.udIntensity.Value = 5
                                            d.udScanDelay.Value = 9
                                            d.cbxView.SelectedIndex = 1
                                            d.cbxYScaleType.SelectedIndex = 1
                                            d.tbMinY.Text = "0.5"
                                            d.tbMaxY.Text = "2"
                                            d.tbFilePrefix.Text = "field"
                                            d.udDefaultDirectory.Text = Path.Combine(folder, "Default.spu")
                                            d.tbRCF.Text = Path.Combine(folder, "white.spu")
                                        End Sub))
        Run(Sub() MDIForm1.DefInstance.btnPrefs.PerformClick())
        Try
            Run(Sub()
                    ' The dialog's 200, 30 and 5 arrive as 2000, 20 and 0.
                    Assert.Equal(2000, gIntegTime)
                    Assert.Equal(20, gNumToAverage)
                    Assert.Equal(0, gIntensity)
                End Sub)
            Key("2"c)
            Run(Sub() Assert.Equal(DarkAtPeak + LightAtPeak(), gDataArray(0, Peak)))
            ' The Default Path entry holds only the folder of the file name that was typed.
            For Each line As String In {"Integration Time=2000", "Number to Average=20", "Auto Scan Delay=9", "Auto Save Name=field",
                                        "Min Grid Value=0 .5 0 0 0 0 0 0", "Default Path=" & folder, "Reference File Name=" & Path.Combine(folder, "white.spu")}
                Assert.Contains(line, Ini)
            Next
            ' With Y scale type index 1, auto scale is off only in the second of the eight
            ' entries.
            Assert.Contains("Auto Scale On=-1 0 -1 -1 -1 -1 -1 -1", Ini)
        Finally
            SetScanParameters(300, 1, 0)
        End Try
    End Sub

    <Fact>
    Public Sub AutoSetIntegrationAimsTheSignalRangeAt45000()
        ' The auto integration button is pressed inside the dialog, which is then closed with OK.
        Answer(Fill(Of MeasurePrefsDlg)(Sub(d) d.btnAutoIntegration.PerformClick()))
        Assert.Contains("Integration procedure complete.", DialogsOf(Sub() MDIForm1.DefInstance.miMeasurePrefs.PerformClick()))
        Try
            Key("2"c)
            Run(Sub()
                    ' Peak minus pixel 0 must land between 40000 and 45000.
                    Dim range As Single = gDataArray(0, Peak) - gDataArray(0, 0)
                    Assert.InRange(range, 40000, 45000)
                End Sub)
        Finally
            SetScanParameters(300, 1, 0)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutSpectrometerTheScanEndsInTheProgramsMessage()
        ' No battery value is given, so nothing answers on this device and the scan times out.
        OnPort(Spectrometer("Silent"),
               Sub()
                   Assert.StartsWith("Warning:" & vbCr & "Error during scan.", DialogsOf(Sub() Key("2"c)).Single())
                   Run(Sub()
                           Assert.False(gShowSpectra)
                           Assert.Equal("Timeout waiting for scan data...", gstrUserMsg)
                       End Sub)
               End Sub)
        ' After OnPort restores COM2, a data scan succeeds again.
        Key("2"c)
        Run(Sub() Assert.True(gShowSpectra))
    End Sub

    <Fact>
    Public Sub ExitWithTheSourceOnTurnsItOff()
        SetScanParameters(300, 1, 500)
        Key("2"c)
        ' The expected value is 128 + 2400 * (1 + 500 / 1023), about 3701.
        Run(Sub() Assert.Equal(DarkAtPeak + 300 * 8 * (1 + 500 / 1023), gDataArray(0, Peak), 0))
        ExitAndStart()
        Key("2"c)
        ' After the restart the intensity term is gone: 128 + 2400 = 2528, while integration 300
        ' carries over.
        Run(Sub() Assert.Equal(DarkAtPeak + 300 * 8, gDataArray(0, Peak)))
    End Sub

End Class
