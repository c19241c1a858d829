Partial Class MDIForm1
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuSetup As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents miNextScan As System.Windows.Forms.MenuItem
    Public WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents miDarkScan As System.Windows.Forms.MenuItem
    Public WithEvents ClearMenu As System.Windows.Forms.MenuItem
    Friend WithEvents miAutoScan As System.Windows.Forms.MenuItem
    Friend WithEvents MenuView As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents miTopics As System.Windows.Forms.MenuItem
    Friend WithEvents miAbout As System.Windows.Forms.MenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents MenuIndicies As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveKinetics As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents miReadData As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveData As System.Windows.Forms.MenuItem
    Friend WithEvents miPrint As System.Windows.Forms.MenuItem
    Friend WithEvents miExit As System.Windows.Forms.MenuItem
    Friend WithEvents miInstrumentParams As System.Windows.Forms.MenuItem
    Friend WithEvents miReferenceScan As System.Windows.Forms.MenuItem
    Friend WithEvents miOverlayScan As System.Windows.Forms.MenuItem
    Friend WithEvents miKineticDefs As System.Windows.Forms.MenuItem
    Friend WithEvents miMeasurePrefs As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents miReadOverlay As System.Windows.Forms.MenuItem
    Friend WithEvents miViewRaw As System.Windows.Forms.MenuItem
    Friend WithEvents miViewReflectance As System.Windows.Forms.MenuItem
    Friend WithEvents miViewAbsorbance As System.Windows.Forms.MenuItem
    Friend WithEvents miViewDark As System.Windows.Forms.MenuItem
    Friend WithEvents miViewReference As System.Windows.Forms.MenuItem
    Friend WithEvents miViewKinetics As System.Windows.Forms.MenuItem
    Friend WithEvents miViewRatio As System.Windows.Forms.MenuItem
    Friend WithEvents miViewNDI As System.Windows.Forms.MenuItem
    Friend WithEvents miViewExper As System.Windows.Forms.MenuItem
    Friend WithEvents miViewDeriv As System.Windows.Forms.MenuItem
    Friend WithEvents miPData As System.Windows.Forms.MenuItem
    Friend WithEvents miBacklight As System.Windows.Forms.MenuItem
    Friend WithEvents btnPrefs As System.Windows.Forms.Button
    Friend WithEvents miViewIntegral As System.Windows.Forms.MenuItem
    Friend WithEvents miViewAverage As System.Windows.Forms.MenuItem
    Friend WithEvents miViewDiag As System.Windows.Forms.MenuItem
    Friend WithEvents miViewControls As System.Windows.Forms.MenuItem
    Friend WithEvents miViewCursor As System.Windows.Forms.MenuItem
    Public WithEvents btnToggleRawView As System.Windows.Forms.Button
    Friend WithEvents miViewTS As System.Windows.Forms.MenuItem
    Public WithEvents btnOverlayScan As System.Windows.Forms.Button
    Public WithEvents btnCursor As System.Windows.Forms.Button
    Public WithEvents btnReferenceScan As System.Windows.Forms.Button
    Public WithEvents btnDarkScan As System.Windows.Forms.Button
    Public WithEvents btnShutter As System.Windows.Forms.Button
    Public WithEvents btnNextScan As System.Windows.Forms.Button
    Friend WithEvents miShutter As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents btnAutoScan As System.Windows.Forms.Button
    Friend WithEvents miPDataDerivative As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents miPDataAdd As System.Windows.Forms.MenuItem
    Friend WithEvents miPDataSubtract As System.Windows.Forms.MenuItem
    Friend WithEvents miPDataMultiply As System.Windows.Forms.MenuItem
    Friend WithEvents miPDataDevide As System.Windows.Forms.MenuItem
    Friend WithEvents miPDataAverage As System.Windows.Forms.MenuItem
    Friend WithEvents miPDataTForm As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcKinetics As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveRatio As System.Windows.Forms.MenuItem
    Friend WithEvents MenuScans As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveNDI As System.Windows.Forms.MenuItem
    Friend WithEvents miBandDefs As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveExper As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveDeriv As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveIntegral As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveAverage As System.Windows.Forms.MenuItem
    Friend WithEvents miSaveDiag As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcRatio As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcNDI As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcExper As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcDeriv As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcIntegral As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcAverage As System.Windows.Forms.MenuItem
    Friend WithEvents miCalcDiag As System.Windows.Forms.MenuItem

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MDIForm1))
        Me.ButtonPanel = New System.Windows.Forms.Panel
        Me.btnPrefs = New System.Windows.Forms.Button
        Me.btnNextScan = New System.Windows.Forms.Button
        Me.btnOverlayScan = New System.Windows.Forms.Button
        Me.btnDarkScan = New System.Windows.Forms.Button
        Me.btnReferenceScan = New System.Windows.Forms.Button
        Me.btnCursor = New System.Windows.Forms.Button
        Me.btnToggleRawView = New System.Windows.Forms.Button
        Me.btnShutter = New System.Windows.Forms.Button
        Me.btnAutoScan = New System.Windows.Forms.Button
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.miReadData = New System.Windows.Forms.MenuItem
        Me.miReadOverlay = New System.Windows.Forms.MenuItem
        Me.miSaveData = New System.Windows.Forms.MenuItem
        Me.miPData = New System.Windows.Forms.MenuItem
        Me.miPDataAdd = New System.Windows.Forms.MenuItem
        Me.miPDataSubtract = New System.Windows.Forms.MenuItem
        Me.miPDataMultiply = New System.Windows.Forms.MenuItem
        Me.miPDataDevide = New System.Windows.Forms.MenuItem
        Me.miPDataTForm = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.miPDataAverage = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.miPDataDerivative = New System.Windows.Forms.MenuItem
        Me.miPrint = New System.Windows.Forms.MenuItem
        Me.miExit = New System.Windows.Forms.MenuItem
        Me.MenuScans = New System.Windows.Forms.MenuItem
        Me.miNextScan = New System.Windows.Forms.MenuItem
        Me.miOverlayScan = New System.Windows.Forms.MenuItem
        Me.miDarkScan = New System.Windows.Forms.MenuItem
        Me.miReferenceScan = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.miShutter = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.miAutoScan = New System.Windows.Forms.MenuItem
        Me.MenuView = New System.Windows.Forms.MenuItem
        Me.miViewRaw = New System.Windows.Forms.MenuItem
        Me.miViewReflectance = New System.Windows.Forms.MenuItem
        Me.miViewAbsorbance = New System.Windows.Forms.MenuItem
        Me.miViewDark = New System.Windows.Forms.MenuItem
        Me.miViewReference = New System.Windows.Forms.MenuItem
        Me.miViewKinetics = New System.Windows.Forms.MenuItem
        Me.miViewRatio = New System.Windows.Forms.MenuItem
        Me.miViewNDI = New System.Windows.Forms.MenuItem
        Me.miViewExper = New System.Windows.Forms.MenuItem
        Me.miViewDeriv = New System.Windows.Forms.MenuItem
        Me.miViewIntegral = New System.Windows.Forms.MenuItem
        Me.miViewAverage = New System.Windows.Forms.MenuItem
        Me.miViewDiag = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.miViewTS = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.miViewControls = New System.Windows.Forms.MenuItem
        Me.miViewCursor = New System.Windows.Forms.MenuItem
        Me.miBacklight = New System.Windows.Forms.MenuItem
        Me.MenuIndicies = New System.Windows.Forms.MenuItem
        Me.miBandDefs = New System.Windows.Forms.MenuItem
        Me.miKineticDefs = New System.Windows.Forms.MenuItem
        Me.miCalcKinetics = New System.Windows.Forms.MenuItem
        Me.miCalcRatio = New System.Windows.Forms.MenuItem
        Me.miCalcNDI = New System.Windows.Forms.MenuItem
        Me.miCalcExper = New System.Windows.Forms.MenuItem
        Me.miCalcDeriv = New System.Windows.Forms.MenuItem
        Me.miCalcIntegral = New System.Windows.Forms.MenuItem
        Me.miCalcAverage = New System.Windows.Forms.MenuItem
        Me.miCalcDiag = New System.Windows.Forms.MenuItem
        Me.miSaveKinetics = New System.Windows.Forms.MenuItem
        Me.miSaveRatio = New System.Windows.Forms.MenuItem
        Me.miSaveNDI = New System.Windows.Forms.MenuItem
        Me.miSaveExper = New System.Windows.Forms.MenuItem
        Me.miSaveDeriv = New System.Windows.Forms.MenuItem
        Me.miSaveIntegral = New System.Windows.Forms.MenuItem
        Me.miSaveAverage = New System.Windows.Forms.MenuItem
        Me.miSaveDiag = New System.Windows.Forms.MenuItem
        Me.MenuSetup = New System.Windows.Forms.MenuItem
        Me.miInstrumentParams = New System.Windows.Forms.MenuItem
        Me.miMeasurePrefs = New System.Windows.Forms.MenuItem
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.miTopics = New System.Windows.Forms.MenuItem
        Me.miAbout = New System.Windows.Forms.MenuItem
        Me.ClearMenu = New System.Windows.Forms.MenuItem
        Me.Timer1 = New System.Windows.Forms.Timer
        '
        'ButtonPanel
        '
        Me.ButtonPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPanel.Controls.Add(Me.btnPrefs)
        Me.ButtonPanel.Controls.Add(Me.btnNextScan)
        Me.ButtonPanel.Controls.Add(Me.btnOverlayScan)
        Me.ButtonPanel.Controls.Add(Me.btnDarkScan)
        Me.ButtonPanel.Controls.Add(Me.btnReferenceScan)
        Me.ButtonPanel.Controls.Add(Me.btnCursor)
        Me.ButtonPanel.Controls.Add(Me.btnToggleRawView)
        Me.ButtonPanel.Controls.Add(Me.btnShutter)
        Me.ButtonPanel.Controls.Add(Me.btnAutoScan)
        Me.ButtonPanel.Location = New System.Drawing.Point(528, 24)
        Me.ButtonPanel.Size = New System.Drawing.Size(116, 296)
        '
        'btnPrefs
        '
        Me.btnPrefs.Size = New System.Drawing.Size(116, 32)
        Me.btnPrefs.Text = "Preferences (1)"
        '
        'btnNextScan
        '
        Me.btnNextScan.Location = New System.Drawing.Point(0, 40)
        Me.btnNextScan.Size = New System.Drawing.Size(116, 32)
        Me.btnNextScan.Text = "DataScan (2)"
        '
        'btnOverlayScan
        '
        Me.btnOverlayScan.Location = New System.Drawing.Point(0, 80)
        Me.btnOverlayScan.Size = New System.Drawing.Size(116, 32)
        Me.btnOverlayScan.Text = "OverlayScan (3)"
        '
        'btnDarkScan
        '
        Me.btnDarkScan.Location = New System.Drawing.Point(0, 120)
        Me.btnDarkScan.Size = New System.Drawing.Size(116, 32)
        Me.btnDarkScan.Text = "DarkScan (4)"
        '
        'btnReferenceScan
        '
        Me.btnReferenceScan.Location = New System.Drawing.Point(0, 160)
        Me.btnReferenceScan.Size = New System.Drawing.Size(116, 32)
        Me.btnReferenceScan.Text = "ReferenceScan (5)"
        '
        'btnCursor
        '
        Me.btnCursor.Location = New System.Drawing.Point(0, 200)
        Me.btnCursor.Size = New System.Drawing.Size(116, 22)
        Me.btnCursor.Text = "Cursor (6)"
        '
        'btnToggleRawView
        '
        Me.btnToggleRawView.Location = New System.Drawing.Point(0, 224)
        Me.btnToggleRawView.Size = New System.Drawing.Size(116, 22)
        Me.btnToggleRawView.Text = "Raw Data On (7)"
        '
        'btnShutter
        '
        Me.btnShutter.Location = New System.Drawing.Point(0, 248)
        Me.btnShutter.Size = New System.Drawing.Size(116, 22)
        Me.btnShutter.Text = "Shutter Open (8)"
        '
        'btnAutoScan
        '
        Me.btnAutoScan.Location = New System.Drawing.Point(0, 272)
        Me.btnAutoScan.Size = New System.Drawing.Size(116, 22)
        Me.btnAutoScan.Text = "AutoScan Off (9)"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuFile)
        Me.MainMenu1.MenuItems.Add(Me.MenuScans)
        Me.MainMenu1.MenuItems.Add(Me.MenuView)
        Me.MainMenu1.MenuItems.Add(Me.MenuIndicies)
        Me.MainMenu1.MenuItems.Add(Me.MenuSetup)
        Me.MainMenu1.MenuItems.Add(Me.MenuHelp)
        Me.MainMenu1.MenuItems.Add(Me.ClearMenu)
        '
        'MenuFile
        '
        Me.MenuFile.MenuItems.Add(Me.miReadData)
        Me.MenuFile.MenuItems.Add(Me.miReadOverlay)
        Me.MenuFile.MenuItems.Add(Me.miSaveData)
        Me.MenuFile.MenuItems.Add(Me.miPData)
        Me.MenuFile.MenuItems.Add(Me.miPrint)
        Me.MenuFile.MenuItems.Add(Me.miExit)
        Me.MenuFile.Text = "File"
        '
        'miReadData
        '
        Me.miReadData.Text = "Read Data..."
        '
        'miReadOverlay
        '
        Me.miReadOverlay.Text = "Read and Overlay..."
        '
        'miSaveData
        '
        Me.miSaveData.Text = "Save Data..."
        '
        'miPData
        '
        Me.miPData.MenuItems.Add(Me.miPDataAdd)
        Me.miPData.MenuItems.Add(Me.miPDataSubtract)
        Me.miPData.MenuItems.Add(Me.miPDataMultiply)
        Me.miPData.MenuItems.Add(Me.miPDataDevide)
        Me.miPData.MenuItems.Add(Me.miPDataTForm)
        Me.miPData.MenuItems.Add(Me.MenuItem5)
        Me.miPData.MenuItems.Add(Me.miPDataAverage)
        Me.miPData.MenuItems.Add(Me.MenuItem6)
        Me.miPData.MenuItems.Add(Me.miPDataDerivative)
        Me.miPData.Text = "Process Data"
        '
        'miPDataAdd
        '
        Me.miPDataAdd.Text = "Add Two Files.."
        '
        'miPDataSubtract
        '
        Me.miPDataSubtract.Text = "Subtract Two Files.."
        '
        'miPDataMultiply
        '
        Me.miPDataMultiply.Text = "Multiply Two Files.."
        '
        'miPDataDevide
        '
        Me.miPDataDevide.Text = "Divide Two Files.."
        '
        'miPDataTForm
        '
        Me.miPDataTForm.Text = "Transform Two Files.."
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'miPDataAverage
        '
        Me.miPDataAverage.Text = "Average Files.."
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'miPDataDerivative
        '
        Me.miPDataDerivative.Text = "Derivative of Scan"
        '
        'miPrint
        '
        Me.miPrint.Enabled = False
        Me.miPrint.Text = "Print..."
        '
        'miExit
        '
        Me.miExit.Text = "E&xit"
        '
        'MenuScans
        '
        Me.MenuScans.MenuItems.Add(Me.miNextScan)
        Me.MenuScans.MenuItems.Add(Me.miOverlayScan)
        Me.MenuScans.MenuItems.Add(Me.miDarkScan)
        Me.MenuScans.MenuItems.Add(Me.miReferenceScan)
        Me.MenuScans.MenuItems.Add(Me.MenuItem2)
        Me.MenuScans.MenuItems.Add(Me.miShutter)
        Me.MenuScans.MenuItems.Add(Me.MenuItem3)
        Me.MenuScans.MenuItems.Add(Me.miAutoScan)
        Me.MenuScans.Text = "Scans"
        '
        'miNextScan
        '
        Me.miNextScan.Text = "Data Scan"
        '
        'miOverlayScan
        '
        Me.miOverlayScan.Text = "Overlay Scan"
        '
        'miDarkScan
        '
        Me.miDarkScan.Text = "Dark Scan"
        '
        'miReferenceScan
        '
        Me.miReferenceScan.Text = "Reference Scan"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'miShutter
        '
        Me.miShutter.Text = "Shutter Closed"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'miAutoScan
        '
        Me.miAutoScan.Text = "Auto Scan"
        '
        'MenuView
        '
        Me.MenuView.MenuItems.Add(Me.miViewRaw)
        Me.MenuView.MenuItems.Add(Me.miViewReflectance)
        Me.MenuView.MenuItems.Add(Me.miViewAbsorbance)
        Me.MenuView.MenuItems.Add(Me.miViewDark)
        Me.MenuView.MenuItems.Add(Me.miViewReference)
        Me.MenuView.MenuItems.Add(Me.miViewKinetics)
        Me.MenuView.MenuItems.Add(Me.MenuItem1)
        Me.MenuView.MenuItems.Add(Me.miViewControls)
        Me.MenuView.MenuItems.Add(Me.miViewCursor)
        Me.MenuView.MenuItems.Add(Me.miBacklight)
        Me.MenuView.Text = "View"
        '
        'miViewRaw
        '
        Me.miViewRaw.Checked = True
        Me.miViewRaw.Text = "Raw"
        '
        'miViewReflectance
        '
        Me.miViewReflectance.Text = "Reflectance"
        '
        'miViewAbsorbance
        '
        Me.miViewAbsorbance.Text = "Absorbance"
        '
        'miViewDark
        '
        Me.miViewDark.Text = "Dark Current"
        '
        'miViewReference
        '
        Me.miViewReference.Text = "Reference"
        '
        'miViewKinetics
        '
        Me.miViewKinetics.MenuItems.Add(Me.miViewRatio)
        Me.miViewKinetics.MenuItems.Add(Me.miViewNDI)
        Me.miViewKinetics.MenuItems.Add(Me.miViewExper)
        Me.miViewKinetics.MenuItems.Add(Me.miViewDeriv)
        Me.miViewKinetics.MenuItems.Add(Me.miViewIntegral)
        Me.miViewKinetics.MenuItems.Add(Me.miViewAverage)
        Me.miViewKinetics.MenuItems.Add(Me.miViewDiag)
        Me.miViewKinetics.MenuItems.Add(Me.MenuItem7)
        Me.miViewKinetics.MenuItems.Add(Me.miViewTS)
        Me.miViewKinetics.Text = "Kinetics"
        '
        'miViewRatio
        '
        Me.miViewRatio.Text = "Ratio Index"
        '
        'miViewNDI
        '
        Me.miViewNDI.Text = "Normalized Difference Index"
        '
        'miViewExper
        '
        Me.miViewExper.Text = "Experimental Index"
        '
        'miViewDeriv
        '
        Me.miViewDeriv.Text = "Derivative Index"
        '
        'miViewIntegral
        '
        Me.miViewIntegral.Text = "Integral Index"
        '
        'miViewAverage
        '
        Me.miViewAverage.Text = "Average Index"
        '
        'miViewDiag
        '
        Me.miViewDiag.Text = "Diagnostic Index"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "-"
        '
        'miViewTS
        '
        Me.miViewTS.Text = "Time Labels"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'miViewControls
        '
        Me.miViewControls.Checked = True
        Me.miViewControls.Text = "Controls"
        '
        'miViewCursor
        '
        Me.miViewCursor.Text = "Cursor"
        '
        'miBacklight
        '
        Me.miBacklight.Checked = True
        Me.miBacklight.Text = "Backlight"
        '
        'MenuIndicies
        '
        Me.MenuIndicies.MenuItems.Add(Me.miBandDefs)
        Me.MenuIndicies.MenuItems.Add(Me.miKineticDefs)
        Me.MenuIndicies.MenuItems.Add(Me.miCalcKinetics)
        Me.MenuIndicies.MenuItems.Add(Me.miSaveKinetics)
        Me.MenuIndicies.Text = "Indices"
        '
        'miBandDefs
        '
        Me.miBandDefs.Text = "Band Definitions..."
        '
        'miKineticDefs
        '
        Me.miKineticDefs.Text = "Kinetic Definitions..."
        '
        'miCalcKinetics
        '
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcRatio)
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcNDI)
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcExper)
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcDeriv)
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcIntegral)
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcAverage)
        Me.miCalcKinetics.MenuItems.Add(Me.miCalcDiag)
        Me.miCalcKinetics.Text = "Calculate"
        '
        'miCalcRatio
        '
        Me.miCalcRatio.Text = "Ratio Index"
        '
        'miCalcNDI
        '
        Me.miCalcNDI.Text = "Normalized Difference Index"
        '
        'miCalcExper
        '
        Me.miCalcExper.Text = "Experimental Index"
        '
        'miCalcDeriv
        '
        Me.miCalcDeriv.Text = "Derivative Index"
        '
        'miCalcIntegral
        '
        Me.miCalcIntegral.Text = "Integral Index"
        '
        'miCalcAverage
        '
        Me.miCalcAverage.Text = "Average Index"
        '
        'miCalcDiag
        '
        Me.miCalcDiag.Text = "Diagnostic Index"
        '
        'miSaveKinetics
        '
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveRatio)
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveNDI)
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveExper)
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveDeriv)
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveIntegral)
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveAverage)
        Me.miSaveKinetics.MenuItems.Add(Me.miSaveDiag)
        Me.miSaveKinetics.Text = "Save"
        '
        'miSaveRatio
        '
        Me.miSaveRatio.Text = "Ratio Index"
        '
        'miSaveNDI
        '
        Me.miSaveNDI.Text = "Normalized Difference Index"
        '
        'miSaveExper
        '
        Me.miSaveExper.Text = "Experimental Index"
        '
        'miSaveDeriv
        '
        Me.miSaveDeriv.Text = "Derivative Index"
        '
        'miSaveIntegral
        '
        Me.miSaveIntegral.Text = "Integral Index"
        '
        'miSaveAverage
        '
        Me.miSaveAverage.Text = "Average Index"
        '
        'miSaveDiag
        '
        Me.miSaveDiag.Text = "Diagnostic Index"
        '
        'MenuSetup
        '
        Me.MenuSetup.MenuItems.Add(Me.miInstrumentParams)
        Me.MenuSetup.MenuItems.Add(Me.miMeasurePrefs)
        Me.MenuSetup.Text = "Setup"
        '
        'miInstrumentParams
        '
        Me.miInstrumentParams.Text = "System Parameters..."
        '
        'miMeasurePrefs
        '
        Me.miMeasurePrefs.Text = "Measurement Preferences..."
        '
        'MenuHelp
        '
        Me.MenuHelp.MenuItems.Add(Me.miTopics)
        Me.MenuHelp.MenuItems.Add(Me.miAbout)
        Me.MenuHelp.Text = "Help"
        '
        'miTopics
        '
        Me.miTopics.Text = "Topics"
        '
        'miAbout
        '
        Me.miAbout.Text = "About"
        '
        'ClearMenu
        '
        Me.ClearMenu.Text = "&Erase"
        '
        'MDIForm1
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(695, 744)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(80, 136)
        Me.Menu = Me.MainMenu1
        Me.Text = "UniSpecSC_NETCF"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
