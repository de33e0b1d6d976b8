' Stand-in for the panel's controller board, which this machine lacks; the stand-in serial port
' (SerialPort.vb) hands it the bytes the program writes to "COM1". It keeps registers, EEPROM, the
' gamma tables, FPGA registers, the system gamma byte and the bootloader's flash, and answers each
' 9-byte frame ('C', command, sub-code, address, three data bytes, &H0A, &H0D) from them with a
' 7-byte reply: 'C', command, value, second value, 0, &H0A, &H0D.
Friend Class ControllerBoard
    ' The temperature sensor's raw count at the bench's temperature; TEMPOUT adds TMPOFF to it.
    Private Const SensorCount As Integer = 140
    Private Const FirmwareVersion As Byte = &H12
    ' I2C addresses of the devices on the board.
    Private Const SensorDevice As Byte = &H90
    Private Const EepromDevice As Byte = &HA0
    Private Const TEMPOUT As Integer = 25
    Private Const TMPOFF As Integer = 23

    Private ReadOnly Registers(255) As Byte
    Private ReadOnly Eeprom(255) As Byte
    Private ReadOnly FpgaRegisters(255) As Byte
    ' Nine points a colour byte, and the 256-entry curve that Update LUT builds from them.
    Private ReadOnly GammaPoints(255, 8) As Integer
    Private ReadOnly GammaCurves(255, 255) As Integer
    Private SystemGamma As Byte
    Private ReadOnly Flash(&H1FFFF) As Byte
    Private ReadOnly Pending As New List(Of Byte)
    Private InBootloader As Boolean

    Public Sub New()
        For i As Integer = 0 To 255
            Eeprom(i) = &HFF
        Next
        For i As Integer = 0 To Flash.Length - 1
            Flash(i) = &HFF
        Next
    End Sub

    ''' <summary>
    ''' Takes bytes as they come off the line and returns what the board sends back. An "E" outside
    ''' a frame starts the bootloader, which then takes blocks of 4 address bytes (0, high, low,
    ''' &amp;H40) and 64 data bytes; a 'C' where a block would start is a frame again.
    ''' </summary>
    Public Function Receive(ByVal data As Byte()) As Byte()
        Dim reply As New List(Of Byte)
        For Each b As Byte In data
            If Pending.Count = 0 AndAlso b = AscW("E") Then
                InBootloader = True
                reply.Add(AscW("A"))
            ElseIf Pending.Count > 0 OrElse b = AscW("C") OrElse InBootloader Then
                Pending.Add(b)
            End If

            If Pending.Count = 9 AndAlso Pending(0) = AscW("C") Then
                InBootloader = False
                reply.AddRange(Answer(Pending.ToArray()))
                Pending.Clear()
            ElseIf Pending.Count = 68 Then
                Pending.CopyTo(4, Flash, Pending(1) * 256 + Pending(2), 64)
                reply.Add(AscW("K"))
                Pending.Clear()
            End If
        Next
        Return reply.ToArray()
    End Function

    Private Function Answer(ByVal frame As Byte()) As Byte()
        Dim address As Byte = frame(3)
        Select Case ChrW(frame(1))
            Case "R"c
                If address = TEMPOUT Then Return Reply(frame, CByte((SensorCount + Registers(TMPOFF)) And &HFF), 0)
                Return Reply(frame, Registers(address), 0)
            Case "W"c
                If frame(2) = AscW("0") Then
                    Registers(address) = frame(4)
                ElseIf frame(6) = AscW("I") Then
                    Eeprom(address) = frame(4)
                Else
                    Exit Select
                End If
                Return Reply(frame, address, frame(4))
            Case "e"c
                Return Reply(frame, Eeprom(address), 0)
            Case "q"c
                ' Clears slope and intercept.
                For a As Integer = 142 To 145
                    Eeprom(a) = 0
                Next
                Return Reply(frame, 0, 0)
            Case "N"c
                If address > 8 Then Exit Select
                Dim point As Integer = GammaPoints(frame(4), address)
                Return Reply(frame, CByte(point And &HFF), CByte(point >> 8))
            Case "K"c
                If address > 8 Then Exit Select
                GammaPoints(frame(6), address) = frame(4) * 256 + frame(5)
                Return Reply(frame, address, 0)
            Case "U"c
                UpdateCurves()
                Return Reply(frame, 0, 0)
            Case ChrW(&H56)
                Dim entry As Integer = GammaCurves(frame(4), address)
                Return Reply(frame, CByte(entry >> 8), CByte(entry And &HFF))
            Case "s"c
                Return Reply(frame, SystemGamma, 0)
            Case "n"c
                SystemGamma = frame(4)
                Return Reply(frame, SystemGamma, 0)
            Case "G"c
                Return Reply(frame, FpgaRegisters(address), 0)
            Case "H"c
                FpgaRegisters(address) = frame(4)
                Return Reply(frame, frame(4), 0)
            Case "A"c
                ' The VGN value that register &HF picks, from the VGNA pairs at 85 to 100 (HI, LO).
                Dim index As Integer = Registers(&HF) And 7
                Return Reply(frame, Eeprom(85 + 2 * index), Eeprom(86 + 2 * index))
            Case "E"c
                Return Reply(frame, FirmwareVersion, 0)
            Case "9"c
                Return Reply(frame, ReadI2C(frame(2), address), 0)
            Case "5"c, "0"c, "p"c
                ' Video present, the video-input choice, and the EEPROM write preamble.
                Return Reply(frame, 0, 0)
        End Select
        Return New Byte() {}
    End Function

    Private Function ReadI2C(ByVal device As Byte, ByVal address As Byte) As Byte
        If device = SensorDevice Then Return CByte(SensorCount)
        If device = EepromDevice Then Return Eeprom(address)
        Return &HFF
    End Function

    ''' <summary>Each colour's curve runs straight between its points, one every 32 entries.</summary>
    Private Sub UpdateCurves()
        For colour As Integer = 0 To 255
            For entry As Integer = 0 To 255
                Dim k As Integer = entry \ 32
                Dim low As Integer = GammaPoints(colour, k)
                Dim high As Integer = GammaPoints(colour, k + 1)
                GammaCurves(colour, entry) = low + (high - low) * (entry Mod 32) \ 32
            Next
        Next
    End Sub

    Private Shared Function Reply(ByVal frame As Byte(), ByVal value As Byte, ByVal second As Byte) As Byte()
        Return New Byte() {frame(0), frame(1), value, second, 0, &HA, &HD}
    End Function
End Class
