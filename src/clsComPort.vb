' Wraps a SerialPort whose DataReceived handler appends incoming bytes to one of two string
' buffers, which callers collect through GetData. A Boolean flag selects the buffer being filled.
' Each GetData call flips the flag, returns the buffer that was filling and empties it, so later
' bytes go to the other buffer. A lock object guards the flag and both buffers between the event
' thread and callers. Open should come before Send, WriteCR or Test, and caught errors are
' prepended to strError.
Option Explicit On

Imports System.IO.Ports

Public Class clsComPort


    Private Const MODULENAME As String = "clsComPort"

    ''' <summary>
    ''' Used by ComPortAvailable and by the one-argument Open overload.
    ''' </summary>
    Private Const DEFAULT_BAUD_RATE As Integer = 19200

    Private WithEvents ComPort As New SerialPort
    ''' <summary>
    ''' False makes the receive handler append to strFalseBuffer, True to strTrueBuffer.
    ''' </summary>
    Private bolBuffer As Boolean = False
    Private strFalseBuffer As String = ""
    Private strTrueBuffer As String = ""
    Private ReadOnly objBufferLock As New Object


    ''' <summary>
    ''' Probes the port by opening and closing it at once, and any exception gives False. It reuses
    ''' the shared SerialPort, so calling it while that port is open throws on the PortName
    ''' assignment and reports False.
    ''' </summary>
    Public Function ComPortAvailable(ByVal strPortname As String) As Boolean
        Dim bolResult As Boolean = False

        Try
            With ComPort
                .PortName = strPortname
                .BaudRate = DEFAULT_BAUD_RATE
                .Open()
                .Close()
            End With
            bolResult = True
        Catch ex As System.IO.IOException
        Catch eInvalidOperation As InvalidOperationException
        Catch e As Exception
        End Try

        Return bolResult
    End Function


    Public Function Open(ByVal strPortname As String) As Boolean
        Dim bolResult As Boolean

        bolResult = Open(strPortname, DEFAULT_BAUD_RATE)

        Return bolResult
    End Function


    Public Function Open(ByVal strPortname As String, ByVal lngBaudRate As Long) As Boolean
        'Open the comport for receiving
        Dim bolResult As Boolean = False

        Try
            With ComPort
                .PortName = strPortname
                .BaudRate = lngBaudRate
                .Handshake = System.IO.Ports.Handshake.None
                .RtsEnable = True
                .DtrEnable = True
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                ' A threshold of 1 raises DataReceived as soon as any byte arrives.
                .ReceivedBytesThreshold = 1
            End With

            ' Buffers are reset before opening so text from an earlier session is not returned.
            bolBuffer = False
            strFalseBuffer = ""
            strTrueBuffer = ""
            ComPort.Open()
            bolResult = True
        Catch ex As Exception
            ' The newest message goes first, tab-separated, ahead of earlier errors.
            strError = MODULENAME & ".Open:" & vbTab & ex.Message & vbTab & strError
        End Try

        Return bolResult
    End Function


    Public Function Close() As Boolean
        'Close a con port.
        Dim bolResult As Boolean = False

        Try
            ' Returns True also when the port was never open.
            If ComPort.IsOpen Then ComPort.Close()
            bolResult = True
        Catch ex As System.IO.IOException
            strError = MODULENAME & ".Close:" & vbTab & ex.Message & vbTab & strError
        End Try

        Return bolResult
    End Function


    Public Function GetData() As String
        'Once data has been received one must pick it up with this function call.
        Dim strResult As String

        Try
            ' Set before the lock so an exception still returns an empty string.
            strResult = ""
            SyncLock objBufferLock
                ' Example: "AB" arrives while the flag is False, so strFalseBuffer is "AB".
                ' GetData sets the flag True and returns "AB". Later bytes fill strTrueBuffer
                ' until the next call returns them and flips the flag back.
                If Not bolBuffer Then
                    bolBuffer = True
                    strResult = strFalseBuffer
                    strFalseBuffer = ""
                Else
                    bolBuffer = False
                    strResult = strTrueBuffer
                    strTrueBuffer = ""
                End If
            End SyncLock
        Catch exce As Exception
            strError = MODULENAME & ".GetData:" & vbTab & exce.Message & vbTab & strError
        End Try

        Return strResult
    End Function


    Private Sub ComPort_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles ComPort.DataReceived
        'Call this event when new data is ready to be received.
        Try
            If ComPort.BytesToRead > 0 Then
                Do While ComPort.BytesToRead > 0
                    ' Each byte becomes one character through Chr.
                    Dim btRec As Byte = ComPort.ReadByte
                    ' The lock is taken per byte, so GetData can swap buffers between bytes of one
                    ' burst.
                    SyncLock objBufferLock
                        If Not bolBuffer Then
                            strFalseBuffer &= Chr(btRec)
                        Else
                            strTrueBuffer &= Chr(btRec)
                        End If
                    End SyncLock
                Loop
            End If
        Catch exce As Exception
            strError = MODULENAME & ".ComPort_DataReceived:" & vbTab & exce.Message & vbTab & strError
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the write succeeds. On an IO or invalid-operation error it closes the port
    ''' if open and returns the default False. Other exceptions propagate.
    ''' </summary>
    Public Function Test() As Boolean
        'Test the condition of the com poort.
        Try
            ComPort.Write("X")
            Test = True
        Catch ex As System.IO.IOException
            If ComPort.IsOpen Then
                Try
                    ComPort.Close()
                Catch exnested As System.IO.IOException
                Catch eInvalidOperationnested As System.InvalidOperationException
                End Try
            End If
        Catch eInvalidOperation As System.InvalidOperationException
            If ComPort.IsOpen Then
                Try
                    ComPort.Close()
                Catch exnested As System.IO.IOException
                Catch eInvalidOperationnested As System.InvalidOperationException
                End Try
            End If
        End Try
    End Function


    Public Sub WriteCR()
        'Write a cariage return char to the comport.
        ComPort.Write(vbCr)
    End Sub


    ''' <summary>
    ''' Exceptions are not caught here, so writing to a closed port raises to the caller.
    ''' </summary>
    Public Sub Send(ByVal strData As String)
        'Send data to the comport.
        ComPort.Write(strData)
    End Sub


End Class
