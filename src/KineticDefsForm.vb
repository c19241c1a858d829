' A dialog that edits the shared gIndexVal settings and the gUseAverage flags, then saves them
' with WriteIni. On load it copies the stored values into text boxes, operator lists and radio
' buttons. On OK it parses them back into the same fields. One form is shared through the lazily
' built DefInstance, and the constructor registers itself as that instance only while DefInstance
' is creating it. Escape and Enter typed in the buttons, the fields or the form itself either
' cancel the dialog or run the OK handler.
Imports OpenNETCF
Imports System.Runtime.InteropServices


Friend Class KineticDefsForm
	Inherits System.Windows.Forms.Form
	Public Sub New()
		MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            End If
        End If
		'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The order of these entries sets the index later stored in Op1 to Op3: 0 is plus, 1
        ' minus, 2 times and 3 divide.
        lbOp1.Items.Add(" +")
        lbOp1.Items.Add(" -")
        lbOp1.Items.Add(" *")
        lbOp1.Items.Add(" /")
        lbOp2.Items.Add(" +")
        lbOp2.Items.Add(" -")
        lbOp2.Items.Add(" *")
        lbOp2.Items.Add(" /")
        lbOp3.Items.Add(" +")
        lbOp3.Items.Add(" -")
        lbOp3.Items.Add(" *")
        lbOp3.Items.Add(" /")

        Dim x, y As Integer
        Dim p As Size
        Dim p2 As Size
        p = MDIForm1.DefInstance.Size
        p2 = Me.Size
        ' The position comes from the two sizes only, not from the MDI form's location. For
        ' example, an 800x600 parent and a 200x100 dialog give (300, 250).
        Me.Location = New Point(CInt(p.Width / 2 - p2.Width / 2), CInt(p.Height / 2 - p2.Height / 2))
        Cursor.Current = Cursors.Default
        ' The pointer lands 10 pixels right of the OK button's left edge and 10 below its bottom.
        ' The button's offsets within the form are added to the form's Left and Top.
        x = Me.Left + btnKinDefOK.Left + 10
        y = Me.Top + btnKinDefOK.Bottom + 10
        Bitsy.SetCursorPos(x, y)
    End Sub
	Private Shared m_vb6FormDefInstance As KineticDefsForm
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As KineticDefsForm
		Get
			' The flag is raised around New so that the constructor knows it is being built for
			' the shared slot.
			If m_vb6FormDefInstance Is Nothing Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New KineticDefsForm
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As KineticDefsForm)
			' Setting Nothing makes the next Get build a fresh form.
			m_vb6FormDefInstance = Value
		End Set
    End Property
    ''' <summary>
    ''' Val reads only the leading number, so "12abc" gives 12 and blank text gives 0. CShort then
    ''' rounds the result, and values outside -32768..32767 throw, so the Catch stores 0. For
    ''' example, "40000" becomes 0.
    ''' </summary>
    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnKinDefOK.Click
        Try
            gIndexVal.RatioNumerator = CShort(Val(tbNumerator.Text))
        Catch
            gIndexVal.RatioNumerator = 0
        End Try
        Try
            gIndexVal.RatioDenominator = CShort(Val(tbDenominator.Text))
        Catch
            gIndexVal.RatioDenominator = 0
        End Try
        Try
            gIndexVal.NormDiffX = CShort(Val(tbBandX.Text))
        Catch
            gIndexVal.NormDiffX = 0
        End Try
        Try
            gIndexVal.NormDiffY = CShort(Val(tbBandY.Text))
        Catch
            gIndexVal.NormDiffY = 0
        End Try
        Try
            gIndexVal.Band1 = CShort(Val(tbBand1.Text))
        Catch
            gIndexVal.Band1 = 0
        End Try
        Try
            gIndexVal.Band2 = CShort(Val(tbBand2.Text))
        Catch
            gIndexVal.Band2 = 0
        End Try
        Try
            gIndexVal.Band3 = CShort(Val(tbBand3.Text))
        Catch
            gIndexVal.Band3 = 0
        End Try
        Try
            gIndexVal.Band4 = CShort(Val(tbBand4.Text))
        Catch
            gIndexVal.Band4 = 0
        End Try

        ' With nothing selected, SelectedIndex is -1, and that is stored as is.
        gIndexVal.Op1 = CShort(lbOp1.SelectedIndex)
        gIndexVal.Op2 = CShort(lbOp2.SelectedIndex)
        gIndexVal.Op3 = CShort(lbOp3.SelectedIndex)

        Try
            gIndexVal.Derivative = CShort(Val(tbDerivative.Text))
        Catch
            gIndexVal.Derivative = 0
        End Try
        Try
            gIndexVal.Integral = CShort(Val(tbIntegral.Text))
        Catch
            gIndexVal.Integral = 0
        End Try
        Try
            gIndexVal.Average = CShort(Val(tbAverage.Text))
        Catch
            gIndexVal.Average = 0
        End Try
        ' CShort(True) is -1 and CShort(False) is 0, so each flag holds -1 or 0.
        gUseAverage(gkRatioIndex) = CShort(rbRatioAverage.Checked)
        gUseAverage(gkNormDiffIndex) = CShort(rbNormDiffAverage.Checked)
        gUseAverage(gkExperimentalIndex) = CShort(rbExperAverage.Checked)

        ' The settings are saved before DialogResult is set, which closes the dialog.
        Call WriteIni()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnKinDefCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub KineticDefsForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Str puts a leading space before non-negative numbers, so 5 shows as " 5". Val skips that
        ' space when OK reads it back.
        tbNumerator.Text = Str(gIndexVal.RatioNumerator)
        tbDenominator.Text = Str(gIndexVal.RatioDenominator)
        tbBandX.Text = Str(gIndexVal.NormDiffX)
        tbBandY.Text = Str(gIndexVal.NormDiffY)
        tbBand1.Text = Str(gIndexVal.Band1)
        tbBand2.Text = Str(gIndexVal.Band2)
        tbBand3.Text = Str(gIndexVal.Band3)
        tbBand4.Text = Str(gIndexVal.Band4)

        lbOp1.SelectedIndex = gIndexVal.Op1
        lbOp2.SelectedIndex = gIndexVal.Op2
        lbOp3.SelectedIndex = gIndexVal.Op3

        tbDerivative.Text = Str(gIndexVal.Derivative)
        tbIntegral.Text = Str(gIndexVal.Integral)
        tbAverage.Text = Str(gIndexVal.Average)

        ' Not on the Short flag is bitwise, so -1 becomes 0 and 0 becomes -1. A stored -1 checks
        ' Average and leaves Integral unchecked, and 0 does the reverse.
        rbRatioAverage.Checked = (gUseAverage(gkRatioIndex) <> 0)
        rbRatioIntegral.Checked = ((Not gUseAverage(gkRatioIndex)) <> 0)
        rbNormDiffAverage.Checked = (gUseAverage(gkNormDiffIndex) <> 0)
        rbNormDiffIntegral.Checked = ((Not gUseAverage(gkNormDiffIndex)) <> 0)
        rbExperAverage.Checked = (gUseAverage(gkExperimentalIndex) <> 0)
        rbExperIntegral.Checked = ((Not gUseAverage(gkExperimentalIndex)) <> 0)

        tbNumerator.Focus()
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub Button_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnKinDefCancel.KeyPress, btnKinDefOK.KeyPress
        ' The key's character code is compared with the shared key constants.
        Select Case Asc(e.KeyChar)
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER
                ' Enter acts on whichever button has focus. The OK path sets DialogResult through
                ' OK_Click.
                If btnKinDefCancel.Focused() Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                ElseIf btnKinDefOK.Focused() Then
                    Call OK_Click(sender, e)
                End If
        End Select
    End Sub

    Private Sub NonButton_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbNumerator.KeyPress, tbDenominator.KeyPress, tbDerivative.KeyPress, tbIntegral.KeyPress, tbAverage.KeyPress, tbBand1.KeyPress, tbBand2.KeyPress, _
    tbBand3.KeyPress, tbBand4.KeyPress, tbBandX.KeyPress, tbBandY.KeyPress, lbOp1.KeyPress, lbOp2.KeyPress, lbOp3.KeyPress, rbExperAverage.KeyPress, rbExperIntegral.KeyPress, rbRatioAverage.KeyPress, rbRatioIntegral.KeyPress, rbNormDiffAverage.KeyPress, rbNormDiffIntegral.KeyPress
        ' Enter in any field commits the whole form as if OK were pressed.
        Select Case Asc(e.KeyChar)
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER
                Call OK_Click(sender, e)
        End Select
    End Sub
    ''' <summary>
    ''' This handles keys that reach the form itself and maps them the same way the controls do.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER
                Call OK_Click(Me, e)
        End Select
    End Sub
End Class
