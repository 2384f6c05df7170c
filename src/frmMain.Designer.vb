<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.COMPortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port0ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port6ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port7ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Port9ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BaudRateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PauseDisplayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearDisplayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextBox = New System.Windows.Forms.TextBox()
        Me.SerialPort = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.lblError = New System.Windows.Forms.Label()
        Me.Sendbox = New System.Windows.Forms.TextBox()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.lblInitializing = New System.Windows.Forms.Label()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.COMPortToolStripMenuItem, Me.BaudRateToolStripMenuItem, Me.PauseDisplayToolStripMenuItem, Me.ClearDisplayToolStripMenuItem})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(455, 24)
        Me.MenuStrip.TabIndex = 0
        Me.MenuStrip.Text = "MenuStrip1"
        '
        'COMPortToolStripMenuItem
        '
        Me.COMPortToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Port0ToolStripMenuItem, Me.Port1ToolStripMenuItem, Me.Port2ToolStripMenuItem, Me.Port3ToolStripMenuItem, Me.Port4ToolStripMenuItem, Me.Port5ToolStripMenuItem, Me.Port6ToolStripMenuItem, Me.Port7ToolStripMenuItem, Me.Port8ToolStripMenuItem, Me.Port9ToolStripMenuItem})
        Me.COMPortToolStripMenuItem.Name = "COMPortToolStripMenuItem"
        Me.COMPortToolStripMenuItem.Size = New System.Drawing.Size(72, 20)
        Me.COMPortToolStripMenuItem.Text = "COM port"
        '
        'Port0ToolStripMenuItem
        '
        Me.Port0ToolStripMenuItem.Name = "Port0ToolStripMenuItem"
        Me.Port0ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port0ToolStripMenuItem.Text = "port0"
        '
        'Port1ToolStripMenuItem
        '
        Me.Port1ToolStripMenuItem.Name = "Port1ToolStripMenuItem"
        Me.Port1ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port1ToolStripMenuItem.Text = "port1"
        '
        'Port2ToolStripMenuItem
        '
        Me.Port2ToolStripMenuItem.Name = "Port2ToolStripMenuItem"
        Me.Port2ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port2ToolStripMenuItem.Text = "port2"
        '
        'Port3ToolStripMenuItem
        '
        Me.Port3ToolStripMenuItem.Name = "Port3ToolStripMenuItem"
        Me.Port3ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port3ToolStripMenuItem.Text = "port3"
        '
        'Port4ToolStripMenuItem
        '
        Me.Port4ToolStripMenuItem.Name = "Port4ToolStripMenuItem"
        Me.Port4ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port4ToolStripMenuItem.Text = "port4"
        '
        'Port5ToolStripMenuItem
        '
        Me.Port5ToolStripMenuItem.Name = "Port5ToolStripMenuItem"
        Me.Port5ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port5ToolStripMenuItem.Text = "port5"
        '
        'Port6ToolStripMenuItem
        '
        Me.Port6ToolStripMenuItem.Name = "Port6ToolStripMenuItem"
        Me.Port6ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port6ToolStripMenuItem.Text = "port6"
        '
        'Port7ToolStripMenuItem
        '
        Me.Port7ToolStripMenuItem.Name = "Port7ToolStripMenuItem"
        Me.Port7ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port7ToolStripMenuItem.Text = "port7"
        '
        'Port8ToolStripMenuItem
        '
        Me.Port8ToolStripMenuItem.Name = "Port8ToolStripMenuItem"
        Me.Port8ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port8ToolStripMenuItem.Text = "port8"
        '
        'Port9ToolStripMenuItem
        '
        Me.Port9ToolStripMenuItem.Name = "Port9ToolStripMenuItem"
        Me.Port9ToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.Port9ToolStripMenuItem.Text = "port9"
        '
        'BaudRateToolStripMenuItem
        '
        Me.BaudRateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripMenuItem11})
        Me.BaudRateToolStripMenuItem.Name = "BaudRateToolStripMenuItem"
        Me.BaudRateToolStripMenuItem.Size = New System.Drawing.Size(69, 20)
        Me.BaudRateToolStripMenuItem.Text = "baud rate"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem2.Text = "1200"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem3.Text = "2400"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem4.Text = "4800"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem5.Text = "9600"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem6.Text = "14400"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem7.Text = "19200"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem8.Text = "38400"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem9.Text = "57600"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem10.Text = "115200"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(110, 22)
        Me.ToolStripMenuItem11.Text = "128000"
        '
        'PauseDisplayToolStripMenuItem
        '
        Me.PauseDisplayToolStripMenuItem.Name = "PauseDisplayToolStripMenuItem"
        Me.PauseDisplayToolStripMenuItem.Size = New System.Drawing.Size(90, 20)
        Me.PauseDisplayToolStripMenuItem.Text = "Pause display"
        '
        'ClearDisplayToolStripMenuItem
        '
        Me.ClearDisplayToolStripMenuItem.Name = "ClearDisplayToolStripMenuItem"
        Me.ClearDisplayToolStripMenuItem.Size = New System.Drawing.Size(86, 20)
        Me.ClearDisplayToolStripMenuItem.Text = "Clear display"
        '
        'TextBox
        '
        Me.TextBox.BackColor = System.Drawing.Color.LightGreen
        Me.TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox.Location = New System.Drawing.Point(12, 27)
        Me.TextBox.Multiline = True
        Me.TextBox.Name = "TextBox"
        Me.TextBox.ReadOnly = True
        Me.TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox.Size = New System.Drawing.Size(100, 20)
        Me.TextBox.TabIndex = 1
        '
        'Timer
        '
        Me.Timer.Enabled = True
        Me.Timer.Interval = 250
        '
        'lblError
        '
        Me.lblError.BackColor = System.Drawing.Color.Red
        Me.lblError.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblError.ForeColor = System.Drawing.Color.White
        Me.lblError.Location = New System.Drawing.Point(314, 27)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(120, 56)
        Me.lblError.TabIndex = 2
        Me.lblError.Text = "lblError"
        Me.lblError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblError.Visible = False
        '
        'Sendbox
        '
        Me.Sendbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Sendbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Sendbox.Location = New System.Drawing.Point(12, 203)
        Me.Sendbox.Multiline = True
        Me.Sendbox.Name = "Sendbox"
        Me.Sendbox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Sendbox.Size = New System.Drawing.Size(341, 69)
        Me.Sendbox.TabIndex = 3
        Me.Sendbox.TabStop = False
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSend.Location = New System.Drawing.Point(368, 203)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(75, 72)
        Me.btnSend.TabIndex = 4
        Me.btnSend.Text = "Send"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'lblInitializing
        '
        Me.lblInitializing.BackColor = System.Drawing.Color.White
        Me.lblInitializing.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInitializing.ForeColor = System.Drawing.Color.Black
        Me.lblInitializing.Location = New System.Drawing.Point(310, 83)
        Me.lblInitializing.Name = "lblInitializing"
        Me.lblInitializing.Size = New System.Drawing.Size(124, 56)
        Me.lblInitializing.TabIndex = 5
        Me.lblInitializing.Text = "Initializing..."
        Me.lblInitializing.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInitializing.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 286)
        Me.Controls.Add(Me.lblInitializing)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.Sendbox)
        Me.Controls.Add(Me.TextBox)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.lblError)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Serial IO"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents COMPortToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port0ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port7ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Port9ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BaudRateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextBox As System.Windows.Forms.TextBox
    Friend WithEvents SerialPort As System.IO.Ports.SerialPort
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents PauseDisplayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Sendbox As System.Windows.Forms.TextBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents lblInitializing As System.Windows.Forms.Label
    Friend WithEvents ClearDisplayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
