''' <summary>The ADIS16000 network forms, opened from the main window's Network menu.</summary>
<Collection("Main window")>
Public Class NetworkTests
    ' The base and sensors 1 and 2 on channel 3, sensor 4 on channel 7, a sensor with no ID on channel 3.
    Private ReadOnly network As String() = {"product = 16000", "TX_POWER_CTRL_16K = 0xC31F", "sensor = 1, 3, joined", "sensor = 2, 3, joined", "sensor = 4, 7, left", "sensor = 0, 3, left"}

    ''' <summary>The sensors that the network form shows Active, as "1,2".</summary>
    Private Function ActiveRows(ByVal form As FormNetwork) As String
        ' Only rows 1 to 6 of column 1 are checked, and each row number is reported as the sensor
        ' number, so the label row 0 never counts. An empty cell just fails the comparison.
        Return String.Join(",", Enumerable.Range(1, 6).Where(Function(row) CStr(form.dg1(1, row).Value) = "Active"))
    End Function

    Private Sub Click(ByVal form As FormNetwork, ByVal row As Integer, ByVal button As Button)
        ' Setting CurrentCell selects the sensor the way a user's click on that row does. The
        ' button then acts on that row.
        form.dg1.CurrentCell = form.dg1(1, row)
        button.PerformClick()
    End Sub

    <Fact>
    Public Sub ScanAddRemoveAndErase_ChangeTheSensorsOnTheNetwork()
        UseStandIn(network)
        Connect(ControlType.ADIS16000)
        Dim seen As New List(Of String)
        OnceShown(Of FormNetwork)(Sub(f)
                                      seen.Add(ActiveRows(f))
                                      ' Detect All on the starting network leaves "1,2". Sensors 4
                                      ' and 0 are listed as left, and the scan does not make them
                                      ' active.
                                      f.ButtonDetectAll.PerformClick()
                                      seen.Add(ActiveRows(f))
                                      ' Sensor 5 is not in the settings at all, yet adding it
                                      ' succeeds and produces the first expected message.
                                      Click(f, 5, f.ButtonAddSensor)
                                      seen.Add(ActiveRows(f))
                                      ' Adding sensor 1, which is already active, is refused with
                                      ' the "already active" message. Removing sensor 2 with its
                                      ' ID kept then leaves "1,5".
                                      Click(f, 1, f.ButtonAddSensor)
                                      Click(f, 2, f.ButtonRemoveSensorPreserveID)
                                      seen.Add(ActiveRows(f))
                                      ' Removing sensor 1 leaves "5". The second removal, just
                                      ' below, reports that sensor 1 is not on the network.
                                      Click(f, 1, f.ButtonRemoveSensor)
                                      seen.Add(ActiveRows(f))
                                      Click(f, 1, f.ButtonRemoveSensor)
                                      ' Sensor 3 was never in the network, so removing it is
                                      ' refused. Detect All then brings back sensor 2, whose ID
                                      ' was kept, but not sensor 1, which was removed without
                                      ' keeping it, giving "2,5".
                                      Click(f, 3, f.ButtonRemoveSensorPreserveID)
                                      f.ButtonDetectAll.PerformClick()
                                      seen.Add(ActiveRows(f))
                                      ' With no click, the buttons act on the highlighted sensor 2.
                                      seen.Add(f.dg1.SelectedCells(0).RowIndex.ToString())
                                      ' With no row set, the removal acts on the highlighted
                                      ' sensor 2 and keeps its ID, leaving only "5".
                                      f.ButtonRemoveSensorPreserveID.PerformClick()
                                      seen.Add(ActiveRows(f))
                                      ' A click on the label row makes it current, then the grid raises CellClick: sensor 1 is meant.
                                      f.dg1.CurrentCell = f.dg1(1, 0)
                                      ' OnCellClick is protected, so it is invoked through
                                      ' reflection to raise CellClick as a real click would. The
                                      ' removal that follows produces the last expected message,
                                      ' about sensor 1.
                                      GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.dg1, {New DataGridViewCellEventArgs(1, 0)})
                                      f.ButtonRemoveSensor.PerformClick()
                                      ' Setting DialogResult closes the modal network form, so the
                                      ' menu click below can return.
                                      f.DialogResult = DialogResult.OK
                                  End Sub)

        Main.NetworkToolStripMenuItem.PerformClick()

        ' The entries are the script's snapshots, in the order they were taken.
        Assert.Equal({"1,2", "1,2", "1,2,5", "1,5", "5", "2,5", "2", "5"}, seen)
        Assert.Equal({"Sensor # ( 5 ) was added to the network", "Sensor # ( 1 ) is already active.",
                      "Sensor # ( 1 ) is Not on the Network.", "Sensor # ( 3 ) is Not on the Network.",
                      "Sensor # ( 1 ) is Not on the Network."}, Messages)
    End Sub

    <Fact>
    Public Sub AddSensor_ShowsItsMessageOnScreenWhileItWaitsAndNoneAfter()
        UseStandIn(network)
        Connect(ControlType.ADIS16000)
        ' Each tick reads the screen under the message's label: its text, when dark text pixels are there.
        ' Then it activates the network form, as a user's click on it does. With a window manager running,
        ' the network form (a dialog) stays active, and Mono ignores the message's Close.
        Dim onScreen As New List(Of String)
        Dim networkForm As FormNetwork = Nothing
        ' The count starts at -1, so it fails the zero check below unless the script actually
        ' counted the open messages.
        Dim leftOnScreen As Integer = -1
        Dim look As New Timer With {.Interval = 200}
        AddHandler look.Tick, Sub()
                                  ' Only visible message forms are sampled, so a form that is
                                  ' still open but hidden is not read.
                                  For Each message As FormMessage In Application.OpenForms.OfType(Of FormMessage)().Where(Function(m) m.Visible)
                                      Dim label As Label = message.Controls.OfType(Of Label)().First()
                                      Dim area As Drawing.Rectangle = label.RectangleToScreen(label.ClientRectangle)
                                      ' The bitmap has the label's size and is filled from the
                                      ' label's position on screen. It therefore holds what is
                                      ' really drawn there, including any window that covers the
                                      ' label.
                                      Using shot As New Drawing.Bitmap(area.Width, area.Height), g As Drawing.Graphics = Drawing.Graphics.FromImage(shot)
                                          g.CopyFromScreen(area.Location, Drawing.Point.Empty, area.Size)
                                          ' A single pixel with brightness below 0.3 is enough for
                                          ' the label to count as showing its text.
                                          Dim dark As Boolean = (From x In Enumerable.Range(0, area.Width), y In Enumerable.Range(0, area.Height)
                                                                 Where shot.GetPixel(x, y).GetBrightness() < 0.3F).Any()
                                          If dark Then onScreen.Add(label.Text)
                                      End Using
                                  Next
                                  networkForm.Activate()
                              End Sub
        OnceShown(Of FormNetwork)(Sub(f)
                                      networkForm = f
                                      look.Start()
                                      Click(f, 5, f.ButtonAddSensor)
                                      look.Stop()
                                      ' The visible messages are counted right after the add
                                      ' returns and before the dialog closes, so a message still
                                      ' showing then fails the zero check.
                                      leftOnScreen = Application.OpenForms.OfType(Of FormMessage)().Count(Function(m) m.Visible)
                                      f.DialogResult = DialogResult.OK
                                  End Sub)

        ' The window manager of the README's start runs while the job does.
        Using windowManager As Process = Process.Start("openbox")
            ' The 1 s pause gives the window manager time to start before the forms open.
            Threading.Thread.Sleep(1000)
            Try
                Main.NetworkToolStripMenuItem.PerformClick()
            Finally
                windowManager.Kill()
                ' WaitForExit returns only once the process has ended, so it is gone before the
                ' assertions run.
                windowManager.WaitForExit()
            End Try
        End Using

        ' Ticks come every 200 ms, so 10 to 25 sightings of the text mean the message stayed on
        ' screen for about 2 to 5 seconds of the add.
        Assert.InRange(onScreen.Where(Function(text) text = "Setting up sensor #5 on the  network.").Count(), 10, 25)
        Assert.Equal(0, leftOnScreen)
        ' Only the result of the add is recorded as a message. The setup text was checked on
        ' screen.
        Assert.Equal({"Sensor # ( 5 ) was added to the network"}, Messages)
    End Sub

    <Fact>
    Public Sub SetChannel_MovesTheActiveSensorsAndTheBase()
        UseStandIn(network)
        Connect(ControlType.ADIS16000)
        Dim shownChannel As String = Nothing
        Dim baseAfterRefusals As UInteger
        Dim usableAfterFailure As Boolean
        Dim seen As String = Nothing
        OnceShown(Of FormNetwork)(Sub(f)
                                      OnceShown(Of FormNetworkChannel)(Sub(c)
                                                                           shownChannel = c.TextBoxChannel.Text
                                                                           ' "abc" and "" are refused as not integers, and "51"
                                                                           ' as above 50, which gives the three expected
                                                                           ' messages in that order.
                                                                           For Each entry In {"abc", "", "51"}
                                                                               c.TextBoxChannel.Text = entry
                                                                               c.ButtonSetChannel.PerformClick()
                                                                           Next
                                                                           ' This is read after the refusals to show that none
                                                                           ' of them changed the base from its starting value
                                                                           ' of 0xC31F.
                                                                           baseAfterRefusals = DeviceRegister("TX_POWER_CTRL_16K")
                                                                           ' The board is gone: the first register access throws.
                                                                           Dim device As adisInterface.IDutInterface = Dut
                                                                           Dut = Nothing
                                                                           c.TextBoxChannel.Text = "7"
                                                                           ' The exception is caught here so the script can go
                                                                           ' on. Dut is restored right after, so the later
                                                                           ' click reaches the device again.
                                                                           Try
                                                                               c.ButtonSetChannel.PerformClick()
                                                                           Catch ex As NullReferenceException
                                                                           End Try
                                                                           Dut = device
                                                                           ' The dialog counts as usable only if the button is
                                                                           ' enabled and Busy is false after the failed
                                                                           ' attempt.
                                                                           usableAfterFailure = c.ButtonSetChannel.Enabled And Not c.Busy
                                                                           ' So that the dialog closes even where the failure left it busy.
                                                                           c.Busy = False
                                                                           ' With the device back, channel 7 is set. Starting
                                                                           ' from 0xC31F, the low bits 0x1F are kept, channel 7
                                                                           ' goes in as 0x700, and the 0xC000 bits are cleared,
                                                                           ' giving 0x71F.
                                                                           c.ButtonSetChannel.PerformClick()
                                                                           c.DialogResult = DialogResult.OK
                                                                       End Sub)
                                      ' This click opens the channel dialog, so the inner
                                      ' OnceShown above had to be registered before it.
                                      f.ButtonChangeChannel.PerformClick()
                                      ' Sensor 4, which was listed as left on channel 7, is
                                      ' expected to show as active together with sensors 1 and 2.
                                      seen = ActiveRows(f)
                                      f.DialogResult = DialogResult.OK
                                  End Sub)

        Main.NetworkToolStripMenuItem.PerformClick()

        ' Only the channel field (bits 8-13) counts; the low five bits are kept, the rest cleared.
        Assert.Equal("3", shownChannel)
        Assert.Equal({"Channel number must be a unitary integer.", "Channel number must be a unitary integer.",
                      "ERROR, channelNumber > 50; sub writeChannel"}, Messages)
        Assert.Equal(&HC31FUI, baseAfterRefusals)
        Assert.True(usableAfterFailure)
        Assert.Equal(&H71FUI, DeviceRegister("TX_POWER_CTRL_16K"))
        Assert.Equal("1,2,4", seen)
    End Sub

    <Fact>
    Public Sub ScanAllChannels_MarksTheSensorsOfEachChannelAndPausesAfterIt()
        ' The base starts on channel 5 (0x0500). Sensor 1 is on channel 0 and sensor 3 on channel
        ' 1, and both are listed as left.
        UseStandIn("product = 16000", "TX_POWER_CTRL_16K = 0x0500", "sensor = 1, 0, left", "sensor = 3, 1, left")
        Connect(ControlType.ADIS16000)
        Dim grids As New List(Of String)
        Dim seen As String = Nothing
        Dim pressPause As New Timer With {.Interval = 100}
        AddHandler pressPause.Tick, Sub()
                                        Dim search As FormNetworkSearch = Application.OpenForms.OfType(Of FormNetworkSearch)().FirstOrDefault()
                                        ' Pause is pressed whenever the search form is open with
                                        ' Pause enabled, so each Start below covers one channel
                                        ' before it stops.
                                        If search IsNot Nothing AndAlso search.ButtonPause.Enabled Then search.ButtonPause.PerformClick()
                                    End Sub
        OnceShown(Of FormNetwork)(Sub(f)
                                      OnceShown(Of FormNetworkSearch)(Sub(s)
                                                                          pressPause.Start()
                                                                          For Each press In {1, 2}
                                                                              s.ButtonStart.PerformClick()
                                                                              ' Each grid row is a channel, and columns 2 to 7 are
                                                                              ' sensors 1 to 6. After the first press only channel
                                                                              ' 0 has results, with "1" for sensor 1 and "na"
                                                                              ' elsewhere. After the second, channel 1 shows "3"
                                                                              ' in sensor 3's column. Rows not yet scanned stay
                                                                              ' blank.
                                                                              grids.Add(s.ButtonStart.Text & ": " & String.Join(" ", Enumerable.Range(0, 3).Select(Function(row) String.Join(",", Enumerable.Range(2, 6).Select(Function(col) CStr(s.DataGridView1(col, row).Value).Trim())))))
                                                                          Next
                                                                          pressPause.Stop()
                                                                          s.DialogResult = DialogResult.OK
                                                                      End Sub)
                                      f.ButtonSearchChannels.PerformClick()
                                      seen = ActiveRows(f)
                                      f.DialogResult = DialogResult.OK
                                  End Sub)

        Main.NetworkToolStripMenuItem.PerformClick()

        Assert.Equal({"Resume: 1,na,na,na,na,na ,,,,, ,,,,,", "Resume: 1,na,na,na,na,na na,na,3,na,na,na ,,,,,"}, grids)
        ' The base ends on channel 1, the last channel scanned. That gives 0x100, because the low
        ' five bits of 0x0500 are zero and the rest is cleared.
        Assert.Contains("The adis16000 channel has been set to ( 1 )", Assert.Single(Messages))
        Assert.Equal(&H100UI, DeviceRegister("TX_POWER_CTRL_16K"))
        ' Only sensor 3, the one found on channel 1, shows as active on the network form.
        Assert.Equal("3", seen)
    End Sub

    <Fact>
    Public Sub Adis16227_AnswersTheNetworkButtonsItself()
        UseStandIn("product = 16227")
        Connect(ControlType.ADis16227)
        OnceShown(Of FormNetwork)(Sub(f)
                                      ' On an ADIS16227, Detect All only shows the message checked
                                      ' below.
                                      f.ButtonDetectAll.PerformClick()
                                      f.DialogResult = DialogResult.OK
                                  End Sub)

        Main.NetworkToolStripMenuItem.PerformClick()

        Assert.Equal({"adis16228 cannot detect all sensors"}, Messages)
    End Sub

    <Fact>
    Public Sub TestSensorAndClearActiveSensors_FollowTheExpectedSensId()
        UseStandIn("product = 16000", "sensor = 1, 3, joined", "sensor = 2, 3, joined", "sensor = 3, 3, left")
        Dim device As adisVibeControlBase = Connect(ControlType.ADIS16000).DUTcommand

        ' Joined sensor n answers SENS_ID 0xAD00 + n; a silent test leaves sensor n selected.
        Assert.True(device.TestSensor(1, False))
        ' Sensor 3 is listed as left, so it does not answer the expected SENS_ID and the test
        ' returns False.
        Assert.False(device.TestSensor(3, False))
        Assert.Equal(3, device.SensorSelected)
        ' The count of 2 comes from the joined sensors 1 and 2. Testing sensor 3 did not add it.
        Assert.Equal(2, device.SensorsOnNetwork.countActive)

        ' Clearing resets the active count but keeps the selection on sensor 3.
        device.ClearActiveSensors()

        Assert.Equal(0, device.SensorsOnNetwork.countActive)
        Assert.Equal(3, device.SensorSelected)
        ' After the clear, sensor 2 fails the test even though it is still joined.
        Assert.False(device.TestSensor(2, False))
    End Sub
End Class
