' Sets up the Type R probe. The constructor passes its Types value, names and numeric limits to
' the TCType base, then loads three coefficient tables into Ranges in ascending Start order.
Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions

Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeR
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.R, "Type R", "Platinum Rhodium  vs. Platinum", -50, 1768.1, 0, 1480)
            AltDescription = "Platinum-13% Rhodium & Platinum"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' Only this lowest table has a zero constant term. It starts at -50, matching the
            ' fourth constructor argument.
            Dim tr1 As New TCTypeRange(-50)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add("0.528961729765e-2")
            tr1.Coefficients.Add("0.139166589782e-4")
            tr1.Coefficients.Add("-0.238855693017e-7")
            tr1.Coefficients.Add("0.356916001063e-10")
            tr1.Coefficients.Add("-0.462347666298e-13")
            tr1.Coefficients.Add("0.500777441034e-16")
            tr1.Coefficients.Add("-0.373105886191e-19")
            tr1.Coefficients.Add("0.157716482367e-22")
            tr1.Coefficients.Add("-0.281038625251e-26")
            Ranges.Add(tr1)

            ' Starts at 1064.18. This table and tr3 carry nonzero constants and fewer entries, so
            ' each is its own polynomial rather than an extension of tr1.
            Dim tr2 As New TCTypeRange(1064.18)
            tr2.Coefficients.Add("0.295157925316e1")
            tr2.Coefficients.Add("-0.252061251332e-2")
            tr2.Coefficients.Add("0.159564501865e-4")
            tr2.Coefficients.Add("-0.764085947576e-8")
            tr2.Coefficients.Add("0.205305291024e-11")
            tr2.Coefficients.Add("-0.293359668173e-15")
            Ranges.Add(tr2)

            ' Kept last because its Start is the highest. Type_S uses the same 1064.18 and 1664.5
            ' boundaries.
            Dim tr3 As New TCTypeRange(1664.5)
            tr3.Coefficients.Add("0.152232118209e3")
            tr3.Coefficients.Add("-0.268819888545e0")
            tr3.Coefficients.Add("0.171280280471e-3")
            tr3.Coefficients.Add("-0.345895706453e-7")
            tr3.Coefficients.Add("-0.934633971046e-14")
            Ranges.Add(tr3)

        End Sub

    End Class

End Namespace
