' STAND-IN: replaces the sensor maker's adisInterface library (register access to the device
' under test), which cannot be had here. Only the members that the program calls are present.
' DutInterface talks to the SimulatedDevice on the SPI board.
Imports AdisApi
Imports RegMapClasses

Namespace adisInterface

    Public Interface IDutInterface
        Function ReadUnsigned(ByVal reg As RegClass) As UInteger
        Function ReadUnsigned(ByVal regs As IEnumerable(Of RegClass), ByVal numCaptures As UInteger) As UInteger()
        Sub WriteUnsigned(ByVal reg As RegClass, ByVal value As UInteger)
        ' The count is a Double so that a call with any numeric count picks this overload.
        Function ReadScaledValue(ByVal reg As RegClass, ByVal numCaptures As Double) As Double()
        Function ReadScaledValue(ByVal regs As IEnumerable(Of RegClass), ByVal numCaptures As UInteger) As Double()
        Sub WriteCommand(ByVal reg As RegClass, ByVal cmd As CommandClass)
        Sub WriteRegByte(ByVal address As UInteger, ByVal value As UInteger)
    End Interface

    ''' <summary>Register access over the SPI board to the device wired to it.</summary>
    Public Class DutInterface
        Implements IDutInterface

        Private ReadOnly _spi As iSensorSpi

        Public Sub New(ByVal spi As iSensorSpi)
            _spi = spi
        End Sub

        Private ReadOnly Property Device As SimulatedDevice
            Get
                Return _spi.Board.Device
            End Get
        End Property

        Public Function ReadUnsigned(ByVal reg As RegClass) As UInteger Implements IDutInterface.ReadUnsigned
            If _spi.DrActive Then Device.WaitDataReady()
            Return Device.Read(reg.Page, reg.Label)
        End Function

        ''' <summary>Each capture reads every register of the list once, in order.</summary>
        Public Function ReadUnsigned(ByVal regs As IEnumerable(Of RegClass), ByVal numCaptures As UInteger) As UInteger() Implements IDutInterface.ReadUnsigned
            Dim values As New List(Of UInteger)
            For capture As UInteger = 1 To numCaptures
                For Each reg In regs
                    values.Add(ReadUnsigned(reg))
                Next
            Next
            Return values.ToArray()
        End Function

        Public Sub WriteUnsigned(ByVal reg As RegClass, ByVal value As UInteger) Implements IDutInterface.WriteUnsigned
            Device.Write(reg.Page, reg.Label, value And &HFFFFUI)
        End Sub

        Public Function ReadScaledValue(ByVal reg As RegClass, ByVal numCaptures As Double) As Double() Implements IDutInterface.ReadScaledValue
            Return ReadScaledValue({reg}, CUInt(numCaptures))
        End Function

        ''' <summary>Raw 16-bit words, two's complement where IsTwosComp, times the register's scale.</summary>
        Public Function ReadScaledValue(ByVal regs As IEnumerable(Of RegClass), ByVal numCaptures As UInteger) As Double() Implements IDutInterface.ReadScaledValue
            Dim values As New List(Of Double)
            For capture As UInteger = 1 To numCaptures
                For Each reg In regs
                    Dim raw As Long = ReadUnsigned(reg)
                    If reg.IsTwosComp AndAlso raw >= &H8000 Then raw -= &H10000
                    values.Add(raw * reg.Scale)
                Next
            Next
            Return values.ToArray()
        End Function

        ''' <summary>Read-modify-write: the command's masked bits take its value.</summary>
        Public Sub WriteCommand(ByVal reg As RegClass, ByVal cmd As CommandClass) Implements IDutInterface.WriteCommand
            Dim value As UInteger = Device.Read(reg.Page, reg.Label)
            value = (value And Not cmd.Mask) Or (cmd.Value And cmd.Mask)
            Device.Write(reg.Page, reg.Label, value)
            Threading.Thread.Sleep(cmd.Delay)
        End Sub

        Public Sub WriteRegByte(ByVal address As UInteger, ByVal value As UInteger) Implements IDutInterface.WriteRegByte
            Device.WriteByte(address, value)
        End Sub
    End Class

    ''' <summary>One pin of a Gpio port, read from the device wired to the board.</summary>
    Public Class gpioBit
        Private ReadOnly _gpio As Gpio
        Private ReadOnly _bit As Integer

        Public Sub New(ByVal gpio As Gpio, ByVal bit As Integer)
            _gpio = gpio
            _bit = bit
        End Sub

        Public Sub configInput()
            _gpio.configInput(_bit)
        End Sub

        Public Function Read() As Boolean
            Return _gpio.Board.Device.PinLevel(_bit)
        End Function
    End Class
End Namespace
