''' <summary>The record mode rules that connecting and choosing a mode rest on.</summary>
<Collection("Main window")>
Public Class ModeRuleTests

    <Fact>
    Public Sub BaseRecordMode_ChangesOnlyTheModeBitsAndSetsTheBufferWidth()
        UseStandIn("product = 16000", "sensor = 1, 3, joined", "sensor.REC_CTRL1 = 0x0C01")
        Dim device As adisVibeControlBase = Connect(ControlType.ADIS16000).DUTcommand

        device.RecordMode = "Manual Time Capture"
        Assert.Equal(&HC02UI, DeviceRegister("REC_CTRL1"))
        Assert.Equal(512, device.BufferWidth)

        device.RecordMode = "Real Time"
        Assert.Equal("Real Time", device.RecordMode)
        Assert.Equal(116, device.BufferWidth)

        ' An unknown name clears the mode bits (Manual FFT) and keeps the buffer width.
        device.RecordMode = "Unknown"
        Assert.Equal(&HC00UI, DeviceRegister("REC_CTRL1"))
        Assert.Equal(116, device.BufferWidth)

        ' Real time started without the property takes its width too.
        device.RecordMode = "Manual FFT"
        device.RealTimeSamplingInitialize()
        Assert.Equal(&HC03UI, DeviceRegister("REC_CTRL1"))
        Assert.Equal(116, device.BufferWidth)
    End Sub

    <Fact>
    Public Sub Adis16223RecordMode_ReadsCaptCtrlBits2And3AndExtendedHoldsThreeBuffers()
        UseStandIn("product = 16223", "CAPT_CTRL = 0x000E")
        Dim device As adis16223control = Connect(ControlType.ADis16223).DUTcommand

        Assert.Equal("Extended", device.RecordMode)
        device.RecordMode = "Extended"
        Assert.Equal(3072, device.BufferWidth)
        Main.ButtonStart.PerformClick()
        Assert.Equal(3072, Main.plotSeries(0).Length)
        device.RecordMode = "Automatic"
        Assert.Equal(&H6UI, DeviceRegister("CAPT_CTRL"))
        Assert.Equal(1024, device.BufferWidth)
    End Sub
End Class
