Partial Class SysParamDlg
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Friend WithEvents lblCoefA As System.Windows.Forms.Label
    Friend WithEvents tbCoefA As System.Windows.Forms.TextBox
    Friend WithEvents lblCoefB As System.Windows.Forms.Label
    Friend WithEvents tbCoefB As System.Windows.Forms.TextBox
    Friend WithEvents ckbxDarkCorrection As System.Windows.Forms.CheckBox
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents cbxComPort As System.Windows.Forms.ComboBox
    Friend WithEvents btnSysParamOK As System.Windows.Forms.Button
    Friend WithEvents btnSysParamCancel As System.Windows.Forms.Button
    Friend WithEvents btnResetDetector As System.Windows.Forms.Button
        Friend WithEvents lblCoefC As System.Windows.Forms.Label
        Friend WithEvents tbCoefC As System.Windows.Forms.TextBox
    Friend WithEvents ckbxBeep As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SysParamDlg))
        Me.lblCoefA = New System.Windows.Forms.Label
        Me.tbCoefA = New System.Windows.Forms.TextBox
        Me.lblCoefB = New System.Windows.Forms.Label
        Me.tbCoefB = New System.Windows.Forms.TextBox
        Me.lblCoefC = New System.Windows.Forms.Label
        Me.tbCoefC = New System.Windows.Forms.TextBox
        Me.ckbxBeep = New System.Windows.Forms.CheckBox
        Me.ckbxDarkCorrection = New System.Windows.Forms.CheckBox
        Me.lblComPort = New System.Windows.Forms.Label
        Me.cbxComPort = New System.Windows.Forms.ComboBox
        Me.btnSysParamOK = New System.Windows.Forms.Button
        Me.btnSysParamCancel = New System.Windows.Forms.Button
        Me.btnResetDetector = New System.Windows.Forms.Button
        '
        'lblCoefA
        '
        Me.lblCoefA.Location = New System.Drawing.Point(8, 8)
        Me.lblCoefA.Text = "Coefficient A"
        '
        'tbCoefA
        '
        Me.tbCoefA.Location = New System.Drawing.Point(120, 8)
        Me.tbCoefA.Size = New System.Drawing.Size(144, 22)
        Me.tbCoefA.Text = "coefA"
        '
        'lblCoefB
        '
        Me.lblCoefB.Location = New System.Drawing.Point(8, 32)
        Me.lblCoefB.Text = "Coefficient B"
        '
        'tbCoefB
        '
        Me.tbCoefB.Location = New System.Drawing.Point(120, 32)
        Me.tbCoefB.Size = New System.Drawing.Size(144, 22)
        Me.tbCoefB.Text = "coefB"
        '
        'lblCoefC
        '
        Me.lblCoefC.Location = New System.Drawing.Point(8, 56)
        Me.lblCoefC.Text = "Coefficient C"
        '
        'tbCoefC
        '
        Me.tbCoefC.Location = New System.Drawing.Point(120, 56)
        Me.tbCoefC.Size = New System.Drawing.Size(144, 22)
        Me.tbCoefC.Text = "coefC"
        '
        'ckbxBeep
        '
        Me.ckbxBeep.Location = New System.Drawing.Point(8, 88)
        Me.ckbxBeep.Text = "Beep on"
        '
        'ckbxDarkCorrection
        '
        Me.ckbxDarkCorrection.Location = New System.Drawing.Point(8, 112)
        Me.ckbxDarkCorrection.Size = New System.Drawing.Size(208, 20)
        Me.ckbxDarkCorrection.Text = "Dark current correction on"
        '
        'lblComPort
        '
        Me.lblComPort.Location = New System.Drawing.Point(8, 144)
        Me.lblComPort.Size = New System.Drawing.Size(104, 20)
        Me.lblComPort.Text = "Serial port"
        '
        'cbxComPort
        '
        Me.cbxComPort.Location = New System.Drawing.Point(128, 144)
        Me.cbxComPort.Size = New System.Drawing.Size(176, 22)
        '
        'btnSysParamOK
        '
        Me.btnSysParamOK.Location = New System.Drawing.Point(73, 184)
        Me.btnSysParamOK.Text = "OK"
        '
        'btnSysParamCancel
        '
        Me.btnSysParamCancel.Location = New System.Drawing.Point(169, 184)
        Me.btnSysParamCancel.Text = "Cancel"
        Me.btnSysParamCancel.CausesValidation = False
        '
        'btnResetDetector
        '
        Me.btnResetDetector.Location = New System.Drawing.Point(101, 224)
        Me.btnResetDetector.Size = New System.Drawing.Size(112, 20)
        Me.btnResetDetector.Text = "Reset Detector"
        '
        'SysParamDlg
        '
        Me.ClientSize = New System.Drawing.Size(314, 256)
        Me.Controls.Add(Me.btnResetDetector)
        Me.Controls.Add(Me.lblCoefA)
        Me.Controls.Add(Me.tbCoefA)
        Me.Controls.Add(Me.lblCoefB)
        Me.Controls.Add(Me.tbCoefB)
        Me.Controls.Add(Me.lblCoefC)
        Me.Controls.Add(Me.tbCoefC)
        Me.Controls.Add(Me.ckbxBeep)
        Me.Controls.Add(Me.ckbxDarkCorrection)
        Me.Controls.Add(Me.lblComPort)
        Me.Controls.Add(Me.cbxComPort)
        Me.Controls.Add(Me.btnSysParamOK)
        Me.Controls.Add(Me.btnSysParamCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "System Parameters"

    End Sub
#End Region

End Class
