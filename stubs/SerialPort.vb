' Stand-in for System.IO.Ports.SerialPort, compiled into the program off Windows only (see
' src/SerialIO.vbproj). Mono's SerialPort can't be used for these jobs: its Open fails on a
' pseudo-terminal ("Inappropriate ioctl for device"), its ReceivedBytesThreshold setter throws
' NotImplementedException, and it never raises DataReceived. This class, declared in the same
' namespace, takes its place for the members that the program calls, and does the real work on
' the device file named by PortName, such as the pseudo-terminal that stubs/device makes. Line
' settings (baud rate, parity, handshake...) are kept but not applied to the device.

Namespace Global.System.IO.Ports

    Public Class SerialPort
        Inherits ComponentModel.Component

        ' The port open on each device file. A reader thread blocked in Read is not woken when
        ' its port is closed and still takes the next chunk that arrives, so each reader hands
        ' what it reads to whichever port is open on its device now.
        Private Shared ReadOnly colOpenPorts As New Collections.Generic.Dictionary(Of String, SerialPort)
        ' One lock for each device file: its readers take turns, so its chunks are handed on in
        ' the order they were read.
        Private Shared ReadOnly colReadLocks As New Collections.Generic.Dictionary(Of String, Object)

        Private strPortName As String = "COM1"
        Private stmRead As IO.FileStream
        Private stmWrite As IO.FileStream
        Private ReadOnly queReceived As New Collections.Generic.Queue(Of Byte)

        Public Event DataReceived As SerialDataReceivedEventHandler

        Public Property BaudRate As Integer = 9600
        Public Property Handshake As Handshake = Handshake.None
        Public Property RtsEnable As Boolean
        Public Property DtrEnable As Boolean
        Public Property Parity As Parity = Parity.None
        Public Property DataBits As Integer = 8
        Public Property StopBits As StopBits = StopBits.One
        Public Property ReceivedBytesThreshold As Integer = 1

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property PortName As String
            Get
                Return strPortName
            End Get
            Set(value As String)
                If IsOpen Then Throw New InvalidOperationException("The PortName cannot be set while the port is open.")
                strPortName = value
            End Set
        End Property

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return stmWrite IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property BytesToRead As Integer
            Get
                CheckOpen()
                SyncLock queReceived
                    Return queReceived.Count
                End SyncLock
            End Get
        End Property

        Public Shared Function GetPortNames() As String()
            Return IO.Directory.GetFiles("/dev", "ttyUSB*").Concat(IO.Directory.GetFiles("/dev", "ttyACM*")).ToArray()
        End Function

        Public Sub Open()
            If IsOpen Then Throw New InvalidOperationException("The port is already open.")
            ' A missing device throws FileNotFoundException, an IOException, as the framework does.
            stmRead = New IO.FileStream(strPortName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
            stmWrite = New IO.FileStream(strPortName, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
            Dim objReadLock As Object
            SyncLock colOpenPorts
                colOpenPorts(strPortName) = Me
                If Not colReadLocks.TryGetValue(strPortName, objReadLock) Then
                    objReadLock = New Object
                    colReadLocks(strPortName) = objReadLock
                End If
            End SyncLock
            Dim strDevice As String = strPortName
            Dim stmDevice As IO.FileStream = stmRead
            Dim thdReader As New Threading.Thread(Sub() ReadDevice(strDevice, stmDevice, objReadLock))
            thdReader.IsBackground = True
            thdReader.Start()
        End Sub

        Public Sub Close()
            If Not IsOpen Then Return
            SyncLock colOpenPorts
                If colOpenPorts.ContainsKey(strPortName) AndAlso colOpenPorts(strPortName) Is Me Then colOpenPorts.Remove(strPortName)
            End SyncLock
            ' The read stream is closed by its reader (see ReadDevice).
            stmWrite.Dispose()
            stmRead = Nothing
            stmWrite = Nothing
            SyncLock queReceived
                queReceived.Clear()
            End SyncLock
        End Sub

        Public Function ReadByte() As Integer
            CheckOpen()
            SyncLock queReceived
                Return queReceived.Dequeue()
            End SyncLock
        End Function

        Public Sub Write(ByVal strData As String)
            CheckOpen()
            Dim btData() As Byte = Global.System.Text.Encoding.ASCII.GetBytes(strData)
            stmWrite.Write(btData, 0, btData.Length)
            stmWrite.Flush()
        End Sub

        Private Sub CheckOpen()
            If Not IsOpen Then Throw New InvalidOperationException("The port is closed.")
        End Sub

        ' Queues the bytes and raises DataReceived; its args are Nothing, as the handler doesn't read them.
        Private Sub Receive(ByVal btData() As Byte, ByVal intCount As Integer)
            SyncLock queReceived
                For intIndex As Integer = 0 To intCount - 1
                    queReceived.Enqueue(btData(intIndex))
                Next
            End SyncLock
            RaiseEvent DataReceived(Me, Nothing)
        End Sub

        ' Runs on its own thread from Open until its port is closed and one more read returns, then
        ' closes its stream. Closed by Close while Read waits, the stream's file handle could be
        ' given to the next device opened, and this reader would take that device's data.
        Private Sub ReadDevice(ByVal strDevice As String, ByVal stmDevice As IO.FileStream, ByVal objReadLock As Object)
            Dim btBuffer(4095) As Byte
            Dim intCount As Integer
            Dim oPort As SerialPort = Nothing
            Try
                Do While stmRead Is stmDevice
                    SyncLock objReadLock
                        intCount = stmDevice.Read(btBuffer, 0, btBuffer.Length)
                        If intCount <= 0 Then Exit Do
                        SyncLock colOpenPorts
                            colOpenPorts.TryGetValue(strDevice, oPort)
                        End SyncLock
                        If oPort IsNot Nothing Then oPort.Receive(btBuffer, intCount)
                    End SyncLock
                Loop
            Catch ex As Exception
                ' The device went away: this reader ends.
            End Try
            stmDevice.Dispose()
        End Sub

    End Class

End Namespace
