' Collects three numeric factors, A, B and C, in a modal dialog and copies them as Single values
' into gTransFormA, gTransFormB and gTransFormC. Each box's Validating handler keeps focus in that
' box until CSng can convert its text. ValidateABC fills the globals and runs only on the OK
' paths. Buttons, Enter and Escape close the dialog by setting DialogResult, and DefInstance
' creates a shared instance lazily.
Option Strict Off
Option Explicit On
Friend Class TransDlgForm

    Public Sub New()
        MyBase.New()
        ' The form stores itself as the default instance only while DefInstance's getter is
        ' building it, so forms made directly with New leave the shared instance alone.
        If (m_vb6FormDefInstance Is Nothing) Then
            If (m_InitializingDefInstance) Then
                m_vb6FormDefInstance = Me
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' With these values, clicking either button closes a modally shown dialog with that
        ' result.
        btnTransDlgOk.DialogResult = System.Windows.Forms.DialogResult.OK
        btnTransDlgCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Dim X As Integer
        Dim Y As Integer

        ' Me.Left and Me.Top are screen coordinates while the button's Left and Bottom are
        ' relative to the form. For example, a form at 100,50 with the button at Left 200 and
        ' Bottom 150 gives 310,210.
        X = Me.Left + btnTransDlgCancel.Left + 10
        Y = Me.Top + btnTransDlgCancel.Bottom + 10

        Call Bitsy.SetCursorPos(X, Y)

    End Sub

#Region "Windows Form Designer generated code "
	Public Shared Property DefInstance() As TransDlgForm
		Get
            If m_vb6FormDefInstance Is Nothing Then
                ' The flag is raised before New so the constructor sees it, and lowered afterwards
                ' so later constructions do not register.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New TransDlgForm()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As TransDlgForm)
            m_vb6FormDefInstance = Value
		End Set
	End Property
	Private Shared m_vb6FormDefInstance As TransDlgForm
	Private Shared m_InitializingDefInstance As Boolean
#End Region 
	Private Sub BtnOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnTransDlgOk.Click
		' The globals are filled before DialogResult is set, so a caller that sees OK reads the
		' current box contents.
		ValidateABC()
        If gTransFormA <> 0 Or gTransFormB <> 0 Or gTransFormC <> 0 Then
        End If


        Me.DialogResult = System.Windows.Forms.DialogResult.OK

	End Sub

	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnTransDlgCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub

    Private Sub TransDlgForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Typing starts in box A.
        ABox.Focus()
    End Sub
	Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

		Dim KeyAscii As Short = Asc(e.KeyChar)
		
		If KeyAscii = KEY_ESCAPE Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		ElseIf KeyAscii = KEY_ENTER Then 
			ValidateABC()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
		End If
		
	End Sub
    Private Sub Controls_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ABox.KeyPress, BBox.KeyPress, CBox.KeyPress, btnTransDlgOk.KeyPress, btnTransDlgCancel.KeyPress
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)

        Select Case KeyAscii
            Case KEY_ESCAPE
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Case KEY_ENTER
                ' Enter acts only when one of the two buttons has focus; Enter pressed in a text
                ' box sets no result here.
                If Me.btnTransDlgOk.Focused Then
                    ValidateABC()
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf Me.btnTransDlgCancel.Focused Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End If
        End Select


    End Sub
	
    Private Sub ValidateABC()
        Try
            ' Val reads only the leading numeric part, so "12abc" gives 12 and empty text gives 0.
            ' The Catch sets the factor to zero if the conversion throws.
            gTransFormA = CSng(Val((ABox.Text)))
        Catch ex As Exception
            gTransFormA = 0
        End Try

        Try
            gTransFormB = CSng(Val((BBox.Text)))
        Catch ex As Exception
            gTransFormB = 0
        End Try

        Try
            gTransFormC = CSng(Val((CBox.Text)))
        Catch ex As Exception
            gTransFormC = 0
        End Try
	End Sub

    Private Sub ABox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ABox.Validating
        Try
            ' CSng throws on blank or non-numeric text, so a blank box also fails here. Cancelling
            ' the event keeps focus in the box.
            Dim v As Single = CSng(ABox.Text)
        Catch ex As Exception
            MsgBox("Factor A must be a number.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            e.Cancel = True
        End Try

    End Sub
    Private Sub BBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles BBox.Validating
        Try
            Dim v As Single = CSng(BBox.Text)
        Catch ex As Exception
            MsgBox("Factor B must be a number.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            e.Cancel = True
        End Try
    End Sub

    Private Sub CBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CBox.Validating
        Try
            Dim v As Single = CSng(CBox.Text)
        Catch ex As Exception
            MsgBox("Factor C must be a number.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "UniSpec")
            e.Cancel = True
        End Try
    End Sub


End Class
