' Builds the form's editing grids at load time as arrays of labels and text boxes created in code,
' lists the serial ports, and reads device values over SerialPort1. frmMain_Load calls the grid
' builders in a set order: RegistersCount is set before SetupRegistersControls sizes its arrays
' from it, and SetDefaultEEPROMnames runs before SetupEEprom, which takes its label text from
' DefaultEE. The read routines share SerialTransmissionFlag as a busy guard, and RxString,
' ExpectedByteCount and _100msCounter for the reply and its timeout. ReadI2C returns "" at once
' while the flag is set.
Imports System.IO.Ports
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' End stops the whole application, not only this form, so nothing the program has left running
    ''' survives the form closing.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        End
    End Sub

    ''' <summary>
    ''' Me.Show runs before the grids are built, so the form is already on screen while the
    ''' Application.DoEvents calls inside the builders let it repaint.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Width = 1200
        ' Must be set before SetupRegistersControls, which sizes its arrays from it; with 68 the
        ' register tab gets 69 entries, 00h to 44h, enough for every product. SetupProduct shows
        ' the chosen product's rows only.
        RegistersCount = 68

        I2cAddress = False

        ' Buttons are disabled first and stay that way until other code enables them.
        DisableBtns()

        PollAvailableSerialPorts()
        Me.Show()

        'Setup all the register/serial numbers blocks
        Call SetupRegistersControls()
        Call SetupGammaRegistersControls()
        Call SetupVGNRegistersControls()
        ' Must run before SetupEEprom, because each EEPROM label copies its text from
        ' DefaultEE(i).
        Call SetDefaultEEPROMnames("dut")
        Call SetupEEprom()
        Call SetupFPGARegistersControls()

        ' Clears the busy guard that ReadI2C checks. If it stayed True, every ReadI2C call would
        ' return "" without sending anything.
        SerialTransmissionFlag = False

        DUT = "DSVGA"
        CreateDefaultsFolder()
        Call setProdDSVGA()
        ' Runs after the product is chosen, because SetLUT does nothing when IsProductSelected is
        ' false.
        SetLUT()

        selectedDev = "0"   'pulldown default=SS
    End Sub

    ''' <summary>
    ''' Fills the nine gamma rows from DefaultLUT after SetDefaultLUT(0). Only the red value is
    ''' worked out, and green and blue copy it, so the three channels always start equal.
    ''' </summary>
    Private Sub SetLUT()
        Dim i As Integer

        If Not IsProductSelected() Then
            Exit Sub
        End If

        Call SetDefaultLUT(0)

        For i = 0 To 8
            ' A three-character entry is split into its first character, multiplied by 256, and
            ' the result of Hex2Dec on its last two characters. Those two parts are then joined
            ' with +. Any other length goes to Hex2Dec whole.
            If Len(DefaultLUT(i)) = 3 Then
                txtRedGammaArray(i).Text = LSet(DefaultLUT(i), 1) * 256
                txtRedGammaArray(i).Text = txtRedGammaArray(i).Text + Hex2Dec(Mid(DefaultLUT(i), 2, 2))
            Else
                txtRedGammaArray(i).Text = Hex2Dec(DefaultLUT(i))
            End If
            txtGreenGammaArray(i).Text = txtRedGammaArray(i).Text
            txtBlueGammaArray(i).Text = txtRedGammaArray(i).Text
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Passes a 50-space buffer to the two-argument GetUserName overload and keeps only the text
    ''' before the first Chr(0).
    ''' </summary>
    Private Function GetUserName() As String
        Dim sBuffer As String
        Dim lSize As Integer
        Dim lResult As Integer

        sBuffer = New String(" "c, 50)
        lSize = 50
        lResult = GetUserName(sBuffer, lSize)
        GetUserName = sBuffer.Substring(0, sBuffer.IndexOf(Chr(0)))
    End Function

    ''' <summary>
    ''' Refills cmbPort from the ports the system reports and keeps the names in the shared myPort
    ''' array. With no ports the array is empty, UBound is -1 and the loop adds nothing.
    ''' </summary>
    Private Sub PollAvailableSerialPorts()
        Dim i As Integer

        cmbPort.Items.Clear()

        myPort = IO.Ports.SerialPort.GetPortNames()

        For i = 0 To UBound(myPort)
            cmbPort.Items.Add(myPort(i))
        Next
    End Sub

    ''' <summary>
    ''' Opens at 8 data bits, no parity and one stop bit. The BaudRate string is converted
    ''' implicitly. The two text boxes change only after Open succeeds, so if Open throws they keep
    ''' their old values.
    ''' </summary>
    Private Sub SerialPortInit(ByVal PortNum As String, ByVal BaudRate As String)
        SerialPort1.PortName = PortNum
        SerialPort1.BaudRate = BaudRate
        SerialPort1.Parity = Parity.None
        SerialPort1.StopBits = StopBits.One
        SerialPort1.DataBits = 8
        SerialPort1.Open()

        txtCurrentComPort.Text = PortNum
        txtCurrentBaudRate.Text = BaudRate
    End Sub

    '#############################################################################################################
    ' All register blocks in the Register Tab
    '#############################################################################################################

    Private Sub ClearRegisterNames()
        ' Puts each address label back to its plain hex form, with a leading 0 below 16: 10 gives
        ' "0Ah: " and 68 gives "44h: ". lblArray must already exist, so SetupRegistersControls has
        ' to run first.
        Dim i As Integer

        For i = 0 To RegistersCount
            lblArray(i).Text = ""
            If i < 16 Then
                lblArray(i).Text = "0" & i.ToString("X") & "h: "
            Else
                lblArray(i).Text = i.ToString("X") & "h: "
            End If
            Application.DoEvents()
        Next
    End Sub


    '#############################################################################################################
    ' All register blocks in the Register Tab
    '#############################################################################################################

    'Block of code to setup the register addresses/ serial number labels
    Private Sub SetupRegistersControls()
        ' Creates RegistersCount+1 label and box pairs, 18 rows to a column. Labels start at y 8
        ' and step 24. At i=17 the label sits at 416 and yvar becomes 440, which is past 420, so
        ' i=18 starts a new column 150 pixels to the right.
        Dim i, j As Integer
        Dim xvar, yvar As Integer
        Dim xvar2 As Integer

        ReDim lblArray(RegistersCount)
        ReDim txtBoxArray(RegistersCount)
        j = 0
        yvar = 8
        xvar = 110
        xvar2 = 8
        PanelRegisters.Dock = System.Windows.Forms.DockStyle.Fill
        For i = 0 To RegistersCount

            lblArray(i) = New Label
            lblArray(i).BorderStyle = BorderStyle.Fixed3D
            lblArray(i).Width = 110
            lblArray(i).Height = 24
            If i < 16 Then
                lblArray(i).Text = "0" & i.ToString("X") & "h: "
            Else
                lblArray(i).Text = i.ToString("X") & "h: "
            End If
            If yvar > 420 Then
                yvar = 8
                j = j + lblArray(i).Width + 40
            End If
            lblArray(i).Top = yvar
            lblArray(i).Left = j
            yvar = yvar + lblArray(i).Height
            PanelRegisters.Controls.Add(lblArray(i))
            Application.DoEvents()

            'Setup the register data text box

            txtBoxArray(i) = New TextBox
            txtBoxArray(i).Width = 25
            txtBoxArray(i).Height = 24
            txtBoxArray(i).BackColor = Color.Aqua
            txtBoxArray(i).Text = "00"

            ' Wraps the boxes at i=18, 36, 54 to match the label wrap above. Column k then has
            ' labels at Left 150k and boxes at 110+150k, just right of each 110-wide label.
            If i Mod 18 = 0 And i > 17 Then
                xvar2 = 8
                xvar = xvar + lblArray(i).Width + 40
            End If
            txtBoxArray(i).Top = xvar2
            txtBoxArray(i).Left = xvar
            xvar2 = xvar2 + lblArray(i).Height
            PanelRegisters.Controls.Add(txtBoxArray(i))
            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Builds 147 EEPROM pairs, indices 0 to 146, with 21 rows to a column. The first column starts
    ''' at y 6 and ends at 6+20*24=486. The next value, 510, passes 500, so i=21 wraps. Later
    ''' columns restart at 8.
    ''' </summary>
    Private Sub SetupEEprom()
        Dim i, j As Integer
        Dim xvar, yvar As Integer
        Dim xvar2 As Integer
        Const high As Integer = 146

        ReDim EElblArray(high)
        ReDim EEtxtBoxArray(high)
        j = 0
        yvar = 6
        xvar = 60
        xvar2 = 6
        EepromTab.Dock = System.Windows.Forms.DockStyle.Fill
        For i = 0 To high

            EElblArray(i) = New Label
            EElblArray(i).BorderStyle = BorderStyle.Fixed3D
            EElblArray(i).Width = 60
            EElblArray(i).Height = 24
            EElblArray(i).Text = DefaultEE(i)
            If yvar > 500 Then
                yvar = 8
                j = j + EElblArray(i).Width + 50
            End If
            EElblArray(i).Top = yvar
            EElblArray(i).Left = j
            yvar = yvar + EElblArray(i).Height
            EepromTab.Controls.Add(EElblArray(i))
            Application.DoEvents()

            'Setup the register data text box

            EEtxtBoxArray(i) = New TextBox
            ' Each box starts out showing its own index. Boxes wrap at i=21, 42 and so on,
            ' matching the labels. Columns step 110, so a box at 60+110k sits beside its 60-wide
            ' label.
            EEtxtBoxArray(i).Width = 25
            EEtxtBoxArray(i).Height = 24
            EEtxtBoxArray(i).BackColor = Color.Aqua
            EEtxtBoxArray(i).Text = i

            If i Mod 21 = 0 And i > 19 Then
                xvar2 = 8
                xvar = xvar + EElblArray(i).Width + 50
            End If
            EEtxtBoxArray(i).Top = xvar2
            EEtxtBoxArray(i).Left = xvar
            xvar2 = xvar2 + EElblArray(i).Height
            EepromTab.Controls.Add(EEtxtBoxArray(i))
            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Builds 11 FPGA rows, 00h to 0Ah. AutoSize lets each label resize itself to its text after
    ''' the Width of 90 is set.
    ''' </summary>
    Private Sub SetupFPGARegistersControls()
        Dim lblCount As Integer = 10
        Dim i, j As Integer
        Dim yvar As Integer

        j = 0
        yvar = 8
        ReDim lblFPGAArray(lblCount)
        For i = 0 To lblCount

            lblFPGAArray(i) = New Label
            lblFPGAArray(i).BorderStyle = BorderStyle.Fixed3D   'Boarder style of the label - For debugging
            lblFPGAArray(i).Width = 90    'dynamic
            lblFPGAArray(i).AutoSize = True 'Autosize automatically changes the Width of label to accomadate text
            lblFPGAArray(i).Anchor = AnchorStyles.Left
            If i < 16 Then
                lblFPGAArray(i).Text = "0" & i.ToString("X") & "h: "
            Else
                lblFPGAArray(i).Text = i.ToString("X") & "h: "
            End If

            If yvar > 420 Then
                yvar = 8
                j = j + lblFPGAArray(i).Width + 30
            End If

            lblFPGAArray(i).Top = yvar
            lblFPGAArray(i).Left = j
            yvar = yvar + lblFPGAArray(i).Height
            PanelFPGA.Controls.Add(lblFPGAArray(i))
            Application.DoEvents()
        Next

        'Setup the register data text box
        j = 90  'dynamic
        yvar = 8
        ReDim txtBoxFPGAArray(lblCount)
        For i = 0 To lblCount
            txtBoxFPGAArray(i) = New TextBox
            txtBoxFPGAArray(i).Width = 25
            txtBoxFPGAArray(i).Height = 24

            txtBoxFPGAArray(i).Text = "00"

            If yvar > 420 Then
                yvar = 8
                j = j + txtBoxFPGAArray(i).Width + 95
            End If
            txtBoxFPGAArray(i).Top = yvar
            txtBoxFPGAArray(i).Left = j
            yvar = yvar + txtBoxFPGAArray(i).Height
            PanelFPGA.Controls.Add(txtBoxFPGAArray(i))
            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Builds nine gamma rows, 0 to 8, each labelled with one hex digit. The red, green and blue
    ''' box columns sit at Left 50, 110 and 170, and SetLUT fills them.
    ''' </summary>
    Private Sub SetupGammaRegistersControls()
        Dim lblCount As Integer = 8
        Dim i, j As Integer
        Dim yvar As Integer

        j = 0
        yvar = 8
        ReDim lblGammaArray(lblCount)
        For i = 0 To lblCount

            lblGammaArray(i) = New Label
            lblGammaArray(i).BorderStyle = BorderStyle.Fixed3D   'Boarder style of the label - For debugging
            lblGammaArray(i).Width = 40    'dynamic
            lblGammaArray(i).Height = 20
            lblGammaArray(i).Anchor = AnchorStyles.Left
            lblGammaArray(i).Text = i.ToString("X") & ""

            lblGammaArray(i).Top = yvar
            lblGammaArray(i).Left = j
            yvar = yvar + lblGammaArray(i).Height
            PanelGamma.Controls.Add(lblGammaArray(i))
            Application.DoEvents()
        Next

        'Red Array
        j = 50  'dynamic
        yvar = 8

        ReDim txtRedGammaArray(lblCount)
        For i = 0 To lblCount
            txtRedGammaArray(i) = New TextBox
            txtRedGammaArray(i).Width = 35
            txtRedGammaArray(i).Height = 24
            txtRedGammaArray(i).Text = "00"
            txtRedGammaArray(i).Top = yvar
            txtRedGammaArray(i).Left = j
            yvar = yvar + txtRedGammaArray(i).Height
            PanelGamma.Controls.Add(txtRedGammaArray(i))
            Application.DoEvents()
        Next

        'Green Array
        j = 110  'dynamic
        yvar = 8
        ReDim txtGreenGammaArray(lblCount)
        For i = 0 To lblCount
            txtGreenGammaArray(i) = New TextBox
            txtGreenGammaArray(i).Width = 35
            txtGreenGammaArray(i).Height = 24
            txtGreenGammaArray(i).Text = "00"
            txtGreenGammaArray(i).Top = yvar
            txtGreenGammaArray(i).Left = j
            yvar = yvar + txtGreenGammaArray(i).Height
            PanelGamma.Controls.Add(txtGreenGammaArray(i))
            Application.DoEvents()
        Next

        'Blue Array
        j = 170  'dynamic
        yvar = 8
        ReDim txtBlueGammaArray(lblCount)
        For i = 0 To lblCount
            txtBlueGammaArray(i) = New TextBox
            txtBlueGammaArray(i).Width = 35
            txtBlueGammaArray(i).Height = 24
            txtBlueGammaArray(i).Text = "00"
            txtBlueGammaArray(i).Top = yvar
            txtBlueGammaArray(i).Left = j
            yvar = yvar + txtBlueGammaArray(i).Height
            PanelGamma.Controls.Add(txtBlueGammaArray(i))
            Application.DoEvents()
        Next

    End Sub

    Private Sub SetupVGNRegistersControls()
        Dim lblCount, i, j As Integer
        Dim yvar As Integer

        ' ReDim with 8 gives slots 0 to 8, but both loops run to lblCount-1, so only indices 0 to
        ' 7 get controls and slot 8 stays Nothing.
        lblCount = 8   'Total number of Rx registers
        j = 0
        yvar = 8
        ReDim lblVGNArray(lblCount)
        For i = 0 To lblCount - 1

            lblVGNArray(i) = New Label
            lblVGNArray(i).BorderStyle = BorderStyle.Fixed3D   'Boarder style of the label - For debugging
            lblVGNArray(i).Width = 60    'dynamic
            lblVGNArray(i).Height = 20
            If i < 16 Then
                lblVGNArray(i).Text = "0" & i.ToString("X") & "h: "
            Else
                lblVGNArray(i).Text = i.ToString("X") & "h: "
            End If

            If yvar > 420 Then
                yvar = 8
                j = j + lblVGNArray(i).Width + 30
            End If
            lblVGNArray(i).Top = yvar
            lblVGNArray(i).Left = j
            yvar = yvar + lblVGNArray(i).Height
            PanelVGN.Controls.Add(lblVGNArray(i))
            Application.DoEvents()
        Next

        'Setup the register data text box
        j = 65  'dynamic
        yvar = 8
        ReDim txtBoxVGNArray(lblCount)
        For i = 0 To lblCount - 1
            txtBoxVGNArray(i) = New TextBox
            txtBoxVGNArray(i).Width = 55    'dynamic
            txtBoxVGNArray(i).Height = 24
            txtBoxVGNArray(i).Text = "00"

            If yvar > 420 Then
                yvar = 8
                j = j + txtBoxVGNArray(i).Width + 65
            End If
            txtBoxVGNArray(i).Top = yvar
            txtBoxVGNArray(i).Left = j
            yvar = yvar + txtBoxVGNArray(i).Height
            PanelVGN.Controls.Add(txtBoxVGNArray(i))
            Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' Reads the eight VGN registers. For each index it writes that index to register 0xF, waits
    ''' 100 ms, then calls ReadVGNRegister. The sleeps run on the UI thread, so the form only
    ''' updates through the DoEvents calls.
    ''' </summary>
    Private Sub btnVGNRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVGNRead.Click
        Dim sVrsp As String
        Dim i As Integer

        If Not IsProductSelected() Then
            Exit Sub
        End If

        DisableBtns()

        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If

        txtBoxVGNArray(0).Text = "0"

        ' Writes 0 to register 0xF once before the loop, which then writes 0 again when i is 0.
        sVrsp = WriteRegister(&HF, 0)    'Write controlport with VGN=0
        For i = 0 To 7
            'Write Register 0xF to initiate transation from VGN RAM to VGN register
            sVrsp = WriteRegister(&HF, i)
            Thread.Sleep(100)
            Application.DoEvents()

            ' Index 0 is read twice, 100 ms apart, and only the second reply is shown.
            If i = 0 Then
                'reading the register in VGN SPACE
                'Read Register from VGN register
                sVrsp = ReadVGNRegister(i)
                Thread.Sleep(100)
            End If

            'reading the register in VGN SPACE
            'Read Register from VGN register
            sVrsp = ReadVGNRegister(i)

            ' Val keeps only the leading numeric part of the reply, so a non-numeric reply shows
            ' as 0.
            txtBoxVGNArray(i).Text = Val(sVrsp)
            Thread.Sleep(1)
            Application.DoEvents()

        Next

        EnableBtns()

    End Sub

    ''' <summary>
    ''' Tries device values 0 to 255 and logs every reply other than "FF". An empty string from a
    ''' busy ReadI2C, or a timeout result, is logged as well.
    ''' </summary>
    Private Sub TestI2Cbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestI2Cbtn.Click
        Dim s As String
        Dim i As Integer

        For i = 0 To 255
            s = ReadI2C(i)
            If s <> "FF" Then
                txtSoftMesg.Text = txtSoftMesg.Text + "I: " & i & " = " & s & vbCrLf
                Thread.Sleep(20)
            End If
        Next
        txtSoftMesg.Text = txtSoftMesg.Text + "Done!!" & vbCrLf
    End Sub

    ''' <summary>
    ''' Sends one 9-byte frame: 43h, 39h, the device byte, four zero bytes, then 0Ah and 0Dh. The
    ''' tenth array slot is never sent. The reply is then read from RxString.
    ''' </summary>
    Private Function ReadI2C(ByVal dev As Integer) As String
        Dim SerialCmd(9) As Byte
        Dim RegValue As String

        If SerialTransmissionFlag = True Then
            Return ""
        End If

        'reset flag: SerialTransmissionFlag =  ,with error out.
        If SerialPort1.IsOpen = False Then
            SerialPort1.Open()
        End If
        ' Set only after the port is open. From here until the flag is cleared below, other calls
        ' to ReadI2C return "" at once.
        SerialTransmissionFlag = True   'No Serial transmission wile this processing is on-going

        ExpectedByteCount = 7
        ' Cleared before the write so that an early reply is not mixed with earlier text.
        RxString = ""

        'Enterequire both a register index and a value to do the write
        '(this is for registers that have more than one value: LUT's rarely)
        SerialCmd(0) = &H43  'Start Data
        SerialCmd(1) = &H39  'Start Data
        ' dev goes into a Byte, so it must be between 0 and 255. The only caller here keeps it in
        ' that range.
        SerialCmd(2) = dev  'Device

        SerialCmd(3) = 0  'Register Value
        SerialCmd(4) = 0  '
        SerialCmd(5) = 0  '
        SerialCmd(6) = 0  'Register Value

        SerialCmd(7) = &HA
        SerialCmd(8) = &HD  'Termination Character used for <CR><LF>

        'We might need to check the validity of the data entered in the txtbox first
        SerialPort1.Write(SerialCmd, 0, 9)

        Application.DoEvents()

        '---------------------------------------------------------------------
        'Delay for serial receive to complete
        _100msCounter = 0
        ' Waits for the 0A 0D terminator in RxString, which holds hex pairs separated by spaces.
        ' This method only zeroes _100msCounter, so the timeout depends on it being increased
        ' somewhere else. Substring(6,2) then takes the third byte of the reply: in "43 39 5A ..."
        ' it returns "5A".
        Do While Not RxString.Contains("0A 0D")
            Application.DoEvents()
            If _100msCounter > 20 Then 'Delays 2 seconds or until we exit Do loop
                Return CheckSerialResponseTime()
            End If
        Loop

        '---------------------------------------------------------------------

        RegValue = RxString.Substring(6, 2) 'Register content

        ' Cleared only on the success path. The timeout return above leaves the flag as it is.
        SerialTransmissionFlag = False

        Return RegValue

    End Function

    ''' <summary>
    ''' Calls Check4VSYNC 16 times, 100 ms apart, and passes each returned byte into the next call.
    ''' The warning shows only if the value after the last call, about 1.6 s later, is 0.
    ''' </summary>
    Private Sub CheckVideoBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckVideoBtn.Click
        Dim videoIn As Byte, i As Integer

        videoIn = 0
        For i = 0 To 15
            videoIn = Check4VSYNC(videoIn)
            Thread.Sleep(100)
            Application.DoEvents()
        Next

        If videoIn = 0 Then
            MsgBox("NO VIDEO CONNECTED. PLEASE CHECK THE VIDEO CABLE.", MsgBoxStyle.Critical, "ERROR")
        End If
    End Sub

End Class
