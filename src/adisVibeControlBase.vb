Imports RegMapClasses
Imports adisInterface
Imports AdisApi
Public Class adisVibeControlBase


    'Future revision options will be: ADAP only; ADAP and SDP;
    'ADAP, SDP, and BFSPI; ... also may ultimately support multiple ADISUSBz devices on 1 PC.

    '===============================================================================
    'Flash Xfer
    'WARNING: The current software version connects flash memory contents on FLASH_CNT
    ' with the values that users write to DIN. This passthrough feature is
    ' for debug purposes, not production 
    Protected flashReg As String = "COMMAND_16K"
    Protected flashWord As UInt32 = &H8
    Protected flashDelay As Integer = 1200

    Public AlarmStatus(3) As AlarmStatusClass     ' array of classes 0 place holder; 3 axes

#Region "Properties"
    Public Property cmdCollection As RegMapClasses.CommandCollection
    Public Property Reg As RegMapClasses.RegMapCollection
    Public Property DUT As IDutInterface
    Public Property Sdp As AdisApi.AdisBase
    Public Property BFspi As New iSensorSpi
    '=====================================================================
    Public Property AutoModeOne As Boolean
    Public Property userCancel As Boolean
    Public Property upDateIntervalSec As Double
    Public Function UpdateIntervalRead() As Double
        ' Returns the updateinterval in seconds
        Dim result As Double

        Dim rawUpdatInterval As UInt32 = 0
        Dim rawScale As Int64 = 0
        Dim actualScale As Double = 0.0
        'read the mbit Value for the uPdaneInterval
        rawUpdatInterval = DUT.ReadUnsigned(Reg("UPDT_INTERVAL"))
        ' Only the low two bits are kept, so rawScale is always between 0 and 3.
        rawScale = DUT.ReadUnsigned(Reg("INTERVAL_SCL")) And &H3
        Select Case rawScale
            Case 0 '01
                actualScale = 0.00003052 '
            Case 1 '00
                actualScale = 0.000488 '
            Case 2 '11
                actualScale = 0.0078125
            Case 3 '10
                actualScale = 1
            Case Else
                MsgBox("INTERVAL_SCL = " & rawScale.ToString & " Unexpected value", vbExclamation)
        End Select
        ' Example: a scale code of 1 with UPDT_INTERVAL 4000 gives 4000 * 0.000488 = 1.952 s.
        result = rawUpdatInterval * actualScale
        ' The result is also cached in upDateIntervalSec.
        _upDateIntervalSec = result
        Return result

    End Function
    Enum axis
        x
        y
        z
    End Enum
    Public Property axisSelected As axis = axis.x
    ''' <summary>
    ''' Seven slots are allocated. Sensors are numbered 1 to 6, and slot 0 is created but not used
    ''' by the sensor loops.
    ''' </summary>
    Public Property Sensor() As SensorClass() = New SensorClass(6) {}  'left to right - X then Y, Single member of array would be:  Sensor(1)
    Public Class SensorClass
        Private _dataX() As Double = New Double(511) {}    ' Physical units;  mG for accelerometer; deg/s for gyros; ....
        ' the model has changed so that a full length buffer is always in memory.  Real time acquire up to 116 samples simply
        ' appending to the buffer with buffer wrap around.
        ' The negative is that when concurrent handling of multiple sensor captures, there will need to be 6 buffers regardless, changing the model from
        ' passive to parallel centric.
        Private _dataY() As Double = New Double(511) {}
        Private _dataZ() As Double = New Double(511) {}
        ''' <summary>
        ''' NaN marks a sample that has not been filled.
        ''' </summary>
        Public Sub dataClearAll()
            For i As Integer = 0 To 511
                _dataX(i) = Double.NaN
                _dataY(i) = Double.NaN
                _dataZ(i) = Double.NaN
            Next
        End Sub
        Public Property dataX As Double()
            Get
                Return _dataX
            End Get
            Set(ByVal value As Double())
                ' The setter stores the array reference that is passed in, so callers share it.
                _dataX = value
                'using this setter method will Clear the old data an replace it with the new data set
                'If you wish to preserve old data add or append and do a Clear all first.
            End Set
        End Property
        Public Property dataY As Double()
            Get
                Return _dataY
            End Get
            Set(ByVal value As Double())
                _dataY = value
                'using this setter method will Clear the old data an replace it with the new data set
                'If you wish to preserve old data add or append and do a Clear all first.
            End Set
        End Property
        Public Property dataZ As Double()
            Get
                Return _dataZ
            End Get
            Set(ByVal value As Double())
                _dataZ = value
                'using this setter method will Clear the old data an replace it with the new data set
                'If you wish to preserve old data add or append and do a Clear all first.
            End Set
        End Property

    End Class

    ''' <summary>
    ''' All seven sensor slots are created, including placeholder 0, while AlarmStatus(0) stays
    ''' Nothing. Any exception here is shown in a message box and construction goes on.
    ''' </summary>
    Public Sub New(ByRef Reg As RegMapClasses.RegMapCollection, ByRef dutCom As adisInterface.IDutInterface, ByRef cmdCollection As RegMapClasses.CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As AdisApi.AdisBase)
        Try
            DUT = dutCom

            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            Me.BFspi = BFspi
            Me.Sdp = SDP
            AlarmStatus(1) = New AlarmStatusClass
            AlarmStatus(2) = New AlarmStatusClass
            AlarmStatus(3) = New AlarmStatusClass
            For ii = 0 To 6
                Sensor(ii) = New SensorClass
            Next

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & "16000control.vb")

        End Try

    End Sub
    Private _alarms As New AlarmsClass
    Property Alarms() As AlarmsClass
        Get
            Return _alarms
        End Get
        Set(ByVal value As AlarmsClass)
            _alarms = value
        End Set
    End Property
    Public Property statusCode As Integer
    Public Property SensorSelected() As Integer
        Get
            Return _sensorSelected
        End Get
        Set(ByVal value As Integer)
            ' Only sensor numbers 1 to 6 are taken. Any other value is ignored without an error,
            ' and the previous sensor stays selected.
            If value > 0 And value < 7 Then
                ' Setting the current value again skips the page rewrite.
                If Not value = _sensorSelected Then
                    _sensorSelected = value
                    ' Every register not on page 0 is moved to the selected sensor's page, so
                    ' later register reads and writes go to that sensor. This is why many methods
                    ' save sensorSelected and restore it afterwards.
                    For Each regItem In Me.Reg
                        If regItem.Page = 0 Then
                        Else
                            regItem.Page = CUInt(sensorSelected)
                        End If
                    Next
                End If
            End If
        End Set
    End Property
    Private _sensorSelected As Integer = 1
    Public Class SensorOnNetworkClass
        Private _countActive As Integer
        Private _sAct() As Boolean = New Boolean(6) {}
        Private _countNewData As Integer
        Private _sNewData() As Boolean = New Boolean(6) {}
        Public Sub New()
            ClearAllToNotActive()
        End Sub
        Public ReadOnly Property countActive As Integer
            Get
                Return _countActive
            End Get
        End Property
        ''' <summary>
        ''' Valid sensor numbers are 0 to 6, and 0 is never set by the clear methods. Any other
        ''' number throws IndexOutOfRangeException.
        ''' </summary>
        Public Function IsActive(ByVal sID As Integer) As Boolean
            Return _sAct(sID)
        End Function
        Public Sub setActive(ByVal sID As Integer)
            ' The count only changes when the state actually changes, so repeated calls for the
            ' same sensor don't change it twice.
            If _sAct(sID) = False Then
                _sAct(sID) = True
                _countActive += 1
            End If
        End Sub
        Public Sub setNotActive(ByVal sID As Integer)
            If _sAct(sID) = True Then
                _sAct(sID) = False
                _countActive -= 1
            End If
        End Sub
        Public Sub ClearAllToNotActive()
            For ii As Integer = 1 To 6
                _sAct(ii) = False
            Next
            _countActive = 0
        End Sub
        Public ReadOnly Property countNewData As Integer
            Get
                Return _countNewData
            End Get
        End Property
        Public Function hasNewData(ByVal sID As Integer) As Boolean
            Return _sNewData(sID)
        End Function
        Public Sub setNewData(ByVal sID As Integer)
            If _sNewData(sID) = False Then
                _sNewData(sID) = True
                _countNewData += 1
            End If
        End Sub
        Public Sub setNotNewData(ByVal sID As Integer)
            If _sNewData(sID) = True Then
                _sNewData(sID) = False
                _countNewData -= 1
            End If
        End Sub
        Public Sub ClearAllToNotNewData()
            For ii As Integer = 1 To 6
                _sNewData(ii) = False
            Next
            _countNewData = 0
        End Sub
    End Class
    Public Property SensorsOnNetwork() As New SensorOnNetworkClass
    Public Property RecInfo() As RecInfoClass
        Get
            Return _recinfo
        End Get
        Set(ByVal value As RecInfoClass)
            _recinfo = value
        End Set
    End Property

    Public Class RecInfoClass
        Private _AvgCnt As Integer
        Private _Fmax As Single
        Private _RangeG As Integer
        Private _RangeCode As Integer
        Private _sampleRateOpt As Integer  '00=8kHz, 01=4kHz, 10=2kHz, 11=1kHz   to avoid for forcing a sampleRateOption type.
        Public Property Fmax As Single
            'from partID= 16334 and up - spectral information related to maximum frequency and range
            Get
                Return _Fmax
            End Get
            Set(ByVal value As Single)
                _Fmax = value
            End Set
        End Property
        Public Property RangeG As Integer
            'from partID= 16334 and up - spectral information related to maximum frequency and range
            Get
                Return _RangeG
            End Get
            Set(ByVal value As Integer)
                _RangeG = value
            End Set
        End Property
        Public Property AvgCnt As Integer
            'from partID= 16334 and up - spectral information related to maximum frequency and range
            Get
                Return _AvgCnt
            End Get
            Set(ByVal value As Integer)
                _AvgCnt = value
            End Set
        End Property
        Public Property sampleRateOpt As Integer
            Get
                Return _sampleRateOpt
            End Get
            Set(ByVal value As Integer)
                _sampleRateOpt = value   '00=8kHz, 01=4kHz, 10=2kHz, 11=1kHz
            End Set
        End Property
    End Class

#End Region

    '===================================================================
    Protected _recinfo As New RecInfoClass
    Protected _recordMode As String
    Public Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32)
        Dim mask As Double

        mask = 3 * 2 ^ 14
        ' Bits 15:14 of Info1 give the sample rate option, from 0 to 3.
        RecInfo.sampleRateOpt = (Info1 And mask) / 2 ^ 14

        mask = 3 * 2 ^ 12
        ' Only the second mask is used: bits 11:10 of Info1 give the range code, which maps to 20,
        ' 10, 5 or 1 g.
        mask = 3 * 2 ^ 10
        Dim rangeCode As Double = (Info1 And mask) / 2 ^ 10
        Dim fmaxBase As Single
        Select Case rangeCode
            Case 0
                RecInfo.RangeG = 20
            Case 1
                RecInfo.RangeG = 10
            Case 2
                RecInfo.RangeG = 5
            Case 3
                RecInfo.RangeG = 1
        End Select

        mask = 2 ^ 9 - 1
        mask = 2 ^ 4 - 1
        ' AvgCnt is the low four bits of Info2, so it lies between 0 and 15.
        RecInfo.AvgCnt = (Info2 And mask) / 2 ^ 0

        fmaxBase = 10240
        ' Fmax halves for each step of AvgCnt: an AvgCnt of 2 gives 10240 / 4 = 2560.
        RecInfo.Fmax = fmaxBase / 2 ^ RecInfo.AvgCnt
        mask = 2 ^ 2 - 1
    End Sub

    ' Structure alarmStructure 'frequencyHigh:16 frequencyLow:16 X1:16 X2:16 Y1:16 Y2:16 Z1:16 Z2:16
    Public Overridable Function AlarmsReadAll() As AlarmsClass.LsbValuesArray()
        Dim alarmBuffers(3) As AlarmsClass.LsbValuesArray

        alarmBuffers(0) = New AlarmsClass.LsbValuesArray
        alarmBuffers(1) = New AlarmsClass.LsbValuesArray
        alarmBuffers(2) = New AlarmsClass.LsbValuesArray
        alarmBuffers(3) = New AlarmsClass.LsbValuesArray


        ' The target sensor must be in COMMAND_DATA_BUF before the command is written. The 220 ms
        ' wait gives the sensor time to load its alarm limits before the per-SRO reads.
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CType(sensorSelected, UInt32))
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H800)                        ' Excecute the read
        Threading.Thread.Sleep(220)

        ' The array index is the SRO option, from 0 to 3.
        For ii = 0 To 3
            alarmBuffers(ii) = AlarmsReadSRO(ii)
        Next
        Return alarmBuffers
    End Function
    Public Overridable Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray
        '' returns an array of alarm limits in raw LSB form that are read from the device flash memory.
        ' for SRO until upDateSRO.   Note that a update sro and flash sensor must have been called after the alarm write

        ' the method WriteAllalarms() puts the values to flash state and then flash sensor does the
        ' work of writing the values to flash memory.  This reader works AFTER the flash data has been
        ' physicially placed into the flash memory.
        Dim alarmBufferSROne As New AlarmsClass.LsbValuesArray
        Dim almPntr As UInt32 = 0
        Dim sampleFactorMultiplyer As UInt32 = 0
        Dim levelIndexReg As UInt32 = 0

        levelIndexReg = 1UI
        Do
            sampleFactorMultiplyer = CUInt(SROpt * 256)
            ' The SRO option goes in the upper byte and the level in the low byte. For example,
            ' SRO 2 with level 3 gives 0x203.
            almPntr = sampleFactorMultiplyer Or levelIndexReg

            DUT.WriteUnsigned(Reg("ALM_PNTR"), almPntr)
            Threading.Thread.Sleep(1)
            DUT.WriteUnsigned(Reg("COMMAND_S"), &H4000)                     'this is sro on the xxxFFT Alarm Sets (buffers) ONLY MAG, PK, FRQ
            Threading.Thread.Sleep(10)

            Dim hiLow As UInt32 = 0
            hiLow = DUT.ReadUnsigned(Reg("ALM_F_LOW"))
            alarmBufferSROne.frequencyLow(levelIndexReg) = hiLow
            alarmBufferSROne.frequencyHigh(levelIndexReg) = DUT.ReadUnsigned(Reg("ALM_F_HIGH"))
            alarmBufferSROne.X1(levelIndexReg) = DUT.ReadUnsigned(Reg("ALM_X_MAG1"))
            alarmBufferSROne.X2(levelIndexReg) = DUT.ReadUnsigned(Reg("ALM_X_MAG2"))
            alarmBufferSROne.Y1(levelIndexReg) = DUT.ReadUnsigned(Reg("ALM_Y_MAG1"))
            alarmBufferSROne.Y2(levelIndexReg) = DUT.ReadUnsigned(Reg("ALM_Y_MAG2"))

            Threading.Thread.Sleep(1)
            ' UPDT_FLAG is cleared after each level is read.
            DUT.WriteUnsigned(Reg("UPDT_FLAG"), 0)
            levelIndexReg += 1UI
        Loop Until levelIndexReg > 6UI '1 to 6, not 6bits 0 to 5
        Return alarmBufferSROne
    End Function

    Public Overridable Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray)
        Dim almPntr As UInt32 = 0
        Dim sampleFactorMultiplyer As UInt32 = 0
        Dim levelIndexReg As Integer = 0
        Dim WriteCommandValue As UInt32 = 4096UI  '4096 = 0x1000 = writes data to flash state
        Dim flashCommandValue As UInt32 = 1024UI   ' 1024 = 0x0400 = Flash Sensor

        ' aLsbs needs entries 0 to 3, each holding values at levels 1 to 6.
        For ii = 0 To 3              '  for SRO until upDateSRO
            levelIndexReg = 1
            Do
                sampleFactorMultiplyer = CUInt(ii * 256)
                almPntr = sampleFactorMultiplyer Or levelIndexReg
                DUT.WriteUnsigned(Reg("ALM_PNTR"), almPntr)
                Threading.Thread.Sleep(1)
                DUT.WriteUnsigned(Reg("ALM_F_LOW"), aLsbs(ii).frequencyLow(levelIndexReg))
                DUT.WriteUnsigned(Reg("ALM_F_HIGH"), aLsbs(ii).frequencyHigh(levelIndexReg))
                DUT.WriteUnsigned(Reg("ALM_X_MAG1"), aLsbs(ii).X1(levelIndexReg))
                DUT.WriteUnsigned(Reg("ALM_X_MAG2"), aLsbs(ii).X2(levelIndexReg))
                DUT.WriteUnsigned(Reg("ALM_Y_MAG1"), aLsbs(ii).Y1(levelIndexReg))
                DUT.WriteUnsigned(Reg("ALM_Y_MAG2"), aLsbs(ii).Y2(levelIndexReg))
                ' Each level is written to flash state one at a time. It reaches flash memory only
                ' through the commands after the loop.
                DUT.WriteUnsigned(Reg("COMMAND_S"), WriteCommandValue)   '  flash = 4096 = 0x1000
                Threading.Thread.Sleep(1)
                levelIndexReg += 1

            Loop Until levelIndexReg > 6 '1 to 6, not 6bits 0 to 5

        Next
        'NOTE: the flash sensor value, bit 10 must be used or the fft interval data in the end of paged memory will be erased.
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CType((sensorSelected), UInt32))
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), flashCommandValue)      ' command_16K = 1024  'tell the sensor to write the flash state configuration to flash memory
        Threading.Thread.Sleep(1)
        FlashSensor()

    End Sub

    ''' <summary>
    ''' The read comes from the selected sensor's page.
    ''' </summary>
    Overridable Sub RecInfo_Read()
        Dim Info1 As UInt32 = DUT.ReadUnsigned(Reg("REC_INFO1"))
        Threading.Thread.Sleep(1)
        Dim Info2 As UInt32 = DUT.ReadUnsigned(Reg("REC_INFO2"))
        RecInfo_Decode(Info1, Info2)
    End Sub
    Public Overridable Function readSelectedAxis(ByVal reglist As IEnumerable(Of RegMapClasses.RegClass), ByVal nSamples As UInt32) As Double()
        Return DUT.ReadScaledValue(reglist, nSamples)
    End Function
    Public Overridable Property RecordMode() As String
        Get

            Dim value As UInt32 = 0
            Dim mask As Long = 3
            ' Every Get reads REC_CTRL1 from the selected sensor, so each comparison against
            ' RecordMode is one device read.
            value = DUT.ReadUnsigned(Me.Reg("REC_CTRL1"))
            Select Case (value And (mask))
                Case 0
                    _recordMode = "Manual FFT"
                Case 1
                    _recordMode = "Automatic FFT"
                Case 2
                    _recordMode = "Manual Time Capture"
                Case 3
                    _recordMode = "Real Time"
            End Select

            Return _recordMode
        End Get
        Set(ByVal value As String)
            _recordMode = value

            Dim regValue As Long = DUT.ReadUnsigned(Me.Reg("REC_CTRL1"))
            ' This is a read-modify-write: only bits 1:0 change and the rest of REC_CTRL1 is kept.
            Dim localRecordMode As Long = regValue And &HFFFC        ' clears bits 1:0
            ' BufferWidth follows the mode: 256 for the FFT modes, 512 for a time capture and 116
            ' for Real Time. An unknown string leaves bits 1:0 at 0 and leaves BufferWidth as it
            ' was.
            Select Case value
                Case "Manual FFT"
                    BufferWidth = 256
                    localRecordMode = localRecordMode Or 0

                Case "Automatic FFT"
                    BufferWidth = 256
                    localRecordMode = localRecordMode Or 1
                Case "Manual Time Capture"
                    BufferWidth = 512
                    localRecordMode = localRecordMode Or 2
                Case "Real Time"
                    BufferWidth = 116
                    localRecordMode = localRecordMode Or 3
            End Select
            DUT.WriteUnsigned(Me.Reg("REC_CTRL1"), CUInt(localRecordMode))
        End Set
    End Property

