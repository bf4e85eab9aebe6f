' STAND-IN: replaces the sensor maker's AdisApi library (the SPI board and its pins), which
' cannot be had here. Only the members that the program calls are present. The board hosts one
' SimulatedDevice, read from the settings file that the environment variable ADIS_STANDIN names.

Namespace AdisApi

    Public Enum PortType
        H
    End Enum

    Public Class PinObject
        Public Property Port As PortType
        Public Property Bit As Integer
        Public Property Invert As Boolean
    End Class

    ''' <summary>The SPI board, with the simulated device wired to it.</summary>
    Public Class AdisBase
        ' The device stays wired while the program runs: connecting again finds it as it was left.
        Private Shared ReadOnly Devices As New Dictionary(Of String, SimulatedDevice)
        Public ReadOnly Property Device As SimulatedDevice

        Public Sub New()
            Dim settings As String = Environment.GetEnvironmentVariable("ADIS_STANDIN")
            If String.IsNullOrEmpty(settings) Then
                Throw New InvalidOperationException("No device: set ADIS_STANDIN to a stand-in settings file.")
            End If
            settings = IO.Path.GetFullPath(settings)
            If Not Devices.TryGetValue(settings, _Device) Then
                _Device = New SimulatedDevice(settings)
                Devices(settings) = _Device
            End If
        End Sub
    End Class

    Public Class iSensorSpi
        Public Property Board As AdisBase
        Public Property SclkFrequency As Integer
        Public Property StallCycles As Integer
        Public Property DrPolarity As Boolean
        ''' <summary>While set, each read waits for the device's data ready.</summary>
        Public Property DrActive As Boolean
        Public Property ReadyPin As New PinObject

        Public Sub New()
        End Sub

        Public Sub New(ByVal board As AdisBase)
            Me.Board = board
        End Sub
    End Class

    ''' <summary>A port of the board's general purpose pins.</summary>
    Public Class Gpio
        Public ReadOnly Property Board As AdisBase
        Public ReadOnly Property Port As Integer
        Public Property OutputMask As Integer

        Public Sub New(ByVal board As AdisBase, ByVal port As Integer)
            Me.Board = board
            Me.Port = port
        End Sub

        Public Sub configInput(ByVal mask As Integer)
            OutputMask = OutputMask And Not mask
        End Sub

        Public Sub configOutput(ByVal mask As Integer)
            OutputMask = OutputMask Or mask
        End Sub
    End Class
End Namespace
