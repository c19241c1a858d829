' Stand-in for the OpenNETCF Smart Device Framework, which no package registry serves: only the
' members VALDEBEX uses. Port talks to "COMn:" through the file named by the environment
' variable COMn (one end of a pseudo-terminal pair); the registry is Microsoft.Win32's.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace IO.Serial

    ''' <summary>
    ''' Only 9600 and 19200 are defined in this stub, while the library's BaudRates enumeration
    ''' names a wide range of rates.
    ''' </summary>
    Public Enum BaudRates
        CBR_9600 = 9600
        CBR_19200 = 19200
    End Enum

    Public Enum Parity
        none = 0
    End Enum

    Public Enum StopBits
        one = 0
    End Enum

    Public Class DetailedPortSettings
        Public BaudRate As BaudRates = BaudRates.CBR_19200
        Public ByteSize As Byte = 8
        Public Parity As Parity = Parity.none
        Public StopBits As StopBits = StopBits.one
    End Class

    Public Class CommPortException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class Port
        Implements IDisposable

        Public Event DataReceived()
        Public Event TxDone()
        Public Event OnError(ByVal Description As String)
        Public Event CTSChange(ByVal NewState As Boolean)
        Public Event DSRChange(ByVal NewState As Boolean)
        Public Event HighWater()
        Public Event PowerEvent()
        Public Event RingChange(ByVal NewState As Boolean)

        Public Settings As New DetailedPortSettings
        Public RThreshold As Integer
        Public SThreshold As Integer
        Public InputLen As Integer

        Private ReadOnly mPortName As String
        Private mStream As FileStream
        Private mReader As Thread
        Private mOpen As Boolean
        Private ReadOnly mReceived As New List(Of Byte)

        <StructLayout(LayoutKind.Sequential)>
        Private Structure PollFd
            Public fd As Integer
            Public events As Short
            Public revents As Short
        End Structure

        <DllImport("libc")>
        Private Shared Function poll(<[In], Out> ByVal fds() As PollFd, ByVal nfds As UInteger, ByVal timeout As Integer) As Integer
        End Function

        Public Sub New(ByVal PortName As String)
            mPortName = PortName
        End Sub

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return mOpen
            End Get
        End Property

        Public Sub Open()
            If mOpen Then Return
            Dim path As String = Environment.GetEnvironmentVariable(mPortName.TrimEnd(":"c))
            If String.IsNullOrEmpty(path) Then Throw New CommPortException(mPortName & " is not mapped to a device")
            Try
                mStream = New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
            Catch ex As Exception
                Throw New CommPortException("Cannot open " & mPortName & ": " & ex.Message)
            End Try
            SyncLock mReceived
                mReceived.Clear()
            End SyncLock
            mOpen = True
            mReader = New Thread(AddressOf ReadLoop)
            mReader.IsBackground = True
            mReader.Start()
        End Sub

        ' Waits on poll so that Close can stop the reader before the stream goes away.
        Private Sub ReadLoop()
            Dim fds() As PollFd = {New PollFd With {.fd = CInt(mStream.SafeFileHandle.DangerousGetHandle()), .events = 1}}
            Dim buffer(1023) As Byte
            While mOpen
                If poll(fds, 1, 20) > 0 Then
                    Dim count As Integer = 0
                    Try
                        count = mStream.Read(buffer, 0, buffer.Length)
                    Catch ex As IOException
                        RaiseEvent OnError(ex.Message)
                    End Try
                    If count <= 0 Then Exit While
                    SyncLock mReceived
                        mReceived.AddRange(buffer.Take(count))
                    End SyncLock
                    If RThreshold > 0 Then RaiseEvent DataReceived()
                End If
            End While
        End Sub

        Public Sub Close()
            If Not mOpen Then Return
            mOpen = False
            If Thread.CurrentThread IsNot mReader Then mReader.Join()
            mStream.Close()
        End Sub

        Public WriteOnly Property Output() As Byte()
            Set(ByVal value As Byte())
                If Not mOpen Then Throw New CommPortException(mPortName & " is not open")
                Try
                    mStream.Write(value, 0, value.Length)
                    mStream.Flush()
                Catch ex As IOException
                    Throw New CommPortException(ex.Message)
                End Try
            End Set
        End Property

        ' What has arrived since the last read, at most InputLen bytes when InputLen is set.
        Public ReadOnly Property Input() As Byte()
            Get
                SyncLock mReceived
                    Dim count As Integer = mReceived.Count
                    If InputLen > 0 Then count = Math.Min(count, InputLen)
                    Dim bytes() As Byte = mReceived.GetRange(0, count).ToArray()
                    mReceived.RemoveRange(0, count)
                    Return bytes
                End SyncLock
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

End Namespace

Namespace Win32

    Public Class Registry
        ' The CE image always holds these keys.
        Public Shared ReadOnly Property CurrentUser() As RegistryKey
            Get
                Dim hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
                ' This stub creates both subkeys on every read of this property, so later
                ' OpenSubKey calls on them find them; the library's CurrentUser only wraps the
                ' current-user hive and creates nothing.
                hkcu.CreateSubKey("ControlPanel\Volume").Close()
                hkcu.CreateSubKey("ControlPanel\Backlight").Close()
                Return New RegistryKey(hkcu)
            End Get
        End Property
    End Class

    Public Class RegistryKey
        Private ReadOnly mKey As Microsoft.Win32.RegistryKey

        Friend Sub New(ByVal key As Microsoft.Win32.RegistryKey)
            mKey = key
        End Sub

        Public Function OpenSubKey(ByVal name As String, ByVal writable As Boolean) As RegistryKey
            Dim key As Microsoft.Win32.RegistryKey = mKey.OpenSubKey(name, writable)
            If key Is Nothing Then Return Nothing
            Return New RegistryKey(key)
        End Function

        Public Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
            Return mKey.GetValue(name, defaultValue)
        End Function

        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            mKey.SetValue(name, value)
        End Sub

        Public Sub DeleteValue(ByVal name As String)
            mKey.DeleteValue(name, False)
        End Sub

        Public Sub Close()
            mKey.Close()
        End Sub
    End Class

    Public Class Core
        <DllImport("coredll.dll")>
        Public Shared Function SetEvent(ByVal hEvent As IntPtr) As Boolean
        End Function

        <DllImport("coredll.dll")>
        Public Shared Function ResetEvent(ByVal hEvent As IntPtr) As Boolean
        End Function
    End Class

End Namespace
