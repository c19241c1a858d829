<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    Public Sub New()
        ' Shares the single first start, so StartupDialogs always describe the start without
        ' Unispec.ini, whichever class runs first.
        EnsureStarted()
    End Sub

    <Fact>
    Public Sub StartShowsTheWelcomeAndOpensTheLogAndKineticFilesBesideTheExecutable()
        ' The message is captured right after the first start; it is empty if spectra were already
        ' shown.
        Assert.Equal("Welcome to UniSpec...ready for DataScan", StartupMessage)
        Run(Sub() Assert.True(MDIForm1.DefInstance.Visible))
        For Each name As String In {"debuglog.txt", "~Ratio.Tmp", "~NormDif.Tmp", "~Exper.Tmp", "~Deriv.Tmp", "~Integ.Tmp", "~Average.Tmp", "~Diagnost.Tmp"}
            Assert.True(File.Exists(Path.Combine(AppDir, name)), name)
        Next
    End Sub

    <Fact>
    Public Sub SecondStartWhileTheFirstRunsSaysSoAndExits()
        ' With this named event already held, Main is expected to behave as a second instance.
        Dim firstInstance As IntPtr = Bitsy.CreateEvent(IntPtr.Zero, 0, 0, "PelreZoUniSpec")
        Try
            Dim form As MDIForm1 = MDIForm1.DefInstance
            Assert.Equal({"UniSpec is already running. Please use TaskBar to activate."}, DialogsOf(Sub() MDIForm1.Main()))
            ' The running form is still the same object, so the second Main left it in place.
            Assert.Same(form, MDIForm1.DefInstance)
        Finally
            ' The handle is closed even on failure, so later restarts are not taken as second
            ' instances.
            Bitsy.CloseHandle(firstInstance)
        End Try
    End Sub

    <Fact>
    Public Sub FirstRunWithoutIniShowsTheCoefficientNoticeThenSystemParameters()
        Assert.Equal(2, StartupDialogs.Count)
        Assert.StartsWith("Before accurate wavelengths can be displayed", StartupDialogs(0))
        Assert.Equal("System Parameters", StartupDialogs(1))
    End Sub

    <Fact>
    Public Sub SystemParametersSetCoefficientsPortBeepAndDarkCorrection()
        Dim port As Object = SerialPort
        ' The checkbox is set opposite to the current state, so dark correction always changes and
        ' the message below appears.
        Dim darkCorrection As Short = gDarkCorrectionOn
        Answer(Fill(Of SysParamDlg)(Sub(d)
                                        d.tbCoefA.Text = "300"
                                        d.tbCoefB.Text = "3"
                                        d.tbCoefC.Text = "-0.0002"
                                        ' Combo index 2 gives port 3, as the port checks below
                                        ' show.
                                        d.cbxComPort.SelectedIndex = 2
                                        d.ckbxBeep.Checked = False
                                        d.ckbxDarkCorrection.Checked = darkCorrection = 0
                                    End Sub))
        Run(Sub() MDIForm1.DefInstance.miInstrumentParams.PerformClick())
        ' Index 255 uses 256: 300 + 768 - 13.1072 = 1054.8928.
        Assert.Equal(300 + 3 * 256 - 0.0002 * 256 * 256, gInstrumentWavelengths(255), 3)
        Assert.Equal(3, gnPort)
        ' Changing the port replaces the serial port object.
        Assert.NotSame(port, SerialPort)
        Assert.Equal(0, gBeepOn)
        Assert.Equal("Scan needed before change in dark correction applied", gstrUserMsg)
        Assert.Contains("Cal Coeff B=3", Ini)
        Assert.Contains("Serialport=3", Ini)

        Answer(Fill(Of SysParamDlg)(Sub(d)
                                        d.cbxComPort.SelectedIndex = 1
                                        ' Flips dark correction back and returns to port 2.
                                        d.ckbxDarkCorrection.Checked = darkCorrection <> 0
                                    End Sub))
        Run(Sub() MDIForm1.DefInstance.miInstrumentParams.PerformClick())
        Assert.Equal(2, gnPort)

        ' A coefficient that is not a number is refused when its box is left.
        Dim refused As List(Of Boolean) = Nothing
        ' Cancel leaves the settings as they were while the three boxes are tested.
        Answer(Fill(Of SysParamDlg)(Sub(d) refused = RefusedNonNumbers(d, d.tbCoefA, d.tbCoefB, d.tbCoefC), DialogResult.Cancel))
        Assert.Equal({"System Parameters", "Coefficient A must be a number.", "Coefficient B must be a number.", "Coefficient C must be a number."},
                     DialogsOf(Sub() MDIForm1.DefInstance.miInstrumentParams.PerformClick()))
        Assert.Equal({True, True, True}, refused)
    End Sub

    <Fact>
    Public Sub ResetDetectorDrivesTheGpioLineLowThenHigh()
        Dim line As String = Path.Combine(RunDir, "GPI5")
        File.WriteAllBytes(line, {})
        ' GPI5 points at an empty file, so the bytes written to the line can be read back.
        Environment.SetEnvironmentVariable("GPI5", line)
        Answer(Fill(Of SysParamDlg)(Sub(d) d.btnResetDetector.PerformClick(), DialogResult.Cancel))
        Run(Sub() MDIForm1.DefInstance.miInstrumentParams.PerformClick())
        ' Reset writes 0 and then 1.
        Assert.Equal({CByte(0), CByte(1)}, File.ReadAllBytes(line))
    End Sub

    <Fact>
    Public Sub ExitWritesTheIniThatTheNextStartReadsWithoutNotice()
        Run(Sub() gAutoScanDelay = 7)
        Dim restart As List(Of String) = ExitAndStart()
        Assert.Contains("Auto Scan Delay=7", Ini)
        ' The Unispec.ini written on exit exists, so the restart opens no dialogs.
        Assert.Empty(restart)
        Assert.Equal(7, gAutoScanDelay)
    End Sub

End Class
