' Edits the measurement preferences in a dialog: scan settings, the auto-save file naming, the
' reference file and the per-view Y-axis scaling. cbxView holds YScaleStructure items; choosing
' one loads its min, max and auto flag into tbMinY, tbMaxY and cbxYScaleType, and edits to those
' controls write back into the selected item. The auto-integration button pushes intensity and
' averaging into VALDEBEX.GLOBAL, runs ACQUIRE.AutoSetIntegration and reads the results back into
' the spinners. The index of the last view chosen is kept in a shared field across dialog
' instances, and Esc and Enter are routed to Cancel and OK from most controls.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Public Class MeasurePrefsDlg
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.btnMeasurePrefsOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnMeasurePrefsCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Centers the dialog using only the two sizes, e.g. a 1000x800 main form and a 400x300
        ' dialog give (300, 250); the main form's own position is not added.
        Me.Location = New Point(CInt(MDIForm1.DefInstance.Size.Width / 2 - Me.Size.Width / 2), CInt(MDIForm1.DefInstance.Size.Height / 2 - Me.Size.Height / 2))
        Cursor.Current = Cursors.Default
        ' Parks the mouse pointer 10 pixels right of the OK button's left edge and 10 pixels below
        ' its bottom, measured from the form's Left and Top.
        Dim x As Integer = Left + btnMeasurePrefsOK.Left + 10
        Dim y As Integer = Top + btnMeasurePrefsOK.Bottom + 10
        Bitsy.SetCursorPos(x, y)

    End Sub

    ''' <summary>
    ''' Shared by every instance, so the view chosen when OK was last pressed comes back the next
    ''' time the dialog loads; boxed as Object and converted with CInt on use.
    ''' </summary>
    Private Shared ourLastAutoScaleIndexSelected As Object = 0

    ''' <summary>
    ''' Filling the text boxes here raises their TextChanged handlers, which write the same values
    ''' straight back, and setting cbxYScaleType raises its handler, whose guards do nothing because
    ''' the index already matches nAutoOn.
    ''' </summary>
    Private Sub cbxView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxView.SelectedIndexChanged

        Dim Combo As ComboBox = CType(sender, ComboBox)
        Dim activeViewItem As [GLOBAL].YScaleStructure = CType(Combo.SelectedItem, [GLOBAL].YScaleStructure)

        Me.tbMinY.Text = CStr(activeViewItem.nMin)
        Me.tbMaxY.Text = CStr(activeViewItem.nMax)
        ' nAutoOn of -1 maps to index 0 (automatic, limits locked); any other value maps to index
        ' 1 (manual, limits editable).
        If activeViewItem.nAutoOn = -1 Then
            Me.cbxYScaleType.SelectedIndex = 0
            Me.tbMinY.Enabled = False
            Me.tbMaxY.Enabled = False
        Else
            Me.cbxYScaleType.SelectedIndex = 1
            Me.tbMinY.Enabled = True
            Me.tbMaxY.Enabled = True
        End If

    End Sub

    Private Sub cbxYScaleType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxYScaleType.SelectedIndexChanged

        Dim Combo As ComboBox = CType(sender, ComboBox)
        Dim newSelectedIndex As Integer = Combo.SelectedIndex
        Dim activeViewItem As [GLOBAL].YScaleStructure = CType(Me.cbxView.SelectedItem, [GLOBAL].YScaleStructure)

        'User has changed the value of the ComboBox
        If (newSelectedIndex = 0) And Not (activeViewItem.nAutoOn = -1) Then
            'Update the combo to reflect the new selection
            activeViewItem.nAutoOn = -1
            Me.tbMinY.Enabled = False
            Me.tbMaxY.Enabled = False
        ElseIf (newSelectedIndex = 1) And (activeViewItem.nAutoOn = -1) Then
            'Update the combo to reflect the new selection
            activeViewItem.nAutoOn = 0
            Me.tbMinY.Enabled = True
            Me.tbMaxY.Enabled = True
        End If

    End Sub

    Private Sub tbMinY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbMinY.TextChanged

        Dim activeViewItem As [GLOBAL].YScaleStructure = CType(Me.cbxView.SelectedItem, [GLOBAL].YScaleStructure)
        Try
            ' Val reads the leading number and yields 0 for text such as "abc", so "12.5xyz" gives
            ' 12.5; any exception also falls back to 0.
            activeViewItem.nMin = CSng(Val(Me.tbMinY.Text))
        Catch TheException As System.Exception
            activeViewItem.nMin = 0
        End Try

    End Sub

    Private Sub tbMaxY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbMaxY.TextChanged

        Dim activeViewItem As [GLOBAL].YScaleStructure = CType(Me.cbxView.SelectedItem, [GLOBAL].YScaleStructure)

        Try
            activeViewItem.nMax = CSng(Val(Me.tbMaxY.Text))
        Catch TheException As System.Exception
            activeViewItem.nMax = 0
        End Try

    End Sub

    Private Sub btnMeasurePrefsOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMeasurePrefsOK.Click

        ' Stored only on OK, so cancelling leaves the remembered view unchanged.
        ourLastAutoScaleIndexSelected = Me.cbxView.SelectedIndex
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub MeasurePrefsDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Setting the index raises cbxView_SelectedIndexChanged, which fills the scaling controls
        ' for that view.
        cbxView.SelectedIndex = CInt(ourLastAutoScaleIndexSelected)
        udIntegrationTime.Focus()

    End Sub

    Private Sub btnAutoIntegration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoIntegration.Click
        Dim gOldShowSpectra As Object

        ' gShowSpectra is saved here and restored after the procedure, so whatever value it has
        ' during AutoSetIntegration does not remain afterwards.
        gOldShowSpectra = VALDEBEX.GLOBAL.gShowSpectra
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The spinner is scaled by 10 and clamped: 50.0 gives 500 and stays, 150.0 gives 1500 and
        ' becomes 1023, 5.0 gives 50 and becomes 0 because anything below 70 is zeroed.
        VALDEBEX.GLOBAL.gIntensity = CShort(udIntensity.Value * 10D)
        If VALDEBEX.GLOBAL.gIntensity > 1023 Then
            VALDEBEX.GLOBAL.gIntensity = 1023
        ElseIf VALDEBEX.GLOBAL.gIntensity < 70 Then
            VALDEBEX.GLOBAL.gIntensity = 0
        End If
        VALDEBEX.GLOBAL.gNumToAverage = CShort(udScansToAverage.Value)
        Call ACQUIRE.AutoSetIntegration()
        MsgBox("Integration procedure complete.", , "UniSpec")
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' Results come back scaled down by 10, e.g. an intensity of 1023 shows as 102.3 and an
        ' integration time of 250 shows as 25.0.
        udIntensity.Value = CDec(VALDEBEX.GLOBAL.gIntensity / 10)
        udScansToAverage.Value = VALDEBEX.GLOBAL.gNumToAverage
        udIntegrationTime.Value = CDec(VALDEBEX.GLOBAL.gIntegTime / 10.0#)
        VALDEBEX.GLOBAL.gShowSpectra = CBool(gOldShowSpectra)
        btnAutoIntegration.Focus()

    End Sub


    Private Sub btnExpandDefDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandDefDir.Click

        Dim SaveFileDialog1 As New SaveFileDialog

        ' The dialog starts from the folder and name already typed.
        SaveFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(udDefaultDirectory.Text)
        SaveFileDialog1.Filter = "UniSpec Files (*.spu)|*.spu"
        SaveFileDialog1.FileName = IO.Path.GetFileName(udDefaultDirectory.Text)
        ' There is only one filter.
        SaveFileDialog1.FilterIndex = 0

        If SaveFileDialog1.ShowDialog = DialogResult.OK Then
            udDefaultDirectory.Text = SaveFileDialog1.FileName
            ' A name without an extension gets ".spu" added, so "run1" becomes "run1.spu".
            If IO.Path.HasExtension(udDefaultDirectory.Text) = False Then
                udDefaultDirectory.Text = udDefaultDirectory.Text & ".spu"
            End If
        End If
        btnExpandDefDir.Focus()
    End Sub

    Private Sub btnExpandRCF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandRCF.Click

        Dim OpenFileDialog1 As New OpenFileDialog

        ' Same seeding and ".spu" rule as btnExpandDefDir_Click, but an existing file is picked
        ' for the reference file.
        OpenFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(tbRCF.Text)
        OpenFileDialog1.FileName = IO.Path.GetFileName(tbRCF.Text)
        OpenFileDialog1.Filter = "UniSpec Files (*.spu)|*.spu"

        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            tbRCF.Text = OpenFileDialog1.FileName
            If IO.Path.HasExtension(tbRCF.Text) = False Then
                tbRCF.Text = tbRCF.Text & ".spu"
            End If
        End If
        btnExpandRCF.Focus()
    End Sub

    ''' <summary>
    ''' Each radio handler forces the other to the opposite state; the second handler then finds the
    ''' pair already consistent, so the two never loop.
    ''' </summary>
    Private Sub rbAskForFileName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAskForFileName.CheckedChanged
        If rbAskForFileName.Checked Then
            rbUsePrefix.Checked = False
        Else
            rbUsePrefix.Checked = True
        End If
    End Sub

    Private Sub rbUsePrefix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbUsePrefix.CheckedChanged
        If rbUsePrefix.Checked Then
            rbAskForFileName.Checked = False
        Else
            rbAskForFileName.Checked = True
        End If
    End Sub

    Private Sub ckbxAutoSave_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbxAutoSave.CheckStateChanged

        ' The naming choices and prefix only matter when auto-save is on, so they are enabled only
        ' with it.
        If ckbxAutoSave.Checked Then
            rbAskForFileName.Enabled = True
            rbUsePrefix.Enabled = True
            tbFilePrefix.Enabled = True
        Else
            rbAskForFileName.Enabled = False
            rbUsePrefix.Enabled = False
            tbFilePrefix.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Form-level key handling: Esc cancels, and Enter behaves like pressing OK, which stores the
    ''' view index and sets DialogResult to OK.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'get the char that was typed
        Dim nChar As Integer = Asc(e.KeyChar)

        ' test for the various keys we want to capture
        Select Case nChar
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER
                Me.btnMeasurePrefsOK_Click(Me, e)
            Case Else
                'do nothing
        End Select
    End Sub

