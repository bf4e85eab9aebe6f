' Controls a single vibration sensor through a register map and SPI link, as a subclass of
' adisVibeControlBase. initializeDUT checks PROD_ID before setting SPI timing. Setting RecordMode
' writes a mode command and sets BufferWidth, which decides how many samples ReadBuffers later
' reads. A capture runs WaitForCapture, which polls a GPIO pin through the Sdp object, then
' ReadBuffers fills the X, Y and Z data of Sensor(SensorSelected) and scales it by the range
' decoded from REC_INFO. Alarm settings move as four groups of six entries, each addressed by an
' ALM_PNTR write, and CancelOp and the GPIO waits share the userCancel flag.
Imports System.Threading
Imports System.Math
Imports RegMapClasses
Imports adisInterface
Imports AdisApi


Public Class adis16227control
    Inherits adisVibeControlBase
    ''' <summary>
    ''' Alarm settings container handed out through the Alarms property; the constructor does not
    ''' fill it.
    ''' </summary>
    Protected _alarms As New AlarmsClass
#Region "DeclareVariables"

    Protected _pollingStop As Boolean = False

    Private _sensorSelected As Integer = 1
    ''' <summary>
    ''' Only sensor 1 is accepted. Any other value shows a message and leaves the current selection
    ''' unchanged, so Sensor(SensorSelected) always indexes the one sensor built in the constructor.
    ''' </summary>
    Public Property SensorSelected() As Integer
        Get

            Return _sensorSelected
        End Get
        Set(ByVal value As Integer)

            If value = 1 Then
                _sensorSelected = value
            Else
                Dim msg As String = "ERROR:   16227 Control module" & vbNewLine
                msg += "16227 cannot select sensor ( " & value.ToString & " )"
                MsgBox(msg, MsgBoxStyle.Exclamation)
            End If
        End Set
    End Property

    Private _SensorsOnNetwork As New SensorOnNetworkClass
    Public Property SensorsOnNetwork() As SensorOnNetworkClass
        Get
            Return _SensorsOnNetwork
        End Get
        Set(ByVal value As SensorOnNetworkClass)
            _SensorsOnNetwork = value
        End Set
    End Property

    Private _BFspi As iSensorSpi
    Public Property BFspi() As iSensorSpi
        Get
            Return _BFspi
        End Get
        Set(ByVal value As iSensorSpi)
            _BFspi = value
        End Set
    End Property

    Public Property Alarms() As AlarmsClass
        Get
            Return _alarms
        End Get
        Set(ByVal value As AlarmsClass)
            _alarms = value
        End Set
    End Property

    Public Property RecInfo() As RecInfoClass
        Get
            Return _recinfo
        End Get
        Set(ByVal value As RecInfoClass)
            _recinfo = value
        End Set
    End Property

    ''' <summary>
    ''' Sample count per axis that ReadBuffers reads and scales. The default of 256 matches the FFT
    ''' modes; the RecordMode setter changes it.
    ''' </summary>
    Protected _bufferWidth As Integer = 256

