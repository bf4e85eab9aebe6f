''' <summary>
''' Connects to the sensor chosen in the list, sets its record mode, runs captures, draws their X, Y
''' and Z data, and opens the alarm, network and demo dialogs. ButtonConnect_Click loads the part's
''' register map and command files, fills Dut and Reg, and stores a control object in DUTcommand;
''' the other handlers do nothing until that is set. Captures run on the UI thread. PlotCaptures
''' pumps events between captures so that Stop can set stopRequested or cancel the device's wait.
''' PlotData copies the selected sensor's arrays into plotSeries, which plotArea_Paint scales and
''' draws.
''' </summary>
Public Class FormMain
    ' Late bound on purpose: adis16227control and adis16228control shadow RecordMode and other
    ' base members, so calls must reach the connected class's own members.
    Friend DUTcommand As Object
    ''' <summary>
    ''' True only while recordModeShow sets the selection, so the SelectedIndexChanged event it
    ''' raises does not write the mode back to the device.
    ''' </summary>
    Private showingMode As Boolean = False
    ''' <summary>
    ''' Cleared by each Start and Demo and set by Stop. PlotCaptures checks it after each plotted
    ''' capture.
    ''' </summary>
    Private stopRequested As Boolean = False
    ''' <summary>
    ''' True only while the Demo loop runs, so that Stop ends the network's automatic mode rather
    ''' than using the per-device cancel.
    ''' </summary>
    Private demoRunning As Boolean = False
    ' X, Y and Z of the last PlotData, as drawn.
    Friend plotSeries As Double()() = {}

    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list index is the ControlType value.
        cbxDevice.Items.AddRange([Enum].GetNames(GetType(ControlType)))
        ' Selecting by index assumes the enum values are 0, 1, 2 and so on, in the same order as
        ' their names.
        cbxDevice.SelectedIndex = ControlType.ADIS16000
    End Sub

    Private Sub ButtonConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonConnect.Click
        ' Reverses the index mapping from FormMain_Load. An unknown entry leaves the handler
        ' without connecting.
        Dim device As ControlType = CType(cbxDevice.SelectedIndex, ControlType)
        Dim partNumber As Integer
        Select Case device
            Case ControlType.ADIS16000
                partNumber = 16000
            Case ControlType.ADis16223
                partNumber = 16223
            Case ControlType.ADis16227
                partNumber = 16227
            Case ControlType.ADis16228
                partNumber = 16228
            Case Else
                Exit Sub
        End Select

        Dim board As AdisApi.AdisBase
        Dim spi As AdisApi.iSensorSpi
        Dim commands As RegMapClasses.CommandCollection
        ' A failure here shows its message and ends the handler before the menus or DUTcommand
        ' change.
        Try
            board = New AdisApi.AdisBase
            spi = New AdisApi.iSensorSpi(board)
            Dim dataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
            ' Part 16227, for example, loads Data\ADIS16227_RegMap.csv and
            ' Data\ADIS16227_Commands.csv from the program's folder.
            Reg = New RegMapClasses.RegMapCollection(Path.Combine(dataFolder, "ADIS" & partNumber & "_RegMap.csv"))
            commands = New RegMapClasses.CommandCollection(Path.Combine(dataFolder, "ADIS" & partNumber & "_Commands.csv"))
            Dut = New adisInterface.DutInterface(spi)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        End Try

        ' The mode list is hidden and cleared on every connect; only the ADIS16000 branch fills it
        ' again here.
        cbxMode.Visible = False
        cbxMode.Items.Clear()
        NetworkToolStripMenuItem.Visible = True
        AlarmsToolStripMenuItem.Visible = True
        DemoToolStripMenuItem.Visible = True
        Select Case device
            Case ControlType.ADIS16000
                DUTcommand = New adis16000control(Reg, Dut, commands, spi, board)
                RecordModeComboBoxInit(New List(Of String)(New String() {"Manual FFT", "Automatic FFT", "Manual Time Capture", "Real Time"}))
            Case ControlType.ADis16223
                DUTcommand = New adis16223control(Reg, Dut, commands, spi, board)
            Case ControlType.ADis16227
                DUTcommand = New adis16227control(Reg, Dut, commands, spi, board)
            Case ControlType.ADis16228
                DUTcommand = New adis16228control(Reg, Dut, commands, spi, board)
        End Select
        ' Must run before SclkFrequency is read below, because that check depends on the clock
        ' this call sets.
        DUTcommand.initializeDUT(partNumber, spi)
        ' These two do not show the modes themselves; they set the SPI clock only when the part
        ' number matched.
        If (device = ControlType.ADIS16000 Or device = ControlType.ADis16228) And spi.SclkFrequency <> 0 Then
            ' A zero clock keeps the mode box hidden.
            recordModeShow()
        End If
    End Sub

    Public Sub RecordModeComboBoxInit(ByVal modes As List(Of String))
        cbxMode.Items.Clear()
        cbxMode.Items.AddRange(modes.ToArray())
    End Sub

    ''' <summary>
    ''' Shows the record modes with the device's current mode selected.
    ''' </summary>
    Public Sub recordModeShow()
        showingMode = True
        ' RecordMode gives a mode name, which is matched against the strings in the list.
        cbxMode.SelectedItem = DUTcommand.RecordMode
        showingMode = False
        cbxMode.Visible = True
    End Sub

    Private Sub cbxMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxMode.SelectedIndexChanged
        If showingMode Or cbxMode.SelectedItem Is Nothing Then Exit Sub
        ' The list text becomes the device's record mode, so the names in the list must be the
        ' ones the control class accepts.
        DUTcommand.RecordMode = cbxMode.SelectedItem.ToString
    End Sub

    ''' <summary>
    ''' Captures in the chosen mode and plots it; an automatic mode goes on until Stop.
    ''' </summary>
    Private Sub ButtonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStart.Click
        If DUTcommand Is Nothing Or cbxMode.SelectedItem Is Nothing Then Exit Sub
        Dim mode As String = cbxMode.SelectedItem.ToString
        ' Only "Automatic FFT" repeats; every other mode plots at most one capture.
        Dim repeats As Boolean = (mode = "Automatic FFT")
        stopRequested = False
        ' Keeps a second Start from running while DoEvents is pumping events inside the capture
        ' loop.
        ButtonStart.Enabled = False
        ' Written before the device branches, so every device captures in the mode shown.
        DUTcommand.RecordMode = mode
        If TypeOf DUTcommand Is adis16223control Then
            ' Reads the buffers and plots by itself.
            DUTcommand.startStop("Start", mode)
        ElseIf TypeOf DUTcommand Is adis16227control Then
            DUTcommand.AquireBufData()
            DUTcommand.AutoModeOne = repeats
            PlotCaptures(Function() DUTcommand.WaitForCapture(), repeats)
        ElseIf TypeOf DUTcommand Is adis16228control Then
            DUTcommand.writeCommand("Record start/stop")
            If mode = "Real Time" Then
                DUTcommand.waitForRealTimeDataREADYPIN()
                PlotData()
            Else
                PlotCaptures(Function()
                                 ' A False from the wait ends PlotCaptures without reading the
                                 ' buffers.
                                 If Not DUTcommand.waitForGPIO2Levels() Then Return False
                                 DUTcommand.ReadBuffers()
                                 Return True
                             End Function, repeats)
            End If
        ElseIf mode = "Real Time" Then
            DUTcommand.RealTimeSamplingInitialize()
            DUTcommand.waitForRealTimeData()
            PlotData()
        Else
            DUTcommand.AquireBufDataFFT()
            PlotCaptures(Function() DUTcommand.WaitForCapture(), repeats)
        End If
        ButtonStart.Enabled = True
    End Sub

    ''' <summary>
    ''' Plots each capture that captured reports; when it repeats, clicks are taken between
    ''' captures so that Stop can be pressed.
    ''' </summary>
    Private Sub PlotCaptures(ByVal captured As Func(Of Boolean), ByVal repeats As Boolean)
        ' captured() runs before each plot, so a False on the first call plots nothing. With
        ' repeats False, the loop exits after one plot.
        Do While captured()
            PlotData()
            ' The only place a Stop click is handled while capturing.
            Application.DoEvents()
            If Not repeats Or stopRequested Then Exit Do
        Loop
    End Sub

    Private Sub ButtonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStop.Click
        If DUTcommand Is Nothing Then Exit Sub
        stopRequested = True
        ' The demo is checked first, because Demo can run whatever mode is selected.
        If demoRunning Then
            DUTcommand.AutomaticModeStopAll()
        ElseIf TypeOf DUTcommand Is adis16223control Then
            DUTcommand.startStop("Stop", cbxMode.SelectedItem)
        ElseIf TypeOf DUTcommand Is adis16228control Then
            DUTcommand.DrWaitCancel = True
        Else
            DUTcommand.CancelOp()
        End If
    End Sub

    ''' <summary>
    ''' The ADIS16000 network, through FormNetwork's default instance, which the channel forms
    ''' update; a new one opens each time.
    ''' </summary>
    Private Sub NetworkToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetworkToolStripMenuItem.Click
        If DUTcommand Is Nothing Then Exit Sub
        FormNetwork.ShowDialog(CType(DUTcommand, adisVibeControlBase))
        FormNetwork.Dispose()
    End Sub

    Private Sub AlarmsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlarmsToolStripMenuItem.Click
        If DUTcommand Is Nothing Then Exit Sub
        ' FormAlarms reads the limits in its Load handler, and Using disposes it when the dialog
        ' closes.
        Using alarms As New FormAlarms(DUTcommand)
            alarms.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The ADIS16000's network automatic mode: the active sensors capture at the interval asked
    ''' for, each capture plotted, until Stop.
    ''' </summary>
    Private Sub DemoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DemoToolStripMenuItem.Click
        If DUTcommand Is Nothing Then Exit Sub
        Dim seconds As Integer
        ' Cancel or any text that isn't an integer leaves the handler; any integer is passed on as
        ' it is.
        If Not Integer.TryParse(InputBox("Update interval in seconds", "Demo", "10"), seconds) Then Exit Sub
        stopRequested = False
        demoRunning = True
        ' The interval is set before Trigger starts the captures. The loop then runs until
        ' WaitForNetCapture returns False or Stop is pressed.
        DUTcommand.PeriodicModeSet(seconds)
        DUTcommand.Trigger()
        PlotCaptures(Function() DUTcommand.WaitForNetCapture(), True)
        demoRunning = False
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If DUTcommand Is Nothing Then Exit Sub
        Using dialog As New SaveFileDialog With {.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then SaveDataLog(dialog.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the connected device's data log, a line each.
    ''' </summary>
    Friend Sub SaveDataLog(ByVal fileName As String)
        ' GetDataLogText must return a List(Of String), or the cast throws. Each entry becomes one
        ' line, and an existing file is replaced.
        File.WriteAllLines(fileName, CType(DUTcommand.GetDataLogText(","), List(Of String)))
    End Sub

    ''' <summary>
    ''' Draws the selected sensor's X, Y and Z data of the connected device.
    ''' </summary>
    Public Sub PlotData()
        Dim sensor As adisVibeControlBase.SensorClass = CType(DUTcommand, adisVibeControlBase).Sensor(DUTcommand.SensorSelected)
        ' Clones are taken so that later captures refilling the sensor arrays do not change what a
        ' later repaint draws.
        plotSeries = New Double()() {CType(sensor.dataX.Clone, Double()), CType(sensor.dataY.Clone, Double()), CType(sensor.dataZ.Clone, Double())}
        ' Refresh paints at once, so inside the capture loop each capture is shown before the next
        ' one starts.
        plotArea.Refresh()
    End Sub

    Private Sub plotArea_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles plotArea.Paint
        ' NaN samples are left out of both the scale and the lines. An empty plotSeries, as before
        ' the first plot, draws nothing.
        Dim values As IEnumerable(Of Double) = plotSeries.SelectMany(Function(s) s).Where(Function(v) Not Double.IsNaN(v))
        If Not values.Any() Then Exit Sub
        Dim low As Double = values.Min()
        Dim high As Double = values.Max()
        ' Flat data would divide by zero. With all values 5, the range becomes 5 to 6 and the line
        ' lies at the bottom.
        If high = low Then high = low + 1
        ' The longest series sets the x spacing, so shorter series end short of the right edge.
        ' Math.Max keeps a single sample from dividing by zero.
        Dim count As Integer = plotSeries.Max(Function(s) s.Length)
        Dim w As Single = plotArea.ClientSize.Width - 1
        Dim h As Single = plotArea.ClientSize.Height - 1
        Dim colors As Color() = {Color.Blue, Color.Red, Color.Green}
        For axis As Integer = 0 To plotSeries.Length - 1
            Dim points As New List(Of PointF)
            For i As Integer = 0 To plotSeries(axis).Length - 1
                If Not Double.IsNaN(plotSeries(axis)(i)) Then
                    ' With count 101 and w 400, sample 50 lands at x = 200. A value equal to high
                    ' lands at y = 0, the top.
                    points.Add(New PointF(w * i / Math.Max(1, count - 1), CSng(h - h * (plotSeries(axis)(i) - low) / (high - low))))
                End If
            Next
            ' DrawLines needs two or more points, so a series with one valid sample is not drawn.
            If points.Count > 1 Then
                Using linePen As New Pen(colors(axis))
                    e.Graphics.DrawLines(linePen, points.ToArray())
                End Using
            End If
        Next
    End Sub
End Class
