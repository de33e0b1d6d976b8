''' <summary>
''' Converts between text and bytes: Hex2Dec turns a one- or two-digit hex string into its value 0
''' to 255, StrToByteArray encodes a string as UTF-8, and UnicodeBytesToString decodes UTF-16 bytes
''' to text. The functions share no state and can be called in any order.
''' </summary>
Module modMiscFunctions
    Public Function Hex2Dec(ByVal hex As String) As Integer
        Dim a As Integer = 0
        Dim b As Integer = 0

        'make sure string is correct length (one byte)
        If hex.Length = 1 Then
            ' Left-pads a single digit, so "A" is read as "0A" and yields 10.
            hex = "0" & hex
        ElseIf hex.Length = 0 Then
            ' 999 lies outside 0 to 255, so callers can tell an error from any valid byte value.
            Return 999
        ElseIf hex.Length > 2 Then
            Return 999
        End If

        ' Only 0-9 and uppercase A-F are matched below; a lowercase digit such as "f" falls
        ' through to 999.
        Dim charOne As Char = hex.Chars(0)
        Dim charTwo As Char = hex.Chars(1)

        'convert first digit 
        If charOne = "0" Then
            ' The first digit is the high nibble, so each step adds 16.
            a = 0
        ElseIf charOne = "1" Then
            a = 16
        ElseIf charOne = "2" Then
            a = 32
        ElseIf charOne = "3" Then
            a = 48
        ElseIf charOne = "4" Then
            a = 64
        ElseIf charOne = "5" Then
            a = 80
        ElseIf charOne = "6" Then
            a = 96
        ElseIf charOne = "7" Then
            a = 112
        ElseIf charOne = "8" Then
            a = 128
        ElseIf charOne = "9" Then
            a = 144
        ElseIf charOne = "A" Then
            a = 160
        ElseIf charOne = "B" Then
            a = 176
        ElseIf charOne = "C" Then
            a = 192
        ElseIf charOne = "D" Then
            a = 208
        ElseIf charOne = "E" Then
            a = 224
        ElseIf charOne = "F" Then
            a = 240
        Else
            Return 999
        End If

        'convert second digit
        If charTwo = "0" Then
            b = 0
        ElseIf charTwo = "1" Then
            b = 1
        ElseIf charTwo = "2" Then
            b = 2
        ElseIf charTwo = "3" Then
            b = 3
        ElseIf charTwo = "4" Then
            b = 4
        ElseIf charTwo = "5" Then
            b = 5
        ElseIf charTwo = "6" Then
            b = 6
        ElseIf charTwo = "7" Then
            b = 7
        ElseIf charTwo = "8" Then
            b = 8
        ElseIf charTwo = "9" Then
            b = 9
        ElseIf charTwo = "A" Then
            b = 10
        ElseIf charTwo = "B" Then
            b = 11
        ElseIf charTwo = "C" Then
            b = 12
        ElseIf charTwo = "D" Then
            b = 13
        ElseIf charTwo = "E" Then
            b = 14
        ElseIf charTwo = "F" Then
            b = 15
        Else
            Return 999
        End If

        ' For example, "7F" gives 112 + 15 = 127.
        Return a + b

    End Function

    Private Function UnicodeBytesToString(ByVal bytes() As Byte) As String
        ' Reads the bytes as UTF-16 little-endian, two bytes per character, so it does not reverse
        ' StrToByteArray's UTF-8 output.
        Return System.Text.Encoding.Unicode.GetString(bytes)
    End Function

    Public Function StrToByteArray(ByVal str As String) As Byte()
        Dim encoding As New System.Text.UTF8Encoding()
        ' ASCII characters take one byte and others two to four, so the array can be longer than
        ' the string.
        Return encoding.GetBytes(str)
    End Function

End Module
