Option Strict Off
Option Explicit On

Partial Class MultiFileMathDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MultiFileMathDlg))

        btnMFileCancel = New System.Windows.Forms.Button
        btnMFileOk = New System.Windows.Forms.Button
        btnMFileRemove = New System.Windows.Forms.Button
        btnMFileBrowse = New System.Windows.Forms.Button
        chkbxStdError = New System.Windows.Forms.CheckBox
        lbMFiles = New System.Windows.Forms.ListBox
        lblMFiles = New System.Windows.Forms.Label
        '
        'btnMFileCancel
        '
        btnMFileCancel.Location = New System.Drawing.Point(428, 200)
        btnMFileCancel.Size = New System.Drawing.Size(120, 20)
        btnMFileCancel.Text = "Cancel"
        '
        'btnMFileOk
        '
        btnMFileOk.Location = New System.Drawing.Point(428, 168)
        btnMFileOk.Size = New System.Drawing.Size(120, 20)
        btnMFileOk.Text = "Compute Average"
        '
        'btnMFileRemove
        '
        btnMFileRemove.Enabled = False
        btnMFileRemove.Location = New System.Drawing.Point(428, 112)
        btnMFileRemove.Size = New System.Drawing.Size(120, 20)
        btnMFileRemove.Text = "Remove File"
        '
        'btnMFileBrowse
        '
        btnMFileBrowse.Location = New System.Drawing.Point(428, 80)
        btnMFileBrowse.Size = New System.Drawing.Size(120, 20)
        btnMFileBrowse.Text = "Browse..."
        '
        'chkbxStdError
        '
        chkbxStdError.Location = New System.Drawing.Point(408, 40)
        chkbxStdError.Size = New System.Drawing.Size(160, 20)
        chkbxStdError.Text = "Calculate Standard Error"
        '
        'lbMFiles
        '
        lbMFiles.Location = New System.Drawing.Point(8, 32)
        lbMFiles.Size = New System.Drawing.Size(384, 324)
        '
        'lblMFiles
        '
        lblMFiles.Location = New System.Drawing.Point(8, 8)
        lblMFiles.Size = New System.Drawing.Size(304, 20)
        lblMFiles.Text = "Files to Compute Average Reflectance"
        '
        'MultiFileMathDlg
        '
        ClientSize = New System.Drawing.Size(578, 368)
        Controls.Add(lblMFiles)
        Controls.Add(lbMFiles)
        Controls.Add(chkbxStdError)
        Controls.Add(btnMFileBrowse)
        Controls.Add(btnMFileRemove)
        Controls.Add(btnMFileOk)
        Controls.Add(btnMFileCancel)
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        MaximizeBox = False
        MinimizeBox = False
        Text = "Math Operations with Multiple Files"
    End Sub

    Friend WithEvents btnMFileCancel As System.Windows.Forms.Button
    Friend WithEvents btnMFileOk As System.Windows.Forms.Button
    Friend WithEvents btnMFileRemove As System.Windows.Forms.Button
    Friend WithEvents btnMFileBrowse As System.Windows.Forms.Button
    Friend WithEvents chkbxStdError As System.Windows.Forms.CheckBox
    Friend WithEvents lbMFiles As System.Windows.Forms.ListBox
    Friend WithEvents lblMFiles As System.Windows.Forms.Label

End Class
