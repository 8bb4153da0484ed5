' Type C thermocouple rated 1000 to 2500 degC, with practical limits equal to the rated ones and
' two polynomial segments split at 630.615 degC.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeC
        Inherits TCType


        Public Sub New()
            MyBase.New(Types.C, "Type C", "Tungsten(5%)-Rhenium / Tungsten(26%)-Rhenium", 1000, 2500)
            Me.AltDescription = "Tungsten-5% Rhenium & Tungsten-26% Rhenium"
            Me.BuildRanges()
        End Sub

        Private Sub BuildRanges()

            Dim rng0 = New TCTypeRange(0)
            ' The first term is zero, so this segment's polynomial gives 0 mV at 0 degC.
            rng0.Coefficients.Add("0")
            rng0.Coefficients.Add("1.3406032e-2")
            rng0.Coefficients.Add("1.1924992e-5")
            rng0.Coefficients.Add("-7.9806354e-9")
            rng0.Coefficients.Add("-5.0787515e-12")
            rng0.Coefficients.Add("1.3164197e-14")
            rng0.Coefficients.Add("-7.9197332e-18")

            Me.Ranges.Add(rng0)

            ' Temperatures at or above 630.615 degC select this segment, whose constant term is
            ' 0.40528823 mV.
            Dim rng1 = New TCTypeRange(630.615)
            rng1.Coefficients.Add("4.0528823e-1")
            rng1.Coefficients.Add("1.1509355e-2")
            rng1.Coefficients.Add("1.5696453e-5")
            rng1.Coefficients.Add("-1.3704412e-8")
            rng1.Coefficients.Add("5.2290873e-12")
            rng1.Coefficients.Add("-9.2082758e-16")
            rng1.Coefficients.Add("4.5245112e-20")

            Me.Ranges.Add(rng1)

        End Sub

    End Class

End Namespace
