''' <summary>
''' Hex text of byte arrays, used to keep the ObjectListView table states in the user options
''' (the same form as 002's OptionsExtensions: upper-case pairs joined by dashes, "0A-FF").
''' </summary>
Friend Module OptionsExtensions

    <System.Runtime.CompilerServices.Extension()>
    Friend Function ToHexString(ByVal bytes As Byte()) As String
        Return System.BitConverter.ToString(bytes)
    End Function

    ''' <summary>
    ''' Parses the form ToHexString writes; a malformed text throws FormatException.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Function HexStringToByteArray(ByVal s As String) As Byte()
        If s.Length = 0 Then Return New Byte() {}
        If (s.Length + 1) Mod 3 <> 0 Then Throw New System.FormatException()
        Dim buffer((s.Length + 1) \ 3 - 1) As Byte
        For i As Integer = 0 To buffer.Length - 1
            If i > 0 AndAlso s(i * 3 - 1) <> "-"c Then Throw New System.FormatException()
            buffer(i) = System.Convert.ToByte(s.Substring(i * 3, 2), 16)
        Next
        Return buffer
    End Function
End Module
