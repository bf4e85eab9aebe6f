''' <summary>
''' Adds nothing to the vibration control base; its constructor only forwards the register map, DUT
''' link, commands, SPI and board objects.
''' </summary>
Public Class adis16000control
    Inherits adisVibeControlBase


    Public Sub New(ByRef Reg As RegMapClasses.RegMapCollection, ByRef dutCom As adisInterface.IDutInterface, _
                   ByRef cmdCollection As RegMapClasses.CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As AdisApi.AdisBase)
        MyBase.New(Reg, dutCom, cmdCollection, BFspi, SDP)


    End Sub


    End Class
