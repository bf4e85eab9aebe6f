Imports System.IO

''' <summary>Start, Stop and Save from the main window, for each device's capture path.</summary>
<Collection("Main window")>
Public Class CaptureTests

    ''' <summary>Connects on a stand-in holding these settings, chooses the mode and presses Start.</summary>
    Private Function Capture(ByVal device As ControlType, ByVal mode As String, ByVal ParamArray settings As String()) As FormMain
        ' The fixed product and sensor settings come first and each case's own settings are
        ' appended, so a case adds only its range register and its samples.
        UseStandIn({"product = " & device.ToString().Substring(4), "sensor = 1, 3, joined"}.Concat(settings).ToArray())
        Dim form As FormMain = Connect(device)
        ' The mode is chosen before Start so that the capture runs in that mode. Choosing a mode
        ' also writes the mode bits, as ConnectTests checks.
        form.cbxMode.SelectedItem = mode
        form.ButtonStart.PerformClick()
        Return form
    End Function

    <Theory>
    <InlineData(ControlType.ADis16223, "Manual", "CAPT_CTRL = 0", 1000, -500, 7.63, -3.815)>
    <InlineData(ControlType.ADis16227, "Manual FFT", "REC_CTRL = 0x0800", 70, 140, 10, 20)>
    <InlineData(ControlType.ADis16227, "Manual Time Capture", "REC_CTRL = 0x0400", 28, -14, 2, -1)>
    <InlineData(ControlType.ADis16228, "Manual Time Capture", "REC_CTRL1 = 0x0400", 8, -4, 4, -2)>
    <InlineData(ControlType.ADis16228, "Real Time", "REC_CTRL1 = 0x0400", 8, -4, 8, -4)>
    <InlineData(ControlType.ADIS16000, "Manual FFT", "sensor.REC_CTRL1 = 0x0800", 800, 80, 100, 10)>
    <InlineData(ControlType.ADIS16000, "Real Time", "sensor.REC_CTRL1 = 0x0800", 800, -80, 200, -20)>
    Public Sub Start_PlotsTheCaptureAsTheDeviceClassScalesIt(ByVal device As ControlType, ByVal mode As String, ByVal range As String, ByVal raw1 As Integer, ByVal raw2 As Integer, ByVal plotted1 As Double, ByVal plotted2 As Double)
        ' Each device and mode has its own scaling. The ADIS16223 case, 1000 to 7.63, means
        ' 0.00763 per count. For the ADIS16000, Manual FFT divides by 8 (800 to 100), while Real
        ' Time divides by 4 (800 to 200, -80 to -20). For the ADIS16228, Real Time leaves the raw
        ' values as they are.
        Dim form As FormMain = Capture(device, mode, range, "X = " & raw1 & ", " & raw2)

        Assert.Equal(plotted1, form.plotSeries(0)(0), 6)
        Assert.Equal(plotted2, form.plotSeries(0)(1), 6)
        ' Stop ends the capture that the helper started.
        form.ButtonStop.PerformClick()
    End Sub

    ''' <summary>Each range code (REC_CTRL bits 11:10, copied to the record) has its own divisor, doubled in the FFT modes.</summary>
    <Theory>
    <InlineData(ControlType.ADIS16000, "Manual Time Capture", "sensor.REC_CTRL1 = 0x0000", 1)>
    <InlineData(ControlType.ADIS16000, "Manual Time Capture", "sensor.REC_CTRL1 = 0x0400", 2)>
    <InlineData(ControlType.ADIS16000, "Manual Time Capture", "sensor.REC_CTRL1 = 0x0C00", 20)>
    <InlineData(ControlType.ADIS16000, "Manual FFT", "sensor.REC_CTRL1 = 0x0C00", 40)>
    <InlineData(ControlType.ADis16227, "Manual Time Capture", "REC_CTRL = 0x0000", 70)>
    <InlineData(ControlType.ADis16227, "Manual Time Capture", "REC_CTRL = 0x0C00", 1)>
    <InlineData(ControlType.ADis16227, "Manual FFT", "REC_CTRL = 0x0C00", 2)>
    <InlineData(ControlType.ADis16228, "Manual Time Capture", "REC_CTRL1 = 0x0000", 1)>
    <InlineData(ControlType.ADis16228, "Manual Time Capture", "REC_CTRL1 = 0x0800", 4)>
    <InlineData(ControlType.ADis16228, "Manual Time Capture", "REC_CTRL1 = 0x0C00", 20)>
    <InlineData(ControlType.ADis16228, "Manual FFT", "REC_CTRL1 = 0x0C00", 40)>
    Public Sub RangeCodes_SetTheDivisor(ByVal device As ControlType, ByVal mode As String, ByVal range As String, ByVal divisor As Double)
        ' 280 is a whole multiple of every divisor in the cases, so each expected point is exact.
        ' For example, the ADIS16227 at range code 0 gives 280/70 = 4.
        Dim form As FormMain = Capture(device, mode, range, "X = 280")

        Assert.Equal(280 / divisor, form.plotSeries(0)(0), 6)
    End Sub

    <Theory>
    <InlineData(ControlType.ADis16223, "Automatic")>
    <InlineData(ControlType.ADis16227, "Automatic FFT")>
    <InlineData(ControlType.ADis16228, "Automatic FFT")>
    <InlineData(ControlType.ADIS16000, "Automatic FFT")>
    Public Sub AutomaticMode_CapturesUntilStopThenStops(ByVal device As ControlType, ByVal mode As String)
        ' The watcher is set up before the capture starts, so every plot from the first one on is
        ' counted.
        Dim plots As New PlotWatcher
        Dim pressStop As New Timer With {.Interval = 100}
        AddHandler pressStop.Tick, Sub()
                                       ' The timer stops itself before pressing Stop, so Stop is
                                       ' pressed once, on the first 100 ms tick that sees at least
                                       ' three plots.
                                       If plots.Times.Count >= 3 Then pressStop.Stop() : Main.ButtonStop.PerformClick()
                                   End Sub
        pressStop.Start()

        ' In automatic mode, the Start click inside Capture returns only after Stop. That is why
        ' the count taken next must already be at least three.
        Capture(device, mode, "X = 5, 6")
        Dim plotsAtStop As Integer = plots.Times.Count
        ' The 800 ms sleep and DoEvents give a pending plot time to arrive. An unchanged count
        ' afterwards shows that capturing really ended.
        Threading.Thread.Sleep(800)
        Application.DoEvents()

        plots.StopWatching()
        ' The ADIS16223's wait plots once more when Stop cancels it.
        Assert.InRange(plotsAtStop, 3, 4)
        Assert.Equal(plotsAtStop, plots.Times.Count)
        Assert.NotEqual(0UI, DeviceRegister("STATUS") And &H80UI)
    End Sub

    <Fact>
    Public Sub Adis16000Escape_StopsTheAutomaticCapture()
        UseStandIn("product = 16000", "sensor = 1, 3, joined", "sensor.REC_CTRL1 = 0x0001")
        Dim device As adisVibeControlBase = Connect(ControlType.ADIS16000).DUTcommand
        ' The REC_CTRL1 mode bits of 01 select Automatic FFT, the second entry of the mode list in
        ' ConnectTests. Trigger therefore starts an automatic capture, which leaves STATUS bit 7
        ' clear.
        device.Trigger()
        Assert.Equal(0UI, DeviceRegister("STATUS") And &H80UI)

        ' Calling writeEscape directly must end the capture, which shows up as bit 7 being set
        ' again.
        device.writeEscape()

        Assert.NotEqual(0UI, DeviceRegister("STATUS") And &H80UI)
    End Sub

    <Fact>
    Public Sub Save_WritesTheDataLogOfThePlottedCapture()
        Dim form As FormMain = Capture(ControlType.ADis16227, "Manual FFT", "REC_CTRL = 0x0800", "X = 70, 140", "Y = 7", "Z = 14")
        ' GetTempFileName creates an empty file, which SaveDataLog then fills.
        Dim fileName As String = Path.GetTempFileName()

        form.SaveDataLog(fileName)

        Dim lines As String() = File.ReadAllLines(fileName)
        Assert.Equal("REC_INFO1,2048", lines(0))
        Assert.Equal("Sample #,X axis,Y axis,Z axis", lines(13))
        ' Each value is divided by 7. Sample 1 is X 70/7 = 10, Y 7/7 = 1 and Z 14/7 = 2. Sample 2
        ' has X 140/7 = 20 and zeros for Y and Z, which were given only one value.
        Assert.Equal("1,10,1,2", lines(14))
        Assert.Equal("2,20,0,0", lines(15))
        ' The file holds fourteen lines before the data plus 256 sample rows. Rows are written
        ' past the two samples that were set.
        Assert.Equal(14 + 256, lines.Length)
    End Sub
End Class
