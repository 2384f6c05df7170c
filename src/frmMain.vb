' A serial terminal window: the user picks a port and a baud rate from menus, and ManageSerialPort
' closes and reopens the clsComPort connection with those settings. A timer polls the connection
' and appends incoming text to the logging textbox, or to a buffer while the display is paused.
' The send button writes the selected text, or all the send box text, to the port. Handlers never
' show errors directly; they prepend them to strError, and the next timer tick shows them on a
' full-window label and clears strError.
Imports Serial_IO.clsComPort

Public Class frmMain
    Private Const MODULENAME As String = "frmMain"

    ''' <summary>
    ''' The one connection object: menu handlers reopen it through ManageSerialPort, the timer reads
    ''' from it, the send button writes to it, and FormClosing closes it.
    ''' </summary>
    Public ComPort As New clsComPort
    ''' <summary>
    ''' While True, each timer tick adds incoming data to strPausedData instead of the textbox;
    ''' unpausing appends the whole buffer at once, so no data is lost.
    ''' </summary>
    Private bolPauseDisplay As Boolean = False
    Private strPausedData As String = ""


    ''' <summary>
    ''' Both labels fill the client area on top of the other controls; the initializing label stays
    ''' visible until Shown has finished listing the ports.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Me.Text & " v" & Application.ProductVersion
        With Me.lblError  'define the error label which will display in the centre of the screen
            .Dock = DockStyle.Fill
            .BringToFront()
            .Visible = False
        End With
        With Me.lblInitializing
            .Dock = DockStyle.Fill
            .BringToFront()
            .Visible = True
        End With
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Sets a numeric default so ManageSerialPort's IsNumeric check passes as soon as a port is
        ' chosen, without the user picking a baud rate first.
        Me.BaudRateToolStripMenuItem.Text = "19200"
        ' Lets the initializing label paint before the port enumeration, which may take a moment.
        Application.DoEvents()
        GetSerialPortsForMenu()
        Me.lblInitializing.Visible = False
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closes the port first, then ends the whole process with End.
        Me.ComPort.Close()
        Me.Dispose()
        Me.Close()
        End
    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        'resize the logging textbox
        With Me.TextBox
            ' Keeps a right margin equal to the left one; for example, a client width of 800 and a
            ' Left of 10 give a width of 780.
            .Width = Me.ClientSize.Width - .Left - .Left
            ' Leaves equal top and bottom margins plus room for the send box below.
            .Height = Me.ClientSize.Height - .Top - .Top - Sendbox.Height
        End With
        'resize the send textbox
        With Me.Sendbox
            ' Also leaves room for the send button to the right of the send box.
            .Width = Me.ClientSize.Width - .Left - .Left - Me.btnSend.Width
        End With
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        Dim strData As String = ""
        Try
            ' The timer is stopped while a tick runs so that DoEvents below cannot start another
            ' tick inside this one. It is switched back on at the end of the Try block, or after an
            ' error is stored, so that the next tick shows it.
            Me.Timer.Enabled = False
            ' Whatever arrived since the last tick; an empty string just appends nothing.
            strData = Me.ComPort.GetData()
            If bolPauseDisplay = False Then
                Me.TextBox.AppendText(strData)  'display the data in the logging textbox
            Else
                strPausedData &= strData
            End If

            ' Shows any stored error once, then clears it so it is not shown again; the label
            ' stays visible until Clear display hides it.
            If strError <> "" Then
                With Me.lblError
                    .Text = strError
                    .BringToFront()
                    .Visible = True
                End With
                strError = ""
            End If

            Application.DoEvents()
            Me.Timer.Enabled = True
        Catch ex As Exception
            ' New errors go in front of older unshown ones, so the newest appears first;
            ' re-enabling the timer keeps polling going after a failure.
            strError = "frmMain.Timer_Tick: " & ex.Message & vbCrLf & strError
            Me.Timer.Enabled = True
        End Try
    End Sub

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        Dim strSend As String = ""
        Try
            ' Selected text takes priority, so the user can send part of the box.
            strSend = Me.Sendbox.SelectedText   'first attempt to get any selected characters in the send textbox
            If strSend = "" Then
                strSend = Me.Sendbox.Text   'if none selected, get everything in the send textbox
            End If
            ' The multi-line box ends lines with CR LF; removing LF sends each line break as CR
            ' alone, e.g. "A" CR LF "B" goes out as "A" CR "B".
            strSend = strSend.Replace(vbLf, "") 'remove any linefeeds (they appear as Char10)
            If strSend <> "" Then Me.ComPort.Send(strSend)  'send what we've collected, if anything
        Catch ex As Exception
            strError = "frmMain.btnSend_Click: " & ex.Message & vbCrLf & strError
        End Try
    End Sub
    ''' <summary>
    ''' Fills the designer-made drop-down items in order with the names of available ports. icount
    ''' starts at -1, so the first available port goes into item 0. The drop-down must hold at least
    ''' as many items as there are available ports, or the indexing throws and the error is stored.
    ''' </summary>
    Private Sub GetSerialPortsForMenu()
        Dim icount As Integer = -1  'index
        Try
            'get the available Serial port names to display in the Com Port menu
            For Each strPortName As String In System.IO.Ports.SerialPort.GetPortNames
                ' Skips empty names and ports that clsComPort reports as unavailable; these take
                ' no menu slot.
                If strPortName <> "" Then
                    If Me.ComPort.ComPortAvailable(strPortName) Then
                        icount += 1
                        With Me.COMPortToolStripMenuItem.DropDownItems(icount)
                            .Text = strPortName
                            .Visible = True
                        End With
                    End If
                End If
            Next
            'hide the unused menu items
            For i As Integer = icount + 1 To Me.COMPortToolStripMenuItem.DropDownItems.Count - 1
                With Me.COMPortToolStripMenuItem.DropDownItems(i)
                    .Visible = False
                End With
            Next
        Catch ex As Exception
            strError = "frmMain.GetSerialPortsForMenu: " & ex.Message & vbCrLf & strError
        End Try
    End Sub
    ''' <summary>
    ''' Reopens the port from the two menu headers, which the item click handlers set before calling
    ''' here.
    ''' </summary>
    Private Sub ManageSerialPort()
        Dim strComPort As String = ""
        Dim strBaudRate As String = ""
        Try
            strComPort = Me.COMPortToolStripMenuItem.Text
            strBaudRate = Me.BaudRateToolStripMenuItem.Text
            ' Does nothing until a real port has replaced the "COM port" placeholder and the baud
            ' text is a number; CLng then converts it, e.g. "19200" to 19200.
            If strComPort <> "COM port" And IsNumeric(strBaudRate) Then
                ' A new port is opened only if the old one closed; otherwise the current state is
                ' kept.
                If Me.ComPort.Close = True Then
                    ' The logging textbox is visible only if Open succeeded, so a failed open
                    ' hides it.
                    Me.TextBox.Visible = Me.ComPort.Open(strComPort, CLng(strBaudRate))
                    Me.TextBox.Text = ""
                    ' Opening a port always ends any pause and empties its buffer, so data from
                    ' the old connection is not appended later.
                    Me.PauseDisplayToolStripMenuItem.Text = "Pause display"
                    strPausedData = ""
                    Me.TextBox.BackColor = Color.LightGreen
                    bolPauseDisplay = False
                End If
            End If
        Catch ex As Exception
            strError = "frmMain.ManageSerialPort: " & ex.Message & vbCrLf & strError
        End Try
    End Sub


    ''' <summary>
    ''' Also hides the error label, which is the only way it is hidden after an error.
    ''' </summary>
    Private Sub ClearDisplayToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearDisplayToolStripMenuItem.Click
        Me.TextBox.Text = "(cleared)" & vbCrLf
        Me.lblError.Visible = False
    End Sub

    Private Sub PauseDisplayToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PauseDisplayToolStripMenuItem.Click
        Try
            ' Entering pause empties the buffer; leaving it appends everything buffered and
            ' restores the normal colour.
            If bolPauseDisplay = False Then
                Me.PauseDisplayToolStripMenuItem.Text = "UNPAUSE DISPLAY"   'change the menu item name
                strPausedData = ""
                Me.TextBox.BackColor = Color.Yellow
                bolPauseDisplay = True
            Else
                Me.PauseDisplayToolStripMenuItem.Text = "Pause display"
                Me.TextBox.AppendText(strPausedData)
                Me.TextBox.BackColor = Color.LightGreen
                bolPauseDisplay = False
            End If
        Catch ex As Exception
            strError = "frmMain.PauseDisplayToolStripMenuItem_Click: " & ex.Message & vbCrLf & strError
        End Try
    End Sub

    Private Sub Port0ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port0ToolStripMenuItem.Click
        ' Each port item copies its own text, filled in by GetSerialPortsForMenu, into the menu
        ' header that ManageSerialPort reads.
        Me.COMPortToolStripMenuItem.Text = Port0ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port1ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port1ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port1ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port2ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port2ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port2ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port3ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port3ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port3ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port4ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port4ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port4ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port5ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port5ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port5ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port6ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port6ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port6ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port7ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port7ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port7ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port8ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port8ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port8ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub Port9ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Port9ToolStripMenuItem.Click
        Me.COMPortToolStripMenuItem.Text = Port9ToolStripMenuItem.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        ' Each baud item copies its own text into the header, which ManageSerialPort needs to be
        ' numeric.
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem2.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem3.Text
        ManageSerialPort()

    End Sub

    Private Sub ToolStripMenuItem4_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem4.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem4.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem5_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem5.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem5.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem6.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem6.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem7.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem7.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem8.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem8.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem9_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem9.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem9.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem10_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem10.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem10.Text
        ManageSerialPort()
    End Sub

    Private Sub ToolStripMenuItem11_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem11.Click
        Me.BaudRateToolStripMenuItem.Text = ToolStripMenuItem11.Text
        ManageSerialPort()
    End Sub
End Class
