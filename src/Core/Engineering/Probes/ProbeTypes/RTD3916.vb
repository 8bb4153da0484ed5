' Preset RTD3916 type, rated -200 to 1000 degC, with a practical range of -200 to 660 degC.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class RTD3916 : Inherits RTDType

        Public Sub New()
            Me.New(0.003916, 0.00397478D, -0.00000058775D, -0.0000000000034813D, 100.0D)
        End Sub

        Public Sub New(alpha As Double, A As Decimal, B As Decimal, C As Decimal, r0 As Double)
            ' The name, type and limits are fixed here; only the coefficients and R0 come from the
            ' caller.
            MyBase.New(Types.RTD3916, "RTD3916", "", -200, 1000, -200, 660)

            Me.Alpha = alpha
            Me.A = A
            Me.B = B
            Me.C = C
            Me.R0 = r0
        End Sub

    End Class

End Namespace
