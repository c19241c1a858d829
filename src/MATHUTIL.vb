' Numeric and spectrum-processing helpers that work on shared global tables: gDataArray,
' gWaveArray and gRefArray are indexed by spectrum slot and point, and band limits live in
' gBandStartArray and gBandEndArray. CalcDerivBand and Integrate locate the sample indices nearest
' a band's edges, then average the slope or sum the values over that range. ProcessMathFiles reads
' slots 2 and 1 from disk, copies file 1's header into slot 0, and picks a DoOperation variant by
' the two spectra types; that variant writes the result for gMathOp into slot 0. AverageFiles
' reads each listed file into slot 1 in turn, accumulates reference-divided values and writes the
' average, plus optional plus and minus one standard deviation spectra. Both routines then set
' overlay and view globals, call CalculateIndexValues, and may beep and autosave. Rounding, path
' splitting, swapping, log and arcsine helpers complete the module.
Option Strict Off
Option Explicit On

Imports System.Math

Module MATHUTIL

    ''' <summary>
    ''' Each point's slope is a central estimate, and the slopes are combined as a
    ''' wavelength-weighted mean. It reads gWaveArray and gDataArray at WavSt - 1 and WavEnd + 1, so
    ''' those neighbours must exist. Adjacent wavelengths must differ, or the slope divides by zero.
    ''' Example with 1 nm spacing, WavSt 10 and WavEnd 12: each weight is 2 / 2 = 1 and qdnorm is 2
    ''' + 0.5 + 0.5 = 3, so the result is the plain mean of the three slopes.
    ''' </summary>
    Public Function CalcDerivative(ByRef SPCNum As Short, ByRef WavSt As Short, ByRef WavEnd As Short) As Single
        'Calculates the derivative spectrum in gDerivArray() from gWaveArray and gDataArray
        'for the given spectrum for points from WavSt to WavEnd.
        'Normalization is simple average weighted by wavelength.
        Dim qn1, qn2, qtot, qdnorm As Single
        Dim i As Short

        qtot = 0
        For i = WavSt To WavEnd
            ' Backward slope, from the previous point to this one.
            qn1 = (gDataArray(SPCNum, i) - gDataArray(SPCNum, i - 1)) / (gWaveArray(SPCNum, i) - gWaveArray(SPCNum, i - 1))
            ' Forward slope, from this point to the next one.
            qn2 = (gDataArray(SPCNum, i + 1) - gDataArray(SPCNum, i)) / (gWaveArray(SPCNum, i + 1) - gWaveArray(SPCNum, i))
            ' Averaging the two one-sided slopes gives a centred estimate that still works on
            ' uneven spacing.
            gDerivArray(i) = (qn1 + qn2) / 2
            qtot = qtot + (gDerivArray(i) * (gWaveArray(SPCNum, i + 1) - gWaveArray(SPCNum, i - 1)))
        Next i
        qtot = qtot / 2
        ' The normaliser is the total width covered by those weights: from the midpoint below
        ' WavSt to the midpoint above WavEnd.
        qdnorm = gWaveArray(SPCNum, WavEnd) - gWaveArray(SPCNum, WavSt) + ((gWaveArray(SPCNum, WavEnd + 1) - gWaveArray(SPCNum, WavEnd)) / 2) + ((gWaveArray(SPCNum, WavSt) - gWaveArray(SPCNum, WavSt - 1)) / 2)
        CalcDerivative = qtot / qdnorm
    End Function

    ''' <summary>
    ''' The band index is gIndexVal.Derivative - 1. The index search matches the one in Integrate,
    ''' and the chosen range is passed to CalcDerivative.
    ''' </summary>
    Public Function CalcDerivBand(ByRef SPCNum As Short) As Single
        'Returns the average value of the derivative for the band gDerivative-1
        'for the given spectrum
        Dim WavSt, WavEnd As Short

        'Make sure the spectra will be resampled with increasing wavelength
        If gBandStartArray(gIndexVal.Derivative - 1) > gBandEndArray(gIndexVal.Derivative - 1) Then
            ' The swap writes back into the global band arrays, so later callers see the edges in
            ' ascending order.
            SwapSng(gBandStartArray(gIndexVal.Derivative - 1), gBandEndArray(gIndexVal.Derivative - 1))
        End If

        'Put a large value in the array past the high end to account for the possibility of
        'going over the wavelength range of the file.
        gWaveArray(SPCNum, gSpectra(SPCNum).NumPoints) = 900000

        ' The search starts at index 2 so that WavSt - 1 and WavSt - 2 exist for the step-back
        ' test and for CalcDerivative's neighbour reads.
        WavSt = 2
        ' This stops at the first sample at or above the band start.
        While gBandStartArray(gIndexVal.Derivative - 1) > gWaveArray(SPCNum, WavSt)
            WavSt = WavSt + 1
        End While

        'Step back if the previous wavelength is closer to the band start
        If gWaveArray(SPCNum, WavSt) - gBandStartArray(gIndexVal.Derivative - 1) > gBandStartArray(gIndexVal.Derivative - 1) - gWaveArray(SPCNum, WavSt - 1) Then
            ' Example: band start 500.4 with samples at 500 and 501 gives 0.6 > 0.4, so the start
            ' moves down to the 500 nm sample.
            WavSt = WavSt - 1
        End If

        ' The end search begins at the start index, so it never scans below it.
        WavEnd = WavSt
        While gBandEndArray(gIndexVal.Derivative - 1) > gWaveArray(SPCNum, WavEnd)
            WavEnd = WavEnd + 1
        End While
        'Step back if the previous wavelength is closer to the band end
        If gWaveArray(SPCNum, WavEnd) - gBandEndArray(gIndexVal.Derivative - 1) > gBandEndArray(gIndexVal.Derivative - 1) - gWaveArray(SPCNum, WavEnd - 1) Then
            WavEnd = WavEnd - 1
        End If

        ' If the end index falls one below the start, the range is rebuilt as the two samples from
        ' WavEnd upward.
        If WavEnd = WavSt - 1 Then
            WavSt = WavEnd
            WavEnd = WavSt + 1
        End If

        ' Any other inversion collapses to a single point, so CalcDerivative gets a non-empty
        ' loop.
        If WavEnd < WavSt Then
            WavEnd = WavSt
        End If

        CalcDerivBand = CalcDerivative(SPCNum, WavSt, WavEnd)
    End Function

    ''' <summary>
    ''' This reads the hex digits of the input as decimal digits. Example: 37 gives Int(37 / 16) = 2
    ''' and 37 - 32 = 5, so the result is 25, matching 0x25. With Option Strict Off, aDecimal is
    ''' handled late-bound.
    ''' </summary>
    Public Function DecToHex(ByRef aDecimal As Object) As Short
        Dim Hex_0 As Short
        Dim Hex_1 As Short
        Dim Hex_2 As Short

        Hex_2 = Int(aDecimal / 16)
        Hex_1 = aDecimal - Hex_2 * 16
        Hex_0 = Hex_2 * 10 + Hex_1
        DecToHex = Hex_0
    End Function
	
    ''' <summary>
    ''' The result is a sample standard deviation computed in one pass from the sum and the sum of
    ''' squares: sqrt((sum of x squared - n times avg squared) / (n - 1)). Example: values 2 and 4
    ''' give a sum of squares of 20 and n times avg squared of 18, so (20 - 18) / 1 = 2 and the
    ''' result is about 1.414. aSampleArray is indexed as (sample, element).
    ''' </summary>
    Public Function Deviation(ByRef ElementNumber As Short, ByRef aSampleArray(,) As Single, ByRef NumSamples As Short) As Single
        'Calculates the standard deviation of an array element given the number of samples to consider
        Dim Avg, ArgSum, Sum1 As Double
        Dim Diff As Double
        Dim k As Short

        Sum1 = 0
        ArgSum = 0
        For k = 0 To NumSamples - 1
            Sum1 = Sum1 + aSampleArray(k, ElementNumber)
            ArgSum = ArgSum + aSampleArray(k, ElementNumber) ^ 2
        Next k
        Avg = Sum1 / NumSamples
        Diff = NumSamples * Avg ^ 2
        ' If the sum of squares does not exceed n times avg squared, as with one sample or
        ' identical samples, the result is 0 rather than a square root of zero or of a rounding
        ' negative.
        If ArgSum > Diff Then
            Deviation = ((ArgSum - Diff) / (NumSamples - 1)) ^ 0.5
        Else
            Deviation = 0
        End If
    End Function
	
    ''' <summary>
    ''' Records the requested operation, marks the spectra invalid and blanks the file names of
    ''' slots 1 and 2.
    ''' </summary>
    Public Sub DoMath(ByRef aOp As Short)
        gMathOp = aOp
        gnValidSpectra = FALSE
        gSpectra(1).FileName = ""
        gSpectra(2).FileName = ""
    End Sub
	
    ''' <summary>
    ''' Select Case takes the first matching Case in order. Inputs up to 100 fall into the rising
    ''' ranges: below 3 gives 0.25, 3 to 10 gives 2, up to 50 gives 5, and up to 100 gives 10.
    ''' Larger inputs are then tested against thresholds from largest to smallest. Example: 1500
    ''' fails every test down to "&gt; 2000" and matches "&gt; 1000", giving 200.
    ''' </summary>
    Public Function FindInterval(ByRef WaveNos As Single) As Single
        'This function finds an appropriate wavelength interval based
        'on the wavelengths in the data.  Data collected by the instrument
        'is in wavelength and GRAMS format expects wavenumber.  Therefore a
        'reasonable mapping is necessary to conveniently store the data
        'in SPCs format. This is a mapping routine which is currently being used
        'to convert data to an appropriate format for storing in SPCs.
        Select Case WaveNos
            Case < 3
                FindInterval = 0.25
            Case <= 10
                FindInterval = 2
            Case <= 50
                FindInterval = 5
            Case <= 100
                FindInterval = 10
            Case > 60000
                FindInterval = 36000
            Case > 40000
                FindInterval = 18000
            Case > 20000
                FindInterval = 9000
            Case > 10000
                FindInterval = 4000
            Case > 6000
                FindInterval = 2500
            Case > 2000
                FindInterval = 400
            Case > 1000
                FindInterval = 200
            Case > 600
                FindInterval = 100
            Case > 250
                FindInterval = 50
            Case > 100
                FindInterval = 25
            Case Else
                FindInterval = 200
        End Select
    End Function
	
    ''' <summary>
    ''' Slots up to gkRefSPCNum share form 0, and the other named slots map one to one onto forms 1
    ''' to 7. A slot matching no case leaves the Short result at its default of 0.
    ''' </summary>
    Public Function FormFromSPCNum(ByRef SPCNum As Short) As Short
        'Finds the Form Index parameter for GRAMS/386 SPC files
        'based on internal spectrum number used in this program.
        'Note that SPC numbers 0-8 MUST be numbers 0 to 8 respectively
        'since they make reference to maximum possible file size arrays which are dimensioned in this chart.
        'Change this at your peril (there's probably a better way to do this, anyway.)
        'SPC numbers 9-16 can be changed for other purposes (but, again,
        'their relation to the original file sizes used in this application is what gives rise to their
        'form designation.)
        'Change this at your risk (again, there is probably a better way to do this)
        Select Case SPCNum
            Case <= gkRefSPCNum 'Includes scan 9
                FormFromSPCNum = 0
            Case gkRatioSPCNum
                FormFromSPCNum = 1
            Case gkNormDiffSPCNum
                FormFromSPCNum = 2
            Case gkExperimentalSPCNum
                FormFromSPCNum = 3
            Case gkDerivativeSPCNum
                FormFromSPCNum = 4
            Case gkIntegralSPCNum
                FormFromSPCNum = 5
            Case gkAverageSPCNum
                FormFromSPCNum = 6
            Case gkDiagnosticsSPCNum
                FormFromSPCNum = 7
        End Select
    End Function
	
    ''' <summary>
    ''' The quadratic calibration uses 1-based pixel numbers: wavelength = A + B * p + C * p
    ''' squared, with p = k + 1 for the 256 entries. The low and high limits are taken from the
    ''' first and last entries, so they follow the curve's ends.
    ''' </summary>
    Public Sub UseZeissCoeffs()
        Dim k As Short

        For k = 0 To 255
            gInstrumentWavelengths(k) = gCoeffA + gCoeffB * (k + 1) + gCoeffC * (k + 1) * (k + 1)
        Next k
        gLowWavelength = gInstrumentWavelengths(0)
        gHighWavelength = gInstrumentWavelengths(255)
    End Sub
	
    ''' <summary>
    ''' The result is the sum of the sample values in the nearest-index range, less a fractional
    ''' share of each edge sample for the part of its cell that lies outside the band. It is not
    ''' scaled by wavelength spacing. AverageVal is an output through ByRef.
    ''' </summary>
    Public Function Integrate(ByRef BandNumber As Short, ByRef AverageVal As Single, ByRef SPCNum As Short) As Single
        'This function integrates over the spectrum in gDataArray()/gWaveArray()
        'for the band specified by gBandStartArray() and
        'gBandEndArray().  Integrate returns the integral and
        'AverageVal returns the average reflectivity over the range given.
        Dim Sum As Single
        Dim NumPoints, i As Short
        Dim WavEnd, WavSt As Short
		
        ' A band number of -1 returns 0 and leaves AverageVal unchanged.
        If BandNumber = -1 Then
            Integrate = 0.0#
            Exit Function
        End If

        Sum = 0.0#

        ' Like CalcDerivBand, this swap rewrites the global band edges into ascending order.
        If gBandStartArray(BandNumber) > gBandEndArray(BandNumber) Then
            SwapSng(gBandStartArray(BandNumber), gBandEndArray(BandNumber))
        End If

        ' A band narrower than 0.01 is widened by 0.01 so the edge corrections act on a non-zero
        ' width. It grows downward near the top instrument wavelength and upward elsewhere, and
        ' the change is stored back into the global arrays.
        If gBandEndArray(BandNumber) - gBandStartArray(BandNumber) < 0.01 Then
            If gBandEndArray(BandNumber) > gInstrumentWavelengths(255) - 0.01 Then
                gBandStartArray(BandNumber) = gBandStartArray(BandNumber) - 0.01
            Else
                gBandEndArray(BandNumber) = gBandEndArray(BandNumber) + 0.01
            End If
        End If

        ' The search starts at 2 so the step-back test and the start correction can read WavSt -
        ' 1.
        WavSt = 2
        'Put a large value in the array past the high end to account for the possibility of going
        'over the wavelength range of the file.
        gWaveArray(SPCNum, gSpectra(SPCNum).NumPoints) = 900000

        While gBandStartArray(BandNumber) > gWaveArray(SPCNum, WavSt)
            WavSt = WavSt + 1
        End While

        'Step back if the previous wavelength is closer to the band start
        If gWaveArray(SPCNum, WavSt) - gBandStartArray(BandNumber) > gBandStartArray(BandNumber) - gWaveArray(SPCNum, WavSt - 1) Then
            WavSt = WavSt - 1
        End If

        WavEnd = WavSt

        ' The end search starts from WavSt and stops at the first sample at or above the band end;
        ' the sentinel at NumPoints bounds it.
        While gBandEndArray(BandNumber) > gWaveArray(SPCNum, WavEnd)
            WavEnd = WavEnd + 1
        End While

        'Step back if the previous wavelength is closer to the band end
        If gWaveArray(SPCNum, WavEnd) - gBandEndArray(BandNumber) > gBandEndArray(BandNumber) - gWaveArray(SPCNum, WavEnd - 1) Then
            WavEnd = WavEnd - 1
        End If

        ' This repairs an end index that lands one below the start by taking the two samples from
        ' WavEnd upward.
        If WavEnd = WavSt - 1 Then
            WavSt = WavEnd
            WavEnd = WavSt + 1
        End If

        If WavEnd < WavSt Then
            WavEnd = WavSt
        End If

        For i = WavSt To WavEnd
            Sum = Sum + gDataArray(SPCNum, i)
        Next i

        ' Each edge correction uses the sample spacing around its own edge sample.
        Integrate = Sum

        'Correct for beginning of band
        Integrate = Integrate - (gBandStartArray(BandNumber) - ((gWaveArray(SPCNum, WavSt) + gWaveArray(SPCNum, WavSt - 1)) / 2)) / (gWaveArray(SPCNum, WavSt + 1) - gWaveArray(SPCNum, WavSt - 1)) * 2 * gDataArray(SPCNum, WavSt)

        'Correct for end of band
        Integrate = Integrate - ((gWaveArray(SPCNum, WavEnd) + gWaveArray(SPCNum, WavEnd + 1)) / 2 - gBandEndArray(BandNumber)) / (gWaveArray(SPCNum, WavEnd + 1) - gWaveArray(SPCNum, WavEnd - 1)) * 2 * gDataArray(SPCNum, WavEnd)

        ' NumPoints is the inclusive point count, so WavSt 10 and WavEnd 14 average five samples.
        ' AverageVal divides the uncorrected Sum and so ignores the edge corrections.
        NumPoints = WavEnd - WavSt + 1
        ' The guard keeps an empty range from dividing by zero.
        If NumPoints > 0 Then
            AverageVal = Sum / NumPoints
        Else
            AverageVal = 0
        End If
		
    End Function

    ''' <summary>
    ''' The base-10 logarithm is computed as a ratio of natural logs. Zero and negative inputs
    ''' return 0 instead of raising an error or producing NaN.
    ''' </summary>
    Public Function LOG10(ByRef X As Single) As Single
        If X > 0 Then
            LOG10 = Log(X) / Log(10)
        Else
            LOG10 = 0
        End If
    End Function
	
    ''' <summary>
    ''' X is rounded to three significant digits by locating the third significant digit in X's Str
    ''' text and scaling by a power of ten.
    ''' </summary>
    Public Function Round(ByRef X As Single) As Single
        Dim BuffChar As Short
        Dim BuffStr As String
        Dim i, NumPts, SigDig, k, DecPos, NumDigits As Short
        Dim BuffSng As Single
        Dim BuffInt As Short
		
        ' Str puts a leading space before non-negative numbers, and the digit scan below skips it.
        BuffStr = Str(X)
        i = InStr(BuffStr, "E")
        ' InStr returns 0 when there is no "E", so any non-zero position selects exponent
        ' handling.
        If i Then
            'Exponential notation
            BuffInt = Val(Mid(BuffStr, i + 1))
            ' In exponent form the scale is 10^(2 - exponent), so 1.2345E-05 uses 10^7 and gives
            ' 1.23E-05.
            BuffSng = 10 ^ (2 - BuffInt)
        Else
            ' Example: " 12345" has no point, so DecPos becomes 7. The third digit is at k = 4,
            ' which moves to 5, giving a scale of 10^-2; 123.45 rounds to 123, and the result is
            ' 12300.
            NumPts = Len(BuffStr)
            DecPos = InStr(BuffStr, ".")
            If DecPos = 0 Then
                DecPos = NumPts + 1
            End If
            For k = 1 To NumPts
                BuffChar = Asc(Mid(BuffStr, k, 1))
                ' SigDig starts at 0, so at first only "1" to "9" pass (above 48), which skips
                ' leading zeros. Once a digit is counted, the bound drops to 47 and "0" counts
                ' too. Example: " 0.0123456" stops at the "3" (k = 7), DecPos is 3, and the scale
                ' is 10^4, giving 0.0123.
                If (BuffChar > (48 - SigDig)) And (BuffChar < 58) Then
                    SigDig = 1
                    NumDigits = NumDigits + 1
                    If NumDigits > 2 Then
                        Exit For
                    End If
                End If
            Next k
            ' k is the position of the third significant digit, or NumPts + 1 if the loop ran out.
            ' When there is no decimal point, DecPos was set just past the string. A digit before
            ' the point has no point between it and DecPos, so it moves up one place.
            If k < DecPos Then k = k + 1
            BuffSng = 10 ^ (k - DecPos)
        End If
        ' The 0.5001 offset with Int rounds halves upward. Int floors, so negative values round
        ' toward the larger number.
        Round = Int((X * BuffSng) + 0.5001) / BuffSng
    End Function
	
    ''' <summary>
    ''' The path is split into a drive (the first two characters when the second is ":"), a
    ''' directory ending in its last backslash, and the remaining file name. Example:
    ''' "C:\data\a.spu" gives "C:", "\data\" and "a.spu". If the rest has no backslash, Directory
    ''' and FileName keep whatever values the caller passed in.
    ''' </summary>
    Public Sub SeparatePath(ByRef Path As String, ByRef Drive As String, ByRef Directory As String, ByRef FileName As String)
        Dim PathLen As Short
        Dim BuffPath As String
		
        BuffPath = Path
        If Mid(BuffPath, 2, 1) = ":" Then
            Drive = Left(BuffPath, 2)
            BuffPath = Mid(BuffPath, 3)
        Else
            Drive = ""
        End If
        PathLen = Len(BuffPath)
        If PathLen > 0 Then
            ' The scan moves left to the last backslash, or stops at position 1.
            Do While Not (PathLen <= 1 Or Mid(BuffPath, PathLen, 1) = "\")
                PathLen = PathLen - 1
            Loop
            If Mid(BuffPath, PathLen, 1) = "\" Then
                Directory = Left(BuffPath, PathLen)
                FileName = Mid(BuffPath, PathLen + 1)
            End If
        End If
    End Sub
	
    Public Sub SwapInt(ByRef X As Short, ByRef Y As Short)
        Dim Buff As Short
        Buff = X
        X = Y
        Y = Buff
    End Sub

    ''' <summary>
    ''' The swap works through ByRef, so passing array elements exchanges them in place; the band
    ''' routines use it to order band edges.
    ''' </summary>
    Public Sub SwapSng(ByRef X As Single, ByRef Y As Single)
        Dim Buff As Single
        Buff = X
        X = Y
        Y = Buff
    End Sub
	
    ''' <summary>
    ''' The routine blanks slots 1 and 2 and checks validity. For each gMathOp it then combines them
    ''' into slot 0 with file 2 rescaled to file 1's reference, and finally refreshes the chart and
    ''' may beep and autosave.
    ''' </summary>
    Public Sub XDoMath(ByRef MathOp As EUniSpecMath)
        Dim i As Short
		
        gnValidSpectra = FALSE

        Select Case MathOp
            Case EUniSpecMath.eDivide
            Case EUniSpecMath.eTransform
                If gTransFormA <> 0 Then
                End If
        End Select

        gnSPCNum = 1

        If MathOp = EUniSpecMath.eTransform And gTransFormA = 0 Then
        Else
            MsgBox("Invalid File Name!", MsgBoxStyle.Exclamation, "UniSpec")
            Exit Sub
        End If

        'Clear out the spectrum arrays to receive zeros in case the two sets are
        'not the same size (points).
        For i = 0 To 256
            gDataArray(gnSPCNum, i) = 0
        Next i

        Select Case MathOp
            Case EUniSpecMath.eDivide
            Case EUniSpecMath.eTransform
                If gTransFormB <> 0 Then
                End If
        End Select

        gnSPCNum = 2

        If MathOp = EUniSpecMath.eTransform And gTransFormA = 0 Then
        Else
            MsgBox("Invalid File Name!", MsgBoxStyle.Exclamation, "UniSpec")
            Exit Sub
        End If

        For i = 0 To 256
            gDataArray(gnSPCNum, i) = 0
        Next i

        gnValidSpectra = 0
        If gnValidSpectra <> -1 Then
            MsgBox("File Error!", MsgBoxStyle.Exclamation, "UniSpec")
            Exit Sub
        End If

        gnValidSpectra = 0
        If gnValidSpectra <> -1 Then
            MsgBox("File Error!", MsgBoxStyle.Exclamation, "UniSpec")
            Exit Sub
        End If


        'Initialization of new spectrum.  Set new spectrum number to 0.
        gnSPCNum = 0
        gSpectra(gnSPCNum).NumPoints = gSpectra(1).NumPoints
        gSpectra(gnSPCNum).MaxX = gSpectra(1).MaxX
        gSpectra(gnSPCNum).MinX = gSpectra(1).MinX
        gSpectra(gnSPCNum).IntegrationTime = gSpectra(1).IntegrationTime
        ' Zero references become 1 so the reference divisions below never divide by zero.
        For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
            If gRefArray(1, i) = 0 Then
                gRefArray(1, i) = 1
            End If
            If gRefArray(2, i) = 0 Then
                gRefArray(2, i) = 1
            End If
        Next i

        Select Case MathOp
            Case EUniSpecMath.eAdd
                For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
                    ' File 2 is multiplied by ref1 / ref2, which expresses it against file 1's
                    ' reference; the result keeps file 1's reference. Example: data2 50, ref1 200
                    ' and ref2 100 add 100.
                    gDataArray(gnSPCNum, i) = gDataArray(1, i) + gDataArray(2, i) * gRefArray(1, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = gRefArray(1, i)
                Next i
            Case EUniSpecMath.eSubtract
                For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gDataArray(1, i) - gDataArray(2, i) * gRefArray(1, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = gRefArray(1, i)
                Next i
            Case EUniSpecMath.eMultiply
                For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gDataArray(1, i) * (gDataArray(2, i) / gRefArray(2, i))
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = gRefArray(1, i)
                Next i
            Case EUniSpecMath.eDivide
                For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
                    If gDataArray(2, i) <> 0 Then
                        ' File 1 is divided by file 2's value over its reference. A zero file 2
                        ' value gives 1 instead.
                        gDataArray(gnSPCNum, i) = gDataArray(1, i) / (gDataArray(2, i) / gRefArray(2, i))
                    Else
                        gDataArray(gnSPCNum, i) = 1
                    End If
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = gRefArray(1, i)
                Next i
            Case EUniSpecMath.eTransform
                ' When both coefficients are zero, the output is resized to 256 points and file
                ' 1's wavelengths are replaced by the instrument calibration, so the result
                ' depends only on gTransFormC and ref1.
                If gTransFormA = 0 And gTransFormB = 0 Then
                    'initialization of new spectrum.  This changes the original file.
                    gSpectra(gnSPCNum).NumPoints = 256
                    gnValidSpectra = -1
                    gSpectra(gnSPCNum).MinX = gInstrumentWavelengths(0)
                    gSpectra(gnSPCNum).MaxX = gInstrumentWavelengths(255)
                    For i = 0 To 255
                        gWaveArray(1, i) = gInstrumentWavelengths(i)
                    Next i
                End If
                For i = 0 To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gTransFormA * gDataArray(1, i) + gTransFormB * gDataArray(2, i) * gRefArray(1, i) / gRefArray(2, i) + gTransFormC * gRefArray(1, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = gRefArray(1, i)
                Next i

        End Select
        ' Only a valid result is shown: the overlay count is reset, the chart is refreshed from
        ' slot 0, and the overlay count is then set to 1.
        If gnValidSpectra = -1 Then
            gNumOverlays = 0
            gStartSPCNum = gnSPCNum
            pbSpectraChart.Refresh()
            If gBeepOn Then gSoundPlayer.Play()
            gNumOverlays = 1
            If gAutoSaveOn Then
                Call SaveAutoScan()
            End If

        End If
    End Sub
	
	
    ''' <summary>
    ''' The arcsine is computed in double precision as atan(x / sqrt(1 - x squared)). Exactly 1 and
    ''' -1 are answered directly with plus and minus pi/2, because the denominator would be zero. X
    ''' must lie within -1 to 1.
    ''' </summary>
    Public Function ARCSIN(ByRef X As Double) As Double
        'This program calculates trig functions based on double precision variables.
        'Build in trig functions for double precision use single precision data types.
        Select Case X
            Case 1
                ARCSIN = 1.5707963267949
            Case -1
                ARCSIN = -1.5707963267949
            Case Else
                ARCSIN = Math.Atan(X / ((1 - X ^ 2) ^ 0.5))
        End Select
    End Function
	
    ''' <summary>
    ''' Each file in gAverageNameArray is read into slot 1. Its reference-divided values are summed
    ''' in slot 0 and, when standard errors are on, stored per file in SampleArray. The average is
    ''' then written to AvgSpectrumNum, with wavelengths from the last file read. With standard
    ''' errors, slots 1 and 0 receive the average minus and plus one deviation.
    ''' </summary>
    Public Sub AverageFiles()
        Dim Deviat As Single
        Dim k, Numpoints, m As Short
        Dim ReadSpectrumNum, SampleArraySpectrumNum, SumSpectrumNum As Short
        Dim AvgSpectrumNum, AverageMinus, AverageStdplus As Short
        Dim SampleArray(,) As Single = Nothing

        gnValidSpectra = -1

        SumSpectrumNum = 0
        ReadSpectrumNum = 1
        SampleArraySpectrumNum = 3

        ' The standard-error flag is restored from gOldShowStdError here and again after each file
        ' read.
        gShowStdError = gOldShowStdError

        'If standard errors are shown, the average spectrum is number 2,
        'average - std dev is number 1 and average + std dev is number 0.
        If gShowStdError Then
            AverageStdplus = 0
            AverageMinus = 1
            AvgSpectrumNum = 2
        Else
            AvgSpectrumNum = FALSE
        End If
        gnSPCNum = AvgSpectrumNum

        ' The count starts at 257 and shrinks to the shortest file read.
        Numpoints = 257
        'Clear out the sum array.
        For k = 0 To 256
            gDataArray(SumSpectrumNum, k) = 0
        Next k

        'Redimension the sample array.
        If gShowStdError Then
            ' There is one row per file and one column per point index.
            ReDim SampleArray(gFilesToAverage - 1, 257)
        End If


        For k = FALSE To gFilesToAverage - 1
            gSpectra(ReadSpectrumNum).FileName = gAverageNameArray(k)
            ' Each read overwrites slot 1, so only the last file's wavelengths and metadata remain
            ' there.
            ReadFile(ReadSpectrumNum)

            ' Zero references become 1 so the divisions below never divide by zero.
            For m = 0 To gSpectra(ReadSpectrumNum).NumPoints - 1
                If gRefArray(ReadSpectrumNum, m) = 0 Then
                    gRefArray(ReadSpectrumNum, m) = 1
                End If
            Next m

            'If the first spectrum, keep its reference values.
            If k = FALSE Then
                For m = 0 To gSpectra(ReadSpectrumNum).NumPoints - 1
                    ' The first file's reference is kept in slot 3 and becomes the average
                    ' spectrum's reference.
                    gRefArray(SampleArraySpectrumNum, m) = gRefArray(ReadSpectrumNum, m)
                Next m
            End If
            gShowStdError = gOldShowStdError

            'Sum the given spectrum into the sum array as each spectrum is opened.
            For m = FALSE To gSpectra(ReadSpectrumNum).NumPoints - 1
                ' Each value is divided by its own reference before it is summed, so files with
                ' different references average on a common scale. Example: data 80 with reference
                ' 100 adds 0.8.
                gDataArray(SumSpectrumNum, m) = gDataArray(SumSpectrumNum, m) + gDataArray(ReadSpectrumNum, m) / gRefArray(ReadSpectrumNum, m)
                If gShowStdError Then
                    SampleArray(k, m) = gDataArray(ReadSpectrumNum, m) / gRefArray(ReadSpectrumNum, m)
                End If
            Next m

            'When averaging, truncate to shortest spectrum length.
            If Numpoints > gSpectra(ReadSpectrumNum).NumPoints Then Numpoints = gSpectra(ReadSpectrumNum).NumPoints
        Next k

        'Copy the number of points to the average spectrum.
        gSpectra(AvgSpectrumNum).NumPoints = Numpoints
        For k = 0 To gSpectra(AvgSpectrumNum).NumPoints Step 1
            ' The divisor is the file count, gFilesToAverage.
            gDataArray(AvgSpectrumNum, k) = gDataArray(SumSpectrumNum, k) / gFilesToAverage 'divide
            gWaveArray(AvgSpectrumNum, k) = gWaveArray(ReadSpectrumNum, k)
            gRefArray(AvgSpectrumNum, k) = gRefArray(SampleArraySpectrumNum, k)
            gRefArray(gnSPCNum, k) = 1
        Next k

        'Calculate the standard deviation spectra around the average spectrum.
        If gShowStdError Then
            For k = 0 To gSpectra(AvgSpectrumNum).NumPoints
                ' The spread at each point is taken across all files using the stored
                ' reference-divided values.
                Deviat = Deviation(k, SampleArray, gFilesToAverage)
                gDataArray(AverageMinus, k) = gDataArray(AvgSpectrumNum, k) - Deviat
                gDataArray(AverageStdplus, k) = gDataArray(AvgSpectrumNum, k) + Deviat
                gWaveArray(AverageMinus, k) = gWaveArray(ReadSpectrumNum, k)
                gWaveArray(AverageStdplus, k) = gWaveArray(ReadSpectrumNum, k)
                gRefArray(AverageMinus, k) = 1
                gRefArray(AverageStdplus, k) = 1
            Next k

        End If

        If gShowStdError Then
            CopySpectraTypeExcludeData(ReadSpectrumNum, AverageStdplus)
            CopySpectraTypeExcludeData(ReadSpectrumNum, AverageMinus)
            CopySpectraTypeExcludeData(ReadSpectrumNum, gnSPCNum)
        End If

        If gShowStdError Then
            ' The array is cleared only on the standard-error path, where it was allocated.
            Array.Clear(SampleArray, 0, SampleArray.Length)

            ' With standard errors, the chart starts at the plus-one-deviation slot. The later
            ' increment brings the overlay count to 3, or to 1 without standard errors.
            gNumOverlays = 2
            gStartSPCNum = AverageStdplus
        Else
            gNumOverlays = 0
            gStartSPCNum = gnSPCNum
        End If


        gSpectra(gnSPCNum).MinX = gSpectra(ReadSpectrumNum).MinX
        gSpectra(gnSPCNum).MaxX = gSpectra(ReadSpectrumNum).MaxX

        gnMainViewSpectraNumber = gnSPCNum
        gstrMainViewXLabel = "Wavelength (nm)"

        gProcessing = TRUE
        gViewReflectanceOn = FALSE
        gViewAbsorbanceOn = FALSE
        MDIForm1.DefInstance.SetRawReflectanceAbsorbanceUI()

        ' gMathOp is set to eAverage before CalculateIndexValues runs.
        gMathOp = EUniSpecMath.eAverage
        CalculateIndexValues()
        gNumOverlays = gNumOverlays + 1


        'Play sound if selected
        If gBeepOn Then gSoundPlayer.Play()

        'Save file if selected
        If gAutoSaveOn Then
            Call SaveAutoScan()
        End If


    End Sub


    ''' <summary>
    ''' Slot 2 is read before slot 1. A name of 80 blanks or 80 null characters skips the read and
    ''' keeps the slot's current data. The result lands in slot 0 and is then shown, and may be
    ''' autosaved.
    ''' </summary>
    Public Sub ProcessMathFiles()
        Dim i As Short
        Dim ErrMsg As String

        'Read file 2
        gnSPCNum = 2
        If Not (gSpectra(gnSPCNum).FileName = New String(" ", 80)) And Not (gSpectra(gnSPCNum).FileName = New String(Chr(0), 80)) Then
            gnValidSpectra = FALSE
            ReadFile(gnSPCNum)
            ' The code treats -1 in gnValidSpectra as a successful read and leaves without
            ' computing on anything else.
            If gnValidSpectra <> -1 Then
                MsgBox("File Error in File2!", MsgBoxStyle.Exclamation, "UniSpec")
                Exit Sub
            End If
        End If

        'Read file 1
        gnSPCNum = 1
        If Not (gSpectra(gnSPCNum).FileName = New String(" ", 80)) And Not (gSpectra(gnSPCNum).FileName = New String(Chr(0), 80)) Then
            gnValidSpectra = FALSE
            ReadFile(gnSPCNum)
            If gnValidSpectra <> -1 Then
                MsgBox("File Error in File1!", MsgBoxStyle.Exclamation, "UniSpec")
                Exit Sub
            End If
        End If

        'Initialization of new spectrum.  Set new spectrum number to 0.
        'Do math on files 1 and 2
        Try
            gnSPCNum = 0
            ' The result takes file 1's point count, range and integration time, and every
            ' operation loops over that count.
            gSpectra(gnSPCNum).NumPoints = gSpectra(1).NumPoints
            gSpectra(gnSPCNum).MaxX = gSpectra(1).MaxX
            gSpectra(gnSPCNum).MinX = gSpectra(1).MinX
            gSpectra(gnSPCNum).IntegrationTime = gSpectra(1).IntegrationTime
            gSpectra(gnSPCNum).FileName = ""
            ' Zero references become 1 so the reference divisions in the operations never divide
            ' by zero.
            For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                If gRefArray(1, i) = 0 Then
                    gRefArray(1, i) = 1
                End If
                If gRefArray(2, i) = 0 Then
                    gRefArray(2, i) = 1
                End If
            Next i

            'Select the operation by the spectra types of the two files
            Select Case gSpectra(1).SpectraType
                Case gkReflectanceSpectra     'Reflectance file 1
                    Select Case gSpectra(2).SpectraType
                        Case gkReflectanceSpectra 'Reflectance file 2
                            DoOperationRefl(gDataArray, gDataArray)
                        Case gkRawSpectra 'Raw file 2
                            DoOperationReflFirstOp(gDataArray, gDataArray)
                        Case Else
                            DoOperationReflFirstOp(gDataArray, gDataArray)
                    End Select
                Case gkRawSpectra   'Raw file 1
                    Select Case gSpectra(2).SpectraType
                        Case gkReflectanceSpectra 'Reflectance file 2
                            DoOperationReflSecondOp(gDataArray, gDataArray)
                        Case gkRawSpectra 'Raw file 2
                            DoOperation(gDataArray, gDataArray)
                        Case Else
                            DoOperation(gDataArray, gRefArray)
                    End Select
                Case Else
                    Select Case gSpectra(2).SpectraType
                        Case gkReflectanceSpectra 'Reflectance file 2
                            DoOperationReflSecondOp(gRefArray, gDataArray)
                        Case gkRawSpectra 'Raw file 2
                            DoOperation(gRefArray, gDataArray)
                        Case Else
                            DoOperation(gRefArray, gRefArray)
                    End Select
            End Select


            ' The autosave name is the prefix plus the index padded with zeros to five digits.
            ' Example: index 7 gives prefix + "00007.spu". A trailing backslash is removed from
            ' the data path before joining, so the separator is not doubled.
            If gAutoSaveOn Then
                gAutoSaveIndex = gAutoSaveIndex + 1
                Dim Name As String
                Name = CleanInt(gAutoSaveIndex)
                Dim namelen As Short = Len(Name)
                If Right(gstrDefaultDataPath, 1) = "\" Then
                    gstrDefaultDataPath = Left(gstrDefaultDataPath, Len(gstrDefaultDataPath) - 1)
                End If

                gstrNameOnly = gAutoSaveNamePrefix + New String("0", 5 - namelen) + Name + ".spu"
                gAutoSaveFilePath = gstrDefaultDataPath + "\" + gstrNameOnly
                gstrNameOnly = "File: " + gstrNameOnly
            End If

            ' gnValidSpectra still holds the status of the last read here, or -1 set by a
            ' transform with zero coefficients.
            If gnValidSpectra = -1 Then
                gNumOverlays = 0

                gStartSPCNum = gnSPCNum
                gnMainViewSpectraNumber = gnSPCNum
                gMarkerToView = gnSPCNum
                gstrMainViewXLabel = "Wavelength (nm)"
                gProcessing = TRUE
                gViewReflectanceOn = FALSE
                gViewAbsorbanceOn = FALSE
                MDIForm1.DefInstance.SetRawReflectanceAbsorbanceUI()
                CalculateIndexValues()

                'Play sound if selected
                If gBeepOn Then gSoundPlayer.Play()
                gNumOverlays = 1

                'Save file if selected
                If gAutoSaveOn Then
                    ' With a user-supplied name, the file is saved directly while Timer1 is held
                    ' off, and the timer's previous state is restored afterward; otherwise
                    ' SaveAutoScan names it.
                    If gUserSuppliedName = -1 Then
                        gAutoSaveIndex = 0
                        Dim Buff As Boolean
                        Buff = MDIForm1.DefInstance.Timer1.Enabled
                        MDIForm1.DefInstance.Timer1.Enabled = FALSE         'silence file macros during processing
                        Call SaveFile(gnSPCNum)
                        MDIForm1.DefInstance.Timer1.Enabled = Buff
                    Else
                        Call SaveAutoScan()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrMsg = String.Format("{0} Error processing selected files.", ex.Message)
            DebugLogWriteLine(ErrMsg, ETrace.eBreif)
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "UniSpec")
        End Try

    End Sub

    ''' <summary>
    ''' Raw operands are combined point by point: file 1 is read from Array1 row 1 and file 2 from
    ''' Array2 row 2. The result goes to slot 0 with file 1's wavelengths and a reference of 1.
    ''' </summary>
    Private Sub DoOperation(ByRef Array1(,) As Single, ByRef Array2(,) As Single)
        Dim i As Short

        gnSPCNum = FALSE
        Select Case gMathOp
            Case EUniSpecMath.eAdd
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) + Array2(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    If gSpectra(2).SpectraType = gkReferenceSpectra Then
                        gRefArray(gnSPCNum, i) = 1
                    Else
                        gRefArray(gnSPCNum, i) = 1
                    End If
                Next i
            Case EUniSpecMath.eSubtract
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) - Array2(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    If gSpectra(2).SpectraType = gkReferenceSpectra Then
                        gRefArray(gnSPCNum, i) = 1
                    Else
                        gRefArray(gnSPCNum, i) = 1
                    End If
                Next i
            Case EUniSpecMath.eMultiply
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) * Array2(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    If gSpectra(2).SpectraType = gkReferenceSpectra Then
                        gRefArray(gnSPCNum, i) = 1
                    Else
                        gRefArray(gnSPCNum, i) = 1
                    End If
                Next i
            Case EUniSpecMath.eDivide
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    ' A zero file 2 value gives 1 instead of dividing.
                    If gDataArray(2, i) <> 0 Then
                        gDataArray(gnSPCNum, i) = Array1(1, i) / Array2(2, i)
                    Else
                        gDataArray(gnSPCNum, i) = 1
                    End If

                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)

                    If gSpectra(2).SpectraType = gkReferenceSpectra Then
                        gRefArray(gnSPCNum, i) = 1
                    Else
                        gRefArray(gnSPCNum, i) = 1
                    End If
                Next i
            Case EUniSpecMath.eTransform
                ' When A and B are both zero, the output is resized to 256 points with calibration
                ' wavelengths and marked valid, so every point equals gTransFormC.
                If gTransFormA = 0 And gTransFormB = 0 Then
                    'initialization of new spectrum.  This changes the original file.
                    gSpectra(gnSPCNum).NumPoints = 256
                    gnValidSpectra = -1
                    gSpectra(gnSPCNum).MinX = gInstrumentWavelengths(0)
                    gSpectra(gnSPCNum).MaxX = gInstrumentWavelengths(255)
                    For i = 0 To 255
                        gWaveArray(1, i) = gInstrumentWavelengths(i)
                    Next i
                End If
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    ' Transform computes A * file1 + B * file2 + C.
                    gDataArray(gnSPCNum, i) = gTransFormA * Array1(1, i) + gTransFormB * Array2(2, i) + gTransFormC
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    If gSpectra(2).SpectraType = gkReferenceSpectra Then
                        gRefArray(gnSPCNum, i) = 1
                    Else
                        gRefArray(gnSPCNum, i) = 1
                    End If
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Both files are reflectance, so each value is divided by its own reference before combining,
    ''' and the result's reference is 1. Example for add: 80 / 100 + 30 / 60 gives 1.3.
    ''' </summary>
    Private Sub DoOperationRefl(ByRef Array1(,) As Single, ByRef Array2(,) As Single)
        Dim i As Short

        gnSPCNum = FALSE
        Select Case gMathOp
            'Defined for File1 Refl, and File2 Refl
            Case EUniSpecMath.eAdd
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gDataArray(1, i) / gRefArray(1, i) + gDataArray(2, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eSubtract
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gDataArray(1, i) / gRefArray(1, i) - gDataArray(2, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eMultiply
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gDataArray(1, i) / gRefArray(1, i) * (gDataArray(2, i) / gRefArray(2, i))
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eDivide
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    If gDataArray(2, i) <> 0 Then
                        gDataArray(gnSPCNum, i) = gDataArray(1, i) / gRefArray(1, i) / (gDataArray(2, i) / gRefArray(2, i))
                    Else
                        gDataArray(gnSPCNum, i) = 1
                    End If
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eTransform
                ' When A and B are both zero, the same 256-point reset as in DoOperation runs.
                If gTransFormA = 0 And gTransFormB = 0 Then
                    'initialization of new spectrum.  This changes the original file.
                    gSpectra(gnSPCNum).NumPoints = 256
                    gnValidSpectra = -1
                    gSpectra(gnSPCNum).MinX = gInstrumentWavelengths(0)
                    gSpectra(gnSPCNum).MaxX = gInstrumentWavelengths(255)
                    For i = 0 To 255
                        gWaveArray(1, i) = gInstrumentWavelengths(i)
                    Next i
                End If
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gTransFormA * gDataArray(1, i) / gRefArray(1, i) + gTransFormB * gDataArray(2, i) / gRefArray(2, i) + gTransFormC
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
        End Select
    End Sub


    ''' <summary>
    ''' File 1 is reflectance and is divided by ref1, while file 2 is used raw. Example for divide:
    ''' 80 / 100 / 2 gives 0.4.
    ''' </summary>
    Private Sub DoOperationReflFirstOp(ByRef Array1(,) As Single, ByRef Array2(,) As Single)
        Dim i As Short

        gnSPCNum = FALSE
        Select Case gMathOp
            'Defined for File1 Refl, and File2 Raw
            Case EUniSpecMath.eAdd
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) / gRefArray(1, i) + Array2(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1  'This quantity is already unweighted.
                Next i
            Case EUniSpecMath.eSubtract
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) / gRefArray(1, i) - Array2(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eMultiply
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) / gRefArray(1, i) * Array2(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eDivide
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    If gDataArray(2, i) <> 0 Then
                        gDataArray(gnSPCNum, i) = Array1(1, i) / gRefArray(1, i) / Array2(2, i)
                    Else
                        gDataArray(gnSPCNum, i) = 1
                    End If
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eTransform
                ' When A and B are both zero, the same 256-point reset as in DoOperation runs.
                If gTransFormA = 0 And gTransFormB = 0 Then
                    'initialization of new spectrum.  This changes the original file.
                    gSpectra(gnSPCNum).NumPoints = 256
                    gnValidSpectra = -1
                    gSpectra(gnSPCNum).MinX = gInstrumentWavelengths(0)
                    gSpectra(gnSPCNum).MaxX = gInstrumentWavelengths(255)
                    For i = 0 To 255
                        gWaveArray(1, i) = gInstrumentWavelengths(i)
                    Next i
                End If
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gTransFormA * Array1(1, i) / gRefArray(1, i) + gTransFormB * Array2(2, i) + gTransFormC
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
        End Select
    End Sub

    ''' <summary>
    ''' File 2 is reflectance and is divided by ref2, while file 1 is used raw. Example for
    ''' multiply: 3 * 40 / 80 gives 1.5.
    ''' </summary>
    Private Sub DoOperationReflSecondOp(ByRef Array1(,) As Single, ByRef Array2(,) As Single)
        Dim i As Short

        gnSPCNum = FALSE
        Select Case gMathOp
            'Defined for File1 Raw, and File2 Refl
            Case EUniSpecMath.eAdd
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) + Array2(2, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eSubtract
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) - Array2(2, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eMultiply
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = Array1(1, i) * Array2(2, i) / gRefArray(2, i)
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eDivide
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    If gDataArray(2, i) <> 0 Then
                        gDataArray(gnSPCNum, i) = Array1(1, i) / (Array2(2, i) / gRefArray(2, i))
                    Else
                        gDataArray(gnSPCNum, i) = 1
                    End If
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
            Case EUniSpecMath.eTransform
                ' When A and B are both zero, the same 256-point reset as in DoOperation runs.
                If gTransFormA = 0 And gTransFormB = 0 Then
                    'initialization of new spectrum.  This changes the original file.
                    gSpectra(gnSPCNum).NumPoints = 256
                    gnValidSpectra = -1
                    gSpectra(gnSPCNum).MinX = gInstrumentWavelengths(0)
                    gSpectra(gnSPCNum).MaxX = gInstrumentWavelengths(255)
                    For i = 0 To 255
                        gWaveArray(1, i) = gInstrumentWavelengths(i)
                    Next i
                End If
                For i = FALSE To gSpectra(gnSPCNum).NumPoints - 1
                    gDataArray(gnSPCNum, i) = gTransFormA * Array1(1, i) + gTransFormB * Array2(2, i) / gRefArray(2, i) + gTransFormC
                    gWaveArray(gnSPCNum, i) = gWaveArray(1, i)
                    gRefArray(gnSPCNum, i) = 1
                Next i
        End Select

    End Sub


End Module
