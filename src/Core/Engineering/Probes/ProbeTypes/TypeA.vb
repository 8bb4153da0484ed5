' Type A thermocouple with a single polynomial segment covering its 0 to 2315 degC limits, which
' also serve as its practical limits.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeA
        Inherits TCType


        Public Sub New()
            MyBase.New(Types.A, "Type A", "Tungsten(5%)-Rhenium / Tungsten(20%)-Rhenium", 0, 2315)
            Me.AltDescription = "Tungsten-5% Rhenium & Tungsten-20% Rhenium"
            ' This must run after the base constructor, which creates the Ranges list that this
            ' fills.
            Me.BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' Type A-1 reference function (GOST R 8.585-2001), one segment from 0 degC.
            Dim rng0 = New TCTypeRange(0)
            ' Coefficients are added in ascending power order because Convert_CtoMV sums c(i)*t^i,
            ' so at 0 degC the output is just this first term, 7.1564735e-4 mV.
            rng0.Coefficients.Add("7.1564735e-4")
            rng0.Coefficients.Add("1.1951905e-2")
            rng0.Coefficients.Add("1.6672625e-5")
            rng0.Coefficients.Add("-2.8287807e-8")
            rng0.Coefficients.Add("2.8397839e-11")
            rng0.Coefficients.Add("-1.8505007e-14")
            rng0.Coefficients.Add("7.3632123e-18")
            rng0.Coefficients.Add("-1.6148878e-21")
            rng0.Coefficients.Add("1.4901679e-25")

            Me.Ranges.Add(rng0)

        End Sub

    End Class

End Namespace
