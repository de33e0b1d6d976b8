' Sends fixed command frames over SerialPort1 to read and write the device's registers, gamma
' entries, EEPROM bytes, system gamma and firmware version, and sets up the form for the chosen
' product. Most exchanges follow one path: refuse while SerialTransmissionFlag is set, check the
' address, open the port if needed, set the flag, build a nine-byte frame ending in 0A 0D, clear
' RxString, write, then pump DoEvents until RxString contains "0A 0D" or _100msCounter passes a
' limit. Replies are read as two-character hex text at fixed offsets, three characters per byte.
' Many methods end by calling ResetPtr, which sends its own frame and therefore must run after the
' flag is cleared. DisableBtns and EnableBtns bracket exchanges, and SetupProduct sets the shared
' RegistersCount and ExpectedByteCount for the selected DUT.
Imports System.Threading
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends 'CR0' with the register address in byte 3 and returns the reply's third byte as two
    ''' hex characters taken from offset 6. For example, a reply of "01 02 3F 0A 0D" returns "3F".
    ''' It returns "" without sending anything while another transfer holds the flag or when the
    ''' address is outside 0 to 255.
    ''' </summary>
    Private Function ReadRegister(ByVal RegAddr As Integer) As String


        If SerialTransmissionFlag = True Then Return ""
        ' RegAddr is stored in a Byte below, so a value outside 0 to 255 would not fit; this check
        ' returns before the port or the flag is touched.
        If RegAddr > 255 Or RegAddr < 0 Then Return ""

        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()

        End If
        ' The flag is set once the port is open, so a failed Open leaves it clear, and before the
        ' write because DoEvents below can run other click handlers, which then see the flag and
        ' back out.
        SerialTransmissionFlag = True
        ' ExpectedByteCount is a shared field set per command: 7 for the nine-byte frames, 3 for
        ' ReadFWVersion and the SXGA EEPROM reads, and 29 for ReadRegisterSVGA.
        ExpectedByteCount = 7

        ' Dim tx(9) declares ten bytes (indexes 0 to 9), but Write sends only the first nine, so
        ' tx(9) stays 0 and is never sent.
        Dim tx(9) As Byte

        ' This frame layout is shared by the nine-byte commands: bytes 0 to 2 hold the command
        ' letters, byte 3 the address, bytes 4 to 6 data or mode bytes, and bytes 7 and 8 the 0A
        ' 0D pair that the wait loop also looks for in the reply.
        tx(0) = Asc("C")
        tx(1) = Asc("R")
        tx(2) = Asc("0")
        tx(3) = RegAddr
        tx(4) = 0
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        ' RxString is cleared just before the write, so the "0A 0D" search only matches text that
        ' arrives after this command is sent.
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()



        ' The counter is reset after the write, so the time spent in Write and the first DoEvents
        ' does not count toward the limit.
        _100msCounter = 0

        ' RxString holds the received bytes as two-digit hex text separated by spaces, and it
        ' fills while DoEvents pumps messages. The reply is complete once the "0A 0D" text
        ' appears. This loop gives up when _100msCounter passes 12 and returns the result of
        ' CheckSerialResponseTime in place of register data.
        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 12 Then Return CheckSerialResponseTime()
        End While

        ' Taking this substring requires at least three reply bytes before the terminator; with
        ' the terminator alone the text would be too short for offset 6.
        ReadRegister = RxString.Substring(6, 2)
        SerialTransmissionFlag = False

    End Function
    ''' <summary>
    ''' This is the same exchange as ReadRegister but uses 'CR1' with 'S' in byte 6 and a shorter
    ''' wait, giving up when the counter passes 2 instead of 12. It also disables the form's buttons
    ''' for the duration of the exchange.
    ''' </summary>
    Private Function ReadRegisterXGA(ByVal RegAddr As Integer) As String


        If SerialTransmissionFlag = True Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""
        ' DisableBtns runs only after both guard checks, so a refused call leaves the buttons as
        ' they were.
        DisableBtns()

        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()

        End If
        SerialTransmissionFlag = True
        ExpectedByteCount = 7

        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("R")
        tx(2) = Asc("1")
        tx(3) = RegAddr
        tx(4) = 0
        tx(5) = 0
        tx(6) = Asc("S")
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()



        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then
                Return CheckSerialResponseTime()
            End If
        End While

        ' EnableBtns is reached only when the terminator arrives; the timeout return above skips
        ' it.
        EnableBtns()
        ReadRegisterXGA = RxString.Substring(6, 2)
        SerialTransmissionFlag = False

    End Function
    ''' <summary>
    ''' Reads one byte with 'CGF' and the address in byte 3, returns the hex pair at offset 6, and
    ''' then sends ResetPtr.
    ''' </summary>
    Private Function ReadFPGARegister(ByVal RegAddr As Integer) As String



        If SerialTransmissionFlag = True Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""
        DisableBtns()

        ExpectedByteCount = 7
        Dim tx(9) As Byte
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True

        tx(0) = Asc("C")
        tx(1) = Asc("G")
        tx(2) = Asc("F")
        tx(3) = RegAddr
        tx(4) = 0
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()



        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 12 Then Return CheckSerialResponseTime()
        End While

        EnableBtns()
        ReadFPGARegister = RxString.Substring(6, 2)
        SerialTransmissionFlag = False
        ' ResetPtr must come after the flag is cleared on the line above; otherwise its own guard
        ' returns at once without sending.
        ResetPtr()


    End Function
    ''' <summary>
    ''' Reads a two-byte gamma entry using 'CN0', with the address in byte 3 and the colour selector
    ''' in byte 4. Because the function returns String, the numeric sum comes back as decimal text
    ''' such as "4660" rather than hex.
    ''' </summary>
    Private Function ReadGammaRegister(ByVal RegAddr As Integer, ByVal color As Integer) As String



        If SerialTransmissionFlag = True Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""


        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("N")
        tx(2) = Asc("0")
        tx(3) = RegAddr
        ' color is stored in a Byte, so callers must keep it within 0 to 255; only RegAddr is
        ' checked above.
        tx(4) = color
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()



        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return CheckSerialResponseTime()

        End While

        ' Offset 9 is the fourth reply byte, three characters after offset 6.
        ' The third reply byte is the low byte and the fourth is the high byte. If they convert to
        ' 52 and 18, the result is 52 + 18 * 256 = 4660.
        ReadGammaRegister = Hex2Dec(RxString.Substring(6, 2)) + Hex2Dec(RxString.Substring(9, 2)) * 256
        SerialTransmissionFlag = False
        ResetPtr()

    End Function
    ''' <summary>
    ''' Asks the device chosen by selectedDev for its system gamma with 'Cs' and shows the result in
    ''' txtSystemGamma. On timeout it restores the buttons and the flag and leaves the text box
    ''' unchanged.
    ''' </summary>
    Private Sub ReadSystemGamma()
        If SerialTransmissionFlag = True Then Exit Sub
        DisableBtns()

        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte


        tx(0) = Asc("C")
        tx(1) = Asc("s")
        ' selectedDev takes the position that the other commands fill with a letter or digit, and
        ' it must fit in a byte.
        tx(2) = selectedDev
        tx(3) = 0
        tx(4) = 0
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()



        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        ' The reply byte is divided by 100 using floating division, so a byte of DC (220) displays
        ' as 2.2.
        txtSystemGamma.Text = Hex2Dec(RxString.Substring(6, 2)) / 100

        SerialTransmissionFlag = False
        ResetPtr()
        ' Thread.Sleep blocks the UI thread for 100 ms after ResetPtr, so the buttons return only
        ' after that pause and the following DoEvents.
        Thread.Sleep(100)
        System.Windows.Forms.Application.DoEvents()
        EnableBtns()


    End Sub
    ''' <summary>
    ''' Sends the value from txtSystemGamma, multiplied by 100, to the device in selectedDev using
    ''' 'Cn'. It waits for the terminator and then calls ResetPtr; the reply content is not read.
    ''' </summary>
    Private Sub WriteSystemGamma()



        If SerialTransmissionFlag = True Then Exit Sub
        DisableBtns()
        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True


        Dim tx(9) As Byte
        Dim SysGamma As Integer
        ' Val reads the leading number in the text and gives 0 for non-numeric text, and the
        ' Integer assignment rounds the result. So "2.2" becomes 220 and "abc" becomes 0, which
        ' the range check then rejects.
        SysGamma = Val(txtSystemGamma.Text) * 100
        ' This check runs after the flag is set and the buttons are disabled, so the rejection
        ' path must undo both before leaving. The accepted range of 25 to 250 corresponds to
        ' gammas of 0.25 to 2.5.
        If SysGamma < 25 Or SysGamma > 250 Then
            EnableBtns()
            SerialTransmissionFlag = False
            Exit Sub
        End If

        tx(0) = Asc("C")
        tx(1) = Asc("n")
        tx(2) = selectedDev
        tx(3) = 0
        ' The 25 to 250 bound also keeps the scaled gamma within a byte.
        tx(4) = SysGamma
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()

        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        EnableBtns()
        SerialTransmissionFlag = False
        ResetPtr()

    End Sub
    ''' <summary>
    ''' Reads one EEPROM byte using 'Ce1', with the address in byte 3 and 'I' in byte 6. It returns
    ''' the hex pair at offset 6 and then sends ResetPtr. Callers must pass an address from 0 to
    ''' 255, because it goes into a Byte without a range check.
    ''' </summary>
    Private Function ReadOLEDEEPROM(ByVal RegAddr As Integer) As String



        If SerialTransmissionFlag = True Then Return ""

        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("e")
        tx(2) = Asc("1")
        tx(3) = RegAddr
        tx(4) = 0
        tx(5) = 0
        tx(6) = Asc("I")
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()
        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return CheckSerialResponseTime()
        End While

        ReadOLEDEEPROM = RxString.Substring(6, 2)
        SerialTransmissionFlag = False
        ResetPtr()


    End Function
    ''' <summary>
    ''' Reads an EEPROM byte by sending four single bytes in order: 'e', 'H', the address and 'r'.
    ''' It uses no nine-byte frame and no ResetPtr. It never opens the port, so SerialPort1 must
    ''' already be open.
    ''' </summary>
    Private Function ReadOLEDEEPROMSXGA(ByVal RegAddr As Integer) As String



        If SerialTransmissionFlag = True Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""
        SerialTransmissionFlag = True

        ExpectedByteCount = 3


        ' tx(1) declares two bytes, but each Write sends only tx(0); the same slot is reused for
        ' all four sends.
        Dim tx(1) As Byte

        tx(0) = Asc("e")
        RxString = ""
        SerialPort1.Write(tx, 0, 1)
        ' Each one-millisecond sleep blocks the UI thread between bytes, so the bytes leave as
        ' separate writes in a fixed order.
        Thread.Sleep(1)

        tx(0) = Asc("H")
        SerialPort1.Write(tx, 0, 1)
        Thread.Sleep(1)

        tx(0) = RegAddr
        SerialPort1.Write(tx, 0, 1)
        Thread.Sleep(1)

        tx(0) = Asc("r")
        SerialPort1.Write(tx, 0, 1)
        Application.DoEvents()


        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return CheckSerialResponseTime()
        End While

        ' Offset 0 is the first reply byte, which fits ExpectedByteCount 3 (one data byte plus 0A
        ' 0D). For example, "5A 0A 0D" returns "5A".
        ReadOLEDEEPROMSXGA = RxString.Substring(0, 2)

        SerialTransmissionFlag = False


    End Function
    ''' <summary>
    ''' Performs the same 'Ce1' exchange as ReadOLEDEEPROM but returns the reply's third byte as a
    ''' number, so "3F" becomes 63. A busy flag returns 0. The timeout path passes
    ''' CheckSerialResponseTime's result through Hex2Dec so that a Byte is still returned.
    ''' </summary>
    Private Function ReadOLEDSerial(ByVal RegAddr As Integer) As Byte

        If SerialTransmissionFlag = True Then Return 0

        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("e")
        tx(2) = Asc("1")
        tx(3) = RegAddr
        tx(4) = 0
        tx(5) = 0
        tx(6) = Asc("I")
        tx(7) = &HA
        tx(8) = &HD

        RxString = ""
        SerialPort1.Write(tx, 0, 9)

        Application.DoEvents()



        _100msCounter = 0

        While (RxString.Contains("0A 0D") = False)
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return (Hex2Dec(CheckSerialResponseTime()))
        End While


        Dim returnByte As Byte
        ' A Byte holds 0 to 255, which is exactly the range of two hex digits.
        returnByte = Hex2Dec(RxString.Substring(6, 2))
        SerialTransmissionFlag = False
        ResetPtr()
        Return returnByte

    End Function
    ''' <summary>
    ''' This is the numeric counterpart of ReadOLEDEEPROMSXGA, using the same four single-byte sends
    ''' and offset 0. It returns 0 when the flag is set or the address is out of range, and like
    ''' that method it sends no ResetPtr afterwards.
    ''' </summary>
    Private Function ReadOLEDSerialSXGA(ByVal RegAddr As Integer) As Byte

        If SerialTransmissionFlag = True Then Return 0
        If RegAddr > 255 Or RegAddr < 0 Then Return 0
        SerialTransmissionFlag = True

        ExpectedByteCount = 3

        Dim tx(1) As Byte

        tx(0) = Asc("e")
        RxString = ""
        SerialPort1.Write(tx, 0, 1)
        Thread.Sleep(1)

        tx(0) = Asc("H")
        SerialPort1.Write(tx, 0, 1)
        Thread.Sleep(1)

        tx(0) = RegAddr
        SerialPort1.Write(tx, 0, 1)
        Thread.Sleep(1)

        tx(0) = Asc("r")
        SerialPort1.Write(tx, 0, 1)


        Application.DoEvents()



        _100msCounter = 0

        While (RxString.Contains("0A 0D") = False)
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return (Hex2Dec(CheckSerialResponseTime()))
        End While


        Dim returnByte As Byte
        returnByte = Hex2Dec(RxString.Substring(0, 2))
        SerialTransmissionFlag = False

        Return returnByte

    End Function
    ''' <summary>
    ''' Sends 'CW0' with the address and data bytes all zero, the same frame WriteRegister(0, 0)
    ''' builds, and returns the two characters at offset 9. It is declared without As, so it returns
    ''' Object holding either that String or CheckSerialResponseTime's result.
    ''' </summary>
    Private Function ResetPtr()
        If SerialTransmissionFlag = True Then Return ""
        ExpectedByteCount = 7

        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True

        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("W")
        tx(2) = Asc("0")
        tx(3) = 0
        tx(4) = 0
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()


        _100msCounter = 0
        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 12 Then Return CheckSerialResponseTime()

        End While

        SerialTransmissionFlag = False
        ' Offset 9 skips three reply bytes of three characters each. For example, "01 02 03 04 0A
        ' 0D" returns "04".
        Return RxString.Substring(9, 2)


    End Function
    ''' <summary>
    ''' Writes one byte using 'CW0', with the address in byte 3 and the data in byte 4, and returns
    ''' the reply's fourth byte from offset 9. Both values are checked against 0 to 255 because each
    ''' goes into a Byte.
    ''' </summary>
    Private Function WriteRegister(ByVal RegAddr As Integer, ByVal data As Integer) As String

        If SerialTransmissionFlag = True Then Return ""


        If data > 255 Or data < 0 Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""

        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True

        Dim tx(9) As Byte
        tx(0) = Asc("C")
        tx(1) = Asc("W")
        tx(2) = Asc("0")
        tx(3) = RegAddr
        tx(4) = data
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD

        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()


        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 12 Then Return CheckSerialResponseTime()
        End While


        WriteRegister = RxString.Substring(9, 2)


        SerialTransmissionFlag = False

        ' ResetPtr clears and refills RxString, but WriteRegister's result has already been copied
        ' from the earlier reply, so ResetPtr does not change it.
        ResetPtr()

    End Function
    ''' <summary>
    ''' This is the XGA form of WriteRegister: it sends 'CW1' with 'S' in byte 6, gives up when the
    ''' counter passes 2, disables the buttons during the exchange, and sends no ResetPtr
    ''' afterwards.
    ''' </summary>
    Private Function WriteRegisterXGA(ByVal RegAddr As Integer, ByVal data As Integer) As String


        If SerialTransmissionFlag = True Then Return ""


        If data > 255 Or data < 0 Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""
        DisableBtns()
        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True

        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("W")
        tx(2) = Asc("1")
        tx(3) = RegAddr
        tx(4) = data
        tx(5) = 0
        tx(6) = Asc("S")
        tx(7) = &HA
        tx(8) = &HD

        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()


        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return CheckSerialResponseTime()
        End While

        WriteRegisterXGA = RxString.Substring(9, 2)
        EnableBtns()
        SerialTransmissionFlag = False

    End Function
    ''' <summary>
    ''' Writes data to an address using 'CH1'. Unlike WriteRegister, it returns the reply's third
    ''' byte from offset 6, then sends ResetPtr.
    ''' </summary>
    Private Function WriteFPGARegister(ByVal RegAddr As Integer, ByVal data As Integer) As String


        If SerialTransmissionFlag = True Then Return ""


        If data > 255 Or data < 0 Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""

        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("H")
        tx(2) = Asc("1")
        tx(3) = RegAddr
        tx(4) = data
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD

        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()


        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 2 Then Return CheckSerialResponseTime()
        End While


        WriteFPGARegister = RxString.Substring(6, 2)


        SerialTransmissionFlag = False

        ResetPtr()

    End Function
    ''' <summary>
    ''' Writes a two-byte gamma entry using 'CK0': data1 goes in byte 4, data2 in byte 5 and the
    ''' colour selector in byte 6. It waits until the counter passes 8 and returns the reply's third
    ''' byte.
    ''' </summary>
    Private Function WriteGammaRegister(ByVal RegAddr As Integer, ByVal data1 As Integer, ByVal data2 As Integer, ByVal color As Integer) As String

        If SerialTransmissionFlag = True Then Return ""


        ' Only the upper bound of data1 and data2 is checked here, so callers must also keep
        ' data1, data2 and color at 0 or above, since each goes into a Byte.
        If data1 > 255 Then Return ""
        If data2 > 255 Then Return ""
        If RegAddr > 255 Or RegAddr < 0 Then Return ""

        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte


        tx(0) = Asc("C")
        tx(1) = Asc("K")
        tx(2) = Asc("0")
        tx(3) = RegAddr
        tx(4) = data1
        tx(5) = data2
        tx(6) = color
        tx(7) = &HA
        tx(8) = &HD

        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()


        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 8 Then Return CheckSerialResponseTime()
        End While

        WriteGammaRegister = RxString.Substring(6, 2)

        SerialTransmissionFlag = False

    End Function
    ''' <summary>
    ''' Requests the firmware version with 'CE1' and formats the two hex characters of the reply's
    ''' third byte as "digit.digit", so "12" becomes "1.2". It clears txtFWversion first, so a
    ''' timeout leaves the box empty.
    ''' </summary>
    Private Function ReadFWVersion() As String
        Dim txt As String

        If SerialTransmissionFlag = True Then Return ""

        ExpectedByteCount = 3
        txtFWversion.Text = ""
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True

        ' Both port buffers are discarded before sending, so any bytes still waiting in them are
        ' dropped before this command goes out.
        SerialPort1.DiscardOutBuffer()
        SerialPort1.DiscardInBuffer()

        Dim tx(9) As Byte

        tx(0) = Asc("C")
        tx(1) = Asc("E")
        tx(2) = Asc("1")
        tx(3) = 0
        tx(4) = 0
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()

        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            ' The limit here is 35, and on timeout this method clears the flag and returns ""
            ' itself instead of calling CheckSerialResponseTime.
            If _100msCounter > 35 Then
                SerialTransmissionFlag = False
                Return ""
            End If
        End While

        Dim digits(1) As Char

        txt = ""
        ' RxString cannot be empty once it contains "0A 0D", so after the loop only the Else
        ' branch does any work.
        If RxString = "" Then

        Else
            ' ToCharArray(6, 2) takes the same two characters that Substring(6, 2) takes
            ' elsewhere; each hex digit becomes one side of the decimal point.
            digits = RxString.ToCharArray(6, 2)
            txt = digits(0) & "." & digits(1)
        End If

        ReadFWVersion = txt
        txtFWversion.Text = txt
        SerialTransmissionFlag = False
        ResetPtr()

    End Function
    ''' <summary>
    ''' Reads the whole register block with the single byte 'R' and fills txtBoxArray(0) through
    ''' txtBoxArray(RegistersCount) from consecutive hex pairs. If the counter passes 35, every box
    ''' shows "XX" instead. It never opens the port and does not disable the buttons.
    ''' </summary>
    Private Sub ReadRegisterSVGA()

        If SerialTransmissionFlag = True Then Exit Sub
        SerialTransmissionFlag = True
        ExpectedByteCount = 29

        Dim tx(1) As Byte
        tx(0) = Asc("R")

        RxString = ""
        SerialPort1.Write(tx, 0, 1)
        Application.DoEvents()



        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 35 Then
                Dim ix As Integer
                For ix = 0 To RegistersCount
                    txtBoxArray(ix).Text = "XX"
                    txtBoxChangeBackColor(ix)
                Next ix
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        Dim txt As String
        Dim char_pos As Integer

        char_pos = 0
        ' Box ix reads the two characters at offset 3 * ix, so box 2 reads offset 6. RxString must
        ' therefore hold RegistersCount + 1 hex pairs; with RegistersCount 60, the last pair
        ' starts at offset 180.
        For ix As Integer = 0 To RegistersCount

            txt = RxString.Substring(char_pos, 2)
            ' A byte of FF is shown as 00; every other value is shown as received.
            If txt = "FF" Then txt = "00"
            txtBoxArray(ix).Text = txt

            txtBoxChangeBackColor(ix)

            char_pos += 3
            ' DoEvents runs for each box while SerialTransmissionFlag is still set, so the form
            ' repaints as it fills and any handler that checks the flag backs out.
            System.Windows.Forms.Application.DoEvents()

        Next ix


        SerialTransmissionFlag = False
    End Sub
    ''' <summary>
    ''' Once a product is selected, sends 'CU0' with all parameter bytes zero and allows the longest
    ''' wait in this file, until the counter passes 160. Success and timeout end the same way, with
    ''' the buttons re-enabled and the flag cleared; the reply text is never examined.
    ''' </summary>
    Private Sub btnUpdateLUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateLUT.Click
        If SerialTransmissionFlag = True Then Exit Sub
        If Not IsProductSelected() Then Exit Sub

        DisableBtns()


        ExpectedByteCount = 7
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        SerialTransmissionFlag = True
        Dim tx(9) As Byte


        tx(0) = Asc("C")
        tx(1) = Asc("U")
        tx(2) = Asc("0")
        tx(3) = 0
        tx(4) = 0
        tx(5) = 0
        tx(6) = 0
        tx(7) = &HA
        tx(8) = &HD
        RxString = ""
        SerialPort1.Write(tx, 0, 9)
        Application.DoEvents()



        _100msCounter = 0

        While RxString.Contains("0A 0D") = False
            System.Windows.Forms.Application.DoEvents()
            If _100msCounter > 160 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If

        End While

        EnableBtns()
        SerialTransmissionFlag = False


    End Sub
    ''' <summary>
    ''' Writes a 'CR0' frame for address 5 as a nine-character string through SerialPort1's text
    ''' encoding, with Chr(0) in the last five positions. It clears the flag straight after writing,
    ''' without waiting for a reply, and it never opens the port.
    ''' </summary>
    Private Sub btnSendCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim char_array(8) As Char, commandText As String
        If SerialTransmissionFlag = True Then Exit Sub
        SerialTransmissionFlag = True
        char_array(0) = "C"
        char_array(1) = "R"
        char_array(2) = "0"
        char_array(3) = Chr(5)
        char_array(4) = Chr(0)
        char_array(5) = Chr(0)
        char_array(6) = Chr(0)
        char_array(7) = Chr(0)
        char_array(8) = Chr(0)

        commandText = New String(char_array)
        SerialPort1.Write(commandText)

        SerialTransmissionFlag = False
    End Sub
    ''' <summary>
    ''' Selects DSVGA in the same way as btnProdDSVGA_Click, but also refreshes the list of serial
    ''' ports before checking that one is chosen.
    ''' </summary>
    Private Sub setProdDSVGA()

        DUT = "DSVGA"
        SetupProduct()

        PollAvailableSerialPorts()

        ' This check only warns the user; SetupProduct has already rebuilt the form by the time it
        ' runs.
        If cmbPort.Text = "" Then
            MessageBox.Show("Please select a Comm Port.")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Sets DUT to XGA, rebuilds the form through SetupProduct, refreshes the port list and warns
    ''' if no port is chosen.
    ''' </summary>
    Private Sub btnProdXGA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProdXGA.Click

        DUT = "XGA"
        SetupProduct()

        PollAvailableSerialPorts()

        If cmbPort.Text = "" Then
            MessageBox.Show("Please select a Comm Port.")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Unlike the XGA and SXGA096 handlers, this one does not call PollAvailableSerialPorts before
    ''' checking cmbPort.
    ''' </summary>
    Private Sub btnProdDSVGA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProdDSVGA.Click
        DUT = "DSVGA"
        SetupProduct()

        If cmbPort.Text = "" Then
            MessageBox.Show("Please select a Comm Port.")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Selects SXGA096, following the same steps in the same order as btnProdXGA_Click.
    ''' </summary>
    Private Sub btnProdSXGA096_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProdSXGA096.Click

        DUT = "SXGA096"
        SetupProduct()

        PollAvailableSerialPorts()

        If cmbPort.Text = "" Then
            MessageBox.Show("Please select a Comm Port.")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Enables btnReadEEPROM and resets every product button to the default control colour, so that
    ''' SetupProduct can then mark only the chosen one green.
    ''' </summary>
    Private Sub SetupControlsForTesting()

        btnReadEEPROM.Enabled = True
        btnProdRev2.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProd3D.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProdVGA.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProdSXGA.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProdWUXGA.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProdXGA.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProdSXGA096.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)
        btnProdDSVGA.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control)

    End Sub
    ''' <summary>
    ''' Configures the form for DUT: it marks the product's button, sets ExpectedByteCount, the
    ''' register count, the scroll bar ranges and labels, and shows label and text box pairs 0 to
    ''' RegistersCount. It then reloads register names and defaults and fills each shown box with
    ''' its default value. A DUT matching none of the three branches keeps the previous count and
    ''' settings.
    ''' </summary>
    Private Sub SetupProduct()

        SetupControlsForTesting()
        ' Each branch sets RegistersCount here.
        If DUT = "XGA" Then
            btnProdXGA.BackColor = Color.LawnGreen
            ExpectedByteCount = 7
            btnReadEEPROM.Text = "Setup"
            RegistersCount = 60
            cmbNumWafer.Visible = False
            txtNumWafer.Visible = True
            scrlBRT1.Minimum = 0
            scrlBRT1.Maximum = 180
            scrlBRT2.Minimum = 0
            scrlBRT2.Maximum = 127
            lblScrll1.Text = "IDRF"
            lblScrl2.Text = "DIMCTL"
        ElseIf DUT = "SXGA096" Then
            btnProdSXGA096.BackColor = Color.LawnGreen
            ExpectedByteCount = 7
            btnReadEEPROM.Text = "Setup"
            RegistersCount = 68
            cmbNumWafer.Visible = False
            txtNumWafer.Visible = True
            scrlBRT1.Minimum = 0
            scrlBRT1.Maximum = 180
            scrlBRT2.Minimum = 0
            scrlBRT2.Maximum = 127
            lblScrll1.Text = "IDRF"
            lblScrl2.Text = "DIMCTL"
        ElseIf DUT = "DSVGA" Then
            btnProdDSVGA.BackColor = Color.LawnGreen
            ExpectedByteCount = 7
            btnReadEEPROM.Text = "Read"
            RegistersCount = 66
            cmbNumWafer.Visible = False
            txtNumWafer.Visible = True
            scrlBRT1.Minimum = 0
            scrlBRT1.Maximum = 180
            scrlBRT2.Minimum = 0
            scrlBRT2.Maximum = 127
            lblScrll1.Text = "IDRF"
            lblScrl2.Text = "DIMCTL"
        End If

        For ix As Integer = 0 To UBound(lblArray)
            ' The comparison is inclusive, so RegistersCount 60 shows 61 pairs and hides the rest.
            ' txtBoxArray must have at least as many entries as lblArray, because both are indexed
            ' up to UBound(lblArray).
            lblArray(ix).Visible = ix <= RegistersCount
            txtBoxArray(ix).Visible = ix <= RegistersCount
        Next ix

        ' Names and defaults are cleared before SetDefaultRegistersNames(DUT) loads the ones for
        ' the current product, and SetupRegNames runs last.
        ClearRegisterNames()
        ClearDefaultRegValues()
        SetDefaultRegistersNames(DUT)
        SetupRegNames()

        For ix As Integer = 0 To RegistersCount

            ' DefaultRegs must hold at least RegistersCount + 1 entries once
            ' SetDefaultRegistersNames has run.
            txtBoxArray(ix).Text = DefaultRegs(ix)
            txtBoxArray(ix).BackColor = Color.GreenYellow
            System.Windows.Forms.Application.DoEvents()

        Next ix

        ' Calls the defaults-file handler directly, passing Nothing for sender and e, after the
        ' boxes already hold the built-in defaults.
        btnOpenDefaultsFile_Click(Nothing, Nothing)

        ScanDirection = 0

    End Sub
    ''' <summary>
    ''' Turns back on the controls that DisableBtns turns off, plus product buttons that DisableBtns
    ''' leaves alone; it does not touch SerialTransmissionFlag.
    ''' </summary>
    Private Sub EnableBtns()

        btnReadRegisters.Enabled = True
        btnWriteRegisters.Enabled = True
        btnProdXGA.Enabled = True
        btnProdWUXGA.Enabled = True
        btnProdSXGA.Enabled = True
        btnProd3D.Enabled = True
        btnProdVGA.Enabled = True
        btnProdRev2.Enabled = True
        btnProdSXGA096.Enabled = True
        btnProdDSVGA.Enabled = True
        btnReadEEPROM.Enabled = True
        LoadDefaultGamma.Enabled = True
        A2DReadbtn.Enabled = True
        gbx2.Enabled = True
        CalibrateBtn.Enabled = True
        cmdReadBtn.Enabled = True
        btnReadBRT.Enabled = True
        btnOpenFile.Enabled = True
        btnWriteFile.Enabled = True
        btnUpdateLUT.Enabled = True
        btnRedGammaRead.Enabled = True
        btnFPGARead.Enabled = True
        btnRedGammaWrite.Enabled = True
        btnGreenGammaRead.Enabled = True
        btnGreenGammaWrite.Enabled = True
        btnGreenGammaRead.Enabled = True
        btnBlueGammaWrite.Enabled = True
        btnFPGAWrite.Enabled = True
        btnSetSystemGamma.Enabled = True
        CheckBox1.Enabled = True
        CheckBox2.Enabled = True

    End Sub
    ''' <summary>
    ''' Turns off the controls that start serial exchanges. Among the product buttons, it disables
    ''' only btnProdXGA and btnProdDSVGA.
    ''' </summary>
    Private Sub DisableBtns()

        btnReadRegisters.Enabled = False
        btnWriteRegisters.Enabled = False
        btnProdDSVGA.Enabled = False
        btnReadEEPROM.Enabled = False
        CalibrateBtn.Enabled = False
        cmdReadBtn.Enabled = False
        gbx2.Enabled = False
        btnWriteRegisters.Enabled = False
        btnProdXGA.Enabled = False
        btnReadEEPROM.Enabled = False
        A2DReadbtn.Enabled = False
        btnSetSystemGamma.Enabled = False
        btnUpdateLUT.Enabled = False
        LoadDefaultGamma.Enabled = False
        btnReadBRT.Enabled = False
        btnOpenFile.Enabled = False
        btnWriteFile.Enabled = False
        btnRedGammaRead.Enabled = False
        btnRedGammaWrite.Enabled = False
        btnGreenGammaRead.Enabled = False
        btnGreenGammaWrite.Enabled = False
        btnGreenGammaRead.Enabled = False
        btnBlueGammaWrite.Enabled = False
        btnSetSystemGamma.Enabled = False
        btnFPGARead.Enabled = False
        CheckBox1.Enabled = False
        CheckBox2.Enabled = False

    End Sub
    ''' <summary>
    ''' Re-enables the controls on demand; it neither checks nor clears SerialTransmissionFlag.
    ''' </summary>
    Private Sub btnForceEnableBtns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EnableBtns()
    End Sub

End Class
