' Type B thermocouple rated 0 to 1820 degC, with a practical range of 870 to 1700 degC. Its
' millivolt output comes from two polynomial segments split at 630.615 degC.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeB
        Inherits TCType


        Public Sub New()
            MyBase.New(Types.B, "Type B", "Platinum-Rhodium", 0, 1820, 870, 1700)
            Me.AltDescription = "Platinum-30% Rhodium & Platinum-6% Rhodium"
            Me.BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' Segments must be added in ascending Start order, because Convert_CtoMV keeps the
            ' last segment whose Start is at or below the temperature and stops at the first one
            ' above it.
            Dim rng0 = New TCTypeRange(0)
            rng0.Coefficients.Add("0")
            rng0.Coefficients.Add("-0.246508183460e-3")
            rng0.Coefficients.Add("0.590404211710e-5")
            rng0.Coefficients.Add("-0.132579316360e-8")
            rng0.Coefficients.Add("0.156682919010e-11")
            rng0.Coefficients.Add("-0.169445292400e-14")
            rng0.Coefficients.Add("0.629903470940e-18")

            Me.Ranges.Add(rng0)

            ' This nine-term segment applies from 630.615 degC inclusive; for example, 700 degC
            ' passes both starts and ends on it.
            Dim rng1 = New TCTypeRange(630.615)
            rng1.Coefficients.Add("-0.389381686210e1")
            rng1.Coefficients.Add("0.285717474700e-1")
            rng1.Coefficients.Add("-0.848851047850e-4")
            rng1.Coefficients.Add("0.157852801640e-6")
            rng1.Coefficients.Add("-0.168353448640e-9")
            rng1.Coefficients.Add("0.111097940130e-12")
            rng1.Coefficients.Add("-0.445154310330e-16")
            rng1.Coefficients.Add("0.989756408210e-20")
            rng1.Coefficients.Add("-0.937913302890e-24")

            Me.Ranges.Add(rng1)

        End Sub

    End Class

End Namespace
