' Stand-in for System.dll's System.IO.Ports.SerialPort, compiled into each program: under Mono
' its ReceivedBytesThreshold setter throws, DataReceived never fires and Open fails on a
' pseudo-terminal. This one opens PortName as a path in the working folder (a pty that socat
' links as COM4, with the controller stand-in behind it) and keeps only what the forms call.
Namespace Global.System.IO.Ports

    Public Class SerialPort
        Inherits Global.System.ComponentModel.Component

        Public Event DataReceived As SerialDataReceivedEventHandler

        Public Property PortName As String = "COM1"
        Public Property BaudRate As Integer = 9600
        Public Property Parity As Parity = Parity.None
        Public Property DataBits As Integer = 8
        Public Property StopBits As StopBits = StopBits.One
        Public Property ReceivedBytesThreshold As Integer = 1

        Private reader, writer As FileStream
        Private received As New List(Of Byte)
        Private opened As Boolean

        Public Sub New(container As Global.System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' The COM* names in the working folder, sorted.
        ''' </summary>
        Public Shared Function GetPortNames() As String()
            Dim names = Directory.GetFiles(".", "COM*").Select(Function(f) Path.GetFileName(f)).ToArray()
            Array.Sort(names, StringComparer.Ordinal)
            Return names
        End Function

        Public Sub Open()
            writer = New FileStream(PortName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            reader = New FileStream(PortName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            opened = True
            Dim t As New Global.System.Threading.Thread(AddressOf ReadLoop)
            t.IsBackground = True
            t.Start()
        End Sub

        ''' <summary>
        ''' Keeps what arrives and raises DataReceived on this thread while ReceivedBytesThreshold
        ''' bytes or more wait, as each read adds to them.
        ''' </summary>
        Private Sub ReadLoop()
            Dim buf(4095) As Byte
            Dim n As Integer
            Try
                Do
                    n = reader.Read(buf, 0, buf.Length)
                    If n = 0 OrElse Not opened Then Exit Do
                    SyncLock received
                        received.AddRange(buf.Take(n))
                    End SyncLock
                    If BytesToRead >= ReceivedBytesThreshold Then RaiseEvent DataReceived(Me, Nothing)
                Loop
            Catch ex As Exception When Not opened
            End Try
        End Sub

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock received
                    Return received.Count
                End SyncLock
            End Get
        End Property

        Public Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            SyncLock received
                count = Math.Min(count, received.Count)
                received.CopyTo(0, buffer, offset, count)
                received.RemoveRange(0, count)
                Return count
            End SyncLock
        End Function

        Public Sub DiscardInBuffer()
            SyncLock received
                received.Clear()
            End SyncLock
        End Sub

        Public Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            writer.Write(buffer, offset, count)
            writer.Flush()
        End Sub

        Public Sub Close()
            If Not opened Then Exit Sub
            opened = False
            writer.Close()
            reader.Close()
        End Sub

    End Class

End Namespace
