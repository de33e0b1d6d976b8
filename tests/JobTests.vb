Imports DSVGA_SW

''' <summary>One test a job, through frmMain's own controls and the stand-in board behind COM1.</summary>
Public Class JobTests

    ''' <summary>
    ''' Runs without choosing a port, so the start-up messages include the prompt for one and every
    ''' job button stays disabled. The checks pin down the DSVGA register names, defaults and panel
    ''' sizes that start-up builds.
    ''' </summary>
    <Fact>
    Public Sub StartUpBuildsPanelsWithDsvgaDefaults()
        Harness.Run(
            Sub(h)
                Assert.Contains(h.StartUpMessages, Function(m) m.Contains("Defaults file does not exist"))
                Assert.Contains(h.StartUpMessages, Function(m) m.Contains("Please select a Comm Port."))
                Dim labels = h.Field(Of Label())("lblArray")
                ' Sixty-seven visible labels cover registers 00h to 42h, the last of which is
                ' checked by name.
                Assert.Equal(67, labels.Count(Function(l) l.Visible))
                Assert.Equal("42h: DIMCTL_BN", labels(66).Text)
                Assert.Equal({"00", "20", "40", "0C"}, h.Texts("txtBoxArray").Take(4))
                Assert.Equal(147, h.Texts("EEtxtBoxArray").Length)
                Assert.Equal("SLOPE(INT)", h.Field(Of Label())("EElblArray")(142).Text)
                Assert.Equal({"1", "498", "536", "556", "606", "660", "746", "847", "1023"}, h.Texts("txtBlueGammaArray"))
                Assert.Equal(8, h.Texts("txtBoxVGNArray").Length)
                Assert.Equal(11, h.Texts("txtBoxFPGAArray").Length)
                ' DSVGA is the product selected at start-up, and its button's colour marks that.
                Assert.Equal(Drawing.Color.LawnGreen, h.Form.btnProdDSVGA.BackColor)
                Assert.False(h.Form.btnReadRegisters.Enabled)
            End Sub, choosePort:=False)
    End Sub

    <Fact>
    Public Sub ChoosingThePortShowsItAndEnablesTheJobs()
        Harness.Run(
            Sub(h)
                ' Choosing the port fills in its name and baud rate but does not open it; opening
                ' is left to the jobs.
                h.Form.cmbPort.SelectedIndex = 0
                Assert.Equal("COM1", h.Form.txtCurrentComPort.Text)
                Assert.Equal("9600", h.Form.txtCurrentBaudRate.Text)
                Assert.False(h.Form.SerialPort1.IsOpen)
                Assert.True(h.Form.btnReadRegisters.Enabled)
            End Sub, choosePort:=False)
    End Sub

    <Fact>
    Public Sub EachProductLoadsItsNamesAndDefaultsInAnyOrder()
        Harness.Run(
            Sub(h)
                Dim labels = h.Field(Of Label())("lblArray")
                Dim boxes = h.Boxes("txtBoxArray")
                ' The list revisits SXGA096 and DSVGA after other products, so any names or
                ' defaults left from an earlier product would fail the checks.
                For Each product In {"SXGA096", "XGA", "DSVGA", "SXGA096", "DSVGA"}
                    h.Click(CType(h.Form.gbx1.Controls("btnProd" & product), Button))
                    Select Case product
                        Case "SXGA096"
                            Assert.Equal("3Fh: DISM_BN", labels(&H3F).Text)
                            Assert.Equal("03", boxes(1).Text)
                            Assert.Equal(69, labels.Count(Function(l) l.Visible))
                            ' Register 44h is visible only for SXGA096, the one product with 69
                            ' labels. A 'W' frame with sub-code '0' stores into the board's
                            ' registers and 'R' returns that byte, so "5A" comes back.
                            boxes(68).Text = "5A"
                            h.Click(h.Form.btnWriteRegisters)
                            boxes(68).Text = ""
                            h.Click(h.Form.btnReadRegisters)
                            Assert.Equal("5A", boxes(68).Text)
                        Case "XGA"
                            Assert.Equal("2Bh: CSCC0", labels(&H2B).Text)
                            Assert.Equal("07", boxes(1).Text)
                            Assert.Equal(61, boxes.Count(Function(b) b.Visible))
                        Case "DSVGA"
                            Assert.Equal("42h: DIMCTL_BN", labels(&H42).Text)
                            Assert.Equal("20", boxes(1).Text)
                            Assert.Equal(67, labels.Count(Function(l) l.Visible))
                    End Select
                Next
                ' A switch that throws shows up as a message box whose text contains "Exception";
                ' the harness records it.
                Assert.Empty(h.Messages.Where(Function(m) m.Contains("Exception")))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveFileThenOpenFileRestoresTheRegisters()
        Harness.Run(
            Sub(h)
                ' The saved file lands beside the executable, and Finally deletes it so later runs
                ' start without it.
                Dim file = IO.Path.Combine(Application.StartupPath, "DSVGA.txt")
                Try
                    Dim boxes = h.Boxes("txtBoxArray")
                    boxes(3).Text = "AB"
                    boxes(66).Text = "5C"
                    h.Form.txtSoftMesg.Text = "Done!!" & vbCrLf
                    h.Click(h.Form.btnWriteFile)
                    ' The harness answers the overwrite prompt with Yes, so the save goes ahead.
                    Assert.Contains(h.Messages, Function(m) m.Contains("Are you sure"))
                    Assert.True(IO.File.Exists(file))
                    boxes(3).Text = "00"
                    boxes(66).Text = "00"
                    h.Click(h.Form.btnOpenFile)
                    Assert.Equal("AB", boxes(3).Text)
                    Assert.Equal("5C", boxes(66).Text)
                Finally
                    IO.File.Delete(file)
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub WriteRegistersThenReadRegistersShowsTheValuesWritten()
        Harness.Run(
            Sub(h)
                Dim boxes = h.Boxes("txtBoxArray")
                ' Each register gets i * 3 + 1 as two hex digits (i = 1 gives "04", i = 66 gives
                ' "C7"). Registers 0 and 25 keep their current text.
                Dim written = Enumerable.Range(0, 67).Select(Function(i) If(i = 0 OrElse i = 25, boxes(i).Text, (i * 3 + 1).ToString("X2"))).ToArray()
                Harness.Fill(boxes, written)
                h.Click(h.Form.btnWriteRegisters)
                Harness.Fill(boxes, Enumerable.Repeat("", 67))
                h.Click(h.Form.btnReadRegisters)
                ' Register 25 is skipped because the board answers a read of 25 with 140 plus
                ' register 23, not the stored byte. Here register 23 holds 46h (70), so 25 reads
                ' 210.
                For i = 1 To 66
                    If i <> 25 Then Assert.Equal(written(i), boxes(i).Text)
                Next
                Assert.Empty(h.Messages)

                ' While unplugged, a write reaches nothing and no reply arrives. The read must
                ' then report the failure, re-enable its button and clear SerialTransmissionFlag.
                h.Unplugged(Sub() h.Click(h.Form.btnReadRegisters))
                Assert.Contains(h.Messages, Function(m) m.Contains("Serial communication or device Issue"))
                Assert.True(h.Form.btnReadRegisters.Enabled)
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub

    <Fact>
    Public Sub BrightnessScrollBarsWriteAndReadBrtReadsBack()
        Harness.Run(
            Sub(h)
                ' Setting Value does not raise Scroll, so OnScroll is invoked directly after each
                ' change. 50 shows as "32" and 90 as "5A" in registers 20 and 21.
                h.Form.scrlBRT1.Value = 50
                Harness.Raise(h.Form.scrlBRT1, "OnScroll", New ScrollEventArgs(ScrollEventType.SmallIncrement, 50))
                h.Form.scrlBRT2.Value = 90
                Harness.Raise(h.Form.scrlBRT2, "OnScroll", New ScrollEventArgs(ScrollEventType.SmallIncrement, 90))
                Dim boxes = h.Boxes("txtBoxArray")
                Assert.Equal("32", boxes(20).Text)
                Assert.Equal("5A", boxes(21).Text)
                ' Zeroing the bars and text first means the later values can only have come back
                ' from the board.
                h.Form.scrlBRT1.Value = 0
                h.Form.scrlBRT2.Value = 0
                h.Form.txtBRT1.Text = ""
                h.Click(h.Form.btnReadBRT)
                Assert.Equal(50, h.Form.scrlBRT1.Value)
                Assert.Equal(90, h.Form.scrlBRT2.Value)
                Assert.Equal("50", h.Form.txtBRT1.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub WriteEepromThenReadEepromShowsItBack()
        Harness.Run(
            Sub(h)
                ' The serial number needs five characters, as the short "S12" case below shows.
                h.Form.txtNumSerial.Text = "S1234"
                h.Form.txtNumLot.Text = "LOT987"
                h.Form.txtNumWafer.Text = "W042"
                Dim boxes = h.Boxes("txtBoxArray")
                boxes(5).Text = "3E"
                h.Boxes("txtRedGammaArray")(2).Text = "700"
                h.Click(h.Form.btnEEPROMWrite)

                h.Form.txtNumSerial.Text = ""
                boxes(5).Text = "00"
                h.Boxes("txtRedGammaArray")(2).Text = ""
                h.Click(h.Form.btnReadEEPROM)
                Assert.Equal("S1234", h.Form.txtNumSerial.Text)
                Assert.Equal("LOT987", h.Form.txtNumLot.Text)
                Assert.Equal("W042", h.Form.txtNumWafer.Text)
                Assert.Equal("3E", boxes(5).Text)
                Assert.Equal("700", h.Boxes("txtRedGammaArray")(2).Text)
                ' The board's EEPROM starts as FF in every byte. Slope and origin reading 0
                ' therefore means zeros were written there.
                Assert.Equal("0", h.Form.SlopeBox.Text)
                Assert.Equal("0", h.Form.OriginBox.Text)
                ' EEPROM slot 21 holds the same "3E" given to register box 5.
                Assert.Equal("3E", h.Texts("EEtxtBoxArray")(21))
                Dim msgs = h.Form.Msgs.Text
                ' The write stamps today's date at EEPROM 137 (month), 138 (day) and 140
                ' (two-digit year, e.g. 2025 gives 25).
                Assert.Contains("137 Month: " & Today.Month, msgs)
                Assert.Contains("138 Day: " & Today.Day, msgs)
                Assert.Contains("140 Year: " & Today.Year Mod 100, msgs)
                Assert.Empty(h.Messages)

                h.Form.txtNumSerial.Text = "S12"
                h.Click(h.Form.btnEEPROMWrite)
                Assert.Contains(h.Messages, Function(m) m.Contains("Serial # needs 5 characters"))
                Assert.True(h.Form.btnReadEEPROM.Enabled)
                h.Form.txtNumSerial.Text = "S1234"
                ' An unplugged write must still leave the read button usable.
                h.Unplugged(Sub() h.Click(h.Form.btnEEPROMWrite))
                Assert.True(h.Form.btnReadEEPROM.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub GammaWriteThenReadForEachColourAndLoadDefault()
        Harness.Run(
            Sub(h)
                Dim colours = {
                    (h.Boxes("txtRedGammaArray"), h.Form.btnRedGammaWrite, h.Form.btnRedGammaRead, 100),
                    (h.Boxes("txtGreenGammaArray"), h.Form.btnGreenGammaWrite, h.Form.btnGreenGammaRead, 200),
                    (h.Boxes("txtBlueGammaArray"), h.Form.btnBlueGammaWrite, h.Form.btnBlueGammaRead, 300)}
                For Each c In colours
                    ' Red gets 100, 190, ... 820, green 200 to 920 and blue 300 to 1020. The 'K'
                    ' command stores each point as two bytes (high * 256 + low), so these fit.
                    Dim points = Enumerable.Range(0, 9).Select(Function(i) CStr(c.Item4 + i * 90)).ToArray()
                    Harness.Fill(c.Item1, points)
                    h.Click(c.Item2)
                    Harness.Fill(c.Item1, Enumerable.Repeat("", 9))
                    h.Click(c.Item3)
                    Assert.Equal(points, c.Item1.Select(Function(b) b.Text))
                Next
                ' The default points put 498 at red point 1 and 1023 at blue point 8, matching the
                ' start-up blue defaults.
                h.Click(h.Form.LoadDefaultGamma)
                Assert.Equal("498", colours(0).Item1(1).Text)
                Assert.Equal("1023", colours(2).Item1(8).Text)
                ' With no reply, each red box ends up showing "FF".
                h.Unplugged(Sub() h.Click(h.Form.btnRedGammaRead))
                Assert.Equal(Enumerable.Repeat("FF", 9), colours(0).Item1.Select(Function(b) b.Text))
                Assert.True(h.Form.btnRedGammaRead.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SetSystemGammaIsReadBackByAGammaRead()
        Harness.Run(
            Sub(h)
                ' The board keeps the system gamma as one byte ('n' sets it, 's' returns it). The
                ' form's encoding of "1.8" must survive that round trip.
                h.Form.txtSystemGamma.Text = "1.8"
                h.Click(h.Form.btnSetSystemGamma)
                Assert.True(h.Form.btnSetSystemGamma.Enabled)
                h.Form.txtSystemGamma.Text = ""
                h.Click(h.Form.btnGreenGammaRead)
                ' A green gamma read also refreshes the system gamma box.
                Assert.Equal("1.8", h.Form.txtSystemGamma.Text)
                h.Unplugged(Sub() h.Click(h.Form.btnSetSystemGamma))
                Assert.True(h.Form.btnSetSystemGamma.Enabled)
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UpdateLutThenReadAllListsTheCurve()
        Harness.Run(
            Sub(h)
                Dim blue = h.Boxes("txtBlueGammaArray")
                ' Update LUT builds entry e from points k = e \ 32 and k + 1 as low + (high - low)
                ' * (e Mod 32) \ 32. Entry 16 gives 0 + 320 * 16 \ 32 = 160, and entry 255 gives
                ' 512 + 256 * 31 \ 32 = 760.
                Harness.Fill(blue, {"0", "320", "352", "384", "416", "448", "480", "512", "768"})
                h.Click(h.Form.btnBlueGammaWrite)
                h.Click(h.Form.btnUpdateLUT)
                h.Click(h.Form.btnReadALL)
                Dim lines = h.Form.txtSoftMesg.Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                ' One heading line is followed by one line for each of the 256 entries, so entry e
                ' sits at index 1 + e.
                Assert.Equal(257, lines.Length)
                Assert.Equal("1, 0", lines(1))
                Assert.Equal("1, 160", lines(1 + 16))
                Assert.Equal("1, 320", lines(1 + 32))
                Assert.Equal("1, 760", lines(1 + 255))
                h.Unplugged(Sub() h.Click(h.Form.btnUpdateLUT))
                Assert.True(h.Form.btnUpdateLUT.Enabled)
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub

    <Fact>
    Public Sub GTestStepsTheLutAddressAndReadsTheDataRegisters()
        Harness.Run(
            Sub(h)
                Dim boxes = h.Boxes("txtBoxArray")
                ' Registers 22h and 23h are set to 12h and 01h. Each GTest line then shows H = 1,
                ' L = 18 and 1 * 256 + 18 = 274.
                boxes(34).Text = "12"
                boxes(35).Text = "01"
                h.Click(h.Form.btnWriteRegisters)
                h.Click(h.Form.GTestBtn)
                Dim lines = h.Form.txtSoftMesg.Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                ' The board returns the same two bytes on every read, so all thirteen lines match.
                Assert.Equal(13, lines.Count(Function(l) l = "H= 1L= 18:::::: 274"))
                h.Click(h.Form.btnReadRegisters)
                ' Register 21h ends at 0Ch, which fits an address stepped from 0 through 12, one
                ' step for each of the thirteen lines.
                Assert.Equal("0C", boxes(&H21).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub VgnReadShowsTheEepromPairThatEachIndexPicks()
        Harness.Run(
            Sub(h)
                h.Form.txtNumSerial.Text = "V0001"
                h.Form.txtNumLot.Text = "VGNLOT"
                h.Form.txtNumWafer.Text = "W001"
                ' The EEPROM write covers addresses 85 to 100, whose values the VGN read then
                ' shows.
                h.Click(h.Form.btnEEPROMWrite)
                h.Click(h.Form.btnVGNRead)
                ' EEPROMWrite stores each address of 85 to 100 as its own number.
                Dim expected = Enumerable.Range(0, 8).Select(Function(i) CStr((85 + 2 * i) * 256 + 86 + 2 * i))
                ' Pair i is high byte 85 + 2i and low byte 86 + 2i. For i = 0 that gives 85 * 256
                ' + 86 = 21846.
                Assert.Equal(expected, h.Texts("txtBoxVGNArray"))
                h.Unplugged(Sub() h.Click(h.Form.btnVGNRead))
                ' With no replies, every VGN box falls back to "0".
                Assert.Equal(Enumerable.Repeat("0", 8), h.Texts("txtBoxVGNArray"))
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub

    <Fact>
    Public Sub FpgaWriteThenReadShowsTheValuesWritten()
        Harness.Run(
            Sub(h)
                Dim boxes = h.Boxes("txtBoxFPGAArray")
                ' FPGA registers use the board's 'H' (write) and 'G' (read) commands, which store
                ' and return one byte per address.
                Dim written = {"11", "22", "A3", "4B", "5C", "FF"}
                Harness.Fill(boxes, written)
                h.Click(h.Form.btnFPGAWrite)
                Harness.Fill(boxes, Enumerable.Repeat("", 6))
                h.Click(h.Form.btnFPGARead)
                Assert.Equal(written, boxes.Take(6).Select(Function(b) b.Text))
                Harness.Fill(boxes, Enumerable.Repeat("", 6))
                h.Unplugged(Sub() h.Click(h.Form.btnFPGARead))
                ' Unplugged FPGA reads show "FF" in each box.
                Assert.Equal(Enumerable.Repeat("FF", 6), boxes.Take(6).Select(Function(b) b.Text))
                Assert.True(h.Form.btnFPGARead.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProgramSendsAHexFileThroughTheBootloader()
        Dim hex = IO.Path.Combine(IO.Path.GetTempPath(), "dsvga-program-test.hex")
        ' The Intel HEX records put 00h to 0Fh at 0100h and eight AAh bytes at 0180h, then end the
        ' file.
        IO.File.WriteAllLines(hex, {
            ":10010000000102030405060708090A0B0C0D0E0F77",
            ":08018000AAAAAAAAAAAAAAAA27",
            ":00000001FF"})
        Try
            Harness.Run(
                Sub(h)
                    h.DialogFile = hex
                    ' DialogFile answers the open-file dialog. The bootloader then receives
                    ' 64-byte blocks, each addressed as high * 256 + low.
                    h.Click(h.Form.Program)
                    Assert.Equal(hex, h.Form.ProgramFileTextBox.Text)
                    Assert.Equal(&HAA, h.Form.mem(&H187))
                    Dim log = h.Form.Msgs.Text
                    ' The log begins with the 0180h block.
                    Assert.StartsWith("Address: 000180", log)
                    Assert.EndsWith(" Finished.", log.TrimEnd())
                    Assert.DoesNotContain("Write Failed", log)
                    Assert.Empty(h.Messages)
                    ' Board and Flash are private, so they are read through reflection.
                    Dim board = h.Form.SerialPort1.GetType().GetField("Board", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
                    Dim flash = CType(board.GetType().GetField("Flash", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(board), Byte())
                    ' 10Fh holds the last byte of the first record, and 180h to 187h hold the AAh
                    ' run. 110h and 188h stay FF, as the board's flash starts, or as the program
                    ' sent for bytes no record sets.
                    Assert.Equal(New Byte() {&HF, &HFF, &HAA, &HAA, &HFF}, {flash(&H10F), flash(&H110), flash(&H180), flash(&H187), flash(&H188)})

                    ' With no file name the harness presses Cancel, and nothing is logged.
                    h.DialogFile = Nothing
                    h.Form.Msgs.Text = ""
                    h.Click(h.Form.Program)
                    Assert.Equal("", h.Form.Msgs.Text)
                End Sub)
        Finally
            IO.File.Delete(hex)
        End Try
    End Sub

    <Fact>
    Public Sub CalibrateThenReadShowsTheCalibrationTemperature()
        Harness.Run(
            Sub(h)
                h.Form.txtCalibrationTemperature.Text = ""
                h.Click(h.Form.CalibrateBtn)
                ' An empty temperature is refused with a message and leaves the button enabled.
                Assert.Contains(h.Messages, Function(m) m.Contains("Enter the calibration temperature."))
                Assert.True(h.Form.CalibrateBtn.Enabled)
                h.Form.txtCalibrationTemperature.Text = "25"
                h.Click(h.Form.CalibrateBtn)
                Assert.Contains("Calibration Complete", h.Form.txtSoftMesg.Text)
                ' The board's sensor count is 140, and register 25 reads as that count plus
                ' register 23. Calibrating to 25 must leave a reading within a degree of it, and a
                ' later read gives the same.
                Assert.InRange(CDbl(h.Form.txtCurrentTemp.Text), 24.0, 26.0)
                h.Form.txtCurrentTemp.Text = ""
                h.Click(h.Form.cmdReadBtn)
                Assert.InRange(CDbl(h.Form.txtCurrentTemp.Text), 24.0, 26.0)
            End Sub)
    End Sub

    <Fact>
    Public Sub A2DReadShowsTheValueTheVgnIndexPicks()
        Harness.Run(
            Sub(h)
                h.Click(h.Form.btnVGNRead)
                ' The board's 'A' reply is the EEPROM pair at 85 + 2n and 86 + 2n, where n is the
                ' low three bits of register 0Fh. Matching box 7 needs n = 7, which is addresses
                ' 99 and 100.
                h.Click(h.Form.A2DReadbtn)
                Assert.Equal(h.Texts("txtBoxVGNArray")(7), h.Form.A2Ddata.Text)
                h.Unplugged(Sub() h.Click(h.Form.A2DReadbtn))
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ReadFirmwareShowsTheVersion()
        Harness.Run(
            Sub(h)
                h.Click(h.Form.ReadFW)
                ' The board reports 12h, which the form shows as "1.2".
                Assert.Equal("1.2", h.Form.txtFWversion.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub VideoInputCheckBoxesExcludeEachOtherAndReachTheBoard()
        Harness.Run(
            Sub(h)
                ' Setting Checked does not raise MouseClick, so OnMouseClick is invoked directly.
                h.Form.CheckBox2.Checked = True
                Harness.Raise(h.Form.CheckBox2, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                Assert.False(h.Form.CheckBox1.Checked)
                ' The reply echoes 'C' (43h) and the command byte '0' (30h), the video-input
                ' choice.
                Assert.StartsWith("43 30 ", h.Form.rtbReceived.Text)
                h.Form.CheckBox1.Checked = True
                Harness.Raise(h.Form.CheckBox1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                Assert.False(h.Form.CheckBox2.Checked)
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
                h.Unplugged(
                    Sub()
                        ' Unplugged clicks on either box must still clear SerialTransmissionFlag.
                        Harness.Raise(h.Form.CheckBox2, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                        Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
                        Harness.Raise(h.Form.CheckBox1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                        Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckVideoFindsTheVideoPresent()
        Harness.Run(
            Sub(h)
                h.Click(h.Form.CheckVideoBtn)
                Assert.Empty(h.Messages)
                ' "43 35" is the echoed 'C' and the video-present command '5'.
                Assert.StartsWith("43 35 ", h.Form.rtbReceived.Text)
                h.Unplugged(Sub() h.Click(h.Form.CheckVideoBtn))
                ' With no reply, the check reports that no video is connected.
                Assert.Contains(h.Messages, Function(m) m.Contains("NO VIDEO CONNECTED"))
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub

    <Fact>
    Public Sub TestI2CListsTheDevicesThatAnswer()
        Harness.Run(
            Sub(h)
                h.Click(h.Form.TestI2Cbtn)
                Dim lines = h.Form.txtSoftMesg.Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                ' Device 144 (90h) is the temperature sensor, which answers with its count 140
                ' (8Ch). The EEPROM device answers with a stored byte that may be FF, so one or
                ' two "I:" lines are allowed.
                Assert.Contains("I: 144 = 8C", lines)
                Assert.InRange(lines.Count(Function(l) l.StartsWith("I: ")), 1, 2)
                Assert.Equal("Done!!", lines.Last())
                ' Renaming the port to COM2 makes Open throw IOException. The exception must
                ' escape the click, yet SerialTransmissionFlag must end cleared.
                h.Form.SerialPort1.Close()
                h.Form.SerialPort1.PortName = "COM2"
                Assert.ThrowsAny(Of IO.IOException)(Sub() h.Click(h.Form.TestI2Cbtn))
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
            End Sub)
    End Sub
End Class
