' STAND-IN: a plain simulated device in place of the real sensors, which cannot be had here.
' A register memory per page, keyed by register label. Its product and starting register values
' come from a settings file (see the *.standin examples beside this file):
'   product = 16227               the part number that PROD_ID / PROD_ID_16K answer
'   REC_CTRL = 0x0400             a register's starting value (page 0: the device, or the ADIS16000 base)
'   sensor = 1, 3, joined         ADIS16000 only: a sensor with network ID 1 (0: none), radio channel 3, joined or left
'   sensor.REC_CTRL1 = 0x0001     starting value of a register on every listed sensor
'   X = 100, -20, 3               raw samples that the X (Y, Z) buffer holds after each capture
' A capture starts on the record command and lasts CaptureMs; the data-ready pin follows it by
' the clock. Automatic and real-time modes repeat captures until they are stopped.
Imports RegMapClasses

Namespace AdisApi

    Public Class SimulatedDevice

        ''' <summary>A register memory: the device itself, the ADIS16000 base, or one of its sensors.</summary>
        Public Class Unit
            Public ReadOnly Registers As New Dictionary(Of String, UInteger)(StringComparer.OrdinalIgnoreCase)
            Public Property Id As Integer
            Public Property Joined As Boolean
            ' A run of captures: started by the record command, repeating in automatic modes.
            Public Running As Boolean
            ' Escaped in an automatic mode: no more captures until the record command ends the run.
            Public Halted As Boolean
            Public CaptureStart As Long
            Public ReadOnly Buffers As UInteger()() = {New UInteger() {}, New UInteger() {}, New UInteger() {}}
            Public ReadOnly Positions As Integer() = {0, 0, 0}
            ' Alarm limits by ALM_PNTR (rate option * 256 + level), in AlarmLabels order.
            Public ReadOnly Alarms As New Dictionary(Of UInteger, UInteger())

            Public Function Value(ByVal label As String) As UInteger
                Dim v As UInteger = 0
                Registers.TryGetValue(label, v)
                Return v
            End Function
        End Class

        Public Const CaptureMs As Integer = 150
        Public Const IdleMs As Integer = 150
        Private ReadOnly _clock As Stopwatch = Stopwatch.StartNew()
        Private Shared ReadOnly AlarmLabels As String() = {"ALM_F_LOW", "ALM_F_HIGH", "ALM_X_MAG1", "ALM_X_MAG2", "ALM_Y_MAG1", "ALM_Y_MAG2", "ALM_Z_MAG1", "ALM_Z_MAG2"}
        ' After COMMAND_16K 0x0001, the next COMMAND_DATA_BUF write names the new sensor's ID.
        Private _pairing As Boolean

        Public ReadOnly Property Product As Integer
        Public ReadOnly Property Main As New Unit
        Public ReadOnly Property Sensors As New List(Of Unit)
        Public ReadOnly Property Samples As UInteger()() = {New UInteger() {}, New UInteger() {}, New UInteger() {}}

        Public Sub New(ByVal settingsFile As String)
            Dim sensorValues As New Dictionary(Of String, UInteger)
            For Each fields In DataFile.ReadRows(settingsFile)
                Dim pair As String() = String.Join(",", fields).Split("="c)
                Dim key As String = pair(0).Trim()
                Dim value As String = pair(1).Trim()
                If key.Equals("product", StringComparison.OrdinalIgnoreCase) Then
                    Product = CInt(DataFile.ParseNumber(value))
                ElseIf key.Equals("sensor", StringComparison.OrdinalIgnoreCase) Then
                    Dim s As String() = value.Split(","c)
                    Dim sensor As New Unit With {.Id = CInt(s(0)), .Joined = s(2).Trim().Equals("joined", StringComparison.OrdinalIgnoreCase)}
                    sensor.Registers("TX_POWER_CTRL_S") = CUInt(DataFile.ParseNumber(s(1)) << 8)
                    Sensors.Add(sensor)
                ElseIf key.StartsWith("sensor.", StringComparison.OrdinalIgnoreCase) Then
                    sensorValues(key.Substring(7)) = CUInt(DataFile.ParseNumber(value))
                ElseIf AxisOf(key & "_BUF") >= 0 Then
                    Samples(AxisOf(key & "_BUF")) = value.Split(","c).Select(Function(v) CUInt(DataFile.ParseNumber(v) And &HFFFF)).ToArray()
                Else
                    Main.Registers(key) = CUInt(DataFile.ParseNumber(value))
                End If
            Next
            For Each sensor In Sensors
                For Each pair In sensorValues
                    sensor.Registers(pair.Key) = pair.Value
                Next
            Next
        End Sub

        ''' <summary>Page 0 is the device itself (the ADIS16000 base); page n is the joined sensor with ID n.</summary>
        Private Function UnitAt(ByVal page As UInteger) As Unit
            If page = 0 Then Return Main
            Return Sensors.FirstOrDefault(Function(s) s.Joined AndAlso s.Id = page)
        End Function

        ''' <summary>The units that capture: the device itself, or the ADIS16000's sensors.</summary>
        Private ReadOnly Property Capturers As IEnumerable(Of Unit)
            Get
                If Product = 16000 Then Return Sensors
                Return {Main}
            End Get
        End Property

        ''' <summary>X, Y or Z (0, 1, 2) for a buffer register, else -1.</summary>
        Private Shared Function AxisOf(ByVal label As String) As Integer
            Dim index As Integer = Array.IndexOf({"X_BUF", "Y_BUF", "Z_BUF", "CAPT_BUFX", "CAPT_BUFY", "CAPT_BUFZ"}, label.ToUpperInvariant())
            Return If(index < 0, -1, index Mod 3)
        End Function

        Private ReadOnly Property ModeRegister As String
            Get
                Return If(Product = 16223, "CAPT_CTRL", If(Product = 16227, "REC_CTRL", "REC_CTRL1"))
            End Get
        End Property

        ''' <summary>The record mode: REC_CTRL(1) bits 1:0, or the ADIS16223's CAPT_CTRL bits 3:2.</summary>
        Private Function ModeOf(ByVal u As Unit) As UInteger
            If Product = 16223 Then Return (u.Value(ModeRegister) >> 2) And 3UI
            Return u.Value(ModeRegister) And 3UI
        End Function

        ''' <summary>Automatic (1) repeats, and so does real time (3), which the ADIS16223 lacks.</summary>
        Private Function Repeats(ByVal u As Unit) As Boolean
            Dim mode As UInteger = ModeOf(u)
            Return mode = 1 Or (mode = 3 And Product <> 16223)
        End Function

        ''' <summary>From one capture's start to the next: UPDT_INTERVAL in INTERVAL_SCL units, at least a capture and a pause.</summary>
        Private Function PeriodMs(ByVal u As Unit) As Double
            Dim unitMs As Double() = {0.03052, 0.488, 7.8125, 1000}
            Return Math.Max(CaptureMs + IdleMs, u.Value("UPDT_INTERVAL") * unitMs(CInt(u.Value("INTERVAL_SCL") And 3UI)))
        End Function

        Private Sub StartRun(ByVal u As Unit)
            u.Running = True
            u.Halted = False
            u.CaptureStart = _clock.ElapsedMilliseconds
        End Sub

        ''' <summary>Brings a unit up to the clock: each capture that has ended fills the buffers.</summary>
        Private Sub Update(ByVal u As Unit)
            Do While u.Running AndAlso Not u.Halted AndAlso _clock.ElapsedMilliseconds >= u.CaptureStart + CaptureMs
                For axis As Integer = 0 To 2
                    u.Buffers(axis) = CType(Samples(axis).Clone(), UInteger())
                    u.Positions(axis) = 0
                Next
                ' The record tells the range that was set.
                If Product = 16227 Then
                    u.Registers("REC_INFO") = u.Value("REC_CTRL")
                Else
                    u.Registers("REC_INFO1") = u.Value("REC_CTRL1")
                End If
                If Product = 16000 Then Main.Registers("STATUS_16K") = Main.Value("STATUS_16K") Or CUInt(1 << (7 + u.Id))
                If Repeats(u) Then
                    u.CaptureStart += CLng(PeriodMs(u))
                Else
                    u.Running = False
                End If
            Loop
        End Sub

        Private Function Busy(ByVal u As Unit) As Boolean
            Update(u)
            Return u.Running AndAlso Not u.Halted AndAlso _clock.ElapsedMilliseconds >= u.CaptureStart
        End Function

        Public Function Read(ByVal page As UInteger, ByVal label As String) As UInteger
            Select Case label.ToUpperInvariant()
                Case "PROD_ID", "PROD_ID_16K"
                    If page = 0 Then Return CUInt(Product)
                Case "SENS_ID"
                    Return If(UnitAt(page) Is Nothing, 0UI, CUInt(&HAD00 + page))
                Case "SCRATCH_D"
                    Dim bits As UInteger = 0
                    For Each sensor In Sensors.Where(Function(s) s.Joined)
                        bits = bits Or CUInt(1 << sensor.Id)
                    Next
                    Return bits
            End Select
            Dim target As Unit = UnitAt(page)
            If target Is Nothing Then Return 0
            Update(target)
            ' Successive reads of a buffer return successive samples.
            Dim axis As Integer = AxisOf(label)
            If axis >= 0 Then
                Dim position As Integer = target.Positions(axis)
                target.Positions(axis) += 1
                Return If(position < target.Buffers(axis).Length, target.Buffers(axis)(position), 0UI)
            End If
            ' STATUS bit 7 reads set while no capture runs.
            If label.Equals("STATUS", StringComparison.OrdinalIgnoreCase) And Not (target.Running And Not target.Halted) Then
                Return target.Value(label) Or &H80UI
            End If
            Return target.Value(label)
        End Function

        ''' <summary>A write to the page of a sensor that is not joined reaches nothing.</summary>
        Public Sub Write(ByVal page As UInteger, ByVal label As String, ByVal value As UInteger)
            Dim target As Unit = UnitAt(page)
            If target Is Nothing Then Exit Sub
            Update(target)
            ' A change of record mode ends a run.
            If label.Equals(ModeRegister, StringComparison.OrdinalIgnoreCase) AndAlso value <> target.Value(label) Then
                target.Running = False
            End If
            target.Registers(label) = value
            Select Case label.ToUpperInvariant()
                Case "BUF_PNTR"
                    For axis As Integer = 0 To 2
                        target.Positions(axis) = CInt(value)
                    Next
                Case "GLOB_CMD", "COMMAND"
                    ' The record command starts a run, or ends the one that runs.
                    If (value And &H800UI) <> 0 Then
                        If target.Running Then target.Running = False Else StartRun(target)
                    End If
                    AlarmCommand(target, value)
                    target.Registers(label) = 0
                Case "COMMAND_S"
                    ' The stop gate.
                    If value = &H800UI Then target.Running = False
                    AlarmCommand(target, value)
                    target.Registers(label) = 0
                Case "COMMAND_16K"
                    Command16K(value, target.Value("COMMAND_DATA_BUF"))
                    target.Registers(label) = 0
                Case "COMMAND_DATA_BUF"
                    If _pairing Then PairNewSensor(CInt(value))
            End Select
        End Sub

        ''' <summary>0x1000 stores the alarm registers in the table at ALM_PNTR; 0x4000 loads them back.</summary>
        Private Shared Sub AlarmCommand(ByVal u As Unit, ByVal value As UInteger)
            Dim pointer As UInteger = u.Value("ALM_PNTR")
            If value = &H1000UI Then u.Alarms(pointer) = AlarmLabels.Select(Function(l) u.Value(l)).ToArray()
            If value = &H4000UI Then
                Dim stored As UInteger() = Nothing
                If Not u.Alarms.TryGetValue(pointer, stored) Then stored = New UInteger(AlarmLabels.Length - 1) {}
                For i As Integer = 0 To AlarmLabels.Length - 1
                    u.Registers(AlarmLabels(i)) = stored(i)
                Next
            End If
        End Sub

        ''' <summary>A radio channel: bits 8-13 of TX_POWER_CTRL_16K (the base) or TX_POWER_CTRL_S (a sensor).</summary>
        Private Shared Function Channel(ByVal txPowerCtrl As UInteger) As UInteger
            Return (txPowerCtrl >> 8) And &H3FUI
        End Function

        Private Function OnBaseChannel(ByVal sensor As Unit) As Boolean
            Return Channel(sensor.Value("TX_POWER_CTRL_S")) = Channel(Main.Value("TX_POWER_CTRL_16K"))
        End Function

        ''' <summary>A sensor with no ID on the base's channel takes the ID and joins.</summary>
        Private Sub PairNewSensor(ByVal id As Integer)
            _pairing = False
            Dim sensor As Unit = Sensors.FirstOrDefault(Function(s) s.Id = 0 AndAlso OnBaseChannel(s))
            If sensor IsNot Nothing Then
                sensor.Id = id
                sensor.Joined = True
            End If
        End Sub

        ''' <summary>The ADIS16000 base's commands; network commands act on the sensor ID in COMMAND_DATA_BUF.</summary>
        Private Sub Command16K(ByVal value As UInteger, ByVal id As UInteger)
            Dim sensor As Unit = Sensors.FirstOrDefault(Function(s) s.Id <> 0 AndAlso s.Id = id)
            Select Case value
                Case &H2000UI
                    ' Join, if on the base's channel.
                    If sensor IsNot Nothing AndAlso OnBaseChannel(sensor) Then sensor.Joined = True
                Case &H100UI
                    ' Leave, keeping the ID.
                    If sensor IsNot Nothing Then sensor.Joined = False
                Case &H8000UI
                    ' Leave and forget the ID.
                    If sensor IsNot Nothing Then
                        sensor.Joined = False
                        sensor.Id = 0
                    End If
                Case &H1UI
                    _pairing = True
                Case &H2UI
                    ' Trigger: every joined sensor starts capturing.
                    For Each sensor In Sensors.Where(Function(s) s.Joined)
                        StartRun(sensor)
                    Next
                Case &H10UI
                    Main.Registers("STATUS_16K") = 0
            End Select
        End Sub

        ''' <summary>The escape byte ends a capture; in an automatic mode the run waits, halted, for the record command.</summary>
        Public Sub WriteByte(ByVal address As UInteger, ByVal value As UInteger)
            If address = &HE8 And value = &HE8 Then
                For Each u In Capturers
                    Update(u)
                    If u.Running And ModeOf(u) = 1 Then u.Halted = True Else u.Running = False
                Next
            End If
        End Sub

        ''' <summary>The data-ready pin (DIO2): high while a capture runs; the ADIS16000's is low while any sensor captures.</summary>
        Public Function PinLevel(ByVal bit As Integer) As Boolean
            Dim capturing As Boolean = Capturers.ToList().Exists(Function(u) Busy(u))
            Return If(Product = 16000, Not capturing, capturing)
        End Function

        ''' <summary>Data ready: waits until no capture runs.</summary>
        Public Sub WaitDataReady()
            Do While Capturers.ToList().Exists(Function(u) Busy(u))
                Threading.Thread.Sleep(1)
            Loop
        End Sub
    End Class
End Namespace
