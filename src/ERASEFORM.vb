' Asks for confirmation, then either clears the charts through ACQUIRE.ClearCharts and closes, or
' just closes, driven by two buttons or the Y, N and Escape keys; the shared default instance is
' created on demand.
Option Strict Off
Option Explicit On


Friend Class ERASEFORM
	Inherits System.Windows.Forms.Form

	Private Shared m_vb6FormDefInstance As ERASEFORM
	Private Shared m_InitializingDefInstance As Boolean

	Public Shared Property DefInstance() As ERASEFORM
		Get
			' A form closed with Close is disposed, so a new one is built here and a later access
			' never returns a disposed form.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New ERASEFORM()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As ERASEFORM)
			m_vb6FormDefInstance = Value
		End Set
	End Property

	Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click

        ACQUIRE.ClearCharts()

        DefInstance.Close()

	End Sub

    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        DefInstance.Close()

	End Sub
	Private Sub ERASEFORM_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

		If KeyAscii = KEY_ESCAPE Then
			DefInstance.Close()
		End If

        ' 110 and 78 are lowercase and uppercase N, which decline without clearing.
        If KeyAscii = 110 Or KeyAscii = 78 Then
            DefInstance.Close()
		End If

        ' 121 and 89 are lowercase and uppercase Y, which confirm like Command1.
        If KeyAscii = 121 Or KeyAscii = 89 Then

            ACQUIRE.ClearCharts()

            DefInstance.Close()
		End If


		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub

	Private Sub ERASEFORM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


	End Sub
End Class
