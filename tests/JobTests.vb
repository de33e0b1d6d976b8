Public Class JobTests

    <Fact>
    Public Sub StartUpBuildsPanelsWithDsvgaDefaults()
        Harness.Run(
            Sub(h)
                Assert.Contains(h.Messages, Function(m) m.Contains("Defaults file does not exist"))
                Assert.Contains(h.Messages, Function(m) m.Contains("Please select a Comm Port."))
                Dim labels = h.Field(Of Label())("lblArray")
                Assert.Equal(67, labels.Length)
                Assert.Equal("42h: DIMCTL_BN", labels(66).Text)
                Dim regs = h.Boxes("txtBoxArray")
                Assert.Equal({"00", "20", "40", "0C"}, regs.Take(4))
                Assert.Equal(147, h.Boxes("EEtxtBoxArray").Length)
                Assert.Equal("SLOPE(INT)", h.Field(Of Label())("EElblArray")(142).Text)
                Assert.Equal({"1", "498", "536", "556", "606", "660", "746", "847", "1023"}, h.Boxes("txtBlueGammaArray"))
                Assert.Equal(8, h.Boxes("txtBoxVGNArray").Count(Function(s) s IsNot Nothing))
                Assert.Equal(11, h.Boxes("txtBoxFPGAArray").Length)
                Assert.Equal(Drawing.Color.LawnGreen, h.Control(Of Button)("btnProdDSVGA").BackColor)
            End Sub)
    End Sub
End Class