#Region "Control Methods"

#Region "initializeDUT, SensorAdd, SensorRemovePreserveID, SensorEraseNetID, SensorDetectAll, TestSensor, AlarmStatusRead, StatusRead"

    Overridable Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As iSensorSpi)

        Dim prodId As UInt32 = DUT.ReadUnsigned(Reg("PROD_ID_16K"))
        Dim scratchDvalue As UInt32 = 0
        Dim test As Double = 0

        ' On a PROD_ID mismatch nothing else is configured, including the SPI settings and the
        ' active sensor list.
        If CLng(prodId) <> prodNumber Then
            Dim msg As String = ""
            msg = msg & "The selected device number, " & prodNumber.ToString & ", does not match" & vbCrLf
            msg = msg & "the PROD_ID register value, " & prodId.ToString & ", read from the device."
            msg &= vbCrLf & vbCrLf & "Cannot complete DUT initialization."
            msg &= vbCrLf & vbCrLf & "Please check your device selection."
            MsgBox(msg, MsgBoxStyle.Critical)
            Exit Sub
        End If
        Spi.SclkFrequency = 2000000
        Spi.StallCycles = 80

        SensorsOnNetwork.ClearAllToNotActive()     'clear active sensor storage

        scratchDvalue = DUT.ReadUnsigned(Reg("SCRATCH_D"))
        If CLng(scratchDvalue) < 1 Then
        Else
            For ii = 6 To 1 Step -1

                ' Bit n of SCRATCH_D marks sensor n as active, and bit 0 is ignored. For example,
                ' 0x0A marks sensors 1 and 3.
                test = CLng(scratchDvalue) And CLng(2 ^ ii)
                If test > 0 Then
                    SensorsOnNetwork.setActive(ii)
                    sensorSelected = ii
                End If
            Next
        End If
        DUT.WriteUnsigned(Reg("GPO_CTRL"), &H8)

        ' The ascending loop leaves the highest active sensor selected. If none are active, the
        ' selection stays as it was.
        For ii = 1 To 6
            If SensorsOnNetwork.IsActive(ii) Then
                sensorSelected = ii
            End If
        Next

    End Sub

    Overridable Sub startStop(ByVal StartStop As String, ByVal Mode As String)
        MessageBox.Show("startStop is not implemented in adisVibeControlBase", "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Dim captureComplete As Boolean = False
        ' After the message this still blocks in a capture wait: the network wait for
        ' "AutomaticModeDemo" and the single-sensor wait for any other mode.
        If Mode = "AutomaticModeDemo" Then
            captureComplete = WaitForNetCapture()
        Else
            captureComplete = WaitForCapture(True)
        End If

    End Sub

    Overridable Sub SensorAdd(ByVal sID As Integer)
        Dim myMsg As New FormMessage

        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H1)
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CUInt(sID))
        myMsg.ShowMessage("Setting up sensor #" & sID.ToString & " on the  network.", 5)
        myMsg.Close()

        ' TestSensor is called for its side effects: it updates the active list and shows the
        ' outcome.
        TestSensor(sID)

    End Sub 'starts a sensor - writes sensor config buf to this one and incriments the sensorcount
    'Stops a sensor - resets the sensor config buf value for the 0 place holder member

    Overridable Sub SensorRemovePreserveID(ByVal sID As Integer)
        Dim myMsg As New FormMessage
        ' The target sensor is put in COMMAND_DATA_BUF before the command that acts on it.
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CUInt(sID))
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H100)
        myMsg.ShowMessage("Sensor #" & sID.ToString & " removed from the network.", 1)
        myMsg.Close()
        SensorsOnNetwork.setNotActive(sID)
    End Sub
    Overridable Sub SensorEraseNetID(ByVal sID As Integer)
        Dim myMsg As New FormMessage
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CUInt(sID))
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H8000)
        myMsg.ShowMessage("Sensor #" & sID.ToString & " network ID erased", 1)
        myMsg.Close()
        SensorsOnNetwork.setNotActive(sID)
    End Sub

    Overridable Sub SensorDetectAll()
        ' Imitates the network setup procedure as in a worst case scenario
        '======================================code below based on retest workflow document
        Dim sID As Integer = 0
        Dim sIDInStart As Integer = sensorSelected      'temporary storage of the existing sensorSelected
        ' Clearing first sends a remove command to every sensor currently marked active before
        ' detection starts.
        ClearActiveSensors()
        For sID = 1 To 6
            DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CUInt(sID))
            Threading.Thread.Sleep(1)
            DUT.WriteUnsigned(Reg("COMMAND_16K"), &H2000)   'assign network ID for the sID in the buffer
            Dim myMsg As New FormMessage
            myMsg.ShowMessage("Looking for sensor #" & sID.ToString & " on the  network.", 3)
            myMsg.Close()

            Threading.Thread.Sleep(1)
            ' A silent test leaves sensorSelected on sID, and the restore after the loop puts it
            ' back.
            TestSensor(sID, False)
        Next
        ' One trigger is sent after all six IDs have been assigned.
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 2) 'trigger excecutes the first network detect command.
        sensorSelected = sIDInStart

    End Sub
    Overridable Function TestSensor(ByVal sID As Integer, Optional ByVal showNoSensorMsg As Boolean = True) As Boolean
        Dim returnCode As Boolean = False
        Dim sensIdRead As Integer = 0
        Dim sensIdCompare As UInt32
        Dim sIDInStart As Integer = sensorSelected        'record where this capture  system is setup at prior to detection.
        ' On success the selection stays on sID. On failure it is restored only when the message
        ' is shown, so a silent test always leaves sID selected.
        sensorSelected = sID     ' change the page pointer to the test sensor
        sensIdRead = CInt(DUT.ReadUnsigned(Reg("SENS_ID")))
        ' The expected SENS_ID is 0xAD00 plus the sensor number. Sensor 3, for example, must
        ' answer 0xAD03.
        sensIdCompare = &HAD00UI
        sensIdCompare += sID
        If sensIdRead = sensIdCompare Then
            returnCode = True
            SensorsOnNetwork.setActive(sID)
        Else
            returnCode = False
            SensorsOnNetwork.setNotActive(sID)
        End If
        If showNoSensorMsg Then
            Dim msg As String
            If returnCode Then
                msg = "Sensor # ( " & sID.ToString & " ) was added to the network"
                MsgBox(msg, MsgBoxStyle.Information)
            Else
                msg = "Sensor # ( " & sID.ToString & " ) was NOT added to the network"
                MsgBox(msg, MsgBoxStyle.Critical)
                sensorSelected = sIDInStart
            End If
        End If
        Return returnCode
    End Function


    Sub ClearActiveSensors()
        Dim startSensor As Integer = sensorSelected 'record where this capture  system is setup at prior to detection.
        For ii = 1 To 6
            If SensorsOnNetwork.IsActive(ii) Then
                sensorSelected = ii
                SensorRemovePreserveID(ii)  'inside this call sensorSelected has activeSensor(ii) setNotActive.  within it the active/non-active class value decrements down to 0.
            End If
        Next
        ' This also resets the count, whatever the remove calls did to it.
        SensorsOnNetwork.ClearAllToNotActive()
        sensorSelected = startSensor   '  return sensorSelected to start value
    End Sub

    Overridable Function AlarmStatusRead() As List(Of UInt32)
        Dim sensorReturnX_Message As UInt32 = 0
        Dim sensorReturnY_Message As UInt32 = 0
        Dim statusReturnList As New List(Of UInt32)

        sensorReturnX_Message = DUT.ReadUnsigned(Reg("ALM_X_STAT"))      'high and low alarm status for the X axis of 6 possible limit regions (all end up with 12 possible bits)
        Threading.Thread.Sleep(1)
        sensorReturnY_Message = DUT.ReadUnsigned(Reg("ALM_Y_STAT"))      'high and low alarm status for the Y axis of 6 possible limit regions

        ' The list always holds X status first and Y status second.
        statusReturnList.Add(sensorReturnX_Message)
        statusReturnList.Add(sensorReturnY_Message)

        Return statusReturnList

    End Function

    Class AlarmStatusClass      '.High1X.......
        Class BandClass  'dont seem to need left right since this agrees with the sensor naming convention where accelerometer designation and gyro designation.
            ''' <summary>
            ''' Indexes 1 and 2 are used, and 0 is a placeholder.
            ''' </summary>
            Public Level(2) As Integer  ' 0 place holder; 0 - High alarm; 1 low alarm
            Sub New()
                Level(1) = 0
                Level(2) = 0

            End Sub
        End Class
        ''' <summary>
        ''' Bands 1 to 6 are created, and Band(0) stays Nothing.
        ''' </summary>
        Public Band(6) As BandClass ' 0 place holder; 0 - High alarm; 1 low alarm 
        Sub New()
            For ii = 1 To 6
                Band(ii) = New BandClass
            Next
        End Sub

    End Class
