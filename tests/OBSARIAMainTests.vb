' Drives the real form as a user and the dongle would: the form's serial port is one end of a pty
' pair from socat, and the test holds the other end as the dongle. Runs under X with a window
' manager, which SendKeys needs, and with stubs/ptyioctl.so preloaded (see tests/run).
<TestFixture, Timeout(60000)>
Public Class OBSARIAMainTests

    ''' <summary>
    ''' The form's end of the socat pty pair. The path sits under /dev, so the form lists it among
    ''' its serial ports, which the first test checks.
    ''' </summary>
    Const FormPort As String = "/dev/ttyUSB9"
    ''' <summary>
    ''' The test holds this end as the dongle. socat links it to FormPort, so bytes written here
    ''' reach the form, and the form's bytes are read here.
    ''' </summary>
    Const DonglePort As String = "/tmp/rf4ce-test-dongle"
    ''' <summary>
    ''' Written as plain text after the pairing bytes. The form shows it in lblPair1 as "1) "
    ''' followed by this name.
    ''' </summary>
    Const RemoteName As String = "Remote-Ctrl-0001"

    Private socat As Process
    Private dongle As IO.Ports.SerialPort
    ''' <summary>
    ''' Created and run on uiThread in ShowForm. Every read or change of its controls goes through
    ''' Invoke or BeginInvoke, as OnForm and Click do.
    ''' </summary>
    Private form As WindowsApplication1.OBSARIAMain
    Private uiThread As Threading.Thread
    Private taggedSong As String
    Private songWithoutArtist As String

    <OneTimeSetUp>
    Public Sub StartLink()
        ' Both ends are raw with echo off. The form's bytes reach the dongle end unchanged, and
        ' nothing written is echoed back into what Expect reads.
        socat = Process.Start("socat", "pty,raw,echo=0,link=" & FormPort & " pty,raw,echo=0,link=" & DonglePort)
        ' form is still Nothing here, so WaitFor runs this check on the test thread instead of
        ' invoking it on a form.
        WaitFor(Function() IO.File.Exists(FormPort) And IO.File.Exists(DonglePort))
        taggedSong = MakeMp3("song.mp3", "Test Song", "Test Band")
        ' Nothing leaves the file with no performer, so the player stub's getItemInfo("Artist")
        ' gives an empty string.
        songWithoutArtist = MakeMp3("lone.mp3", "Lone Song", Nothing)
    End Sub

    <OneTimeTearDown>
    Public Sub StopLink()
        ' SIGTERM, so that socat removes its links.
        Process.Start("kill", socat.Id.ToString()).WaitForExit()
    End Sub

    <SetUp>
    Public Sub ShowForm()
        dongle = New IO.Ports.SerialPort(DonglePort, 115200)
        dongle.Open()
        ' The "y" that the last test's form sent as it closed is not this test's.
        Threading.Thread.Sleep(300)
        ' Drops whatever arrived during the pause, so Expect in this test sees only bytes sent
        ' after this test's form is created.
        dongle.DiscardInBuffer()
        Dim shown As New Threading.ManualResetEvent(False)
        uiThread = New Threading.Thread(
            Sub()
                form = New WindowsApplication1.OBSARIAMain()
                AddHandler form.Shown, Sub() shown.Set()
                Application.Run(form)
            End Sub)
        ' Windows Forms and its file dialog need a single-threaded apartment, so the thread is set
        ' to STA before it starts.
        uiThread.SetApartmentState(Threading.ApartmentState.STA)
        uiThread.Start()
        ' Shown fires once the form is first displayed. From then on the form's handle exists, so
        ' Invoke and BeginInvoke can reach it.
        Assert.That(shown.WaitOne(20000), "the form did not show")
    End Sub

    <TearDown>
    Public Sub CloseForm()
        ' A test that ends the program with byte 64 has already stopped uiThread, so nothing is
        ' posted then.
        If uiThread.IsAlive Then form.BeginInvoke(New Action(
            Sub()
                ' The list is copied first because closing forms changes OpenForms. It is reversed
                ' so that boxes and dialogs opened last close before the main form, whose closing
                ' ends Application.Run.
                For Each openForm As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                    openForm.Close()
                Next
            End Sub))
        Assert.That(uiThread.Join(10000), "the form did not close")
        ' Closing the dongle end frees it for the next test's SetUp to open again.
        dongle.Close()
    End Sub

    <Test>
    Public Sub StartDongle_SendsQ_AndNetStartedShowsTheDisplay()
        Assert.That(Ctl(Of ComboBox)("cbComPort").Items.Contains(FormPort))
        Assert.That(Ctl(Of ComboBox)("cbDeviceType").Text, [Is].EqualTo("Media Player"))
        StartDongle()
        Assert.That(OnForm(Function() Ctl(Of ComboBox)("cbComPort").Enabled), [Is].False)
        Assert.That(Status(), [Is].EqualTo("Click Discovery Response Mode button to enter discovery mode"))
    End Sub

    <Test>
    Public Sub DiscoveryMode_SendsR_AndDiscoveredEnablesTheButton()
        StartDongle()
        Click("cmdDiscovery")
        Expect("r")
        Assert.That(OnForm(Function() Ctl(Of Button)("cmdDiscovery").Enabled), [Is].False)
        ' The button stays disabled until this byte arrives, and this byte brings the "Device
        ' discovered." status.
        Send(12)
        WaitFor(Function() Ctl(Of Button)("cmdDiscovery").Enabled)
        Assert.That(Status(), Does.StartWith("Device discovered."))
    End Sub

    <Test>
    Public Sub PairRequest_Yes_SendsSAndZ_AndShowsTheDevice()
        RequestPairing()
        Answer("Pair Request", "Yes")
        Expect("sz")
        Assert.That(OnForm(Function() Ctl(Of Label)("lblPair1").Text), [Is].EqualTo("1) " & RemoteName))
        Assert.That(OnForm(Function() Ctl(Of Button)("cmdSelectMP3").Enabled And Ctl(Of Button)("cmdUnpair").Visible))
        Assert.That(Status(), [Is].EqualTo("Select media file to play"))
    End Sub

    <Test>
    Public Sub PairRequest_No_SendsT_AndThenOnlyUnpairIsTaken()
        RequestPairing()
        Answer("Pair Request", "No")
        Expect("t")
        ' Byte 3 goes first. Afterwards only the reset that byte 9 brings, as in the Unpair test,
        ' is waited for.
        Send(3)
        Send(9)
        WaitFor(Function() Status() = "Press OK on remote to scan for devices")
        Assert.That(OnForm(Function() Ctl(Of Label)("lblPair1").Text), Does.StartWith("1) ....."))
    End Sub

    <Test>
    Public Sub WarmStart_PairsWithoutAsking()
        WarmStart()
        ' No Pair Request box opens on a warm start, so the main form is the only one open.
        Assert.That(Application.OpenForms.Count, [Is].EqualTo(1))
        ' The dongle's bytes are handled on the form's thread, so the button they show is the form's.
        Assert.That(OnForm(Function() Ctl(Of Button)("cmdUnpair").InvokeRequired), [Is].False)
        Assert.That(OnForm(Function() Ctl(Of Button)("cmdUnpair").Visible And Not Ctl(Of Button)("cmdDiscovery").Visible))
    End Sub

    <Test>
    Public Sub Unpair_ButtonStopsThePlayerAndSendsT_AndUnpairResetsTheDisplay()
        WarmStart()
        ChooseFileWithButton(taggedSong)
        Expect("Test Song")
        Click("cmdUnpair")
        Expect("t")
        ' The stub's text starts with its state, so this checks that Unpair stopped playback
        ' before the dongle answers.
        Assert.That(PlayerState(), Does.StartWith("Stopped"))
        Send(9)
        WaitFor(Function() Status() = "Press OK on remote to scan for devices")
        Assert.That(OnForm(Function() Ctl(Of Label)("lblPair1").Text), Does.StartWith("1) ....."))
        Assert.That(OnForm(Function() Ctl(Of Button)("cmdDiscovery").Visible And Ctl(Of TextBox)("txtTrack").Text = ""))
    End Sub

    <Test>
    Public Sub SelectMediaFile_PlaysItAndSendsTheTitle_AndArtistSendsTheArtist()
        WarmStart()
        ' BeginInvoke lets the test go on while the click's handler is still inside the modal Open
        ' dialog. The returned IAsyncResult tells when that handler has finished.
        Dim selecting As IAsyncResult = Click("cmdSelectMP3")
        CancelFileDialog()
        ' A click that the closing dialog's loop takes is lost, so the first click's handler returns first.
        Assert.That(selecting.AsyncWaitHandle.WaitOne(10000), "the click did not return")
        Assert.That(PlayerState(), Does.StartWith("Stopped"))
        ChooseFileWithButton(taggedSong)
        Expect("Test Song")
        ' The stub writes the state, two spaces, then the file name, so this pins both the play
        ' state and which file was loaded.
        Assert.That(PlayerState(), Does.StartWith("Playing  song.mp3"))
        Assert.That(OnForm(Function() Ctl(Of TextBox)("txtTrack").Text), [Is].EqualTo("Test Song"))
        Send(8)
        Expect("Test Band")
        Assert.That(OnForm(Function() Ctl(Of TextBox)("txtArtist").Text), [Is].EqualTo("Test Band"))
    End Sub

    <Test>
    Public Sub Artist_OfAFileWithoutArtist_SendsNotAvailable()
        WarmStart()
        ChooseFileWithButton(songWithoutArtist)
        Expect("Lone Song")
        Send(8)
        ' The file has no performer tag, so the form sends this text instead of an empty string.
        Expect("Not Available")
    End Sub

    <Test>
    Public Sub RemoteKeys_InDataMode_DriveThePlayer_And64ClosesTheProgram()
        WarmStart()
        ' The stub starts at volume 50, and these four bytes together must leave it at 51.
        Send(5, 65, 65, 66)
        WaitFor(Function() PlayerState().EndsWith("volume 51"))
        Send(70)
        WaitFor(Function() PlayerState().StartsWith("Paused"))
        Send(68)
        WaitFor(Function() PlayerState().StartsWith("Playing"))
        Send(69)
        WaitFor(Function() PlayerState().StartsWith("Stopped"))
        ' The form sends "y" and its thread ends, so CloseForm later finds uiThread stopped.
        Send(64)
        Expect("y")
        Assert.That(uiThread.Join(10000), "the program did not close")
    End Sub

    <Test>
    Public Sub RemoteFileSelection_ZeroOpensTheDialog_AndAFurtherZeroAcceptsIt()
        WarmStart()
        ' The 0 after the 5 opens the Open dialog. Cancelling it returns the form to waiting for a
        ' file.
        Send(5, 0)
        CancelFileDialog()
        Send(0)
        TypeFileName(WaitForForm("Open"), taggedSong)
        ' With the name typed, this 0 accepts the dialog instead of opening a new one.
        Send(0)
        Expect("Test Song")
        Assert.That(Status(), [Is].EqualTo("Running"))
    End Sub

    <Test>
    Public Sub StartDongle_WithNoReply_SaysDongleNotFound_AndClosesThePort()
        ' No reply byte is sent, so the form gives up on its own. Its message box can come later
        ' than the usual ten seconds, hence the 20000 timeout.
        StartDongle(reply:=False)
        Answer("Dongle not found", "OK", 20000)
        WaitFor(Function() Status() = "Select configuration required")
        ' The port was closed, so Start Dongle can open it again.
        Click("cmdStartDongle")
        Expect("q")
    End Sub

    <Test>
    Public Sub StartDongle_OnAPortThatCannotBeOpened_SaysDongleNotFound()
        ' A port that was listed when the form loaded and has gone since.
        form.Invoke(New Action(Sub() Ctl(Of ComboBox)("cbComPort").SelectedIndex = Ctl(Of ComboBox)("cbComPort").Items.Add("/dev/ttyUSB8")))
        ' No pty backs /dev/ttyUSB8, so opening it fails and the same message box follows.
        Click("cmdStartDongle")
        Answer("Dongle not found", "OK")
        WaitFor(Function() Status() = "Select configuration required")
    End Sub

    ' --- helpers: the user's clicks and answers, and the dongle's bytes ---

    Private Sub StartDongle(Optional ByVal reply As Boolean = True)
        ' Set through Invoke because the combo box belongs to the form's thread.
        form.Invoke(New Action(Sub() Ctl(Of ComboBox)("cbComPort").SelectedItem = FormPort))
        Click("cmdStartDongle")
        Expect("q")
        If reply Then
            Send(3)
            WaitFor(Function() Ctl(Of GroupBox)("gbTargetEmulator").Visible)
        End If
    End Sub

    Private Sub RequestPairing()
        StartDongle()
        Click("cmdDiscovery")
        Expect("r")
        ' After these bytes the remote's name arrives as text, and the form then asks in a Pair
        ' Request box.
        Send(12, 4)
        dongle.Write(RemoteName)
    End Sub

    Private Sub WarmStart()
        StartDongle()
        ' Byte 10 followed by the name leads straight to the paired display, with no box to
        ' answer.
        Send(10)
        dongle.Write(RemoteName)
        WaitFor(Function() Status() = "Select media file to play")
        Assert.That(OnForm(Function() Ctl(Of Label)("lblPair1").Text), [Is].EqualTo("1) " & RemoteName))
    End Sub

    Private Sub ChooseFileWithButton(ByVal path As String)
        Click("cmdSelectMP3")
        TypeFileName(WaitForForm("Open"), path)
        Answer("Open", "Open")
    End Sub

    ' Cancelling plays nothing, and the form waits for a file as before.
    Private Sub CancelFileDialog()
        Answer("Open", "Cancel")
        WaitFor(Function() Application.OpenForms.Count = 1)
        Assert.That(Status(), [Is].EqualTo("Select media file to play"))
    End Sub

    Private Sub TypeFileName(ByVal dialog As Form, ByVal path As String)
        ' The keys that the program sends as it opens a dialog (tabs) land first; the path is typed
        ' after them.
        Threading.Thread.Sleep(1500)
        form.Invoke(New Action(
            Sub()
                ' The dialog runs on the form's thread, so its controls are searched through
                ' Invoke like the form's own.
                Dim label As Label = All(dialog).OfType(Of Label)().First(Function(l) l.Text = "File name:")
                ' The file name box is the combo box on the same row as its label, found by an
                ' equal Top.
                Dim fileName As ComboBox = All(dialog).OfType(Of ComboBox)().First(Function(c) c.Top = label.Top)
                fileName.Focus()
                fileName.Text = path
            End Sub))
    End Sub

    Private Sub Answer(ByVal title As String, ByVal button As String, Optional ByVal timeout As Integer = 10000)
        Dim box As Form = WaitForForm(title, timeout)
        ' A button's text can hold "&" for its access key, so "&Yes" matches "Yes". BeginInvoke
        ' keeps the test from waiting for whatever the click sets off.
        form.BeginInvoke(New Action(Sub() All(box).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = button).PerformClick()))
    End Sub

    Private Function WaitForForm(ByVal title As String, Optional ByVal timeout As Integer = 10000) As Form
        Dim found As Form = Nothing
        WaitFor(Function()
                    ' Only visible forms count, so a box that exists but is not yet shown is not
                    ' answered early. The last match stays in found for the return.
                    found = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = title And f.Visible)
                    Return found IsNot Nothing
                End Function, timeout)
        Return found
    End Function

    Private Shared Function All(ByVal parent As Control) As IEnumerable(Of Control)
        ' Depth first: each control comes before all of its descendants, so a dialog's nested
        ' labels and boxes are found.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Private Function Click(ByVal button As String) As IAsyncResult
        ' Invoke would block until a handler that opens a modal dialog returns. A posted call
        ' still runs while such a dialog's loop pumps messages.
        Return form.BeginInvoke(New Action(Sub() Ctl(Of Button)(button).PerformClick()))
    End Function

    Private Sub Send(ParamArray codes As Byte())
        dongle.Write(codes, 0, codes.Length)
        ' The pause gives the form time to handle the bytes before the next step checks its
        ' display.
        Threading.Thread.Sleep(200)
    End Sub

    Private Sub Expect(ByVal text As String)
        Dim received As String = ""
        Dim deadline As Date = Date.Now.AddSeconds(10)
        ' Stops once as many characters as expected have arrived, or after ten seconds. The assert
        ' then fails on too few, and also on extra characters that came in the same read.
        While received.Length < text.Length And Date.Now < deadline
            If dongle.BytesToRead > 0 Then received &= dongle.ReadExisting()
            Threading.Thread.Sleep(20)
        End While
        Assert.That(received, [Is].EqualTo(text))
    End Sub

    Private Function Ctl(Of T As Control)(ByVal name As String) As T
        ' Searches all nested controls. With no control of that name, indexing the empty result
        ' throws.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Function OnForm(Of T)(ByVal read As Func(Of T)) As T
        Return CType(form.Invoke(read), T)
    End Function

    Private Function Status() As String
        Return OnForm(Function() Ctl(Of Label)("lblStatus").Text)
    End Function

    Private Function PlayerState() As String
        Return OnForm(Function() Ctl(Of AxWMPLib.AxWindowsMediaPlayer)("AxWindowsMediaPlayer1").Text)
    End Function

    Private Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal timeout As Integer = 10000)
        Dim deadline As Date = Date.Now.AddMilliseconds(timeout)
        ' With no form yet, the condition runs here on the test thread. After SetUp it runs on the
        ' form's thread.
        While Not If(form Is Nothing, condition(), OnForm(condition))
            If Date.Now > deadline Then Assert.Fail("timed out waiting")
            Threading.Thread.Sleep(50)
        End While
    End Sub

    ' An mp3 of 20 silent MPEG frames, tagged through TagLib.
    Private Shared Function MakeMp3(ByVal name As String, ByVal title As String, ByVal artist As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        ' Room for 20 slots of 417 bytes each, 8340 bytes in all, left zero except for the header
        ' bytes copied below.
        Dim frames(20 * 417 - 1) As Byte
        For i As Integer = 0 To 19
            ' The same four header bytes start each slot, at offsets 0, 417, and so on up to 19 ×
            ' 417 = 7923.
            Array.Copy(New Byte() {&HFF, &HFB, &H90, 0}, 0, frames, i * 417, 4)
        Next
        IO.File.WriteAllBytes(path, frames)
        ' TagLib opens the file just written and saves the title, and the artist if given, into
        ' it.
        Using tags As TagLib.File = TagLib.File.Create(path)
            tags.Tag.Title = title
            If artist IsNot Nothing Then tags.Tag.Performers = {artist}
            tags.Save()
        End Using
        Return path
    End Function

End Class
