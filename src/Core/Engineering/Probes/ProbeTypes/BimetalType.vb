' Bimetal probe type: every constructor fixes the family to Bimetal and passes everything else on
' to ProbeType.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class BimetalType : Inherits ProbeType

        Public Sub New()
            ' Empty name and description, with limits spanning the whole Double range, so every
            ' finite temperature passes the limit checks.
            Me.New("", "", Double.MinValue, Double.MaxValue)
        End Sub

        Public Sub New(name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double)
            Me.New(name, description, lowlimitDegC, highlimitDegC, lowlimitDegC, highlimitDegC)
        End Sub

        Public Sub New(name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double, practicalLowLimitDegC As Double, practicalHighLimitDegC As Double)

            MyBase.New(ProbeTypeFamilies.Bimetal, name, description, lowlimitDegC, highlimitDegC, practicalLowLimitDegC, practicalHighLimitDegC)

        End Sub

    End Class

End Namespace
