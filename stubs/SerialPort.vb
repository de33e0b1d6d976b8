' Stand-in for System.IO.Ports.SerialPort, compiled into the program only when it is built off
' Windows (see src/DSVGASW.vbproj); on Windows the framework's port talks to the real board. Mono's
' port never raises DataReceived and cannot open a pseudo-terminal, so this class takes its place
' and carries the program's bytes to the stand-in controller board (ControllerBoard.vb), which sits
' on the one port "COM1". A reply comes in on a worker thread, with DataReceived, once request and
' reply would have crossed the line at the set BaudRate.
Imports System.ComponentModel
Imports System.Threading

Namespace Global.System.IO.Ports

    Public Class SerialPort
        Inherits Component

        Private Const BoardPort As String = "COM1"
        Private Shared ReadOnly Board As New Global.DSVGA_SW.ControllerBoard()
        Private ReadOnly Received As New List(Of Byte)
        Private _isOpen As Boolean
        ''' <summary>True while the board's cable is out: what is written reaches nothing and nothing comes back.</summary>
        Friend Shared Unplugged As Boolean

        Public Event DataReceived As SerialDataReceivedEventHandler

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property PortName As String = BoardPort
        Public Property BaudRate As Integer = 9600
        Public Property Parity As Parity = Parity.None
        Public Property StopBits As StopBits = StopBits.One
        Public Property DataBits As Integer = 8

        Public Shared Function GetPortNames() As String()
            Return {BoardPort}
        End Function

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _isOpen
            End Get
        End Property

        Public Sub Open()
            If _isOpen Then Throw New InvalidOperationException("The port is already open.")
            If PortName <> BoardPort Then Throw New IOException("The port '" & PortName & "' does not exist.")
            _isOpen = True
        End Sub

        Public Sub Close()
            _isOpen = False
            DiscardInBuffer()
        End Sub

        Public Sub Write(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
            If Not _isOpen Then Throw New InvalidOperationException("The port is closed.")
            If Unplugged Then Return
            Dim request(count - 1) As Byte
            Array.Copy(buffer, offset, request, 0, count)
            Dim reply As Byte()
            SyncLock Board
                reply = Board.Receive(request)
            End SyncLock
            If reply.Length = 0 Then Return

            ' 10 bits a byte: start, 8 data bits, stop.
            Dim delay As Integer = CInt((count + reply.Length) * 10 * 1000 / BaudRate)
            Dim line As New Thread(
                Sub()
                    Thread.Sleep(delay)
                    If Not _isOpen Then Return
                    SyncLock Received
                        Received.AddRange(reply)
                    End SyncLock
                    RaiseEvent DataReceived(Me, Nothing)
                End Sub)
            line.IsBackground = True
            line.Start()
        End Sub

        Public Sub Write(ByVal text As String)
            Dim bytes As Byte() = Global.System.Text.Encoding.ASCII.GetBytes(text)
            Write(bytes, 0, bytes.Length)
        End Sub

        Public Function Read(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
            SyncLock Received
                Dim n As Integer = Math.Min(count, Received.Count)
                Received.CopyTo(0, buffer, offset, n)
                Received.RemoveRange(0, n)
                Return n
            End SyncLock
        End Function

        Public Function ReadExisting() As String
            SyncLock Received
                Dim text As String = Global.System.Text.Encoding.ASCII.GetString(Received.ToArray())
                Received.Clear()
                Return text
            End SyncLock
        End Function

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock Received
                    Return Received.Count
                End SyncLock
            End Get
        End Property

        Public Sub DiscardInBuffer()
            SyncLock Received
                Received.Clear()
            End SyncLock
        End Sub

        ' Written bytes reach the board at once, so none wait to be sent.
        Public Sub DiscardOutBuffer()
        End Sub
    End Class
End Namespace
