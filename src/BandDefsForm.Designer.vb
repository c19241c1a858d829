Partial Class BandDefsForm
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    '**NOTE: The following procedure is required by the Windows Form Designer
    '** Modify this procedure using the Windows Form Designer.
    '** Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BandDefsForm))
        Me.tbNumBands = New System.Windows.Forms.TextBox
        Me.tbBandStart = New System.Windows.Forms.TextBox
        Me.btnBandsOK = New System.Windows.Forms.Button
        Me.lbxBands = New System.Windows.Forms.ListBox
        Me.tbBandEnd = New System.Windows.Forms.TextBox
        Me.NumOfBandsLbl = New System.Windows.Forms.Label
        Me.BandStartLbl = New System.Windows.Forms.Label
        Me.BandEndLbl = New System.Windows.Forms.Label
        '
        'tbNumBands
        '
        Me.tbNumBands.AcceptsReturn = True
        Me.tbNumBands.BackColor = System.Drawing.SystemColors.Window
        Me.tbNumBands.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbNumBands.Location = New System.Drawing.Point(24, 32)
        Me.tbNumBands.MaxLength = 0
        Me.tbNumBands.Size = New System.Drawing.Size(97, 22)
        Me.tbNumBands.Text = ""
        '
        'tbBandStart
        '
        Me.tbBandStart.AcceptsReturn = True
        Me.tbBandStart.BackColor = System.Drawing.SystemColors.Window
        Me.tbBandStart.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBandStart.Location = New System.Drawing.Point(136, 64)
        Me.tbBandStart.MaxLength = 0
        Me.tbBandStart.Size = New System.Drawing.Size(89, 22)
        Me.tbBandStart.Text = ""
        '
        'btnBandsOK
        '
        Me.btnBandsOK.Location = New System.Drawing.Point(136, 152)
        Me.btnBandsOK.Size = New System.Drawing.Size(89, 25)
        Me.btnBandsOK.Text = "OK"
        '
        'lbxBands
        '
        Me.lbxBands.Location = New System.Drawing.Point(24, 64)
        Me.lbxBands.Size = New System.Drawing.Size(98, 114)
        '
        'tbBandEnd
        '
        Me.tbBandEnd.AcceptsReturn = True
        Me.tbBandEnd.BackColor = System.Drawing.SystemColors.Window
        Me.tbBandEnd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBandEnd.Location = New System.Drawing.Point(136, 120)
        Me.tbBandEnd.MaxLength = 0
        Me.tbBandEnd.Size = New System.Drawing.Size(89, 22)
        Me.tbBandEnd.Text = ""
        '
        'NumOfBandsLbl
        '
        Me.NumOfBandsLbl.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumOfBandsLbl.Location = New System.Drawing.Point(24, 8)
        Me.NumOfBandsLbl.Size = New System.Drawing.Size(105, 16)
        Me.NumOfBandsLbl.Text = "Number Of Bands"
        '
        'BandStartLbl
        '
        Me.BandStartLbl.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BandStartLbl.Location = New System.Drawing.Point(136, 40)
        Me.BandStartLbl.Size = New System.Drawing.Size(65, 16)
        Me.BandStartLbl.Text = "Band Start"
        '
        'BandEndLbl
        '
        Me.BandEndLbl.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BandEndLbl.Location = New System.Drawing.Point(136, 96)
        Me.BandEndLbl.Size = New System.Drawing.Size(65, 16)
        Me.BandEndLbl.Text = "Band End"
        '
        'BandDefsForm
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(192, Byte), CType(192, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(249, 215)
        Me.Controls.Add(Me.NumOfBandsLbl)
        Me.Controls.Add(Me.tbNumBands)
        Me.Controls.Add(Me.lbxBands)
        Me.Controls.Add(Me.BandStartLbl)
        Me.Controls.Add(Me.tbBandStart)
        Me.Controls.Add(Me.BandEndLbl)
        Me.Controls.Add(Me.tbBandEnd)
        Me.Controls.Add(Me.btnBandsOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(120, 366)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Band Definitions"

	End Sub
#End Region 

    Public WithEvents btnBandsOK As System.Windows.Forms.Button
    Public WithEvents tbNumBands As System.Windows.Forms.TextBox
    Public WithEvents lbxBands As System.Windows.Forms.ListBox
    Public WithEvents tbBandStart As System.Windows.Forms.TextBox
    Public WithEvents tbBandEnd As System.Windows.Forms.TextBox
    Public WithEvents BandEndLbl As System.Windows.Forms.Label
    Public WithEvents BandStartLbl As System.Windows.Forms.Label
    Public WithEvents NumOfBandsLbl As System.Windows.Forms.Label
End Class
