' Sets up the Type S probe. The constructor passes its Types value, names and numeric limits to
' the TCType base, then loads three coefficient tables into Ranges in ascending Start order.
Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions

Namespace Core.Engineering.Probes.ProbeTypes

    Public Class Type_S
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.S, "Type S", "Platinum-10% Rhodium vs. Platinum", -50, 1768.1, 0, 1480)
            AltDescription = "Platinum-10% Rhodium & Platinum"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' Nine entries from -50, the fourth constructor argument, with a zero constant term.
            ' The two higher tables carry nonzero constants.
            Dim tr1 As New TCTypeRange(-50)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add("0.540313308631e-2")
            tr1.Coefficients.Add("0.125934289740e-4")
            tr1.Coefficients.Add("-0.232477968689e-7")
            tr1.Coefficients.Add("0.322028823036e-10")
            tr1.Coefficients.Add("-0.331465196389e-13")
            tr1.Coefficients.Add("0.255744251786e-16")
            tr1.Coefficients.Add("-0.125068871393e-19")
            tr1.Coefficients.Add("0.271443176145e-23")
            Ranges.Add(tr1)

            ' Uses the same 1064.18 and 1664.5 boundaries as Type R, with five coefficients in
            ' each upper table.
            Dim tr2 As New TCTypeRange(1064.18)
            tr2.Coefficients.Add("0.132900444085e1")
            tr2.Coefficients.Add("0.334509311344e-2")
            tr2.Coefficients.Add("0.654805192818e-5")
            tr2.Coefficients.Add("-0.164856259209e-8")
            tr2.Coefficients.Add("0.129989605174e-13")
            Ranges.Add(tr2)

            ' Kept after tr2 because its Start is higher, which preserves the ascending order of
            ' Ranges.
            Dim tr3 As New TCTypeRange(1664.5)
            tr3.Coefficients.Add("0.146628232636e3")
            tr3.Coefficients.Add("-0.258430516752e0")
            tr3.Coefficients.Add("0.163693574641e-3")
            tr3.Coefficients.Add("-0.330439046987e-7")
            tr3.Coefficients.Add("-0.943223690612e-14")
            Ranges.Add(tr3)

        End Sub

    End Class

End Namespace
