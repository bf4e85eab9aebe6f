''' <summary>
''' The connected device's register access and register map, set by FormMain on Connect and used
''' by the network forms.
''' </summary>
Public Module DutGlobals
    Public Dut As adisInterface.IDutInterface
    Public Reg As RegMapClasses.RegMapCollection
End Module
