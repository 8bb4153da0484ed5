Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeA
        Inherits TCType


        Public Sub New()
            ' Limits 0 to 2315 degC. This constructor also uses them as the practical limits.
            MyBase.New(Types.A, "Type A", "Tungsten(5%)-Rhenium / Tungsten(20%)-Rhenium", 0, 2315)
            Me.AltDescription = "Tungsten-5% Rhenium & Tungsten-20% Rhenium"
            Me.BuildRanges()
        End Sub

        Private Sub BuildRanges()

        End Sub

    End Class

End Namespace
