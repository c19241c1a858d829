' A modal dialog that builds a list of .spu files and, on Ok, hands that list to AverageFiles
' through global variables. Browse adds a picked file and selects it. Remove deletes the selected
' entry and reselects the last one. The list's selection event turns the Remove button on. Ok must
' fill gFilesToAverage and gAverageNameArray before AverageFiles runs. The buttons, the check box
' and the list all pass Escape and Enter to the same cancel and confirm actions.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class MultiFileMathDlg

    ''' <summary>
    ''' Holds the folder of the last file picked, so the next Browse opens there; it stays Nothing
    ''' until the first successful pick.
    ''' </summary>
    Private strLastPath As String

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        btnMFileCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Dim parentSize As Size = MDIForm1.DefInstance.Size
        Dim myFormSize As Size = Me.Size
        ' Centres using only the parent's size, not its position; a parent of 800x600 and a form
        ' of 400x300 give (200, 150). The / results are Doubles, narrowed to Integer under Option
        ' Strict Off.
        Me.Location = New Point(parentSize.Width / 2 - myFormSize.Width / 2, parentSize.Height / 2 - myFormSize.Height / 2)
        Cursor.Current = Cursors.Default
        ' The target point is the form's Left/Top plus Cancel's offsets inside the form, pushed 10
        ' pixels right of Cancel's left edge and 10 below its bottom.
        Dim MFileCancelPositionX As Integer = Me.Left + btnMFileCancel.Left + 10
        Dim MFileCancelPositionY As Integer = Me.Top + btnMFileCancel.Bottom + 10
        Bitsy.SetCursorPos(MFileCancelPositionX, MFileCancelPositionY)

    End Sub

    Private Sub btnMFileBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMFileBrowse.Click

        Dim Dlg As New System.Windows.Forms.OpenFileDialog

        Dlg.FileName = gstrDefaultDataFilename

        If strLastPath = Nothing Then
            Dlg.InitialDirectory = gstrDefaultDataPath
        Else
            Dlg.InitialDirectory = strLastPath
        End If
        'file must be a .spu file
        Dlg.Filter = "UniSpec Files (*.spu)|*.spu"

        If Dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            'set strLastPath in the case the path has changed
            strLastPath = System.IO.Path.GetDirectoryName(Dlg.FileName)
            Dim strFileExt As String = System.IO.Path.GetExtension(Dlg.FileName)

            ' The extension is compared in lower case, so ".SPU" is accepted too.
            If LCase(strFileExt) = ".spu" Then
                lbMFiles.Items.Add(Dlg.FileName)
                ' Selecting the new entry raises SelectedIndexChanged, which turns Remove on.
                lbMFiles.SelectedIndex = lbMFiles.Items.Count - 1
            Else
                VB.MsgBox("Selected file must be of type .spu", MsgBoxStyle.Exclamation, "UniSpec")
            End If
        End If
    End Sub

    Private Sub btnMFileOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMFileOk.Click
        Dim x As Integer
        Dim Msg As String

        If lbMFiles.Items.Count > 0 Then
            ' A Checked state is 1, so negating it gives -1, which is VB True; Unchecked gives 0.
            gOldShowStdError = -chkbxStdError.CheckState
            gFilesToAverage = lbMFiles.Items.Count
            ' ReDim takes the upper bound, so 3 files give slots 0 to 2.
            ReDim gAverageNameArray(gFilesToAverage - 1)
            'set the array with the filenames for the files to average
            For x = 0 To gFilesToAverage - 1
                gAverageNameArray(x) = lbMFiles.Items.Item(x)
            Next
            Cursor.Current = Cursors.WaitCursor
            Try
                AverageFiles()
                ' DialogResult is set only when averaging succeeds, which closes the modal dialog;
                ' after an exception the dialog stays open with its list intact.
                DialogResult = System.Windows.Forms.DialogResult.OK
            Catch ex As Exception
                Msg = String.Format("{0} Error averaging selected files.", ex.Message)
                DebugLogWriteLine(Msg, ETrace.eBreif)
                'Writes the message in the log and displays it in a dialog
                VB.MsgBox(Msg, MsgBoxStyle.Exclamation, "UniSpec")
            End Try
        Else
            VB.MsgBox("A least one file must be selected to compute average.", MsgBoxStyle.Exclamation, "UniSpec")
        End If

    End Sub

    Private Sub lbMFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbMFiles.SelectedIndexChanged
        ' Remove stays available while any entry exists, even if none is selected; the click
        ' handler checks the selection itself.
        If Me.lbMFiles.Items.Count > 0 Then
            Me.btnMFileRemove.Enabled = True
        Else
            Me.btnMFileRemove.Enabled = False
        End If
    End Sub

    Private Sub btnMFileRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMFileRemove.Click
        ' An index of -1 means nothing is selected, so the click does nothing.
        If Me.lbMFiles.SelectedIndex > -1 Then
            Me.lbMFiles.Items.RemoveAt(Me.lbMFiles.SelectedIndex)
            If Me.lbMFiles.Items.Count > 0 Then
                ' After a removal the last entry becomes the selection; for example, removing
                ' entry 1 of 3 leaves 2 entries and selects index 1.
                Me.lbMFiles.SelectedIndex = Me.lbMFiles.Items.Count - 1
            Else
                Me.lbMFiles.SelectedIndex = -1
            End If
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.btnMFileBrowse.Focus()
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' The typed character's code is compared with Keys values: Escape is 27 and Enter is 13,
        ' the same as the character codes.
        Select Case Asc(e.KeyChar)
            Case System.Windows.Forms.Keys.Escape
                'Cancel
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            Case System.Windows.Forms.Keys.Enter
                'Ok
                btnMFileOk_Click(Me, e)
        End Select
    End Sub

    Private Sub Buttons_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnMFileCancel.KeyPress, btnMFileRemove.KeyPress, btnMFileOk.KeyPress, btnMFileBrowse.KeyPress
        Select Case Asc(e.KeyChar)
            Case System.Windows.Forms.Keys.Escape
                'Cancel
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            Case System.Windows.Forms.Keys.Enter
                ' Enter runs the action of whichever button has focus, instead of always
                ' confirming.
                If btnMFileBrowse.Focused Then
                    btnMFileBrowse_Click(sender, e)
                ElseIf btnMFileRemove.Focused Then
                    btnMFileRemove_Click(sender, e)
                ElseIf btnMFileOk.Focused Then
                    btnMFileOk_Click(sender, e)
                ElseIf btnMFileCancel.Focused Then
                    DialogResult = System.Windows.Forms.DialogResult.Cancel
                End If
        End Select
    End Sub

    Private Sub NonButtons_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles chkbxStdError.KeyPress, lbMFiles.KeyPress
        Select Case Asc(e.KeyChar)
            Case System.Windows.Forms.Keys.Escape
                'Cancel
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            Case System.Windows.Forms.Keys.Enter
                ' On the check box or the list, Enter acts like Ok.
                btnMFileOk_Click(sender, e)
        End Select
    End Sub

End Class
