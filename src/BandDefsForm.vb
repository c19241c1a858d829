' Edits a band count and each band's start and end values, kept in the shared gIndexVal.NumBands,
' gBandStartArray and gBandEndArray. On load the count box is filled from NumBands; when that
' changes the text, the count handler resizes the arrays and builds list entries "Band1", "Band2"
' and so on. Selecting an entry copies its values into the start and end boxes, and editing those
' boxes writes back at the selected index. Escape and Enter set DialogResult, and every close
' calls WriteIni.
Option Strict Off
Option Explicit On

Friend Class BandDefsForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        ' The form stores itself as the shared instance only while DefInstance is building it, so
        ' other New calls leave that instance alone.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            End If
        End If
        '	This call is required by the Windows Form Designer.
        InitializeComponent()
        ' With this set, clicking OK closes a modal dialog with an OK result.
        btnBandsOK.DialogResult = DialogResult.OK
        Dim I As Integer
        Dim J As Integer
        With MDIForm1.DefInstance
            ' Centres by size only. For example, a main form 800 wide and a dialog 300 wide give X
            ' = 400 - 150 = 250.
            Me.Location = New System.Drawing.Point((.Size.Width / 2) - (Me.Size.Width / 2), (.Size.Height / 2) - (Me.Size.Height / 2))
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' The pointer target is 10 pixels right of the OK button's left edge and 10 below its
            ' bottom, added to the form's own Left and Top.
            I = Me.Left + btnBandsOK.Left + 10
            J = Me.Top + btnBandsOK.Bottom + 10
            Bitsy.SetCursorPos(I, J)
        End With
    End Sub
#End Region 

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As BandDefsForm
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Lazily creates the single shared form, raising the flag around construction so the
	''' constructor registers it.
	''' </summary>
	Public Shared Property DefInstance() As BandDefsForm
		Get
			If m_vb6FormDefInstance Is Nothing Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New BandDefsForm
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As BandDefsForm)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 

    ''' <summary>
    ''' Val reads only the leading number, so "12abc" gives 12 and "" gives 0. A negative value
    ''' becomes 1, and nothing is stored unless a band is selected.
    ''' </summary>
    Private Sub BandEndBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbBandEnd.TextChanged
        Dim I As Short
        Dim v As Single
        Try
            v = Val(tbBandEnd.Text)
            If v < 0 Then v = 1
        Catch ex As Exception
            v = 1
        End Try
        If lbxBands.SelectedIndex > -1 Then
            I = lbxBands.SelectedIndex
            gBandEndArray(I) = v
        End If

    End Sub

    ''' <summary>
    ''' Works the same as the end box but writes the start array.
    ''' </summary>
    Private Sub BandStartBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbBandStart.TextChanged
        Dim I As Short
        Dim v As Single
        Try
            v = Val(tbBandStart.Text)
            If v < 0 Then v = 1
        Catch ex As Exception
            v = 1
        End Try
        If lbxBands.SelectedIndex > -1 Then
            I = lbxBands.SelectedIndex
            gBandStartArray(I) = v
        End If
    End Sub

    Private Sub BandDefsForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        tbNumBands.Text = CleanInt(gIndexVal.NumBands)
        tbNumBands.Focus()
    End Sub

    ''' <summary>
    ''' Closed fires for OK and Cancel alike, so WriteIni runs either way.
    ''' </summary>
    Private Sub BandDefsForm_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        WriteIni()
    End Sub

    ''' <summary>
    ''' Setting these boxes raises their TextChanged handlers, which write the same values back to
    ''' the still-selected index.
    ''' </summary>
    Private Sub List1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbxBands.SelectedIndexChanged
        Dim i As Short
        i = lbxBands.SelectedIndex
        If i > -1 Then
            tbBandStart.Text = CleanSingle(gBandStartArray(i))
            tbBandEnd.Text = CleanSingle(gBandEndArray(i))
        End If
    End Sub

    ''' <summary>
    ''' With Option Strict Off, Val's Double is rounded into v, then clamped to 0 through 100.
    ''' </summary>
    Private Sub NumOfBandsBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbNumBands.TextChanged
        Dim i As Short
        Dim v As Integer
        Try
            v = Val(tbNumBands.Text)
            If v < 0 Then v = 0
        Catch ex As Exception
            Exit Sub
        End Try

        If v > 100 Then
            tbNumBands.Text = CleanInt(100&)
            v = 100
        End If

        ' An empty box also yields 0 here, but only the literal "0" below clears anything.
        If v = 0 Then GoTo Cleanup

        If v <> lbxBands.Items.Count Then
            gIndexVal.NumBands = v
            ' ReDim takes an upper bound, so each array holds NumBands + 1 elements and the list
            ' uses indices 0 to NumBands - 1.
            ReDim Preserve gBandStartArray(gIndexVal.NumBands)
            ReDim Preserve gBandEndArray(gIndexVal.NumBands)
        End If


        If lbxBands.Items.Count < gIndexVal.NumBands Then
            ' Going from 3 to 5 bands adds "Band4" and "Band5".
            For i = lbxBands.Items.Count + 1 To gIndexVal.NumBands
                lbxBands.Items.Add("Band" & CleanInt(i))
            Next i
        Else
            ' Going from 5 to 2 bands runs three times, each time removing index 2, which leaves
            ' two entries.
            For i = gIndexVal.NumBands To lbxBands.Items.Count - 1
                lbxBands.Items.RemoveAt(gIndexVal.NumBands)
            Next i
        End If

Cleanup:
        ' Only the literal text "0" empties the list and sets NumBands to 0. Empty or non-numeric
        ' text leaves the list and NumBands as they were.
        If tbNumBands.Text = "0" Then
            Do Until lbxBands.Items.Count <= 0
                lbxBands.Items.RemoveAt(0)
            Loop
            gIndexVal.NumBands = 0
            ReDim Preserve gBandStartArray(gIndexVal.NumBands)
            ReDim Preserve gBandEndArray(gIndexVal.NumBands)
        End If

    End Sub

    ''' <summary>
    ''' Escape cancels and Enter accepts; on a modal dialog, setting DialogResult closes it.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)
        If KeyAscii = KEY_ESCAPE Then
            Me.DialogResult = DialogResult.Cancel
        ElseIf KeyAscii = KEY_ENTER Then
            Me.DialogResult = DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' One handler serves the three text boxes and the list, so either key closes the dialog from
    ''' any of them.
    ''' </summary>
    Private Sub NonButton_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbNumBands.KeyPress, tbBandStart.KeyPress, tbBandEnd.KeyPress, lbxBands.KeyPress
        ' Read something from the Keyboard
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' The cancel button should have a keycode value of "27".
        If KeyAscii = KEY_ESCAPE Then
            Me.DialogResult = DialogResult.Cancel
        ElseIf KeyAscii = KEY_ENTER Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
    ''' <summary>
    ''' On the OK button, Enter still returns OK and Escape still cancels.
    ''' </summary>
    Private Sub Button_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnBandsOK.KeyPress
        ' Read something from the Keyboard
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        ' The cancel button should have a keycode value of "27".
        If KeyAscii = KEY_ESCAPE Then
            Me.DialogResult = DialogResult.Cancel
        ElseIf KeyAscii = KEY_ENTER Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
End Class
