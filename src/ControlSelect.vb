''' <summary>
''' Defines two plain enumerations whose members are numbered from zero in declaration order.
''' </summary>
Public Enum InterfaceType
    aduc
    adbf
End Enum

Public Enum ControlType
    ADiS1648x
    ADiS1644x
    ADiS16133
    ADiS16265
    ADiS16365
    ADiS16385
    ADiS16480
    ADis16228
    ADIS16000
    ADis16223
    ADis16227
End Enum
