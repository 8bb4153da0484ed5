' Sets up the Type J probe by passing its Types value, names and numeric limits to the TCType
' base. It then loads two coefficient tables into the inherited Ranges list, ordered by start
' temperature.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeJ
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.J, "Type J", "Iron-Constantan", -210, 1200, 0, 760)
            AltDescription = "Iron & Constantan"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            Dim tr1 As New TCTypeRange(-210)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add(".50381187815e-1")
            tr1.Coefficients.Add(".30475836930e-4")
            tr1.Coefficients.Add("-.85681065720e-7")
            tr1.Coefficients.Add(".13228195295e-9")
            tr1.Coefficients.Add("-.17052958337e-12")
            tr1.Coefficients.Add(".20948090697e-15")
            tr1.Coefficients.Add("-.12538395336e-18")
            tr1.Coefficients.Add(".15631725697e-22")
            Ranges.Add(tr1)

            ' The upper table starts at 760 and, unlike tr1, has a nonzero constant term and only
            ' six entries, so it is a separate polynomial rather than a continuation of tr1.
            Dim tr2 As New TCTypeRange(760)
            tr2.Coefficients.Add(".29645625681e3")
            tr2.Coefficients.Add("-.14976127786e1")
            tr2.Coefficients.Add(".31787103924e-2")
            tr2.Coefficients.Add("-.31847686701e-5")
            tr2.Coefficients.Add(".15720819004e-8")
            tr2.Coefficients.Add("-.30691369056e-12")
            Ranges.Add(tr2)


        End Sub

    End Class

End Namespace
