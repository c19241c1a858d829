Option Strict Off
Option Explicit On
Partial Friend Class PrinterForm
	Inherits System.Windows.Forms.Form

    Public WithEvents ExperimentalChk As System.Windows.Forms.CheckBox
    Public WithEvents DiagnosticsChk As System.Windows.Forms.CheckBox
    Public WithEvents IndexChk As System.Windows.Forms.CheckBox
    Public WithEvents AverageChk As System.Windows.Forms.CheckBox
    Public WithEvents IntegralChk As System.Windows.Forms.CheckBox
    Public WithEvents DerivChk As System.Windows.Forms.CheckBox
    Public WithEvents NormDiffChk As System.Windows.Forms.CheckBox
    Public WithEvents RatioChk As System.Windows.Forms.CheckBox
    Public WithEvents SpectraChk As System.Windows.Forms.CheckBox
    Public WithEvents btnPrintOk As System.Windows.Forms.Button
    Public WithEvents btnPrintCancel As System.Windows.Forms.Button
    Friend WithEvents lblPrintData As System.Windows.Forms.Label
    Friend WithEvents lblPrinterSelect As System.Windows.Forms.Label
    Friend WithEvents cbPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents lblPrintScaling As System.Windows.Forms.Label
    Friend WithEvents udPrintScaling As System.Windows.Forms.NumericUpDown
    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ExperimentalChk = New System.Windows.Forms.CheckBox()
        Me.DiagnosticsChk = New System.Windows.Forms.CheckBox()
        Me.IndexChk = New System.Windows.Forms.CheckBox()
        Me.AverageChk = New System.Windows.Forms.CheckBox()
        Me.IntegralChk = New System.Windows.Forms.CheckBox()
        Me.DerivChk = New System.Windows.Forms.CheckBox()
        Me.NormDiffChk = New System.Windows.Forms.CheckBox()
        Me.RatioChk = New System.Windows.Forms.CheckBox()
        Me.SpectraChk = New System.Windows.Forms.CheckBox()
        Me.btnPrintOk = New System.Windows.Forms.Button()
        Me.btnPrintCancel = New System.Windows.Forms.Button()
        Me.lblPrintData = New System.Windows.Forms.Label()
        Me.lblPrinterSelect = New System.Windows.Forms.Label()
        Me.cbPrinter = New System.Windows.Forms.ComboBox()
        Me.lblPrintScaling = New System.Windows.Forms.Label()
        Me.udPrintScaling = New System.Windows.Forms.NumericUpDown()
        '
        'ExperimentalChk
        '
        Me.ExperimentalChk.Location = New System.Drawing.Point(16, 90)
        Me.ExperimentalChk.Size = New System.Drawing.Size(153, 13)
        Me.ExperimentalChk.Text = "Experimental Window"
        '
        'DiagnosticsChk
        '
        Me.DiagnosticsChk.Location = New System.Drawing.Point(16, 154)
        Me.DiagnosticsChk.Size = New System.Drawing.Size(177, 17)
        Me.DiagnosticsChk.Text = "Diagnostics Window"
        '
        'IndexChk
        '
        Me.IndexChk.Location = New System.Drawing.Point(16, 40)
        Me.IndexChk.Size = New System.Drawing.Size(161, 17)
        Me.IndexChk.Text = "Index Data Window"
        '
        'AverageChk
        '
        Me.AverageChk.Location = New System.Drawing.Point(16, 136)
        Me.AverageChk.Size = New System.Drawing.Size(177, 17)
        Me.AverageChk.Text = "Average Window"
        '
        'IntegralChk
        '
        Me.IntegralChk.Location = New System.Drawing.Point(16, 120)
        Me.IntegralChk.Size = New System.Drawing.Size(169, 17)
        Me.IntegralChk.Text = "Integral Window"
        '
        'DerivChk
        '
        Me.DerivChk.Location = New System.Drawing.Point(16, 104)
        Me.DerivChk.Size = New System.Drawing.Size(177, 17)
        Me.DerivChk.Text = "Derivative Window"
        '
        'NormDiffChk
        '
        Me.NormDiffChk.Location = New System.Drawing.Point(16, 72)
        Me.NormDiffChk.Size = New System.Drawing.Size(177, 17)
        Me.NormDiffChk.Text = "Normalized Difference"
        '
        'RatioChk
        '
        Me.RatioChk.Location = New System.Drawing.Point(16, 56)
        Me.RatioChk.Size = New System.Drawing.Size(145, 17)
        Me.RatioChk.Text = "Ratio Window"
        '
        'SpectraChk
        '
        Me.SpectraChk.Checked = True
        Me.SpectraChk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SpectraChk.Location = New System.Drawing.Point(16, 24)
        Me.SpectraChk.Size = New System.Drawing.Size(161, 17)
        Me.SpectraChk.Text = "Main Window"
        '
        'btnPrintOk
        '
        Me.btnPrintOk.Location = New System.Drawing.Point(144, 176)
        Me.btnPrintOk.Size = New System.Drawing.Size(81, 25)
        Me.btnPrintOk.Text = "Print"
        '
        'btnPrintCancel
        '
        Me.btnPrintCancel.Location = New System.Drawing.Point(248, 176)
        Me.btnPrintCancel.Size = New System.Drawing.Size(81, 25)
        Me.btnPrintCancel.Text = "Cancel"
        '
        'lblPrintData
        '
        Me.lblPrintData.Text = "Select Data"
        '
        'lblPrinterSelect
        '
        Me.lblPrinterSelect.Location = New System.Drawing.Point(200, 0)
        Me.lblPrinterSelect.Size = New System.Drawing.Size(208, 22)
        Me.lblPrinterSelect.Text = "Select Printer"
        '
        'cbPrinter
        '
        Me.cbPrinter.Location = New System.Drawing.Point(200, 24)
        Me.cbPrinter.Size = New System.Drawing.Size(208, 22)
        '
        'lblPrintScaling
        '
        Me.lblPrintScaling.Location = New System.Drawing.Point(200, 80)
        Me.lblPrintScaling.Size = New System.Drawing.Size(208, 22)
        Me.lblPrintScaling.Text = "Select Print Scaling %"
        '
        'udPrintScaling
        '
        Me.udPrintScaling.Location = New System.Drawing.Point(200, 104)
        Me.udPrintScaling.Maximum = New Decimal(New Integer() {125, 0, 0, 0})
        Me.udPrintScaling.Minimum = New Decimal(New Integer() {75, 0, 0, 0})
        Me.udPrintScaling.Size = New System.Drawing.Size(208, 20)
        Me.udPrintScaling.Value = New Decimal(New Integer() {75, 0, 0, 0})
        '
        'PrinterForm
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(450, 208)
        Me.Controls.Add(Me.udPrintScaling)
        Me.Controls.Add(Me.lblPrintScaling)
        Me.Controls.Add(Me.cbPrinter)
        Me.Controls.Add(Me.lblPrinterSelect)
        Me.Controls.Add(Me.lblPrintData)
        Me.Controls.Add(Me.ExperimentalChk)
        Me.Controls.Add(Me.DiagnosticsChk)
        Me.Controls.Add(Me.IndexChk)
        Me.Controls.Add(Me.AverageChk)
        Me.Controls.Add(Me.IntegralChk)
        Me.Controls.Add(Me.DerivChk)
        Me.Controls.Add(Me.NormDiffChk)
        Me.Controls.Add(Me.RatioChk)
        Me.Controls.Add(Me.SpectraChk)
        Me.Controls.Add(Me.btnPrintOk)
        Me.Controls.Add(Me.btnPrintCancel)
        Me.Location = New System.Drawing.Point(162, 111)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Print"

    End Sub
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

End Class
