' STAND-IN: a plain simulated device in place of the real sensors, which cannot be had here.
' A register memory per page, keyed by register label. Its product and starting register values
' come from a settings file (see the *.standin examples beside this file):
'   product = 16227               the part number that PROD_ID / PROD_ID_16K answer
'   REC_CTRL = 0x0400             a register's starting value (page 0: the device, or the ADIS16000 base)
'   sensor = 1, 3, joined         ADIS16000 only: a sensor with network ID 1 (0: none), radio channel 3, joined or left
'   sensor.REC_CTRL1 = 0x0001     starting value of a register on every listed sensor
Imports System.IO
Imports RegMapClasses

Namespace AdisApi

    Public Class SimulatedDevice

        ''' <summary>A register memory: the device itself, the ADIS16000 base, or one of its sensors.</summary>
        Public Class Unit
            Public ReadOnly Registers As New Dictionary(Of String, UInteger)(StringComparer.OrdinalIgnoreCase)
            Public Property Id As Integer
            Public Property Joined As Boolean

            Public Function Value(ByVal label As String) As UInteger
                Dim v As UInteger = 0
                Registers.TryGetValue(label, v)
                Return v
            End Function
        End Class

        Public ReadOnly Property Product As Integer
        Public ReadOnly Property Main As New Unit
        Public ReadOnly Property Sensors As New List(Of Unit)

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
            Return If(target Is Nothing, 0UI, target.Value(label))
        End Function

        ''' <summary>A write to the page of a sensor that is not joined reaches nothing.</summary>
        Public Sub Write(ByVal page As UInteger, ByVal label As String, ByVal value As UInteger)
            Dim target As Unit = UnitAt(page)
            If target IsNot Nothing Then target.Registers(label) = value
        End Sub

        Public Sub WriteByte(ByVal address As UInteger, ByVal value As UInteger)
        End Sub

        ''' <summary>The data-ready pin; no capture runs yet, so it stays at its idle level.</summary>
        Public Function PinLevel(ByVal bit As Integer) As Boolean
            Return Product = 16000
        End Function

        Public Sub WaitDataReady()
        End Sub
    End Class
End Namespace
