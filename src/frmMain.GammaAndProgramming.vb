' Drives a display module and its bootloader over SerialPort1 from the main form. It reads and
' writes nine-entry gamma tables per color, two brightness registers, a scan-direction register
' and a temperature-offset register, loads and saves per-product register defaults as text files,
' and flashes firmware from an Intel HEX file. The txtBoxArray text boxes are the on-screen copy
' of the device registers: handlers fill them with hex text from reads and send that text back
' through WriteRegister. Timeouts use _100msCounter, which tmr100ms advances and each wait loop
' resets to zero before polling, while AccessingSerialPort and SerialTransmissionFlag mark a
' serial exchange in progress. Firmware goes from Program_Click to LoadHexFile, which fills mem,
' then to ConnectToBootloader, then to writeProgram, which sends each non-blank 64-byte block
' after setAddress.
Imports System.IO
Imports System.IO.Ports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gate that the handlers call before touching device registers: an empty DUT means no product
    ''' was chosen, so the user is told and False stops the caller.
    ''' </summary>
    Private Function IsProductSelected() As Boolean
        If DUT = "" Then
            MessageBox.Show("Select Product to be Tested.")
            Return False
        End If
        Return True
    End Function



    ''' <summary>
    ''' SetDefaultRegisterValues fills DefaultRegs for the chosen product, and each entry is then
    ''' copied into the matching register box; nothing is sent to the device here.
    ''' </summary>
    Private Sub btnDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not IsProductSelected() Then Exit Sub

        SetDefaultRegisterValues(DUT)
        Dim i As Integer

        ' The range is inclusive, so RegistersCount + 1 boxes and entries are used, and both
        ' arrays must reach index RegistersCount.
        For i = 0 To RegistersCount
            Me.txtBoxArray(i).Text = DefaultRegs(i)
            Application.DoEvents()
        Next
    End Sub

    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not IsProductSelected() Then Exit Sub

        DisableBtns()
        Me.txtNumSerial.Text = ""
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Appends each default register name to the label's current text, so calling this again adds
    ''' the names a second time.
    ''' </summary>
    Private Sub SetupRegNames()
        If Not IsProductSelected() Then Exit Sub
        Dim i As Integer

        For i = 0 To RegistersCount
            Me.lblArray(i).Text = Me.lblArray(i).Text + DefaultRegNames(i)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Acts as the timeout clock for the serial wait loops, which set _100msCounter to 0 and then
    ''' watch it grow.
    ''' </summary>
    Private Sub tmr100ms_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr100ms.Tick
        ' Capping the count at 1000 keeps it from growing without limit while no wait loop is
        ' running.
        If _100msCounter < 1000 Then
            _100msCounter += 1
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Dumps gamma addresses 0 through 255 for color code 1 into the message box, one "color,
    ''' value" line per address. Unlike the other read handlers, it does not check for a selected
    ''' product.
    ''' </summary>
    Private Sub btnReadALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadALL.Click
        Dim iColor As Integer
        iColor = 1
        DisableBtns()
        Me.txtSoftMesg.Text = ""
        Me.txtSoftMesg.Text = Me.txtSoftMesg.Text & " Color " & iColor & vbCrLf

        ' An address whose read is refused or times out still gets a line, holding whatever
        ' ReadFullGammaRegister returned, such as an empty string.
        For i = 0 To 255
            Me.txtSoftMesg.Text = Me.txtSoftMesg.Text & iColor & ", " & ReadFullGammaRegister(i, iColor) & vbCrLf
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Sends one nine-byte read frame for an address and color, then turns the two data bytes of
    ''' the reply into a decimal string.
    ''' </summary>
    Private Function ReadFullGammaRegister(ByVal RegAddr As Integer, ByVal color As Integer) As String
        Dim buf() As Byte

        Dim rcvLowByte As String
        Dim rcvHighByte As String
        Dim result As String

        ' Callers get this empty string when a transfer is already running or the address is
        ' outside 0 to 255.
        ReadFullGammaRegister = ""
        If SerialTransmissionFlag = True Then Exit Function
        If RegAddr > 255 Or RegAddr < 0 Then Exit Function

        'Building the transmit data string

        ExpectedByteCount = 7

        If Me.SerialPort1.IsOpen = False Then
            Me.SerialPort1.Open()
        End If
        ' Marks the port busy so a second call returns at once instead of interleaving frames; the
        ' flag is cleared only after a reply has been parsed.
        SerialTransmissionFlag = True

        ' The frame is nine bytes: "C", 0x56, "0", address, color, two zero bytes, LF and CR. buf
        ' has ten slots but only nine are sent.
        ReDim buf(9)
        buf(0) = &H43 'Command "C"
        buf(1) = &H56
        buf(2) = Asc("0")
        buf(3) = RegAddr
        buf(4) = color
        buf(5) = &H0
        buf(6) = &H0
        buf(7) = &HA 'LF
        buf(8) = &HD 'CR

        ' Clearing RxString before the write lets the wait loop below look only at text gathered
        ' after this frame went out.
        RxString = ""
        Me.SerialPort1.Write(buf, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        ' The loop waits until the received text contains the LF CR pair written as "0A 0D". Once
        ' more than two timer ticks (over 200 ms) have passed, it returns the result of
        ' CheckSerialResponseTime.
        While RxString.Contains("0A 0D") = False
            Application.DoEvents()
            If _100msCounter > 2 Then
                Return CheckSerialResponseTime()
            End If
        End While
        'Wait for the response "Hex 43 56 09 14 XXYY"
        rcvLowByte = RxString.Substring(9, 2)
        rcvHighByte = RxString.Substring(6, 2)
        result = CStr(Hex2Dec(rcvLowByte) + (Hex2Dec(rcvHighByte) * 256))

        SerialTransmissionFlag = False
        Return result

    End Function

    ''' <summary>
    ''' Reads red gamma entries 0 to 8 with color code 4, the same code btnRedGammaWrite_Click
    ''' writes with, and turns each box green once it is filled.
    ''' </summary>
    Private Sub btnRedGammaRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedGammaRead.Click
        Dim i As Integer

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        For i = 0 To 8

            ' Before entry 0, one extra read is made and its result dropped, so the first shown
            ' value comes from the second exchange.
            If i = 0 Then
                ReadGammaRegister(i, 1)
            End If

            Me.txtRedGammaArray(i).Text = ReadGammaRegister(i, 4)
            Me.txtRedGammaArray(i).BackColor = Color.LightGreen
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next
        ReadSystemGamma()
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the red read, using color code 2 for both the dropped first
    ''' read and the shown values.
    ''' </summary>
    Private Sub btnGreenGammaRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreenGammaRead.Click
        Dim i As Integer

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        For i = 0 To 8
            If i = 0 Then
                ReadGammaRegister(i, 2)
            End If
            Me.txtGreenGammaArray(i).Text = ReadGammaRegister(i, 2)
            Me.txtGreenGammaArray(i).BackColor = Color.LightGreen
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next
        ReadSystemGamma()
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the red read; the dropped first read uses code 3, while the
    ''' shown values use code 1, the code the blue write uses.
    ''' </summary>
    Private Sub btnBlueGammaRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlueGammaRead.Click
        Dim i As Integer


        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        For i = 0 To 8
            If i = 0 Then
                ReadGammaRegister(i, 3)
            End If
            Me.txtBlueGammaArray(i).Text = ReadGammaRegister(i, 1)
            Me.txtBlueGammaArray(i).BackColor = Color.LightGreen
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next
        ReadSystemGamma()
        EnableBtns()
    End Sub

    ''' <summary>
    ''' After ResetPtr, splits each red box value into two bytes and writes entries 0 to 8 with
    ''' color code 4.
    ''' </summary>
    Private Sub btnRedGammaWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedGammaWrite.Click
        Dim i As Integer
        Dim highbyte As Byte
        Dim lowbyte As Byte

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        ResetPtr()

        For i = 0 To 8

            ' write High byte
            highbyte = Fix(Val(Me.txtRedGammaArray(i).Text) / 256)
            ' write Low byte
            lowbyte = Val(Me.txtRedGammaArray(i).Text) - (highbyte * 256)

            ' For "1000", Fix(1000 / 256) gives high byte 3, and 1000 - 768 gives low byte 232.
            ' Values must lie in 0 to 65535, since a part outside 0 to 255 cannot be stored in a
            ' Byte and raises an overflow error; text that Val cannot read counts as 0.
            WriteGammaRegister(i, highbyte, lowbyte, 4)
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next

        ' SpinWait takes a count of spin iterations, not milliseconds, so this pause is very short
        ' and depends on the machine.
        Threading.Thread.SpinWait(3000)
        Application.DoEvents()

        EnableBtns()
    End Sub

    ''' <summary>
    ''' Same steps as the red write, with color code 2.
    ''' </summary>
    Private Sub btnGreenGammaWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreenGammaWrite.Click
        Dim i As Integer
        Dim highbyte As Byte
        Dim lowbyte As Byte

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        ResetPtr()

        For i = 0 To 8
            ' write High byte
            highbyte = Fix(Val(Me.txtGreenGammaArray(i).Text) / 256)
            ' write Low byte
            lowbyte = Val(Me.txtGreenGammaArray(i).Text) - (highbyte * 256)

            WriteGammaRegister(i, highbyte, lowbyte, 2)
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next

        Threading.Thread.SpinWait(3000)
        Application.DoEvents()

        EnableBtns()
    End Sub

    ''' <summary>
    ''' Same steps as the red write, with color code 1.
    ''' </summary>
    Private Sub btnBlueGammaWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlueGammaWrite.Click
        Dim i As Integer
        Dim highbyte As Byte
        Dim lowbyte As Byte

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        ResetPtr()

        For i = 0 To 8

            ' write High byte
            highbyte = Fix(Val(Me.txtBlueGammaArray(i).Text) / 256)
            ' write Low byte
            lowbyte = Val(Me.txtBlueGammaArray(i).Text) - (highbyte * 256)

            WriteGammaRegister(i, highbyte, lowbyte, 1)
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next

        Threading.Thread.SpinWait(3000)
        Application.DoEvents()

        EnableBtns()
    End Sub

    ''' <summary>
    ''' Writes the system gamma, then runs the LUT update handler directly with no sender or event
    ''' data.
    ''' </summary>
    Private Sub btnSetSystemGamma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetSystemGamma.Click
        WriteSystemGamma()
        Me.btnUpdateLUT_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Writes the slider value to register 21 and reads it back into the register grid.
    ''' </summary>
    Private Sub scrlBRT2_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrlBRT2.Scroll

        Dim RegValue As Integer

        ' EndScroll and ThumbTrack are ignored, so dragging the thumb does not stream writes;
        ' arrow clicks, track clicks and the thumb release (ThumbPosition) each cause one write.
        If e.Type = ScrollEventType.EndScroll Then Exit Sub
        If e.Type = ScrollEventType.ThumbTrack Then Exit Sub
        ' Drops the event while another handler holds the serial port, so an event arriving during
        ' an exchange cannot start a second one.
        If AccessingSerialPort Then Exit Sub



        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        RegValue = scrlBRT2.Value

        AccessingSerialPort = True
        WriteRegister(21, RegValue)
        Threading.Thread.Sleep(30)
        ' The grid box gets what the device returns after a 30 ms pause, while txtBRT2 shows the
        ' value that was requested.
        Me.txtBoxArray(21).Text = ReadRegister(21)
        Me.txtBRT2.Text = RegValue
        AccessingSerialPort = False

        EnableBtns()

    End Sub

    ''' <summary>
    ''' Same steps as the BRT2 slider, using register 20 and txtBRT1.
    ''' </summary>
    Private Sub scrlBRT1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrlBRT1.Scroll

        Dim RegValue As Integer

        If e.Type = ScrollEventType.EndScroll Then Exit Sub
        If e.Type = ScrollEventType.ThumbTrack Then Exit Sub
        If AccessingSerialPort Then Exit Sub

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        RegValue = scrlBRT1.Value

        AccessingSerialPort = True
        WriteRegister(20, RegValue)
        Threading.Thread.Sleep(30)
        Me.txtBoxArray(20).Text = ReadRegister(20)
        Me.txtBRT1.Text = RegValue
        AccessingSerialPort = False
        EnableBtns()

    End Sub

    ''' <summary>
    ''' Reads registers 20 and 21 into the grid and moves both sliders to match.
    ''' </summary>
    Private Sub btnReadBRT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadBRT.Click
        Dim RegValue_BRT1 As Integer
        Dim RegValue_BRT2 As Integer

        If AccessingSerialPort Then Exit Sub

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        AccessingSerialPort = True

        txtBoxArray(20).Text = ReadRegister(20)
        txtBoxArray(21).Text = ReadRegister(21)

        RegValue_BRT1 = Hex2Dec(txtBoxArray(20).Text)
        RegValue_BRT2 = Hex2Dec(txtBoxArray(21).Text)

        ' Both values must be in 0 to 254 for anything to change. If either is out of range, the
        ' sliders and BRT text boxes keep their old values, while the grid still shows the text
        ' that was read.
        If RegValue_BRT1 < 255 And RegValue_BRT1 >= 0 And RegValue_BRT2 < 255 And RegValue_BRT2 >= 0 Then
            Me.scrlBRT1.Value = CInt(RegValue_BRT1)
            Me.scrlBRT2.Value = CInt(RegValue_BRT2)

            Me.txtBRT1.Text = RegValue_BRT1
            Me.txtBRT2.Text = RegValue_BRT2

        End If


        Application.DoEvents()

        AccessingSerialPort = False

        EnableBtns()
    End Sub

    ''' <summary>
    ''' Toggles ScanDirection between 0 and 1, writing register 2 as "03" on a change from 0 to 1
    ''' and as "00" on a change from 1 to 0.
    ''' </summary>
    Private Sub btnFlip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim RegString As Integer
        Dim ReadBack(RegistersCount) As String

        If Not IsProductSelected() Then Exit Sub
        DisableBtns()

        RegString = 0
        If ScanDirection = 0 Then
            ScanDirection = 1
            ' Only the four listed products get a write; for any other DUT the stored direction
            ' still toggles, but nothing is sent.
            Select Case DUT
                Case "WUXGA"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("03"))
                Case "XGA"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("03"))
                Case "SXGA096"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("03"))
                Case "DSVGA"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("03"))
            End Select
        Else
            ScanDirection = 0
            Select Case DUT
                Case "WUXGA"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("00"))
                Case "XGA"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("00"))
                Case "SXGA096"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("00"))
                Case "DSVGA"
                    ReadBack(RegString) = WriteRegister(2, Hex2Dec("00"))
            End Select

        End If

        Threading.Thread.Sleep(1)
        Application.DoEvents()

        EnableBtns()
    End Sub

    Public Function GetDUT() As String
        Return DUT
    End Function

    Private Sub radioSerialModeI2C_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeviceSerialMode = "I"

    End Sub

    Private Sub radioSerialModeSPI_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeviceSerialMode = "S"

    End Sub

    ''' <summary>
    ''' Creates the application startup folder when it is missing; the per-product defaults files
    ''' are read from and written to that folder.
    ''' </summary>
    Private Sub CreateDefaultsFolder()
        Dim DirName As String = ""
        Dim o As DirectoryInfo

        DirName = Application.StartupPath & "\"
        o = New DirectoryInfo(DirName)

        If o.Exists Then Exit Sub
        o.Create()
    End Sub

    ''' <summary>
    ''' Loads the register boxes from "&lt;DUT&gt;.txt" in the startup folder, one value per line,
    ''' in the order btnWriteDefaultsFile_Click writes them.
    ''' </summary>
    Private Sub btnOpenDefaultsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim Filename As String
        Dim fileContents As String
        Dim Regs As String()
        Dim idx As Integer

        Filename = ""
        Filename = Application.StartupPath & "\" & DUT & ".txt"

        ' Open display defaults file

        If File.Exists(Filename) = False Then
            ' With no file, the built-in product defaults are shown instead through
            ' btnDefaults_Click, which also requires a selected product.
            MessageBox.Show("Defaults file does not exist. Save to file for a custom set of default values.")
            btnDefaults_Click(Nothing, Nothing)
        Else
            fileContents = ""

            OpenDefaultsFile(Filename, fileContents)

            'make array of the registers
            Regs = fileContents.Split(New Char() {vbCrLf})

            ' The split above turns vbCrLf into a single Char, its carriage return, so every piece
            ' after the first starts with a line feed, which Trim removes. The file needs at least
            ' RegistersCount + 1 lines, or indexing Regs fails.
            For idx = 0 To RegistersCount
                Me.txtBoxArray(idx).Text = Regs(idx).Trim
                Threading.Thread.Sleep(1)
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' After a Yes/No confirmation, writes boxes 0 to RegistersCount to "&lt;DUT&gt;.txt", each
    ''' line ending in CR LF, which is the layout btnOpenDefaultsFile_Click reads back.
    ''' </summary>
    Private Sub btnWriteDefaultsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteFile.Click
        Dim Filename As String
        Dim fileContents As String
        Dim idx As Integer
        Dim result As DialogResult

        result = MessageBox.Show("Are you sure about changing default registers?", "Important Question", MessageBoxButtons.YesNo)
        If result = System.Windows.Forms.DialogResult.No Then Exit Sub

        Filename = ""
        Filename = Application.StartupPath & "\" & DUT & ".txt"

        'Write display defaults file to disk
        fileContents = ""

        For idx = 0 To RegistersCount
            ' Write register to file
            fileContents = fileContents & Me.txtBoxArray(idx).Text & vbCrLf
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next

        SaveDefaultsFile(Filename, fileContents)
    End Sub


    ''' <summary>
    ''' Configures the chosen port at 9600 and leaves it closed; the gamma read and programming
    ''' paths open it when they need it.
    ''' </summary>
    Private Sub cmbPort_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPort.SelectedIndexChanged
        SerialPortInit(Me.cmbPort.Text, "9600")
        If Me.SerialPort1.IsOpen Then Me.SerialPort1.Close()
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Sends a block address to the bootloader as four single bytes: 0, the high byte, the low
    ''' byte, and 64 as the end marker. For &amp;H140 (320), Fix(320 / 256) gives 1 and leaves 64,
    ''' so the bytes are 0, 1, 64, 64, and Msgs shows "000140".
    ''' </summary>
    Private Sub setAddress(ByVal I As Long)
        Dim s As String
        Dim byt1 As Byte
        Dim byt2 As Byte
        Dim byt3 As Byte
        Dim buf(1) As Byte

        ' The hex text is padded to six digits only for the message; the bytes sent come from the
        ' arithmetic below.
        s = Hex(I)

        Do While Len(s) < 6
            s = "0" & s
        Loop

        With SerialPort1
            byt1 = 0
            If (I > 255) Then
                byt2 = Fix((I / 256))
                I = I - (byt2 * 256)
            Else
                byt2 = 0
            End If
            If (I > 0) Then
                byt3 = I
            Else
                byt3 = 0
            End If

            buf(0) = byt1
            SerialPort1.Write(buf, 0, 1)
            buf(0) = byt2
            SerialPort1.Write(buf, 0, 1)
            buf(0) = byt3
            SerialPort1.Write(buf, 0, 1)
            buf(0) = 64 'Address Done
            SerialPort1.Write(buf, 0, 1)
            Msgs.Text = "Address: " & s

        End With

    End Sub

    ''' <summary>
    ''' Sends the loaded image to the bootloader in 64-byte blocks and waits for a reply after each
    ''' block it sends.
    ''' </summary>
    Private Sub writeProgram()
        Dim blockHasData As Boolean
        Dim I As Long
        Dim num As Integer
        Dim J As Integer
        Dim ss As String
        Dim buf(1) As Byte
        ' With this fixed range, block starts run from &H100 in steps of 64 up to MEM_END - 64, so
        ' the last block sent starts at &H7F80 and ends at &H7FBF.
        MEM_START = &H100
        MEM_END = &H7FFF
        ss = Nothing

        num = 0

        For I = MEM_START To MEM_END - 64 Step 64


            If (num = 0) Then
                num = 16
            End If
            blockHasData = False


            ' A block counts as blank only when all 64 bytes are still 255, the fill LoadHexFile
            ' uses; blank blocks are skipped and never addressed.
            For J = 0 To 63
                If (mem(I + J) <> 255) Then
                    blockHasData = True

                    Exit For
                End If
            Next

            If (blockHasData) Then


                With SerialPort1
                    ' Stale input is dropped and a pause inserted so that the reply read below
                    ' belongs to this block.
                    SerialPort1.DiscardInBuffer()
                    System.Threading.Thread.Sleep(160)
                    ss = Nothing
                    setAddress(I)
                    For J = 0 To 63
                        buf(0) = mem(I + J)
                        SerialPort1.Write(buf, 0, 1)
                    Next
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(30)
                    ' This waits until the bootloader sends any reply. A reply beginning with "N"
                    ' is logged as a failed write, and so is no reply within 2 seconds, which ends
                    ' the programming.
                    _100msCounter = 0
                    ' ss starts as Nothing, which VB compares equal to "", so the loop runs at
                    ' least once; it ends on the first non-empty ReadExisting result.
                    While ss = ""
                        Application.DoEvents()
                        If _100msCounter > 20 Then
                            Msgs.Text = Msgs.Text & "Write Failed" & vbCrLf
                            Exit Sub
                        End If
                        ss = SerialPort1.ReadExisting
                        If (InStr(ss, "K") <> 1) AndAlso (InStr(ss, "N") = 1) Then
                            Msgs.Text = Msgs.Text & "Write Failed" & vbCrLf
                        End If
                        Application.DoEvents()
                    End While

                    System.Threading.Thread.Sleep(160)
                    SerialPort1.DiscardOutBuffer()


                End With

            End If
            num -= 1

        Next

    End Sub
    ''' <summary>
    ''' Picks a .hex file, loads it into mem, opens the port, connects to the bootloader and then
    ''' programs. A missing port, a cancelled dialog, a wrong extension or a failed connection stops
    ''' the sequence.
    ''' </summary>
    Private Sub Program_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Program.Click
        Dim Connected As Boolean

        Connected = False

        If Me.cmbPort.Text = "" Then
            MsgBox("Select a Comm Port First.")
            Exit Sub
        End If
        With OpenFileDialog1
            .Title = "Hex file to load"
            .DefaultExt = ".hex"
            .Filter = "Hex (*.hex)|*.hex|All Files (*.*)|*.*"
        End With
        If Me.OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        If Len(OpenFileDialog1.FileName) = 0 Then
            Exit Sub
        End If
        ' Only the extension is checked here, without regard to case; the content is checked while
        ' LoadHexFile parses it.
        If LCase(Strings.Right(OpenFileDialog1.FileName, 4)) <> ".hex" Then
            MsgBox("Invalid file")
            Exit Sub
        Else
            Me.ProgramFileTextBox.Text = OpenFileDialog1.FileName
            LoadHexFile(OpenFileDialog1.FileName)
        End If

        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        'SerialPort forced to Open

        Connected = ConnectToBootloader()
        Application.DoEvents()
        If Connected = False Then
            MsgBox("You must be connected to the bootloader first")
            Exit Sub
        End If

        writeProgram()
        Application.DoEvents()
        Msgs.Text = Msgs.Text & " Finished." & vbCrLf
    End Sub


    ''' <summary>
    ''' Polls for the bootloader in up to 20 rounds, each sending "E" and then looking for an "A"
    ''' anywhere in the incoming text. A round waits 60 ms before its first read, then polls up to
    ''' 20 more times at 30 ms intervals, so one round takes roughly 0.66 s and all 20 about 13 s.
    ''' </summary>
    Private Function ConnectToBootloader() As Boolean
        Dim I As Integer
        Dim Pos As Integer
        Dim ss As String = ""
        Dim GotA As Boolean = False
        Dim polls As Single

        With SerialPort1
            ConnectToBootloader = False
            For I = 1 To 20
                Application.DoEvents()
                SerialPort1.Write("E")
                Threading.Thread.Sleep(30)
                Application.DoEvents()
                polls = 0
                Threading.Thread.Sleep(30)
                ss = SerialPort1.ReadExisting
                ' Every reply and round number is appended to Msgs, so the exchange can be
                ' followed on screen.
                Msgs.Text = Msgs.Text & ss & ", "
                Application.DoEvents()
                While ((InStr(ss, "A") = 0) And (polls < 20))
                    Application.DoEvents()
                    ss = SerialPort1.ReadExisting
                    polls = polls + 1
                    Application.DoEvents()
                    Threading.Thread.Sleep(30)
                End While
                Msgs.Text = Msgs.Text & I & vbTab
                Pos = InStr(ss, "A")
                If (Pos > 0) Then
                    GotA = True

                    ConnectToBootloader = True
                    Exit For

                End If

            Next

            ' On failure the port is closed, so a later attempt must open it again, as
            ' Program_Click does.
            If (GotA = False) Then
                SerialPort1.Close()
                Msgs.Text = Msgs.Text & "Not Connected"
                ConnectToBootloader = False
            Else
                Msgs.Text = Msgs.Text & "Connected" & vbCrLf
                ConnectToBootloader = True

            End If
        End With

    End Function

    ''' <summary>
    ''' Parses an Intel HEX file into mem: data records are stored at Region plus their 16-bit
    ''' address, a type 4 record sets Region, and a type 1 record ends the load.
    ''' </summary>
    Public Sub LoadHexFile(ByVal name As String)
        Dim i As Long
        Dim length As Integer
        Dim j As Long
        Dim Region As Long = 0
        Dim addr As Long
        Dim fn As Integer
        Dim s As String
        Dim rectype As Integer

        ' Every byte starts as 255 so writeProgram can tell untouched blocks from loaded data.
        For j = 0 To 32766
            mem(j) = 255
        Next j

        ' Errors while opening go to L1; once the file is open, the handler becomes L3, which also
        ' closes the file.
        On Error GoTo L1
        fn = FreeFile() 'for hex file
        FileOpen(fn, name, OpenMode.Input)
        On Error GoTo L1
        On Error GoTo L3

        While Not EOF(fn)
            s = LineInput(fn)

            'pick apart the ":llaaaatt: from intel hex format
            ' Each record is ":llaaaatt" followed by data: length, 16-bit address and type, all as
            ' hex text. A line that does not start with ":" ends the load with an error.
            If LSet(s, 1) = ":" Then
                s = Mid(s, 2)
                length = Hex2Dec(LSet(s, 2))
                s = Mid(s, 3)
                addr = Val("&h" & LSet(s, 4))
                s = Mid(s, 5)
                rectype = Hex2Dec(LSet(s, 2))
                s = Mid(s, 3)
            Else
                GoTo L3
            End If

            ' For a line ":10010000...", the length field "10" means 16 bytes, the address is
            ' &H0100 and the type is 0, so 16 data bytes go into mem from Region + &H100 onward.
            Select Case rectype
                Case 0
                    'process byte
                    If (Region + addr) < 131063 Then
                        For i = 1 To length
                            mem(Region + addr) = Val("&h" & LSet(s, 2))
                            s = Mid(s, 3)
                            addr = addr + 1
                        Next i
                    End If
                Case 1
                    Exit While
                ' Type 2 records are accepted but leave Region unchanged.
                Case 2
                    'Extend address
                Case 4
                    If length <> 2 Then GoTo L3
                    ' The two data bytes are the upper 16 bits of the address. Data "0001" gives
                    ' 1 * 65536.
                    Region = Val("&h" & Mid(s, 1, 4)) * 65536
            End Select
        End While
        FileClose(fn) 'close the file

        Exit Sub

L1:     MsgBox("Error opening '" & name & "' for input")
        Exit Sub
' L3 handles both malformed lines and any run-time error after opening, closing the file before it
' reports.
L3:     FileClose(fn)
        MsgBox("Error loading hex file")
    End Sub
    ''' <summary>
    ''' Calibrates the temperature sensor. With register 2 set to F0 (the message calls this turning
    ''' the display off), it writes fixed values, reads temperature register 25 and computes an
    ''' offset for register 23 from the entered temperature. It then writes that offset and finally
    ''' restores register 2.
    ''' </summary>
    Private Sub CalibrateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalibrateBtn.Click
        Dim i As Integer
        Dim sTempVal_Offset As String
        Dim iTempVal_Offset As Double
        Dim orig_reg02 As String

        ' The offset is worked out from this temperature, so nothing starts without one.
        If Not IsNumeric(txtCalibrationTemperature.Text) Then
            MessageBox.Show("Enter the calibration temperature.")
            Exit Sub
        End If

        'Disable Buttons
        DisableBtns()

        ' The register 2 text is saved so the last step can put the display back the way it was.
        orig_reg02 = Me.txtBoxArray(2).Text

        Me.txtSoftMesg.Text = "Calibrating Temperature Sensor. Please Wait." & vbCrLf
        Me.txtSoftMesg.Text = Me.txtSoftMesg.Text & "Turning OFF Display." & vbCrLf

        ' write Reg2 value "F0"
        Me.txtBoxArray(2).Text = "F0"
        ' The write loop below sends these box values together with every other box, so every box
        ' must hold valid hex text.
        Me.txtBoxArray(22).Text = "13" ' set DAC to "13"
        Me.txtBoxArray(23).Text = "00"  ' set offset register to 0
        Me.txtBoxArray(24).Text = "10"

        For i = 0 To RegistersCount - 1
            WriteRegister(i, Hex2Dec(Me.txtBoxArray(i).Text))
        Next
        Application.DoEvents()

        ' The 4 s pause here and the 3 s pauses later give the device time to settle before its
        ' registers are read.
        Threading.Thread.Sleep(4000)

        ' read all registers
        For i = 0 To RegistersCount - 1
            Me.txtBoxArray(i).Text = "" 'Initialize
            Me.txtBoxArray(i).Text = ReadRegister(i)
        Next

        Application.DoEvents()
        Threading.Thread.Sleep(3000)

        'Get current temperature
        Me.txtSoftMesg.Text = Me.txtSoftMesg.Text & "Reading Temperature Register." & vbCrLf

        Me.txtBoxArray(25).Text = ReadRegister(25)

        ' Example: with 25 entered and register 25 reading 128, the offset is 1.82 * 25 + 109 -
        ' 128 = 26.5.
        iTempVal_Offset = 1.82 * CInt(txtCalibrationTemperature.Text) + 109 - Hex2Dec(txtBoxArray(25).Text)

        ' This read-back replaces every box with device values, which is why the new offset is put
        ' into box 23 only afterward.
        For i = 0 To RegistersCount - 1
            Me.txtBoxArray(i).Text = ""
            Me.txtBoxArray(i).Text = ReadRegister(i)
        Next

        Me.txtSoftMesg.Text = "Calculating Temperature Offset Value." & vbCrLf

        ' CInt rounds half to even, so 26.5 becomes 26, and Hex gives "1A". A single digit such as
        ' "A" is padded to "0A", and a negative offset comes out as eight hex digits.
        sTempVal_Offset = Hex(CInt(iTempVal_Offset))
        If Len(sTempVal_Offset) = 1 Then
            sTempVal_Offset = "0" & sTempVal_Offset
        End If
        Me.txtBoxArray(23).Text = sTempVal_Offset  ' set offset register

        Application.DoEvents()
        ' The whole set of boxes goes back to the device, now carrying the computed offset in
        ' register 23.
        For i = 0 To RegistersCount - 1
            WriteRegister(i, Hex2Dec(Me.txtBoxArray(i).Text))
        Next
        Application.DoEvents()

        Me.txtSoftMesg.Text = Me.txtSoftMesg.Text & "Updating Temperature Registers." & vbCrLf

        Threading.Thread.Sleep(3000)

        ' read all registers
        For i = 0 To RegistersCount - 1
            Me.txtBoxArray(i).Text = "" 'Initialize
            Me.txtBoxArray(i).Text = ReadRegister(i)
        Next

        ' Converts register 25 to degrees as value * 140 / 255 - 60, so a reading of 128 gives
        ' about 10.27.
        Me.txtCurrentTemp.Text = Format(((Hex2Dec(Me.txtBoxArray(25).Text) * 140) / 255) - 60, "##.##")
        Application.DoEvents()

        ' Writing back the saved register 2 value undoes the F0 written at the start.
        WriteRegister(2, Hex2Dec(orig_reg02))
        Me.txtBoxArray(2).Text = orig_reg02

        Me.txtSoftMesg.Text = "Temperature Sensor Calibration Complete." & vbCrLf
        Application.DoEvents()

        'Enable Buttons
        EnableBtns()
    End Sub
    ''' <summary>
    ''' Reads registers 0 to RegistersCount - 1 into the grid, then shows the temperature from
    ''' register 25 using the same formula as the calibration.
    ''' </summary>
    Private Sub cmdReadBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReadBtn.Click
        Dim i As Integer

        Me.txtCurrentTemp.Text = ""

        ' read all registers
        For i = 0 To RegistersCount - 1
            Me.txtBoxArray(i).Text = ReadRegister(i)
        Next

        Me.txtCurrentTemp.Text = Format(((Hex2Dec(Me.txtBoxArray(25).Text) * 140) / 255) - 60, "##.##")
        Application.DoEvents()
    End Sub

End Class
