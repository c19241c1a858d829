Option Explicit On

Imports System
Imports System.Collections
Imports System.IO
Imports System.Drawing
Module [GLOBAL]

	' Global data structures
	' Identify debug settings   
	Public gMaxComPort As Short = 0
	''' <summary>
	''' ETrace values ascend from eNone through eBreif to eVerbose; a new level placed out of that
	''' order would break any greater-than or less-than test against gDebugLogLevel.
	''' </summary>
	Public gDebugLogLevel As ETrace = ETrace.eBreif
	Public gnDebugLogOverwrite As Integer = 1
	Public Enum ETrace
		eNone = 0
		eBreif = 1
		eVerbose = 2
	End Enum

    Public gnMainViewSpectraNumber As Integer = 0
    Public gnMainViewModifier As EDisplayMode = EDisplayMode.eDisplayRaw
    Public gstrMainViewXLabel As String = ""
    Public pbSpectraChart As New PictureBox
    Public Enum EDisplayMode
        eDisplayRaw = 0
        eDisplayReflectance = 1
        eDisplayAbsorbance = 2
    End Enum
	' API calls to event object.
	Public gEventHandle As IntPtr
	Public Const ERROR_ALREADY_EXISTS As Integer = 183

	' UniSpec Application path and filename, and main file path
	Public Const gstrAppName As String = "UniSpec Single Channel NETCF"
	Public Const gstrVersionNumber As String = "1.2"
	Public Const gstrCopyrightYear As String = "2009"
	Public gstrDefaultDataPath As String
	Public gstrDefaultDataFilename As String
	Public gstrAppPath As String

	' Global graphics variable for drawing lines
	Public gGrfx As Graphics

	' Spectra structure is the repository for a complete spectra.
	Public gSpectra() As SpectraStruct
	''' <summary>
	''' Being a Structure, an element copied out of gSpectra into a local is independent; changes
	''' must be written back through gSpectra(i) to take effect.
	''' </summary>
	Public Structure SpectraStruct
		Dim FileName As String
		Dim NumPoints As Short
		Dim IntegrationTime As Single		' integeration time equivalent in milliseconds
		Dim gain As Short
		Dim MinX As Single					' minimum wavelength of spectra
		Dim MaxX As Single					' maximum wavelength of spectra
		Dim MinY As Single
		Dim MaxY As Single
		Dim XScaleFactor As Single
		Dim YScaleFactor As Single
		Dim GridMinY As Single				' minimum Ydata point
		Dim GridMaxY As Single				' maximum Ydata point
		Dim UpperGridPos As Short
		Dim LowerGridPos As Short
		Dim LeftGridPos As Short
		Dim RightGridPos As Short
		Dim DatPoint As Short
		Dim OldDatPoint As Short
		Dim MarkerActive As Short			' mouse or buttons cause updating
		Dim ReflectanceOff As Short
		''' <summary>
		''' These codes match gkReflectanceSpectra, gkRawSpectra and gkReferenceSpectra, not
		''' EDisplayMode, where raw is 0 and reflectance is 1.
		''' </summary>
		Dim SpectraType As Short            ' 1 = reflectance, 2 = raw, 3 = reference
	End Structure

	'the following numbers indicate the SPCnum for the respective spectra 
	Public Const gkMaxNumOverlays As Short = 7 'max spectra that can be displayed simultaneously
	''' <summary>
	''' Slots 8 to 17 are fixed roles placed just above the overlay range, so overlay numbers must
	''' stay at or below gkMaxNumOverlays (7) to avoid landing on the dark slot. Any array indexed
	''' by these numbers needs an upper bound of at least 17.
	''' </summary>
	Public Const gkDarkSPCNum As Short = 8
	Public Const gkRefSPCNum As Short = 9
	Public Const gkRatioSPCNum As Short = 10
	Public Const gkNormDiffSPCNum As Short = 11
	Public Const gkExperimentalSPCNum As Short = 12
	Public Const gkDerivativeSPCNum As Short = 13
	Public Const gkIntegralSPCNum As Short = 14
	Public Const gkAverageSPCNum As Short = 15
	Public Const gkDiagnosticsSPCNum As Short = 16
	Public Const gkTempSPCNum As Short = 17			' index pointing to empty spectra

	''' <summary>
	''' gkMouseCalled and gkEraseMarker share -1, so a receiver cannot tell them apart by value
	''' alone; the meaning depends on which parameter carries it.
	''' </summary>
	Public Const gkMouseCalled As Short = -1
	Public Const gkEraseMarker As Short = -1
	Public Const gkRedrawMarker As Short = -2
	Public Const gkReflectanceSpectra As Short = 1
	Public Const gkRawSpectra As Short = 2
	Public Const gkReferenceSpectra As Short = 3

	' Slot roles by name, as the charts use them. Slot 2 holds File2 of the file maths, whose
	' type names the processed result.
	Public Enum eSPC
		Integral = 2
		DarkCurrent = gkDarkSPCNum
		Reference = gkRefSPCNum
		RatioIndex = gkRatioSPCNum
		NormalIndex = gkNormDiffSPCNum
		ExperimentalIndex = gkExperimentalSPCNum
		DerivativeIndex = gkDerivativeSPCNum
		IntegrateIndex = gkIntegralSPCNum
		AverageIndex = gkAverageSPCNum
		DiagnosticsIndex = gkDiagnosticsSPCNum
	End Enum
	Public Enum eProcessingType
		eReflec = gkReflectanceSpectra
		eRawData = gkRawSpectra
	End Enum

	' File maths: the data types of the two files and the slots ProcessMathFiles reads them from.
	Public Enum EUnISpec_DATATYPE
		eRefl = gkReflectanceSpectra
		eRaw = gkRawSpectra
		eRef = gkReferenceSpectra
	End Enum
	Public Enum EUnISpec_DATASET
		eData2 = 1
		eData3 = 2
	End Enum

	Public gTemparray() As Integer

	Public gCloseShutter As Short


	Public gLowerEle As Short
	Public gUpperEle As Short
	Public gZoomOn As Short			' not used
	Public gDonotzoom As Short
	Public gDefaultUserMsg As String = "Welcome to UniSpec...ready for DataScan"
	''' <summary>
	''' Module fields are initialised in declaration order, so gDefaultUserMsg must stay declared
	''' above this line; placed below, it would still be Nothing when this copy is taken.
	''' </summary>
	Public gstrUserMsg As String = gDefaultUserMsg

	' SerUniSpecDataScanMain parameters
	Public gHighWavelength As Single
	Public gLowWavelength As Single
	Public gIntensity As Short	 ' Value between 0 and 150 set in form 1

	' Data packing and parsing variables
	Public gPackedByteArray(1030) As Byte
	Public gNexBin As Integer = 0
	Public gNexByte As Integer = 0

	' variables to hold necessary form window data
	Structure FormSizeType
		Dim Top As Short
		Dim Left_Pos As Short
		Dim Width As Short
		Dim Height As Short
		Dim WindowState As Integer		 ' Minimized, maximized, normal
		Dim ViewTrue As Integer			 ' Form always on top (not fully implemented
	End Structure

	' Serial Data Flow Event variables
	' - Serial IO Error
	Public gSerialBytesReceived As Object = 0
	Public gScanBytesReceived As Object = 0
	Public gnBadConnection As Short
	Public gSerialStatus As ESerialRspStatus
	Public Enum ESerialRspStatus
		ePending = 0
		eDone = 1
		eError = 2
	End Enum
	Public gSerialOpPending As EUniSpecCommands
	Public gShowSpectra As Boolean = False
	' intensity value
	Public gReqIntens As Integer
	Public gReqNumtoa As Integer	'number to average
	Public gNumToAverage As Short
	Public gReqIntTime As Integer
	' Global object indicating operation type the UniSpec should perform
	Public Enum EUniSpecCommands
		''' <summary>
		''' The scan-side codes 1 to 32 are distinct bits, but the bootloader codes 128 to 133 share
		''' bit 128 and run in sequence (129 Or 1 is still 129), so treat every value as one
		''' command, never as combined flags. eListen is 0, so gSerialOpPending starts out as
		''' eListen.
		''' </summary>
		eListen = 0					' Listen for UniSpec serial port responses only
		eSetScanParams = 1			' Set scan parameters in preperation of scan operation
		eRequestScan = 2			' Request UniSpec to scan
		eSourceOff = 4
		eSourceOn = 8
		eCloseShutter = 16
		eOpenShutter = 32
		' BootLoader Commands
		eFWAttention = 128 'attention info after power up
		eFWLoad = 129 ' start a firmware program load
		eFWJump = 130 ' boot from spare program area to main program area
		eFWStart = 131 ' run the program in main program area
		eFWBaud9600 = 132 ' change baud rate to 9600
		eFWBaud19200 = 133 ' change baud rate to 19200
	End Enum

	Public gVoltage As Single
	Public gTime0 As Double
	Public gIntegTime As Integer
	Public gShowStdError As Short
	Public gOldShowStdError As Short
	Public gViewReflectanceOn As Short
	Public gViewAbsorbanceOn As Short
	Public gMarkerToView As Short
	Public gMarkerActive As Short
	Public gMouseMarkerActive As Short
	Public gIndexReset As Short
	Public gNumOverlays As Short
	Public gStartSPCNum As Short
	Public gMdiform1StartSPCNum As Short
	Public gExperimentalValid As Short
	Public gNormDiffValid As Short
	Public gElapsedTime As Single


	' Global object that defines the type of math operation to perform
	Public Enum EUniSpecMath
		eAdd = 1
		eSubtract = 2
		eMultiply = 3
		eDivide = 4
		eTransform = 5
		eDeriv = 6
		eAverage = 7
	End Enum
	Public gMathOp As EUniSpecMath

	Public gswRatio As StreamWriter
	Public gswNormDif As StreamWriter
	Public gswExper As StreamWriter
	Public gswDeriv As StreamWriter
	Public gswInteg As StreamWriter
	Public gswAve As StreamWriter
	Public gswDiag As StreamWriter
	Public gswDebugLog As StreamWriter

	Public gPrintedTitle As String
	Public gProcessing As Short
	Public gDerivnumber As Short
	Public gStampTime As Short

	''' <summary>
	''' Arrays declared with empty parentheses are Nothing until ReDim sizes them; indexing one
	''' before that throws NullReferenceException.
	''' </summary>
	Public gDerivArray() As Single
	Public gValY() As Short
	Public Const gkMAXELEMENTS As Short = 256
	Public gInstrumentWavelengths() As Single
	' Begin elements, End elements, and pixel spacing as they correlate to the grid
	' relative to the screen (not data). i.e. the grid could begin at 100 pixels on
	' x axis in pixels and end at 1000 pixels. Because the minimum number of elements
	' is 25, the grid is divided into 25 sections with grid records plotted at sections
	' Pixels between each of 24 grid lines is called pixspacing.
	Public gStartElement As Short
	Public gEndElement As Short
	Public gPixPerElement As Single
	Public gPageNum As Short
	Public gLeftGridPosMinusOffset As Single
	Public gGridWidth As Short
	Public gGridHeight As Short
	Public gTransFormA As Single
	Public gTransFormB As Single
	Public gTransFormC As Single
	Public gBeepOn As Short
	Public gSimulation As Short
	Public gUserSuppliedName As Short
	Public gAutoSaveOn As Short
	Public gProgramInit As Short
	Public gAutoSaveNamePrefix As String
	Public gAutoSaveFilePath As String
	Public gAutoSaveIndex As Short
	Public gAutoScanDelay As Single
	Public gFlattopped As Short
	Public gPrinterScale As Short
	Public gCoeffA As Double
	Public gCoeffB As Double
	Public gCoeffC As Double
	Public gstrNameOnly As String

	' ElementNum global values reference user defined files and must start at 1.
	' These values are updated when the file is saved and exported to a graph
	' object. They are used to generate graph text only.
	' they are also the max expected # of defined or saved files per file listing.
	Public gRatioElementNum As Short
	' used for narrowband detection
	Public gNormDiffElementNum As Short
	Public gExperimentalElementnum As Short
	Public gDerivativeElementNum As Short
	Public gIntegralElementNum As Short
	Public gAverageElementNum As Short
	Public gDiagnosticsElementNum As Short

	' Global referenced only by forms to indicate which form has curent focus.
	Public gnOnFormX As Short
	Public Const gkOnmdiform1 As Short = 0
	Public Const gkOnRatioForm As Short = 1
	Public Const gkOnNormDiffForm As Short = 2
	Public Const gkOnDerivativeForm As Short = 3
	Public Const gkOnIntegralForm As Short = 4
	Public Const gkOnAverageForm As Short = 5
	Public Const gkOnExperimentalForm As Short = 6
	Public Const gkOnDiagnosticsForm As Short = 7

	' These Globals define the order of artihmetic formulas generating index values displayed
	' in AverageGraphX forms where X = 2(Reflectance index), 3(NormDiff index), and 4(experimental)
	' Note the order of the index values contained in the IndexType structure
	Public Const gkRatioIndex As Short = 0
	''' <summary>
	''' These indices follow the order of Ratio, NormDiff and Experimental in IndexType; keep the
	''' two in step when either changes.
	''' </summary>
	Public Const gkNormDiffIndex As Short = 1
	Public Const gkExperimentalIndex As Short = 2

	' Structure holds data index values from similiarly named spectra files
	Structure IndexType
		Dim NumBands As Short
		Dim RatioNumerator As Short ' number of first band or mask
		Dim RatioDenominator As Short ' number of 2nd band or mask
		Dim NormDiffX As Short ' number of 1st band
		Dim NormDiffY As Short ' number of 2nd band
		Dim Band1 As Short
		Dim Band2 As Short
		Dim Band3 As Short
		Dim Band4 As Short
		Dim Op1 As Short ' number representing first operator
		Dim Op2 As Short ' number representing second operator
		Dim Op3 As Short ' number representing third operator
		Dim Derivative As Short ' 1 = calc 1st deriv, 2 = calc 2nd deriv.
		Dim Integral As Short ' Integrate between bands? 0 = no, 1 = yes
		Dim Average As Short ' average of bands? 0 = no, 1 = yes
		Dim Ratio As Single
		Dim NormDiff As Single
		Dim Experimental As Single
		Dim DerivResult As Single
		Dim IntegralResult As Single
		Dim AverageResult As Single
		Dim Diagnostics As Single
	End Structure
	''' <summary>
	''' gIndexVal is a Structure value, so assigning it elsewhere copies every field and later edits
	''' to the copy do not reach it.
	''' </summary>
	Public gIndexVal As IndexType 'these index values are from one file only
	Public gBandStartArray() As Single
	Public gBandEndArray() As Single

	'Global Reference variables
	Public gRefArray(,) As Single
	Public gDataArray(,) As Single
	Public gWaveArray(,) As Single  'array of wavelengths
	Public gAverageNameArray() As String
	Public gFilesToAverage As Short
	Public gUseAverage() As Short
	Public gReferenceFileOn As Short
	Public gstrReferenceFileName As String
	Public gDarkCorrectionOn As Short

	Public gstrFileName As String
	' Global constants
	Public Const gkBLACK As Integer = 0 ' An RGB value indicating black
	''' <summary>
	''' Colours are packed as red + green*256 + blue*65536, the VB RGB layout, not the ARGB layout
	''' of Color.FromArgb. For example gkYELLOW = 255 + 65280 = 65535, full red plus full green, and
	''' gkGREY is 127 in each channel. Passed straight to Color.FromArgb, red and blue would trade
	''' places and alpha would be zero.
	''' </summary>
	Public Const gkRED As Integer = 255
	Public Const gkGREEN As Integer = 65280
	Public Const gkYELLOW As Integer = 65535
	Public Const gkBLUE As Integer = 16711680
	Public Const gkMAGENTA As Integer = 16711935
	Public Const gkCYAN As Integer = 16776960
	Public Const gkWHITE As Integer = 16777215
	Public Const gkGREY As Integer = 8355711
	' Keyboard definitions
	Public Const KEY_ENTER As Short = &HD
	Public Const KEY_ESCAPE As Short = &H1B
	Public Const KEY_PAGEUP As Short = &H21
	Public Const KEY_PAGEDOWN As Short = &H22
	Public Const KEY_END As Short = &H23
	Public Const KEY_HOME As Short = &H24
	Public Const KEY_LEFT As Short = &H25
	Public Const KEY_UP As Short = &H26
	Public Const KEY_RIGHT As Short = &H27
	Public Const KEY_DOWN As Short = &H28
	Public Const gkKEY_DEL As Short = &H2E
	Public Const KEY_F1 As Short = 112
	Public Const KEY_F2 As Short = 113
	Public Const KEY_F3 As Short = 114
	Public Const KEY_F4 As Short = 115
	Public Const KEY_F5 As Short = 116
	Public Const KEY_F6 As Short = 117
	Public Const KEY_F7 As Short = 118
	Public Const KEY_F8 As Short = 119
	Public Const KEY_F9 As Short = 120
	Public Const KEY_F10 As Short = 121

	Public gnValidSpectra As Short
	Public gLastRxIndex As Integer = 0
	''' <summary>
	''' Upper bound 1024 gives 1025 bytes, indices 0 to 1024.
	''' </summary>
	Public gCompBuf(1024) As Byte
	Public gAutoScaleOnArray() As Short
	Public gManScaleMinYArray() As Single
	Public gManScaleMaxYArray() As Single
	Public gLowVoltageCount As Short = 0
	Public gFormSPCArray() As Short

	'Colors
	Structure ColorOfType
		Public Curve As Integer
		Public Text As Integer
		Public CHART_Lines As Integer
	End Structure
	Public gColorOf As ColorOfType
	Public gPathArrayList As New ArrayList

	Public gScanAttempted As Boolean = False
	Public gIniFound As Boolean = False
	''' <summary>
	''' Read once, when the module's fields are first initialised, not necessarily at process start.
	''' Environment.TickCount counts milliseconds in an Int32 and turns negative after about 24.9
	''' days of uptime.
	''' </summary>
	Public gStartTickCount As Int32 = Environment.TickCount

	Public gSoundPlayer As SoundPlayer = New SoundPlayer("\Windows\Asterisk.wav")

	''' <summary>
	''' A Class, not a Structure, so gYScalingArray holds references and a change made through any
	''' of them is shared. ToString returns strName, which is the text a ListBox or ComboBox shows
	''' for an entry.
	''' </summary>
	Class YScaleStructure
		Public strName As String
		Public nAutoOn As Short
		Public nMin As Single
		Public nMax As Single
		Public nFormIndex As Integer

		Public Overrides Function ToString() As String
			ToString = strName
		End Function
		''' <summary>
		''' Arguments come as name, form index, auto flag, min, max, unlike the field order. Short
		''' and Integer accept each other here, as do the two Singles, so a swapped argument
		''' compiles without complaint.
		''' </summary>
		Sub New(ByVal astrName As String, ByVal anFormIndex As Integer, ByVal aAuto As Short, ByVal aMin As Single, ByVal aMax As Single)
			strName = astrName
			nAutoOn = aAuto
			nMin = aMin
			nMax = aMax
			nFormIndex = anFormIndex
		End Sub
	End Class
	''' <summary>
	''' Upper bound 9 gives ten entries, 0 to 9, each Nothing until assigned.
	''' </summary>
	Public gYScalingArray(9) As YScaleStructure

	' global SPC number use to track # of files saved
	Public gnSPCNum As Short

	Public gnPort As Short = 1
	Public gOLShown As Boolean

End Module
