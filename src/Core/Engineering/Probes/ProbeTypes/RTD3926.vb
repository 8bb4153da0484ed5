' Preset RTD3926 type, rated -200 to 1000 degC, with a practical range of -200 to 660 degC.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class RTD3926 : Inherits RTDType

        Public Sub New()
            ' The default R0 of 100 gives 100 ohms at 0 degC, and the C term enters the formula
            ' only below 0 degC.
            Me.New(0.003926, 0.0039848D, -0.000000587D, -0.000000000004D, 100.0D)
        End Sub

        Public Sub New(alpha As Double, A As Decimal, B As Decimal, C As Decimal, r0 As Double)
            MyBase.New(Types.RTD3926, "RTD3926", "", -200, 1000, -200, 660)

            Me.Alpha = alpha
            Me.A = A
            Me.B = B
            Me.C = C
            Me.R0 = r0
        End Sub

    End Class

End Namespace
