' Probe type that adds a family tag to the name, description and limit properties of
' ProbeTypeBase, plus shared helpers that map families to and from text. Constructors chain from
' fewest to most arguments, and only the seven-argument one assigns properties, so the shorter
' ones decide the defaults. A family written in short form by GetProbeFamily reads back through
' ConvertFamily, but the long form does not: "Thermocouple" lowercases to "thermocouple" and
' yields Unknown.
Namespace Core.Engineering.Probes.ProbeTypes

    Public Class ProbeType : Inherits ProbeTypeBase

        Public Enum ProbeTypeFamilies
            Unknown
            TC
            RTD
            Bimetal
        End Enum

        ''' <summary>
        ''' The family of the probe type.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Property Family() As ProbeTypeFamilies

        Public Sub New()
            ' Unknown family with limits spanning the whole Double range, so IsWithinLimits
            ' accepts every finite temperature.
            Me.New(ProbeTypeFamilies.Unknown, "", "", Double.MinValue, Double.MaxValue)
        End Sub

        Public Sub New(family As ProbeTypeFamilies, name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double)
            ' When only one pair of limits is given, the practical limits default to the rated
            ' limits.
            Me.New(family, name, description, lowlimitDegC, highlimitDegC, lowlimitDegC, highlimitDegC)
        End Sub

        Public Sub New(family As ProbeTypeFamilies, name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double, practicalLowLimitDegC As Double, PracticalHighLimitDegC As Double)


            Me.Family = family
            Me.Name = name
            Me.Description = description
            Me.LowLimitDegC = lowlimitDegC
            Me.HighLimitDegC = highlimitDegC
            Me.PracticalLowLimitDegC = practicalLowLimitDegC
            Me.PracticalHighLimitDegC = PracticalHighLimitDegC

        End Sub

        Public Overloads Shared Function ConvertFamily(family As String) As ProbeTypeFamilies

            ' Lowercasing lets "TC", "Tc" and "tc" all match, and a Nothing argument throws here
            ' before any case is checked.
            Dim lfamily As String = family.ToLower()

            Select Case lfamily
                Case "tc" : Return ProbeTypeFamilies.TC
                Case "rtd" : Return ProbeTypeFamilies.RTD
                Case "bimetal" : Return ProbeTypeFamilies.Bimetal
                Case Else : Return ProbeTypeFamilies.Unknown
            End Select

        End Function

        ''' <summary>
        ''' Generates string names of probe families.
        ''' </summary>
        ''' <param name="family">The probe family</param>
        ''' <param name="format">short = TC, long = Thermocouple</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetProbeFamily(family As ProbeTypeFamilies, format As String) As String

            ' Any format other than "short" gives the long names. The two forms differ only for TC
            ' and in how Bimetal is capitalized.
            If format = "short" Then
                Select Case family
                    Case ProbeTypeFamilies.TC : Return "TC"
                    Case ProbeTypeFamilies.RTD : Return "RTD"
                    Case ProbeTypeFamilies.Bimetal : Return "BIMETAL"
                    Case Else : Return "Unknown"
                End Select
            Else
                Select Case family
                    Case ProbeTypeFamilies.TC : Return "Thermocouple"
                    Case ProbeTypeFamilies.RTD : Return "RTD"
                    Case ProbeTypeFamilies.Bimetal : Return "Bimetal"
                    Case Else : Return "Unknown"
                End Select

            End If

        End Function

    End Class

End Namespace
