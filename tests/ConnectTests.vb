''' <summary>Connect to a device and choose its record mode, through the main window.</summary>
<Collection("Main window")>
Public Class ConnectTests

    <Theory>
    <InlineData(ControlType.ADis16227, "REC_CTRL = 0x0801", "Manual FFT|Automatic FFT|Manual Time Capture", "Automatic FFT")>
    <InlineData(ControlType.ADis16223, "CAPT_CTRL = 0x0008", "Manual|Automatic|Event|Extended", "Event")>
    <InlineData(ControlType.ADis16228, "REC_CTRL1 = 0x0002", "Manual FFT|Automatic FFT|Manual Time Capture|Real Time", "Manual Time Capture")>
    <InlineData(ControlType.ADIS16000, "sensor.REC_CTRL1 = 0x0003", "Manual FFT|Automatic FFT|Manual Time Capture|Real Time", "Real Time")>
    Public Sub Connect_ShowsTheDeviceModesWithItsModeSelected(ByVal device As ControlType, ByVal register As String, ByVal modes As String, ByVal selected As String)
        ' PartNumber returns the digits after the enum's four-letter prefix, so the product
        ' setting matches the device chosen below.
        UseStandIn("product = " & PartNumber(device), "sensor = 1, 3, joined", register)

        Dim form As FormMain = Connect(device)

        ' A connect with matching part numbers shows no message.
        Assert.Empty(Messages)
        Assert.True(form.cbxMode.Visible)
        ' In every case the selected entry is the one at the position given by the mode field. For
        ' example, REC_CTRL1 low bits of 3 pick Real Time, the fourth entry. CAPT_CTRL 0x0008,
        ' whose bits 3:2 equal 2, picks Event.
        Assert.Equal(modes.Split("|"c), form.cbxMode.Items.Cast(Of String)())
        Assert.Equal(selected, form.cbxMode.SelectedItem)
    End Sub

    <Theory>
    <InlineData(ControlType.ADis16227, "REC_CTRL", "Manual Time Capture", &H802)>
    <InlineData(ControlType.ADis16223, "CAPT_CTRL", "Extended", &H80C)>
    <InlineData(ControlType.ADis16228, "REC_CTRL1", "Automatic FFT", &H801)>
    <InlineData(ControlType.ADIS16000, "REC_CTRL1", "Manual Time Capture", &H802)>
    Public Sub ChoosingAMode_WritesItToTheDevice(ByVal device As ControlType, ByVal register As String, ByVal mode As String, ByVal expected As Integer)
        ' Both the plain and the "sensor."-prefixed registers are set to 0x0800, so one line
        ' covers the ADIS16000, whose record register is set under sensor, as well as the other
        ' devices.
        UseStandIn("product = " & PartNumber(device), "sensor = 1, 3, joined", register & " = 0x0800", "sensor." & register & " = 0x0800")
        Dim form As FormMain = Connect(device)

        form.cbxMode.SelectedItem = mode

        ' Only the mode bits change and the 0x0800 range stays. Manual Time Capture gives 0x0802,
        ' and Extended on CAPT_CTRL gives 0x0800 Or (3 << 2) = 0x080C.
        Assert.Equal(CUInt(expected), DeviceRegister(register))
    End Sub

    <Fact>
    Public Sub ConnectingAsAnotherDevice_ShowsThePartNumberMismatch()
        UseStandIn("product = 16000")

        Dim form As FormMain = Connect(ControlType.ADis16228)

        ' Assert.Single also requires that exactly one message was shown.
        Assert.Contains("The selected device number, 16228, does not match" & vbCrLf & "the PROD_ID register value, 16000", Assert.Single(Messages))
        ' On a mismatch the mode list is not shown.
        Assert.False(form.cbxMode.Visible)
    End Sub

    Private Function PartNumber(ByVal device As ControlType) As String
        Return device.ToString().Substring(4)
    End Function
End Class