#End Region                 'Property Declarations

    ''' <summary>
    ''' After the base constructor, the same references are stored again here, then the three alarm
    ''' status slots and Sensor(1) are created. If any step throws, the message is shown and the
    ''' record mode list is still loaded, so later steps may find Sensor(1) or AlarmStatus entries
    ''' missing.
    ''' </summary>
    Sub New(ByVal Reg As RegMapCollection, ByRef dutCom As adisInterface.IDutInterface, ByRef cmdCollection As CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As adisApi.AdisBase)
        MyBase.New(Reg, dutCom, cmdCollection, BFspi, SDP)
        Try
            DUT = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            Me.BFspi = BFspi
            Me.Sdp = SDP


            AlarmStatus(1) = New AlarmStatusClass
            AlarmStatus(2) = New AlarmStatusClass
            AlarmStatus(3) = New AlarmStatusClass

            SensorsOnNetwork.setActive(1)
            SensorSelected = 1

            Sensor(1) = New SensorClass

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & "16227control.vb")
        End Try

        ' These strings must match, character for character, the names that RecordMode returns and
        ' accepts, because mode checks throughout the class compare those strings.
        Dim list As New List(Of String)
        list.Add("Manual FFT")
        list.Add("Automatic FFT")
        list.Add("Manual Time Capture")
        FormMain.RecordModeComboBoxInit(list)
    End Sub

    ''' <summary>
    ''' If PROD_ID differs from prodNumber, only the message is shown. SPI clock, stall cycles,
    ''' DIO_CTRL and the record mode display are left untouched, so the device stays unconfigured.
    ''' </summary>
    Public Overrides Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi)

        Dim validate As UInteger
        validate = DUT.ReadUnsigned(Reg("PROD_ID"))


        If (validate <> prodNumber) Then
            Dim MsgText As String = ""
            MsgText += "The selected device number, " + prodNumber.ToString() + ", does not match" + vbNewLine
            MsgText += "the PROD_ID register value, " + validate.ToString() + ", read from the device."
            MsgText += vbNewLine + vbNewLine + "Cannot complete DUT initialization."
            MsgText += vbNewLine + vbNewLine + "Please check your device selection."
            MsgBox(MsgText, MsgBoxStyle.Critical)

        Else

            ' SCLK is set to 1 MHz and stall cycles to 50 before any further register writes, so
            ' later traffic uses this timing.
            Spi.SclkFrequency = 1000000


            Spi.StallCycles = 50

            'set default values of registers

            'set digital Input/Output configuration and control register values 
            DUT.WriteUnsigned(Reg("DIO_CTRL"), &HD)

            SensorsOnNetwork.setActive(1)
            FormMain.recordModeShow()
        End If
    End Sub

    Public Function WaitForNetCapture() As Boolean
        Dim msg As String = "ERROR:   16227 Control module" & vbNewLine
        msg += "16227 cannot WaitForNetCapture."
        Return False
    End Function

    ''' <summary>
    ''' The wait result is returned, but the buffer read runs either way. BUF_PNTR is reset to 0
    ''' first, so the read starts at the first buffer entry. Every axis lands in dataX, and 256 * 29
    ''' / 64 requests 116 samples.
    ''' </summary>
    Public Shadows Function waitForRealTimeData() As Boolean
        Dim retVal As Boolean = True
        retVal = waitForGPIO()

        DUT.WriteUnsigned(Reg("BUF_PNTR"), 0)
        If axisSelected = axis.x Then
            Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("X_BUF"), 256 * 29 / 64)
        ElseIf axisSelected = axis.y Then
            Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("Y_BUF"), 256 * 29 / 64)
        Else
            Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("Z_BUF"), 256 * 29 / 64)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Returns three status words in the fixed order X, Y, Z, one register read each.
    ''' </summary>
    Public Shadows Function AlarmStatusRead() As List(Of UInteger)
        Dim xStat, yStat, zStat As UInteger
        Dim statList As New List(Of UInteger)
        xStat = DUT.ReadUnsigned(Reg("ALM_X_STAT"))
        yStat = DUT.ReadUnsigned(Reg("ALM_Y_STAT"))
        zStat = DUT.ReadUnsigned(Reg("ALM_Z_STAT"))
        statList.Add(xStat)
        statList.Add(yStat)
        statList.Add(zStat)
        Return statList
    End Function

    ''' <summary>
    ''' Produces entries 0 to 3, one per sample rate option, the same layout AlarmsWrite expects, so
    ''' the result can be passed straight back to it.
    ''' </summary>
    Public Overridable Shadows Function AlarmsReadAll() As AlarmsClass.LsbValuesArray()
        Dim lsbs(3) As AlarmsClass.LsbValuesArray
        lsbs(0) = New AlarmsClass.LsbValuesArray
        lsbs(1) = New AlarmsClass.LsbValuesArray
        lsbs(2) = New AlarmsClass.LsbValuesArray
        lsbs(3) = New AlarmsClass.LsbValuesArray
        For sro As Integer = 0 To 3
            lsbs(sro) = AlarmsReadSRO(sro)
        Next
        Return lsbs
    End Function

    ''' <summary>
    ''' For each of alarms 1 to 6, the pointer carries the sample rate option in the upper byte and
    ''' the alarm number in the lower byte. For example, SROpt = 2 and alarm 5 give 512 Or 5 =
    ''' &amp;H205. The COMMAND write comes between the pointer write and the reads, so each read
    ''' follows it for that entry. Results fill indexes 1 to 6, and index 0 is left untouched.
    ''' </summary>
    Public Shadows Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray
        Dim lsbs As AlarmsClass.LsbValuesArray
        Dim pntr As UInteger = 0
        Dim sroBits As UInteger = 0
        Dim alarmNum As UInteger = 0
        Dim fLow As UInteger = 0
        lsbs = New AlarmsClass.LsbValuesArray
        For alarmNum = 1 To 6
            sroBits = CUInt(SROpt * 256.0)
            pntr = sroBits Or alarmNum
            DUT.WriteUnsigned(Reg("ALM_PNTR"), pntr)
            DUT.WriteUnsigned(Reg("COMMAND"), &H4000)
            fLow = DUT.ReadUnsigned(Reg("ALM_F_LOW"))
            lsbs.frequencyLow(alarmNum) = fLow
            lsbs.frequencyHigh(alarmNum) = DUT.ReadUnsigned(Reg("ALM_F_HIGH"))
            lsbs.X1(alarmNum) = DUT.ReadUnsigned(Reg("ALM_X_MAG1"))
            lsbs.X2(alarmNum) = DUT.ReadUnsigned(Reg("ALM_X_MAG2"))
            lsbs.Y1(alarmNum) = DUT.ReadUnsigned(Reg("ALM_Y_MAG1"))
            lsbs.Y2(alarmNum) = DUT.ReadUnsigned(Reg("ALM_Y_MAG2"))
            lsbs.Z1(alarmNum) = DUT.ReadUnsigned(Reg("ALM_Z_MAG1"))
            lsbs.Z2(alarmNum) = DUT.ReadUnsigned(Reg("ALM_Z_MAG2"))
        Next
        Return lsbs
    End Function

    ''' <summary>
    ''' aLsbs must hold indexes 0 to 3, each with alarm entries 1 to 6. The loop writes all 24
    ''' entries, and each write ends with a COMMAND write and a 20 ms pause. Counting the 220 ms
    ''' pause after the first COMMAND write, the call sleeps about 220 + 24 * 20 = 700 ms.
    ''' </summary>
    Public Overridable Shadows Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray)
        Dim pntr As UInteger = 0
        Dim sroBits As UInteger = 0
        Dim alarmNum As Integer = 0
        DUT.WriteUnsigned(Reg("COMMAND"), &H200)
        Thread.Sleep(220)
        For sro As Integer = 0 To 3
            For alarmNum = 1 To 6
                sroBits = CUInt(sro * 256.0)
                pntr = sroBits Or alarmNum
                DUT.WriteUnsigned(Reg("ALM_PNTR"), pntr)
                DUT.WriteUnsigned(Reg("ALM_F_LOW"), aLsbs(sro).frequencyLow(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_F_HIGH"), aLsbs(sro).frequencyHigh(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_X_MAG1"), aLsbs(sro).X1(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_X_MAG2"), aLsbs(sro).X2(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_Y_MAG1"), aLsbs(sro).Y1(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_Y_MAG2"), aLsbs(sro).Y2(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_Z_MAG1"), aLsbs(sro).Z1(alarmNum))
                DUT.WriteUnsigned(Reg("ALM_Z_MAG2"), aLsbs(sro).Z2(alarmNum))
                DUT.WriteUnsigned(Reg("COMMAND"), &H1000)
                Thread.Sleep(20)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets userCancel first, so a GPIO wait running on another thread leaves its loop. For the
    ''' three buffered modes, the escape write is repeated until bit 7 of STATUS is set. Automatic
    ''' FFT then also sends the start/stop command. Each RecordMode check is a REC_CTRL read.
    ''' </summary>
    Public Shadows Function CancelOp() As Boolean
        userCancel = True
        If RecordMode = "Manual FFT" Or _
             RecordMode = "Automatic FFT" Or _
            RecordMode = "Manual Time Capture" Then

            Dim dout As UInteger = 0
            Dim ii As Integer = 0
            Dim dbit_0 As Integer = 0
            ' Repeats the escape byte write until STATUS bit 7 reads set, at most 100 times.
            Do
                DUT.WriteRegByte(&HE8, &HE8)
                Thread.Sleep(1)
                ii += 1
                dout = DUT.ReadUnsigned(Reg("STATUS"))
                ' Bit 7 shifted down: a STATUS value of &H80 gives 1 and stops the loop.
                dbit_0 = CInt((dout And &H80) / 128)
            Loop While dbit_0 = 0 And ii < 100
            If RecordMode = "Automatic FFT" Then
                writeCommand("Record start/stop")
            End If
        ElseIf RecordMode = "Real Time" Then

            writeCommand("Record start/stop")

        End If
        'need to put bit 7 low to be ready to start again with start stop bit
    End Function

    ''' <summary>
    ''' Starts or stops a recording with the same command that CancelOp sends.
    ''' </summary>
    Public Overridable Shadows Sub AquireBufData()
        writeCommand("Record start/stop")

    End Sub


    ''' <summary>
    ''' In Automatic FFT the first wait after AutoModeOne is set uses the single-level poll and then
    ''' clears the flag, so later waits in that mode use the two-level poll. The buffers are read
    ''' only when the wait ends on a low pin. A cancel returns False without reading.
    ''' </summary>
    Public Shadows Function WaitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean
        Dim retVal As Boolean = False
        If RecordMode = "Automatic FFT" And AutoModeOne = False Then
            retVal = waitForGPIO2Levels()
        Else
            retVal = waitForGPIO()
            AutoModeOne = False
        End If
        If retVal = False Then
            Return False
        Else

            ReadBuffers()
            retVal = True
            Return retVal
        End If
    End Function


    ''' <summary>
    ''' Reads REC_INFO and FFT_AVG and hands both to RecInfo_Decode, which fills
    ''' RecInfo.sampleRateOpt, Fmax and RangeG.
    ''' </summary>
    Public Shadows Sub RecInfo_Read()
        'read REC_INFO1
        Dim info1 As UInteger
        info1 = DUT.ReadUnsigned(Reg("REC_INFO"))
        'read FFT_AVG
        Dim info2 As UInteger = DUT.ReadUnsigned(Reg("FFT_AVG"))
        RecInfo_Decode(info1, info2)
        
    End Sub
    Public Sub RecInfo_Decode(ByVal Info1 As UInteger, ByVal Info2 As UInteger)
        Dim mask As Double = &HC000
        ' Bits 15:14 of REC_INFO select the sample rate option. For example, Info1 = &H8000 gives
        ' option 2, which sets Fmax to 783.
        Dim sampleRateOpt As Single = CInt((Info1 And (mask)) / (&H4000))

        Select Case sampleRateOpt
            Case 0
                RecInfo.sampleRateOpt = 0
                RecInfo.Fmax = 26000
            Case 1
                RecInfo.sampleRateOpt = 1
                RecInfo.Fmax = 6262
            Case 2
                RecInfo.sampleRateOpt = 2
                RecInfo.Fmax = 783
            Case 3
                RecInfo.sampleRateOpt = 3
                RecInfo.Fmax = 98
        End Select


        'decode the decimate rate (measurement Range)
        mask = &HC00
        ' Bits 11:10 give the range code. For example, Info1 = &H0800 gives &H800 / &H400 = 2, so
        ' RangeG becomes 20. Because only two bits are masked, the code is always 0 to 3.
        Dim rangeCode As Double = (Info1 And (mask)) / (&H400)
        Select Case rangeCode
            Case 0
                RecInfo.RangeG = 1
            Case 1
                RecInfo.RangeG = 5
            Case 2
                RecInfo.RangeG = 20
            Case 3
                RecInfo.RangeG = 70
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same code-to-g table as RecInfo_Decode, but any value outside 0 to 3 falls back to
    ''' 1.
    ''' </summary>
    Private Function decodeCTRL2range(ByVal rangeCode As Double) As Integer
        'decode the decimate rate (measurement Range)
        Select Case rangeCode
            Case 0
                Return 1
            Case 1
                Return 5
            Case 2
                Return 20
            Case 3
                Return 70
            Case Else
                Return 1
        End Select
    End Function
    ''' <summary>
    ''' Passes straight to the interface's scaled read for the given registers and sample count.
    ''' </summary>
    Public Overridable Shadows Function readSelectedAxis(ByVal reglist As IEnumerable(Of RegMapClasses.RegClass), ByVal nSamples As UInteger) As Double()
        Return DUT.ReadScaledValue(reglist, nSamples)
    End Function
    ''' <summary>
    ''' Each read of this property queries REC_CTRL and maps its low two bits to a mode name. A
    ''' value of 3 matches no branch, so the name stored last is returned.
    ''' </summary>
    Public Shadows Property RecordMode() As String
        Get
            Dim val As UInteger = DUT.ReadUnsigned(Reg("REC_CTRL"))
            Dim tmp16 As Integer
            tmp16 = val And &H3
            Select Case tmp16
                Case 0
                    _recordMode = "Manual FFT"
                Case 1
                    _recordMode = "Automatic FFT"
                Case 2
                    _recordMode = "Manual Time Capture"
                Case 3

                Case Else
                    Windows.Forms.MessageBox.Show("16227 recordMode() Unexpected value   " & tmp16.ToString, "Vibration_Evaluation", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Select
            Return _recordMode
        End Get
        Set(ByVal value As String)


            ' The name is stored before validation, so an unknown value is kept even though only
            ' an error box is shown. Real Time sends no command and sets BufferWidth to 1. Manual
            ' Time Capture uses 512 samples, and the FFT modes use 256.
            _recordMode = value
            Select Case value
                Case "Real Time"
                    MsgBox("ADIS16227 does not support real time mode.")
                    BufferWidth = 1
                Case "Manual FFT"
                    BufferWidth = 256
                    writeCommand("Record Mode Manual FFT")

                Case "Automatic FFT"
                    BufferWidth = 256
                    writeCommand("Record Mode Automatic FFT")
                Case "Manual Time Capture"
                    BufferWidth = 512
                    writeCommand("Record Mode Manual Time")
                Case Else
                    Windows.Forms.MessageBox.Show("16227 set recordMode() Unexpected value   " & value, "Vibration_Evaluation", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            End Select

        End Set
    End Property

    Public Property BufferWidth() As Integer
        Get
            Return _bufferWidth
        End Get
        Set(ByVal value As Integer)
            _bufferWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the same escape byte that CancelOp repeats while it waits for STATUS bit 7.
    ''' </summary>
    Public Overridable Shadows Sub writeEscape()
        DUT.WriteRegByte(&HE8, &HE8)
    End Sub

    ''' <summary>
    ''' Reads 116 samples of the selected axis into dataX right after the command. If the selected
    ''' axis is not x, y or z, nothing is read.
    ''' </summary>
    Public Shadows Sub RealTimeSamplingStart()

        writeCommand("Record Mode Real Time")

        If axisSelected = axis.x Then
            Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("X_BUF"), 256 * 29 / 64)
        ElseIf axisSelected = axis.y Then
            Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("Y_BUF"), 256 * 29 / 64)
        ElseIf axisSelected = axis.z Then
            Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("Z_BUF"), 256 * 29 / 64)
        End If
    End Sub

    ''' <summary>
    ''' FFT modes read the buffers as unsigned values and the other modes as two's complement. The
    ''' flags go back to two's complement at the end, so other readers of these registers see the
    ''' default. The scaling loop expects each axis array to hold at least BufferWidth values.
    ''' </summary>
    Public Sub ReadBuffers()
        Dim mlsbPerG As Double = 1
        Dim signedness As Boolean = True
        If RecordMode = "Manual FFT" Or _
             RecordMode = "Automatic FFT" Then
            signedness = False
        End If

        Reg("X_BUF").IsTwosComp = signedness
        Reg("Y_BUF").IsTwosComp = signedness
        Reg("Z_BUF").IsTwosComp = signedness

        'Automatic FFT 2 levels
        'Manual and Auto FFT one level

        Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("X_BUF"), BufferWidth)
        Sensor(SensorSelected).dataY = DUT.ReadScaledValue(Reg("Y_BUF"), BufferWidth)
        Sensor(SensorSelected).dataZ = DUT.ReadScaledValue(Reg("Z_BUF"), BufferWidth)
        RecInfo_Read()
        ' The divisor comes from the range in REC_INFO. For example, RangeG 20 gives 3.5, and in
        ' an FFT mode it is doubled to 7, so a raw 70 becomes 10. An unknown range shows a message
        ' and keeps the divisor at 1.
        Select Case RecInfo.RangeG
            Case 1
                mlsbPerG = 70
            Case 5
                mlsbPerG = 14
            Case 20
                mlsbPerG = 3.5
            Case 70
                mlsbPerG = 1
            Case Else
                MsgBox("unknown Rec_Ctrl1 code")
        End Select

        'Automatic Time DAS produces mlsb
        'Manual Time DAS produces mlsb
        '  All FFT modes produce g

        If RecordMode = "Manual FFT" Or _
            RecordMode = "Automatic FFT" Then
            mlsbPerG *= 2
            'Manual FFT  produces g each output represents 70mlsb and is divided by 140
            'Auto FFT produce g each output represents 70mlsb and is divided by 140
        End If

        For ii As Integer = 0 To BufferWidth - 1
            Sensor(SensorSelected).dataX(ii) /= mlsbPerG
            Sensor(SensorSelected).dataY(ii) /= mlsbPerG
            Sensor(SensorSelected).dataZ(ii) /= mlsbPerG
        Next
        Reg("X_BUF").IsTwosComp = True
        Reg("Y_BUF").IsTwosComp = True
        Reg("Z_BUF").IsTwosComp = True
    End Sub
    ''' <summary>
    ''' A positive externalFrequency is returned as is. Otherwise the upper byte of SMPL_PRD is the
    ''' exponent. For example, &amp;H0300 gives 819.2 / 2^3 = 102.4.
    ''' </summary>
    Public Overrides Function SampleRateGet(Optional ByVal externalFrequency As Double = 0) As Double
        Dim sampleFactor As Double
        Dim sampleRate As Double
        If externalFrequency > 0 Then
            sampleRate = externalFrequency
        Else
            sampleFactor = (DUT.ReadUnsigned(Reg("SMPL_PRD")) And &HFF00) / &H100
            sampleRate = 819.2 / (2 ^ sampleFactor)
        End If
        Return sampleRate
    End Function

    ''' <summary>
    ''' Builds one "name, delimiter, value" line per status register, then a header row and one row
    ''' per sample, numbered from 1. The row count follows dataX, so dataY and dataZ must be at
    ''' least as long.
    ''' </summary>
    Public Overrides Function GetDataLogText(ByVal delim As String) As List(Of String)
        Dim tmp16 As UInteger
        Dim valList As New List(Of String)
        tmp16 = DUT.ReadUnsigned(Reg("REC_INFO"))
        valList.Add("REC_INFO1" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("STATUS"))
        valList.Add("DIAG_STAT" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_X_STAT"))
        valList.Add("ALM_X_STAT" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_Y_STAT"))
        valList.Add("ALM_Y_STAT" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_Z_STAT"))
        valList.Add("ALM_Z_STAT" & delim & tmp16.ToString)

        tmp16 = DUT.ReadUnsigned(Reg("ALM_X_PEAK"))
        valList.Add("ALM_X_PEAK" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_Y_PEAK"))
        valList.Add("ALM_Y_PEAK" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_Z_PEAK"))
        valList.Add("ALM_Z_PEAK" & delim & tmp16.ToString)

        tmp16 = DUT.ReadUnsigned(Reg("ALM_X_FREQ"))
        valList.Add("ALM_X_FREQ" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_Y_FREQ"))
        valList.Add("ALM_Y_FREQ" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("ALM_Z_FREQ"))
        valList.Add("ALM_Z_FREQ" & delim & tmp16.ToString)

        tmp16 = DUT.ReadUnsigned(Reg("TIME_STAMP_H"))
        valList.Add("TIME_STAMP_H" & delim & tmp16.ToString)
        tmp16 = DUT.ReadUnsigned(Reg("TIME_STAMP_L"))
        valList.Add("TIME_STAMP_L" & delim & tmp16.ToString)

        'writing scaled buffer values to file
        valList.Add("Sample #" & delim & "X axis" & delim & "Y axis" & delim & "Z axis")
        Dim buffSamples As Integer = 0

        For ii As Integer = 0 To Me.Sensor(SensorSelected).dataX.Length - 1
            Dim Xdata As Double = Me.Sensor(SensorSelected).dataX(ii)
            Dim Ydata As Double = Me.Sensor(SensorSelected).dataY(ii)
            Dim Zdata As Double = Me.Sensor(SensorSelected).dataZ(ii)

            buffSamples = ii + 1
            valList.Add(buffSamples.ToString & delim & Xdata.ToString & delim & Ydata.ToString & delim & Zdata.ToString)
        Next
        Return valList
    End Function

    ''' <summary>
    ''' Polls STATUS bit 7 for up to 5 seconds. mxTime starts at zero, so at least one read always
    ''' happens. The elapsed time comes from time-of-day differences.
    ''' </summary>
    Public Function waitForDR() As Boolean
        Dim itr As Integer = 0
        Dim mxTime As TimeSpan
        Dim t1 As TimeSpan = Now.TimeOfDay
        Dim d1 As New TimeSpan(0, 0, 5)
        Dim statVal As UInteger
        Dim stillWaiting As Boolean = True
        Do While mxTime < d1 And stillWaiting = True
            statVal = DUT.ReadUnsigned(Reg("STATUS"))
            If (statVal And &H80) / 128 = 1 Then
                stillWaiting = False
            End If
            mxTime = Now.TimeOfDay - t1
            itr += 1
        Loop

        If mxTime > d1 Then
            MsgBox("polling Timed Out")
            Return False
        Else
            Return True

        End If
    End Function

    ''' <summary>
    ''' Sets up pin 2 of GPIO port 0 as an input and spins until it reads low or userCancel is set.
    ''' userCancel is cleared on entry, so only a cancel made during the poll ends it early. The
    ''' result is True only when the pin was seen low.
    ''' </summary>
    Public Function waitForGPIO() As Boolean
        Dim returnval As Boolean = True

        Dim FPtrig As New Gpio(Sdp, 0)
        FPtrig.configOutput(2)
        Dim gpioTrigBit As New gpioBit(FPtrig, 2)
        gpioTrigBit.configInput()
        Dim numPolls As Integer = 0

        Dim trig As Boolean = True
        userCancel = False
        Do
            trig = gpioTrigBit.Read
            numPolls += 1
        Loop Until trig = False Or userCancel

        returnval = Not trig
        Return returnval
    End Function

    ''' <summary>
    ''' Waits for the pin to go high, then for it to return low, so a level already low at entry is
    ''' not taken as completion. The result is True only if the low level was reached without a
    ''' cancel.
    ''' </summary>
    Public Function waitForGPIO2Levels() As Boolean
        Dim returnval As Boolean = True

        Dim FPtrig As New Gpio(Sdp, 0)
        FPtrig.configOutput(2)
        Dim gpioTrigBit As New gpioBit(FPtrig, 2)
        gpioTrigBit.configInput()
        Dim numPolls As Integer = 0

        Dim trig As Boolean = True
        userCancel = False
        Do
            trig = gpioTrigBit.Read
            numPolls += 1
        Loop Until trig = True Or userCancel
        Do While trig = True And userCancel = False
            trig = gpioTrigBit.Read
            numPolls += 1
        Loop

        returnval = Not trig
        If userCancel = True Then
            returnval = False
        End If
        Return returnval
    End Function

    Public Overridable Sub configDataReady()

    End Sub
    ''' <summary>
    ''' The device has one fixed sensor, so this and the other network sensor overrides below only
    ''' show a message and change no state.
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
