' Dialog that prints the chosen plots: each checkbox gates one section, and each checked section
' that has data bumps a shared page counter and passes a slot of gSpectra with an axis label to
' PRNTCHRT.PrinterShowSpectra. Clicking the OK button or pressing Enter runs PrintForms. Escape
' closes the dialog, and the Cancel button dismisses it through its DialogResult. A shared default
' instance, created lazily by DefInstance, is what PrintForms reads the checkboxes from. On
' success PrintForms sets DialogResult OK. On any runtime error it shows a message, resets the
' page counter and leaves the dialog open.
Option Strict Off
Option Explicit On
Friend Class PrinterForm

	''' <summary>
	''' Shared default instance returned by DefInstance; it stays Nothing until the getter first
	''' builds a form.
	''' </summary>
	Private Shared m_vb6FormDefInstance As PrinterForm
	''' <summary>
	''' True only while the DefInstance getter is constructing, so the constructor registers itself
	''' as the default only when built by the getter, not when created with New elsewhere.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean

    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            End If
        End If

        InitializeComponent()
        ' Centers this form over the main MDI form's default instance. For example, a main width
        ' of 1000 and a dialog width of 400 give x = 500 - 200 = 300. The division is floating
        ' point and is converted back to Integer because Option Strict is Off.
        Me.Location = New Point((MDIForm1.DefInstance.Width / 2) - (Me.Width / 2), (MDIForm1.DefInstance.Height / 2) - (Me.Height / 2))
        Cursor.Current = Cursors.Default
        ' With this set, clicking Cancel closes a modally shown dialog with DialogResult.Cancel
        ' without any click handler.
        btnPrintCancel.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The getter creates the instance on first use. Assigning Nothing through the setter makes the
    ''' next Get build a fresh form.
    ''' </summary>
    Public Shared Property DefInstance() As PrinterForm
        Get
            If m_vb6FormDefInstance Is Nothing Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New PrinterForm()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As PrinterForm)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Private Sub BtnPrintOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPrintOk.Click
        PrintForms()
    End Sub

    Private Sub PrinterForm_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Closes the form held by DefInstance, which is this form only when it is the default
        ' instance.
        If KeyAscii = KEY_ESCAPE Then ' Escape
            DefInstance.Close()
        End If

        If KeyAscii = KEY_ENTER Then ' Enter
            PrintForms()
        End If

        ' KeyAscii is 0 only for a NUL character, which is then marked handled.
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub
    Private Sub PrintForms()

        ' Printing is refused only when the current spectrum has no points and every index value
        ' is exactly zero; any single nonzero value lets it proceed. The dialog then stays open
        ' with its DialogResult unchanged.
        If gSpectra(gnSPCNum).NumPoints = 0 And gIndexVal.Ratio = 0 And gIndexVal.NormDiff = 0 And gIndexVal.Experimental = 0 And gIndexVal.DerivResult = 0 And gIndexVal.IntegralResult = 0 And gIndexVal.AverageResult = 0 And gIndexVal.Diagnostics = 0 Then
            MsgBox("There is nothing to print.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "UniSpec")
        Else
            ' From here, any runtime error jumps to pErr instead of propagating.
            On Error GoTo pErr

            ' With Option Strict Off, CheckState And Boolean is a bitwise And with True as -1.
            ' Checked (1) And True gives 1, Indeterminate (2) And True gives 2, and anything And
            ' False gives 0. So any non-Unchecked state passes when the spectrum has points.
            If PrinterForm.DefInstance.SpectraChk.CheckState And (gSpectra(gnSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                sAxisLabel = "Wavelength (nm)"
                ' Each section increments the counter before its print call, so consecutive
                ' printed sections receive page numbers 1, 2, 3 and so on.
                gPageNum = gPageNum + 1
                ' Gives the index of the first overlay. For example, gnSPCNum 5 with 3 overlays
                ' gives 3. If there are more overlays than slots below the current one, the result
                ' is clamped to 0 on the next line.
                gStartSPCNum = gnSPCNum - gNumOverlays + 1 '+1 To Tie startSPC to 1st overlay
                If gStartSPCNum < 0 Then gStartSPCNum = 0
                gnOnFormX = gkOnmdiform1
                Call PRNTCHRT.PrinterShowSpectra(gnSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            ' This section advances the page number whenever its box is checked, regardless of
            ' which index values are nonzero.
            If PrinterForm.DefInstance.IndexChk.CheckState Then
                gPageNum = gPageNum + 1
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
                If MDIForm1.DefInstance.miViewTS.Checked Then
                End If
                If MDIForm1.DefInstance.miCalcRatio.Checked And gIndexVal.Ratio <> 0 Then
                End If
                If MDIForm1.DefInstance.miCalcNDI.Checked And gIndexVal.NormDiff <> 0 Then
                End If
                If MDIForm1.DefInstance.miCalcExper.Checked And gIndexVal.Experimental <> 0 Then
                End If
                If MDIForm1.DefInstance.miCalcDeriv.Checked And gIndexVal.DerivResult <> 0 Then
                End If
                If MDIForm1.DefInstance.miCalcIntegral.Checked And gIndexVal.IntegralResult <> 0 Then
                End If
                If MDIForm1.DefInstance.miCalcAverage.Checked And gIndexVal.AverageResult <> 0 Then
                End If
                If MDIForm1.DefInstance.miCalcDiag.Checked And gIndexVal.Diagnostics <> 0 Then
                End If
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            ' Each following section checks its box and its own fixed slot in gSpectra, and prints
            ' only when that slot has points. These plots use time, not wavelength, on the x axis.
            If PrinterForm.DefInstance.RatioChk.CheckState And (gSpectra(gkRatioSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkRatioSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            If PrinterForm.DefInstance.NormDiffChk.CheckState And (gSpectra(gkNormDiffSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkNormDiffSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            If PrinterForm.DefInstance.ExperimentalChk.CheckState And (gSpectra(gkExperimentalSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkExperimentalSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            If PrinterForm.DefInstance.DerivChk.CheckState And (gSpectra(gkDerivativeSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkDerivativeSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            If PrinterForm.DefInstance.IntegralChk.CheckState And (gSpectra(gkIntegralSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkIntegralSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            If PrinterForm.DefInstance.AverageChk.CheckState And (gSpectra(gkAverageSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkAverageSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            If PrinterForm.DefInstance.DiagnosticsChk.CheckState And (gSpectra(gkDiagnosticsSPCNum).NumPoints > 0) Then
                Dim sAxisLabel As String
                gPageNum = gPageNum + 1
                sAxisLabel = "Time" 'THE X AXIS VALUES ARE TIME, NOT WAVELENGTH.
                Call PRNTCHRT.PrinterShowSpectra(gkDiagnosticsSPCNum, sAxisLabel, gPageNum)
                If gPageNum / 2 = gPageNum \ 2 Then
                End If
            End If

            ' Both branches reset the counter to 0, so the next print job numbers its pages from
            ' 1.
            If gPageNum / 2 <> gPageNum \ 2 Then
                gPageNum = 0
            Else
                gPageNum = 0
            End If
            On Error GoTo 0
            ' When shown with ShowDialog, assigning DialogResult closes the dialog and reports OK
            ' to the caller.
            Me.DialogResult = DialogResult.OK
            Exit Sub
' The error path resets the page counter but leaves DialogResult unset, so the dialog stays open
' for another attempt.
pErr:
            MsgBox("Printer Error", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "UniSpec")
            gPageNum = 0
            On Error GoTo 0
            Exit Sub
        End If

    End Sub
    Private Sub PrinterForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
