' Drives a single-sensor vibration device under test over SPI, on top of the shared vibration
' control base. The constructor wires in the register map, command collection, SPI and GPIO
' handles, creates sensor 1 and fills the main form's mode list. initializeDUT checks PROD_ID
' before it sets SPI timing and the DIO busy pins. RecordMode ties the mode names to REC_CTRL1 and
' to the BufferWidth that ReadBuffers uses to size its three-axis reads. The wait routines block
' on data-ready through the SPI ready pin, the STATUS register or GPIO pin 2, and stop on
' userCancel, which the DrWaitCancel setter raises.
Imports Vibration_Evaluation.adisVibeControlBase
Imports adisInterface
Imports System.Threading
Imports AdisApi


Public Class adis16228control
    Inherits adisVibeControlBase
    Protected _alarms As New Vibration_Evaluation.AlarmsClass
    Protected _pollingStop As Boolean = False
    Private GPIO As AdisApi.Gpio
    Dim bfDRpin As gpioBit        'DR pin connected to BF-2 via I/O pin on STACK
    Sub New(ByVal Reg As RegMapClasses.RegMapCollection, ByRef dutCom As IDutInterface, ByRef cmdCollection As RegMapClasses.CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As AdisApi.AdisBase)
        MyBase.New(Reg, dutCom, cmdCollection, BFspi, SDP)
        ' Any failure below only shows a message box, and construction carries on, so later
        ' members may find GPIO or bfDRpin unset.
        Try
            Me.DUT = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            GPIO = New AdisApi.Gpio(SDP, 0)
            Me.BFspi = BFspi
            Me.Sdp = SDP
            ' The alarm and sensor slots are filled from index 1, matching SensorSelected = 1.
            Me.AlarmStatus(1) = New AlarmStatusClass
            Me.AlarmStatus(2) = New AlarmStatusClass
            Me.AlarmStatus(3) = New AlarmStatusClass

            Me.SensorsOnNetwork.setActive(1)
            SensorSelected = 1

            Me.Sensor(1) = New adisVibeControlBase.SensorClass
            Me.GPIO.configInput(2)
            Me.bfDRpin = New gpioBit(GPIO, 2)
            Me.bfDRpin.configInput()
            Dim tval As Boolean = bfDRpin.Read


        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + "16228control.vb")
        End Try
        ' Sits outside the Try so that DR polarity is set even after a setup failure.
        BFspi.DrPolarity = False

        ' These strings match the cases in the RecordMode setter exactly, so a selected item can
        ' be assigned to RecordMode as it is.
        FormMain.cbxMode.Items.Clear()
        FormMain.cbxMode.Items.Add("Manual FFT")
        FormMain.cbxMode.Items.Add("Automatic FFT")
        FormMain.cbxMode.Items.Add("Manual Time Capture")
        FormMain.cbxMode.Items.Add("Real Time")

    End Sub
    Public Overrides Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi)
        Dim tdata As UInt32 = DUT.ReadUnsigned(Reg.Item("PROD_ID"))
        ' On a mismatch the routine only reports it: no SPI or DIO settings are written, and the
        ' network is not marked active.
        If Not tdata = prodNumber Then
            Dim s As String = ""
            s = s & "The selected device number, " & prodNumber.ToString & ", does not match" & vbCrLf
            s = s & "the PROD_ID register value, " & tdata.ToString & ", read from the device."
            s = s & vbCrLf & vbCrLf & "Cannot complete DUT initialization."
            s = s & vbCrLf & vbCrLf & "Please check your device selection."
            MsgBox(s, MsgBoxStyle.Critical)




        Else
            ' Sets a 2.4 MHz SPI clock and 50 stall cycles between transfers; the DIO setup that
            ' follows assumes the ID check has passed.
            Spi.SclkFrequency = 2400000
            Spi.StallCycles = 50
            DUT.WriteUnsigned(Reg.Item("DIO_CTRL"), 13)
            writeCommand("DIO1 busy indicator")
            writeCommand("DIO1 pol. active high")
            writeCommand("DIO2 busy indicator")
            writeCommand("DIO2 pol. active high")
            Me.SensorsOnNetwork.setActive(1)

        End If

    End Sub
    ''' <summary>
    ''' Setting True sends the escape write, stops recording in Automatic FFT mode and raises
    ''' userCancel, which ends the polling loops. Setting False only stores the flag and clears
    ''' nothing on the device.
    ''' </summary>
    Public Property DrWaitCancel() As Boolean
        Get
            Return _DrWaitCancel
        End Get
        Set(ByVal value As Boolean)
            _DrWaitCancel = value
            If value Then
                writeEscape()
                ' RecordMode here is the getter, so this costs a REC_CTRL1 read from the device.
                If RecordMode = "Automatic FFT" Then writeCommand("Record start/stop")
                userCancel = True
            End If
        End Set
    End Property
    Private _DrWaitCancel As Boolean = False
    ''' <summary>
    ''' Captures 256 single samples of the selected axis, each read gated by the ready pin on bit 1,
    ''' non-inverted. Afterwards the pin is left inverted, the block is stored in that axis's data
    ''' array and the buffers are returned to unsigned. The result is always True.
    ''' </summary>
    Public Function waitForRealTimeDataREADYPIN() As Boolean
        Dim tflag As Boolean = False
        Dim count As Integer = 256
        Dim tdata(count - 1) As Double
        Dim scaledDataArray(1) As Double
        Dim Bf2_gpio As Boolean = bfDRpin.Read
        Dim pinObject As PinObject = Me.BFspi.ReadyPin()
        pinObject.Bit = 1
        pinObject.Invert = False
        Me.BFspi.ReadyPin() = pinObject
        Me.BFspi.DrPolarity = False
        Me.BFspi.DrActive = True


        ' Real-time samples are signed, so the buffers are read as two's complement only for this
        ' capture.
        Me.Reg.Item("X_BUF").IsTwosComp = True
        Me.Reg.Item("Y_BUF").IsTwosComp = True
        Me.Reg.Item("Z_BUF").IsTwosComp = True
        For n As Integer = 0 To count - 1
            Select Case axisSelected
                Case adisVibeControlBase.axis.x
                    scaledDataArray = DUT.ReadScaledValue(Reg.Item("X_BUF"), 1)
                Case adisVibeControlBase.axis.y
                    scaledDataArray = DUT.ReadScaledValue(Reg.Item("Y_BUF"), 1)
                Case adisVibeControlBase.axis.z
                    scaledDataArray = DUT.ReadScaledValue(Reg.Item("Z_BUF"), 1)
            End Select
            tdata(n) = scaledDataArray(0)
        Next
        Me.BFspi.DrActive = False
        pinObject.Bit = 1
        pinObject.Invert = True
        Me.BFspi.ReadyPin() = pinObject
        Select Case axisSelected
            Case adisVibeControlBase.axis.x
                Sensor(SensorSelected).dataX = tdata
            Case adisVibeControlBase.axis.y
                Sensor(SensorSelected).dataY = tdata
            Case adisVibeControlBase.axis.z
                Sensor(SensorSelected).dataZ = tdata
        End Select
        Me.Reg.Item("X_BUF").IsTwosComp = False
        Me.Reg.Item("Y_BUF").IsTwosComp = False
        Me.Reg.Item("Z_BUF").IsTwosComp = False
        tflag = True

        Return tflag
    End Function
    ''' <summary>
    ''' Maps range codes 0 to 3 to 1, 5, 10 and 20 g. Any other code, such as 7, falls back to 1.
    ''' </summary>
    Private Function decodeCTRL2range(ByVal rangeCode As Double) As Integer
        Dim rangeG As Integer
        Select Case rangeCode
            Case 0
                rangeG = 1
            Case 1
                rangeG = 5
            Case 2
                rangeG = 10
            Case 3
                rangeG = 20
            Case Else
                rangeG = 1
        End Select
        Return rangeG
    End Function
    Public Overloads Property RecordMode() As String
        Get
            ' The getter always asks the device, decoding the low two bits of REC_CTRL1. For
            ' example, 0x0102 And 3 = 2 gives "Manual Time Capture".
            Dim tdata As UInt32 = DUT.ReadUnsigned(Reg.Item("REC_CTRL1"))
            Select Case tdata And &H3
                Case 0
                    Me._recordMode = "Manual FFT"
                Case 1
                    Me._recordMode = "Automatic FFT"
                Case 2
                    Me._recordMode = "Manual Time Capture"
                Case 3
                    Me._recordMode = "Real Time"
            End Select
            Return Me._recordMode
        End Get
        Set(ByVal value As String)
            ' An unknown string is stored, but no command is written and BufferWidth keeps its old
            ' value.
            Me._recordMode = value
            Select Case value
                Case "Real Time"
                    Me.BufferWidth = 1
                    writeCommand("Record Mode Real Time")
                Case "Manual FFT"
                    Me.BufferWidth = 256
                    writeCommand("Record Mode Manual FFT")
                Case "Automatic FFT"
                    Me.BufferWidth = 256
                    writeCommand("Record Mode Automatic FFT")
                Case "Manual Time Capture"
                    Me.BufferWidth = 512
                    writeCommand("Record Mode Manual Time")
            End Select
        End Set
    End Property
    Public Overridable Sub writeEscape()
        DUT.WriteRegByte(&HE8, &HE8)
    End Sub
    ''' <summary>
    ''' Reads BufferWidth values per axis, then divides them by a range-based factor. ReadBuffers
    ''' depends on the RecordMode setter having set a BufferWidth that matches the device's mode.
    ''' </summary>
    Public Sub ReadBuffers()
        Dim tScale As Double = 1.0
        Dim signedness As Boolean = True
        ' FFT buffers hold unsigned magnitudes, while time-domain modes hold signed samples. Each
        ' RecordMode test is another device read.
        If RecordMode = "Manual FFT" Or RecordMode = "Automatic FFT" Then signedness = False
        Reg.Item("X_BUF").IsTwosComp = signedness
        Reg.Item("Y_BUF").IsTwosComp = signedness
        Reg.Item("Z_BUF").IsTwosComp = signedness
        Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg.Item("X_BUF"), Me.BufferWidth)
        Sensor(SensorSelected).dataY = DUT.ReadScaledValue(Reg.Item("Y_BUF"), Me.BufferWidth)
        Sensor(SensorSelected).dataZ = DUT.ReadScaledValue(Reg.Item("Z_BUF"), Me.BufferWidth)
        RecInfo_Read()
        'scale back the gravity units to raw counts
        Select Case RecInfo.RangeG
            Case 1
                tScale = 20.0
            Case 5
                tScale = 4.0
            Case 10
                tScale = 2.0
            Case 20
                tScale = 1.0
            ' For an unrecognised range the message is shown and tScale stays at 1.0, so the data
            ' is left unscaled.
            Case Else
                MsgBox("unknown Rec_Ctrl1 code")
        End Select

        ' Unsigned FFT data gets twice the divisor. For example, at 5 g in an FFT mode tScale is
        ' 8, so a reading of 4.0 becomes 0.5.
        If Not signedness Then tScale = tScale * 2.0

        For i As Integer = 0 To Me.BufferWidth - 1
            Sensor(SensorSelected).dataX(i) = Sensor(SensorSelected).dataX(i) / tScale
            Sensor(SensorSelected).dataY(i) = Sensor(SensorSelected).dataY(i) / tScale
            Sensor(SensorSelected).dataZ(i) = Sensor(SensorSelected).dataZ(i) / tScale
        Next
        ' Leaves the buffers as two's complement, whatever mode was read.
        Reg.Item("X_BUF").IsTwosComp = True
        Reg.Item("Y_BUF").IsTwosComp = True
        Reg.Item("Z_BUF").IsTwosComp = True
    End Sub
    ''' <summary>
    ''' Polls STATUS until bit 7 (0x80) is set or userCancel is raised. It returns True in both
    ''' cases, so callers must check userCancel to tell them apart.
    ''' </summary>
    Public Function waitForDRstatusLevel() As Boolean
        Dim loopCount As Integer = 0
        Dim tdata As UInt32
        Dim tFlag As Boolean = True
        tFlag = True

        While Not userCancel And tFlag
            tdata = DUT.ReadUnsigned(Reg.Item("STATUS"))
            ' Dividing the masked value by 0x80 gives 1 only when bit 7 is set.
            If (tdata And &H80) / &H80 = 1 Then
                tFlag = False
            End If
            loopCount += 1
        End While

        Return True
    End Function
    ''' <summary>
    ''' Makes one PROD_ID read gated by an active-high DR signal. If that read throws, the result is
    ''' False after a 1 ms pause. DR gating is switched off again either way.
    ''' </summary>
    Public Function waitForSDP() As Boolean
        Dim tbool As Boolean = True
        Dim tcollection As New RegMapClasses.RegMapCollection
        tcollection.Add(Reg.Item("PROD_ID"))

        BFspi.DrPolarity = True
        BFspi.DrActive = True
        Try
            DUT.ReadUnsigned(tcollection, 1)
        Catch ex As Exception
            tbool = False

            Thread.Sleep(1)
        End Try
        BFspi.DrActive = False
        Return tbool
    End Function
    Public Function DrWait() As Boolean
        Dim tbool As Boolean = True
        ' Assigning False only resets the flag; the escape and the cancel happen only when True is
        ' assigned.
        DrWaitCancel = False
        Dim tDrWaitFlag As Boolean = bfDRpin.Read
        BFspi.DrActive = True
        ' The STATUS value is thrown away; the read only serves to wait, gated by DR. An exception
        ' sets DrWaitCancel, which sends the escape and raises userCancel.
        Try
            Dim testval As UInt32 = DUT.ReadUnsigned(Reg.Item("STATUS"))
        Catch ex As Exception
            tbool = False
            DrWaitCancel = True
        End Try
        BFspi.DrActive = False
        ' Also returns False if another caller set DrWaitCancel while the read was blocked.
        If DrWaitCancel Then
            tbool = False
        End If
        Return tbool
    End Function
    ''' <summary>
    ''' Waits for GPIO pin 2 to go high and then low again, so it detects a falling edge after a
    ''' high level. It returns True on that edge and False if userCancel is raised first.
    ''' </summary>
    Public Function waitForGPIO2Levels() As Boolean
        Dim tFlag As Boolean = True
        GPIO.configOutput(2)
        Dim gpioTrigBit As New gpioBit(GPIO, 2)
        gpioTrigBit.configInput()
        Dim loopCount As Integer = 0
        Dim valread As Boolean = True
        ' userCancel is cleared here, so a cancel raised before this call is lost.
        Me.userCancel = False
        Do
            valread = gpioTrigBit.Read
            loopCount += 1
        Loop Until valread Or Me.userCancel
        While valread And Not Me.userCancel
            valread = gpioTrigBit.Read
            loopCount += 1
        End While
        tFlag = Not valread
        If userCancel Then tFlag = False
        Return tFlag
    End Function
    ''' <summary>
    ''' This control serves one fixed sensor, so each network-management override below only shows
    ''' an error and changes nothing.
    ''' </summary>
    Public Overrides Sub SensorAdd(ByVal sNum As Integer)
        MsgBox("adis16228 cannot add sensors", MsgBoxStyle.Critical)
    End Sub
    Public Overrides Sub SensorRemovePreserveID(ByVal sNum As Integer)
        MsgBox("adis16228 cannot remove sensors", MsgBoxStyle.Critical)
    End Sub
    Public Overrides Sub SensorEraseNetID(ByVal sNum As Integer)
        MsgBox("adis16228 cannot release sensors", MsgBoxStyle.Critical)
    End Sub
    Public Overrides Sub SensorDetectAll()
        MsgBox("adis16228 cannot detect all sensors", MsgBoxStyle.Critical)
    End Sub

End Class
