Friend Module OptionsExtensions

    ''' <summary>
    ''' Produces upper-case pairs joined by dashes, for example {10, 255} gives "0A-FF".
    ''' HexStringToByteArray parses this form back.
    ''' </summary>
    Public Function ToHexString(ByVal bytes As Byte()) As String
        Return System.BitConverter.ToString(bytes)
    End Function

    ''' <summary>
    ''' Parses the dash-separated form that ToHexString writes. For example "0A-ff" has 5
    ''' characters, so (5 + 1) / 3 = 2 bytes, giving {10, 255}. Digits may be upper or lower
    ''' case. A wrong length, a bad character or a missing dash throws FormatException.
    ''' </summary>
    Public Function HexStringToByteArray(ByVal s As String) As Byte()
        Dim buffer(0) As Byte ' should be long enough
        ' Empty input returns an empty array, matching what ToHexString writes for no bytes.
        If s.Length = 0 Then Return New Byte() {} ' empty
        ' n bytes need 3n - 1 characters: two digits per byte and one dash between each pair
        ' of bytes.
        If ((s.Length + 1) Mod 3) <> 0 Then Throw New System.FormatException() ' invalid number of characters
        buffer = New Byte(CInt((s.Length + 1) / 3 - 1)) {} ' init to correct size
        Const hexDigits As String = "0123456789ABCDEF"
        Dim state As Integer = 0 ' accepts char 1, accepts char 2 or -, accepts -
        Dim bufferIndex As Integer = 0
        Dim value As Integer = 0
        For Each c As Char In s
            Dim digitValue As Integer
            Select Case state
                Case 0
                    digitValue = hexDigits.IndexOf(Char.ToUpperInvariant(c))
                    If digitValue = -1 Then Throw New System.FormatException() ' invalid character, should be 0-9 or A-F
                    ' The first digit is the high nibble, so "A" gives 10 << 4 = 160 before
                    ' the second digit is added.
                    value = digitValue << 4
                    state = 1

                Case 1
                    digitValue = hexDigits.IndexOf(Char.ToUpperInvariant(c))
                    If digitValue = -1 Then Throw New System.FormatException() ' invalid character, should be 0-9 or A-F
                    buffer(bufferIndex) = CByte(value + digitValue)
                    bufferIndex += 1
                    state = 2

                Case 2
                    If c = "-"c Then
                        state = 0
                    Else
                        Throw New System.FormatException() ' invalid character, should be - or 0-9 or A-F
                    End If
            End Select
        Next
        Return buffer
    End Function
End Module
