' Computes, for a design report, the steady-state stresses at the thermowell root and step, the
' natural frequency with its correction factors, the frequency limits and the pressure ratings.
' Each stress and pressure rating is a Pair whose First holds psi and whose Second holds that
' value converted to MPa. Nothing is cached: every read recomputes from GetRatio geometry ratios
' and other report properties, so composite values re-evaluate their inputs several times. Reading
' PressureRatingOfThermowell also sets _flangeIsLowestPressureRating, so that flag is only current
' after that read.
Imports System.Math
Imports System.Web.UI
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports LANDAVEL.Apps.Common.Core.LANDAVELCustomers

Namespace Core.Engineering.Thermowells
Partial Public Class ThermowellDesignReport
    Inherits LANDAVEL.Apps.Common.Core.Account.LANDAVELAccountChild

#Region "Variables"

#End Region 'Variables

#Region "Properties"

#Region "Stresses At Root - Steady State"

    Public ReadOnly Property DragStressAtRoot_SteadyState As Pair
        Get
            Dim val As Double
            Dim result As New Pair()
            ' A Step shank scales the drag load by the root shielding factor; every other shank
            ' uses the closed-form expression below.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    val = ShieldingFactorAtRoot * DragForcePerUnitArea_SteadyState.First
                Case Else
                    ' When A/L is not positive the expression is skipped and val stays 0, which
                    ' also keeps Pow(A/L, -2) from dividing by zero.
                    If GetRatio("A/L") > 0 Then
                        ' Pow(A/L, -2) is (L/A)^2, and dividing by 1 - (d/A)^4 accounts for the
                        ' bore through the section.
                        val = 1.6976527263135504 * Pow(GetRatio("A/L"), -2) * (3 * (1 - Pow(GetRatio("L0/L"), 2)) + 2 * (GetRatio("B/A") - 1) * (1 - Pow(GetRatio("L0/L"), 3))) * DragForcePerUnitArea_SteadyState.First / (1 - Pow(GetRatio("d/A"), 4))
                    End If

            End Select

            result.First = val
            result.Second = ConvertPressure(val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property AxialPressureStressAtRoot_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' Example: with d/A = 0.5 the divisor is 0.75, so the axial stress is 1.333 times the
            ' process pressure.
            Dim _val As Double = ProcessPressure.First / (1 - Pow(GetRatio("d/A"), 2))

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property HoopPressureStressAtRoot_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' Example: with d/A = 0.5 this gives P × 1.25 / 0.75, about 1.667 times the process
            ' pressure.
            Dim _val As Double = ProcessPressure.First * (1 + Pow(GetRatio("d/A"), 2)) / (1 - Pow(GetRatio("d/A"), 2))

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property MaximumStressAtRoot_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' Only the axial pressure and drag stresses are summed. Hoop and radial stresses enter
            ' later through the von Mises combination.
            Dim _val As Double = AxialPressureStressAtRoot_SteadyState.First + DragStressAtRoot_SteadyState.First

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property RadialStress_SteadyState As Pair
        Get
            ' Returns the ProcessPressure Pair itself, so Second carries whatever that Pair holds
            ' rather than a fresh conversion.
            Return ProcessPressure

        End Get
    End Property
    Public ReadOnly Property AllowableStress_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' The allowable steady stress is 1.5 times the First (psi) value of the working stress
            ' at operating temperature.
            Dim _val As Double = 1.5 * MAWSAtOperatingTemperature.First

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property VonMisesCriteriaStressAtRoot_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' Combines the maximum, radial and hoop stresses as sqrt of the summed squared
            ' differences over sqrt(2). Example: 3, 1 and 2 give sqrt(4 + 1 + 1) / sqrt(2) =
            ' sqrt(3), about 1.732.
            Dim _val As Double = Sqrt(((MaximumStressAtRoot_SteadyState.First - RadialStress_SteadyState.First) ^ 2 + (MaximumStressAtRoot_SteadyState.First - HoopPressureStressAtRoot_SteadyState.First) ^ 2 + (RadialStress_SteadyState.First - HoopPressureStressAtRoot_SteadyState.First) ^ 2)) / (Sqrt(2))

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property

#End Region 'Stresses At Root - Steady State

#Region "Stresses At Step - Steady State"

    Public ReadOnly Property DragStressAtStep_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' The step drag stress always uses the step shielding factor, whatever the shank
            ' style.
            Dim _val As Double = ShieldingFactorAtStep * DragForcePerUnitArea_SteadyState.First

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property AxialPressureStressAtStep_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' Uses d/B rather than d/A because the section at the step is the smaller diameter.
            Dim _val As Double = ProcessPressure.First / (1 - Pow(GetRatio("d/B"), 2))

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property HoopPressureStressAtStep_SteadyState As Pair
        Get
            Dim result As New Pair()
            Dim _val As Double = ProcessPressure.First * (1 + Pow(GetRatio("d/B"), 2)) / (1 - Pow(GetRatio("d/B"), 2))

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property MaximumStressAtStep_SteadyState As Pair
        Get
            Dim result As New Pair()
            Dim _val As Double = AxialPressureStressAtStep_SteadyState.First + DragStressAtStep_SteadyState.First

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property VonMisesCriteriaStressAtStep_SteadyState As Pair
        Get
            Dim result As New Pair()
            ' Same von Mises combination as at the root, fed with the step's maximum and hoop
            ' stresses.
            Dim _val As Double = Sqrt(((MaximumStressAtStep_SteadyState.First - RadialStress_SteadyState.First) ^ 2 + (MaximumStressAtStep_SteadyState.First - HoopPressureStressAtStep_SteadyState.First) ^ 2 + (RadialStress_SteadyState.First - HoopPressureStressAtStep_SteadyState.First) ^ 2)) / (Sqrt(2))

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property

#End Region 'Stresses At Step - Steady State

    Public ReadOnly Property ApproximateFrequency As Double
        Get
            ' Unlike the stress properties, this uses the Second component of each input, with the
            ' modulus multiplied by 1,000,000 before the square root. The result falls with the
            ' square of the unsupported length.
            Return (0.5595290968074446 * Sqrt(ModulusAtOperatingTemperature.Second * 1000000 * CDbl(SecondMoment.Second) / CDbl(MassPerUnitLength.Second))) / UnsupportedLength.Second ^ 2
        End Get
    End Property
    Public ReadOnly Property CorrectionFactor As Double
        Get
            ' A Step shank uses the y1, y2 and alpha correlation, while other shank styles use the
            ' B/A and D/L expression.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    Dim A = 1 / Pow(y1, alpha)
                    Dim B = 1 / Pow(y2, alpha)
                    ' Example (0.875 column, A/B = 1, Ls/L = 0.5): alpha = 1.809, y1 ≈ 1.2715, y2
                    ' ≈ 1.4365. The terms are 0.648 and 0.519, and (1.167)^(-1/1.809) ≈ 0.918.
                    Return Pow(A + B, -1 / alpha)
                Case Else
                    ' Example: B/A = 0.5 gives a numerator of 0.99 × 1.75 = 1.7325. With D/L = 0.1
                    ' and d/D = 0.25 the exponent is 2.4, so the denominator is about 1.0044 and
                    ' the factor about 1.725.
                    Return 0.99 * (1 + (1 - GetRatio("B/A")) + Pow(1 - GetRatio("B/A"), 2)) / (1 + 1.1 * Pow(GetRatio("D/L"), 3 * (1 - 0.8 * GetRatio("d/D"))))
            End Select

        End Get
    End Property
    Public ReadOnly Property SensorLoadingFactor As Double
        Get
            ' With no sensor the factor is 1. When d/D is not positive it is 0, and that zero
            ' carries through the product in NaturalFrequency.
            If _thermowell.NoSensor Then
                Return 1
            ElseIf GetRatio("d/D") > 0 Then
                ' Example: with d/D = 0.5 the last divisor is 1/0.25 - 1 = 3. If sensor density
                ' over twice the material density is 0.3, the factor is 1 - 0.1 = 0.9.
                Return 1 - DEFAULT_SENSOR_DENSITY.First / (2 * MaterialDensity.First) / (1 / Pow(GetRatio("d/D"), 2) - 1)
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property FluidLoadingFactor As Double
        Get
            ' Example: a fluid one tenth as dense as the material gives 1 - 0.05 = 0.95.
            Return 1 - ProcessFluidDensity.First / (2 * MaterialDensity.First)
        End Get
    End Property
    Public ReadOnly Property ComplianceFactor As Double
        Get
            ' Threaded and SwiftWell connections use the simple A/L reduction; other connection
            ' types also depend on b/A and INSTALLATION_FACTOR.
            Select Case _thermowell.ProcessConnection.Type
                Case ProcessConnection.ProcessConnectionTypes.Threaded, ProcessConnection.ProcessConnectionTypes.SwiftWell
                    ' Example: A/L = 0.1 gives 1 - 0.09 = 0.91.
                    Return 1 - 0.9 * GetRatio("A/L")
                Case Else
                    Dim A = INSTALLATION_FACTOR * GetRatio("A/L")
                    Dim B = Pow(1 + 1.5 * GetRatio("b/A"), 2)
                    Return 1 - (A / B)

            End Select

        End Get
    End Property
    Public ReadOnly Property NaturalFrequency As Double
        Get
            ' Product of the four factors, so a zero factor yields a zero natural frequency.
            Return ApproximateFrequency * CorrectionFactor * SensorLoadingFactor * FluidLoadingFactor
        End Get
    End Property
    Public ReadOnly Property InstalledNaturalFrequency As Double
        Get
            ' The compliance factor adjusts the natural frequency for how the thermowell is
            ' mounted. TransverseFrequencyLimit, InlineFrequencyLimit and WakeFrequencyRatio all
            ' build on this value.
            Return NaturalFrequency * ComplianceFactor
        End Get
    End Property
    Public ReadOnly Property TransverseFrequencyLimit As Double
        Get
            Return 0.8 * InstalledNaturalFrequency
        End Get
    End Property
    Public ReadOnly Property InlineFrequencyLimit As Double
        Get
            Return 0.4 * InstalledNaturalFrequency
        End Get
    End Property
    Public ReadOnly Property ControllingFrequencyLimit As Double
        Get
            ' Defaults to the in-line limit and moves to the transverse limit if either test below
            ' holds. Example: an installed frequency of 100 gives 40 by default, or 80 when
            ' switched.
            Dim result As Double = InlineFrequencyLimit
            If InlineFrequencyLimitSuppressed Then
                result = TransverseFrequencyLimit
            ElseIf InlineFrequencyLimitPassCyclicStress Then
                result = TransverseFrequencyLimit
            End If

            Return result
        End Get
    End Property
    Public ReadOnly Property InlineFrequencyLimitSuppressed As Boolean
        Get
            ' VB's And does not short-circuit, so both ScrutonNumber and ReynoldsNumber are
            ' evaluated on every read.
            If ScrutonNumber > 2.5 And ReynoldsNumber < 100000 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property InlineFrequencyLimitPassCyclicStress As Boolean
        Get
            ' Only applies when the cyclic stress type at drag resonance is Lift; in every other
            ' case the result is False.
            If CyclicStressTypeAtDragResonance = ThermowellDesignReport.StressTypes.Lift Then
                ' Example: an installed frequency of 100 passes when the wake frequency is below
                ' 40, or strictly between 60 and 80.
                If WakeFrequency < InlineFrequencyLimit Or (0.6 * InstalledNaturalFrequency < WakeFrequency And WakeFrequency < TransverseFrequencyLimit) Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property
    Public ReadOnly Property y1 As Double
        Get
            ' y1 and y2 are linear in Ls/L, with slope and intercept each linear in A/B, using
            ' coefficients Cf(0)..Cf(3) and Cf(4)..Cf(7).
            Return (Cf(0) * GetRatio("A/B") + Cf(1)) * GetRatio("Ls/L") + (Cf(2) * GetRatio("A/B") + Cf(3))
        End Get
    End Property
    Public ReadOnly Property y2 As Double
        Get
            Return (Cf(4) * GetRatio("A/B") + Cf(5)) * GetRatio("Ls/L") + (Cf(6) * GetRatio("A/B") + Cf(7))
        End Get
    End Property
    Public ReadOnly Property alpha As Double
        Get
            ' alpha depends only on A/B. Example: the 0.875 column with A/B = 1 gives 9.275 -
            ' 7.466 = 1.809.
            Return (Cf(8) * GetRatio("A/B") + Cf(9))
        End Get
    End Property
    Private Sub BuildStepShankCorrelationParameters()
        ' Clearing first keeps a rebuild from appending a second set, so Cf indexes 0 to 9 stay
        ' aligned with the marked entries.
        _cF.Clear()
        _cF.Add(New Pair(1.41, 1.407)) 'Cf(0)
        _cF.Add(New Pair(-0.949, -0.839)) 'Cf(1)
        _cF.Add(New Pair(-0.091, -0.022)) 'Cf(2)
        _cF.Add(New Pair(1.132, 1.022)) 'Cf(3)
        _cF.Add(New Pair(-1.714, -2.228)) 'Cf(4)
        _cF.Add(New Pair(0.865, 1.594)) 'Cf(5)
        _cF.Add(New Pair(0.861, 1.313)) 'Cf(6)
        _cF.Add(New Pair(1, 0.362)) 'Cf(7)
        _cF.Add(New Pair(9.275, 8.299)) 'Cf(8)
        _cF.Add(New Pair(-7.466, -5.376)) 'Cf(9)

    End Sub

    ''' <summary>
    ''' Only two tip diameters, 0.875 and 0.5 inch (rounded to 4 places), pick a column of
    ''' coefficients, First or Second. Any other diameter gives 0 for every coefficient, so y1, y2
    ''' and alpha all become 0. The table is filled here when the shank became Step after
    ''' BuildDefaultParameters ran.
    ''' </summary>
    Private Function Cf(index As Integer) As Double
        If _cF.Count = 0 Then BuildStepShankCorrelationParameters()
        ' Only indexes 0 to 9 exist; y1, y2 and alpha ask for nothing beyond 9.
        Dim coefficient As Pair = _cF(index)
        ' Rounding to 4 places lets a tip diameter stored with small floating-point error still
        ' match a Case value exactly.
        Select Case Math.Round(TipDiameter.First * 12, 4)
            Case 0.875
                Return coefficient.First
            Case 0.5
                Return coefficient.Second
            Case Else
                Return 0
        End Select

    End Function
    Public ReadOnly Property WakeFrequency As Double
        Get
            If TipDiameter.First > 0 Then
                ' Strouhal number times fluid velocity over tip diameter. A non-positive tip
                ' diameter returns 0 instead of dividing.
                Return (StrouhalNumber * ProcessFluidVelocity.First) / TipDiameter.First
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property WakeFrequencyRatio As Double
        Get
            Dim fN = InstalledNaturalFrequency
            If fN > 0 Then
                ' The wake frequency over the installed natural frequency. A non-positive
                ' installed frequency gives 0.
                Return WakeFrequency / fN
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property PressureRatingOfThermowell As Pair
        Get
            Dim result As New Pair()
            ' The flag is reset on every read, so it only reflects the connection type and ratings
            ' from the latest evaluation.
            _flangeIsLowestPressureRating = False
            If _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Or _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                Dim list As New List(Of Double)
                Dim slist As New List(Of Double)
                ' Each rating is computed once into a local so the First and Second lists use the
                ' same values.
                Dim shank = PressureRatingOfShank, tip = PressureRatingOfTip, flange = PressureRatingOfFlange


                If shank.First > 0 Then
                    list.Add(shank.First)
                End If
                If tip.First > 0 Then
                    list.Add(tip.First)
                End If
                ' The flange rating is always added, even when not positive, while shank and tip
                ' ratings enter only when positive.
                list.Add(flange.First)

                If shank.Second > 0 Then
                    slist.Add(shank.Second)
                End If
                If tip.Second > 0 Then
                    slist.Add(tip.Second)
                End If
                slist.Add(flange.Second)

                result.First = MathUtil.Min(list)
                result.Second = MathUtil.Min(slist)

                ' The flag is set when the flange psi value equals the minimum, including ties
                ' with the shank or tip.
                If flange.First = result.First Then
                    _flangeIsLowestPressureRating = True
                End If
            Else
                Dim list As New List(Of Double)
                Dim slist As New List(Of Double)
                ' Non-flanged connections consider only the positive shank and tip ratings.
                Dim shank = PressureRatingOfShank, tip = PressureRatingOfTip

                If shank.First > 0 Then
                    list.Add(shank.First)
                End If
                If tip.First > 0 Then
                    list.Add(tip.First)
                End If

                If shank.Second > 0 Then
                    slist.Add(shank.Second)
                End If
                If tip.Second > 0 Then
                    slist.Add(tip.Second)
                End If

                result.First = MathUtil.Min(list)
                result.Second = MathUtil.Min(slist)
            End If


            Return result
        End Get
    End Property
    Public ReadOnly Property PressureRatingOfShank As Pair
        Get
            Dim result As New Pair()
            ' Example: d/B = 0.3 gives 2.167 × 0.7 / 2 - 0.0833 ≈ 0.675, times 0.66 ≈ 0.446 × the
            ' working stress. It turns negative once d/B exceeds about 0.923.
            Dim _val As Double = 0.66 * (((2.167 * (TipDiameter.First - BoreDiameter.First)) / (2 * TipDiameter.First)) - 0.0833) * MAWSAtOperatingTemperature.First

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property PressureRatingOfTip As Pair
        Get
            Dim result As New Pair()
            ' Example: t/d = 0.5 gives 0.25 / 0.13 ≈ 1.92 times the working stress.
            Dim _val As Double = Pow(GetRatio("t/d"), 2) * MAWSAtOperatingTemperature.First / 0.13

            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
    Public ReadOnly Property PressureRatingOfFlange As Pair
        Get
            Dim result As New Pair()
            ' Looks up the flange material's working pressure for the flange rating at the First
            ' process temperature.
            Dim _val = _thermowell.Flange.Material.FlangeWorkingPressure(_thermowell.Flange.RatingValue, ProcessTemperature.First)
            result.First = _val
            result.Second = ConvertPressure(_val, PressureUnits.Psi, PressureUnits.MPa)

            Return result
        End Get
    End Property
#End Region 'Properties

End Class
End Namespace
