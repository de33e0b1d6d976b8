' Button and checkbox handlers on the main form that drive a device over SerialPort1. Most of them
' build a nine-byte command packet themselves: 'C', a command character, parameter bytes, then LF
' and CR. Each of those exchanges sets ExpectedByteCount to 7, opens the port if needed, clears
' RxString, writes the packet, then pumps the message loop with DoEvents until RxString holds the
' text "0A 0D" or _100msCounter passes a limit. SerialTransmissionFlag is raised for the exchange
' and lowered on each exit after that. The register-test and FPGA handlers instead go through
' ReadRegister, WriteRegister, ReadFPGARegister and WriteFPGARegister.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    ''' <summary>
    ''' Sends the command 'C','A','O', with the DeviceSerialMode character at index 6, and shows a
    ''' 16-bit value from the reply in A2Ddata; on timeout the text box keeps its old value.
    ''' </summary>
    Private Sub A2DReadbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles A2DReadbtn.Click
        ExpectedByteCount = 7
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True
        ' Both buffers are emptied first, so leftover bytes from an earlier exchange cannot
        ' satisfy the "0A 0D" check below.
        SerialPort1.DiscardOutBuffer()
        SerialPort1.DiscardInBuffer()
        ' The array has ten elements, but Write sends only indices 0 to 8.
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("A")
        DataPacket(2) = AscW("O")
        DataPacket(3) = 0
        DataPacket(4) = 0
        DataPacket(5) = 0
        ' Asc uses only the first character of DeviceSerialMode.
        DataPacket(6) = Asc(DeviceSerialMode)
        DataPacket(7) = AscW(vbLf)
        DataPacket(8) = AscW(vbCr)
        ' Clearing RxString before the write means the terminator search sees only text that
        ' arrives after this command.
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        ' The loop ends only when something outside this method changes RxString or _100msCounter;
        ' DoEvents lets pending messages run while it waits.
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            ' The loop allows more than 12 counts of _100msCounter here, compared with 2 in the
            ' four packet senders below.
            If _100msCounter > 12 Then
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        ' Each reply byte takes three characters ("XX "), so offsets 6 and 9 select the third and
        ' fourth bytes.
        ' High byte times 256 plus low byte: if Hex2Dec returns 1 and 44, the result is 300.
        A2Ddata.Text = Hex2Dec(RxString.Substring(9, 2)) + (Hex2Dec(RxString.Substring(6, 2)) * 256)
        SerialTransmissionFlag = False

    End Sub

    ''' <summary>
    ''' Selects the default table named "DSVGA", then calls SetLUT; the two calls run in that order.
    ''' </summary>
    Private Sub LoadDefaultGamma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDefaultGamma.Click
        SetDefaultLUT("DSVGA")
        SetLUT()
    End Sub

    Private Sub ReadFW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadFW.Click
        ReadFWVersion()
    End Sub

    ''' <summary>
    ''' Writes each value from 0 to 12 into register &amp;H21, then reads registers 34 and 35
    ''' (&amp;H22 and &amp;H23) and appends the pair and its combined value to txtSoftMesg.
    ''' </summary>
    Private Sub GTestBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GTestBtn.Click
        Dim regH As Byte
        Dim regL As Byte
        Dim I As Integer
        For I = 0 To 12
            WriteRegister(&H21, I)
            regL = Hex2Dec(ReadRegister(34))
            regH = Hex2Dec(ReadRegister(35))
            ' Because 256 is an Integer, regH * 256 is computed as Integer, so regH 2 and regL 16
            ' give 528 without byte overflow. The text box is appended to on every pass and never
            ' cleared.
            txtSoftMesg.Text = txtSoftMesg.Text & "H= " & regH & "L= " & regL & ":::::: " & (regH * 256 + regL) & vbCrLf
        Next
    End Sub

    ''' <summary>
    ''' Sends command '1' with the selected device at index 2 and the scaled txtSystemGamma value at
    ''' index 4. It waits for the terminator but does not parse the reply.
    ''' </summary>
    Private Sub DVI_PDbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim DigitalVideoInputPowerDown As Integer
        ' Returns at once while another exchange has the flag raised, so two of these handlers
        ' cannot interleave packets.
        If SerialTransmissionFlag Then Exit Sub
        DisableBtns()
        ExpectedByteCount = 7
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True

        ' The text is scaled by 100 and must land in 0 to 255 to fit the byte at index 4. "1.5"
        ' gives 150, while "3" gives 300, which is not sent.
        DigitalVideoInputPowerDown = CInt(Val(txtSystemGamma.Text) * 100)
        ' Val yields 0 for text that does not start with a number, so such text sends 0. A
        ' rejected value lowers the flag and re-enables the buttons, because both were changed
        ' above.
        If DigitalVideoInputPowerDown < 0 Or DigitalVideoInputPowerDown > 255 Then
            EnableBtns()
            SerialTransmissionFlag = False
            Exit Sub
        End If
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("1")
        ' CByte requires selectedDev to be between 0 and 255.
        DataPacket(2) = CByte(selectedDev)
        DataPacket(3) = 0
        DataPacket(4) = DigitalVideoInputPowerDown
        DataPacket(5) = 0
        DataPacket(6) = 0
        DataPacket(7) = AscW(vbLf)
        DataPacket(8) = AscW(vbCr)
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            ' After more than 2 counts, the buttons and flag are restored without reading the
            ' reply.
            If _100msCounter > 2 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        EnableBtns()
        SerialTransmissionFlag = False

    End Sub

    ''' <summary>
    ''' Same exchange as DVI_PDbtn_Click, with command character '2' at index 1.
    ''' </summary>
    Private Sub DisplayResetBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim DigitalVideoInputPowerDown As Integer

        If SerialTransmissionFlag Then Exit Sub
        DisableBtns()

        ExpectedByteCount = 7
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True

        DigitalVideoInputPowerDown = CInt(Val(txtSystemGamma.Text) * 100)
        If DigitalVideoInputPowerDown < 0 Or DigitalVideoInputPowerDown > 255 Then
            EnableBtns()
            SerialTransmissionFlag = False
            Exit Sub
        End If
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("2")
        DataPacket(2) = CByte(selectedDev)
        DataPacket(3) = 0
        DataPacket(4) = DigitalVideoInputPowerDown
        DataPacket(5) = 0
        DataPacket(6) = 0
        DataPacket(7) = AscW(vbLf)
        DataPacket(8) = AscW(vbCr)
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 2 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        EnableBtns()
        SerialTransmissionFlag = False
    End Sub

    ''' <summary>
    ''' Same exchange as DVI_PDbtn_Click, with command character '3' at index 1.
    ''' </summary>
    Private Sub BurnInBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim DigitalVideoInputPowerDown As Integer

        If SerialTransmissionFlag Then Exit Sub
        DisableBtns()

        ExpectedByteCount = 7
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True

        DigitalVideoInputPowerDown = CInt(Val(txtSystemGamma.Text) * 100)
        If DigitalVideoInputPowerDown < 0 Or DigitalVideoInputPowerDown > 255 Then
            EnableBtns()
            SerialTransmissionFlag = False
            Exit Sub
        End If
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("3")
        DataPacket(2) = CByte(selectedDev)
        DataPacket(3) = 0
        DataPacket(4) = DigitalVideoInputPowerDown
        DataPacket(5) = 0
        DataPacket(6) = 0
        DataPacket(7) = AscW(vbLf)
        DataPacket(8) = AscW(vbCr)
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 2 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        EnableBtns()
        SerialTransmissionFlag = False
    End Sub

    ''' <summary>
    ''' Same exchange as DVI_PDbtn_Click, with command character '4' at index 1.
    ''' </summary>
    Private Sub SerAddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim DigitalVideoInputPowerDown As Integer

        If SerialTransmissionFlag Then Exit Sub
        DisableBtns()

        ExpectedByteCount = 7
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True

        DigitalVideoInputPowerDown = CInt(Val(txtSystemGamma.Text) * 100)
        If DigitalVideoInputPowerDown < 0 Or DigitalVideoInputPowerDown > 255 Then
            EnableBtns()
            SerialTransmissionFlag = False
            Exit Sub
        End If
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("4")
        DataPacket(2) = CByte(selectedDev)
        DataPacket(3) = 0
        DataPacket(4) = DigitalVideoInputPowerDown
        DataPacket(5) = 0
        DataPacket(6) = 0
        DataPacket(7) = AscW(vbLf)
        DataPacket(8) = AscW(vbCr)
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 2 Then
                EnableBtns()
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        EnableBtns()
        SerialTransmissionFlag = False
    End Sub

    ''' <summary>
    ''' Sends 'C','0','4' with the DeviceSerialMode character. Unlike the packet senders above, it
    ''' neither checks the flag nor disables buttons.
    ''' </summary>
    Private Sub CheckBox2_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.MouseClick
        ExpectedByteCount = 7
        ' When I2cAddress is set, nothing is sent and CheckBox1 is left as it is; only
        ' ExpectedByteCount has changed.
        If I2cAddress Then Exit Sub
        ' Unchecking the partner box means a click here never leaves both boxes checked.
        CheckBox1.Checked = False
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True
        SerialPort1.DiscardOutBuffer()
        SerialPort1.DiscardInBuffer()
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("0")
        DataPacket(2) = AscW("4")
        DataPacket(3) = 0
        DataPacket(4) = 0
        DataPacket(5) = 0
        DataPacket(6) = Asc(DeviceSerialMode)
        ' 10 and 13 are the same LF and CR bytes that A2DReadbtn_Click builds with AscW(vbLf) and
        ' AscW(vbCr).
        DataPacket(7) = 10
        DataPacket(8) = 13
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 12 Then
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        SerialTransmissionFlag = False
    End Sub

    ''' <summary>
    ''' Mirror of CheckBox2_MouseClick: it sends 'C','0','O' and unchecks CheckBox2.
    ''' </summary>
    Private Sub CheckBox1_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.MouseClick
        ExpectedByteCount = 7
        If I2cAddress Then Exit Sub
        CheckBox2.Checked = False
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        SerialTransmissionFlag = True
        SerialPort1.DiscardOutBuffer()
        SerialPort1.DiscardInBuffer()
        Dim DataPacket(9) As Byte

        DataPacket(0) = AscW("C")
        DataPacket(1) = AscW("0")
        DataPacket(2) = AscW("O")
        DataPacket(3) = 0
        DataPacket(4) = 0
        DataPacket(5) = 0
        DataPacket(6) = Asc(DeviceSerialMode)
        DataPacket(7) = 10
        DataPacket(8) = 13
        RxString = ""
        SerialPort1.Write(DataPacket, 0, 9)
        Application.DoEvents()

        _100msCounter = 0
        While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 12 Then
                SerialTransmissionFlag = False
                Exit Sub
            End If
        End While

        SerialTransmissionFlag = False
    End Sub

    ''' <summary>
    ''' Fills the six FPGA text boxes from registers 0 to 5. It needs a selected product and keeps
    ''' the buttons disabled while it reads.
    ''' </summary>
    Private Sub btnFPGARead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFPGARead.Click
        If Not IsProductSelected Then Exit Sub
        Dim j As Integer
        DisableBtns()
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        For j = 0 To 5
            If j = 0 Then
                ' ReadRegister(0) runs once, before the first FPGA read, and its result is
                ' discarded.
                ReadRegister(j)
            End If
            txtBoxFPGAArray(j).Text = ReadFPGARegister(j)
            ' The 1 ms pause and DoEvents between registers let the form repaint while the loop
            ' runs.
            Call Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next
        EnableBtns()
    End Sub

    ''' <summary>
    ''' Writes the six FPGA text boxes back to registers 0 to 5.
    ''' </summary>
    Private Sub btnFPGAWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFPGAWrite.Click
        If Not IsProductSelected Then Exit Sub
        Dim j As Integer
        DisableBtns()
        If Not SerialPort1.IsOpen Then SerialPort1.Open()
        For j = 0 To 5
            ' The box text is parsed with Hex2Dec, the same form btnFPGARead_Click puts in the
            ' boxes, so a read followed by a write sends back the values that were read.
            WriteFPGARegister(j, Hex2Dec(txtBoxFPGAArray(j).Text))
            Call Threading.Thread.Sleep(1)
            Application.DoEvents()
        Next
        EnableBtns()
    End Sub


End Class
