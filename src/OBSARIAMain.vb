' Drives a serial-attached radio dongle from a Windows Forms window and turns the bytes it sends
' into pairing steps and Windows Media Player actions. Start opens the chosen port, sends a start
' character and arms Timer1 as a timeout; every received byte then goes through the DataReceived
' handler into myRxData. The Header field holds the one command byte currently expected, and each
' step that writes to the dongle moves it to the reply it waits for next. Work the receive path
' does not do itself (opening the file dialog, pressing Enter in it, closing the form) is flagged
' in the gu fields and done by Timer2.
Imports System.IO.Ports
Imports System.IO

Public Class OBSARIAMain

    ''' <summary>
    ''' Command byte the receive path expects next; myRxData treats an incoming byte equal to it as
    ''' a command. It is set from teRX_COMMANDS values, e.g. NET_STARTED after Start, ASS_REQ after
    ''' Discovery, ARTIST after a track title is sent.
    ''' </summary>
    Private Header As Byte
    Public Enum teDevice_Type
        MEDIAPLAYER = 1
        TVPLAYER = 2
    End Enum

    Private DeviceType As Integer
    ''' <summary>
    ''' Becomes 1 when the DATA_RX command arrives, and nothing in this class sets it back to 0;
    ''' from then on non-command bytes are read as remote keys and a 0 byte starts the file-dialog
    ''' sequence.
    ''' </summary>
    Private ReceiveData As Integer = 0
    ' Enumeration to define the RX commands
    Enum teRX_COMMANDS
        ''' <summary>
        ''' These values are the byte codes compared with incoming data; ACK, RESET, TX_DONE and
        ''' READ_RES have no case in myRxData.
        ''' </summary>
        E_TX_CMD_ACK = 1
        E_TX_CMD_RESET = 2
        E_TX_CMD_NET_STARTED = 3
        E_TX_CMD_ASS_REQ = 4
        E_TX_CMD_DATA_RX = 5
        E_TX_CMD_TX_DONE = 6
        E_TX_CMD_READ_RES = 7
        E_TX_CMD_ARTIST = 8
        E_TX_CMD_UNPAIR = 9
        E_TX_CMD_WARMSTART = 10
        E_TX_CMD_WARMFAILED = 11
        E_TX_CMD_DISCOVERED = 12

    End Enum



    ''' <summary>
    ''' These flags are written by the DataReceived handler and read by Timer2 every 500 ms.
    ''' </summary>
    Dim guOpenFD As Integer
    Dim guIsOpenFD As Integer
    Dim guEnter As Integer
    Dim guClose As Integer


    ''' <summary>
    ''' Sends a final character only while the port is still open; after a Timer1 timeout the port
    ''' is already closed and nothing is written.
    ''' </summary>
    Private Sub OBSARIAMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If SerialPort1.IsOpen Then
            SerialPort1.Write("y")
        End If
    End Sub

    Private Sub OBSARIAMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Get the listof conncected serial ports
        Dim arrPorts As String() = SerialPort.GetPortNames()

        ' initially don't make the target emulation group visible
        gbTargetEmulator.Visible = False

        ' Create folder 
        CreateDirectory()

        ' Poulate the  COMM port list
        For Each tcPort As String In arrPorts
            cbComPort.Items.Add(tcPort)
        Next
        ' With at least one port listed, the first is preselected so the Start handler has a
        ' SelectedItem to read.
        If cbComPort.Items.Count > 0 Then cbComPort.SelectedIndex = 0

        'Open File Dialog Sequence

        guOpenFD = 0
        guIsOpenFD = 0
        guEnter = 0
        guClose = 0
        ' Timer2 runs from load on because it is what acts on the flags the receive path sets.
        Timer2.Start()


        'populates the devicetype list
        cbDeviceType.Items.Add("Media Player")
        ' Only one entry is added, so index 0, the media player type, is the only choice offered.
        cbDeviceType.SelectedIndex = 0

    End Sub

    Private Sub cmdStartDongle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStartDongle.Click

        ' Change the status and then open the serial port
        lblStatus.Text = "Starting Dongle"
        ' With no port selected, or one that is missing or in use, the port stays closed and the user is
        ' told below.
        Try
            SerialPort1.PortName = cbComPort.SelectedItem.ToString
            SerialPort1.Open()
        Catch
        End Try
        'if port is open then
        If SerialPort1.IsOpen = True Then
            ' Send the synchronisation byte first and set the timeout timer
            SerialPort1.Write("q")
            ' Mono never raises DataReceived, so there a background thread polls the open port.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                Dim poller As New Threading.Thread(AddressOf PollSerialPort)
                ' The poller ends on its own once the port is closed, and as a background thread
                ' it does not keep the process alive.
                poller.IsBackground = True
                poller.Start()
            End If
           
            If cbDeviceType.SelectedIndex = 0 Then
                DeviceType = teDevice_Type.MEDIAPLAYER
            ElseIf cbDeviceType.SelectedIndex = 1 Then
                DeviceType = teDevice_Type.TVPLAYER
            End If

            ' Received bytes are handled on the form's thread, so the reply cannot be processed
            ' before this click handler returns; setting Header after the write is therefore in
            ' time for the NET_STARTED byte (3).
            Header = teRX_COMMANDS.E_TX_CMD_NET_STARTED
            ' Starts a timer to check response from the dongle
            Timer1.Interval = 10000
            Timer1.Start()

            'if port is not open then
        Else
            ' Tell the user and update the status
            MsgBox("No response from dongle, please check selected COM" & Chr(13) & "port and try again ", vbExclamation, "Dongle not found")
            lblStatus.Text = "Select configuration required"

        End If
    End Sub


    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        ' The port raises this on its own thread, so the bytes are handled on the form's thread.
        If InvokeRequired Then
            Invoke(New SerialDataReceivedEventHandler(AddressOf SerialPort1_DataReceived), sender, e)
            Return
        End If

        ' if data is available to read then
        If SerialPort1.BytesToRead > 0 Then
            ' Loop to read all data
            While SerialPort1.BytesToRead
                ' The loop condition is the byte count, true while non-zero, so one call consumes
                ' every waiting byte.
                Dim mydata As Byte = SerialPort1.ReadByte()
                ' A 0 byte after DATA_RX is a dialog signal: with no dialog open it asks Timer2 to
                ' open one and drops the rest of the input, which also ends this loop; with the
                ' dialog open it asks Timer2 to press Enter. The byte still goes to myRxData,
                ' where case 0 does nothing.
                If ReceiveData = 1 And mydata = 0 Then
                    If guIsOpenFD = 0 Then
                        guOpenFD = 1
                        SerialPort1.DiscardInBuffer()
                    Else
                        guEnter = 1
                    End If
                End If

                myRxData(mydata)
            End While
        End If

    End Sub

    Private Sub PollSerialPort()
        ' Calls the DataReceived handler whenever bytes are waiting, until the port is closed.
        While SerialPort1.IsOpen
            ' The 20 ms sleep keeps the loop from spinning, and passing Nothing for the event args
            ' works because the handler never reads them.
            If SerialPort1.BytesToRead > 0 Then SerialPort1_DataReceived(SerialPort1, Nothing)
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Handles one received byte in three tiers checked in order: a command (equal to Header, or
    ''' UNPAIR, WARMSTART or DISCOVERED, which are accepted at any time), then a device-name byte
    ''' while a name is being collected, then a remote key once DATA_RX has been seen. A byte
    ''' matching an earlier tier never reaches a later one.
    ''' </summary>
    Private Sub myRxData(ByVal mydata As Integer)

        ' Static locals keep their values between calls, so name collection carries across bytes
        ' and across separate DataReceived events.
        Static gbDeviceNameProcess As Integer
        Static guDeviceDiscovery As Integer
        Static guByteCntr As Integer = 0
        Static gzDeviceName As String



        Control.CheckForIllegalCrossThreadCalls = False

        ' If received the expecting data or receives initial press / released then
        If Header = mydata Or mydata = teRX_COMMANDS.E_TX_CMD_UNPAIR Or mydata = teRX_COMMANDS.E_TX_CMD_WARMSTART Or _
            mydata = teRX_COMMANDS.E_TX_CMD_DISCOVERED Then
            Select Case mydata

                Case teRX_COMMANDS.E_TX_CMD_NET_STARTED
                    If cbDeviceType.SelectedIndex = 0 Then

                        Timer1.Stop()
                        cbComPort.Enabled = False
                        cbDeviceType.Enabled = False
                        cmdStartDongle.Enabled = False
                        txtArtist.Enabled = False

                        txtTrack.Enabled = False
                        cmdSelectMP3.Enabled = False
                        AxWindowsMediaPlayer1.Visible = False
                        gbTargetEmulator.Visible = True
                        lblStatus.Text = "Click Discovery Response Mode button to enter discovery mode"

                    End If

                Case teRX_COMMANDS.E_TX_CMD_ASS_REQ
                    ' The next non-command bytes are now collected as the device name.
                    gbDeviceNameProcess = 1

                Case teRX_COMMANDS.E_TX_CMD_UNPAIR
                    AxWindowsMediaPlayer1.Ctlcontrols.stop()
                    gbDeviceNameProcess = 0
                    ' Back to NET_STARTED, so later bytes are matched against that value until
                    ' Discovery is clicked again.
                    Header = teRX_COMMANDS.E_TX_CMD_NET_STARTED
                    lblStatus.Text = "Press OK on remote to scan for devices"
                    lblPair1.Text = "1) .............................."
                    txtArtist.Text = ""
                    txtArtist.Clear()

                    txtTrack.Text = ""
                    cmdUnpair.Enabled = False
                    cmdUnpair.Visible = False
                    AxWindowsMediaPlayer1.Visible = False
                    cmdDiscovery.Visible = True

                Case teRX_COMMANDS.E_TX_CMD_DATA_RX
                    ' From here on non-command bytes are remote keys; see the 0-byte handling in
                    ' SerialPort1_DataReceived.
                    ReceiveData = 1

                Case teRX_COMMANDS.E_TX_CMD_ARTIST
                    ' Reached only while Header is ARTIST, which is set after a track title has
                    ' been written; the artist text follows it and Header returns to DATA_RX.
                    txtArtist.Text = AxWindowsMediaPlayer1.currentMedia.getItemInfo("Artist")
                    If txtArtist.TextLength = 0 Then
                        txtArtist.Text = "Not Available"
                    End If
                    SerialPort1.Write(txtArtist.Text)
                    cmdUnpair.Enabled = False
                    cmdUnpair.Visible = False
                    Header = teRX_COMMANDS.E_TX_CMD_DATA_RX

                Case teRX_COMMANDS.E_TX_CMD_WARMSTART
                    ' A warm start restores an existing pairing: guDeviceDiscovery makes the name
                    ' that follows be shown without the pairing question, and stopping Timer1
                    ' keeps the 10 s start timeout from closing the port.
                    guDeviceDiscovery = 1
                    gbDeviceNameProcess = 1
                    Timer1.Stop()
                    cbComPort.Enabled = False
                    cbDeviceType.Enabled = False
                    cmdStartDongle.Enabled = False
                    txtArtist.Enabled = False

                    txtTrack.Enabled = False
                    cmdSelectMP3.Enabled = False
                    AxWindowsMediaPlayer1.Visible = False
                    gbTargetEmulator.Visible = True
                    cmdUnpair.Enabled = True
                    cmdUnpair.Visible = True
                    cmdDiscovery.Visible = False

                Case teRX_COMMANDS.E_TX_CMD_DISCOVERED
                    ' Ends the 60 s discovery timeout started by cmdDiscovery_Click; Header is
                    ' left unchanged.
                    Timer1.Stop()
                    cmdDiscovery.Enabled = True
                    lblStatus.Text = "Device discovered. Confirm pairing on remote control or click Discovery Response Mode"

                Case teRX_COMMANDS.E_TX_CMD_WARMFAILED
            End Select
            ' else store the data in the structure
        ElseIf gbDeviceNameProcess = 1 Then

            ' ChrW maps each byte value to the character with that code, e.g. 65 becomes A. After
            ' the sixteenth byte the counter resets and collection stops; a shorter name leaves
            ' collection open until more bytes arrive.
            guByteCntr = guByteCntr + 1
            gzDeviceName = gzDeviceName & ChrW(mydata)
            If guByteCntr = 16 Then

                gbDeviceNameProcess = 0
                guByteCntr = 0

                ' 0 means a fresh discovery, so the user is asked; 1 means a warm start, so the
                ' name is accepted directly and the flag cleared.
                If guDeviceDiscovery = 0 Then
                    Dim guAnswer As Integer
                    lblStatus.Text = "Pairing"
                    guAnswer = MsgBox("Do you want to pair to the following device:" & vbCr & _
                                    "          " & gzDeviceName, vbQuestion + vbYesNo, _
                                    "Pair Request")

                    ' On Yes the dongle is sent two characters and Header moves to DATA_RX so its
                    ' DATA_RX byte is accepted. gzDeviceName is emptied on every path through this
                    ' block so the next name starts fresh.
                    If guAnswer = vbYes Then
                        cmdDiscovery.Visible = False
                        lblPair1.Text = "1) " & gzDeviceName
                        SerialPort1.Write("s")
                        txtArtist.Enabled = True

                        txtTrack.Enabled = True
                        cmdSelectMP3.Enabled = True
                        AxWindowsMediaPlayer1.Visible = True
                        cmdUnpair.Enabled = True
                        cmdUnpair.Visible = True
                        Header = teRX_COMMANDS.E_TX_CMD_DATA_RX
                        lblStatus.Text = "Select media file to play"
                        SerialPort1.Write("z")
                        gzDeviceName = ""
                    Else
                        ' Declining is handled like an unpair request.
                        Header = teRX_COMMANDS.E_TX_CMD_UNPAIR
                        SerialPort1.Write("t")
                        gzDeviceName = ""
                    End If
                Else

                    guDeviceDiscovery = 0
                    lblPair1.Text = "1) " & gzDeviceName
                    txtArtist.Enabled = True
                    txtTrack.Enabled = True
                    cmdSelectMP3.Enabled = True
                    AxWindowsMediaPlayer1.Visible = True
                    Header = teRX_COMMANDS.E_TX_CMD_DATA_RX
                    lblStatus.Text = "Select media file to play"
                    gzDeviceName = ""

                End If
            End If
        ElseIf DeviceType = teDevice_Type.MEDIAPLAYER And ReceiveData = 1 Then
            ' SendKeys targets whichever window is active, including the file dialog Timer2 opens;
            ' byte values with no case here are ignored.
            Select Case mydata
                Case 0
                ' Volume +
                Case 65
                    AxWindowsMediaPlayer1.settings.volume = AxWindowsMediaPlayer1.settings.volume + 1
                Case 66
                    AxWindowsMediaPlayer1.settings.volume = AxWindowsMediaPlayer1.settings.volume - 1
                Case 70
                    AxWindowsMediaPlayer1.Ctlcontrols.pause()

                Case 72
                    AxWindowsMediaPlayer1.Ctlcontrols.fastReverse()

                Case 73
                    AxWindowsMediaPlayer1.Ctlcontrols.fastForward()

                Case 68
                    AxWindowsMediaPlayer1.Ctlcontrols.play()

                Case 69
                    AxWindowsMediaPlayer1.Ctlcontrols.stop()

                Case 2
                    SendKeys.SendWait("{DOWN}")

                Case 1
                    SendKeys.SendWait("{UP}")
                Case 3
                    SendKeys.SendWait("+{TAB}")
                Case 4
                    SendKeys.SendWait("{TAB}")

                Case 64
                    ' Closing is left to Timer2, outside the DataReceived handler.
                    guClose = 1

            End Select
        End If
    End Sub

    Private Sub cmdSelectMP3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectMP3.Click

        ofd1.InitialDirectory = "C:\OBSARIA_ZigBee_RF4CE\"
        ofd1.Filter = "mp3 Files (*.mp3)|*.mp3"

        With ofd1
            ' SendKeys.Send queues Shift+Tab twice before the modal dialog opens; the keys are
            ' processed once the dialog is up.
            SendKeys.Send("+{tab 2}")
            ' A cancelled dialog plays nothing.
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
        End With

        'Plays the music

        AxWindowsMediaPlayer1.URL = ofd1.FileName
        lblStatus.Text = "Running"
        AxWindowsMediaPlayer1.Ctlcontrols.play()
        ' With the title written and Header set to ARTIST, the dongle's ARTIST byte (8) next
        ' triggers sending the artist name.
        txtTrack.Text = AxWindowsMediaPlayer1.Ctlcontrols.currentItem.getItemInfo("Title")
        SerialPort1.Write(txtTrack.Text)
        Header = teRX_COMMANDS.E_TX_CMD_ARTIST

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Header tells which wait timed out: NET_STARTED means no reply after Start within 10 s,
        ' ASS_REQ means no discovery result within 60 s.
        If Header = teRX_COMMANDS.E_TX_CMD_NET_STARTED Or Header = teRX_COMMANDS.E_TX_CMD_WARMFAILED Then
            ' Tell the user dongle not found and update the status
            SerialPort1.Close()
            Timer1.Stop()
            MsgBox("No response from dongle, please check selected COM" & Chr(13) & "port and try again ", vbExclamation, "Dongle not found")
            lblStatus.Text = "Select configuration required"
        ElseIf Header = teRX_COMMANDS.E_TX_CMD_ASS_REQ Then
            Timer1.Stop()
            MsgBox("No discovery request received. Please try again ", vbExclamation, "Discovery Request")
            cmdDiscovery.Enabled = True
            lblStatus.Text = "Click Discovery Response Mode button to enter discovery mode"
        End If

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' Mono runs no Tick inside the same timer's Tick, so the dialog is opened by a call of this
        ' Sub after the tick returns, and Timer2 goes on ticking while the dialog is open.
        If guOpenFD = 1 And sender Is Timer2 Then
            ' Passing Me as sender is what marks the posted call, so it takes the ElseIf branch.
            BeginInvoke(New EventHandler(AddressOf Timer2_Tick), Me, e)
        ElseIf guOpenFD = 1 Then
            guOpenFD = 0
            ' guIsOpenFD marks the dialog as open so further 0 bytes request Enter instead of
            ' another dialog.
            guIsOpenFD = 1
            ofd1.InitialDirectory = "C:\OBSARIA_ZigBee_RF4CE\"
            ofd1.Filter = "mp3 Files (*.mp3)|*.mp3"

            Dim guAnswer As Integer
            With ofd1
                ' Seven Tabs are queued before the dialog opens, to move focus within it once
                ' shown.
                SendKeys.Send("{tab}{tab}{tab}{tab}{tab}{tab}{tab}")
                guAnswer = .ShowDialog()
            End With

            ' Cleared as soon as the modal dialog returns and before any early exit, so the next 0
            ' byte opens a new dialog.
            guIsOpenFD = 0
            ' A cancelled dialog plays nothing.
            If guAnswer <> DialogResult.OK Then Exit Sub

            'Plays the music

            AxWindowsMediaPlayer1.URL = ofd1.FileName
            lblStatus.Text = "Running"
            txtTrack.Text = AxWindowsMediaPlayer1.Ctlcontrols.currentItem.getItemInfo("Title")
            AxWindowsMediaPlayer1.Ctlcontrols.play()
            SerialPort1.Write(txtTrack.Text)
            Header = teRX_COMMANDS.E_TX_CMD_ARTIST

        End If
        ' guEnter is only cleared here, so one set just before the dialog closes stays pending
        ' until a dialog is open again.
        If guIsOpenFD = 1 And guEnter = 1 Then
            SendKeys.Send("{enter}")
            guEnter = 0
        End If
        If guClose = 1 Then
            ' Closing happens here rather than in the receive path; FormClosed then sends its
            ' final character.
            Me.Close()
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If SerialPort1.IsOpen = True Then
            SerialPort1.Write("y")
        End If
    End Sub

    Private Sub cmdUnpair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnpair.Click
        AxWindowsMediaPlayer1.Ctlcontrols.stop()
        ' The dongle's UNPAIR reply then resets the display.
        Header = teRX_COMMANDS.E_TX_CMD_UNPAIR
        SerialPort1.Write("t")
    End Sub

    Private Sub cmdDiscovery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDiscovery.Click
        Header = teRX_COMMANDS.E_TX_CMD_ASS_REQ
        ' Unsent output is dropped so the request character is the next thing the dongle receives,
        ' and Header ASS_REQ lets the reply byte 4 start name collection.
        SerialPort1.DiscardOutBuffer()
        SerialPort1.Write("r")
        lblStatus.Text = "Press OK on remote to scan"
        cmdDiscovery.Enabled = False
        ' Discovery gets 60 s, against 10 s for the start reply.
        Timer1.Interval = 60000
        Timer1.Start()

    End Sub

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick

        ' Fills the artist box from the current item once, then stops itself.
        txtArtist.Text = AxWindowsMediaPlayer1.Ctlcontrols.currentItem.getItemInfo("Artist")
        If txtArtist.TextLength = 0 Then
            txtArtist.Text = "Not Avaliable"
        End If
        Timer3.Stop()

    End Sub

    ''' <summary>
    ''' Makes sure the folder used as the dialogs' starting directory exists; errors go to the
    ''' console and are otherwise ignored, so a failure does not stop Load.
    ''' </summary>
    Sub CreateDirectory()
        Dim filePath As String = "c:\OBSARIA_ZigBee_RF4CE"

        Try
            If Directory.Exists(filePath) Then Exit Try
            Directory.CreateDirectory(filePath)
        Catch ex As Exception
            Console.Write(ex.ToString())
        End Try
    End Sub

End Class
