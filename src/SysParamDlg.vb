' Dialog for editing system parameters: three numeric coefficients, a COM port choice and two
' check boxes. On construction it centres itself from the main MDI form's size and moves the mouse
' pointer just below the OK button. Enter and Escape close it with OK or Cancel from any of its
' controls. Each coefficient box must parse as a number before focus can leave it. A separate
' button resets the detector by pulsing a GPIO line.
#Region "Imports Statements"
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading
#End Region

Public Class SysParamDlg

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        'Center the dialog on the MDIForm1
        Dim sizParent As Size = MDIForm1.DefInstance.Size
        Dim sizDlg As Size = Me.Size
        ' Only the two sizes are used, not the parent's position, and the Double results of / are
        ' converted to Integer; e.g. parent 240x320 and dialog 200x100 give (20, 110).
        Me.Location = New Point(((sizParent.Width / 2) - (sizDlg.Width / 2)), _
                                ((sizParent.Height / 2) - (sizDlg.Height / 2)))

        Cursor.Current = System.Windows.Forms.Cursors.Default
        ' Bug 40, support mouse for CentreCF
        Dim x As System.Int32 = Me.Left + btnSysParamOK.Left + 10
        Dim y As System.Int32 = Me.Top + btnSysParamOK.Bottom + 10
        Bitsy.SetCursorPos(x, y)

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

      'set the buttons to be default button ids
      Me.btnSysParamOK.DialogResult = Windows.Forms.DialogResult.OK
      Me.btnSysParamCancel.DialogResult = Windows.Forms.DialogResult.Cancel

      ' Starts editing at coefficient A.
      tbCoefA.Focus()

    End Sub

#Region "Key Handlers"
    'handle dialog-wide keypresses
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Assigning DialogResult on a modal form closes it, so either key ends the dialog.
        Select Case Asc(e.KeyChar)
            Case KEY_ESCAPE         'escape keydown behavior
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER         'enter keydown behavior
                Me.DialogResult = Windows.Forms.DialogResult.OK
        End Select

    End Sub

    'handle keypress for controls that can't respond to key events
    Private Sub NonButton_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbCoefC.KeyPress, tbCoefB.KeyPress, tbCoefA.KeyPress, cbxComPort.KeyPress, ckbxDarkCorrection.KeyPress, ckbxBeep.KeyPress

        ' The same Enter/Escape mapping for the text boxes, combo box and check boxes, so those
        ' keys close the dialog from them too.
        Select Case Asc(e.KeyChar)
            Case KEY_ESCAPE         'escape keydown behavior
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER         'enter keydown behavior
                Me.DialogResult = Windows.Forms.DialogResult.OK
        End Select


    End Sub

    'handle button keypress events
    Private Sub Button_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnSysParamCancel.KeyPress, btnSysParamOK.KeyPress

        Select Case Asc(e.KeyChar)
            Case KEY_ESCAPE         'escape keydown behavior
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER         'enter keydown behavior
                ' Enter takes the result of whichever button has focus; if neither has focus,
                ' nothing is set and the dialog stays open.
                If btnSysParamOK.Focused Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                ElseIf btnSysParamCancel.Focused Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                End If
        End Select

    End Sub

#End Region

#Region "Validating"
    'handle text field validation events
    'coeficient a
    Private Sub tbCoefA_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbCoefA.Validating

        Try
            ' The parsed value is discarded; only whether CDbl throws matters, and empty or
            ' non-numeric text does.
            Dim nVal As Double = CDbl(tbCoefA.Text)
        Catch exc As Exception
            MsgBox("Coefficient A must be a number.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "UniSpec")
            ' Cancelling the Validating event keeps focus in the box until the text parses.
            e.Cancel = True
            Exit Sub
        End Try
    End Sub
    'coeficient b
    Private Sub tbCoefB_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbCoefB.Validating

        Try
            Dim nVal As Double = CDbl(tbCoefB.Text)
        Catch exc As Exception
            MsgBox("Coefficient B must be a number.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "UniSpec")
            e.Cancel = True
            Exit Sub
        End Try
    End Sub
    'coeficient c
    Private Sub tbCoefC_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbCoefC.Validating

        Try
            Dim nVal As Double = CDbl(tbCoefC.Text)
        Catch exc As Exception
            MsgBox("Coefficient C must be a number.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "UniSpec")
            e.Cancel = True
            Exit Sub
        End Try
    End Sub

#End Region

    Private Sub btnResetDetector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetDetector.Click
        Try
            ' Opens the existing device (3 = OPEN_EXISTING) for read and write (&HC0000000), with
            ' no sharing.
            Dim hGPIO As IntPtr = Bitsy.CreateFile("GPI5:", &HC0000000, 0, Nothing, _
            3, 0, _
            Nothing)
            ' -1 is the Win32 invalid-handle value.
            If hGPIO = New IntPtr(-1) Then Throw New System.IO.IOException("GPI5: could not be opened.")
            Dim n As Int32
            Dim temp As Byte = 0
            ' Drives the line to 0, holds it for 5 seconds on the UI thread, then back to 1.
            Bitsy.WriteFile(hGPIO, temp, 1, n, Nothing)
            Thread.Sleep(5000)
            temp = 1
            Bitsy.WriteFile(hGPIO, temp, 1, n, Nothing)
            Bitsy.CloseHandle(hGPIO)
        Catch exc As Exception
            ' Any failure, including the open failure above, is reported with the full exception
            ' text.
            MsgBox("Error reseting UniSpec detector: " + exc.ToString())
        End Try
    End Sub

End Class
