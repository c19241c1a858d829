Partial Class MeasurePrefsDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnMeasurePrefsCancel As System.Windows.Forms.Button
    Friend WithEvents btnMeasurePrefsOK As System.Windows.Forms.Button
    Friend WithEvents tbMaxY As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxY As System.Windows.Forms.Label
    Friend WithEvents tbMinY As System.Windows.Forms.TextBox
    Friend WithEvents lblMinY As System.Windows.Forms.Label
    Friend WithEvents cbxYScaleType As System.Windows.Forms.ComboBox
    Friend WithEvents lblYScaleType As System.Windows.Forms.Label
    Friend WithEvents cbxView As System.Windows.Forms.ComboBox
    Friend WithEvents lblYScale As System.Windows.Forms.Label
    Friend WithEvents udScanDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblScanDelay As System.Windows.Forms.Label
    Friend WithEvents tbFilePrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblFilePrefix As System.Windows.Forms.Label
    Friend WithEvents rbUsePrefix As System.Windows.Forms.RadioButton
    Friend WithEvents rbAskForFileName As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblAutoScanOptions As System.Windows.Forms.Label
    Friend WithEvents btnExpandDefDir As System.Windows.Forms.Button
    Friend WithEvents lblDefDir As System.Windows.Forms.Label
    Friend WithEvents btnExpandRCF As System.Windows.Forms.Button
    Friend WithEvents tbRCF As System.Windows.Forms.TextBox
    Friend WithEvents ckbxRCF As System.Windows.Forms.CheckBox
    Friend WithEvents udScansToAverage As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblScansToAverage As System.Windows.Forms.Label
    Friend WithEvents lblIntensity As System.Windows.Forms.Label
    Friend WithEvents btnAutoIntegration As System.Windows.Forms.Button
    Friend WithEvents udIntegrationTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblIntegration As System.Windows.Forms.Label
    Friend WithEvents udIntensity As System.Windows.Forms.NumericUpDown
    Friend WithEvents ckbxAutoSave As System.Windows.Forms.CheckBox
    Friend WithEvents udDefaultDirectory As System.Windows.Forms.DomainUpDown

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MeasurePrefsDlg))
        Me.btnMeasurePrefsCancel = New System.Windows.Forms.Button
        Me.btnMeasurePrefsOK = New System.Windows.Forms.Button
        Me.tbMaxY = New System.Windows.Forms.TextBox
        Me.lblMaxY = New System.Windows.Forms.Label
        Me.tbMinY = New System.Windows.Forms.TextBox
        Me.lblMinY = New System.Windows.Forms.Label
        Me.cbxYScaleType = New System.Windows.Forms.ComboBox
        Me.lblYScaleType = New System.Windows.Forms.Label
        Me.cbxView = New System.Windows.Forms.ComboBox
        Me.lblYScale = New System.Windows.Forms.Label
        Me.udScanDelay = New System.Windows.Forms.NumericUpDown
        Me.lblScanDelay = New System.Windows.Forms.Label
        Me.tbFilePrefix = New System.Windows.Forms.TextBox
        Me.lblFilePrefix = New System.Windows.Forms.Label
        Me.rbUsePrefix = New System.Windows.Forms.RadioButton
        Me.rbAskForFileName = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ckbxAutoSave = New System.Windows.Forms.CheckBox
        Me.lblAutoScanOptions = New System.Windows.Forms.Label
        Me.btnExpandDefDir = New System.Windows.Forms.Button
        Me.lblDefDir = New System.Windows.Forms.Label
        Me.btnExpandRCF = New System.Windows.Forms.Button
        Me.tbRCF = New System.Windows.Forms.TextBox
        Me.ckbxRCF = New System.Windows.Forms.CheckBox
        Me.udScansToAverage = New System.Windows.Forms.NumericUpDown
        Me.lblScansToAverage = New System.Windows.Forms.Label
        Me.udIntensity = New System.Windows.Forms.NumericUpDown
        Me.lblIntensity = New System.Windows.Forms.Label
        Me.btnAutoIntegration = New System.Windows.Forms.Button
        Me.udIntegrationTime = New System.Windows.Forms.NumericUpDown
        Me.lblIntegration = New System.Windows.Forms.Label
        Me.udDefaultDirectory = New System.Windows.Forms.DomainUpDown
        Me.btnMeasurePrefsCancel.Location = New System.Drawing.Point(325, 336)
        Me.btnMeasurePrefsCancel.Text = "Cancel"
        Me.btnMeasurePrefsOK.Location = New System.Drawing.Point(173, 336)
        Me.btnMeasurePrefsOK.Text = "OK"
        Me.tbMaxY.Enabled = False
        Me.tbMaxY.Location = New System.Drawing.Point(472, 304)
        Me.tbMaxY.Size = New System.Drawing.Size(88, 22)
        Me.tbMaxY.Text = ""
        Me.lblMaxY.Location = New System.Drawing.Point(440, 304)
        Me.lblMaxY.Size = New System.Drawing.Size(32, 20)
        Me.lblMaxY.Text = "max"
        Me.tbMinY.Enabled = False
        Me.tbMinY.Location = New System.Drawing.Point(368, 304)
        Me.tbMinY.Size = New System.Drawing.Size(64, 22)
        Me.tbMinY.Text = ""
        Me.lblMinY.Location = New System.Drawing.Point(336, 304)
        Me.lblMinY.Size = New System.Drawing.Size(32, 20)
        Me.lblMinY.Text = "min"
        Me.cbxYScaleType.Items.Add("Auto")
        Me.cbxYScaleType.Items.Add("Manual")
        Me.cbxYScaleType.Location = New System.Drawing.Point(248, 304)
        Me.cbxYScaleType.Size = New System.Drawing.Size(80, 22)
        Me.lblYScaleType.Location = New System.Drawing.Point(208, 304)
        Me.lblYScaleType.Size = New System.Drawing.Size(42, 20)
        Me.lblYScaleType.Text = "mode"
        Me.cbxView.Location = New System.Drawing.Point(96, 304)
        Me.cbxView.Size = New System.Drawing.Size(104, 22)
        Me.lblYScale.Location = New System.Drawing.Point(8, 304)
        Me.lblYScale.Size = New System.Drawing.Size(72, 20)
        Me.lblYScale.Text = "Y scaling for"
        Me.udScanDelay.Location = New System.Drawing.Point(176, 272)
        Me.udScanDelay.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.udScanDelay.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.udScanDelay.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.lblScanDelay.Location = New System.Drawing.Point(8, 272)
        Me.lblScanDelay.Size = New System.Drawing.Size(160, 20)
        Me.lblScanDelay.Text = "AutoScan delay (seconds)"
        Me.tbFilePrefix.Location = New System.Drawing.Point(192, 96)
        Me.tbFilePrefix.MaxLength = 20
        Me.tbFilePrefix.Size = New System.Drawing.Size(176, 22)
        Me.tbFilePrefix.Text = ""
        Me.lblFilePrefix.Location = New System.Drawing.Point(24, 96)
        Me.lblFilePrefix.Size = New System.Drawing.Size(160, 20)
        Me.lblFilePrefix.Text = "Auto Save filename prefix"
        Me.rbUsePrefix.Location = New System.Drawing.Point(24, 72)
        Me.rbUsePrefix.Size = New System.Drawing.Size(344, 20)
        Me.rbUsePrefix.Text = "Use preset filename prefix and default directory"
        Me.rbAskForFileName.Location = New System.Drawing.Point(24, 48)
        Me.rbAskForFileName.Size = New System.Drawing.Size(344, 20)
        Me.rbAskForFileName.Text = "Ask user for filename and directory"
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.Controls.Add(Me.ckbxAutoSave)
        Me.Panel1.Controls.Add(Me.lblAutoScanOptions)
        Me.Panel1.Controls.Add(Me.rbAskForFileName)
        Me.Panel1.Controls.Add(Me.rbUsePrefix)
        Me.Panel1.Controls.Add(Me.lblFilePrefix)
        Me.Panel1.Controls.Add(Me.tbFilePrefix)
        Me.Panel1.Location = New System.Drawing.Point(8, 144)
        Me.Panel1.Size = New System.Drawing.Size(552, 120)
        Me.ckbxAutoSave.Location = New System.Drawing.Point(8, 24)
        Me.ckbxAutoSave.Size = New System.Drawing.Size(360, 20)
        Me.ckbxAutoSave.Text = "Enable auto saving for manual and AutoScans"
        Me.lblAutoScanOptions.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblAutoScanOptions.Size = New System.Drawing.Size(176, 20)
        Me.lblAutoScanOptions.Text = "Auto Save Options:"
        Me.btnExpandDefDir.Location = New System.Drawing.Point(528, 112)
        Me.btnExpandDefDir.Size = New System.Drawing.Size(24, 22)
        Me.btnExpandDefDir.Text = "..."
        Me.lblDefDir.Location = New System.Drawing.Point(8, 112)
        Me.lblDefDir.Size = New System.Drawing.Size(192, 22)
        Me.lblDefDir.Text = "Default directory and data file"
        Me.btnExpandRCF.Location = New System.Drawing.Point(528, 80)
        Me.btnExpandRCF.Size = New System.Drawing.Size(24, 22)
        Me.btnExpandRCF.Text = "..."
        Me.tbRCF.Location = New System.Drawing.Point(208, 80)
        Me.tbRCF.Size = New System.Drawing.Size(312, 22)
        Me.tbRCF.Text = ""
        Me.ckbxRCF.Location = New System.Drawing.Point(8, 80)
        Me.ckbxRCF.Size = New System.Drawing.Size(192, 22)
        Me.ckbxRCF.Text = "Use Reference Calibration File"
        Me.udScansToAverage.Location = New System.Drawing.Point(216, 56)
        Me.udScansToAverage.Maximum = New Decimal(New Integer() {65000, 0, 0, 0})
        Me.udScansToAverage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udScansToAverage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.lblScansToAverage.Location = New System.Drawing.Point(8, 56)
        Me.lblScansToAverage.Size = New System.Drawing.Size(200, 20)
        Me.lblScansToAverage.Text = "Scans to average"
        Me.udIntensity.Location = New System.Drawing.Point(216, 32)
        Me.udIntensity.Maximum = New Decimal(New Integer() {103, 0, 0, 0})
        Me.lblIntensity.Location = New System.Drawing.Point(8, 32)
        Me.lblIntensity.Size = New System.Drawing.Size(200, 20)
        Me.lblIntensity.Text = "Halogen source intensity (%)"
        Me.btnAutoIntegration.Location = New System.Drawing.Point(344, 32)
        Me.btnAutoIntegration.Size = New System.Drawing.Size(176, 20)
        Me.btnAutoIntegration.Text = "Optimize integration time"
        Me.udIntegrationTime.Location = New System.Drawing.Point(216, 8)
        Me.udIntegrationTime.Maximum = New Decimal(New Integer() {3277, 0, 0, 0})
        Me.udIntegrationTime.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.udIntegrationTime.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.lblIntegration.Location = New System.Drawing.Point(8, 8)
        Me.lblIntegration.Size = New System.Drawing.Size(200, 20)
        Me.lblIntegration.Text = "Integration time (ms)"
        Me.udDefaultDirectory.Items.Add("\FlashFX Disk\ValdeBex_v1.0\Data\Default.spu")
        Me.udDefaultDirectory.Location = New System.Drawing.Point(208, 112)
        Me.udDefaultDirectory.Size = New System.Drawing.Size(312, 20)
        Me.ClientSize = New System.Drawing.Size(570, 376)
        Me.Controls.Add(Me.lblIntegration)
        Me.Controls.Add(Me.udIntegrationTime)
        Me.Controls.Add(Me.lblIntensity)
        Me.Controls.Add(Me.udIntensity)
        Me.Controls.Add(Me.btnAutoIntegration)
        Me.Controls.Add(Me.lblScansToAverage)
        Me.Controls.Add(Me.udScansToAverage)
        Me.Controls.Add(Me.ckbxRCF)
        Me.Controls.Add(Me.tbRCF)
        Me.Controls.Add(Me.btnExpandRCF)
        Me.Controls.Add(Me.lblDefDir)
        Me.Controls.Add(Me.udDefaultDirectory)
        Me.Controls.Add(Me.btnExpandDefDir)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblScanDelay)
        Me.Controls.Add(Me.udScanDelay)
        Me.Controls.Add(Me.lblYScale)
        Me.Controls.Add(Me.cbxView)
        Me.Controls.Add(Me.lblYScaleType)
        Me.Controls.Add(Me.cbxYScaleType)
        Me.Controls.Add(Me.lblMinY)
        Me.Controls.Add(Me.tbMinY)
        Me.Controls.Add(Me.lblMaxY)
        Me.Controls.Add(Me.tbMaxY)
        Me.Controls.Add(Me.btnMeasurePrefsOK)
        Me.Controls.Add(Me.btnMeasurePrefsCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Measurement Preferences"

    End Sub

End Class
