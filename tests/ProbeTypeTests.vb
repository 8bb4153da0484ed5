' Thermocouple and RTD conversions, both ways, with their range limits.
Public Class ProbeTypeTests

    <Fact>
    Public Sub TypeK_ConvertsTemperatureToMillivoltsAndBack()
        Dim k = TCType.GetTypeObject(TCType.Types.K)
        Assert.Equal(4.0962, k.Convert_CtoMV(100), 4)
        Assert.Equal(100, k.Convert_MVtoC(4.0962), 1)
    End Sub

    <Fact>
    Public Sub RTD385_ConvertsTemperatureToOhmsAndBack()
        Dim rtd = RTDType.GetTypeObject(RTDType.Types.RTD385)
        Assert.Equal(138.5055, rtd.Convert_CtoOhms(100), 4)
        Assert.Equal(100, rtd.Convert_OhmstoC(138.5055), 2)
        ' Converting the high limit to ohms and back must give the limit again to two decimals, so
        ' the inverse still works at the very edge of the range.
        Assert.Equal(rtd.HighLimitDegC, rtd.Convert_OhmstoC(rtd.Convert_CtoOhms(rtd.HighLimitDegC)), 2)
    End Sub

    <Fact>
    Public Sub TemperatureOutsideTheTypeLimits_Throws()
        Dim k = TCType.GetTypeObject(TCType.Types.K)
        ' 5000 °C lies above the type K range, so the conversion throws and reports the High
        ' limit.
        Assert.Equal(ProbeTypeRangeException.Limits.High, Assert.Throws(Of ProbeTypeRangeException)(Function() k.Convert_CtoMV(5000)).LimitError)
        Dim rtd = RTDType.GetTypeObject(RTDType.Types.RTD385)
        ' -500 °C lies below the RTD385 range, so this reports the Low limit.
        Assert.Equal(ProbeTypeRangeException.Limits.Low, Assert.Throws(Of ProbeTypeRangeException)(Function() rtd.Convert_CtoOhms(-500)).LimitError)
    End Sub

End Class
