' Stand-in for the hand-held single-channel spectrometer: it sits on the far end of a
' pseudo-terminal pair and speaks the serial protocol that ACQUIRE.vb expects. Its spectrum is
' computed from the integration time, averages, intensity and shutter it was last sent.
' Usage: mono Spectrometer.exe <device path> [battery volts, default 7.2]
Imports System.IO

Module Spectrometer

    Private Const NumPixels As Integer = 256
    Private Const LoadEnd As String = "S804000000FB"

    Private mPort As FileStream
    Private mBatteryVolts As Double = 7.2
    Private mIntegrationTime As Integer = 300   ' tenths of a millisecond
    Private mAverages As Integer = 1
    Private mIntensity As Integer = 0           ' tenths of a percent, 0 to 1023
    Private mShutterClosed As Boolean

    Sub Main(ByVal args() As String)
        If args.Length > 1 Then mBatteryVolts = Double.Parse(args(1), Globalization.CultureInfo.InvariantCulture)
        mPort = New FileStream(args(0), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Send(66)                ' power-up beacon of the boot loader
        Console.WriteLine("Spectrometer stand-in ready on " & args(0))
        Dim running As Boolean = False
        Dim loadText As String = Nothing
        Do
            Dim b As Integer = ReadByte()
            If loadText IsNot Nothing Then
                ' S-record load: every character is echoed until the end record is complete.
                Send(CByte(b))
                loadText &= ChrW(b)
                If loadText.EndsWith(LoadEnd) Then loadText = Nothing
            ElseIf Not running Then
                If b = 27 Then
                    Select Case ReadByte()
                        Case 82 : Send(49)               ' attention
                        Case 66 : ReadByte()             ' baud change
                        Case 76 : loadText = ""          ' S-record load
                        Case 74 : Send(41)               ' jump
                    End Select
                ElseIf b = 83 Then
                    running = True                       ' start the loaded program
                End If
            Else
                Select Case b
                    Case 1
                        Send(1)
                        mIntegrationTime = ReadWord()
                        mAverages = ReadWord()
                        mIntensity = ReadWord()
                    Case 2
                        Threading.Thread.Sleep(mIntegrationTime * Math.Max(mAverages, 1) \ 10)
                        Send(PackScan())
                    Case 16 : mShutterClosed = True
                    Case 32 : mShutterClosed = False
                End Select
            End If
        Loop
    End Sub

    ' Counts of one scan, held to 16 bits, summed over the averages. The dark level stays when
    ' the shutter is closed; light adds a peak that grows with integration time and intensity.
    Function Pixel(ByVal index As Integer) As Integer
        Dim level As Double = 120 + index \ 16
        If Not mShutterClosed Then
            level += mIntegrationTime * 8 * (1 + mIntensity / 1023) * Math.Exp(-((index - 140) / 55) ^ 2)
        End If
        Return CInt(Math.Min(65535, Math.Round(level))) * Math.Max(mAverages, 1)
    End Function

    ' Each pixel goes as its difference from the one before (pixel 0 as itself): six bits and a
    ' sign bit, then seven bits a byte while the high bit says more follow, a fourth byte whole.
    ' The battery reading follows, high byte first, in steps of 9.75 mV.
    Function PackScan() As Byte()
        Dim bytes As New List(Of Byte)
        Dim previous As Integer = 0
        For index As Integer = 0 To NumPixels - 1
            Dim value As Integer = Pixel(index)
            Dim difference As Integer = value - previous
            previous = value
            Dim magnitude As Integer = Math.Abs(difference)
            Dim first As Integer = (magnitude And 63) Or If(difference < 0, 64, 0)
            Dim rest As Integer = magnitude >> 6
            If rest = 0 Then
                bytes.Add(CByte(first))
            Else
                bytes.Add(CByte(first + 128))
                If rest < 128 Then
                    bytes.Add(CByte(rest))
                Else
                    bytes.Add(CByte((rest And 127) + 128))
                    rest >>= 7
                    If rest < 128 Then
                        bytes.Add(CByte(rest))
                    Else
                        bytes.Add(CByte((rest And 127) + 128))
                        bytes.Add(CByte(rest >> 7))
                    End If
                End If
            End If
        Next
        Dim battery As Integer = CInt(mBatteryVolts / 0.00975)
        bytes.Add(CByte(battery >> 8))
        bytes.Add(CByte(battery And 255))
        Return bytes.ToArray()
    End Function

    ' The program ends when the other end of the line goes away.
    Function ReadByte() As Integer
        Dim b As Integer = -1
        Try
            b = mPort.ReadByte()
        Catch ex As IOException
        End Try
        If b < 0 Then End
        Return b
    End Function

    Function ReadWord() As Integer
        Return ReadByte() * 256 + ReadByte()
    End Function

    Sub Send(ByVal ParamArray data() As Byte)
        mPort.Write(data, 0, data.Length)
        mPort.Flush()
    End Sub

End Module
