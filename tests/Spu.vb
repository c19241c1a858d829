' Test helper: writes .spu files in the layout FILEUTIL.WriteHeader and SaveFile write.
Public Module Spu

    ''' <summary>A file in RunDir over the instrument's wavelengths, with the given data and reference columns.</summary>
    Public Function Write(ByVal name As String, ByVal data As Func(Of Integer, Single), ByVal reference As Func(Of Integer, Single), Optional ByVal points As Integer = 256) As String
        Dim file As String = Path.Combine(RunDir, name)
        Dim lines As New List(Of String) From {"""File:       " & file & """", """Remarks:    test""", """Time:       01/01/2026  12:00:00""",
            """Limits:     300 - 1100""", """Environment:  BattV=7.2""", """Minimum:   300.0nm 0""", """Maximum:   1100.0nm 0""",
            """Integration: 30 ms""", """Number Scans: 1""", ""}
        For i As Integer = 0 To points - 1
            lines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.0} " & vbTab & "{1} " & vbTab & "{2}", gInstrumentWavelengths(i), data(i), reference(i)))
        Next
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

End Module
