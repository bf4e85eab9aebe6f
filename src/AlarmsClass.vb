''' <summary>
''' Alarm limits of one sample rate option in raw LSB form.
''' </summary>
Public Class AlarmsClass
    ''' <summary>
    ''' Each array is indexed by alarm level 1 to 6; index 0 is a placeholder.
    ''' </summary>
    Public Class LsbValuesArray
        Public frequencyLow(6) As UInt32
        Public frequencyHigh(6) As UInt32
        Public X1(6) As UInt32
        Public X2(6) As UInt32
        Public Y1(6) As UInt32
        Public Y2(6) As UInt32
        Public Z1(6) As UInt32
        Public Z2(6) As UInt32
    End Class
End Class
