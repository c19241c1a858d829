' Lets the user pick two .spu spectra files, mark each as raw, reference or reflectance, and run
' an add, subtract, multiply, divide or transform on the pair. The shared fields keep the last
' paths and types between openings: the constructor restores them and SetupSpectra writes them
' back. Every operation runs in the same order. ValidateFiles checks the files, then gMathOp is
' set, SetupSpectra fills gSpectra entries eData2 and eData3, ProcessMathFiles runs, and the
' dialog closes with OK. Key handlers map Escape to Cancel and Enter on a focused button to that
' button's click.
Option Strict Off
Option Explicit On 

Public Class BiFileMathDlg
    ''' <summary>
    ''' Shared, so the paths outlive each dialog instance. An empty string means nothing has been
    ''' chosen yet, and the constructor then uses the default data path and filename.
    ''' </summary>
    Shared ourFile1Path As String = ""
    Shared ourFile2Path As String = ""
    ''' <summary>
    ''' Each holds an EUnISpec_DATATYPE value as a Short. Zero means unset, and the constructor
    ''' turns it into eRaw before checking a radio button.
    ''' </summary>
    Shared ourFile1DataType, ourFile2DataType As Short

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Because the Cancel button carries DialogResult.Cancel, clicking it closes the modal
        ' dialog without a click handler.
        Me.btnMath2Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Dim myCursorX, myCursorY As Integer
        Dim myParentSize As System.Drawing.Size


        ' The location comes only from the parent's size, not its position, with Option Strict Off
        ' turning the halved values into integers. For example, a 800x600 parent and a 400x300
        ' dialog give (200, 150).
        myParentSize = MDIForm1.DefInstance.Size
        Me.Location = New System.Drawing.Point(myParentSize.Width / 2 - Me.Size.Width / 2, myParentSize.Height / 2 - Me.Size.Height / 2)


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' The pointer target is the form's Left/Top plus the Cancel button's Left and Bottom, plus
        ' 10 pixels each way.
        myCursorX = Me.Left + Me.btnMath2Cancel.Left + 10
        myCursorY = Me.Top + Me.btnMath2Cancel.Bottom + 10
        Call Bitsy.SetCursorPos(myCursorX, myCursorY)

        If ourFile1DataType = 0 Then
            ourFile1DataType = EUnISpec_DATATYPE.eRaw
        End If

        If ourFile2DataType = 0 Then
            ourFile2DataType = EUnISpec_DATATYPE.eRaw
        End If

        ' A stored value outside the three listed cases leaves every File1 radio button unchecked.
        Select Case ourFile1DataType
            Case EUnISpec_DATATYPE.eRaw
                rbFile1Raw.Checked = True
            Case EUnISpec_DATATYPE.eRef
                rbFile1Reference.Checked = True
            Case EUnISpec_DATATYPE.eRefl
                rbFile1Reflectance.Checked = True
        End Select
        Select Case ourFile2DataType
            Case EUnISpec_DATATYPE.eRaw
                rbFile2Raw.Checked = True
            Case EUnISpec_DATATYPE.eRef
                rbFile2Reference.Checked = True
            Case EUnISpec_DATATYPE.eRefl
                rbFile2Reflectance.Checked = True
        End Select


        ' Only an empty remembered path falls back to the default, so a path from an earlier
        ' opening is shown again even if that file no longer exists.
        If ourFile1Path = "" Then
            ourFile1Path = gstrDefaultDataPath & "\" & gstrDefaultDataFilename
        End If
        tbFile1.Text = ourFile1Path
        If ourFile2Path = "" Then
            ourFile2Path = gstrDefaultDataPath & "\" & gstrDefaultDataFilename
        End If
        tbFile2.Text = ourFile2Path

    End Sub

    ''' <summary>
    ''' Opens the file dialog at the folder and name currently in tbFile1. Only a file whose
    ''' extension is .spu replaces the text box. Any other choice shows a warning and keeps the old
    ''' text, and cancelling changes nothing.
    ''' </summary>
    Private Sub btnMath2Browse1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMath2Browse1.Click
        Dim SpectraOpenFileDialog As New System.Windows.Forms.OpenFileDialog
        Dim strDefaultFileName As String
        Dim strDefaultPath As String

        strDefaultPath = System.IO.Path.GetDirectoryName(tbFile1.Text)
        strDefaultFileName = System.IO.Path.GetFileName(tbFile1.Text)
        SpectraOpenFileDialog.InitialDirectory = strDefaultPath
        SpectraOpenFileDialog.FileName = strDefaultFileName
        SpectraOpenFileDialog.Filter = "UniSpec Files (*.spu)|*.spu"

        If (SpectraOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            'Check for Proper extension
            strDefaultPath = System.IO.Path.GetDirectoryName(SpectraOpenFileDialog.FileName)
            strDefaultFileName = System.IO.Path.GetFileName(SpectraOpenFileDialog.FileName)
            ' The extension is compared in lower case, so a name ending in ".SPU" is taken too.
            If LCase(System.IO.Path.GetExtension(SpectraOpenFileDialog.FileName)) = ".spu" Then
                Me.tbFile1.Text = SpectraOpenFileDialog.FileName
            Else
                MsgBox("Selected file must be of type .spu", MsgBoxStyle.Exclamation, "UniSpec")
            End If
            btnMath2Browse1.Focus()
        End If

    End Sub


    ''' <summary>
    ''' Mirrors btnMath2Browse1_Click for tbFile2, with the same extension check and warning.
    ''' </summary>
    Private Sub btnMath2Browse2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMath2Browse2.Click
        Dim SpectraOpenFileDialog As New System.Windows.Forms.OpenFileDialog
        Dim strDefaultFileName As String
        Dim strDefaultPath As String

        strDefaultPath = System.IO.Path.GetDirectoryName(tbFile2.Text)
        strDefaultFileName = System.IO.Path.GetFileName(tbFile2.Text)
        SpectraOpenFileDialog.InitialDirectory = strDefaultPath
        SpectraOpenFileDialog.FileName = strDefaultFileName
        SpectraOpenFileDialog.Filter = "UniSpec Files (*.spu)|*.spu"

        If (SpectraOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            'Check for Proper extension
            strDefaultPath = System.IO.Path.GetDirectoryName(SpectraOpenFileDialog.FileName)
            strDefaultFileName = System.IO.Path.GetFileName(SpectraOpenFileDialog.FileName)
            If LCase(System.IO.Path.GetExtension(SpectraOpenFileDialog.FileName)) = ".spu" Then
                Me.tbFile2.Text = SpectraOpenFileDialog.FileName
            Else
                MsgBox("Selected file must be of type .spu", MsgBoxStyle.Exclamation, "UniSpec")
            End If
            btnMath2Browse2.Focus()
        End If

    End Sub

    ''' <summary>
    ''' ValidateFiles runs first, so if a file is missing no global is touched and the dialog stays
    ''' open. SetupSpectra must come before ProcessMathFiles because it fills the file names and
    ''' types in gSpectra.
    ''' </summary>
    Private Sub btnMath2Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMath2Add.Click
        If ValidateFiles() = True Then
            gMathOp = EUniSpecMath.eAdd
            SetupSpectra()
            ProcessMathFiles()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as Add, with eSubtract as the operation.
    ''' </summary>
    Private Sub btnMath2Subtract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMath2Subtract.Click
        If ValidateFiles() = True Then
            gMathOp = EUniSpecMath.eSubtract
            SetupSpectra()
            ProcessMathFiles()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as Add, with eMultiply as the operation.
    ''' </summary>
    Private Sub btnMath2Multiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMath2Multiply.Click
        If ValidateFiles() = True Then
            gMathOp = EUniSpecMath.eMultiply
            SetupSpectra()
            ProcessMathFiles()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as Add, with eDivide as the operation.
    ''' </summary>
    Private Sub btnMath2Devide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMath2Devide.Click
        If ValidateFiles() = True Then
            gMathOp = EUniSpecMath.eDivide
            SetupSpectra()
            ProcessMathFiles()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Seeds the transform dialog's A, B and C boxes from the global coefficients. If that dialog
    ''' does not return OK, focus goes back to this button and no global is changed. On OK the zero
    ''' checks below read gTransFormA and gTransFormB after the dialog has closed.
    ''' </summary>
    Private Sub btnMath2Trans_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMath2Trans.Click
        Dim TransDlg As New TransDlgForm
        Dim nX As Integer

        If ValidateFiles() = True Then

            TransDlg.ABox.Text = CStr(gTransFormA)
            TransDlg.BBox.Text = CStr(gTransFormB)
            TransDlg.CBox.Text = CStr(gTransFormC)

            If (TransDlg.ShowDialog() <> Windows.Forms.DialogResult.OK) Then
                btnMath2Trans.Focus()
            Else
                gMathOp = EUniSpecMath.eTransform
                SetupSpectra()

                'zero out invalid data due to 0 coefficient
                If gTransFormA = 0.0F Then
                    ' 0 To 256 is inclusive, so 257 entries of the row are set to 0.
                    For nX = 0 To 256
                        gDataArray(EUnISpec_DATASET.eData2, nX) = 0.0F
                    Next nX
                End If
                If gTransFormB = 0.0F Then
                    For nX = 0 To 256
                        gDataArray(EUnISpec_DATASET.eData3, nX) = 0.0F
                    Next nX
                End If


                ProcessMathFiles()

                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End If
        ' TransDlg is created before validation, so it is disposed on every path, including a
        ' failed file check.
        TransDlg.Dispose()
    End Sub

    ''' <summary>
    ''' Resets gnValidSpectra to 0 and maps File1 to dataset eData2 and File2 to eData3. It also
    ''' copies the paths and chosen types into the shared fields, so the next opening of the dialog
    ''' restores them. If no radio button in a group is checked, that file keeps its previously
    ''' stored type.
    ''' </summary>
    Private Sub SetupSpectra()
        gnValidSpectra = 0

        gSpectra(EUnISpec_DATASET.eData2).FileName = tbFile1.Text
        gSpectra(EUnISpec_DATASET.eData3).FileName = tbFile2.Text
        ourFile1Path = tbFile1.Text
        ourFile2Path = tbFile2.Text

        If Me.rbFile1Raw.Checked = True Then
            ourFile1DataType = EUnISpec_DATATYPE.eRaw
        ElseIf Me.rbFile1Reference.Checked = True Then
            ourFile1DataType = EUnISpec_DATATYPE.eRef
        ElseIf Me.rbFile1Reflectance.Checked = True Then
            ourFile1DataType = EUnISpec_DATATYPE.eRefl
        End If
        gSpectra(EUnISpec_DATASET.eData2).SpectraType = ourFile1DataType

        If Me.rbFile2Raw.Checked = True Then
            ourFile2DataType = EUnISpec_DATATYPE.eRaw
        ElseIf Me.rbFile2Reference.Checked = True Then
            ourFile2DataType = EUnISpec_DATATYPE.eRef
        ElseIf Me.rbFile2Reflectance.Checked = True Then
            ourFile2DataType = EUnISpec_DATATYPE.eRefl
        End If
        gSpectra(EUnISpec_DATASET.eData3).SpectraType = ourFile2DataType
    End Sub

    ''' <summary>
    ''' Each radio handler unchecks the other two buttons of the same file when its own button
    ''' becomes checked, so at most one type per file stays selected. Unchecking a button raises
    ''' that button's handler, which does nothing because it acts only on Checked = True.
    ''' </summary>
    Private Sub rbFile1Raw_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFile1Raw.CheckedChanged
        If Me.rbFile1Raw.Checked = True Then
            Me.rbFile1Reference.Checked = False
            Me.rbFile1Reflectance.Checked = False
        End If
    End Sub

    Private Sub rbFile1Reference_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFile1Reference.CheckedChanged
        If Me.rbFile1Reference.Checked = True Then
            Me.rbFile1Raw.Checked = False
            Me.rbFile1Reflectance.Checked = False
        End If
    End Sub

    Private Sub rbFile1Reflectance_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFile1Reflectance.CheckedChanged
        If Me.rbFile1Reflectance.Checked = True Then
            Me.rbFile1Raw.Checked = False
            Me.rbFile1Reference.Checked = False
        End If
    End Sub

    Private Sub rbFile2Raw_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFile2Raw.CheckedChanged
        If Me.rbFile2Raw.Checked = True Then
            Me.rbFile2Reference.Checked = False
            Me.rbFile2Reflectance.Checked = False
        End If
    End Sub

    Private Sub rbFile2Reference_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFile2Reference.CheckedChanged
        If Me.rbFile2Reference.Checked = True Then
            Me.rbFile2Raw.Checked = False
            Me.rbFile2Reflectance.Checked = False
        End If
    End Sub

    Private Sub rbFile2Reflectance_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbFile2Reflectance.CheckedChanged
        If Me.rbFile2Reflectance.Checked = True Then
            Me.rbFile2Raw.Checked = False
            Me.rbFile2Reference.Checked = False
        End If
    End Sub


    ''' <summary>
    ''' Returns True only when both paths name existing files. Otherwise it shows one message and
    ''' returns False. Both missing gives the "Neither" message, and File2 is tested before File1.
    ''' For example, only File1 missing reaches the third branch.
    ''' </summary>
    Private Function ValidateFiles() As Boolean
        Dim strFile1 As String, strFile2 As String
        Dim strMessage As String
        Dim bError As Boolean

        strFile1 = tbFile1.Text
        strFile2 = tbFile2.Text

        bError = False
        If (Not System.IO.File.Exists(strFile1) And Not System.IO.File.Exists(strFile2)) = True Then
            strMessage = "Neither File1 nor File2 exists. Please reselect files."
            bError = True
        ElseIf Not System.IO.File.Exists(strFile2) Then
            strMessage = "File2 does not exist. Please reselect."
            bError = True
        ElseIf Not System.IO.File.Exists(strFile1) Then
            strMessage = "File1 does not exist. Please reselect."
            bError = True
        End If

        If bError = True Then
            MsgBox(strMessage, MsgBoxStyle.Exclamation, "UniSpec")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The Escape key value 27 equals the ASCII code of the escape character, so comparing the
    ''' character code against Keys.Escape works. Because MyBase.OnKeyPress is not called, the
    ''' form's own KeyPress event is not raised.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Select
    End Sub


    ''' <summary>
    ''' Enter arrives as character 13, which equals Keys.Enter. The handler then calls the click
    ''' handler of whichever button has focus, passing the KeyPressEventArgs as the EventArgs
    ''' argument. On Cancel it sets DialogResult directly.
    ''' </summary>
    Private Sub Buttons_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnMath2Cancel.KeyPress, btnMath2Trans.KeyPress, btnMath2Devide.KeyPress, btnMath2Subtract.KeyPress, btnMath2Multiply.KeyPress, btnMath2Add.KeyPress, btnMath2Browse2.KeyPress, btnMath2Browse1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            Case System.Windows.Forms.Keys.Enter
                If Me.btnMath2Cancel.Focused = True Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

                ElseIf Me.btnMath2Add.Focused = True Then
                    btnMath2Add_Click(sender, e)

                ElseIf Me.btnMath2Browse1.Focused = True Then
                    btnMath2Browse1_Click(sender, e)

                ElseIf Me.btnMath2Browse2.Focused = True Then
                    btnMath2Browse2_Click(sender, e)

                ElseIf Me.btnMath2Devide.Focused = True Then
                    btnMath2Devide_Click(sender, e)

                ElseIf Me.btnMath2Multiply.Focused = True Then
                    btnMath2Multiply_Click(sender, e)

                ElseIf Me.btnMath2Subtract.Focused = True Then
                    btnMath2Subtract_Click(sender, e)

                ElseIf Me.btnMath2Trans.Focused = True Then
                    btnMath2Trans_Click(sender, e)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Focus is set after the base load, so Browse1 is the active control when the dialog appears.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.btnMath2Browse1.Focus()
    End Sub


    ''' <summary>
    ''' For text boxes and radio buttons only Escape is handled. Enter in these controls triggers no
    ''' operation.
    ''' </summary>
    Private Sub NonButton_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles rbFile2Raw.KeyPress, rbFile2Reflectance.KeyPress, rbFile1Raw.KeyPress, rbFile1Reflectance.KeyPress, tbFile2.KeyPress, rbFile2Reference.KeyPress, rbFile1Reference.KeyPress, tbFile1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
        End Select
    End Sub


End Class
