' Test helper: the program runs on one UI thread, as it does on its own. The modal dialogs it
' opens are answered here as a user would, and the spectrometer stand-in answers on COM2.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

Public Module Ui

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>Every dialog answered so far: a message box by its message, others by title.</summary>
    Public ReadOnly Dialogs As New List(Of String)
    Public ReadOnly RunDir As String = Path.Combine(Path.GetTempPath(), "valdebex-tests-" & Process.GetCurrentProcess().Id)
    Public ReadOnly AppDir As String = Path.GetDirectoryName(GetType(MDIForm1).Assembly.Location)

    Private ReadOnly Answers As New Queue(Of Func(Of Form, DialogResult))
    Private ReadOnly Answered As New HashSet(Of Form)
    Private ReadOnly Shown As New List(Of Form)
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly Helpers As New List(Of Process)
    Private ReadOnly FirstStart As New List(Of String)
    Private mStartupMessage As String
    Private mCom2 As String
    Private mStarted As Boolean
    Private mUiThread As Thread

    Sub New()
        Directory.CreateDirectory(RunDir)
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                            Helpers.ForEach(Sub(p) p.Kill())
                                                            ' Mono's finalizer of an undisposed form lays it out again after
                                                            ' GDI+ has gone, and the process would end in that error.
                                                            Shown.ForEach(Sub(f) GC.SuppressFinalize(f))
                                                        End Sub
    End Sub

    ''' <summary>
    ''' The first start of the program, without Unispec.ini, with the spectrometer stand-in on
    ''' COM2. It runs when a test class is made, before the test touches the program's modules
    ''' (their chart is then created on the UI thread), not in this module's initializer, which
    ''' the UI thread would wait for.
    ''' </summary>
    Public Sub EnsureStarted()
        If mStarted Then Return
        mStarted = True
        mCom2 = Spectrometer("COM2", "7.2")
        Environment.SetEnvironmentVariable("COM2", mCom2)
        mUiThread = New Thread(AddressOf Pump) With {.IsBackground = True}
        mUiThread.SetApartmentState(ApartmentState.STA)
        mUiThread.Start()
        File.Delete(Path.Combine(AppDir, "Unispec.ini"))
        FirstStart.AddRange(DialogsOf(Sub()
                                          MDIForm1.DefInstance.Show()
                                          Shown.Add(MDIForm1.DefInstance)
                                      End Sub))
        Run(Sub() mStartupMessage = If(gShowSpectra, "", gstrUserMsg))
    End Sub

    ''' <summary>The dialogs the first start opened, and the message its chart showed.</summary>
    Public ReadOnly Property StartupDialogs() As List(Of String)
        Get
            EnsureStarted()
            Return FirstStart
        End Get
    End Property

    Public ReadOnly Property StartupMessage() As String
        Get
            EnsureStarted()
            Return mStartupMessage
        End Get
    End Property

    ''' <summary>The near end of the pseudo-terminal pair with the spectrometer stand-in.</summary>
    Public ReadOnly Property Com2() As String
        Get
            EnsureStarted()
            Return mCom2
        End Get
    End Property

    Public ReadOnly Property Ini() As String()
        Get
            Return File.ReadAllLines(Path.Combine(AppDir, "Unispec.ini"))
        End Get
    End Property

    ''' <summary>File > Exit, then a new start of the program, as a new process would make it.</summary>
    Public Function ExitAndStart() As List(Of String)
        Run(Sub() MDIForm1.DefInstance.miExit.PerformClick())
        Return DialogsOf(Sub()
                             gProgramInit = 0
                             pbSpectraChart = New PictureBox
                             MDIForm1.DefInstance = Nothing
                             MDIForm1.DefInstance.Show()
                             Shown.Add(MDIForm1.DefInstance)
                         End Sub)
    End Function

    ''' <summary>
    ''' A socat pseudo-terminal pair in RunDir; given battery volts, the spectrometer stand-in
    ''' sits on its far end. Returns the path of the near end.
    ''' </summary>
    Public Function Spectrometer(ByVal name As String, Optional ByVal battery As String = Nothing) As String
        EnsureStarted()
        Dim near As String = Path.Combine(RunDir, name)
        Dim far As String = near & ".device"
        Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", near, far))
        Dim until As Date = Now.AddSeconds(10)
        While Not (File.Exists(near) AndAlso File.Exists(far)) AndAlso Now < until
            Thread.Sleep(20)
        End While
        If battery IsNot Nothing Then
            ' Ready once its power-up beacon is on the way.
            Start("mono", String.Format("{0} {1} {2}", Path.Combine(AppDir, "Spectrometer.exe"), far, battery)).StandardOutput.ReadLine()
        End If
        Return near
    End Function

    Private Function Start(ByVal program As String, ByVal arguments As String) As Process
        Dim helper As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Helpers.Add(helper)
        Return helper
    End Function

    ''' <summary>Runs the action on the UI thread and waits for it; its exception is thrown here.</summary>
    Public Sub Run(ByVal action As Action)
        EnsureStarted()
        If Thread.CurrentThread Is mUiThread Then
            action()
            Return
        End If
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            Work.Add(Sub()
                         Try
                             action()
                         Catch ex As Exception
                             failure = ex
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Throw New TargetInvocationException(failure)
    End Sub

    ''' <summary>Runs the action on the UI thread and returns the dialogs it opened.</summary>
    Public Function DialogsOf(ByVal action As Action) As List(Of String)
        EnsureStarted()
        Dim first As Integer = Dialogs.Count
        Run(action)
        Return Dialogs.GetRange(first, Dialogs.Count - first)
    End Function

    ''' <summary>Queues the answers to the next dialogs, in order. Unanswered ones get OK, or Cancel for a file dialog.</summary>
    Public Sub Answer(ByVal ParamArray answers() As Func(Of Form, DialogResult))
        For Each a As Func(Of Form, DialogResult) In answers
            Ui.Answers.Enqueue(a)
        Next
    End Sub

    Public Function Press(ByVal result As DialogResult) As Func(Of Form, DialogResult)
        Return Function(form) result
    End Function

    ''' <summary>Fills in a dialog of type T, then presses the result.</summary>
    Public Function Fill(Of T As Form)(ByVal fillIn As Action(Of T), Optional ByVal result As DialogResult = DialogResult.OK) As Func(Of Form, DialogResult)
        Return Function(form)
                   fillIn(CType(form, T))
                   Return result
               End Function
    End Function

    ''' <summary>Answers a file dialog as a user does: types the name and presses Open or Save.</summary>
    Public Function FileName(ByVal name As String) As Func(Of Form, DialogResult)
        Return Function(form)
                   Dim dialog As Object = form.GetType().GetField("owner", Hidden).GetValue(form)
                   CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(dialog), ComboBox).Text = name
                   CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(dialog), Button).PerformClick()
                   Return DialogResult.None
               End Function
    End Function

    ''' <summary>
    ''' Types text that is not a number into each box in turn, validates the form and puts the
    ''' number back; says for each box whether the form refused the text.
    ''' </summary>
    Public Function RefusedNonNumbers(ByVal form As ContainerControl, ByVal ParamArray boxes() As TextBox) As List(Of Boolean)
        Dim refused As New List(Of Boolean)
        For Each box As TextBox In boxes
            Dim number As String = box.Text
            box.Text = "x"
            refused.Add(Not form.ValidateChildren())
            box.Text = number
        Next
        Return refused
    End Function

    ''' <summary>Presses a key on the main window.</summary>
    Public Sub Key(ByVal c As Char)
        Run(Sub() GetType(Form).GetMethod("OnKeyPress", Hidden).Invoke(MDIForm1.DefInstance, {New KeyPressEventArgs(c)}))
    End Sub

    ''' <summary>Lets the UI thread run until the condition holds; False if it timed out.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Dim met As Boolean
        Do
            Run(Sub() met = condition())
            If met OrElse Now > until Then Return met
            Thread.Sleep(20)
        Loop
    End Function

    Private Sub Pump()
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, AddressOf AnswerDialogs
        timer.Start()
        Do
            Dim job As Action = Nothing
            If Work.TryTake(job, 10) Then job() Else Application.DoEvents()
        Loop
    End Sub

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Answered.Contains(f))
        If dialog Is Nothing Then Return
        Answered.Add(dialog)
        ' A dialog form shown again, as the DefInstance ones are, is a new dialog, even when it
        ' is shown again before the next tick.
        Dim onHide As EventHandler = Nothing
        onHide = Sub()
                     If dialog.Visible Then Return
                     Answered.Remove(dialog)
                     RemoveHandler dialog.VisibleChanged, onHide
                 End Sub
        AddHandler dialog.VisibleChanged, onHide
        Shown.Add(dialog)
        Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", Hidden)
        Dialogs.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
        Dim answer As Func(Of Form, DialogResult) = Nothing
        If Answers.Count > 0 Then answer = Answers.Dequeue()
        ' Answered outside this Tick: the timer does not tick again until its handler returns,
        ' and an answer may open a dialog of its own.
        dialog.BeginInvoke(New Action(Sub()
                                          Dim result As DialogResult
                                          If answer IsNot Nothing Then
                                              result = answer(dialog)
                                          Else
                                              result = If(dialog.GetType().GetField("owner", Hidden) Is Nothing, DialogResult.OK, DialogResult.Cancel)
                                          End If
                                          If result <> DialogResult.None Then dialog.DialogResult = result
                                      End Sub))
    End Sub

End Module
