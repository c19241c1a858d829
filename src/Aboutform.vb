' Shows an about dialog with fixed name and version text, centred over the main MDI form, and
' keeps a lazily created shared default instance.
Partial Friend Class Aboutform
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        ' A new form registers itself as the shared instance only while the DefInstance getter is
        ' building it; forms created directly with New are not stored.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        btnOK.DialogResult = System.Windows.Forms.DialogResult.OK

        lblAppName.Text = "UniSpec Single Channel NETCF"
        lblAppVersion.Text = "1.2"

        lblCopyright.Text = "2009"

        ' Centres using the parent's size only, not its position; for example, a parent 240 wide
        ' and this form 200 wide give x = 120 - 100 = 20.
        Me.Location = New Point((MDIForm1.DefInstance.Size.Width / 2) - (Me.Size.Width / 2), (MDIForm1.DefInstance.Size.Height / 2) - (Me.Size.Height / 2))

        System.Windows.Forms.Cursor.Current = Cursors.Default

        'set cursor in middle of the OK button on the form.
        Dim lx, ly As Integer

        lx = Left + btnOK.Left + 10
        ly = Top + btnOK.Bottom + 10
        Call Bitsy.SetCursorPos(lx, ly)

    End Sub
#End Region
#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As Aboutform
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As Aboutform
        Get
            If m_vb6FormDefInstance Is Nothing Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New Aboutform()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As Aboutform)
            ' Setting Nothing makes the next Get build a fresh form.
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    Private Sub Aboutform_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    End Sub


    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        If KeyAscii = KEY_ESCAPE Then 'Esc
            Me.Close()
        End If
        'Return
        If KeyAscii = KEY_ENTER Then 'Enter
            Me.Close()
        End If

    End Sub


    ''' <summary>
    ''' Forwards key presses from the button and the text box so that Esc or Enter pressed there
    ''' also closes the dialog.
    ''' </summary>
    Private Sub btnOK_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnOK.KeyPress, tbCompany.KeyPress
        OnKeyPress(e)
    End Sub
End Class
