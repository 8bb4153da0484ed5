' Preset RTD385 type, rated -200 to 1000 degC, with a practical range of -200 to 660 degC.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class RTD385 : Inherits RTDType

        Public Sub New()
            ' With R0 = 100, the conversion formula gives 100 ohms at 0 degC, because every other
            ' term is zero there.
            Me.New(0.00385, 0.0039083D, -0.0000005775D, -0.000000000004183D, 100.0D)
        End Sub

        Public Sub New(alpha As Double, A As Decimal, B As Decimal, C As Decimal, r0 As Double)
            MyBase.New(Types.RTD385, "RTD385", "", -200, 1000, -200, 660)

            Me.Alpha = alpha
            Me.A = A
            Me.B = B
            Me.C = C
            Me.R0 = r0
        End Sub

    End Class

End Namespace