#Region "keypress handlers"

    ' Button Key Press (Esc = cancel, Enter = OK)
    Private Sub Button_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnMeasurePrefsOK.KeyPress, btnMeasurePrefsCancel.KeyPress, btnAutoIntegration.KeyPress, btnExpandDefDir.KeyPress, btnExpandRCF.KeyPress

        'get the char that was typed
        Dim nChar As Integer = Asc(e.KeyChar)

        ' test for the various keys we want to capture
        Select Case nChar
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER
                ' Enter Key --> Process Input
                If btnMeasurePrefsCancel.Focused Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                ElseIf btnMeasurePrefsOK.Focused Then
                    Me.btnMeasurePrefsOK_Click(sender, e)
                ElseIf btnAutoIntegration.Focused Then
                    Me.btnAutoIntegration_Click(sender, e)
                ElseIf btnExpandRCF.Focused Then
                    Me.btnExpandRCF_Click(sender, e)
                ElseIf btnExpandDefDir.Focused Then
                    Me.btnExpandDefDir_Click(sender, e)
                End If

            Case Else
                'do nothing
        End Select
    End Sub

    ' Combo Key Press (Esc = Cancel)
    Private Sub Combo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cbxYScaleType.KeyPress, cbxView.KeyPress

        'get the char that was typed
        Dim nChar As Integer = Asc(e.KeyChar)

        ' test for the various keys we want to capture
        Select Case nChar
            ' Enter is not handled for the combos, so it does not close the dialog from them.
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case Else
                'do nothing
        End Select

    End Sub

    ' NonButton Key Press (Esc = cancel, Enter = OK)
    Private Sub NonButton_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbRCF.KeyPress, tbFilePrefix.KeyPress, udDefaultDirectory.KeyPress, udScanDelay.KeyPress, udIntensity.KeyPress, ckbxRCF.KeyPress, ckbxAutoSave.KeyPress, udScansToAverage.KeyPress, udIntegrationTime.KeyPress, rbAskForFileName.KeyPress, rbUsePrefix.KeyPress, tbMinY.KeyPress, tbMaxY.KeyPress
        'get the char that was typed
        Dim nChar As Integer = Asc(e.KeyChar)
        ' test for the various keys we want to capture
        Select Case nChar
            Case KEY_ESCAPE
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            ' Enter in any field or checkbox confirms the whole dialog, just like clicking OK.
            Case KEY_ENTER
                btnMeasurePrefsOK_Click(sender, e)
            Case Else
                'do nothing
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Val returns 0 for non-numeric text, and e.Cancel is never set, so focus moves on whether or
    ''' not the message box is shown.
    ''' </summary>
    Private Sub tbMaxY_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbMaxY.Validating
        Try
            Val(tbMaxY.Text)
        Catch TheException As System.Exception

            MsgBox("Contents of max scaling must be a number.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "UniSpec")
        End Try

    End Sub

    ''' <summary>
    ''' Same check as tbMaxY_Validating, applied to the minimum field.
    ''' </summary>
    Private Sub tbMinY_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbMinY.Validating

        Try
            Val(tbMinY.Text)
        Catch TheException As System.Exception

            MsgBox("Contents of min scaling must be a number.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "UniSpec")
        End Try

    End Sub

End Class
