' Talks to a serial-attached device from the main form, reading and writing its registers and
' EEPROM one address at a time and showing the values in text boxes. An exchange builds a
' nine-byte command frame, empties RxString, writes the frame, then spins on Application.DoEvents
' until SerialPort1_DataReceived has stored the reply as spaced uppercase hex text containing "0A
' 0D", or until _100msCounter exceeds 12. ExpectedByteCount is shared with the receive handler,
' which reads nothing until that many bytes are buffered. Check4VSYNC and ReadVGNRegister also set
' SerialTransmissionFlag while they wait, and refuse to start while it is set, because DoEvents
' lets other handlers run in the meantime. The button handlers disable the buttons, walk an
' address range, and stop early when the first three register boxes all read "FF".
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.IO.Ports
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends one fixed command and waits for any reply ending in "0A 0D", ignoring its content; on
    ''' success it returns cnt + 1, e.g. 4 gives 5. If another exchange is pending or the wait times
    ''' out, it exits without a Return and yields the default Byte 0. A cnt of 255 or more makes
    ''' CByte overflow.
    ''' </summary>
    Private Function Check4VSYNC(ByVal cnt As Integer) As Byte
        Dim val As Byte

        ' The flag is set only for the duration of one exchange, so a call that arrives while
        ' another is still waiting on DoEvents gives up instead of interleaving frames on the
        ' port.
        If SerialTransmissionFlag = True Then
            Exit Function
        Else
            ' The receive handler reads nothing until this many bytes are buffered, so a shorter
            ' reply never reaches RxString.
            ExpectedByteCount = 7
            Dim a(9) As Byte

            If Not (SerialPort1.IsOpen = True) Then
                SerialPort1.Open()
            End If
            SerialTransmissionFlag = True

            a(0) = &H43
            a(1) = &H35
            a(2) = &H4F
            a(3) = &H0
            a(4) = &H0
            a(5) = &H0
            a(6) = &H0  'don't point here
            a(7) = &HA
            a(8) = &HD

            ' RxString is emptied before the write so that the loop below cannot match the
            ' terminator left over from an earlier reply.
            RxString = ""
            SerialPort1.Write(a, 0, 9)

            Application.DoEvents()
            ' Restarting the counter here bounds the wait; the loop gives up once it exceeds 12.
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then
                    ' The flag has to be cleared on timeout as well, otherwise every later call
                    ' would return at once.
                    SerialTransmissionFlag = False
                    Exit Function
                End If
            Loop
            val = CByte(cnt + 1)
            SerialTransmissionFlag = False
            Return val

        End If

    End Function




    ''' <summary>
    ''' Reads one register and returns its 16-bit value as decimal text, or "" when RegAddr is
    ''' outside 0 to 255 or another exchange is pending. In the reply text each byte takes three
    ''' characters ("XX "), so offset 6 is the third byte and offset 9 the fourth. The third is the
    ''' high half and the fourth the low half, so bytes 01 and 2C give 44 + 1 × 256 = 300.
    ''' </summary>
    Private Function ReadVGNRegister(ByVal RegAddr As Integer) As String
        Dim HighByteStr As String
        Dim LowByteStr As String
        Dim CombinedBytesStr As String
        If SerialTransmissionFlag = True Then
            Return ""
        End If

        ' The range check also keeps the assignment of RegAddr into the Byte frame below from
        ' overflowing.
        If RegAddr > &HFF Or RegAddr < &H0 Then
            Return ""
        Else
            ExpectedByteCount = 7
            Dim a(9) As Byte

            If Not (SerialPort1.IsOpen = True) Then
                SerialPort1.Open()
            End If
            SerialTransmissionFlag = True

            a(0) = &H43
            a(1) = &H41
            a(2) = &H4F
            a(3) = RegAddr
            a(4) = &H0
            a(5) = &H0
            a(6) = &H0  'don't point here
            a(7) = &HA
            a(8) = &HD

            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                ' This call is reached only after the counter passed 12, which is above
                ' CheckSerialResponseTime's threshold of 2, so a timeout always returns "FF" and
                ' clears the flag.
                If _100msCounter > 12 Then Return CheckSerialResponseTime()
            Loop

            HighByteStr = RxString.Substring(6, 2)
            LowByteStr = RxString.Substring(9, 2)
            CombinedBytesStr = CStr(Hex2Dec(LowByteStr) + (Hex2Dec(HighByteStr) * 256))

            SerialTransmissionFlag = False
            Return CombinedBytesStr

        End If

    End Function


    ''' <summary>
    ''' Runs on the serial port's worker thread. If fewer than ExpectedByteCount bytes are buffered
    ''' it returns and waits for a later event, so a reply that arrives in pieces is read in one go.
    ''' Each byte becomes two hex digits plus a space, so bytes 0A and 0D become "0A 0D ", the
    ''' pattern the senders wait for.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim bytes As Integer = SerialPort1.BytesToRead

        If bytes < ExpectedByteCount Then
            Exit Sub
        End If
        Dim buffer(bytes - 1) As Byte
        SerialPort1.Read(buffer, 0, bytes)

        Dim sb As New System.Text.StringBuilder(buffer.Length * 4)

        For Each b As Byte In buffer
            sb.Append(Convert.ToString(b, 16).PadLeft(2, "0"c).PadRight(3, " "c))
            Application.DoEvents()
        Next

        ' Upper-casing is what makes the "0A 0D" and "FF" comparisons elsewhere match.
        Dim s As String = sb.ToString().ToUpper
        ReceivedText(s)

        ' RxString is assigned only after ReceivedText returns, and Invoke waits for the UI
        ' thread. The reply is therefore already on screen when a sender's wait loop sees the
        ' terminator.
        Me.RxString = s

    End Sub

    Private Sub ReceivedByte(ByVal [text] As String) 'ここからMultiLineTextBoxを受信したデータで更新
        Me.rtbReceived.Text = [text].ToString()
    End Sub

    ''' <summary>
    ''' When called from the serial worker thread, it re-invokes itself through SetTextCallback on
    ''' the form's thread. That second call takes the Else branch and sets the text box.
    ''' </summary>
    Private Sub ReceivedText(ByVal [text] As String) 'ここからMultiLineTextBoxを受信したデータで更新
        'InvokeRequired required compares the thread ID of the
        'calling thread to the thread ID of the creating thread.
        If Me.rtbReceived.InvokeRequired Then
            Dim x As New SetTextCallback(AddressOf ReceivedText)
            Me.Invoke(x, New Object() {(text)})
        Else
            Me.rtbReceived.Text = [text]
        End If


    End Sub

    ''' <summary>
    ''' SerialPort refuses a new PortName while the port is open, so the selection is applied only
    ''' to a closed port; otherwise the user is told and the old name stays.
    ''' </summary>
    Private Sub cmbPort_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If SerialPort1.IsOpen = False Then
            SerialPort1.PortName = cmbPort.Text
        Else
            MsgBox("Valid only if port is Closed", vbCritical)
            Exit Sub
        End If
    End Sub


    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Reads EEPROM addresses 0 to 146 in order and routes each value by address. Serial characters
    ''' go to txtNumSerial, lot to txtNumLot, wafer to txtNumWafer, and 16 to 82 to txtBoxArray. The
    ''' red gamma pairs, slope and intercept fill their own boxes, and every address's text is also
    ''' copied to EEtxtBoxArray at the same index. Addresses 83, 84 and 133 to 136 are not read, so
    ''' their EEtxtBoxArray boxes get "".
    ''' </summary>
    Private Sub btnReadEEPROM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadEEPROM.Click

        Dim REDGammaArrayCounter As Integer
        Dim cnt As Integer           'counters
        Dim byteToConvert As Integer
        Dim temp As String = ""
        Dim TempOriginAddr As Single = 0
        Dim TempSlope As Single = 0.0
        Dim temp8bitHighArrayValue As Byte

        If IsProductSelected = False Then
            Exit Sub
        End If

        If Not (SerialPort1.IsOpen = True) Then
            SerialPort1.Open()
        End If


        DisableBtns()

        REDGammaArrayCounter = 0

        cnt = 0    'init these vars

        ' Presetting box 0 to "00" keeps the triple-"FF" check below from firing on stale contents
        ' before addresses 16 to 18 have been read into boxes 0 to 2.
        txtBoxArray(0).Text = "00"
        txtNumLot.Text = ""
        txtNumWafer.Text = ""
        txtNumSerial.Text = ""
        For byteToConvert = 0 To 146
            temp = ""

            'to avoid cross-talk error on DSVGA register initialization, Read index register first in order to avoid cross talk error
            If byteToConvert = 0 Then
                ReadOLEDSerial(byteToConvert)
            End If

            'EEPROM ADDRESSES = 0d to 4d
            If byteToConvert < 5 Then
                temp = Chr(ReadOLEDSerial(byteToConvert))
                txtNumSerial.Text = txtNumSerial.Text & temp
                Msgs.Text = Msgs.Text & byteToConvert & " SN: " & temp & vbNewLine
            End If
            'EEPROM ADDRESSES = 5d to 10d
            If byteToConvert > 4 And byteToConvert < 11 Then
                temp = Chr(ReadOLEDSerial(byteToConvert))
                txtNumLot.Text = txtNumLot.Text & temp
                Msgs.Text = Msgs.Text & byteToConvert & " LOT: " & temp & vbNewLine
            End If
            'EEPROM ADDRESSES = 11 to 14
            If byteToConvert > 10 And byteToConvert < 15 Then
                temp = Chr(ReadOLEDSerial(byteToConvert))
                txtNumWafer.Text = txtNumWafer.Text & temp
                Msgs.Text = Msgs.Text & byteToConvert & " WAFER: " & temp & vbNewLine
            End If
            'EEPROM ADDRESS 15 RESERVED, not used currently, but collected
            If byteToConvert = 15 Then
                temp = ReadOLEDEEPROM(byteToConvert)
                Msgs.Text = Msgs.Text & byteToConvert & " Reserved: " & temp & vbNewLine
            End If
            ' Address 16 maps to txtBoxArray(0) and address 82 to txtBoxArray(66); DefaultRegNames
            ' uses the same offset.
            If byteToConvert > 15 And byteToConvert < 83 Then
                temp = ReadOLEDEEPROM(byteToConvert)
                txtBoxArray(byteToConvert - &H10).Text = temp
                txtBoxChangeBackColor(byteToConvert - &H10)
                Msgs.Text = Msgs.Text & byteToConvert & ": " & DefaultRegNames(byteToConvert - &H10) & ",  " & temp & vbNewLine
            End If
            'byte 85 - 100 = VGN ADDRESSES        'first word is the VGN addr, 2nd word is the INDX1 value
            If byteToConvert > 84 And byteToConvert < 101 Then
                temp = ReadOLEDEEPROM(byteToConvert)
                Msgs.Text = Msgs.Text & byteToConvert & " VGN (A): " & temp & vbNewLine
            End If
            If byteToConvert > 100 And byteToConvert < 117 Then
                temp = ReadOLEDEEPROM(byteToConvert)
                Msgs.Text = Msgs.Text & byteToConvert & " VGN (B): " & temp & vbNewLine
            End If
            'Most Significant Frame Gamma Array
            'Least significant Frame Gamma Array
            If byteToConvert > 116 And byteToConvert < 133 Then
                Dim temp8bitLowArrayValue As Byte
                If ((cnt Mod 2) = 1) Then                      'If two bytes available
                    temp8bitLowArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert))
                    txtRedGammaArray(REDGammaArrayCounter).Text = (temp8bitHighArrayValue * 256) + temp8bitLowArrayValue
                    REDGammaArrayCounter += 1
                    temp = CStr(temp8bitLowArrayValue)
                    Msgs.Text = Msgs.Text & byteToConvert & " Gamma Low: " & temp8bitLowArrayValue & vbNewLine
                Else
                    temp8bitHighArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert)) 'Stow the new most significant byte
                    temp = CStr(temp8bitHighArrayValue)
                    Msgs.Text = Msgs.Text & byteToConvert & " Gamma High: " & temp8bitHighArrayValue & vbNewLine
                End If

                cnt += 1
            End If
            'Read Month Address
            If byteToConvert = 137 Then
                temp = Hex2Dec(ReadOLEDEEPROM(byteToConvert))
                Msgs.Text = Msgs.Text & byteToConvert & " Month: " & temp & vbNewLine
                'Read DAY Address
            ElseIf byteToConvert = 138 Then
                temp = Hex2Dec(ReadOLEDEEPROM(byteToConvert))
                Msgs.Text = Msgs.Text & byteToConvert & " Day: " & temp & vbNewLine
                'Read header YEAR Address
            ElseIf byteToConvert = 139 Or byteToConvert = 140 Then
                temp = Hex2Dec(ReadOLEDEEPROM(byteToConvert))
                Msgs.Text = Msgs.Text & byteToConvert & " Year: " & temp & vbNewLine
                'Read numerical Year reserved address for Year
            ElseIf byteToConvert = 141 Then
                temp = Hex2Dec(ReadOLEDEEPROM(byteToConvert))
                Msgs.Text = Msgs.Text & byteToConvert & " RESV: " & temp & vbNewLine
                'READ Slope
            ElseIf byteToConvert = 142 Then
                temp8bitHighArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert)) 'Stow the new most significant byte
                temp = CStr(temp8bitHighArrayValue)
                TempSlope = temp8bitHighArrayValue
                Msgs.Text = Msgs.Text & byteToConvert & " SLOPE: " & temp8bitHighArrayValue & vbNewLine
                'Read SLOPE (reserved for next float addr)
            ElseIf byteToConvert = 143 Then
                temp8bitHighArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert)) 'Stow the new most significant byte
                temp = CStr(temp8bitHighArrayValue)
                TempSlope += (temp8bitHighArrayValue * 0.01)         '1 place shift
                Msgs.Text = Msgs.Text & byteToConvert & " SLOPE: " & temp8bitHighArrayValue & vbNewLine
                SlopeBox.Text = CStr(TempSlope)
                'READ INTERCEPT
            ElseIf byteToConvert = 144 Then
                temp8bitHighArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert)) 'Stow the new most significant byte
                temp = CStr(temp8bitHighArrayValue)
                TempOriginAddr = temp8bitHighArrayValue
                Msgs.Text = Msgs.Text & byteToConvert & " INTERCEPT: " & temp8bitHighArrayValue & vbNewLine
                'READ INTERCEPT (reserved for next int addr)
            ElseIf byteToConvert = 145 Then
                temp8bitHighArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert)) 'Stow the new most significant byte
                temp = CStr(temp8bitHighArrayValue)
                TempOriginAddr += (temp8bitHighArrayValue * 256)    'MSB shift
                OriginBox.Text = CStr(TempOriginAddr)
                Msgs.Text = Msgs.Text & byteToConvert & " INTERCEPT: " & temp8bitHighArrayValue & vbNewLine
            ElseIf byteToConvert = 146 Then
                temp8bitHighArrayValue = Hex2Dec(ReadOLEDEEPROM(byteToConvert)) 'Stow the new most significant byte
                temp = CStr(temp8bitHighArrayValue)
                Msgs.Text = Msgs.Text & byteToConvert & " IDRF2: " & temp8bitHighArrayValue & vbNewLine
            End If

            EEtxtBoxArray(byteToConvert).Text = temp
            'no need to read BRT / Reg31 from device as it's lost on power-cycle.

            If txtBoxArray(0).Text = "FF" And txtBoxArray(1).Text = "FF" And txtBoxArray(2).Text = "FF" Then
                MessageBox.Show("Serial communication or device Issue, Confirm a good device is plugged in, then Check cables")
                EnableBtns()
                Exit Sub
            Else
                ' Thread.Sleep(1) and DoEvents between addresses let the form repaint and keep
                ' processing events during the 147 reads.
                Thread.Sleep(1)
                Application.DoEvents()
            End If
        Next
        ScanDirection = &H0
        FlagFailCodeEntered = False
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Only warns: each field of the wrong exact length (lot 6, wafer 4, serial 5) raises its own
    ''' message, so up to three appear, and nothing is cleared or blocked.
    ''' </summary>
    Private Sub checkValidSerialInfo()

        If txtNumLot.Text.Length = 6 Then
        Else
            MessageBox.Show("Lot # is incorrect, return unit to displaycheck station")
        End If

        If txtNumWafer.Text.Length = 4 Then
        Else
            MessageBox.Show("Wafer # is incorrect, return unit to displaycheck station")
        End If

        If txtNumSerial.Text.Length = 5 Then
        Else
            MessageBox.Show("Serial # is incorrect, return unit to displaycheck station")
        End If

    End Sub

    ''' <summary>
    ''' Colours a box by the current lastcolor and flips lastcolor only after box RegistersCount, so
    ''' one full pass over the boxes shares a colour and the next pass uses the other. The user can
    ''' then see that the values were refreshed.
    ''' </summary>
    Private Sub txtBoxChangeBackColor(ByVal i As Integer)
        If lastcolor = False Then
            txtBoxArray(i).BackColor = Color.Aqua
        ElseIf lastcolor = True Then
            txtBoxArray(i).BackColor = Color.GreenYellow
        End If

        If i = RegistersCount Then
            If lastcolor = False Then
                lastcolor = True
            Else
                lastcolor = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Programs the EEPROM address by address. It sends the two leading commands, then the serial,
    ''' lot and wafer characters and registers 16 to 82. After them come the fills for 85 to 116,
    ''' the gamma pairs and today's date, then two trailing commands. Each frame waits for a reply
    ''' ending in "0A 0D". A timeout leaves the method at once, so every address after the failed
    ''' one keeps its old contents and no message is shown.
    ''' </summary>
    Private Sub EEPROMWrite()
        Dim cnt As Byte
        Dim byteToWrite As Byte
        Dim a(9) As Byte
        ' Each character of serial, lot and wafer goes to its own address, so nothing is written
        ' unless all of them are there.
        If txtNumSerial.Text.Length < 5 Or txtNumLot.Text.Length < 6 Or txtNumWafer.Text.Length < 4 Then
            MessageBox.Show("Serial # needs 5 characters, Lot # 6 and Wafer # 4.")
            Exit Sub
        End If
        If Not (SerialPort1.IsOpen = True) Then
            SerialPort1.Open()
        End If
        ' DiscardOutBuffer drops any bytes still queued for sending, so the first frame is not
        ' preceded by leftovers.
        SerialPort1.DiscardOutBuffer()

        ' The same leading frame is sent twice.
        For cnt = 0 To &H1
            a(0) = &H43
            a(1) = &H70
            a(2) = &H31
            a(3) = &H0
            a(4) = &H0
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
            ' A 100 ms pause after each of the two leading commands.
            Thread.Sleep(100)
        Next

        'Serial Number, Lot Number, and Wafer Number
        'byte 0 through 4
        For cnt = &H0 To &H4
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            ' txtNumSerial holds at least 5 characters, as checked above.
            a(4) = CByte(Asc(Mid(txtNumSerial.Text, cnt + 1, 1)))
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next

        'byte 5 through 10
        For cnt = &H5 To &HA
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            ' Address 5 takes the first lot character and address 10 the sixth; the length check
            ' above guarantees they exist.
            a(4) = CByte(Asc(Mid(txtNumLot.Text, cnt - &H5 + 1, 1)))
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next

        'byte 11 through 14
        For cnt = &HB To &HE
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            ' Address 11 gives position 1 and address 14 position 4 of the wafer text. Address 15
            ' is skipped and keeps whatever it held.
            a(4) = CByte(Asc(Mid(txtNumWafer.Text, cnt - &HA, 1)))
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next

        'byte 16 through 82 register arrays
        For cnt = &H10 To &H52

            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            ' Each register box holds hex text; its value has to fit in a byte, or the assignment
            ' to the frame overflows.
            a(4) = Hex2Dec(txtBoxArray(cnt - &H10).Text)
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next

        'RESERVED/UNUSED EEPROM ADDRESS
        For cnt = &H55 To &H64
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            ' Addresses 85 to 100 and the 101 to 116 range below are each filled with their own
            ' address as the data byte, not with anything from the form.
            a(4) = cnt
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next

        'byte 101 through 116
        For cnt = &H65 To &H74
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            a(4) = cnt
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next

        'RED Gamma arrays byte 117 through 134
        byteToWrite = 0
        ' The loop runs for 117, 119 and so on up to 133, nine steps in all. Each step writes
        ' txtRedGammaArray(byteToWrite) as high byte at cnt and low byte at cnt + 1, so it covers
        ' addresses 117 to 134. A value of 300 becomes 1 and 44.
        For cnt = &H75 To &H86 Step +2
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt
            ' Val reads the box as a decimal number, and Fix drops any fraction, so the high byte
            ' is value \ 256.
            a(4) = Fix(Val(txtRedGammaArray(byteToWrite).Text) / 256)
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
            a(0) = &H43
            a(1) = &H57
            a(2) = &H31
            a(3) = cnt + 1
            ' Mod 256 leaves the low byte that the read side adds back to high × 256.
            a(4) = Fix(Val(txtRedGammaArray(byteToWrite).Text) Mod 256)
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
            byteToWrite += 1
        Next

        'Write Month Address
        a(0) = &H43
        a(1) = &H57
        a(2) = &H31
        a(3) = &H89
        ' Month and day are written to 137 and 138, the addresses btnReadEEPROM_Click reads them
        ' from.
        a(4) = CByte(Month(Today))
        a(5) = &H0
        a(6) = &H49
        a(7) = &HA
        a(8) = &HD
        RxString = ""
        SerialPort1.Write(a, 0, 9)
        Thread.Sleep(1)
        Application.DoEvents()
        _100msCounter = 0
        Do Until RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 12 Then Exit Sub
        Loop

        'Write DAY Address
        a(0) = &H43
        a(1) = &H57
        a(2) = &H31
        a(3) = &H8A
        a(4) = CByte(DateAndTime.Day(Today))
        a(5) = &H0
        a(6) = &H49
        a(7) = &HA
        a(8) = &HD
        RxString = ""
        SerialPort1.Write(a, 0, 9)
        Thread.Sleep(1)
        Application.DoEvents()
        _100msCounter = 0
        Do Until RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 12 Then Exit Sub
        Loop

        'Write header YEAR Address example: 2004
        a(0) = &H43
        a(1) = &H57
        a(2) = &H31
        a(3) = &H8B
        ' The four-digit year is split into its first two digits at 139 and its last two at 140,
        ' each stored as a number.
        a(4) = CByte(Strings.Left(CStr(Year(Today)), 2))
        a(5) = &H0
        a(6) = &H49
        a(7) = &HA
        a(8) = &HD
        RxString = ""
        SerialPort1.Write(a, 0, 9)
        Thread.Sleep(1)
        Application.DoEvents()
        _100msCounter = 0
        Do Until RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 12 Then Exit Sub
        Loop

        'Write numerical Year reserved address for Year
        a(0) = &H43
        a(1) = &H57
        a(2) = &H31
        a(3) = &H8C
        a(4) = CByte(Strings.Right(CStr(Year(Today)), 2))
        a(5) = &H0
        a(6) = &H49
        a(7) = &HA
        a(8) = &HD
        RxString = ""
        SerialPort1.Write(a, 0, 9)
        Thread.Sleep(1)
        Application.DoEvents()
        _100msCounter = 0
        Do Until RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 12 Then Exit Sub
        Loop

        'Clear slope and intercept for other M-TFT setups
        For cnt = &H0 To &H1
            a(0) = &H43
            a(1) = &H71
            a(2) = &H31
            a(3) = &H0
            a(4) = &H0
            a(5) = &H0
            a(6) = &H49
            a(7) = &HA
            a(8) = &HD
            RxString = ""
            SerialPort1.Write(a, 0, 9)
            Thread.Sleep(1)
            Application.DoEvents()
            _100msCounter = 0
            Do Until RxString.Contains("0A 0D")
                Application.DoEvents()
                If _100msCounter > 12 Then Exit Sub
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Reads registers 0 to RegistersCount into txtBoxArray, pausing 5 ms after each read and again
    ''' before the next, and finishes by running the BRT read. Register 0 is read once and discarded
    ''' before its real read. Three "FF" boxes end the loop early with the buttons re-enabled, and
    ''' the BRT read is skipped.
    ''' </summary>
    Private Sub btnReadRegisters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadRegisters.Click
        Dim cnt As Integer

        If IsProductSelected = False Then
            Exit Sub
        End If

        DisableBtns()
        'to avoid cross-talk error on DSVGA register initialization, Read index register first to avoid cross talk error
        txtBoxArray(0).Text = ""
        If Not (SerialPort1.IsOpen = True) Then
            SerialPort1.Open()
        End If

        For cnt = 0 To RegistersCount
            If cnt = 0 Then
                ReadRegister(cnt)
            End If

            txtBoxArray(cnt).Text = ReadRegister(cnt)
            Thread.Sleep(5)
            txtBoxChangeBackColor(cnt)
            If txtBoxArray(0).Text = "FF" And txtBoxArray(1).Text = "FF" And txtBoxArray(2).Text = "FF" Then
                MessageBox.Show("Serial communication or device Issue, Confirm a good device is plugged in, then Check cables")
                EnableBtns()
                Exit Sub
            Else
                Thread.Sleep(5)
                Application.DoEvents()
            End If
        Next
        btnReadBRT_Click(Nothing, Nothing)
        EnableBtns()

    End Sub

    ''' <summary>
    ''' Writes every register box to the device in index order, upper-casing its text first so
    ''' Hex2Dec sees "AB" rather than "ab". It pauses 15 ms between writes and recolours each box as
    ''' it goes; the buttons are not disabled during the run.
    ''' </summary>
    Private Sub btnWriteRegisters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteRegisters.Click
        If IsProductSelected = False Then
            Exit Sub
        End If

        Dim cnt As Integer
        Dim CheckEEPROM(RegistersCount) As String

        If Not (SerialPort1.IsOpen = True) Then
            SerialPort1.Open()
        End If

        For cnt = 0 To RegistersCount
            txtBoxArray(cnt).Text = UCase(txtBoxArray(cnt).Text)
            CheckEEPROM(cnt) = WriteRegister(cnt, Hex2Dec(txtBoxArray(cnt).Text))
            Thread.Sleep(15)
            txtBoxChangeBackColor(cnt)

        Next

    End Sub

    ''' <summary>
    ''' Only a DUT of "DSVGA" writes the EEPROM. The other listed products, and any unlisted value,
    ''' just disable and re-enable the buttons. EnableBtns runs whether or not EEPROMWrite finished
    ''' all of its writes.
    ''' </summary>
    Private Sub btnEEPROMWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEEPROMWrite.Click

        If IsProductSelected = False Then
            Exit Sub
        End If

        DisableBtns()

        Select Case DUT
            Case "REV2"
            Case "3D"
            Case "VGA"
            Case "SXGA"
            Case "WUXGA"
            Case "XGA"
            Case "DSVGA"
                EEPROMWrite()
        End Select
        Thread.Sleep(1)
        Application.DoEvents()
        EnableBtns()

    End Sub

    ''' <summary>
    ''' Turns a timeout into a value for the read boxes: "FF" when _100msCounter exceeds 2, "00"
    ''' otherwise. Either way it clears SerialTransmissionFlag so the next exchange can start. The
    ''' "FF" it returns is the value the triple-"FF" checks in the read handlers look for.
    ''' </summary>
    Private Function CheckSerialResponseTime() As String
        If _100msCounter > 2 Then
            SerialTransmissionFlag = False
            Return "FF"
        Else
            SerialTransmissionFlag = False
            Return "00"
        End If
    End Function
End Class
