<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OBSARIAMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OBSARIAMain))
        Me.gbConfiguration = New System.Windows.Forms.GroupBox()
        Me.cmdStartDongle = New System.Windows.Forms.Button()
        Me.cbDeviceType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbComPort = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.gbTargetEmulator = New System.Windows.Forms.GroupBox()
        Me.cmdDiscovery = New System.Windows.Forms.Button()
        Me.cmdUnpair = New System.Windows.Forms.Button()
        Me.AxWindowsMediaPlayer1 = New AxWMPLib.AxWindowsMediaPlayer()
        Me.lblPair1 = New System.Windows.Forms.Label()
        Me.lblPaired = New System.Windows.Forms.Label()
        Me.lblArtist = New System.Windows.Forms.Label()
        Me.lblTrack = New System.Windows.Forms.Label()
        Me.txtArtist = New System.Windows.Forms.TextBox()
        Me.txtTrack = New System.Windows.Forms.TextBox()
        Me.cmdSelectMP3 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ofd1 = New System.Windows.Forms.OpenFileDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.gbConfiguration.SuspendLayout()
        Me.gbTargetEmulator.SuspendLayout()
        CType(Me.AxWindowsMediaPlayer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbConfiguration
        '
        Me.gbConfiguration.Controls.Add(Me.cmdStartDongle)
        Me.gbConfiguration.Controls.Add(Me.cbDeviceType)
        Me.gbConfiguration.Controls.Add(Me.Label2)
        Me.gbConfiguration.Controls.Add(Me.cbComPort)
        Me.gbConfiguration.Controls.Add(Me.Label1)
        Me.gbConfiguration.Location = New System.Drawing.Point(16, 23)
        Me.gbConfiguration.Name = "gbConfiguration"
        Me.gbConfiguration.Size = New System.Drawing.Size(1098, 94)
        Me.gbConfiguration.TabIndex = 0
        Me.gbConfiguration.TabStop = False
        Me.gbConfiguration.Text = "Configuration"
        '
        'cmdStartDongle
        '
        Me.cmdStartDongle.Location = New System.Drawing.Point(894, 29)
        Me.cmdStartDongle.Name = "cmdStartDongle"
        Me.cmdStartDongle.Size = New System.Drawing.Size(151, 36)
        Me.cmdStartDongle.TabIndex = 6
        Me.cmdStartDongle.Text = "Start Dongle"
        Me.cmdStartDongle.UseVisualStyleBackColor = True
        '
        'cbDeviceType
        '
        Me.cbDeviceType.FormattingEnabled = True
        Me.cbDeviceType.Location = New System.Drawing.Point(334, 25)
        Me.cbDeviceType.Name = "cbDeviceType"
        Me.cbDeviceType.Size = New System.Drawing.Size(95, 21)
        Me.cbDeviceType.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(234, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Device Type:"
        '
        'cbComPort
        '
        Me.cbComPort.FormattingEnabled = True
        Me.cbComPort.Location = New System.Drawing.Point(81, 25)
        Me.cbComPort.Name = "cbComPort"
        Me.cbComPort.Size = New System.Drawing.Size(95, 21)
        Me.cbComPort.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "COM Port:"
        '
        'SerialPort1
        '
        Me.SerialPort1.BaudRate = 115200
        '
        'gbTargetEmulator
        '
        Me.gbTargetEmulator.Controls.Add(Me.cmdDiscovery)
        Me.gbTargetEmulator.Controls.Add(Me.cmdUnpair)
        Me.gbTargetEmulator.Controls.Add(Me.AxWindowsMediaPlayer1)
        Me.gbTargetEmulator.Controls.Add(Me.lblPair1)
        Me.gbTargetEmulator.Controls.Add(Me.lblPaired)
        Me.gbTargetEmulator.Controls.Add(Me.lblArtist)
        Me.gbTargetEmulator.Controls.Add(Me.lblTrack)
        Me.gbTargetEmulator.Controls.Add(Me.txtArtist)
        Me.gbTargetEmulator.Controls.Add(Me.txtTrack)
        Me.gbTargetEmulator.Controls.Add(Me.cmdSelectMP3)
        Me.gbTargetEmulator.Location = New System.Drawing.Point(16, 141)
        Me.gbTargetEmulator.Name = "gbTargetEmulator"
        Me.gbTargetEmulator.Size = New System.Drawing.Size(1097, 309)
        Me.gbTargetEmulator.TabIndex = 1
        Me.gbTargetEmulator.TabStop = False
        Me.gbTargetEmulator.Text = "Media Player Display"
        '
        'cmdDiscovery
        '
        Me.cmdDiscovery.Location = New System.Drawing.Point(894, 193)
        Me.cmdDiscovery.Name = "cmdDiscovery"
        Me.cmdDiscovery.Size = New System.Drawing.Size(151, 36)
        Me.cmdDiscovery.TabIndex = 9
        Me.cmdDiscovery.Text = "Discovery Response Mode"
        Me.cmdDiscovery.UseVisualStyleBackColor = True
        '
        'cmdUnpair
        '
        Me.cmdUnpair.Location = New System.Drawing.Point(894, 253)
        Me.cmdUnpair.Name = "cmdUnpair"
        Me.cmdUnpair.Size = New System.Drawing.Size(151, 36)
        Me.cmdUnpair.TabIndex = 8
        Me.cmdUnpair.Text = "Unpair Device"
        Me.cmdUnpair.UseVisualStyleBackColor = True
        Me.cmdUnpair.Visible = False
        '
        'AxWindowsMediaPlayer1
        '
        Me.AxWindowsMediaPlayer1.Enabled = True
        Me.AxWindowsMediaPlayer1.Location = New System.Drawing.Point(375, 52)
        Me.AxWindowsMediaPlayer1.Name = "AxWindowsMediaPlayer1"
        Me.AxWindowsMediaPlayer1.OcxState = CType(resources.GetObject("AxWindowsMediaPlayer1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxWindowsMediaPlayer1.Size = New System.Drawing.Size(321, 248)
        Me.AxWindowsMediaPlayer1.TabIndex = 7
        '
        'lblPair1
        '
        Me.lblPair1.AutoSize = True
        Me.lblPair1.Location = New System.Drawing.Point(891, 52)
        Me.lblPair1.Name = "lblPair1"
        Me.lblPair1.Size = New System.Drawing.Size(109, 13)
        Me.lblPair1.TabIndex = 6
        Me.lblPair1.Text = "1) .............................."
        '
        'lblPaired
        '
        Me.lblPaired.AutoSize = True
        Me.lblPaired.Location = New System.Drawing.Point(891, 31)
        Me.lblPaired.Name = "lblPaired"
        Me.lblPaired.Size = New System.Drawing.Size(85, 13)
        Me.lblPaired.TabIndex = 5
        Me.lblPaired.Text = "Paired Devices :"
        '
        'lblArtist
        '
        Me.lblArtist.AutoSize = True
        Me.lblArtist.Location = New System.Drawing.Point(19, 166)
        Me.lblArtist.Name = "lblArtist"
        Me.lblArtist.Size = New System.Drawing.Size(33, 13)
        Me.lblArtist.TabIndex = 4
        Me.lblArtist.Text = "Artist:"
        '
        'lblTrack
        '
        Me.lblTrack.AutoSize = True
        Me.lblTrack.Location = New System.Drawing.Point(19, 106)
        Me.lblTrack.Name = "lblTrack"
        Me.lblTrack.Size = New System.Drawing.Size(38, 13)
        Me.lblTrack.TabIndex = 3
        Me.lblTrack.Text = "Track:"
        '
        'txtArtist
        '
        Me.txtArtist.Location = New System.Drawing.Point(22, 193)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.Size = New System.Drawing.Size(265, 20)
        Me.txtArtist.TabIndex = 2
        '
        'txtTrack
        '
        Me.txtTrack.Location = New System.Drawing.Point(22, 131)
        Me.txtTrack.Name = "txtTrack"
        Me.txtTrack.Size = New System.Drawing.Size(264, 20)
        Me.txtTrack.TabIndex = 1
        '
        'cmdSelectMP3
        '
        Me.cmdSelectMP3.Location = New System.Drawing.Point(22, 40)
        Me.cmdSelectMP3.Name = "cmdSelectMP3"
        Me.cmdSelectMP3.Size = New System.Drawing.Size(158, 37)
        Me.cmdSelectMP3.TabIndex = 0
        Me.cmdSelectMP3.Text = "Select Media File"
        Me.cmdSelectMP3.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(17, 509)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1096, 115)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Raw Commands"
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(17, 472)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(1096, 34)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "Select configuration required"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Timer2
        '
        Me.Timer2.Interval = 500
        '
        'OBSARIAMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1137, 632)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbTargetEmulator)
        Me.Controls.Add(Me.gbConfiguration)
        Me.Name = "OBSARIAMain"
        Me.Text = "ZigBee RF4CE Target Emulator"
        Me.gbConfiguration.ResumeLayout(False)
        Me.gbConfiguration.PerformLayout()
        Me.gbTargetEmulator.ResumeLayout(False)
        Me.gbTargetEmulator.PerformLayout()
        CType(Me.AxWindowsMediaPlayer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbConfiguration As System.Windows.Forms.GroupBox
    Friend WithEvents cmdStartDongle As System.Windows.Forms.Button
    Friend WithEvents cbDeviceType As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbComPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents gbTargetEmulator As System.Windows.Forms.GroupBox
    Friend WithEvents lblPair1 As System.Windows.Forms.Label
    Friend WithEvents lblPaired As System.Windows.Forms.Label
    Friend WithEvents lblArtist As System.Windows.Forms.Label
    Friend WithEvents lblTrack As System.Windows.Forms.Label
    Friend WithEvents txtArtist As System.Windows.Forms.TextBox
    Friend WithEvents txtTrack As System.Windows.Forms.TextBox
    Friend WithEvents cmdSelectMP3 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ofd1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents AxWindowsMediaPlayer1 As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents cmdUnpair As System.Windows.Forms.Button
    Friend WithEvents cmdDiscovery As System.Windows.Forms.Button
    Friend WithEvents Timer3 As System.Windows.Forms.Timer

End Class
