Partial Class KineticDefsForm
	Inherits System.Windows.Forms.Form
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
    Public WithEvents _Shape2_3 As System.Windows.Forms.Label
    Public WithEvents _Shape1_2 As System.Windows.Forms.Label
    Public WithEvents _Shape2_1 As System.Windows.Forms.Label
    Public WithEvents _Shape1_0 As System.Windows.Forms.Label
    Public WithEvents btnKinDefCancel As System.Windows.Forms.Button
    Public WithEvents btnKinDefOK As System.Windows.Forms.Button
    Public WithEvents pbExper As System.Windows.Forms.Panel
    Public WithEvents pbNDI As System.Windows.Forms.Panel
    Public WithEvents pbRatio As System.Windows.Forms.Panel
    Public WithEvents LabelND1 As System.Windows.Forms.Label
    Public WithEvents LabelRatio1 As System.Windows.Forms.Label
    Public WithEvents LabelND3 As System.Windows.Forms.Label
    Public WithEvents LabelND2 As System.Windows.Forms.Label
    Public WithEvents LabelRatio3 As System.Windows.Forms.Label
    Public WithEvents LabelRatio2 As System.Windows.Forms.Label
    Public WithEvents LabelEx4 As System.Windows.Forms.Label
    Public WithEvents LabelEx5 As System.Windows.Forms.Label
    Public WithEvents LabelEx2 As System.Windows.Forms.Label
    Public WithEvents LabelEx3 As System.Windows.Forms.Label
    Public WithEvents LabelEx1 As System.Windows.Forms.Label
    Public WithEvents LabelAv1 As System.Windows.Forms.Label
    Public WithEvents LabelInt1 As System.Windows.Forms.Label
    Public WithEvents LabelDer1 As System.Windows.Forms.Label
    Public WithEvents LabelAv2 As System.Windows.Forms.Label
    Public WithEvents LabelInt2 As System.Windows.Forms.Label
    Public WithEvents LabelDer2 As System.Windows.Forms.Label
    Public WithEvents tbNumerator As System.Windows.Forms.TextBox
    Public WithEvents tbDenominator As System.Windows.Forms.TextBox
    Public WithEvents rbRatioIntegral As System.Windows.Forms.RadioButton
    Public WithEvents rbRatioAverage As System.Windows.Forms.RadioButton
    Public WithEvents tbBandX As System.Windows.Forms.TextBox
    Public WithEvents tbBandY As System.Windows.Forms.TextBox
    Public WithEvents rbNormDiffIntegral As System.Windows.Forms.RadioButton
    Public WithEvents rbNormDiffAverage As System.Windows.Forms.RadioButton
    Public WithEvents tbBand1 As System.Windows.Forms.TextBox
    Public WithEvents tbBand2 As System.Windows.Forms.TextBox
    Public WithEvents tbBand3 As System.Windows.Forms.TextBox
    Public WithEvents tbBand4 As System.Windows.Forms.TextBox
    Public WithEvents lbOp1 As System.Windows.Forms.ListBox
    Public WithEvents lbOp2 As System.Windows.Forms.ListBox
    Public WithEvents lbOp3 As System.Windows.Forms.ListBox
    Public WithEvents rbExperIntegral As System.Windows.Forms.RadioButton
    Public WithEvents rbExperAverage As System.Windows.Forms.RadioButton
    Public WithEvents tbIntegral As System.Windows.Forms.TextBox
    Public WithEvents tbDerivative As System.Windows.Forms.TextBox
    Public WithEvents tbAverage As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(KineticDefsForm))
        Me.lbOp3 = New System.Windows.Forms.ListBox
        Me.lbOp2 = New System.Windows.Forms.ListBox
        Me.lbOp1 = New System.Windows.Forms.ListBox
        Me.tbBand3 = New System.Windows.Forms.TextBox
        Me.tbBand4 = New System.Windows.Forms.TextBox
        Me.tbBand1 = New System.Windows.Forms.TextBox
        Me.tbBand2 = New System.Windows.Forms.TextBox
        Me.btnKinDefCancel = New System.Windows.Forms.Button
        Me.btnKinDefOK = New System.Windows.Forms.Button
        Me.tbAverage = New System.Windows.Forms.TextBox
        Me.tbIntegral = New System.Windows.Forms.TextBox
        Me.tbDerivative = New System.Windows.Forms.TextBox
        Me.tbBandY = New System.Windows.Forms.TextBox
        Me.tbBandX = New System.Windows.Forms.TextBox
        Me.tbDenominator = New System.Windows.Forms.TextBox
        Me.tbNumerator = New System.Windows.Forms.TextBox
        Me.pbExper = New System.Windows.Forms.Panel
        Me.rbExperIntegral = New System.Windows.Forms.RadioButton
        Me.rbExperAverage = New System.Windows.Forms.RadioButton
        Me.pbNDI = New System.Windows.Forms.Panel
        Me.rbNormDiffIntegral = New System.Windows.Forms.RadioButton
        Me.rbNormDiffAverage = New System.Windows.Forms.RadioButton
        Me.pbRatio = New System.Windows.Forms.Panel
        Me.rbRatioIntegral = New System.Windows.Forms.RadioButton
        Me.rbRatioAverage = New System.Windows.Forms.RadioButton
        Me._Shape2_3 = New System.Windows.Forms.Label
        Me._Shape1_2 = New System.Windows.Forms.Label
        Me._Shape2_1 = New System.Windows.Forms.Label
        Me._Shape1_0 = New System.Windows.Forms.Label
        Me.LabelEx4 = New System.Windows.Forms.Label
        Me.LabelEx5 = New System.Windows.Forms.Label
        Me.LabelEx2 = New System.Windows.Forms.Label
        Me.LabelEx3 = New System.Windows.Forms.Label
        Me.LabelEx1 = New System.Windows.Forms.Label
        Me.LabelAv1 = New System.Windows.Forms.Label
        Me.LabelInt1 = New System.Windows.Forms.Label
        Me.LabelDer1 = New System.Windows.Forms.Label
        Me.LabelND1 = New System.Windows.Forms.Label
        Me.LabelRatio1 = New System.Windows.Forms.Label
        Me.LabelAv2 = New System.Windows.Forms.Label
        Me.LabelInt2 = New System.Windows.Forms.Label
        Me.LabelDer2 = New System.Windows.Forms.Label
        Me.LabelND3 = New System.Windows.Forms.Label
        Me.LabelND2 = New System.Windows.Forms.Label
        Me.LabelRatio3 = New System.Windows.Forms.Label
        Me.LabelRatio2 = New System.Windows.Forms.Label
        Me.lbOp3.Location = New System.Drawing.Point(464, 120)
        Me.lbOp3.Size = New System.Drawing.Size(40, 72)
        Me.lbOp2.Location = New System.Drawing.Point(328, 120)
        Me.lbOp2.Size = New System.Drawing.Size(40, 72)
        Me.lbOp1.Location = New System.Drawing.Point(192, 120)
        Me.lbOp1.Size = New System.Drawing.Size(40, 72)
        Me.tbBand3.AcceptsReturn = True
        Me.tbBand3.BackColor = System.Drawing.SystemColors.Window
        Me.tbBand3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBand3.Location = New System.Drawing.Point(400, 144)
        Me.tbBand3.MaxLength = 0
        Me.tbBand3.Size = New System.Drawing.Size(57, 22)
        Me.tbBand3.Text = ""
        Me.tbBand4.AcceptsReturn = True
        Me.tbBand4.BackColor = System.Drawing.SystemColors.Window
        Me.tbBand4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBand4.Location = New System.Drawing.Point(512, 144)
        Me.tbBand4.MaxLength = 0
        Me.tbBand4.Size = New System.Drawing.Size(57, 22)
        Me.tbBand4.Text = ""
        Me.tbBand1.AcceptsReturn = True
        Me.tbBand1.BackColor = System.Drawing.SystemColors.Window
        Me.tbBand1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBand1.Location = New System.Drawing.Point(128, 144)
        Me.tbBand1.MaxLength = 0
        Me.tbBand1.Size = New System.Drawing.Size(57, 22)
        Me.tbBand1.Text = ""
        Me.tbBand2.AcceptsReturn = True
        Me.tbBand2.BackColor = System.Drawing.SystemColors.Window
        Me.tbBand2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBand2.Location = New System.Drawing.Point(240, 144)
        Me.tbBand2.MaxLength = 0
        Me.tbBand2.Size = New System.Drawing.Size(57, 22)
        Me.tbBand2.Text = ""
        Me.btnKinDefCancel.Location = New System.Drawing.Point(528, 48)
        Me.btnKinDefCancel.Size = New System.Drawing.Size(81, 25)
        Me.btnKinDefCancel.Text = "Cancel"
        Me.btnKinDefOK.Location = New System.Drawing.Point(528, 8)
        Me.btnKinDefOK.Size = New System.Drawing.Size(81, 25)
        Me.btnKinDefOK.Text = "OK"
        Me.tbAverage.AcceptsReturn = True
        Me.tbAverage.BackColor = System.Drawing.SystemColors.Window
        Me.tbAverage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbAverage.Location = New System.Drawing.Point(456, 288)
        Me.tbAverage.MaxLength = 0
        Me.tbAverage.Size = New System.Drawing.Size(57, 22)
        Me.tbAverage.Text = ""
        Me.tbIntegral.AcceptsReturn = True
        Me.tbIntegral.BackColor = System.Drawing.SystemColors.Window
        Me.tbIntegral.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbIntegral.Location = New System.Drawing.Point(80, 288)
        Me.tbIntegral.MaxLength = 0
        Me.tbIntegral.Size = New System.Drawing.Size(57, 22)
        Me.tbIntegral.Text = ""
        Me.tbDerivative.AcceptsReturn = True
        Me.tbDerivative.BackColor = System.Drawing.SystemColors.Window
        Me.tbDerivative.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbDerivative.Location = New System.Drawing.Point(272, 288)
        Me.tbDerivative.MaxLength = 0
        Me.tbDerivative.Size = New System.Drawing.Size(56, 22)
        Me.tbDerivative.Text = ""
        Me.tbBandY.AcceptsReturn = True
        Me.tbBandY.BackColor = System.Drawing.SystemColors.Window
        Me.tbBandY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBandY.Location = New System.Drawing.Point(168, 88)
        Me.tbBandY.MaxLength = 0
        Me.tbBandY.Size = New System.Drawing.Size(57, 22)
        Me.tbBandY.Text = ""
        Me.tbBandX.AcceptsReturn = True
        Me.tbBandX.BackColor = System.Drawing.SystemColors.Window
        Me.tbBandX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbBandX.Location = New System.Drawing.Point(96, 88)
        Me.tbBandX.MaxLength = 0
        Me.tbBandX.Size = New System.Drawing.Size(57, 22)
        Me.tbBandX.Text = ""
        Me.tbDenominator.AcceptsReturn = True
        Me.tbDenominator.BackColor = System.Drawing.SystemColors.Window
        Me.tbDenominator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbDenominator.Location = New System.Drawing.Point(168, 32)
        Me.tbDenominator.MaxLength = 0
        Me.tbDenominator.Size = New System.Drawing.Size(57, 22)
        Me.tbDenominator.Text = ""
        Me.tbNumerator.AcceptsReturn = True
        Me.tbNumerator.BackColor = System.Drawing.SystemColors.Window
        Me.tbNumerator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbNumerator.Location = New System.Drawing.Point(96, 32)
        Me.tbNumerator.MaxLength = 0
        Me.tbNumerator.Size = New System.Drawing.Size(57, 22)
        Me.tbNumerator.Text = ""
        Me.pbExper.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pbExper.Controls.Add(Me.rbExperIntegral)
        Me.pbExper.Controls.Add(Me.rbExperAverage)
        Me.pbExper.Location = New System.Drawing.Point(264, 200)
        Me.pbExper.Size = New System.Drawing.Size(208, 32)
        Me.rbExperIntegral.Location = New System.Drawing.Point(0, 8)
        Me.rbExperIntegral.Size = New System.Drawing.Size(96, 17)
        Me.rbExperIntegral.Text = "Use Integral"
        Me.rbExperAverage.Location = New System.Drawing.Point(104, 8)
        Me.rbExperAverage.Size = New System.Drawing.Size(96, 17)
        Me.rbExperAverage.Text = "Use Average"
        Me.pbNDI.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pbNDI.Controls.Add(Me.rbNormDiffIntegral)
        Me.pbNDI.Controls.Add(Me.rbNormDiffAverage)
        Me.pbNDI.Location = New System.Drawing.Point(264, 83)
        Me.pbNDI.Size = New System.Drawing.Size(208, 32)
        Me.rbNormDiffIntegral.Location = New System.Drawing.Point(0, 8)
        Me.rbNormDiffIntegral.Size = New System.Drawing.Size(96, 17)
        Me.rbNormDiffIntegral.Text = "Use Integral"
        Me.rbNormDiffAverage.Location = New System.Drawing.Point(104, 8)
        Me.rbNormDiffAverage.Size = New System.Drawing.Size(96, 17)
        Me.rbNormDiffAverage.Text = "Use Average"
        Me.pbRatio.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pbRatio.Controls.Add(Me.rbRatioIntegral)
        Me.pbRatio.Controls.Add(Me.rbRatioAverage)
        Me.pbRatio.Location = New System.Drawing.Point(264, 27)
        Me.pbRatio.Size = New System.Drawing.Size(208, 32)
        Me.rbRatioIntegral.Location = New System.Drawing.Point(0, 8)
        Me.rbRatioIntegral.Size = New System.Drawing.Size(96, 17)
        Me.rbRatioIntegral.Text = "Use Integral"
        Me.rbRatioAverage.Location = New System.Drawing.Point(104, 8)
        Me.rbRatioAverage.Size = New System.Drawing.Size(96, 17)
        Me.rbRatioAverage.Text = "Use Average"
        Me._Shape2_3.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me._Shape2_3.Location = New System.Drawing.Point(576, 136)
        Me._Shape2_3.Size = New System.Drawing.Size(24, 33)
        Me._Shape2_3.Text = ")"
        Me._Shape1_2.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me._Shape1_2.ForeColor = System.Drawing.Color.Black
        Me._Shape1_2.Location = New System.Drawing.Point(296, 136)
        Me._Shape1_2.Size = New System.Drawing.Size(24, 33)
        Me._Shape1_2.Text = ")"
        Me._Shape1_2.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me._Shape2_1.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me._Shape2_1.Location = New System.Drawing.Point(376, 136)
        Me._Shape2_1.Size = New System.Drawing.Size(24, 33)
        Me._Shape2_1.Text = "("
        Me._Shape1_0.Font = New System.Drawing.Font("Tahoma", 20.0!, System.Drawing.FontStyle.Bold)
        Me._Shape1_0.ForeColor = System.Drawing.Color.Black
        Me._Shape1_0.Location = New System.Drawing.Point(104, 136)
        Me._Shape1_0.Size = New System.Drawing.Size(24, 33)
        Me._Shape1_0.Text = "("
        Me.LabelEx4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelEx4.Location = New System.Drawing.Point(400, 128)
        Me.LabelEx4.Size = New System.Drawing.Size(49, 17)
        Me.LabelEx4.Text = "Band 3"
        Me.LabelEx5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelEx5.Location = New System.Drawing.Point(512, 128)
        Me.LabelEx5.Size = New System.Drawing.Size(49, 17)
        Me.LabelEx5.Text = "Band 4"
        Me.LabelEx2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelEx2.Location = New System.Drawing.Point(128, 128)
        Me.LabelEx2.Size = New System.Drawing.Size(49, 17)
        Me.LabelEx2.Text = "Band 1"
        Me.LabelEx3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelEx3.Location = New System.Drawing.Point(240, 128)
        Me.LabelEx3.Size = New System.Drawing.Size(48, 17)
        Me.LabelEx3.Text = "Band 2"
        Me.LabelEx1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelEx1.Location = New System.Drawing.Point(8, 147)
        Me.LabelEx1.Size = New System.Drawing.Size(80, 17)
        Me.LabelEx1.Text = "Experimental"
        Me.LabelAv1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelAv1.Location = New System.Drawing.Point(384, 291)
        Me.LabelAv1.Size = New System.Drawing.Size(49, 16)
        Me.LabelAv1.Text = "Average"
        Me.LabelInt1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelInt1.Location = New System.Drawing.Point(8, 291)
        Me.LabelInt1.Size = New System.Drawing.Size(49, 16)
        Me.LabelInt1.Text = "Integral"
        Me.LabelDer1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelDer1.Location = New System.Drawing.Point(192, 291)
        Me.LabelDer1.Size = New System.Drawing.Size(64, 16)
        Me.LabelDer1.Text = "Derivative"
        Me.LabelND1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelND1.Location = New System.Drawing.Point(8, 83)
        Me.LabelND1.Size = New System.Drawing.Size(65, 29)
        Me.LabelND1.Text = "Normalized Difference"
        Me.LabelRatio1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelRatio1.Location = New System.Drawing.Point(8, 35)
        Me.LabelRatio1.Size = New System.Drawing.Size(41, 17)
        Me.LabelRatio1.Text = "Ratio"
        Me.LabelAv2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelAv2.Location = New System.Drawing.Point(456, 272)
        Me.LabelAv2.Size = New System.Drawing.Size(33, 17)
        Me.LabelAv2.Text = "Band"
        Me.LabelInt2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelInt2.Location = New System.Drawing.Point(80, 272)
        Me.LabelInt2.Size = New System.Drawing.Size(33, 17)
        Me.LabelInt2.Text = "Band"
        Me.LabelDer2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelDer2.Location = New System.Drawing.Point(272, 272)
        Me.LabelDer2.Size = New System.Drawing.Size(32, 17)
        Me.LabelDer2.Text = "Band"
        Me.LabelND3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelND3.Location = New System.Drawing.Point(168, 72)
        Me.LabelND3.Size = New System.Drawing.Size(49, 17)
        Me.LabelND3.Text = "Band Y"
        Me.LabelND2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelND2.Location = New System.Drawing.Point(96, 72)
        Me.LabelND2.Size = New System.Drawing.Size(49, 17)
        Me.LabelND2.Text = "Band X"
        Me.LabelRatio3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelRatio3.Location = New System.Drawing.Point(168, 16)
        Me.LabelRatio3.Size = New System.Drawing.Size(81, 17)
        Me.LabelRatio3.Text = "Denominator"
        Me.LabelRatio2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelRatio2.Location = New System.Drawing.Point(96, 16)
        Me.LabelRatio2.Size = New System.Drawing.Size(65, 17)
        Me.LabelRatio2.Text = "Numerator"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(626, 336)
        Me.Controls.Add(Me.LabelRatio1)
        Me.Controls.Add(Me.LabelRatio2)
        Me.Controls.Add(Me.tbNumerator)
        Me.Controls.Add(Me.LabelRatio3)
        Me.Controls.Add(Me.tbDenominator)
        Me.Controls.Add(Me.pbRatio)
        Me.Controls.Add(Me.LabelND1)
        Me.Controls.Add(Me.LabelND2)
        Me.Controls.Add(Me.tbBandX)
        Me.Controls.Add(Me.LabelND3)
        Me.Controls.Add(Me.tbBandY)
        Me.Controls.Add(Me.pbNDI)
        Me.Controls.Add(Me.LabelEx1)
        Me.Controls.Add(Me._Shape1_0)
        Me.Controls.Add(Me.LabelEx2)
        Me.Controls.Add(Me.tbBand1)
        Me.Controls.Add(Me.lbOp1)
        Me.Controls.Add(Me.LabelEx3)
        Me.Controls.Add(Me.tbBand2)
        Me.Controls.Add(Me._Shape1_2)
        Me.Controls.Add(Me.lbOp2)
        Me.Controls.Add(Me._Shape2_1)
        Me.Controls.Add(Me.LabelEx4)
        Me.Controls.Add(Me.tbBand3)
        Me.Controls.Add(Me.lbOp3)
        Me.Controls.Add(Me.LabelEx5)
        Me.Controls.Add(Me.tbBand4)
        Me.Controls.Add(Me.pbExper)
        Me.Controls.Add(Me._Shape2_3)
        Me.Controls.Add(Me.LabelInt1)
        Me.Controls.Add(Me.LabelInt2)
        Me.Controls.Add(Me.tbIntegral)
        Me.Controls.Add(Me.LabelDer1)
        Me.Controls.Add(Me.LabelDer2)
        Me.Controls.Add(Me.tbDerivative)
        Me.Controls.Add(Me.LabelAv1)
        Me.Controls.Add(Me.LabelAv2)
        Me.Controls.Add(Me.tbAverage)
        Me.Controls.Add(Me.btnKinDefOK)
        Me.Controls.Add(Me.btnKinDefCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(2, 52)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Kinetic Definitions"
    End Sub
#End Region
End Class
