' Partial Windows Form class that declares the window's controls and the shared state its
' serial-device code works on. The controls include a serial port, a timer, a tab control with
' register, gamma, FPGA and EEPROM panels, and buttons and text boxes. Label and text box arrays
' are left unallocated so the register panels can be filled in at run time. A receive buffer, an
' expected-byte counter and several flags track serial traffic. A public byte buffer with start
' and end markers is shared across the tabs. The constructor builds the controls through
' InitializeComponent, and Dispose releases the designer container before the base form cleans up.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents, so any handler written with a Handles clause on SerialPort1 attaches to
    ''' whatever port object this field holds; assigning a new port object moves those handlers to
    ''' it.
    ''' </summary>
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents gbx8 As System.Windows.Forms.GroupBox
    Friend WithEvents gbx7 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gbx1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnProdXGA As System.Windows.Forms.Button
    Friend WithEvents btnProdWUXGA As System.Windows.Forms.Button
    Friend WithEvents btnProdSXGA As System.Windows.Forms.Button
    Friend WithEvents btnProd3D As System.Windows.Forms.Button
    Friend WithEvents btnProdVGA As System.Windows.Forms.Button
    Friend WithEvents btnProdRev2 As System.Windows.Forms.Button
    Friend WithEvents gbx2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNumSerial As System.Windows.Forms.TextBox
    Friend WithEvents txtNumWafer As System.Windows.Forms.TextBox
    Friend WithEvents txtNumLot As System.Windows.Forms.TextBox
    Friend WithEvents btnReadEEPROM As System.Windows.Forms.Button
    Friend WithEvents gbx3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblScrll1 As System.Windows.Forms.Label
    Friend WithEvents tabRegisters As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly but blocks the form while it runs.
    ''' </summary>
    Friend WithEvents tmr100ms As System.Windows.Forms.Timer
    Friend WithEvents txtCurrentBaudRate As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrentComPort As System.Windows.Forms.TextBox
    Friend WithEvents PanelRegisters As System.Windows.Forms.Panel
    Friend WithEvents btnWriteRegisters As System.Windows.Forms.Button
    Friend WithEvents btnReadRegisters As System.Windows.Forms.Button
    Friend WithEvents btnReadBRT As System.Windows.Forms.Button
    Friend WithEvents lblScrl2 As System.Windows.Forms.Label
    Friend WithEvents txtBRT2 As System.Windows.Forms.TextBox
    Friend WithEvents txtBRT1 As System.Windows.Forms.TextBox
    Friend WithEvents gbx9 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSoftMesg As System.Windows.Forms.TextBox
    Friend WithEvents gbx0 As System.Windows.Forms.GroupBox
    Friend WithEvents fldrDBdlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmbNumWafer As System.Windows.Forms.ComboBox
    Friend WithEvents btnProdSXGA096 As System.Windows.Forms.Button
    Friend WithEvents btnProdDSVGA As System.Windows.Forms.Button
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents btnWriteFile As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbPort As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnSetSystemGamma As System.Windows.Forms.Button
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents txtSystemGamma As System.Windows.Forms.TextBox
    Friend WithEvents btnUpdateLUT As System.Windows.Forms.Button
    Friend WithEvents btnRedGammaWrite As System.Windows.Forms.Button
    Friend WithEvents btnRedGammaRead As System.Windows.Forms.Button
    Friend WithEvents btnFPGAWrite As System.Windows.Forms.Button
    Friend WithEvents btnFPGARead As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PanelGamma As System.Windows.Forms.Panel
    Friend WithEvents PanelFPGA As System.Windows.Forms.Panel
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Program As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgramFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Msgs As System.Windows.Forms.TextBox
    Friend WithEvents btnEEPROMWrite As System.Windows.Forms.Button
    Friend WithEvents TempCalibration As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmdReadBtn As System.Windows.Forms.Button
    Friend WithEvents txtCurrentTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtCalibrationTemperature As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CalibrateBtn As System.Windows.Forms.Button
    Friend WithEvents A2Ddata As System.Windows.Forms.TextBox
    Friend WithEvents A2DReadbtn As System.Windows.Forms.Button
    Friend WithEvents LoadDefaultGamma As System.Windows.Forms.Button
    Friend WithEvents scrlBRT2 As System.Windows.Forms.HScrollBar
    Friend WithEvents scrlBRT1 As System.Windows.Forms.HScrollBar
    Friend WithEvents txtFWversion As System.Windows.Forms.TextBox
    Friend WithEvents ReadFW As System.Windows.Forms.Button
    Friend WithEvents GTestBtn As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rtbRxHex As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbReceived As System.Windows.Forms.RichTextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnVGNRead As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents PanelVGN As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents CheckVideoBtn As System.Windows.Forms.Button
    Friend WithEvents TestI2Cbtn As System.Windows.Forms.Button
    Friend WithEvents EepromTab As System.Windows.Forms.TabPage
    Friend WithEvents btnBlueGammaWrite As System.Windows.Forms.Button
    Friend WithEvents btnBlueGammaRead As System.Windows.Forms.Button
    Friend WithEvents btnGreenGammaWrite As System.Windows.Forms.Button
    Friend WithEvents btnGreenGammaRead As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents btnReadALL As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents OriginBox As System.Windows.Forms.TextBox
    Friend WithEvents SlopeBox As System.Windows.Forms.TextBox

