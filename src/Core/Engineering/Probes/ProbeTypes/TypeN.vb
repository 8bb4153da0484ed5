' Sets up the Type N probe. The constructor passes its Types value, names and numeric limits to
' the TCType base, then loads two coefficient tables into the inherited Ranges list.
Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions

Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeN
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.N, "Type N", "Nickel Chromium", -270, 1300, 0, 1260)
            AltDescription = "Nicrosil & Nisil"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' The first table starts at -270, the same value as the fourth constructor argument,
            ' and has nine entries with a zero constant term.
            Dim tr1 As New TCTypeRange(-270)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add("0.261591059620e-1")
            tr1.Coefficients.Add("0.109574842280e-4")
            tr1.Coefficients.Add("-0.938411115540e-7")
            tr1.Coefficients.Add("-0.464120397590e-10")
            tr1.Coefficients.Add("-0.263033577160e-11")
            tr1.Coefficients.Add("-0.226534380030e-13")
            tr1.Coefficients.Add("-0.760893007910e-16")
            tr1.Coefficients.Add("-0.934196678350e-19")
            Ranges.Add(tr1)

            ' Added second so Ranges stays in ascending Start order. Its eleven entries also begin
            ' with zero, so both tables give exactly 0 at 0.
            Dim tr2 As New TCTypeRange(0)
            tr2.Coefficients.Add("0")
            tr2.Coefficients.Add("0.259293946010e-1")
            tr2.Coefficients.Add("0.157101418800e-4")
            tr2.Coefficients.Add("0.438256272370e-7")
            tr2.Coefficients.Add("-0.252611697940e-9")
            tr2.Coefficients.Add("0.643118193390e-12")
            tr2.Coefficients.Add("-0.100634715190e-14")
            tr2.Coefficients.Add("0.997453389920e-18")
            tr2.Coefficients.Add("-0.608632456070e-21")
            tr2.Coefficients.Add("0.208492293390e-24")
            tr2.Coefficients.Add("-0.306821961510e-28")
            Ranges.Add(tr2)

        End Sub

    End Class

End Namespace
