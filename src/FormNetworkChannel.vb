Public Class FormNetworkChannel

    ' This Form is called by the Network Windows Form.
    ' It allows for setting any given channel from a
    ' user entered value.

    ' Class Variables:
    ' DutCon: See Below, Just sets the channels.

    Private _DutCon As adisVibeControlBase

    Private _Busy As Boolean = False
    Private _newText As String = ""

    Private Sub FormNetworkChannel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Gets the current channel number and puts it in the text box.
        LabelBusy.Visible = False
        Dim regCode As UInt32 = 0
        ' The value shown on load is the base's channel, not a sensor's.
        regCode = Dut.ReadUnsigned(Reg("TX_POWER_CTRL_16K"))
        TextBoxChannel.Text = (TxCtrlGetChannelNum(regCode)).ToString
    End Sub

    Private Sub ButtonSetChannel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSetChannel.Click

        Dim channelNumber As UInt32 = 0

        ' TryParse rejects blank text, signs, non-digits and values above UInt32.MaxValue, so the
        ' check below only needs an upper bound.
        If UInt32.TryParse(TextBoxChannel.Text, channelNumber) Then
        Else
            Dim msg As String = "Channel number must be a unitary integer."
            MsgBox(msg, MsgBoxStyle.Critical)
            Exit Sub
        End If

        If channelNumber > 50 Then
            MsgBox("ERROR, channelNumber > 50; sub writeChannel", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Busy = True
        Try
            'Set the station identification code for the sensors on the Network

            Dim sensor As Integer = Nothing

            ' Sensor numbers 1 to 6 are also written below as each sensor's station ID. All sensors
            ' are set before the base, so the base stays on the old channel until the loop ends.
            For sensor = 1 To 6
                If Me.DutCon.SensorsOnNetwork.IsActive(sensor) Then

                    Me.newText = "sensor " & sensor.ToString

                    ' The channel, calibration and station ID writes below are meant for this sensor,
                    ' so the selection must come first.
                    Me.DutCon.SensorSelected = sensor
                    System.Threading.Thread.Sleep(1)

                    'Sets the channel of the sensor.
                    writeChannel(channelNumber, "229")

                    System.Threading.Thread.Sleep(10)
                    'Calibration Preperatory Commands
                    Dut.WriteUnsigned(Reg("COMMAND_S"), &H40)
                    Dut.WriteUnsigned(Reg("COMMAND_16K"), &H2)
                    System.Threading.Thread.Sleep(800)
                    'Calibration
                    Dut.WriteUnsigned(Reg("COMMAND_S"), &H80)
                    Dut.WriteUnsigned(Reg("COMMAND_16K"), &H2)

                    'I wasn't waiting long enough at 500, but 800 sec
                    System.Threading.Thread.Sleep(800)
                    'Writes the Station ID into the sensor.
                    Dut.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sensor)
                    System.Threading.Thread.Sleep(10)
                    'Programs the sensor with the Data in the data buffer (the station ID)
                    Dut.WriteUnsigned(Reg("COMMAND_16K"), &H100)
                    System.Threading.Thread.Sleep(1)
                    'Resets the TX to 8 bit, hopefully resets the TX channel. ( GPO reset )
                    Dut.WriteUnsigned(Reg("GPO_CTRL"), &H8)

                    ' The sensor is now on the new channel and is dropped from the active list.
                    ' SensorDetectAll at the end finds it again.
                    Me.DutCon.SensorsOnNetwork.setNotActive(sensor)
                    System.Threading.Thread.Sleep(100)
                End If
            Next

            'This section sets the base

            Me.newText = "Base"

            'Sets the channel of the Base
            writeChannel(channelNumber, "16K")

            'Then Calibrates the Base
            Dut.WriteUnsigned(Reg("COMMAND_16K"), &H40)
            Threading.Thread.Sleep(500)
            ' The base gets the same 0x40 then 0x80 calibration pair as the sensors, but sent straight
            ' to COMMAND_16K.
            Dut.WriteUnsigned(Reg("COMMAND_16K"), &H80)
            Threading.Thread.Sleep(500)

            'Detects the sensors on the network, makes adding an extra connection unectecessary.
            Me.DutCon.SensorDetectAll()
            'In the network screen, changes the channel displayed to relect the sensors new channel
            FormNetwork.dgUpdate()
        Finally
            ' Re-enables the input controls and allows the dialog to close again, also when a
            ' device call fails.
            Busy = False
        End Try

    End Sub

    ''' <summary> Writes a channel to a target ( the COMMAND_16K and the buffer ),
    '''           then resets the command and the buffer. </summary>
    ''' <param name="channelNum"> valid range would be 1 to 50 </param>
    ''' <param name="target229or16K"> 229 or 16K, otherwise an error is shown </param>
    ''' <revisionHistory>
    ''' <para> Date Created:     4/17/08   </para>
    ''' <para> Date Modified:    4/17/08   </para>
    ''' <para> Check-in Comment: initial program check in  </para>
    ''' </revisionHistory>
    Private Sub writeChannel(ByVal channelNum As UInt32, ByVal target229or16K As String)

        If channelNum > 50 Then
            MsgBox("ERROR, chanelNumber > 50; sub writeChannel", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' "229" selects the sensor register TX_POWER_CTRL_S and "16K" selects the base register.
        ' Any other code writes nothing.
        If target229or16K = "229" Or target229or16K = "16K" Then
        Else
            MsgBox("Error sub write channel: Unknown Target code", MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' 1) Read the value of the TX_POWER_CTRL_16K register
        Dim target As String = "TX_POWER_CTRL_S"
        If target229or16K = "16K" Then target = "TX_POWER_CTRL_16K"
        Dim txCtrlTemp As UInt32 = 0
        Dim txCtrlTempLowByte As UInt32 = 0
        Dim newTxCntrl As UInt32 = 0

        txCtrlTemp = Dut.ReadUnsigned(Reg(target))

        ' 2) Mask the lower byte into a new variable
        txCtrlTempLowByte = txCtrlTemp And &H1F
        ' 3) Perform the conversion to the desired register setting
        ' 4) Add that to the value obtained in (2)
        newTxCntrl = CUInt(channelNum * (2 ^ 8)) Or txCtrlTempLowByte
        ' 5) Write that new value to the TX_POWER_CTRL_16K register
        System.Threading.Thread.Sleep(10)

        ' The channel is written into the byte above the low bits. Only bits 0-4 of the old value
        ' are kept. For example, channel 12 with an old low part of 0x07 writes 0x0C07. Every
        ' other bit is written as zero.
        Dut.WriteUnsigned(Reg(target), newTxCntrl)

    End Sub

    ''' <summary> Determines if the current sensor selected or base is busy, ie, if setChannel is 
    '''           executing. Does not allow the program to go down if the sensor is busy. </summary>
    ''' <revisionHistory>
    ''' <para> Date Created:     4/17/08   </para>
    ''' <para> Date Modified:     4/17/08   </para>
    ''' <para> Check-in Comment: initial program check in  </para>
    ''' </revisionHistory>
    Private Sub FormNetworkChannel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The DoEvents calls in the Busy and newText setters let a close request arrive in the
        ' middle of a run. This check is what keeps the dialog open until the run ends.
        If Me.Busy Then
            Dim lines As String = "Network Channel Window may not be closed while busy." & vbNewLine & vbNewLine
            MsgBox(lines, MsgBoxStyle.OkOnly, Application.ProductName)
            e.Cancel = True
        End If

    End Sub

    Public Property DutCon() As adisVibeControlBase

        'Holds the Main Windows DutControl so that it can call the
        'Formnetwork.vb to be used and updated (dgUpdate)
        'All channels are configured with all sensors off the network,
        'by detecting all the sensors at the end of the process the channels
        'are readjusted.

        Get
            Return _DutCon
        End Get
        Set(ByVal value As adisVibeControlBase)
            _DutCon = value
        End Set
    End Property

    Public Property Busy() As Boolean
        'set the var _Busy, which Makes sure the sensor selected is not
        'changed while being calibrated. 
        Get
            Return _Busy
        End Get
        Set(ByVal value As Boolean)
            _Busy = value
            If value = True Then
                LabelBusy.Visible = True
                ButtonSetChannel.Enabled = False
                TextBoxChannel.Enabled = False
            Else
                LabelBusy.Visible = False
                ButtonSetChannel.Enabled = True
                TextBoxChannel.Enabled = True
            End If
            Me.Refresh()
            ' DoEvents repaints the label while the UI thread is blocked by the sleeps. It also
            ' processes any queued input, which is why the controls are disabled before it runs.
            Application.DoEvents()
        End Set
    End Property
    Public Property newText() As String
        'LabelBusy.Text is updated every time newText is set:
        'LabelBusy.Text = "Setting Network Channel" & " " & newText.

        Get
            Return _newText
        End Get
        Set(ByVal value As String)
            Dim original As String = "Setting Network Channel"
            _newText = value
            ' For example, "sensor 3" shows "Setting Network Channel sensor 3".
            LabelBusy.Text = original & " " & value
            Me.Refresh()
            Application.DoEvents()
        End Set
    End Property

    ''' <summary> TxCtrlGetChannelNum: Reads the value of the TX_POWER_CTRL_16K , byte 1.5, register 
    '''           and returns the channel number. </summary>
    ''' <returns> Returns the channel value of the TX_POWER_CTRL_16K, byte 1.5, register as an unsigned
    '''           integer. </returns>
    ''' <revisionHistory>
    ''' <para> Date Created:     4/17/08   </para>
    ''' <para> Date Modified:     4/17/08   </para>
    ''' <para> Check-in Comment: initial program check in  </para>
    ''' </revisionHistory>
    Private Function TxCtrlGetChannelNum(ByVal regCode As UInt32) As UInt32

        'FROM DIAGRAPH - Reads the value of control register TX_POWER_CTRL(16k) and 
        'returns the channel number.
        'Get channel number
        Dim channelNumTemp As UInt32 = 0
        ' The channel sits in bits 8-13 of the register. For example, 0x0C07 masked to 0x0C00 and
        ' divided by 256 gives 12. The division is exact, so the conversion back to UInt32 loses
        ' nothing. A 6-bit field can read back up to 63.
        channelNumTemp = CType((regCode And (&H3F00)) / 2 ^ 8, UInt32)

        Return channelNumTemp
    End Function


End Class
