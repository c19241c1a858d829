' Declares native Windows CE functions from coredll.dll and two backlight routines from
' SmartIO.dll so managed code can call them directly. The functions cover starting processes,
' beeping, creating and closing events, writing to files or ports, changing system settings,
' moving the cursor and switching the backlight. ProcessInfo is the record that CreateProcess
' fills in for the caller.
Imports System.Runtime.InteropServices

''' <summary>
''' Sequential layout keeps the four fields in their declared order, so they line up with the native
''' process-information structure.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Class ProcessInfo
	''' <summary>
	''' These two handles belong to the caller once CreateProcess succeeds and can be released with
	''' CloseHandle.
	''' </summary>
	Public hProcess As System.IntPtr
	Public hThread As System.IntPtr
	Public ProcessID As System.IntPtr
	Public ThreadID As System.IntPtr
End Class 'ProcessInfo

Public Class Bitsy

#Region " P/Invoke Declarations "

	' Process / Thread creation
	<DllImport("coredll.dll")> _
	Public Shared Function CreateProcess(ByVal aImageName As String, ByVal aCmdLine As String, ByVal alpProcessAttributes As System.IntPtr, ByVal alpThreadAttributes As System.IntPtr, ByVal abInheritHandles As Integer, ByVal aCreationFlags As Integer, ByVal alpEnvironment As System.IntPtr, ByVal alpCurrentDir As System.IntPtr, ByVal aSI() As Byte, ByVal aPI As ProcessInfo) As Integer
	End Function	' CreateProcess

	' Beeptl'dee
	<DllImport("coredll.dll")> _
	Public Shared Function MessageBeep(ByVal aType As Integer) As Integer
	End Function	' MessageBeep

	' events
	<DllImport("coredll.dll", SetLastError:=True)> _
	Public Shared Function CreateEvent(ByVal aLPSEC As System.IntPtr, ByVal aManReset As Integer, ByVal aState As Integer, ByVal aName As String) As System.IntPtr
	End Function	' CreateEvent

	' handle closure
	<DllImport("coredll.dll")> _
	Public Shared Function CloseHandle(ByVal aHandle As System.IntPtr) As Integer
	End Function	' CloseHandle

	' file io
	<DllImport("coredll.dll")> _
	Public Shared Function CreateFile(ByVal aPort As String, ByVal aAccessMode As Integer, ByVal aShareMode As Integer, ByVal aSecurity As Integer, ByVal aCreate As Integer, ByVal aFlags As Integer, ByVal aTemplate As Integer) As System.IntPtr
	End Function	' CreateFile
	''' <summary>
	''' aData goes ByRef as one Byte, so the native side gets its address and reads aSize bytes from
	''' it; aWritten gets the count actually written.
	''' </summary>
	<DllImport("coredll.dll")> _
	Public Shared Function WriteFile(ByVal aHandle As System.IntPtr, ByRef aData As Byte, ByVal aSize As Integer, ByRef aWritten As Integer, ByVal aOverlapped As Integer) As Integer
	End Function	' WriteFile


	''' <summary>
	''' SetLastError lets callers read the failure code through Marshal.GetLastWin32Error.
	''' </summary>
	<DllImport("coredll.dll", SetLastError:=True)> _
	Public Shared Function SystemParametersInfo(ByVal aCmd As Integer, ByVal aOn As Integer, ByRef aBuf As System.IntPtr, ByVal aUpdate As Integer) As Integer
	End Function
	<DllImport("coredll.dll", SetLastError:=True)> _
	Public Shared Function SetCursorPos(ByVal aX As Integer, ByVal aY As Integer) As Boolean
	End Function

	<DllImport("SmartIO.dll")> _
	Public Shared Sub SIOBackLightOFF()
	End Sub

	<DllImport("SmartIO.dll")> _
	Public Shared Sub SIOBackLightON()
	End Sub

#End Region

End Class 'Bitsy