#End Region


#Region "Mode State Interface methods"

    Overridable Function CancelOP() As Boolean
        userCancel = True
        ' Each comparison reads REC_CTRL1 again from the selected sensor.
        If RecordMode = "Real Time" Then RealTimeStop()
        If RecordMode = "Automatic FFT" Then AutomaticModeStopSelected()
        ' Nothing converts to False in a Boolean function.
        Return Nothing
    End Function

#Region "RealTimeStop_StartReOpt_waitForDR, Statusread, waitForGPIO, WaitForCapture"
    ' Mode Real-time
    Overridable Sub RealTimeSamplingStart()
        'sets UPDT_FLAG bit high starting the acquisition of data
        MessageBox.Show("Sub RealTimeSamplingStart() Must be overridden", "VibeControlBase", MessageBoxButtons.OK, MessageBoxIcon.Hand)

    End Sub

    Overridable Sub AquireBufData()
        'fills the entire buffer with data, starting the acquisition and stopping it when the buffer is full
        ' locks up the API and returns when the buffer is full or the operation has been cancelled by the user or if an error occurs.
        ' For Manual FFT, Automatic FFT, Manual TimeCapture 
        MessageBox.Show("Sub AquireBufData() Must be overridden", "VibeControlBase", MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Sub
    
    Function AutomaticModeStopSelected() As Boolean
        Dim cmdSuccess As Boolean = True
        ' Stop gate on selected sensor
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)
        ' UPDT_FLAG bit 0 = 0
        DUT.WriteUnsigned(Reg("UPDT_FLAG"), 0)
        Return cmdSuccess
    End Function

    Function AutomaticModeStopAll() As Boolean
        Dim cmdSuccess As Boolean = True
        Dim ii As Integer
        ' Stop gate on each active sensor
        Dim currentSensor As Integer = sensorSelected
        Try


            For ii = 1 To 6
                If SensorsOnNetwork.IsActive(ii) Then
                    sensorSelected = ii
                    Threading.Thread.Sleep(1)
                    DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)
                    Threading.Thread.Sleep(1)
                    ' UPDT_FLAG bit 0 = 0
                    DUT.WriteUnsigned(Reg("UPDT_FLAG"), 0)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            cmdSuccess = False
        End Try
        ' The selection is restored even after an exception, because this line is outside the Try.
        sensorSelected = currentSensor
        Return cmdSuccess
    End Function
    Overridable Sub AquireBufDataFFT()
        ' expects sensor(x).data array that has the correct number of maxsample elements
        For ii = 1 To 6
            ' X and Y are replaced with zeroed 512-entry arrays for every sensor. Z is left as it
            ' was.
            Sensor(ii).dataX = New Double(511) {}
            Sensor(ii).dataY = New Double(511) {}
        Next
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)
        Threading.Thread.Sleep(1)    'goto the acquire end method and cancel the gate 
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H2)
        Threading.Thread.Sleep(1)
    End Sub
    Sub RealTimeStop()
        'reset UPDT_FLAG bit high starting the acquisition of data
        waitForGPIO()
        userCancel = True
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)

    End Sub
    Overridable Function WaitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean
        'captures data level1 or level2 for manualTimeCapture or manual/Auto FFTcapture.
        ' doesn't stop capture.....individual modes go on to ----- stop () from there and wait for the appropriate data to be live and  the state object to be in the state
        ' that goes to readData().  return false means user selected CancelOP and ther no data.

        Dim CaptureComplete As Boolean = True
        ' Only the selected sensor's buffer is read.
        CaptureComplete = waitForGPIO()
        If Not CaptureComplete Then
            Return False
        Else
            ReadScaledBufferData(sensorSelected)
            Return CaptureComplete
        End If
    End Function
    Function WaitForNetCapture() As Boolean
        'captures data level1 or level2
        ' doesn't stop capture.....individual modes go on to ----- stop () from there and wait for the appropriate data to be live and  the state object to be in the state
        ' that goes to readData()
        Dim CaptureComplete As Boolean = True
        Dim sID As Integer
        CaptureComplete = waitForGPIO()
        If Not CaptureComplete Then
            Threading.Thread.Sleep(1)
            Return False
        Else
            ' StatusRead fills in the new-data flags that the loop below uses.
            StatusRead()
            Dim sIDInStart As Integer = sensorSelected 'record where this capture  system is setup at prior to detection.

            For sID = 1 To 6
                If SensorsOnNetwork.hasNewData(sID) Then
                    sensorSelected = sID
                    ReadScaledBufferData(sID)
                    'need to set sensor selected back to active at the end of this for loop when done, 
                    'otherwise the enumeration of the packets will be incorrect as well as the rest of the code base.
                End If
            Next
            ' ReadScaledBufferData changes the selection for each sensor it reads, so the starting
            ' sensor is restored here.
            sensorSelected = sIDInStart
            Return CaptureComplete
        End If

    End Function

    Private Sub ReadScaledBufferData(ByVal sID As Integer)
        Dim tempBuf As Double() = New Double(255) {}
        ' This leaves sensorSelected at sID. Callers that loop over sensors restore it themselves.
        sensorSelected = sID
        ' FFT buffers hold unsigned magnitudes, so two's complement decoding is turned off for
        ' these reads. Both registers are set back to True after scaling, in every mode.
        If RecordMode = "Manual FFT" Or RecordMode = "Automatic FFT" Then
            Reg("X_BUF").IsTwosComp = False
            Reg("Y_BUF").IsTwosComp = False
        End If

        ' The buffer pointer is reset before each axis, so both reads start at the first sample.
        DUT.WriteUnsigned(Reg("BUF_PNTR"), 0UI)
        Threading.Thread.Sleep(1)
        ' The read length comes from BufferWidth, so the mode must have been set through
        ' RecordMode for the length to match.
        tempBuf = DUT.ReadScaledValue(Reg("X_BUF"), CUInt(BufferWidth))
        Sensor(sensorSelected).dataX = New Double(tempBuf.Length() - 1) {}            ' default (which is 0)
        Array.Copy(tempBuf, Sensor(sensorSelected).dataX, tempBuf.Length)            ' dont want to defeat array idea so copy into existing array

        DUT.WriteUnsigned(Reg("BUF_PNTR"), 0UI)
        Threading.Thread.Sleep(1)
        tempBuf = DUT.ReadScaledValue(Reg("Y_BUF"), CUInt(BufferWidth))            '
        Sensor(sensorSelected).dataY = New Double(tempBuf.Length() - 1) {}         ' default (which is 0)
        Array.Copy(tempBuf, Sensor(sensorSelected).dataY, tempBuf.Length)           ' dont want to defeat array idea so copy into existing array
        'end read 
        scalePerRecInfo()
        'reset the base so that everyone is using USER-LSB format as default when handed the register to read. 

        Reg("X_BUF").IsTwosComp = True
        Reg("Y_BUF").IsTwosComp = True
    End Sub
    Overridable Function waitForRealTimeData() As Boolean
        Dim captureComplete As Boolean = True
        ' data must be read a certain way in a real-time FFT...cannot bulk read since it was not exactly writen that way.
        captureComplete = waitForGPIO()
        If axisSelected = axis.x Then
            ' Real Time reads 116 samples, which matches the BufferWidth the Real Time mode sets.
            Sensor(sensorSelected).dataX = DUT.ReadScaledValue(Reg("X_BUF"), 116UI)
        Else
            Sensor(sensorSelected).dataY = DUT.ReadScaledValue(Reg("Y_BUF"), 116UI)
        End If
        ' Both axes are scaled over BufferWidth entries, including the axis that was not read in
        ' this call.
        scalePerRecInfo()
        Return captureComplete
    End Function

    ''' <summary>
    ''' Raw values are divided by the range divisor, and FFT modes double it. For example, an FFT at
    ''' 5 g uses 4 * 2 = 8, so a raw 800 becomes 100.
    ''' </summary>
    Sub scalePerRecInfo()
        Dim Divsor As Double = 1.0
        RecInfo_Read()
        Select Case RecInfo.RangeG
            Case 20
                Divsor = 1.0
            Case 10
                Divsor = 2.0
            Case 5
                Divsor = 4.0
            Case 1
                Divsor = 20.0
            ' For an unknown range the divisor stays 1, and FFT modes still double it.
            Case Else
                MsgBox("unknown Rec_Info1 code")
        End Select
        ' if MANUAL FFT OR AUTOMATIC FFT THEN
        If RecordMode = "Manual FFT" Or RecordMode = "Automatic FFT" Then
            Divsor = Divsor * 2
        End If

        ' Division happens in place, so calling this twice on the same data scales it twice. Both
        ' dataX and dataY need at least BufferWidth entries.
        For ii = 0 To BufferWidth - 1
            Sensor(sensorSelected).dataX(ii) = Sensor(sensorSelected).dataX(ii) / Divsor
            Sensor(sensorSelected).dataY(ii) = Sensor(sensorSelected).dataY(ii) / Divsor
        Next
    End Sub

    Sub RealTimeSamplingInitialize()
        'sets UPDT_FLAG bit high starting the acquisition of data
        Dim regValue As Long = DUT.ReadUnsigned(Reg("REC_CTRL1"))
        Dim localRecordMode As Long = regValue And &HFFFC   ' 0xFFFC comes out 1111 1111 1111 1100
        localRecordMode = localRecordMode Or 3
        BufferWidth = 116
        DUT.WriteUnsigned(Reg("REC_CTRL1"), CUInt(localRecordMode))

        ' Stop gate on selected sensor
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)

        Threading.Thread.Sleep(1)    'goto the acquire end method and cancel the gate 
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H2)
    End Sub


    Function waitForDR() As Boolean
        Dim FailCode As Boolean = True
        'when an adisItem is instantiated the corresponding adisinterface and hardware layer
        ' bit is set or indexed to be the default bit for DR (SENS_ID bit 15)
        '  exercise usb watchdog and expect failure
        Dim myRegList As New RegMapClasses.RegMapCollection
        myRegList.Add(Reg("SENS_ID"))
        BFspi.DrPolarity = False
        BFspi.DrActive = True
        Try
            ' Any exception from this data-ready gated read makes the result False. DrActive is
            ' cleared on both paths.
            DUT.ReadUnsigned(myRegList, 1)

        Catch ex As Exception
            FailCode = False
            Threading.Thread.Sleep(1)
        End Try
        BFspi.DrActive = False
        Return FailCode
    End Function
    Function waitForGPIO() As Boolean
        ' local vars
        Dim captureComplete As Boolean = True
        Dim myGio As New Gpio(Sdp, 0)
        Dim mask As Integer = 2
        ' Pin mask 2 on Sdp port 0 is configured and then read as an input.
        myGio.configOutput(mask)
        Dim myGpioBit As New gpioBit(myGio, mask)
        myGpioBit.configInput()
        Dim counts As Integer = 0
        Dim currentStatus As Boolean = False
        ' userCancel is cleared on entry, so a cancel set before the call has no effect. The loops
        ' poll the pin on the calling thread with no timeout and exit only on the edge or when
        ' userCancel is set elsewhere.
        userCancel = False
        ' The first loop waits while the pin is high and the second waits until it is high again.
        ' A level that is already high on entry is therefore not taken as a finished capture; only
        ' a rise after a low counts.
        Do
            If Not userCancel Then currentStatus = myGpioBit.Read()
            counts += 1
        Loop While currentStatus And Not userCancel
        Do Until currentStatus Or userCancel
            If Not userCancel Then currentStatus = myGpioBit.Read()
            counts += 1
        Loop
        captureComplete = currentStatus
        ' A cancel always returns False, even if the pin rose at the same moment.
        If userCancel Then captureComplete = False
        Return captureComplete
    End Function

    Function waitForGPIOSingle() As Boolean
        ' local vars
        Dim captureComplete As Boolean = True
        Dim myGio As New Gpio(Sdp, 0)
        Dim mask As Integer = 2
        myGio.configOutput(mask)
        Dim myGpioBit As New gpioBit(myGio, mask)
        myGpioBit.configInput()
        Dim counts As Integer = 0
        Dim currentStatus As Boolean = False
        userCancel = False
        ' Only a high level is waited for here. If the pin is already high, this returns right
        ' away.
        Do
            currentStatus = myGpioBit.Read()

            counts += 1
        Loop Until currentStatus Or userCancel
        Threading.Thread.Sleep(170) ' to read buffer registers before my GPIO clears
        If userCancel Then captureComplete = False
        Return captureComplete
    End Function
    Function waitForGPIO2LevelsX() As Boolean
        ' local vars
        Dim captureComplete As Boolean = True
        Dim myGio As New Gpio(Sdp, 0)
        Dim mask As Integer = 2
        myGio.configOutput(mask)
        Dim myGpioBit As New gpioBit(myGio, mask)
        myGpioBit.configInput()
        Dim counts As Integer = 0
        Dim currentStatus As Boolean = False
        userCancel = False
        Do
            ' counts prior to the gpio bit falling
            currentStatus = myGpioBit.Read()
            counts += 1
        Loop While currentStatus And Not userCancel

        Do Until currentStatus Or userCancel
            currentStatus = myGpioBit.Read()
            counts += 1
        Loop

        ' Unlike waitForGPIO, the result is the last pin level and is not forced to False when the
        ' user cancels.
        captureComplete = currentStatus
        Return captureComplete
    End Function

    Sub StatusRead()
        ' method looking at every bit in statusBit buffer and doing something triggered by enabled sensors....
        SensorsOnNetwork.ClearAllToNotNewData()
        Dim sensorReturn As Integer = 0

        sensorReturn = CInt(DUT.ReadUnsigned(Reg("STATUS_16K")))
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 16)               ' clearing the data buffer for next operation 
        Threading.Thread.Sleep(1)
        Dim bitMask As Single = &H3F00
        Dim bitMaskValue As Long = sensorReturn And CLng(bitMask)
        ' STATUS_16K bits 8 to 13 flag new data for sensors 1 to 6. For example, 0x0500 sets bits
        ' 8 and 10, which flags sensors 1 and 3.
        For kk = 8 To 13
            If (bitMaskValue And CLng(2 ^ kk)) = 2 ^ kk Then
                SensorsOnNetwork.setNewData(kk - 7)
            End If
        Next kk

    End Sub

    Sub PeriodicModeSet(ByVal upDateSec As Integer)
        Dim initSensorSelected As Integer = sensorSelected

        For sID = 1 To 6
            If SensorsOnNetwork.IsActive(sID) Then
                sensorSelected = sID

                ' Setting the mode through the property also sets BufferWidth to 256.
                RecordMode = "Automatic FFT"

                DUT.WriteUnsigned(Reg("UPDT_INTERVAL"), CUInt(upDateSec))        ' selects the update interval
                ' A scale code of 3 makes UPDT_INTERVAL count whole seconds, so 10 gives 10 s.
                DUT.WriteUnsigned(Reg("INTERVAL_SCL"), &H3)
                DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)   ' writes on all pages enable bit = 1

            End If
        Next
        sensorSelected = initSensorSelected
    End Sub

    Sub Trigger()
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 2)
    End Sub

    Overridable Function SampleRateGet(Optional ByVal externalFrequency As Double = 0) As Double
        Dim sampleRate As Double = 0.0
        ' An externalFrequency of zero or below falls back to the register value.
        If externalFrequency > 0 Then
            sampleRate = externalFrequency
        Else
            Dim smpl_prd As UInt32 = DUT.ReadUnsigned(Reg("SMPL_PRD"))
            ' The upper byte of SMPL_PRD is a power of two divisor. An upper byte of 2 gives 819.2
            ' / 4 = 204.8.
            smpl_prd = (smpl_prd And &HFF00)
            Dim bitRotate As Double = CLng(smpl_prd) / 2 ^ 8
            Dim freqMax As Double = 819.2
            sampleRate = freqMax / 2 ^ bitRotate
        End If
        Return sampleRate
    End Function

    Overridable Function ProductNumberGet() As Integer
        Dim id As Integer

        ' downcast to a 16-bit integer
        id = CInt(DUT.ReadUnsigned(Reg("PROD_ID")))
        Return id

    End Function
    Overridable Overloads Function GetDataLogText(ByVal delim As String) As List(Of String)
        Dim readValue As UInt32 = 0
        ''''''''''''''''''''''''''''Added code for track and trace in standalone mode'''''''''''''''''''''''''''''''''
        Dim sValues As List(Of String) = New List(Of String) ' array to hold the data to return to the top level assembly 
        Dim sampleId As Integer = 0  ' using int casts because of debug problems with uint 
        ' Real Time exports 116 rows from the selected axis only.
        If RecordMode = "Real Time" Then
            For sampleNumber As Integer = 0 To 115
                Dim strSampleValue As String
                If axisSelected = axis.x Then
                    strSampleValue = Sensor(sensorSelected).dataX(sampleNumber).ToString
                Else
                    strSampleValue = Sensor(sensorSelected).dataY(sampleNumber).ToString

                End If
                ' Sample IDs start at 1.
                sampleId = sampleNumber + 1 ' zero based counters in c language while array os passed 1 base when the string is passed with the other parms....
                sValues.Add(sampleId.ToString & delim & strSampleValue.ToString) 'array filled
            Next
        Else
            sValues.Add("Sensor #" & delim & sensorSelected.ToString)

            ' All register values in the header are read from the selected sensor's page.
            readValue = DUT.ReadUnsigned(Reg("REC_INFO1"))
            sValues.Add("REC_INFO1" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("REC_INFO2"))
            sValues.Add("REC_INFO2" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("STATUS"))
            sValues.Add("DIAG_STAT" & delim & readValue.ToString)  ' Now more in aligment with the product.

            readValue = DUT.ReadUnsigned(Reg("ALM_X_STAT"))    '  
            sValues.Add("ALM_X_STAT" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("ALM_Y_STAT"))
            sValues.Add("ALM_Y_STAT" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("ALM_X_PEAK"))   '  use this to do analysis on the data....
            sValues.Add("ALM_X_PEAK" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("ALM_Y_PEAK"))
            sValues.Add("ALM_Y_PEAK" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("ALM_X_FREQ"))
            sValues.Add("ALM_X_FREQ" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("ALM_Y_FREQ"))
            sValues.Add("ALM_Y_FREQ" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("TIME_STAMP_H"))
            sValues.Add("TIME_STAMP_H" & delim & readValue.ToString)

            readValue = DUT.ReadUnsigned(Reg("TIME_STAMP_L"))
            sValues.Add("TIME_STAMP_L" & delim & readValue.ToString)

            sValues.Add("Sample #" & delim & "X axis" & delim & "Y axis")

            ' The row count follows dataX, so dataY must be at least as long.
            For sampleNumber = 0 To Sensor(sensorSelected).dataX.Length - 1

                Dim speedValueX As Double = Sensor(sensorSelected).dataX(sampleNumber)
                Dim speedValueY As Double = Sensor(sensorSelected).dataY(sampleNumber)   'separate line to allow the loading of a variable which the debug system might inspect.

                sampleId = sampleNumber + 1
                sValues.Add(sampleId.ToString & delim & speedValueX.ToString & delim & speedValueY.ToString)
            Next sampleNumber
        End If
        Return sValues
    End Function
    '
    Overridable Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean)

        DUT.WriteUnsigned(Reg("GPO"), &H8)

    End Sub
    Overridable Sub ExternalTriggerEnabled(ByVal enable As Boolean)

    End Sub
    Sub ResetDUT()
        ' 2^7 is 0x80, which is written as 128.
        DUT.WriteUnsigned(Reg("COMMAND_16K"), CUInt(Math.Pow(2, 7)))
    End Sub

    Overridable Sub writeCommand(ByVal cmdKey As String)

        Dim cmd As CommandClass = Nothing
        Try
            ' An unknown key or register label ends up in the message box and is not rethrown.
            cmd = cmdCollection(cmdKey)
            Dim cmdReg = Me.Reg(cmd.RegLabel)
            DUT.WriteCommand(cmdReg, cmd)

        Catch ex As Exception
            Dim msg As String = vbCrLf & "writeCommand (" & cmdKey & ") was not executed."
            MsgBox(ex.Message & msg, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#End Region
#End Region


    Private _bufferWidth As Integer = 256

    ''' <summary>
    ''' The default is 256 until a mode is set.
    ''' </summary>
    Property BufferWidth() As Integer
        Get
            Return _bufferWidth
        End Get
        Set(ByVal value As Integer)
            _bufferWidth = value
        End Set
    End Property

    Sub CheckUpDateInterval()
        Dim scaleRead As Integer = CInt(DUT.ReadUnsigned(Reg("INTERVAL_SCL")))
        Dim scaleMultiplier As Single = 0
        Select Case scaleRead
            Case 0
                scaleMultiplier = 0.03052
            Case 1
                scaleMultiplier = 0.488
            Case 2
                scaleMultiplier = 7.8125
            Case 3
                scaleMultiplier = 1000
        End Select
        Dim upDate As Integer = CInt(DUT.ReadUnsigned(Reg("UPDT_INTERVAL")))
        ' The same scale codes as UpdateIntervalRead, but in milliseconds: 0.488 * 4000 = 1952.
        Dim upDateInterval As Single = scaleMultiplier * upDate ' .488 * 4000
        ' Anything shorter than 1952 ms is replaced by scale code 1 with 4000 counts. INTERVAL_SCL
        ' is not masked here, so a code outside 0 to 3 gives a multiplier of 0 and also triggers
        ' the reset.
        If upDateInterval < 1952 Then
            DUT.WriteUnsigned(Reg("INTERVAL_SCL"), 1UI)
            Threading.Thread.Sleep(1)
            DUT.WriteUnsigned(Reg("UPDT_INTERVAL"), 4000UI)
            Threading.Thread.Sleep(1)
        End If
    End Sub

    Overridable Sub writeEscape()
        If RecordMode = "Automatic FFT" Then
            DUT.WriteUnsigned(Reg("COMMAND_S"), &H800)
        End If
    End Sub

    Sub FlashSensor()
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), CUInt(sensorSelected))
        Threading.Thread.Sleep(1)
        ' The sensor number goes to COMMAND_DATA_BUF first, then flash state is written, then
        ' COMMAND_16K executes.
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H1000)                     ' write the data to flash state
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H2)
        Threading.Thread.Sleep(100) ' program execution time for writing flash memory = 4.3ms
    End Sub

End Class
