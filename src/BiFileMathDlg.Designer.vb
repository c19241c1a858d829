Partial Class BiFileMathDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnMath2Cancel As System.Windows.Forms.Button
    Friend WithEvents btnMath2Trans As System.Windows.Forms.Button
    Friend WithEvents btnMath2Devide As System.Windows.Forms.Button
    Friend WithEvents btnMath2Multiply As System.Windows.Forms.Button
    Friend WithEvents btnMath2Subtract As System.Windows.Forms.Button
    Friend WithEvents btnMath2Add As System.Windows.Forms.Button
    Friend WithEvents rbFile2Reference As System.Windows.Forms.RadioButton
    Friend WithEvents rbFile2Raw As System.Windows.Forms.RadioButton
    Friend WithEvents btnMath2Browse2 As System.Windows.Forms.Button
    Friend WithEvents tbFile2 As System.Windows.Forms.TextBox
    Friend WithEvents lblMath2File2 As System.Windows.Forms.Label
    Friend WithEvents rbFile1Reference As System.Windows.Forms.RadioButton
    Friend WithEvents rbFile1Raw As System.Windows.Forms.RadioButton
    Friend WithEvents btnMath2Browse1 As System.Windows.Forms.Button
    Friend WithEvents tbFile1 As System.Windows.Forms.TextBox
    Friend WithEvents lblMath2File1 As System.Windows.Forms.Label
    Friend WithEvents rbFile2Reflectance As System.Windows.Forms.RadioButton
    Friend WithEvents rbFile1Reflectance As System.Windows.Forms.RadioButton
    Friend WithEvents pnlFile2 As System.Windows.Forms.Panel
    Friend WithEvents pnlFile1 As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BiFileMathDlg))
        Me.btnMath2Cancel = New System.Windows.Forms.Button
        Me.btnMath2Trans = New System.Windows.Forms.Button
        Me.btnMath2Devide = New System.Windows.Forms.Button
        Me.btnMath2Multiply = New System.Windows.Forms.Button
        Me.btnMath2Subtract = New System.Windows.Forms.Button
        Me.btnMath2Add = New System.Windows.Forms.Button
        Me.rbFile2Reflectance = New System.Windows.Forms.RadioButton
        Me.rbFile2Reference = New System.Windows.Forms.RadioButton
        Me.rbFile2Raw = New System.Windows.Forms.RadioButton
        Me.btnMath2Browse2 = New System.Windows.Forms.Button
        Me.tbFile2 = New System.Windows.Forms.TextBox
        Me.lblMath2File2 = New System.Windows.Forms.Label
        Me.rbFile1Reflectance = New System.Windows.Forms.RadioButton
        Me.rbFile1Reference = New System.Windows.Forms.RadioButton
        Me.rbFile1Raw = New System.Windows.Forms.RadioButton
        Me.btnMath2Browse1 = New System.Windows.Forms.Button
        Me.tbFile1 = New System.Windows.Forms.TextBox
        Me.lblMath2File1 = New System.Windows.Forms.Label
        Me.pnlFile2 = New System.Windows.Forms.Panel
        Me.pnlFile1 = New System.Windows.Forms.Panel
        Me.btnMath2Cancel.Location = New System.Drawing.Point(237, 184)
        Me.btnMath2Cancel.Size = New System.Drawing.Size(80, 20)
        Me.btnMath2Cancel.Text = "Cancel"
        Me.btnMath2Trans.Location = New System.Drawing.Point(413, 152)
        Me.btnMath2Trans.Size = New System.Drawing.Size(80, 20)
        Me.btnMath2Trans.Text = "Transform..."
        Me.btnMath2Devide.Location = New System.Drawing.Point(325, 152)
        Me.btnMath2Devide.Size = New System.Drawing.Size(80, 20)
        Me.btnMath2Devide.Text = "File1 / File2"
        Me.btnMath2Multiply.Location = New System.Drawing.Point(237, 152)
        Me.btnMath2Multiply.Size = New System.Drawing.Size(80, 20)
        Me.btnMath2Multiply.Text = "File1 * File2"
        Me.btnMath2Subtract.Location = New System.Drawing.Point(149, 152)
        Me.btnMath2Subtract.Size = New System.Drawing.Size(80, 20)
        Me.btnMath2Subtract.Text = "File1 - File2"
        Me.btnMath2Add.Location = New System.Drawing.Point(61, 152)
        Me.btnMath2Add.Size = New System.Drawing.Size(80, 20)
        Me.btnMath2Add.Text = "File1 + File2"
        Me.rbFile2Reflectance.Location = New System.Drawing.Point(320, 8)
        Me.rbFile2Reflectance.Size = New System.Drawing.Size(144, 20)
        Me.rbFile2Reflectance.Text = "use Reflectance data"
        Me.rbFile2Reference.Location = New System.Drawing.Point(176, 8)
        Me.rbFile2Reference.Size = New System.Drawing.Size(136, 20)
        Me.rbFile2Reference.Text = "use Reference data"
        Me.rbFile2Raw.Location = New System.Drawing.Point(56, 8)
        Me.rbFile2Raw.Size = New System.Drawing.Size(104, 20)
        Me.rbFile2Raw.Text = "use Raw data"
        Me.btnMath2Browse2.Location = New System.Drawing.Point(472, 81)
        Me.btnMath2Browse2.Text = "Browse..."
        Me.tbFile2.Location = New System.Drawing.Point(64, 80)
        Me.tbFile2.ReadOnly = True
        Me.tbFile2.Size = New System.Drawing.Size(400, 22)
        Me.tbFile2.Text = "spu file2"
        Me.lblMath2File2.Location = New System.Drawing.Point(8, 81)
        Me.lblMath2File2.Size = New System.Drawing.Size(40, 20)
        Me.lblMath2File2.Text = "File 2"
        Me.lblMath2File2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.rbFile1Reflectance.Location = New System.Drawing.Point(320, 8)
        Me.rbFile1Reflectance.Size = New System.Drawing.Size(144, 20)
        Me.rbFile1Reflectance.Text = "use Reflectance data"
        Me.rbFile1Reference.Location = New System.Drawing.Point(176, 8)
        Me.rbFile1Reference.Size = New System.Drawing.Size(136, 20)
        Me.rbFile1Reference.Text = "use Reference data"
        Me.rbFile1Raw.Location = New System.Drawing.Point(56, 8)
        Me.rbFile1Raw.Size = New System.Drawing.Size(104, 20)
        Me.rbFile1Raw.Text = "use Raw data"
        Me.btnMath2Browse1.Location = New System.Drawing.Point(472, 9)
        Me.btnMath2Browse1.Text = "Browse..."
        Me.tbFile1.Location = New System.Drawing.Point(64, 8)
        Me.tbFile1.ReadOnly = True
        Me.tbFile1.Size = New System.Drawing.Size(400, 22)
        Me.tbFile1.Text = "spu file 1"
        Me.lblMath2File1.Location = New System.Drawing.Point(8, 9)
        Me.lblMath2File1.Size = New System.Drawing.Size(40, 20)
        Me.lblMath2File1.Text = "File 1"
        Me.lblMath2File1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.pnlFile2.Controls.Add(Me.rbFile2Raw)
        Me.pnlFile2.Controls.Add(Me.rbFile2Reference)
        Me.pnlFile2.Controls.Add(Me.rbFile2Reflectance)
        Me.pnlFile2.Location = New System.Drawing.Point(8, 104)
        Me.pnlFile2.Size = New System.Drawing.Size(536, 40)
        Me.pnlFile1.Controls.Add(Me.rbFile1Raw)
        Me.pnlFile1.Controls.Add(Me.rbFile1Reference)
        Me.pnlFile1.Controls.Add(Me.rbFile1Reflectance)
        Me.pnlFile1.Location = New System.Drawing.Point(8, 32)
        Me.pnlFile1.Size = New System.Drawing.Size(536, 40)
        Me.ClientSize = New System.Drawing.Size(554, 216)
        Me.Controls.Add(Me.lblMath2File1)
        Me.Controls.Add(Me.tbFile1)
        Me.Controls.Add(Me.btnMath2Browse1)
        Me.Controls.Add(Me.pnlFile1)
        Me.Controls.Add(Me.lblMath2File2)
        Me.Controls.Add(Me.tbFile2)
        Me.Controls.Add(Me.btnMath2Browse2)
        Me.Controls.Add(Me.pnlFile2)
        Me.Controls.Add(Me.btnMath2Add)
        Me.Controls.Add(Me.btnMath2Subtract)
        Me.Controls.Add(Me.btnMath2Multiply)
        Me.Controls.Add(Me.btnMath2Devide)
        Me.Controls.Add(Me.btnMath2Trans)
        Me.Controls.Add(Me.btnMath2Cancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Math Operations on Two Files"

    End Sub

End Class
