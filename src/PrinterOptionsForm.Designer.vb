Partial Class PrinterOptionsForm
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
	Public WithEvents PrinterScaleBox As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Public WithEvents btnPrtOpCancel As System.Windows.Forms.Button
    Public WithEvents btnPrtOpOk As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnPrtOpCancel = New System.Windows.Forms.Button
        Me.btnPrtOpOk = New System.Windows.Forms.Button
        Me.PrinterScaleBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        '
        'btnPrtOpCancel
        '
        btnPrtOpCancel.Location = New System.Drawing.Point(56, 144)
        btnPrtOpCancel.Size = New System.Drawing.Size(97, 25)
        btnPrtOpCancel.Text = "Cancel"
        '
        'btnPrtOpOk
        '
        btnPrtOpOk.Location = New System.Drawing.Point(56, 112)
        btnPrtOpOk.Size = New System.Drawing.Size(97, 25)
        btnPrtOpOk.Text = "OK"
        '
        'PrinterScaleBox
        '
        PrinterScaleBox.AcceptsReturn = True
        PrinterScaleBox.BackColor = System.Drawing.SystemColors.Window
        PrinterScaleBox.ForeColor = System.Drawing.SystemColors.WindowText
        PrinterScaleBox.Location = New System.Drawing.Point(40, 80)
        PrinterScaleBox.MaxLength = 0
        PrinterScaleBox.Size = New System.Drawing.Size(129, 22)
        PrinterScaleBox.Text = ""
        '
        'Label1
        '
        Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Label1.Location = New System.Drawing.Point(40, 16)
        Label1.Size = New System.Drawing.Size(129, 48)
        Label1.Text = "Select percentage of full scale (75%-125%)"
        '
        'PrinterOptionsForm
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(208, 182)
        Me.Controls.Add(btnPrtOpCancel)
        Me.Controls.Add(btnPrtOpOk)
        Me.Controls.Add(PrinterScaleBox)
        Me.Controls.Add(Label1)
        Me.Location = New System.Drawing.Point(66, 169)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Printer Options"

    End Sub
#End Region
End Class
