''' <summary>
''' The form's jobs, through frmMain and its own clsComPort on the port of stubs/device, with the
''' timer ticking while the form's events are pumped.
''' </summary>
Public Class FormTests
    Implements IClassFixture(Of Device)

    ''' <summary>
    ''' One Device serves every test in this class, so each test starts on a port that the earlier
    ''' tests have already used.
    ''' </summary>
    Private ReadOnly oDevice As Device

    Public Sub New(ByVal oFixture As Device)
        oDevice = oFixture
        ' Throws away whatever earlier tests left on the device's side, so that WaitFor and Take
        ' in this test see only what this test makes the program send.
        oDevice.Take()
    End Sub

    Private Shared Function PortItem(ByVal frm As frmMain, ByVal strPort As String) As ToolStripItem
        ' The menu also holds items that are not Available, and they stay in it, so the match must
        ' skip them; a port name missing from the visible items throws here, before any assert
        ' runs.
        Return frm.COMPortToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().First(Function(o) o.Available And o.Text = strPort)
    End Function

    ''' <summary>Shows a new form and chooses the device's port in its COM port menu.</summary>
    Private Shared Function OpenPort() As frmMain
        Dim frm As frmMain = ShowForm()
        ' Choosing the item is what opens the port; the tests below check the result through the
        ' log's colour and the menu's text.
        PortItem(frm, Device.PORT).PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub StartShowsBaudRateTitleAndOneMenuItemForEachAvailablePort()
        Ui.Run(Sub()
                   Dim frm As frmMain = ShowForm()
                   Assert.Equal("19200", frm.BaudRateToolStripMenuItem.Text)
                   Assert.False(frm.lblInitializing.Visible)
                   Assert.StartsWith("Serial IO v", frm.Text)
                   ' The port names as the program's own SerialPort lists them.
                   Dim oSerialPort As Object = frm.SerialPort
                   Dim strPorts() As String = oSerialPort.GetPortNames()
                   Dim strAvailable() As String = strPorts.Where(Function(s) New clsComPort().ComPortAvailable(s)).ToArray()
                   Assert.Contains(Device.PORT, strAvailable)
                   Dim oItems As ToolStripItem() = frm.COMPortToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().ToArray()
                   ' The first items must carry the available names in the same order. A hidden
                   ' item compares as "", so a hidden item among them fails the comparison even
                   ' when its text is right.
                   Assert.Equal(strAvailable, oItems.Take(strAvailable.Length).Select(Function(o) If(o.Available, o.Text, "")))
                   ' The items after the available ones must all be hidden.
                   Assert.All(oItems.Skip(strAvailable.Length), Sub(o) Assert.False(o.Available))
               End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAPortOpensItWithAnEmptyGreenLog()
        Ui.Run(Sub()
                   Dim frm As frmMain = OpenPort()
                   Assert.Equal(Device.PORT, frm.COMPortToolStripMenuItem.Text)
                   Assert.True(frm.TextBox.Visible)
                   ' Light green marks an open port that is not paused;
                   ' PauseHoldsWhatArrivesUntilUnpaused shows yellow for a paused one.
                   Assert.Equal(Color.LightGreen, frm.TextBox.BackColor)
                   Assert.Equal("", frm.TextBox.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ReceivedMessagesAppearInOrder()
        Ui.Run(Sub()
                   Dim frm As frmMain = OpenPort()
                   oDevice.Send("first" & vbCrLf)
                   Assert.True(PumpUntil(Function() frm.TextBox.Text.Contains("first")))
                   oDevice.Send("second" & vbCrLf)
                   Assert.True(PumpUntil(Function() frm.TextBox.Text.Contains("second")))
                   ' Exact equality proves that nothing was doubled or dropped between the two
                   ' pumps.
                   Assert.Equal("first" & vbCrLf & "second" & vbCrLf, frm.TextBox.Text)

                   ' Each byte is handed back once and in order, however GetData's calls fall among
                   ' the bytes arriving.
                   Dim strLines() As String = Enumerable.Range(0, 2000).Select(Function(i) i & vbCrLf).ToArray()
                   ' The lines are sent on another thread while this thread calls GetData
                   ' directly. Nothing pumps messages in this loop, so the form's timer can't tick
                   ' and take bytes; only these calls drain the port.
                   Dim thdSend As New Threading.Thread(Sub() Array.ForEach(strLines, AddressOf oDevice.Send))
                   thdSend.Start()
                   Dim strAll As String = String.Concat(strLines)
                   Dim strGot As String = ""
                   Dim dteLimit As Date = Now.AddSeconds(10)
                   Do While strGot.Length < strAll.Length And Now < dteLimit
                       ' With 2000 lines, from "0" & vbCrLf up to "1999" & vbCrLf, the loop stops
                       ' once the text is complete or after ten seconds. A shortfall then shows up
                       ' as a failed comparison, not as a hang.
                       strGot &= frm.ComPort.GetData()
                   Loop
                   Assert.Equal(strAll, strGot)
               End Sub)
    End Sub

    <Fact>
    Public Sub SendSendsTheSelectionOrTheWholeBoxWithoutLineFeeds()
        Ui.Run(Sub()
                   Dim frm As frmMain = OpenPort()
                   frm.Sendbox.Text = "ab" & vbCrLf & "c"
                   frm.btnSend.PerformClick()
                   ' The box's vbCrLf goes out as vbCr alone. WaitFor returns as soon as five
                   ' characters have arrived.
                   Assert.Equal("ab" & vbCr & "c", oDevice.WaitFor("ab" & vbCr & "c"))
                   frm.Sendbox.Text = "keep this"
                   ' Only the selected "keep" is sent, not the whole box.
                   frm.Sendbox.Select(0, 4)
                   frm.btnSend.PerformClick()
                   Assert.Equal("keep", oDevice.WaitFor("keep"))
                   ' An empty box sends nothing, so only what follows it arrives.
                   frm.Sendbox.Text = ""
                   frm.btnSend.PerformClick()
                   frm.Sendbox.Text = "z"
                   frm.btnSend.PerformClick()
                   ' If the empty box had sent anything, it would have arrived before "z" and made
                   ' the returned text longer than "z".
                   Assert.Equal("z", oDevice.WaitFor("z"))
               End Sub)
    End Sub

    <Fact>
    Public Sub BaudRateReopensTheChosenPortAndOpensNothingBeforeAPortIsChosen()
        Ui.Run(Sub()
                   Dim frm As frmMain = ShowForm()
                   ' Choosing a baud rate before any port: the menu shows 9600, and Test returning
                   ' False shows that no port was opened.
                   frm.ToolStripMenuItem5.PerformClick()
                   Assert.Equal("9600", frm.BaudRateToolStripMenuItem.Text)
                   Assert.False(frm.ComPort.Test())
                   PortItem(frm, Device.PORT).PerformClick()
                   oDevice.Send("one" & vbCrLf)
                   Assert.True(PumpUntil(Function() frm.TextBox.Text.Contains("one")))
                   ' A new baud rate with a port chosen reopens it and empties the log.
                   frm.ToolStripMenuItem2.PerformClick()
                   Assert.Equal("1200", frm.BaudRateToolStripMenuItem.Text)
                   Assert.Equal("", frm.TextBox.Text)
                   oDevice.Send("two" & vbCrLf)
                   ' Exact equality shows that "one" did not survive the reopen.
                   Assert.True(PumpUntil(Function() frm.TextBox.Text = "two" & vbCrLf))
               End Sub)
    End Sub

    <Fact>
    Public Sub PauseHoldsWhatArrivesUntilUnpaused()
        Ui.Run(Sub()
                   Dim frm As frmMain = OpenPort()
                   frm.PauseDisplayToolStripMenuItem.PerformClick()
                   Assert.Equal(Color.Yellow, frm.TextBox.BackColor)
                   oDevice.Send("held")
                   ' The condition never holds, so the events are pumped for the full 1.5 seconds;
                   ' the timer ticks many times while the display is paused.
                   PumpUntil(Function() False, 1500)
                   Assert.Equal("", frm.TextBox.Text)
                   frm.PauseDisplayToolStripMenuItem.PerformClick()
                   ' No pumping happens after unpausing, so the held text must be shown by the
                   ' click itself.
                   Assert.Equal("held", frm.TextBox.Text)
                   Assert.Equal(Color.LightGreen, frm.TextBox.BackColor)
               End Sub)
    End Sub

    <Fact>
    Public Sub ClearDisplayClearsTheLogAndHidesTheBanner()
        Ui.Run(Sub()
                   Dim frm As frmMain = OpenPort()
                   ' The banner is made visible first so that the clear can be seen hiding it.
                   frm.lblError.Visible = True
                   frm.ClearDisplayToolStripMenuItem.PerformClick()
                   Assert.Equal("(cleared)" & vbCrLf, frm.TextBox.Text)
                   Assert.False(frm.lblError.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub BannerShowsWhyAPortDidNotOpenOrWhySendFailed()
        Ui.Run(Sub()
                   ' A second device, whose port is listed when the form is built and then stopped
                   ' before it is chosen, so Open fails on a link that no longer exists.
                   Dim oGone As Process = Device.Start("/dev/ttyUSB98")
                   Dim frm As frmMain = ShowForm()
                   Dim oItem As ToolStripItem = PortItem(frm, "/dev/ttyUSB98")
                   Device.Stop(oGone)
                   oItem.PerformClick()
                   Assert.True(PumpUntil(Function() frm.lblError.Visible))
                   Assert.StartsWith("clsComPort.Open:" & vbTab, frm.lblError.Text)
                   ' After a failed open the log stays hidden.
                   Assert.False(frm.TextBox.Visible)

                   ' A new form with no port chosen, so the send fails inside btnSend_Click.
                   frm = ShowForm()
                   frm.Sendbox.Text = "x"
                   frm.btnSend.PerformClick()
                   Assert.True(PumpUntil(Function() frm.lblError.Visible))
                   Assert.StartsWith("frmMain.btnSend_Click: ", frm.lblError.Text)

                   ' A name that is no port, or a device that can't be opened, fails in the same way.
                   For Each strName As String In {"", "/dev"}
                       ' strError is shared; it is reset so that the check sees only this call's
                       ' message.
                       strError = ""
                       Assert.False(New clsComPort().Open(strName))
                       Assert.StartsWith("clsComPort.Open:" & vbTab, strError)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub TestWritesXOnlyOnAnOpenPortAndWriteCRSendsACarriageReturn()
        ' Runs on the test thread without the form, using clsComPort directly on the device's
        ' port.
        Dim oPort As New clsComPort
        Assert.True(oPort.Open(Device.PORT))
        Assert.True(oPort.Test())
        Assert.Equal("X", oDevice.WaitFor("X"))
        oPort.WriteCR()
        Assert.Equal(vbCr, oDevice.WaitFor(vbCr))
        oPort.Close()
        ' Once the port is closed, Test returns False.
        Assert.False(oPort.Test())
    End Sub
End Class
