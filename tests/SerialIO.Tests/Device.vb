''' <summary>
''' Starts stubs/device on a port of its own for the tests, keeps what the program sends to the
''' device's side, and writes to that side what the program is to receive.
''' </summary>
Public Class Device
    Implements IDisposable

    Public Const PORT As String = "/dev/ttyUSB99"

    Private ReadOnly oDevice As Process
    Private ReadOnly stmWrite As IO.FileStream
    Private ReadOnly sbReceived As New Text.StringBuilder

    Public Sub New()
        oDevice = Start(PORT)
        Dim stmRead As New IO.FileStream(EndOf(PORT), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        stmWrite = New IO.FileStream(EndOf(PORT), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Dim thdReader As New Threading.Thread(
            Sub()
                Dim btBuffer(4095) As Byte
                Try
                    Do
                        Dim intCount As Integer = stmRead.Read(btBuffer, 0, btBuffer.Length)
                        SyncLock sbReceived
                            sbReceived.Append(Text.Encoding.ASCII.GetString(btBuffer, 0, intCount))
                        End SyncLock
                    Loop
                Catch ex As IO.IOException
                    ' The device was stopped.
                End Try
            End Sub)
        thdReader.IsBackground = True
        thdReader.Start()
    End Sub

    ''' <summary>Starts stubs/device for strPort and waits for both of its ends.</summary>
    Public Shared Function Start(ByVal strPort As String) As Process
        Dim strScript As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Device).Assembly.Location), "../../../../../stubs/device")
        Dim oProcess As Process = Process.Start("bash", strScript & " " & EndOf(strPort) & " " & strPort)
        Dim dteLimit As Date = Now.AddSeconds(10)
        Do Until (IO.File.Exists(strPort) And IO.File.Exists(EndOf(strPort))) Or Now > dteLimit
            Threading.Thread.Sleep(50)
        Loop
        Return oProcess
    End Function

    ''' <summary>Stops a device as a user would, so that socat removes both of its links.</summary>
    Public Shared Sub [Stop](ByVal oProcess As Process)
        Process.Start("kill", oProcess.Id.ToString()).WaitForExit()
        oProcess.WaitForExit()
    End Sub

    Public Shared Function EndOf(ByVal strPort As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "serialio-end-" & IO.Path.GetFileName(strPort))
    End Function

    ''' <summary>Writes text on the device's side, for the program to receive.</summary>
    Public Sub Send(ByVal strText As String)
        Dim btData() As Byte = Text.Encoding.ASCII.GetBytes(strText)
        stmWrite.Write(btData, 0, btData.Length)
        stmWrite.Flush()
    End Sub

    ''' <summary>What the program has sent so far; it is then forgotten.</summary>
    Public Function Take() As String
        SyncLock sbReceived
            Take = sbReceived.ToString()
            sbReceived.Clear()
        End SyncLock
    End Function

    ''' <summary>Waits up to five seconds for the program to send strExpected, and returns what it sent.</summary>
    Public Function WaitFor(ByVal strExpected As String) As String
        Dim dteLimit As Date = Now.AddSeconds(5)
        Do
            SyncLock sbReceived
                If sbReceived.Length >= strExpected.Length Then Exit Do
            End SyncLock
            Threading.Thread.Sleep(20)
        Loop Until Now > dteLimit
        Return Take()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop](oDevice)
    End Sub
End Class
