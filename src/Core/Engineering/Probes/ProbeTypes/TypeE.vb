' Sets up the Type E probe. The constructor hands its Types value, names and numeric limits to the
' TCType base, then fills the inherited Ranges list with two coefficient tables. Each table is a
' TCTypeRange with a start temperature and coefficients written as numeric text.
Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions

Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeE
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.E, "Type E", "Nickel-Constantan", -270, 1000, -200, 870)
            AltDescription = "Chromel & Constantan"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            ' Starts at -270, matching the fourth constructor argument, as the first range does in
            ' every probe type here.
            Dim tr1 As New TCTypeRange(-270)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add("0.586655087080e-1")
            tr1.Coefficients.Add("0.454109771240e-4")
            tr1.Coefficients.Add("-0.779980486860e-6")
            tr1.Coefficients.Add("-0.258001608430e-7")
            tr1.Coefficients.Add("-0.594525830570e-9")
            tr1.Coefficients.Add("-0.932140586670e-11")
            tr1.Coefficients.Add("-0.102876055340e-12")
            tr1.Coefficients.Add("-0.803701236210e-15")
            tr1.Coefficients.Add("-0.439794973910e-17")
            tr1.Coefficients.Add("-0.164147763550e-19")
            tr1.Coefficients.Add("-0.396736195160e-22")
            tr1.Coefficients.Add("-0.558273287210e-25")
            tr1.Coefficients.Add("-0.346578420130e-28")
            Ranges.Add(tr1)

            ' Appended after tr1 to keep Ranges in ascending Start order. Both tables have a zero
            ' constant term, so each evaluates to exactly 0 at 0.
            Dim tr2 As New TCTypeRange(0)
            tr2.Coefficients.Add("0")
            tr2.Coefficients.Add("0.586655087100e-1")
            tr2.Coefficients.Add("0.450322755820e-4")
            tr2.Coefficients.Add("0.289084072120e-7")
            tr2.Coefficients.Add("-0.330568966520e-9")
            tr2.Coefficients.Add("0.650244032700e-12")
            tr2.Coefficients.Add("-0.191974955040e-15")
            tr2.Coefficients.Add("-0.125366004970e-17")
            tr2.Coefficients.Add("0.214892175690e-20")
            tr2.Coefficients.Add("-0.143880417820e-23")
            tr2.Coefficients.Add("0.359608994810e-27")
            Ranges.Add(tr2)

        End Sub

    End Class

End Namespace
