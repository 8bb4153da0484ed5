' Sets up the Type T probe. The constructor passes its Types value, names and numeric limits to
' the TCType base, then loads two coefficient tables into the inherited Ranges list.
Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions

Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeT
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.T, "Type T", "Copper-Constantan", -270, 400, -200, 370)
            AltDescription = "Copper & Constantan"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' Fifteen entries starting at -270, the fourth constructor argument, with a zero
            ' constant term.
            Dim tr1 As New TCTypeRange(-270)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add("0.387481063640e-1")
            tr1.Coefficients.Add("0.441944343470e-4")
            tr1.Coefficients.Add("0.118443231050e-6")
            tr1.Coefficients.Add("0.200329735540e-7")
            tr1.Coefficients.Add("0.901380195590e-9")
            tr1.Coefficients.Add("0.226511565930e-10")
            tr1.Coefficients.Add("0.360711542050e-12")
            tr1.Coefficients.Add("0.384939398830e-14")
            tr1.Coefficients.Add("0.282135219250e-16")
            tr1.Coefficients.Add("0.142515947790e-18")
            tr1.Coefficients.Add("0.487686622860e-21")
            tr1.Coefficients.Add("0.107955392700e-23")
            tr1.Coefficients.Add("0.139450270620e-26")
            tr1.Coefficients.Add("0.797951539270e-30")
            Ranges.Add(tr1)

            ' Starts at 0 and shares tr1's first two entries, 0 and 0.387481063640e-1. The two
            ' tables therefore agree in value and slope at 0 and differ only from the squared term
            ' onward.
            Dim tr2 As New TCTypeRange(0)
            tr2.Coefficients.Add("0")
            tr2.Coefficients.Add("0.387481063640e-1")
            tr2.Coefficients.Add("0.332922278800e-4")
            tr2.Coefficients.Add("0.206182434040e-6")
            tr2.Coefficients.Add("-0.218822568460e-8")
            tr2.Coefficients.Add("0.109968809280e-10")
            tr2.Coefficients.Add("-0.308157587720e-13")
            tr2.Coefficients.Add("0.454791352900e-16")
            tr2.Coefficients.Add("-0.275129016730e-19")
            Ranges.Add(tr2)

        End Sub

    End Class

End Namespace
