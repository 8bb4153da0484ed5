' Sets up the Type K probe and overrides Convert_CtoMV. The constructor loads two tables into
' Ranges, and the second holds ten polynomial coefficients followed by two extra values. The
' conversion checks the inherited limits, picks the last table whose Start is at or below the
' input, and evaluates it as a polynomial. When the second table is chosen it adds an exponential
' term.
Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions

Namespace Core.Engineering.Probes.ProbeTypes

    Public Class TypeK
        Inherits TCType

        Public Sub New()
            MyBase.New(Types.K, "Type K", "Nickel-10% chromium vs. Nickel-5% (aluminum, silicon)", -270, 1372, -200, 1260)
            AltDescription = "Chromel & Alumel"
            BuildRanges()
        End Sub

        Private Sub BuildRanges()

            Dim tr1 As New TCTypeRange(-270)
            tr1.Coefficients.Add("0")
            tr1.Coefficients.Add("0.394501280250e-1")
            tr1.Coefficients.Add("0.236223735980e-4")
            tr1.Coefficients.Add("-0.328589067840e-6")
            tr1.Coefficients.Add("-0.499048287770e-8")
            tr1.Coefficients.Add("-0.675090591730e-10")
            tr1.Coefficients.Add("-0.574103274280e-12")
            tr1.Coefficients.Add("-0.310888728940e-14")
            tr1.Coefficients.Add("-0.104516093650e-16")
            tr1.Coefficients.Add("-0.198892668780e-19")
            tr1.Coefficients.Add("-0.163226974860e-22")
            Ranges.Add(tr1)

            ' Starts just above zero, so 0 itself still uses tr1, which gives exactly 0 there.
            ' Near 0, tr2 gives almost the same: -0.0176004 and
            ' 0.1185976*exp(-0.0001183432*126.9686^2) ≈ 0.0176 nearly cancel.
            Dim tr2 As New TCTypeRange(0.000000001)
            tr2.Coefficients.Add("-0.176004136860e-1")
            tr2.Coefficients.Add("0.389212049750e-1")
            tr2.Coefficients.Add("0.185587700320e-4")
            tr2.Coefficients.Add("-0.994575928740e-7")
            tr2.Coefficients.Add("0.318409457190e-9")
            tr2.Coefficients.Add("-0.560728448890e-12")
            tr2.Coefficients.Add("0.560750590590e-15")
            tr2.Coefficients.Add("-0.320207200030e-18")
            tr2.Coefficients.Add("0.971511471520e-22")
            tr2.Coefficients.Add("-0.121047212750e-25")
            tr2.Coefficients.Add("0.118597600000e0")
            tr2.Coefficients.Add("-0.118343200000e-3")
            Ranges.Add(tr2)

        End Sub

        'Coefficient array and range list adjusted to add Exp correction branch
        Public Overrides Function Convert_CtoMV(ByVal degC As Double) As Double
            Dim mv As Double
            Dim trg As TCTypeRange
            Dim curTR As New TCTypeRange

            ' Limits are checked before any lookup, so out-of-limit input throws instead of
            ' returning a value.
            If degC < LowLimitDegC Then Throw New ProbeTypeRangeException(Exceptions.ProbeTypeRangeException.Limits.Low)
            If degC > HighLimitDegC Then Throw New ProbeTypeRangeException(Exceptions.ProbeTypeRangeException.Limits.High)


            Dim c As Integer
            Dim rList As Integer


            'Note: C0 to C9 are in an array. C10 and C11 are exponent params.
            For Each trg In Ranges
                ' Ranges must stay in ascending Start order, because the scan stops at the first
                ' Start above degC and rList counts the tables at or below it. For example, 500
                ' gives rList 2 and curTR = tr2, while -100 gives rList 1 and curTR = tr1.
                If degC >= trg.Start Then
                    'Matching range here
                    curTR = trg
                    rList += 1 'This will allow for 2 ranges for one probe...  (The ExpValue range for type K.)
                Else
                    Exit For
                End If
            Next
            ' The exponential branch is tied to exactly two matches. A third table added after tr2
            ' would send inputs above its Start through the plain loop, which would treat the last
            ' two values as ordinary coefficients.
            If rList = 2 Then
                For c = 0 To curTR.Coefficients.Count - 3 '0 - c
                    'ExpValue correction Excludes CoeffCounts -2 & -1, handled below)
                    mv += curTR.Coefficients(c) * degC ^ CDbl(c)
                Next
                'Now have all but coeffCount - 2 & - 1
                mv += (curTR.Coefficients(curTR.Coefficients.Count - 2) * Math.Exp((curTR.Coefficients(curTR.Coefficients.Count - 1) * (degC - 126.9686) ^ 2))) ' (as opposed to 126.968 of wiki typo)
            Else
                For c = 0 To curTR.Coefficients.Count - 1 '0 - c
                    'Normal ranges
                    mv += curTR.Coefficients(c) * degC ^ CDbl(c)
                Next
            End If

            Return mv

        End Function

    End Class


End Namespace
