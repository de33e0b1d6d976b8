Imports DSVGA_SW

''' <summary>The rules that the jobs rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub Hex2DecTakesOneUpperCaseByteAndGives999ForAnythingElse()
        ' Hex2Dec accepts only one or two upper-case hex digits: lower case, a non-hex character,
        ' empty input and three digits all give 999, so callers must check for 999.
        Assert.Equal(127, Hex2Dec("7F"))
        Assert.Equal(10, Hex2Dec("A"))
        Assert.Equal(999, Hex2Dec("ff"))
        Assert.Equal(999, Hex2Dec("1g"))
        Assert.Equal(999, Hex2Dec(""))
        Assert.Equal(999, Hex2Dec("100"))
    End Sub

    <Fact>
    Public Sub LoadHexFileStoresDataRecordsUpToTheEndRecordAndRejectsOtherLines()
        Dim hex = IO.Path.Combine(IO.Path.GetTempPath(), "dsvga-rules-test.hex")
        Try
            Harness.Run(
                Sub(h)
                    ' Intel HEX records: four data bytes at &H0100, then the end record (type 01).
                    ' The record after it must not be stored.
                    IO.File.WriteAllLines(hex, {":0401000011223344AA", ":00000001FF", ":0102000055A8"})
                    h.Form.LoadHexFile(hex)
                    ' The byte just past the data and the address of the ignored record both read
                    ' &HFF, which is what unwritten memory holds here.
                    Assert.Equal(New Byte() {&H11, &H22, &H33, &H44, &HFF}, h.Form.mem.Skip(&H100).Take(5))
                    Assert.Equal(&HFF, h.Form.mem(&H200))
                    Assert.Empty(h.Messages)

                    ' A type 04 record sets the upper address word to 0001, so the following
                    ' record's offset 0 lands at &H10000.
                    IO.File.WriteAllLines(hex, {":020000040001F9", ":0100000055AA", ":00000001FF"})
                    h.Form.LoadHexFile(hex)
                    Assert.Equal(&H55, h.Form.mem(&H10000))
                    ' The earlier load's byte at &H100 is gone, so each load starts from cleared
                    ' memory.
                    Assert.Equal(&HFF, h.Form.mem(&H100))

                    ' A line without the leading colon stops the load with an error, but records
                    ' read before it stay in memory.
                    IO.File.WriteAllLines(hex, {":0401000011223344AA", "0102000055A8"})
                    h.Form.LoadHexFile(hex)
                    Assert.Equal(&H44, h.Form.mem(&H103))
                    Assert.Contains(h.Messages, Function(m) m.Contains("Error loading hex file"))
                End Sub, choosePort:=False)
        Finally
            IO.File.Delete(hex)
        End Try
    End Sub

    <Fact>
    Public Sub NoJobRunsWithoutAProduct()
        Harness.Run(
            Sub(h)
                ' With no product chosen, the read is refused before any register box changes.
                h.SetField("DUT", "")
                Dim boxes = h.Boxes("txtBoxArray")
                boxes(1).Text = "XX"
                h.Click(h.Form.btnReadRegisters)
                Assert.Equal("XX", boxes(1).Text)
                Assert.Contains(h.Messages, Function(m) m.Contains("Select Product to be Tested."))
            End Sub)
    End Sub

    <Fact>
    Public Sub SystemGammaOutsideQuarterToTwoAndAHalfIsNotSent()
        Harness.Run(
            Sub(h)
                h.Form.txtSystemGamma.Text = "1.5"
                h.Click(h.Form.btnSetSystemGamma)
                ' 1.5 lies inside the accepted range and is sent. 2.6 lies outside it, so it is
                ' never transmitted and the transmit flag stays false.
                h.Form.txtSystemGamma.Text = "2.6"
                h.Click(h.Form.btnSetSystemGamma)
                Assert.True(h.Form.btnRedGammaRead.Enabled)
                Assert.False(h.Field(Of Boolean)("SerialTransmissionFlag"))
                h.Click(h.Form.btnRedGammaRead)
                ' Reading back gives 1.5, the last value that was actually sent.
                Assert.Equal("1.5", h.Form.txtSystemGamma.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProductTablesGiveNamesThenValuesAndNamesClearValues()
        SetDefaultRegistersNames("SXGA096")
        Assert.Equal("RESRV", DefaultRegNames(61))
        Assert.Equal("DISM_BN", DefaultRegNames(63))
        Assert.Equal("NA", DefaultRegs(0))

        SetDefaultRegisterValues("XGA")
        Assert.Equal("07", DefaultRegs(1))
        ' Loading the names table resets every value to "NA", so the values loaded just before it
        ' are lost.
        SetDefaultRegistersNames("XGA")
        Assert.Equal("CSCC0", DefaultRegNames(&H2B))
        Assert.Equal("NA", DefaultRegs(1))

        SetDefaultRegisterValues("unknown")
        Assert.Equal("NA", DefaultRegs(59))
    End Sub

    <Fact>
    Public Sub OpenFileWithoutASavedFileLoadsTheProductDefaults()
        Harness.Run(
            Sub(h)
                Dim boxes = h.Boxes("txtBoxArray")
                boxes(2).Text = "77"
                h.Click(h.Form.btnOpenFile)
                ' With no saved file, the product's default values replace the box contents.
                Assert.Equal("40", boxes(2).Text)
                Assert.Contains(h.Messages, Function(m) m.Contains("Defaults file does not exist"))
            End Sub)
    End Sub
End Class
