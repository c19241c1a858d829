''' <summary>
''' Exercises the band and index definitions, the Calculate and kinetic View menus, erasing, the
''' button panel, the backlight and help, by clicking the main form's menu items and filling their
''' dialogs with queued answers. DefineBands sets two bands through the band dialog, and StepFile
''' writes data that steps down between them, so each index has a value that can be worked out by
''' hand. Bands, index flags and the INI file persist between tests. Tests that switch an index on
''' therefore switch it off again in a Finally block, and one test writes zero bands back.
''' </summary>
Public Class IndexTests

    Public Sub New()
        EnsureStarted()
    End Sub

    Private Shared Function Menu() As MDIForm1
        Return MDIForm1.DefInstance
    End Function

    ' Two bands, 500-600 nm and 700-800 nm, over data of 200 below 650 nm and 100 above.
    Private Shared Function StepFile() As String
        Return Spu.Write("step.spu", Function(i) If(gInstrumentWavelengths(i) < 650, 200, 100), Function(i) 1000)
    End Function

    Private Shared Sub DefineBands()
        Answer(Fill(Of BandDefsForm)(Sub(d)
                                         d.tbNumBands.Text = "2"
                                         ' Selecting a list entry chooses which band the start and
                                         ' end boxes edit, so each pair of boxes is set after its
                                         ' selection.
                                         d.lbxBands.SelectedIndex = 0
                                         d.tbBandStart.Text = "500"
                                         d.tbBandEnd.Text = "600"
                                         d.lbxBands.SelectedIndex = 1
                                         d.tbBandStart.Text = "700"
                                         d.tbBandEnd.Text = "800"
                                     End Sub))
        Run(Sub() Menu().miBandDefs.PerformClick())
    End Sub

    <Fact>
    Public Sub BandDefinitionsAreKeptInTheIniAndReadAtTheNextStart()
        DefineBands()
        ' Each band is written to the INI as its own start line and end line.
        For Each line As String In {"Number Of Bands=2", "Band Start 1=500", "Band End 1=600", "Band Start 2=700", "Band End 2=800"}
            Assert.Contains(line, Ini)
        Next
        ' After a restart the bands come back from the INI; gBandStartArray is zero-based, so
        ' element 1 is band 2.
        ExitAndStart()
        Run(Sub()
                Assert.Equal(2, gIndexVal.NumBands)
                Assert.Equal(700, gBandStartArray(1))
            End Sub)
        ' Setting zero bands leaves an INI with no bands for later starts.
        Answer(Fill(Of BandDefsForm)(Sub(d) d.tbNumBands.Text = "0"))
        Run(Sub() Menu().miBandDefs.PerformClick())
        Assert.Contains("Number Of Bands=0", Ini)
    End Sub

    <Fact>
    Public Sub KineticDefinitionsDriveTheIndexCalculation()
        DefineBands()
        ' The definitions set the ratio of band 1 over band 2, the normalised difference of bands
        ' 1 and 2, and an expression over bands 1, 2, 2 and 2 with the chosen operators. They also
        ' set the average of band 1, and each index is taken as an average over its band.
        Answer(Fill(Of KineticDefsForm)(Sub(d)
                                            d.tbNumerator.Text = "1"
                                            d.tbDenominator.Text = "2"
                                            d.rbRatioAverage.Checked = True
                                            d.tbBandX.Text = "1"
                                            d.tbBandY.Text = "2"
                                            d.rbNormDiffAverage.Checked = True
                                            d.tbBand1.Text = "1"
                                            d.tbBand2.Text = "2"
                                            d.tbBand3.Text = "2"
                                            d.tbBand4.Text = "2"
                                            d.lbOp1.SelectedIndex = 1
                                            d.lbOp2.SelectedIndex = 3
                                            d.lbOp3.SelectedIndex = 0
                                            d.rbExperAverage.Checked = True
                                            d.tbAverage.Text = "1"
                                            d.btnKinDefOK.PerformClick()
                                        End Sub, DialogResult.None))
        Run(Sub() Menu().miKineticDefs.PerformClick())
        ' The kinetic definitions are written to the INI as well.
        Assert.Contains("Ratio Numerator=1", Ini)
        Run(Sub()
                ' Checking the Calculate items turns each index on for the next read.
                For Each item As MenuItem In {Menu().miCalcRatio, Menu().miCalcNDI, Menu().miCalcExper, Menu().miCalcAverage}
                    item.Checked = True
                Next
            End Sub)
        Answer(FileName(StepFile()))
        Run(Sub()
                Menu().miReadData.PerformClick()
                ' Band 1 averages 200 and band 2 averages 100, so the ratio is 2 and the
                ' normalised difference is 100/300 = 1/3. The expression gives (band1 −
                ' band2)/(band3 + band4) = 100/200 = 0.5, so operator indexes 1, 3 and 0 act here
                ' as minus, divide and plus.
                Assert.Equal(2, gIndexVal.Ratio)
                Assert.Equal(1 / 3, gIndexVal.NormDiff, 5)
                Assert.Equal((200 - 100) / (100 + 100), gIndexVal.Experimental, 5)
                Assert.Equal(200, gIndexVal.AverageResult)
            End Sub)
        ' Integral over a band from halfway between samples 249 and 250 to sample 254, where the
        ' data is 100: the last sample counts half.
        Run(Sub()
                gBandStartArray(0) = (gWaveArray(0, 249) + gWaveArray(0, 250)) / 2
                gBandEndArray(0) = gWaveArray(0, 254)
                ' Only band 1 is integrated. Counting per sample, samples 250 to 253 give 4 × 100
                ' = 400 and sample 254 adds half of 100, about 450.
                gIndexVal.Integral = 1
                Menu().miCalcIntegral.Checked = True
            End Sub)
        Answer(FileName(StepFile()))
        Run(Sub()
                Menu().miReadData.PerformClick()
                ' The integral is switched off again so that later reads skip it.
                Menu().miCalcIntegral.Checked = False
                Assert.InRange(gIndexVal.IntegralResult, 445, 455)
            End Sub)
    End Sub

    <Fact>
    Public Sub CalculateRefusesIndicesWithoutBandsAndOtherwiseTurnsThemOn()
        ' Each Calculate item, paired with the refusal it shows when no bands are defined.
        Dim refusals As New Dictionary(Of String, String) From {
            {"miCalcRatio", "You must specify the bands to ratio before using this option!"},
            {"miCalcNDI", "You must specify the bands before using this option!"},
            {"miCalcExper", "You must specify the bands before using this option!"},
            {"miCalcDeriv", "You must specify the band before using this option!"},
            {"miCalcIntegral", "You must specify the band to integrate before using this option!"},
            {"miCalcAverage", "You must specify the band to average before using this option!"}}
        ' Menu items are reached by name through the non-public instance properties of MDIForm1.
        Dim item = Function(name As String) CType(GetType(MDIForm1).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Menu()), MenuItem)
        Run(Sub()
                For Each name As String In refusals.Keys
                    item(name).Checked = False
                Next
                ' An empty IndexType clears every band choice, so each item is refused.
                gIndexVal = New IndexType
            End Sub)
        For Each refusal As KeyValuePair(Of String, String) In refusals
            Assert.Equal({refusal.Value}, DialogsOf(Sub() item(refusal.Key).PerformClick()))
            ' A refused item stays unchecked.
            Run(Sub() Assert.False(item(refusal.Key).Checked))
        Next
        Run(Sub()
                ' With these fields set every item accepts. Each one, and the diagnostics item
                ' too, toggles on with one click and off with the next, ending unchecked.
                gIndexVal = New IndexType With {.RatioNumerator = 1, .RatioDenominator = 2, .NormDiffX = 1, .Band1 = 1, .Derivative = 1, .Integral = 1, .Average = 1}
                For Each name As String In refusals.Keys.Concat({"miCalcDiag"})
                    item(name).PerformClick()
                    Assert.True(item(name).Checked, name)
                    item(name).PerformClick()
                    Assert.False(item(name).Checked, name)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub KineticViewsShowEachIndexOverTime()
        DefineBands()
        Run(Sub()
                gIndexVal.RatioNumerator = 1
                gIndexVal.RatioDenominator = 2
                Menu().miCalcRatio.Checked = True
                Menu().miCalcDiag.Checked = True
                ' After the reset, the two scans give the ratio chart two points. Manual scaling
                ' for entry 1 of the scale arrays sets the top of that chart to 3.
                gIndexReset = -1
                gAutoScaleOnArray(1) = 0
                gManScaleMinYArray(1) = 1
                gManScaleMaxYArray(1) = 3
            End Sub)
        Try
            Key("2"c)
            Key("2"c)
            Run(Sub()
                    Menu().miViewRatio.PerformClick()
                    ' The ratio chart is slot 10 and diagnostics is slot 16; point 1 of slot 16
                    ' holds the voltage that is also stored as the diagnostics index.
                    Assert.Equal(10, gnMainViewSpectraNumber)
                    Assert.Equal(2, gSpectra(10).NumPoints)
                    Assert.Equal(3, gSpectra(10).GridMaxY)
                    Menu().miViewDiag.PerformClick()
                    Assert.Equal(16, gnMainViewSpectraNumber)
                    Assert.Equal(gVoltage, gDataArray(16, 1))
                    Assert.Equal(gVoltage, gIndexVal.Diagnostics)
                    For Each view As MenuItem In {Menu().miViewNDI, Menu().miViewExper, Menu().miViewDeriv, Menu().miViewIntegral, Menu().miViewAverage}
                        view.PerformClick()
                        Assert.True(view.Checked)
                    Next
                    ' Each of the other views checks its own item; after the loop the average
                    ' chart, slot 15, is in view.
                    Assert.Equal(15, gnMainViewSpectraNumber)
                    ' Each click flips the check mark on miViewTS.
                    Dim labels As Boolean = Menu().miViewTS.Checked
                    Menu().miViewTS.PerformClick()
                    Assert.NotEqual(labels, Menu().miViewTS.Checked)
                End Sub)
        Finally
            ' Ratio and diagnostics are switched off and auto-scaling back on, whatever the
            ' outcome.
            Run(Sub()
                    Menu().miCalcRatio.Checked = False
                    Menu().miCalcDiag.Checked = False
                    gAutoScaleOnArray(1) = -1
                End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub IndicesSaveCopiesTheKineticFileAndStartsItAfresh()
        Run(Sub()
                Menu().miCalcDiag.Checked = True
                ' The diagnostics writer is flushed so the kinetic file on disk holds what has
                ' been written so far.
                gswDiag.Flush()
            End Sub)
        Dim kinetic As String = Path.Combine(AppDir, "~Diagnost.Tmp")
        Dim saved As String = Path.Combine(RunDir, "diag")
        Try
            Key("2"c)
            ' Saving a scan with diagnostics on records the data file's name in the kinetic file,
            ' which Indices - Save then copies to diag.dat.
            Answer(FileName(Path.Combine(RunDir, "withindex")))
            Run(Sub() Menu().miSaveData.PerformClick())
            Answer(FileName(saved))
            Run(Sub() Menu().miSaveDiag.PerformClick())
        Finally
            Run(Sub() Menu().miCalcDiag.Checked = False)
        End Try
        Assert.Contains("withindex.spu", File.ReadAllText(saved & ".dat"))
        ' The copy leaves the kinetic file emptied, so a second save is refused.
        Assert.Equal(0, New FileInfo(kinetic).Length)
        Assert.Equal({"No data to save. " & AppDir & "\~Diagnost.Tmp does not exist or is empty."}, DialogsOf(Sub() Menu().miSaveDiag.PerformClick()))
    End Sub

    <Fact>
    Public Sub EraseClearsTheCharts()
        ' The Erase item sits on the main menu bar itself, not inside a submenu.
        Assert.Contains(Menu().ClearMenu, Menu().MainMenu1.MenuItems.Cast(Of MenuItem)())
        ' Erasing twice checks that the form can be shown and confirmed again after it has been
        ' hidden.
        For round As Integer = 1 To 2
            Key("2"c)
            Run(Sub()
                    Menu().ClearMenu.PerformClick()
                    Assert.True(ERASEFORM.DefInstance.Visible)
                    ' Command1 confirms the erase: the count of valid spectra drops to zero and
                    ' slot 0 is emptied.
                    ERASEFORM.DefInstance.Command1.PerformClick()
                    Assert.Equal(0, gnValidSpectra)
                    Assert.Equal(0, gSpectra(0).NumPoints)
                End Sub)
        Next
        ' Y pressed while a button of the form has the focus.
        Key("2"c)
        Run(Sub()
                Menu().ClearMenu.PerformClick()
                Dim button As Button = ERASEFORM.DefInstance.Command2
                ' &H102 is the Windows character message; a y typed while Command2 has the focus
                ' confirms the erase and also closes the form.
                GetType(Control).GetMethod("ProcessKeyMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {Message.Create(button.Handle, &H102, New IntPtr(AscW("y"c)), IntPtr.Zero)})
                Assert.False(ERASEFORM.DefInstance.Visible)
                Assert.Equal(0, gSpectra(0).NumPoints)
            End Sub)
    End Sub

    <Fact>
    Public Sub ControlsHideTheButtonsAndKeyOneOpensThePreferences()
        Run(Sub()
                Menu().miViewControls.PerformClick()
                ' The controls item shows and hides the button panel on alternate clicks.
                Assert.False(Menu().ButtonPanel.Visible)
                Menu().miViewControls.PerformClick()
                Assert.True(Menu().ButtonPanel.Visible)
            End Sub)
        ' The 1 key opens the Measurement Preferences dialog, which is answered with Cancel.
        Answer(Press(DialogResult.Cancel))
        Assert.Equal({"Measurement Preferences"}, DialogsOf(Sub() Key("1"c)))
    End Sub

    <Fact>
    Public Sub BacklightSwitchesAndKeepsTheTimeoutInTheRegistry()
        Const Backlight As String = "ControlPanel\Backlight"
        ' A known AC timeout of 45, for the test to see saved and restored.
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Backlight)
            key.SetValue("ACTimeout", 45)
        End Using
        Dim value = Function(name As String)
                        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Backlight)
                            Return key.GetValue(name)
                        End Using
                    End Function
        Run(Sub()
                Menu().miBacklight.Checked = True
                ' Starting from checked, a click switches the backlight off: UseExt becomes 0 and
                ' the timeout moves from ACTimeout to OldACTimeout.
                Menu().miBacklight.PerformClick()
            End Sub)
        Assert.Equal(0, CInt(value("UseExt")))
        Assert.Equal(45, CInt(value("OldACTimeout")))
        Assert.Null(value("ACTimeout"))
        ' A second click turns the backlight back on, moving 45 back to ACTimeout and setting
        ' UseExt to 1.
        Run(Sub() Menu().miBacklight.PerformClick())
        Assert.Equal(1, CInt(value("UseExt")))
        Assert.Equal(45, CInt(value("ACTimeout")))
        Assert.Null(value("OldACTimeout"))
        Run(Sub() Assert.True(Menu().miBacklight.Checked))
    End Sub

    <Fact>
    Public Sub HelpTopicsOpensTheHelpPageInTheViewerAndAboutShowsTheProgram()
        Dim viewer As String = Path.Combine(RunDir, "viewer")
        Directory.CreateDirectory(viewer)
        ' A shell script named peghelp.exe that writes the arguments it receives to a file.
        File.WriteAllText(Path.Combine(viewer, "peghelp.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > " & Path.Combine(RunDir, "help-page") & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(viewer, "peghelp.exe")).WaitForExit()
        ' The script's folder goes first on PATH, so this script is the viewer that gets started.
        Environment.SetEnvironmentVariable("PATH", viewer & ":" & Environment.GetEnvironmentVariable("PATH"))
        Run(Sub() Menu().miTopics.PerformClick())
        Dim page As String = Path.Combine(AppDir, "DalvoDorHelp.htm")
        ' The viewer runs as its own process, so the test waits for the file to appear, with 5 as
        ' the limit given to WaitFor.
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(RunDir, "help-page")), 5))
        ' The viewer is given the full path of the help page, which must exist and mention the
        ' preferences dialog.
        Assert.Equal(page, File.ReadAllText(Path.Combine(RunDir, "help-page")).Trim())
        Assert.Contains("Measurement Preferences", File.ReadAllText(page))
        ' About shows a single dialog titled with the program's name.
        Assert.Equal({"About UniSpecSC_NETCF"}, DialogsOf(Sub() Menu().miAbout.PerformClick()))
    End Sub

End Class
