''' <summary>
''' Drives a three-axis capture device. The constructor sets up one sensor, three alarm slots, the
''' SPI ready pin and a GPIO input on bit 2 used to watch data ready, then fills the main form's
''' record-mode list. RecordMode maps mode names to capture commands and buffer widths. startStop
''' sends the record command and then blocks in the data-ready waits, which poll the pin while
''' pumping UI events, read the X, Y and Z buffers into the selected sensor and redraw the plot. The
''' Stop branch sets DrWaitCancel and userCancel, which end those waits; GetDataLogText exports the
''' last buffers as delimited rows.
''' </summary>
Public Class adis16223control
    Inherits adisVibeControlBase
    Protected _alarms As New AlarmsClass
    Protected _pollingStop As Boolean = False

    ''' <summary>
    ''' GPIO is port 0 of the SDP board, and bfDRpin reads its bit 2 as the data-ready line polled
    ''' by the wait loops.
    ''' </summary>
    Private GPIO As AdisApi.Gpio
    Private bfDRpin As adisInterface.gpioBit
    ''' <summary>
    ''' The Stop branch of startStop sets this to break the pin loops; DrPinWaitOneLevel clears it
    ''' on entry, but DrPinWaitTwoLevels does not.
    ''' </summary>
    Private DrWaitCancel As Boolean = False

    Sub New(ByVal Reg As RegMapClasses.RegMapCollection, ByRef dutCom As adisInterface.IDutInterface, _
                    ByRef cmdCollection As RegMapClasses.CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As AdisApi.AdisBase)
        MyBase.New(Reg, dutCom, cmdCollection, BFspi, SDP)

        ' Any exception here only shows a message box, and the code after the Try still runs, so
        ' polarity and form setup happen even if pin setup failed.
        Try

            DUT = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            Me.BFspi = BFspi
            Sdp = SDP

            ' The alarm and sensor slots are used from index 1; only sensor 1 is created and made
            ' active, and it is the one selected.
            AlarmStatus(1) = New AlarmStatusClass
            AlarmStatus(2) = New AlarmStatusClass
            AlarmStatus(3) = New AlarmStatusClass
            SensorsOnNetwork.setActive(1)
            SensorSelected = 1

            Sensor(1) = New SensorClass

            ' The SPI ready pin is port H bit 1, not inverted; waitForRegRead sets the bit and
            ' invert again and changes DrPolarity.
            BFspi.ReadyPin.Port = AdisApi.PortType.H
            BFspi.ReadyPin.Bit = 1
            BFspi.ReadyPin.Invert = False

            GPIO = New AdisApi.Gpio(SDP, 0)
            GPIO.configInput(2)
            bfDRpin = New adisInterface.gpioBit(GPIO, 2)
            bfDRpin.configInput()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & "16223control.vb")
        End Try

        BFspi.DrPolarity = False   'data ready, active low  (1=not active)
        ' These names must match the strings compared in the RecordMode setter and in startStop,
        ' or a selection falls into their Case Else error boxes.
        Dim tmpList As New List(Of String)
        tmpList.Add("Manual")
        tmpList.Add("Automatic")
        tmpList.Add("Event")
        tmpList.Add("Extended")
        FormMain.RecordModeComboBoxInit(tmpList)

        FormMain.AlarmsToolStripMenuItem.Visible = False
        FormMain.DemoToolStripMenuItem.Visible = False
        FormMain.NetworkToolStripMenuItem.Visible = False
    End Sub


    Public Overrides Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi)
        Dim regVal As UInteger
        Dim msg As String = ""

        ' The PROD_ID value is compared numerically with the selected part number; on a mismatch
        ' nothing is configured and only an error box is shown.
        regVal = DUT.ReadUnsigned(Reg.Item("PROD_ID"))

        If regVal <> prodNumber Then
            msg = ""
            msg += "The selected device number, " & prodNumber.ToString & ", does not match" & vbCrLf
            msg += "the PROD_ID register value, " & regVal.ToString & ", read from the device."
            msg += vbCrLf & vbCrLf & "Cannot complete DUT initialization."
            msg += vbCrLf & vbCrLf & "Please check your device selection."
            MsgBox(msg, MsgBoxStyle.Critical)
        Else
            ' Clock and stall settings and the DIO commands are applied only after the ID check
            ' passes.
            Spi.SclkFrequency = 1000000
            Spi.StallCycles = 50
            ' writeCommand looks commands up by name; DIO 2 is set active low, which matches the
            ' wait loops treating a high read as not ready.
            writeCommand("DIO 1 output")
            writeCommand("DIO 1 active high")
            writeCommand("DIO 1 busy indicator output")
            writeCommand("DIO 2 output")
            writeCommand("DIO 2 active low")
            writeCommand("DIO 2 busy indicator output")
            SensorsOnNetwork.setActive(1)

            FormMain.recordModeShow()
        End If
    End Sub


    ''' <summary>
    ''' A Start call blocks on the UI thread until data ready or Stop; Application.DoEvents inside
    ''' the waits is what lets a Stop click re-enter this method.
    ''' </summary>
    Public Overrides Sub startStop(ByVal StartStop As String, ByVal Mode As String)
        Select Case StartStop
            Case "Start"
                ' Reset so the Automatic loop runs until a Stop call sets it again.
                userCancel = False
                Select Case Mode
                    Case "Manual"
                        ' BufferWidth must be set before capture because ReadBuffers reads that
                        ' many samples per axis; Extended uses 3 * 1024 = 3072.
                        BufferWidth = 1024
                        writeCommand("Record start/stop")
                        DrPinWaitOneLevel()
                    Case "Automatic"
                        BufferWidth = 1024
                        writeCommand("Record start/stop")
                        DrPinWaitOneLevel()
                        ' After the first capture, each pass waits for data ready to rise and then
                        ' fall again, then reads and plots a new buffer.
                        Do While Not userCancel     'stop button pressed
                            DrPinWaitTwoLevels()
                        Loop
                    Case "Event"
                        BufferWidth = 1024
                        writeCommand("Record start/stop")
                        DrPinWaitOneLevel()
                    Case "Extended"
                        BufferWidth = 3 * 1024
                        writeCommand("Record start/stop")
                        DrPinWaitOneLevel()
                    Case Else
                        Dim msg As String = "Unknown case Start 16223    " & Mode
                        MessageBox.Show(msg, "Vibration_Evaluation", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select

            Case "Stop"
                ' Both flags are needed: DrWaitCancel breaks the pin loop in progress, and
                ' userCancel ends the outer Automatic loop.
                DrWaitCancel = True  'stop in Automatic record

                userCancel = True
                Select Case Mode
                    Case "Manual"
                    Case "Automatic"
                        ' Selecting Automatic again afterwards leaves the device in the mode the
                        ' UI still shows.
                        writeCommand("Capture Mode Manual")   'stop automatic
                        writeCommand("Capture Mode Automatic")
                    Case "Event"
                    Case "Extended"
                    Case Else
                        Dim msg As String = "Unknown case Stop() 16223    " & Mode
                        MessageBox.Show(msg, "Vibration_Evaluation", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
        End Select
    End Sub


    Public Overrides Property RecordMode() As String
        Get
            ' Only bits 2 and 3 (mask &HC) select the mode; for example 6 And &HC = 4 gives
            ' Automatic, and the result is also cached in _recordMode.
            Dim cmdReg As UInteger = DUT.ReadUnsigned(Reg.Item("CAPT_CTRL"))
            Dim mode As Integer = cmdReg And &HC

            Select Case mode
                Case &H0
                    _recordMode = "Manual"
                Case &H4
                    _recordMode = "Automatic"
                Case &H8
                    _recordMode = "Event"
                Case &HC
                    _recordMode = "Extended"
                Case Else
                    MessageBox.Show("16223control Unknown CAPT_CTRL code    " & mode, "Vibration_Evaluation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
            Return _recordMode
        End Get
        Set(ByVal value As String)
            ' The name is stored before it is checked, so an unknown string stays in _recordMode
            ' even though an error box is shown.
            _recordMode = value
            Select Case value
                Case "Manual"
                    BufferWidth = 1024
                    writeCommand("Capture Mode Manual")   'sets CAPT_EN and CAPT_AUTO to 0:0
                Case "Automatic"
                    BufferWidth = 1024
                    writeCommand("Capture Mode Automatic")   'sets CAPT_EN and CAPT_AUTO to 0:1
                Case "Event"
                    BufferWidth = 1024
                    writeCommand("Capture Mode Event")   'sets CAPT_EN and CAPT_AUTO to 1:0
                Case "Extended"
                    BufferWidth = 3 * 1024
                    writeCommand("Capture Mode Extended")   'sets CAPT_EN and CAPT_AUTO to 1:1
                Case Else
                    Dim msg As String = "adis16223control.RecordMode()" & "Set" & "; No record mode String match."
                    MessageBox.Show(msg, "Vibration_Evaluation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
        End Set
    End Property    'RecordMode


    Public Sub ReadBuffers()
        ' Each call replaces the selected sensor's three arrays with BufferWidth scaled samples;
        ' GetDataLogText assumes all three have the same length.
        Sensor(SensorSelected).dataX = DUT.ReadScaledValue(Reg("CAPT_BUFX"), CUInt(BufferWidth))
        Sensor(SensorSelected).dataY = DUT.ReadScaledValue(Reg("CAPT_BUFY"), CUInt(BufferWidth))
        Sensor(SensorSelected).dataZ = DUT.ReadScaledValue(Reg("CAPT_BUFZ"), CUInt(BufferWidth))
    End Sub

    ''' <summary>
    ''' Polls every 10 ms while the pin reads high; buffers are read and plotted even after a
    ''' cancel, and only a cancel returns False.
    ''' </summary>
    Public Function DrPinWaitOneLevel() As Boolean
        Dim ok As Boolean = True
        Dim drVal As Boolean
        DrWaitCancel = False
        drVal = bfDRpin.Read()
        Do While drVal And Not DrWaitCancel  'if DR pin still high wait until it goes low
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            drVal = bfDRpin.Read()
        Loop
        If (DrWaitCancel) Then ok = False
        ReadBuffers()
        FormMain.PlotData()
        Return ok
    End Function    'DrPinWaitOneLevel

    ''' <summary>
    ''' Waits for a full cycle, low to high and then high to low; because DrWaitCancel is not
    ''' cleared here, a Stop seen earlier makes both loops exit at once.
    ''' </summary>
    Public Function DrPinWaitTwoLevels() As Boolean
        Dim ok As Boolean = True
        Dim drVal As Boolean

        drVal = bfDRpin.Read()
        Do While Not drVal And Not DrWaitCancel  'if DR pin still low wait until it goes high
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            drVal = bfDRpin.Read()
        Loop

        Do While drVal And Not DrWaitCancel  'if DR pin still high wait until it goes low
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            drVal = bfDRpin.Read()
        Loop

        If (DrWaitCancel) Then ok = False
        ReadBuffers()
        FormMain.PlotData()
        Return ok
    End Function    'DrPinWaitTwoLevels


    Public Function waitForStatusBitTwoLevels() As Boolean
        Dim loopCount As Integer = 0
        Dim statusReg As UInteger
        Dim ok As Boolean = True

        userCancel = False
        While Not userCancel And ok
            statusReg = DUT.ReadUnsigned(Reg.Item("STATUS"))
            ' (statusReg And &H80) / &H80 turns bit 7 into 0 or 1; the first loop runs until the
            ' bit clears, the second until it sets again.
            If (statusReg And &H80) / &H80 = 0 Then ok = False
            loopCount += 1
            System.Threading.Thread.Sleep(1)
        End While

        ok = True
        While Not userCancel And ok
            statusReg = DUT.ReadUnsigned(Reg.Item("STATUS"))
            If (statusReg And &H80) / &H80 = 1 Then ok = False
            loopCount += 1
            System.Threading.Thread.Sleep(1)
        End While

        ' Returns True whether the bit changed or userCancel ended the wait.
        Return True
    End Function    'waitForStatusBitTwoLevels

    ''' <summary>
    ''' Polls bit 7 of STATUS without sleeping until it reads 1 or userCancel is set; userCancel is
    ''' not reset here, and the result is always True.
    ''' </summary>
    Public Function waitForDRstatusBit() As Boolean
        Dim loopCount As Integer = 0
        Dim statusReg As UInteger
        Dim ok As Boolean = True

        ok = True
        While Not userCancel And ok
            statusReg = DUT.ReadUnsigned(Reg.Item("STATUS"))
            If (statusReg And &H80) / &H80 = 1 Then ok = False
            loopCount += 1
        End While

        Return True
    End Function    'waitForDRstatusBit


    Public Function waitForRegRead() As Boolean
        Dim rc As Boolean = True
        Dim regList As New RegMapClasses.RegMapCollection

        ' PROD_ID is read once with data-ready gating enabled on the SPI; an exception from that
        ' read is what makes this return False.
        regList.Add(Reg.Item("PROD_ID"))   'using prodid because it has no side effects

        BFspi.ReadyPin.Bit = 1
        BFspi.ReadyPin.Invert = False
        BFspi.DrPolarity = True    'data ready, active high
        BFspi.DrActive = True
        Try
            DUT.ReadUnsigned(regList, 1)
        Catch ex As Exception
            rc = False
            Threading.Thread.Sleep(1)
        End Try
        ' Gating is turned off again, but DrPolarity keeps the value set above.
        BFspi.DrActive = False

        Return rc
    End Function

    Public Overrides Function GetDataLogText(ByVal delim As String) As List(Of String)
        Dim outputString As New List(Of String)
        Dim recordCount As Integer = 0
        Dim i As Integer = 0

        ' Writes a header, then one row per sample numbered from 1; with BufferWidth 1024 the list
        ' holds 1025 lines.
        outputString.Add("Sample #" & delim & "X axis" & delim & "Y axis" & delim & "Z axis")

        ' The row count follows dataX, and the Y and Z arrays are indexed with the same index.
        For i = 0 To Sensor(SensorSelected).dataX.Length - 1
            Dim dataX As Double = Sensor(SensorSelected).dataX(i)
            Dim dataY As Double = Sensor(SensorSelected).dataY(i)
            Dim dataZ As Double = Sensor(SensorSelected).dataZ(i)
            recordCount = i + 1
            outputString.Add(recordCount.ToString & delim & dataX.ToString & delim & dataY.ToString & delim & dataZ.ToString)
        Next

        Return outputString
    End Function

End Class
