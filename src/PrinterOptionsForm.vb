' Dialog that reads a printer scale from a text box and stores it in the global gPrinterScale when
' the user clicks OK or presses Enter; Escape closes it without storing. DefInstance lazily
' creates one shared instance, and the constructor records itself as that instance only while
' DefInstance is building it.
Option Strict Off
Option Explicit On
Friend Class PrinterOptionsForm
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
		btnPrtOpOk.DialogResult = System.Windows.Forms.DialogResult.OK
		btnPrtOpCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		'Center the dialog over the main window.
		Dim ParentSize As System.Drawing.Size = MDIForm1.DefInstance.Size
		Dim FormSize As System.Drawing.Size = Me.Size
		' Places the form using half the size difference from the main window; e.g. parent 800x600
		' and form 300x200 give (250, 200).
		Me.Location = New System.Drawing.Point(CInt(ParentSize.Width / 2 - FormSize.Width / 2), CInt(ParentSize.Height / 2 - FormSize.Height / 2))
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As PrinterOptionsForm
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As PrinterOptionsForm
		Get
			If m_vb6FormDefInstance Is Nothing Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New PrinterOptionsForm()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As PrinterOptionsForm)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
	
	Private Sub BtnPrtOpOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPrtOpOk.Click
		' Val reads leading numeric text, so "12abc" gives 12 and non-numeric text gives 0; CShort
		' raises OverflowException outside -32768..32767.
		gPrinterScale = CShort(Val(Me.PrinterScaleBox.Text))
	End Sub
	
	
	Private Sub PrinterOptionsForm_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub PrinterScaleBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles PrinterScaleBox.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' Compares the character code with Keys values: Escape is 27, Return is 13.
		If KeyAscii = System.Windows.Forms.Keys.Escape Then
			PrinterOptionsForm.DefInstance.Close()
		End If
		If KeyAscii = System.Windows.Forms.Keys.Return Then
			' Zeroing KeyAscii makes the check below mark Enter as handled, so the text box does
			' not process it further.
			KeyAscii = 0
			gPrinterScale = CShort(Val(Me.PrinterScaleBox.Text))
			PrinterOptionsForm.DefInstance.Close()
		End If
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
End Class
