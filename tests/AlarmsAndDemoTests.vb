''' <summary>The main window's Alarms and Demo menu items.</summary>
<Collection("Main window")>
Public Class AlarmsAndDemoTests

    ''' <summary>Opens the alarms form from the menu and runs the script on it.</summary>
    Private Sub WithAlarmsForm(ByVal script As Action(Of FormAlarms))
        ' The script is registered before the menu click below, because that click opens the form
        ' and does not return until the form closes. Setting DialogResult to OK at the end of the
        ' script closes the modal form, which lets the click return.
        OnceShown(Of FormAlarms)(Sub(f)
                                     script(f)
                                     f.DialogResult = DialogResult.OK
                                 End Sub)
        Main.AlarmsToolStripMenuItem.PerformClick()
    End Sub

    <Theory>
    <InlineData(ControlType.ADIS16000, "sensor.", "Alarm status  X: 0x0005  Y: 0x0006")>
    <InlineData(ControlType.ADis16227, "", "Alarm status  X: 0x0005  Y: 0x0006  Z: 0x0007")>
    Public Sub AlarmLimits_WrittenFromTheGridAreReadBackAfterReconnecting(ByVal device As ControlType, ByVal registerPrefix As String, ByVal status As String)
        ' Substring(4) drops the four-letter prefix of the enum name, so ADis16227 gives "16227".
        ' The three ALM_*_STAT values of 5, 6 and 7 are what the status label is expected to show
        ' as 0x0005, 0x0006 and 0x0007.
        UseStandIn("product = " & device.ToString().Substring(4), "sensor = 1, 3, joined",
                   registerPrefix & "ALM_X_STAT = 5", registerPrefix & "ALM_Y_STAT = 6", registerPrefix & "ALM_Z_STAT = 7")
        Connect(device)
        Dim written As New List(Of String)
        Dim shownStatus As String = Nothing
        WithAlarmsForm(Sub(f)
                           shownStatus = f.LabelStatus.Text
                           ' Rate option 2, level 3, and rate option 3, level 6.
                           For Each row In {14, 23}
                               For col As Integer = 2 To f.gridLimits.ColumnCount - 1
                                   ' Each limit cell gets row*100+col, so row 14, column 2 holds
                                   ' "1402". Columns 0 and 1 keep the row's option and level,
                                   ' which is why the expected row text starts with "2,3".
                                   f.gridLimits(col, row).Value = (row * 100 + col).ToString()
                               Next
                               written.Add(RowText(f, row))
                           Next
                           f.ButtonWrite.PerformClick()
                       End Sub)

        ' The device is reconnected before the form opens again, so the second form's rows must
        ' come back matching what the first form wrote.
        Connect(device)
        Dim readBack As New List(Of String)
        WithAlarmsForm(Sub(f) readBack.AddRange({RowText(f, 14), RowText(f, 23), RowText(f, 0)}))

        Assert.Equal(status, shownStatus)
        ' The ADIS16227 grid has ten columns and the ADIS16000 grid has eight, so its row text
        ' runs to 1409 instead of 1407.
        Assert.Equal(If(device = ControlType.ADis16227, "2,3,1402,1403,1404,1405,1406,1407,1408,1409", "2,3,1402,1403,1404,1405,1406,1407"), written(0))
        ' Row 0 is never edited, so it is expected back as option 0, level 1, with every limit
        ' zero.
        Assert.Equal(written.Concat({If(device = ControlType.ADis16227, "0,1,0,0,0,0,0,0,0,0", "0,1,0,0,0,0,0,0")}), readBack)
    End Sub

    Private Function RowText(ByVal f As FormAlarms, ByVal row As Integer) As String
        ' Cells are joined in column order with commas. A cell whose Value is Nothing would make
        ' ToString throw, so every compared cell must hold a value.
        Return String.Join(",", f.gridLimits.Rows(row).Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value.ToString()))
    End Function

    <Fact>
    Public Sub Demo_PlotsEachSensorCaptureAtTheIntervalUntilStop()
        ' With REC_CTRL1 = 0x0800, the raw X sample of 80 is divided by 8, giving the 10.0 checked
        ' below. The ADIS16000 Manual FFT case in CaptureTests shows the same divisor, turning 800
        ' into 100.
        UseStandIn("product = 16000", "sensor = 1, 3, joined", "sensor = 2, 3, joined", "sensor.REC_CTRL1 = 0x0800", "X = 80, 40")
        Connect(ControlType.ADIS16000)
        Dim plots As New PlotWatcher
        Dim plotTimes As List(Of Double) = plots.Times
        ' A Windows Forms timer ticks on the UI thread, so its ticks can answer the prompt and
        ' press Stop only while the Demo click below is processing messages.
        Dim operate As New Timer With {.Interval = 50}
        AddHandler operate.Tick, Sub()
                                     ' Answers the interval prompt with 2 seconds, then presses Stop after the third plot.
                                     Dim prompt As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Demo" And f.Visible)
                                     If prompt IsNot Nothing Then
                                         prompt.Controls.OfType(Of TextBox)().First().Text = "2"
                                         prompt.AcceptButton.PerformClick()
                                     ElseIf plotTimes.Count >= 3 Then
                                         operate.Stop()
                                         Main.ButtonStop.PerformClick()
                                     End If
                                 End Sub
        operate.Start()

        Main.DemoToolStripMenuItem.PerformClick()
        ' The count is taken as soon as the Demo click returns. The 2.5 s sleep and DoEvents that
        ' follow give any late plot time to appear before the counts are compared.
        Dim plotsAtStop As Integer = plotTimes.Count
        Threading.Thread.Sleep(2500)
        Application.DoEvents()
        plots.StopWatching()

        Assert.Equal(3, plotsAtStop)
        Assert.Equal(plotsAtStop, plotTimes.Count)
        ' The gap between the second and third plots must match the 2 s interval typed into the
        ' prompt, within a tolerance of 1.8 to 2.3 s.
        Assert.InRange(plotTimes(2) - plotTimes(1), 1.8, 2.3)
        Assert.Equal(10.0, Main.plotSeries(0)(0), 6)
        ' STATUS bit 7 is clear while a triggered capture runs and set after writeEscape, as
        ' Adis16000Escape_StopsTheAutomaticCapture shows. Here it must be set once the demo has
        ' stopped.
        Assert.NotEqual(0UI, DeviceRegister("STATUS") And &H80UI)
    End Sub
End Class