#Region "Variable Declarations"
    'declare port receive array
    Dim myPort As Array
    Dim txs As String

    ''' <summary>
    ''' None of these control arrays has a size, so each stays Nothing until it is allocated with
    ''' ReDim or assigned an array; indexing one earlier throws NullReferenceException. Label and
    ''' text box arrays of the same kind are meant to be indexed in step, one label per text box.
    ''' </summary>
    Dim lblArray() As System.Windows.Forms.Label
    Dim lblFPGAArray() As System.Windows.Forms.Label
    Dim lblGammaArray() As System.Windows.Forms.Label
    Dim lblVGNArray() As System.Windows.Forms.Label
    Dim EElblArray() As System.Windows.Forms.Label
    Dim txtBoxArray() As System.Windows.Forms.TextBox
    Dim txtBoxFPGAArray() As System.Windows.Forms.TextBox
    Dim txtRedGammaArray() As System.Windows.Forms.TextBox
    Dim txtGreenGammaArray() As System.Windows.Forms.TextBox
    Dim txtBlueGammaArray() As System.Windows.Forms.TextBox
    Dim txtBoxVGNArray() As System.Windows.Forms.TextBox
    Dim EEtxtBoxArray() As System.Windows.Forms.TextBox

    ''' <summary>
    ''' VB array bounds are inclusive, so RxArray holds seven bytes at indexes 0 through 6.
    ''' </summary>
    Dim RxArray(6) As Byte
    Dim RxString As String

    'this counter tracks the number of bytes expected in order to re-assemble text messages off the serial port
    Dim ExpectedByteCount As Integer
    'what is current device?
    Dim DUT As String 'four possible DUTs are L02, L15, XG15(1024 x 768) or WX15
    Dim RegistersCount As Integer
    ''' <summary>
    ''' These Boolean fields all start as False by default; the explicit False on LotCheckFlag gives
    ''' the same starting value as the others.
    ''' </summary>
    Dim OKtoChangeMon As Boolean
    Dim SerialTransmissionFlag As Boolean
    Dim ScanDirection As Integer
    Dim FlagFailCodeEntered As Boolean
    Dim LotCheckFlag As Boolean = False
    ''' <summary>
    ''' Boolean, so it can only record one of two address choices, not an actual bus address.
    ''' </summary>
    Dim I2cAddress As Boolean
    Dim selectedDev As String
    Dim lastcolor As Boolean

    Dim DeviceSerialMode As String = "I" 'setup global I (I2C) or S (SPI) variable for PCA type
    Dim defaultFailcode As String = " "

#End Region

    '***************************************************************************************************************
    '* Global FOR NEW LOW PIN DEVICE, Declare the following which will be shared amongst the tabs
    '***************************************************************************************************************
    Public mem(&H20000) As Byte
    ''' <summary>
    ''' The shared mem buffer declared just above has upper bound &amp;H20000, so it holds 131073
    ''' bytes at indexes 0 through 131072. Any range kept in MEM_START and MEM_END must stay inside
    ''' those indexes, or element access throws IndexOutOfRangeException. These are Long while array
    ''' indexes are Integer, so values used as indexes must also fit in Integer.
    ''' </summary>
    Dim MEM_START As Long
    Dim MEM_END As Long
    ''' <summary>
    ''' Private and starting at 0; because it is an Integer, a counter bumped on every tick would
    ''' take far longer than any session to overflow.
    ''' </summary>
    Private _100msCounter As Integer
    ''' <summary>
    ''' Starts False; as a plain field with no locking, it only coordinates code running on one
    ''' thread.
    ''' </summary>
    Dim AccessingSerialPort As Boolean


    ''' <summary>
    ''' The ANSI entry point writes into the string passed ByVal, so the caller must pass a string
    ''' already filled to the buffer length, with nsize set to that length. On return, nsize holds
    ''' the count of characters written including the terminating null, and a zero result means
    ''' failure.
    ''' </summary>
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nsize As Integer) As Integer

    ''' <summary>
    ''' InitializeComponent creates and lays out every control field above, so any code that reads
    ''' or wires those fields has to run after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form is disposed even if disposing the container
        ' throws.
        Try
            ' The container is disposed only on an explicit Dispose, not from the finalizer path
            ' where disposing is False. The container can also be Nothing when the designer added
            ' no components that need it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Passing disposing through lets the base Form apply the same
            ' explicit-versus-finalizer distinction to its own handles.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
