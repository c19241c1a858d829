Partial Class Aboutform
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Public WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblAppName As System.Windows.Forms.Label
    Friend WithEvents lblAppVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents tbCompany As System.Windows.Forms.TextBox
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents lblWebSuppurt As System.Windows.Forms.Label
    Friend WithEvents lblvertext As System.Windows.Forms.Label
    Friend WithEvents lblcrtext As System.Windows.Forms.Label
    Friend WithEvents pbAppIcon As System.Windows.Forms.PictureBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Aboutform))
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblAppName = New System.Windows.Forms.Label
        Me.lblAppVersion = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.tbCompany = New System.Windows.Forms.TextBox
        Me.lblPhone = New System.Windows.Forms.Label
        Me.lblWebSuppurt = New System.Windows.Forms.Label
        Me.lblvertext = New System.Windows.Forms.Label
        Me.lblcrtext = New System.Windows.Forms.Label
        Me.pbAppIcon = New System.Windows.Forms.PictureBox
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(400, 8)
        Me.btnOK.Size = New System.Drawing.Size(40, 24)
        Me.btnOK.Text = "OK"
        '
        'lblAppName
        '
        Me.lblAppName.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblAppName.Location = New System.Drawing.Point(8, 8)
        Me.lblAppName.Size = New System.Drawing.Size(344, 20)
        Me.lblAppName.Text = "appName"
        Me.lblAppName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAppVersion
        '
        Me.lblAppVersion.Location = New System.Drawing.Point(184, 32)
        Me.lblAppVersion.Size = New System.Drawing.Size(56, 16)
        Me.lblAppVersion.Text = "1.0.x.x"
        '
        'lblCopyright
        '
        Me.lblCopyright.Location = New System.Drawing.Point(184, 48)
        Me.lblCopyright.Size = New System.Drawing.Size(160, 16)
        Me.lblCopyright.Text = "2005"
        '
        'tbCompany
        '
        Me.tbCompany.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tbCompany.Location = New System.Drawing.Point(96, 96)
        Me.tbCompany.Multiline = True
        Me.tbCompany.ReadOnly = True
        Me.tbCompany.Size = New System.Drawing.Size(176, 64)
        Me.tbCompany.Text = "Vendor Instruments           100 Sample Rd, Ste 100 Springfield, XX, 00000"
        '
        'lblPhone
        '
        Me.lblPhone.Location = New System.Drawing.Point(8, 168)
        Me.lblPhone.Size = New System.Drawing.Size(344, 16)
        Me.lblPhone.Text = "1 555 010 0199"
        Me.lblPhone.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblWebSuppurt
        '
        Me.lblWebSuppurt.Location = New System.Drawing.Point(8, 192)
        Me.lblWebSuppurt.Size = New System.Drawing.Size(344, 16)
        Me.lblWebSuppurt.Text = "support@vendor.example"
        Me.lblWebSuppurt.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblvertext
        '
        Me.lblvertext.Location = New System.Drawing.Point(8, 32)
        Me.lblvertext.Size = New System.Drawing.Size(160, 16)
        Me.lblvertext.Text = "version"
        Me.lblvertext.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblcrtext
        '
        Me.lblcrtext.Location = New System.Drawing.Point(8, 48)
        Me.lblcrtext.Size = New System.Drawing.Size(160, 16)
        Me.lblcrtext.Text = "copyright"
        Me.lblcrtext.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pbAppIcon
        '
        Me.pbAppIcon.Image = CType(resources.GetObject("pbAppIcon.Image"), System.Drawing.Image)
        Me.pbAppIcon.Location = New System.Drawing.Point(320, 72)
        Me.pbAppIcon.Size = New System.Drawing.Size(100, 96)
        Me.pbAppIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'Aboutform
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(458, 232)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pbAppIcon)
        Me.Controls.Add(Me.lblcrtext)
        Me.Controls.Add(Me.lblvertext)
        Me.Controls.Add(Me.lblWebSuppurt)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.tbCompany)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblAppVersion)
        Me.Controls.Add(Me.lblAppName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(266, 140)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "About UniSpecSC_NETCF"

    End Sub
End Class
