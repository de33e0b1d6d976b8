Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.gbx8 = New System.Windows.Forms.GroupBox
        Me.tabRegisters = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnWriteFile = New System.Windows.Forms.Button
        Me.btnOpenFile = New System.Windows.Forms.Button
        Me.btnWriteRegisters = New System.Windows.Forms.Button
        Me.btnReadRegisters = New System.Windows.Forms.Button
        Me.btnReadBRT = New System.Windows.Forms.Button
        Me.PanelRegisters = New System.Windows.Forms.Panel
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.btnReadALL = New System.Windows.Forms.Button
        Me.btnBlueGammaWrite = New System.Windows.Forms.Button
        Me.btnBlueGammaRead = New System.Windows.Forms.Button
        Me.btnGreenGammaWrite = New System.Windows.Forms.Button
        Me.btnGreenGammaRead = New System.Windows.Forms.Button
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.btnVGNRead = New System.Windows.Forms.Button
        Me.Label16 = New System.Windows.Forms.Label
        Me.PanelVGN = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.GTestBtn = New System.Windows.Forms.Button
        Me.LoadDefaultGamma = New System.Windows.Forms.Button
        Me.btnSetSystemGamma = New System.Windows.Forms.Button
        Me.Label32 = New System.Windows.Forms.Label
        Me.txtSystemGamma = New System.Windows.Forms.TextBox
        Me.btnUpdateLUT = New System.Windows.Forms.Button
        Me.btnRedGammaWrite = New System.Windows.Forms.Button
        Me.btnRedGammaRead = New System.Windows.Forms.Button
        Me.btnFPGAWrite = New System.Windows.Forms.Button
        Me.btnFPGARead = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.PanelGamma = New System.Windows.Forms.Panel
        Me.PanelFPGA = New System.Windows.Forms.Panel
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Msgs = New System.Windows.Forms.TextBox
        Me.ProgramFileTextBox = New System.Windows.Forms.TextBox
        Me.Program = New System.Windows.Forms.Button
        Me.EepromTab = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rtbRxHex = New System.Windows.Forms.RichTextBox
        Me.rtbReceived = New System.Windows.Forms.RichTextBox
        Me.gbx7 = New System.Windows.Forms.GroupBox
        Me.txtCurrentBaudRate = New System.Windows.Forms.TextBox
        Me.txtCurrentComPort = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.gbx1 = New System.Windows.Forms.GroupBox
        Me.btnProdDSVGA = New System.Windows.Forms.Button
        Me.btnProdSXGA096 = New System.Windows.Forms.Button
        Me.btnProdXGA = New System.Windows.Forms.Button
        Me.btnProdWUXGA = New System.Windows.Forms.Button
        Me.btnProdSXGA = New System.Windows.Forms.Button
        Me.btnProd3D = New System.Windows.Forms.Button
        Me.btnProdVGA = New System.Windows.Forms.Button
        Me.btnProdRev2 = New System.Windows.Forms.Button
        Me.gbx2 = New System.Windows.Forms.GroupBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.OriginBox = New System.Windows.Forms.TextBox
        Me.SlopeBox = New System.Windows.Forms.TextBox
        Me.btnEEPROMWrite = New System.Windows.Forms.Button
        Me.cmbNumWafer = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtNumSerial = New System.Windows.Forms.TextBox
        Me.txtNumWafer = New System.Windows.Forms.TextBox
        Me.txtNumLot = New System.Windows.Forms.TextBox
        Me.btnReadEEPROM = New System.Windows.Forms.Button
        Me.gbx3 = New System.Windows.Forms.GroupBox
        Me.txtBRT2 = New System.Windows.Forms.TextBox
        Me.txtBRT1 = New System.Windows.Forms.TextBox
        Me.lblScrl2 = New System.Windows.Forms.Label
        Me.scrlBRT2 = New System.Windows.Forms.HScrollBar
        Me.scrlBRT1 = New System.Windows.Forms.HScrollBar
        Me.lblScrll1 = New System.Windows.Forms.Label
        Me.tmr100ms = New System.Windows.Forms.Timer(Me.components)
        Me.gbx9 = New System.Windows.Forms.GroupBox
        Me.txtSoftMesg = New System.Windows.Forms.TextBox
        Me.gbx0 = New System.Windows.Forms.GroupBox
        Me.ReadFW = New System.Windows.Forms.Button
        Me.txtFWversion = New System.Windows.Forms.TextBox
        Me.fldrDBdlg = New System.Windows.Forms.FolderBrowserDialog
        Me.Label15 = New System.Windows.Forms.Label
        Me.cmbPort = New System.Windows.Forms.ComboBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TempCalibration = New System.Windows.Forms.GroupBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.cmdReadBtn = New System.Windows.Forms.Button
        Me.txtCurrentTemp = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtCalibrationTemperature = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.CalibrateBtn = New System.Windows.Forms.Button
        Me.A2Ddata = New System.Windows.Forms.TextBox
        Me.A2DReadbtn = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckVideoBtn = New System.Windows.Forms.Button
        Me.TestI2Cbtn = New System.Windows.Forms.Button
        Me.gbx8.SuspendLayout()
        Me.tabRegisters.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.PanelVGN.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.gbx7.SuspendLayout()
        Me.gbx1.SuspendLayout()
        Me.gbx2.SuspendLayout()
        Me.gbx3.SuspendLayout()
        Me.gbx9.SuspendLayout()
        Me.gbx0.SuspendLayout()
        Me.TempCalibration.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbx8
        '
        resources.ApplyResources(Me.gbx8, "gbx8")
        Me.gbx8.Controls.Add(Me.tabRegisters)
        Me.gbx8.ForeColor = System.Drawing.Color.Brown
        Me.gbx8.Name = "gbx8"
        Me.gbx8.TabStop = False
        '
        'tabRegisters
        '
        Me.tabRegisters.Controls.Add(Me.TabPage1)
        Me.tabRegisters.Controls.Add(Me.TabPage2)
        Me.tabRegisters.Controls.Add(Me.TabPage3)
        Me.tabRegisters.Controls.Add(Me.EepromTab)
        resources.ApplyResources(Me.tabRegisters, "tabRegisters")
        Me.tabRegisters.Name = "tabRegisters"
        Me.tabRegisters.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.btnWriteFile)
        Me.TabPage1.Controls.Add(Me.btnOpenFile)
        Me.TabPage1.Controls.Add(Me.btnWriteRegisters)
        Me.TabPage1.Controls.Add(Me.btnReadRegisters)
        Me.TabPage1.Controls.Add(Me.btnReadBRT)
        Me.TabPage1.Controls.Add(Me.PanelRegisters)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        '
        'btnWriteFile
        '
        resources.ApplyResources(Me.btnWriteFile, "btnWriteFile")
        Me.btnWriteFile.Name = "btnWriteFile"
        Me.btnWriteFile.UseVisualStyleBackColor = True
        '
        'btnOpenFile
        '
        resources.ApplyResources(Me.btnOpenFile, "btnOpenFile")
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'btnWriteRegisters
        '
        resources.ApplyResources(Me.btnWriteRegisters, "btnWriteRegisters")
        Me.btnWriteRegisters.Name = "btnWriteRegisters"
        Me.btnWriteRegisters.UseVisualStyleBackColor = True
        '
        'btnReadRegisters
        '
        resources.ApplyResources(Me.btnReadRegisters, "btnReadRegisters")
        Me.btnReadRegisters.Name = "btnReadRegisters"
        Me.btnReadRegisters.UseVisualStyleBackColor = True
        '
        'btnReadBRT
        '
        resources.ApplyResources(Me.btnReadBRT, "btnReadBRT")
        Me.btnReadBRT.Name = "btnReadBRT"
        Me.btnReadBRT.UseVisualStyleBackColor = True
        '
        'PanelRegisters
        '
        resources.ApplyResources(Me.PanelRegisters, "PanelRegisters")
        Me.PanelRegisters.Name = "PanelRegisters"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage2.Controls.Add(Me.btnReadALL)
        Me.TabPage2.Controls.Add(Me.btnBlueGammaWrite)
        Me.TabPage2.Controls.Add(Me.btnBlueGammaRead)
        Me.TabPage2.Controls.Add(Me.btnGreenGammaWrite)
        Me.TabPage2.Controls.Add(Me.btnGreenGammaRead)
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Controls.Add(Me.Label19)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Controls.Add(Me.Label17)
        Me.TabPage2.Controls.Add(Me.btnVGNRead)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.PanelVGN)
        Me.TabPage2.Controls.Add(Me.GTestBtn)
        Me.TabPage2.Controls.Add(Me.LoadDefaultGamma)
        Me.TabPage2.Controls.Add(Me.btnSetSystemGamma)
        Me.TabPage2.Controls.Add(Me.Label32)
        Me.TabPage2.Controls.Add(Me.txtSystemGamma)
        Me.TabPage2.Controls.Add(Me.btnUpdateLUT)
        Me.TabPage2.Controls.Add(Me.btnRedGammaWrite)
        Me.TabPage2.Controls.Add(Me.btnRedGammaRead)
        Me.TabPage2.Controls.Add(Me.btnFPGAWrite)
        Me.TabPage2.Controls.Add(Me.btnFPGARead)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.PanelGamma)
        Me.TabPage2.Controls.Add(Me.PanelFPGA)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        '
        'btnReadALL
        '
        resources.ApplyResources(Me.btnReadALL, "btnReadALL")
        Me.btnReadALL.Name = "btnReadALL"
        Me.btnReadALL.UseVisualStyleBackColor = True
        '
        'btnBlueGammaWrite
        '
        resources.ApplyResources(Me.btnBlueGammaWrite, "btnBlueGammaWrite")
        Me.btnBlueGammaWrite.Name = "btnBlueGammaWrite"
        Me.btnBlueGammaWrite.UseVisualStyleBackColor = True
        '
        'btnBlueGammaRead
        '
        resources.ApplyResources(Me.btnBlueGammaRead, "btnBlueGammaRead")
        Me.btnBlueGammaRead.Name = "btnBlueGammaRead"
        Me.btnBlueGammaRead.UseVisualStyleBackColor = True
        '
        'btnGreenGammaWrite
        '
        resources.ApplyResources(Me.btnGreenGammaWrite, "btnGreenGammaWrite")
        Me.btnGreenGammaWrite.Name = "btnGreenGammaWrite"
        Me.btnGreenGammaWrite.UseVisualStyleBackColor = True
        '
        'btnGreenGammaRead
        '
        resources.ApplyResources(Me.btnGreenGammaRead, "btnGreenGammaRead")
        Me.btnGreenGammaRead.Name = "btnGreenGammaRead"
        Me.btnGreenGammaRead.UseVisualStyleBackColor = True
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'btnVGNRead
        '
        resources.ApplyResources(Me.btnVGNRead, "btnVGNRead")
        Me.btnVGNRead.Name = "btnVGNRead"
        Me.btnVGNRead.UseVisualStyleBackColor = True
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'PanelVGN
        '
        Me.PanelVGN.Controls.Add(Me.Label13)
        Me.PanelVGN.Controls.Add(Me.Label14)
        resources.ApplyResources(Me.PanelVGN, "PanelVGN")
        Me.PanelVGN.Name = "PanelVGN"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label13.Name = "Label13"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label14.Name = "Label14"
        '
        'GTestBtn
        '
        resources.ApplyResources(Me.GTestBtn, "GTestBtn")
        Me.GTestBtn.Name = "GTestBtn"
        Me.GTestBtn.UseVisualStyleBackColor = True
        '
        'LoadDefaultGamma
        '
        resources.ApplyResources(Me.LoadDefaultGamma, "LoadDefaultGamma")
        Me.LoadDefaultGamma.Name = "LoadDefaultGamma"
        Me.LoadDefaultGamma.UseVisualStyleBackColor = True
        '
        'btnSetSystemGamma
        '
        resources.ApplyResources(Me.btnSetSystemGamma, "btnSetSystemGamma")
        Me.btnSetSystemGamma.Name = "btnSetSystemGamma"
        Me.btnSetSystemGamma.UseVisualStyleBackColor = True
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label32.Name = "Label32"
        '
        'txtSystemGamma
        '
        resources.ApplyResources(Me.txtSystemGamma, "txtSystemGamma")
        Me.txtSystemGamma.Name = "txtSystemGamma"
        '
        'btnUpdateLUT
        '
        resources.ApplyResources(Me.btnUpdateLUT, "btnUpdateLUT")
        Me.btnUpdateLUT.Name = "btnUpdateLUT"
        Me.btnUpdateLUT.UseVisualStyleBackColor = True
        '
        'btnRedGammaWrite
        '
        resources.ApplyResources(Me.btnRedGammaWrite, "btnRedGammaWrite")
        Me.btnRedGammaWrite.Name = "btnRedGammaWrite"
        Me.btnRedGammaWrite.UseVisualStyleBackColor = True
        '
        'btnRedGammaRead
        '
        resources.ApplyResources(Me.btnRedGammaRead, "btnRedGammaRead")
        Me.btnRedGammaRead.Name = "btnRedGammaRead"
        Me.btnRedGammaRead.UseVisualStyleBackColor = True
        '
        'btnFPGAWrite
        '
        resources.ApplyResources(Me.btnFPGAWrite, "btnFPGAWrite")
        Me.btnFPGAWrite.Name = "btnFPGAWrite"
        Me.btnFPGAWrite.UseVisualStyleBackColor = True
        '
        'btnFPGARead
        '
        resources.ApplyResources(Me.btnFPGARead, "btnFPGARead")
        Me.btnFPGARead.Name = "btnFPGARead"
        Me.btnFPGARead.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label7.Name = "Label7"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label9.Name = "Label9"
        '
        'PanelGamma
        '
        resources.ApplyResources(Me.PanelGamma, "PanelGamma")
        Me.PanelGamma.Name = "PanelGamma"
        '
        'PanelFPGA
        '
        resources.ApplyResources(Me.PanelFPGA, "PanelFPGA")
        Me.PanelFPGA.Name = "PanelFPGA"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Msgs)
        Me.TabPage3.Controls.Add(Me.ProgramFileTextBox)
        Me.TabPage3.Controls.Add(Me.Program)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Msgs
        '
        resources.ApplyResources(Me.Msgs, "Msgs")
        Me.Msgs.Name = "Msgs"
        '
        'ProgramFileTextBox
        '
        resources.ApplyResources(Me.ProgramFileTextBox, "ProgramFileTextBox")
        Me.ProgramFileTextBox.Name = "ProgramFileTextBox"
        '
        'Program
        '
        resources.ApplyResources(Me.Program, "Program")
        Me.Program.Name = "Program"
        Me.Program.UseVisualStyleBackColor = True
        '
        'EepromTab
        '
        resources.ApplyResources(Me.EepromTab, "EepromTab")
        Me.EepromTab.Name = "EepromTab"
        Me.EepromTab.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'rtbRxHex
        '
        resources.ApplyResources(Me.rtbRxHex, "rtbRxHex")
        Me.rtbRxHex.Name = "rtbRxHex"
        '
        'rtbReceived
        '
        resources.ApplyResources(Me.rtbReceived, "rtbReceived")
        Me.rtbReceived.Name = "rtbReceived"
        '
        'gbx7
        '
        Me.gbx7.Controls.Add(Me.txtCurrentBaudRate)
        Me.gbx7.Controls.Add(Me.txtCurrentComPort)
        Me.gbx7.Controls.Add(Me.Label2)
        Me.gbx7.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.gbx7, "gbx7")
        Me.gbx7.ForeColor = System.Drawing.Color.Brown
        Me.gbx7.Name = "gbx7"
        Me.gbx7.TabStop = False
        '
        'txtCurrentBaudRate
        '
        resources.ApplyResources(Me.txtCurrentBaudRate, "txtCurrentBaudRate")
        Me.txtCurrentBaudRate.Name = "txtCurrentBaudRate"
        '
        'txtCurrentComPort
        '
        resources.ApplyResources(Me.txtCurrentComPort, "txtCurrentComPort")
        Me.txtCurrentComPort.Name = "txtCurrentComPort"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'gbx1
        '
        Me.gbx1.Controls.Add(Me.btnProdDSVGA)
        Me.gbx1.Controls.Add(Me.btnProdSXGA096)
        Me.gbx1.Controls.Add(Me.btnProdXGA)
        Me.gbx1.Controls.Add(Me.btnProdWUXGA)
        Me.gbx1.Controls.Add(Me.btnProdSXGA)
        Me.gbx1.Controls.Add(Me.btnProd3D)
        Me.gbx1.Controls.Add(Me.btnProdVGA)
        Me.gbx1.Controls.Add(Me.btnProdRev2)
        resources.ApplyResources(Me.gbx1, "gbx1")
        Me.gbx1.ForeColor = System.Drawing.Color.Blue
        Me.gbx1.Name = "gbx1"
        Me.gbx1.TabStop = False
        '
        'btnProdDSVGA
        '
        resources.ApplyResources(Me.btnProdDSVGA, "btnProdDSVGA")
        Me.btnProdDSVGA.ForeColor = System.Drawing.Color.Black
        Me.btnProdDSVGA.Name = "btnProdDSVGA"
        Me.btnProdDSVGA.UseVisualStyleBackColor = True
        '
        'btnProdSXGA096
        '
        resources.ApplyResources(Me.btnProdSXGA096, "btnProdSXGA096")
        Me.btnProdSXGA096.ForeColor = System.Drawing.Color.Black
        Me.btnProdSXGA096.Name = "btnProdSXGA096"
        Me.btnProdSXGA096.UseVisualStyleBackColor = True
        '
        'btnProdXGA
        '
        resources.ApplyResources(Me.btnProdXGA, "btnProdXGA")
        Me.btnProdXGA.ForeColor = System.Drawing.Color.Black
        Me.btnProdXGA.Name = "btnProdXGA"
        Me.btnProdXGA.UseVisualStyleBackColor = True
        '
        'btnProdWUXGA
        '
        resources.ApplyResources(Me.btnProdWUXGA, "btnProdWUXGA")
        Me.btnProdWUXGA.ForeColor = System.Drawing.Color.Black
        Me.btnProdWUXGA.Name = "btnProdWUXGA"
        Me.btnProdWUXGA.UseVisualStyleBackColor = True
        '
        'btnProdSXGA
        '
        resources.ApplyResources(Me.btnProdSXGA, "btnProdSXGA")
        Me.btnProdSXGA.ForeColor = System.Drawing.Color.Black
        Me.btnProdSXGA.Name = "btnProdSXGA"
        Me.btnProdSXGA.UseVisualStyleBackColor = True
        '
        'btnProd3D
        '
        resources.ApplyResources(Me.btnProd3D, "btnProd3D")
        Me.btnProd3D.ForeColor = System.Drawing.Color.Black
        Me.btnProd3D.Name = "btnProd3D"
        Me.btnProd3D.UseVisualStyleBackColor = True
        '
        'btnProdVGA
        '
        resources.ApplyResources(Me.btnProdVGA, "btnProdVGA")
        Me.btnProdVGA.ForeColor = System.Drawing.Color.Black
        Me.btnProdVGA.Name = "btnProdVGA"
        Me.btnProdVGA.UseVisualStyleBackColor = True
        '
        'btnProdRev2
        '
        resources.ApplyResources(Me.btnProdRev2, "btnProdRev2")
        Me.btnProdRev2.ForeColor = System.Drawing.Color.Black
        Me.btnProdRev2.Name = "btnProdRev2"
        Me.btnProdRev2.UseVisualStyleBackColor = True
        '
        'gbx2
        '
        Me.gbx2.Controls.Add(Me.Label22)
        Me.gbx2.Controls.Add(Me.Label23)
        Me.gbx2.Controls.Add(Me.OriginBox)
        Me.gbx2.Controls.Add(Me.SlopeBox)
        Me.gbx2.Controls.Add(Me.btnEEPROMWrite)
        Me.gbx2.Controls.Add(Me.cmbNumWafer)
        Me.gbx2.Controls.Add(Me.Label5)
        Me.gbx2.Controls.Add(Me.Label4)
        Me.gbx2.Controls.Add(Me.Label3)
        Me.gbx2.Controls.Add(Me.txtNumSerial)
        Me.gbx2.Controls.Add(Me.txtNumWafer)
        Me.gbx2.Controls.Add(Me.txtNumLot)
        Me.gbx2.Controls.Add(Me.btnReadEEPROM)
        resources.ApplyResources(Me.gbx2, "gbx2")
        Me.gbx2.ForeColor = System.Drawing.Color.Blue
        Me.gbx2.Name = "gbx2"
        Me.gbx2.TabStop = False
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label22.Name = "Label22"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label23.Name = "Label23"
        '
        'OriginBox
        '
        resources.ApplyResources(Me.OriginBox, "OriginBox")
        Me.OriginBox.Name = "OriginBox"
        '
        'SlopeBox
        '
        resources.ApplyResources(Me.SlopeBox, "SlopeBox")
        Me.SlopeBox.Name = "SlopeBox"
        '
        'btnEEPROMWrite
        '
        resources.ApplyResources(Me.btnEEPROMWrite, "btnEEPROMWrite")
        Me.btnEEPROMWrite.Name = "btnEEPROMWrite"
        Me.btnEEPROMWrite.UseVisualStyleBackColor = True
        '
        'cmbNumWafer
        '
        resources.ApplyResources(Me.cmbNumWafer, "cmbNumWafer")
        Me.cmbNumWafer.FormattingEnabled = True
        Me.cmbNumWafer.Name = "cmbNumWafer"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label3.Name = "Label3"
        '
        'txtNumSerial
        '
        resources.ApplyResources(Me.txtNumSerial, "txtNumSerial")
        Me.txtNumSerial.Name = "txtNumSerial"
        '
        'txtNumWafer
        '
        resources.ApplyResources(Me.txtNumWafer, "txtNumWafer")
        Me.txtNumWafer.Name = "txtNumWafer"
        '
        'txtNumLot
        '
        resources.ApplyResources(Me.txtNumLot, "txtNumLot")
        Me.txtNumLot.Name = "txtNumLot"
        '
        'btnReadEEPROM
        '
        resources.ApplyResources(Me.btnReadEEPROM, "btnReadEEPROM")
        Me.btnReadEEPROM.ForeColor = System.Drawing.Color.Black
        Me.btnReadEEPROM.Name = "btnReadEEPROM"
        Me.btnReadEEPROM.UseVisualStyleBackColor = True
        '
        'gbx3
        '
        Me.gbx3.Controls.Add(Me.txtBRT2)
        Me.gbx3.Controls.Add(Me.txtBRT1)
        Me.gbx3.Controls.Add(Me.lblScrl2)
        Me.gbx3.Controls.Add(Me.scrlBRT2)
        Me.gbx3.Controls.Add(Me.scrlBRT1)
        Me.gbx3.Controls.Add(Me.lblScrll1)
        resources.ApplyResources(Me.gbx3, "gbx3")
        Me.gbx3.ForeColor = System.Drawing.Color.Blue
        Me.gbx3.Name = "gbx3"
        Me.gbx3.TabStop = False
        '
        'txtBRT2
        '
        resources.ApplyResources(Me.txtBRT2, "txtBRT2")
        Me.txtBRT2.Name = "txtBRT2"
        '
        'txtBRT1
        '
        resources.ApplyResources(Me.txtBRT1, "txtBRT1")
        Me.txtBRT1.Name = "txtBRT1"
        '
        'lblScrl2
        '
        resources.ApplyResources(Me.lblScrl2, "lblScrl2")
        Me.lblScrl2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblScrl2.Name = "lblScrl2"
        '
        'scrlBRT2
        '
        Me.scrlBRT2.LargeChange = 5
        resources.ApplyResources(Me.scrlBRT2, "scrlBRT2")
        Me.scrlBRT2.Maximum = 127
        Me.scrlBRT2.Name = "scrlBRT2"
        '
        'scrlBRT1
        '
        Me.scrlBRT1.LargeChange = 5
        resources.ApplyResources(Me.scrlBRT1, "scrlBRT1")
        Me.scrlBRT1.Maximum = 192
        Me.scrlBRT1.Name = "scrlBRT1"
        '
        'lblScrll1
        '
        resources.ApplyResources(Me.lblScrll1, "lblScrll1")
        Me.lblScrll1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblScrll1.Name = "lblScrll1"
        '
        'tmr100ms
        '
        Me.tmr100ms.Enabled = True
        '
        'gbx9
        '
        Me.gbx9.Controls.Add(Me.txtSoftMesg)
        resources.ApplyResources(Me.gbx9, "gbx9")
        Me.gbx9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbx9.Name = "gbx9"
        Me.gbx9.TabStop = False
        '
        'txtSoftMesg
        '
        resources.ApplyResources(Me.txtSoftMesg, "txtSoftMesg")
        Me.txtSoftMesg.Name = "txtSoftMesg"
        '
        'gbx0
        '
        Me.gbx0.Controls.Add(Me.ReadFW)
        Me.gbx0.Controls.Add(Me.txtFWversion)
        resources.ApplyResources(Me.gbx0, "gbx0")
        Me.gbx0.ForeColor = System.Drawing.Color.Blue
        Me.gbx0.Name = "gbx0"
        Me.gbx0.TabStop = False
        '
        'ReadFW
        '
        resources.ApplyResources(Me.ReadFW, "ReadFW")
        Me.ReadFW.Name = "ReadFW"
        Me.ReadFW.UseVisualStyleBackColor = True
        '
        'txtFWversion
        '
        resources.ApplyResources(Me.txtFWversion, "txtFWversion")
        Me.txtFWversion.Name = "txtFWversion"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'cmbPort
        '
        Me.cmbPort.FormattingEnabled = True
        resources.ApplyResources(Me.cmbPort, "cmbPort")
        Me.cmbPort.Name = "cmbPort"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TempCalibration
        '
        Me.TempCalibration.Controls.Add(Me.Label12)
        Me.TempCalibration.Controls.Add(Me.cmdReadBtn)
        Me.TempCalibration.Controls.Add(Me.txtCurrentTemp)
        Me.TempCalibration.Controls.Add(Me.Label11)
        Me.TempCalibration.Controls.Add(Me.Label10)
        Me.TempCalibration.Controls.Add(Me.Label8)
        Me.TempCalibration.Controls.Add(Me.txtCalibrationTemperature)
        Me.TempCalibration.Controls.Add(Me.Label6)
        Me.TempCalibration.Controls.Add(Me.CalibrateBtn)
        resources.ApplyResources(Me.TempCalibration, "TempCalibration")
        Me.TempCalibration.ForeColor = System.Drawing.Color.Blue
        Me.TempCalibration.Name = "TempCalibration"
        Me.TempCalibration.TabStop = False
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'cmdReadBtn
        '
        resources.ApplyResources(Me.cmdReadBtn, "cmdReadBtn")
        Me.cmdReadBtn.Name = "cmdReadBtn"
        Me.cmdReadBtn.UseVisualStyleBackColor = True
        '
        'txtCurrentTemp
        '
        resources.ApplyResources(Me.txtCurrentTemp, "txtCurrentTemp")
        Me.txtCurrentTemp.Name = "txtCurrentTemp"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtCalibrationTemperature
        '
        resources.ApplyResources(Me.txtCalibrationTemperature, "txtCalibrationTemperature")
        Me.txtCalibrationTemperature.Name = "txtCalibrationTemperature"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'CalibrateBtn
        '
        resources.ApplyResources(Me.CalibrateBtn, "CalibrateBtn")
        Me.CalibrateBtn.Name = "CalibrateBtn"
        Me.CalibrateBtn.UseVisualStyleBackColor = True
        '
        'A2Ddata
        '
        resources.ApplyResources(Me.A2Ddata, "A2Ddata")
        Me.A2Ddata.Name = "A2Ddata"
        '
        'A2DReadbtn
        '
        resources.ApplyResources(Me.A2DReadbtn, "A2DReadbtn")
        Me.A2DReadbtn.Name = "A2DReadbtn"
        Me.A2DReadbtn.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'CheckBox2
        '
        resources.ApplyResources(Me.CheckBox2, "CheckBox2")
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckVideoBtn
        '
        resources.ApplyResources(Me.CheckVideoBtn, "CheckVideoBtn")
        Me.CheckVideoBtn.Name = "CheckVideoBtn"
        Me.CheckVideoBtn.UseVisualStyleBackColor = True
        '
        'TestI2Cbtn
        '
        resources.ApplyResources(Me.TestI2Cbtn, "TestI2Cbtn")
        Me.TestI2Cbtn.Name = "TestI2Cbtn"
        Me.TestI2Cbtn.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TestI2Cbtn)
        Me.Controls.Add(Me.CheckVideoBtn)
        Me.Controls.Add(Me.rtbRxHex)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.rtbReceived)
        Me.Controls.Add(Me.gbx9)
        Me.Controls.Add(Me.A2Ddata)
        Me.Controls.Add(Me.A2DReadbtn)
        Me.Controls.Add(Me.TempCalibration)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.cmbPort)
        Me.Controls.Add(Me.gbx0)
        Me.Controls.Add(Me.gbx3)
        Me.Controls.Add(Me.gbx2)
        Me.Controls.Add(Me.gbx1)
        Me.Controls.Add(Me.gbx7)
        Me.Controls.Add(Me.gbx8)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmMain"
        Me.gbx8.ResumeLayout(False)
        Me.tabRegisters.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.PanelVGN.ResumeLayout(False)
        Me.PanelVGN.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.gbx7.ResumeLayout(False)
        Me.gbx7.PerformLayout()
        Me.gbx1.ResumeLayout(False)
        Me.gbx2.ResumeLayout(False)
        Me.gbx2.PerformLayout()
        Me.gbx3.ResumeLayout(False)
        Me.gbx3.PerformLayout()
        Me.gbx9.ResumeLayout(False)
        Me.gbx9.PerformLayout()
        Me.gbx0.ResumeLayout(False)
        Me.gbx0.PerformLayout()
        Me.TempCalibration.ResumeLayout(False)
        Me.TempCalibration.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
