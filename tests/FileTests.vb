''' <summary>
''' Drives the main window's file, processing and view menus through PerformClick and checks the
''' globals, charts and files they leave behind. Dialog answers are queued with Answer before the
''' click that opens the dialog. DialogsOf collects the texts of the messages and forms an action
''' shows, so a test can assert on refusals without anyone pressing a button. The globals and the
''' main form outlive each test, so settings a test switches on, such as auto-save or the reference
''' file, are put back in a Finally block. Spu.Write writes input files into RunDir; its two
''' functions give the data count and the reference count for each pixel index.
''' </summary>
Public Class FileTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so calling EnsureStarted in the constructor gives
    ''' every test a running application with its main form.
    ''' </summary>
    Public Sub New()
        EnsureStarted()
    End Sub

    ''' <summary>
    ''' Non-public instance members, needed to reach Control.OnMouseDown, which is protected.
    ''' </summary>
    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    Private Shared Function Menu() As MDIForm1
        Return MDIForm1.DefInstance
    End Function

    <Fact>
    Public Sub SaveDataWritesTheSpectrumInView()
        ' The 2 key takes a scan for the save to write; the saved file has ten header lines before
        ' one row per pixel, 256 rows in all.
        Key("2"c)
        Dim name As String = Path.Combine(RunDir, "saved")
        Answer(FileName(name))
        Run(Sub() Menu().miSaveData.PerformClick())
        Dim rows() As String = File.ReadAllLines(name & ".spu").Skip(10).ToArray()
        Assert.Equal(256, rows.Length)
        ' Each row starts with the wavelength to one decimal and then the count, each followed by
        ' a space and a tab; row 140 is checked against slot 0 of the wave and data arrays.
        Run(Sub() Assert.StartsWith(String.Format("{0:0.0} " & vbTab & "{1} " & vbTab, gWaveArray(0, 140), gDataArray(0, 140)), rows(140)))
    End Sub

    <Fact>
    Public Sub SaveDataRefusesAnEmptySlotAndTheIndexCharts()
        ' With an index chart in view, saving is refused and the message points to the Indices
        ' menu instead.
        Assert.Equal({"Please use 'Indices - Save' menu to save index data."}, DialogsOf(Sub()
                                                                                        Menu().miViewRatio.PerformClick()
                                                                                        Menu().miSaveData.PerformClick()
                                                                                    End Sub))
        Assert.Equal({"No data to save. Please do a scan or read a data file before saving."}, DialogsOf(Sub()
                                                                                                             ' Clearing the charts and returning to the raw view
                                                                                                             ' leaves slot 0 empty, so there is nothing to save.
                                                                                                             ClearCharts()
                                                                                                             Menu().miViewRaw.PerformClick()
                                                                                                             Menu().miSaveData.PerformClick()
                                                                                                         End Sub))
    End Sub

    <Fact>
    Public Sub AutoSaveNamesFilesByPrefixAndFiveDigitsInTheDefaultFolder()
        ' The folder is new, so the only files in it at the end are the two auto-saves.
        Dim folder As String = Path.Combine(RunDir, "auto")
        Directory.CreateDirectory(folder)
        Dim indices As IndexType
        Run(Sub()
                ' With bands defined, the elapsed time of the first scan after a reset goes
                ' through the index calculation before the save.
                indices = gIndexVal
                gIndexVal.NumBands = 2
                ' In these globals -1 stands for true; with no user-supplied name, file names come
                ' from the prefix and the index.
                gAutoSaveOn = -1
                gUserSuppliedName = 0
                gAutoSaveNamePrefix = "field"
                ' The index starts at 0 and the expected names show it is raised before each save:
                ' two scans give 00001 and 00002, padded to five digits.
                gAutoSaveIndex = 0
                gstrDefaultDataPath = folder
                gIndexReset = -1
            End Sub)
        Try
            Key("2"c)
            Key("2"c)
        Finally
            ' Auto-save is switched off and the index values are put back even when a scan fails,
            ' so later tests write no files and see no bands.
            Run(Sub()
                    gAutoSaveOn = 0
                    gIndexVal = indices
                End Sub)
        End Try
        Assert.Equal({"field00001.spu", "field00002.spu"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub ReadDataShowsTheFileInSlotZero()
        ' The data is 1000 + i against a flat reference of 2000, so pixel 10 reads 1010 against
        ' 2000.
        Dim file As String = Spu.Write("read.spu", Function(i) 1000 + i, Function(i) 2000)
        Answer(FileName(file))
        Run(Sub()
                Menu().miReadData.PerformClick()
                Assert.True(gShowSpectra)
                Assert.Equal(0, gnMainViewSpectraNumber)
                Assert.Equal(256, gSpectra(0).NumPoints)
                Assert.Equal(1010, gDataArray(0, 10))
                Assert.Equal(2000, gRefArray(0, 10))
                ' The wavelengths read back match the instrument's to one decimal place.
                Assert.Equal(gInstrumentWavelengths(10), gWaveArray(0, 10), 1)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReadingAFileWithoutDataOrAMissingOneSaysSo()
        ' The reader finds no data in a file written with the trailing 0, so nothing is shown and
        ' the message is left in gstrUserMsg.
        Answer(FileName(Spu.Write("empty.spu", Function(i) 0, Function(i) 0, 0)))
        Run(Sub()
                Menu().miReadData.PerformClick()
                Assert.False(gShowSpectra)
                Assert.Equal("No data found in file.", gstrUserMsg)
                ' With the reference file on and a path that does not exist, the 5 key reports the
                ' missing file by its full path.
                gReferenceFileOn = -1
                gstrReferenceFileName = Path.Combine(RunDir, "missing.spu")
            End Sub)
        Try
            Assert.Equal({"File not found. " & Path.Combine(RunDir, "missing.spu")}, DialogsOf(Sub() Key("5"c)))
        Finally
            ' The reference file is switched off again whatever the outcome, so later scans do not
            ' look for it.
            Run(Sub() gReferenceFileOn = 0)
        End Try
    End Sub

    <Fact>
    Public Sub ReadAndOverlayLoadsTheNextOverlaySlot()
        ' With a scan already in slot 0, the overlay goes to the next slot, 1. That makes two
        ' overlays and moves the view to the new one.
        Key("2"c)
        Answer(FileName(Spu.Write("overlay.spu", Function(i) 7, Function(i) 9)))
        Run(Sub()
                Menu().miReadOverlay.PerformClick()
                Assert.Equal(1, gnSPCNum)
                Assert.Equal(2, gNumOverlays)
                Assert.Equal(7, gDataArray(1, 10))
                Assert.Equal(1, gnMainViewSpectraNumber)
            End Sub)
    End Sub

    ''' <summary>Fills in the file maths dialog with two raw files and presses the operation.</summary>
    Private Shared Function RawFiles(ByVal file1 As String, ByVal file2 As String, ByVal operation As Func(Of BiFileMathDlg, Button)) As Func(Of Form, DialogResult)
        ' Both files are marked raw, so their counts combine as they are, unlike the reflectance
        ' and reference choices used later.
        Return Fill(Of BiFileMathDlg)(Sub(d)
                                          d.tbFile1.Text = file1
                                          d.tbFile2.Text = file2
                                          d.rbFile1Raw.Checked = True
                                          d.rbFile2Raw.Checked = True
                                          operation(d).PerformClick()
                                      End Sub, DialogResult.None)
    End Function

    <Fact>
    Public Sub FileMathCombinesTwoFilesByTheirTypes()
        Dim file1 As String = Spu.Write("one.spu", Function(i) 100, Function(i) 1000)
        Dim file2 As String = Spu.Write("two.spu", Function(i) 50 + i, Function(i) 500)
        ' Adding the raw files at pixel 10 gives 100 + (50 + 10) = 160; the result is marked raw
        ' and processing is flagged on.
        Answer(RawFiles(file1, file2, Function(d) d.btnMath2Add))
        Run(Sub()
                Menu().miPDataAdd.PerformClick()
                Assert.Equal(160, gDataArray(0, 10))
                Assert.Equal(-1, gProcessing)
                Assert.Equal(EUniSpecMath.eAdd, gMathOp)
                Assert.Equal(CShort(eProcessingType.eRawData), gSpectra(eSPC.Integral).SpectraType)
            End Sub)
        ' Only the type buttons change; the expected value shows that the dialog keeps both file
        ' names from the first round.
        Answer(Fill(Of BiFileMathDlg)(Sub(d)
                                          d.rbFile1Reflectance.Checked = True
                                          d.rbFile2Reflectance.Checked = True
                                          d.btnMath2Devide.PerformClick()
                                      End Sub, DialogResult.None))
        Run(Sub()
                Menu().miPDataDevide.PerformClick()
                ' As reflectance, file 1 is 100/1000 = 0.1 and file 2 at pixel 10 is 60/500 =
                ' 0.12, so their quotient is about 0.8333 and the result is marked as reflectance.
                Assert.Equal(0.1 / (60 / 500), gDataArray(0, 10), 4)
                Assert.Equal(EUniSpecMath.eDivide, gMathOp)
                Assert.Equal(CShort(eProcessingType.eReflec), gSpectra(eSPC.Integral).SpectraType)
            End Sub)
        ' File 1 now names a file that is not there, and the dialog answers Cancel after the
        ' refusal.
        Answer(Fill(Of BiFileMathDlg)(Sub(d)
                                          d.tbFile1.Text = Path.Combine(RunDir, "none.spu")
                                          d.btnMath2Subtract.PerformClick()
                                      End Sub, DialogResult.Cancel))
        ' The refusal is the second text recorded, after the one for the dialog that was filled
        ' in.
        Assert.Equal("File1 does not exist. Please reselect.", DialogsOf(Sub() Menu().miPDataSubtract.PerformClick())(1))
    End Sub

    <Fact>
    Public Sub TransformTakesABAndCThenCombinesTheFiles()
        Dim file1 As String = Spu.Write("t1.spu", Function(i) 100, Function(i) 1000)
        Dim file2 As String = Spu.Write("t2.spu", Function(i) 60, Function(i) 1000)
        ' A transform answers two dialogs in turn: first the file maths dialog, then the dialog
        ' for factors A, B and C.
        Answer(RawFiles(file1, file2, Function(d) d.btnMath2Trans),
               Fill(Of TransDlgForm)(Sub(d)
                                         d.ABox.Text = "2"
                                         d.BBox.Text = "3"
                                         d.CBox.Text = "1"
                                         d.btnTransDlgOk.PerformClick()
                                     End Sub, DialogResult.None))
        Run(Sub()
                Menu().miPDataTForm.PerformClick()
                ' The result is A × file 1 + B × file 2 + C at pixel 10: 2 × 100 + 3 × 60 + 1 =
                ' 381.
                Assert.Equal(2 * 100 + 3 * 60 + 1, gDataArray(0, 10))
                Assert.Equal(EUniSpecMath.eTransform, gMathOp)
            End Sub)
        ' A reference file 1 enters by its reference column, a reflectance file 2 as a ratio.
        Answer(Fill(Of BiFileMathDlg)(Sub(d)
                                          d.rbFile1Reference.Checked = True
                                          d.rbFile2Reflectance.Checked = True
                                          d.btnMath2Trans.PerformClick()
                                      End Sub, DialogResult.None),
               Fill(Of TransDlgForm)(Sub(d) d.btnTransDlgOk.PerformClick(), DialogResult.None))
        Run(Sub()
                Menu().miPDataTForm.PerformClick()
                ' The factors dialog is only confirmed, so A, B and C keep 2, 3 and 1 from before:
                ' 2 × 1000 + 3 × (60/1000) + 1 = 2001.18.
                Assert.Equal(2 * 1000 + 3 * 60 / 1000 + 1, gDataArray(0, 10), 3)
            End Sub)
        ' A factor that is not a number is refused when its box is left.
        Dim refused As List(Of Boolean) = Nothing
        ' Both dialogs end with Cancel, so no maths runs; only the checks made on leaving each box
        ' matter here.
        Answer(Fill(Of BiFileMathDlg)(Sub(d) d.btnMath2Trans.PerformClick(), DialogResult.Cancel),
               Fill(Of TransDlgForm)(Sub(d) refused = RefusedNonNumbers(d, d.ABox, d.BBox, d.CBox), DialogResult.Cancel))
        Dim shown As List(Of String) = DialogsOf(Sub() Menu().miPDataTForm.PerformClick())
        ' Skipping the first two recorded texts leaves exactly the three refusals, in box order.
        Assert.Equal({"Factor A must be a number.", "Factor B must be a number.", "Factor C must be a number."}, shown.Skip(2))
        Assert.Equal({True, True, True}, refused)
    End Sub

    <Fact>
    Public Sub AverageFilesWithStandardErrorGivesTheMeanAndItsSpread()
        Dim file1 As String = Spu.Write("m1.spu", Function(i) 100, Function(i) 1000)
        Dim file2 As String = Spu.Write("m2.spu", Function(i) 60, Function(i) 500)
        ' The two files are averaged as ratios, 100/1000 = 0.10 and 60/500 = 0.12.
        Answer(Fill(Of MultiFileMathDlg)(Sub(d)
                                             d.lbMFiles.Items.Add(file1)
                                             d.lbMFiles.Items.Add(file2)
                                             d.chkbxStdError.Checked = True
                                             d.btnMFileOk.PerformClick()
                                         End Sub, DialogResult.None))
        Run(Sub()
                Menu().miPDataAverage.PerformClick()
                Dim spread As Double = Math.Sqrt(2) * 0.01
                ' The mean, 0.11, goes to slot 2, and the mean plus and minus the spread go to
                ' slots 0 and 1. The spread √2 × 0.01 ≈ 0.0141 equals the sample standard
                ' deviation of 0.10 and 0.12.
                Assert.Equal(0.11, gDataArray(2, 10), 4)
                Assert.Equal(0.11 + spread, gDataArray(0, 10), 4)
                Assert.Equal(0.11 - spread, gDataArray(1, 10), 4)
                Assert.Equal(EUniSpecMath.eAverage, gMathOp)
                Assert.Equal(3, gNumOverlays)
                ' The spread curves hold ratios too, so the reflectance view shows them as they are.
                Menu().btnToggleRawView.PerformClick()
                Assert.Equal(0.11 + spread, gSpectra(0).MaxY, 4)
                ' The test switches back to the raw view so that later tests start in it.
                Menu().miViewRaw.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub DerivativeOfScanGoesToSlotZero()
        ' The data is twice the wavelength, so the first derivative is 2 per nanometre; it is
        ' checked at pixel 100, away from the ends.
        Answer(FileName(Spu.Write("slope.spu", Function(i) 2 * gInstrumentWavelengths(i), Function(i) 1000)))
        Run(Sub()
                Menu().miReadData.PerformClick()
                Menu().miPDataDerivative.PerformClick()
                Assert.Equal(2, gDataArray(0, 100), 1)
                Assert.Equal(EUniSpecMath.eDeriv, gMathOp)
                Assert.Equal(1, gDerivnumber)
            End Sub)
    End Sub

    <Fact>
    Public Sub RawReflectanceAndAbsorbanceViewTheSpectrumAgainstTheReference()
        ' The data is half the reference everywhere, giving reflectance 0.5 and absorbance log10(1
        ' / 0.5) = log10 2 ≈ 0.301.
        Answer(FileName(Spu.Write("half.spu", Function(i) 500, Function(i) 1000)))
        Run(Sub()
                Menu().miReadData.PerformClick()
                Menu().btnToggleRawView.PerformClick()
                Assert.Equal(0.5, gSpectra(0).MaxY, 4)
                Assert.Equal(EDisplayMode.eDisplayReflectance, gnMainViewModifier)
                Menu().miViewAbsorbance.PerformClick()
                Assert.Equal(Math.Log10(2), gSpectra(0).MaxY, 4)
                Menu().miViewRaw.PerformClick()
                Assert.Equal(500, gSpectra(0).MaxY)
                ' The dark spectrum lives in slot 8 and the reference spectrum in slot 9.
                Menu().miViewDark.PerformClick()
                Assert.Equal(8, gnMainViewSpectraNumber)
                Menu().miViewReference.PerformClick()
                Assert.Equal(9, gnMainViewSpectraNumber)
                Assert.Equal(1000, gDataArray(9, 10))
            End Sub)
    End Sub

    <Fact>
    Public Sub CursorFollowsTheTapAndTheArrowAndPagingKeys()
        ' The data equals the pixel index. The 6 key turns the cursor on, and pressing it again in
        ' the Finally block turns it off.
        Answer(FileName(Spu.Write("cursor.spu", Function(i) i, Function(i) 1000)))
        Run(Sub() Menu().miReadData.PerformClick())
        Key("6"c)
        Try
            Run(Sub()
                    Assert.Equal("Cursor On (6)", Menu().btnCursor.Text)
                    ' This is the horizontal middle of the plot grid, which lands on pixel 127 or
                    ' 128 of 256 depending on rounding.
                    Dim middle As Integer = (gSpectra(0).LeftGridPos + gSpectra(0).RightGridPos) \ 2
                    ' OnMouseDown is protected, so it is invoked through reflection with a left
                    ' tap at that x.
                    GetType(Control).GetMethod("OnMouseDown", Hidden).Invoke(pbSpectraChart, {New MouseEventArgs(MouseButtons.Left, 1, middle, 100, 0)})
                    Assert.InRange(gSpectra(0).DatPoint, 127, 128)
                    Dim tapped As Integer = gSpectra(0).DatPoint
                    ' Keys pressed while a panel button has the focus.
                    For Each k As Keys In {Keys.Right, Keys.PageDown, Keys.Left}
                        ' &H100 is the Windows key-down message, with the key code as its wParam.
                        ' Right moves one point on and Left one back, so the net move of 20 comes
                        ' from PageDown.
                        Menu().btnPrefs.PreProcessMessage(Message.Create(Menu().btnPrefs.Handle, &H100, New IntPtr(k), IntPtr.Zero))
                    Next
                    Assert.Equal(tapped + 20, gSpectra(0).DatPoint)
                End Sub)
        Finally
            Key("6"c)
        End Try
        ' With the cursor off again, no marker is active.
        Run(Sub() Assert.Equal(0, gMarkerActive))
    End Sub

End Class
