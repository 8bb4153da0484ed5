' Derives the flow-induced and oscillating stress figures of a thermowell design report from the
' attached process conditions and the thermowell's geometry. Process properties are read from
' _process into Pairs whose First side is in US customary units (psi, lb/ft³, ft/s, lbf·s/ft²) and
' whose Second side is metric. The First values drive the Reynolds and Strouhal numbers, the lift
' and drag pressures, the shielding and magnification factors, and finally the root and step
' stresses that are weighed against AllowableStress. Nothing is cached, so each read recomputes
' its whole chain of dependent properties.
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.Core.Account
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells
Partial Public Class ThermowellDesignReport
    Inherits LANDAVELAccountChild


#Region "Properties"

    '/// Process Pressure
    ReadOnly Property ProcessPressure() As Pair
        Get
            ' When _process is Nothing, the Pair is returned with both sides left unset rather
            ' than zeroed.
            Dim pMax As New Pair
            If _process IsNot Nothing Then
                Dim maxPressure = _process.MaxPressure

                ' A metric process stores pressure in MPa, which becomes Second, and First is
                ' converted to psi; any other unit standard treats the stored value as psi and
                ' converts it to MPa.
                If _process.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    pMax.First = EngineeringUtil.ConvertPressure(maxPressure, EngineeringUtil.PressureUnits.MPa, EngineeringUtil.PressureUnits.Psi)
                    pMax.Second = maxPressure
                Else
                    pMax.First = maxPressure
                    pMax.Second = EngineeringUtil.ConvertPressure(maxPressure, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
                End If
            End If
            Return pMax
        End Get
    End Property

    '/// Process Density
    ReadOnly Property ProcessFluidDensity() As Pair
        Get
            Dim density As New Pair
            If _process IsNot Nothing Then
                Dim fluidDensity = _process.FluidDensity

                ' Metric density is stored in kg/m³ and mirrored to lb/ft³ in First; otherwise the
                ' stored value is taken as lb/ft³.
                If _process.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    density.First = EngineeringUtil.ConvertDensity(fluidDensity, EngineeringUtil.DensityUnits.KilogramPerCubicMeter, EngineeringUtil.DensityUnits.PoundPerCubicFoot)
                    density.Second = fluidDensity
                Else
                    density.First = fluidDensity
                    density.Second = EngineeringUtil.ConvertDensity(fluidDensity, EngineeringUtil.DensityUnits.PoundPerCubicFoot, EngineeringUtil.DensityUnits.KilogramPerCubicMeter)
                End If
            End If
            Return density
        End Get
    End Property

    '/// Process Velocity
    ReadOnly Property ProcessFluidVelocity() As Pair
        Get
            Dim velocity As New Pair
            If _process IsNot Nothing Then
                Dim fluidVelocity = _process.FluidVelocity
                ' A process entered as a flow rate, with no velocity, gets its velocity from the flow
                ' through the pipe bore, in the process's own units.
                If fluidVelocity <= 0 AndAlso _process.EnterAsFlow AndAlso _process.FlowRate > 0 AndAlso _process.Pipe.InnerRadius > 0 Then fluidVelocity = ProcessConfiguration.GetVelocityFromFlowRate(_process, _process.FlowRate)

                ' Velocity goes through the length converter because the per-second part is the
                ' same on both sides, so m/s and ft/s differ only by the metre-to-foot factor.
                If _process.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    velocity.First = EngineeringUtil.ConvertLength(fluidVelocity, EngineeringUtil.LengthUnits.Meter, EngineeringUtil.LengthUnits.Foot)
                    velocity.Second = fluidVelocity
                Else
                    velocity.First = fluidVelocity
                    velocity.Second = EngineeringUtil.ConvertLength(fluidVelocity, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                End If
            End If
            Return velocity
        End Get
    End Property
    '/// Process Viscosity
    ReadOnly Property ProcessFluidViscosity() As Pair
        Get
            Dim viscosity As New Pair
            If _process IsNot Nothing Then
                Dim fluidViscosity = _process.FluidViscosity

                ' Metric viscosity is stored in centipoise; First always ends up in lbf·s/ft²,
                ' which is what ReynoldsNumber expects.
                If _process.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    viscosity.First = EngineeringUtil.ConvertViscosity(fluidViscosity, EngineeringUtil.ViscosityUnits.cP, EngineeringUtil.ViscosityUnits.PoundForceSecondPerSquareFoot)
                    viscosity.Second = fluidViscosity
                Else
                    viscosity.First = fluidViscosity
                    viscosity.Second = EngineeringUtil.ConvertViscosity(fluidViscosity, EngineeringUtil.ViscosityUnits.PoundForceSecondPerSquareFoot, EngineeringUtil.ViscosityUnits.cP)
                End If
            End If
            Return viscosity
        End Get
    End Property

    '/// Reynolds Number
    ReadOnly Property ReynoldsNumber() As Double
        Get
            ' Multiplying the lbf-based viscosity by 32.174048556 (standard gravity in ft/s²)
            ' turns it into a mass-based viscosity, so the ratio stays dimensionless when density
            ' is in lb/ft³. A zero viscosity gives an infinite or NaN result rather than an
            ' exception.
            Return (ProcessFluidVelocity.First * TipDiameter.First * ProcessFluidDensity.First) / (ProcessFluidViscosity.First * 32.174048556)
        End Get
    End Property

    '/// Strouhal Number
    ReadOnly Property StrouhalNumber() As Double
        Get
            ' The bands are tested with And, so both comparisons are always evaluated. A Reynolds
            ' number below 22, including a non-finite one, falls to the Else branch and gets 0.22.
            ' Example: Re = 100 gives 0.22 × (1 − 0.22) = 0.1716, and Re = 13000 makes
            ' log10(Re/1300) = 1, giving 0.213 − 0.0248 + 0.0095 = 0.1977.
            Dim re As Double = ReynoldsNumber
            If re >= 22 And re < 1300 Then
                Return 0.22 * (1.0 - 22.0 / re)
            ElseIf re >= 1300 And re < 500000 Then
                Return 0.213 - 0.0248 * Math.Pow(Math.Log10(re / 1300), 2) + 0.0095 * Math.Pow(Math.Log10(re / 1300), 3)
            ElseIf re >= 500000 And re < 50000000 Then
                Return 0.22
            Else
                Return 0.22
            End If
        End Get
    End Property

    ReadOnly Property ScrutonNumber() As Double
        Get
            ' Grows with the ratio of material density to fluid density and is reduced by the
            ' square of the d/B bore ratio.
            Return 0.004934802200544679 * (MaterialDensity.First / ProcessFluidDensity.First) * (1 - Math.Pow(GetRatio("d/B"), 2))
        End Get
    End Property

    ReadOnly Property PeakLiftMagnificationFactor() As Double
        Get
            ' Example: a wake frequency at half the installed natural frequency gives 1/(1 − 0.25)
            ' ≈ 1.333. If the two frequencies are equal, the Double division yields infinity
            ' instead of throwing.
            Return Math.Abs(1.0 / (1 - Math.Pow(WakeFrequency / InstalledNaturalFrequency, 2)))
        End Get
    End Property

    ReadOnly Property LiftForcePerUnitArea() As Pair
        Get
            Dim pressure As New Pair
            ' The velocity is scaled by 12 before squaring, and the divisor brings the dynamic
            ' pressure to psi, as the psi-to-MPa conversion below assumes. Example: 62.4 lb/ft³ at
            ' 10 ft/s gives 0.5 × 62.4 × 120² / 667160.064 ≈ 0.673 psi.
            Dim lift As Double = ((0.5 * ProcessFluidDensity.First * (ProcessFluidVelocity.First * 12) ^ 2) / 667160.064)
            pressure.First = lift
            pressure.Second = EngineeringUtil.ConvertPressure(lift, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return pressure
        End Get
    End Property

    ReadOnly Property LiftStressAtRoot() As Pair
        Get
            Dim stress As New Pair
            Dim result As Double
            ' Stepped shanks reuse ShieldingFactorAtRoot. Every other style uses a closed-form
            ' bending term built from the A/L, L0/L, B/A and d/A ratios obtained by name through
            ' GetRatio, then divided by the hollow-section term 1 − (d/A)⁴.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    result = ShieldingFactorAtRoot * PeakLiftMagnificationFactor * LiftForcePerUnitArea.First

                Case Else
                    result = (1.6976527263135504 * Math.Pow(GetRatio("A/L"), -2) * (3 * (1 - Math.Pow(GetRatio("L0/L"), 2)) + 2 * (GetRatio("B/A") - 1) * (1 - Math.Pow(GetRatio("L0/L"), 3))) * PeakLiftMagnificationFactor * LiftForcePerUnitArea.First) / (1 - Math.Pow(GetRatio("d/A"), 4))
            End Select
            stress.First = result
            stress.Second = EngineeringUtil.ConvertPressure(result, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property LiftStressAtStep() As Pair
        Get
            Dim stress As New Pair

            ' Only meaningful for stepped shanks, since it relies on ShieldingFactorAtStep and the
            ' step geometry.
            stress.First = ShieldingFactorAtStep * PeakLiftMagnificationFactor * LiftForcePerUnitArea.First
            stress.Second = EngineeringUtil.ConvertPressure(stress.First, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragMagnificationFactor() As Double
        Get
            ' Uses twice the wake frequency, so this factor peaks when the wake frequency reaches
            ' half the natural frequency, the same point InlineResonanceFrequency reports.
            Return Math.Abs(1.0 / (1 - Math.Pow((2.0 * WakeFrequency) / InstalledNaturalFrequency, 2)))
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragForcePerUnitArea() As Pair
        Get
            Dim pressure As New Pair
            ' Uses 0.5 × 0.1 against lift's 0.5, so for the same density and velocity the
            ' oscillating drag pressure is one tenth of the lift pressure (about 0.0673 psi in the
            ' lift example).
            Dim drag As Double = ((0.5 * 0.1 * ProcessFluidDensity.First * (ProcessFluidVelocity.First * 12) ^ 2) / 667160.064)
            pressure.First = drag
            pressure.Second = EngineeringUtil.ConvertPressure(drag, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return pressure
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragStressAtRoot() As Pair
        Get
            Dim stress As New Pair
            Dim result As Double
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    result = ShieldingFactorAtRoot * PeakOscillatingDragMagnificationFactor * PeakOscillatingDragForcePerUnitArea.First

                Case Else
                    ' Same bending term as the non-stepped lift case, with the drag magnification
                    ' factor and drag pressure substituted.
                    result = (1.6976527263135504 * Math.Pow(GetRatio("A/L"), -2) * (3 * (1 - Math.Pow(GetRatio("L0/L"), 2)) + 2 * (GetRatio("B/A") - 1) * (1 - Math.Pow(GetRatio("L0/L"), 3))) * PeakOscillatingDragMagnificationFactor * PeakOscillatingDragForcePerUnitArea.First) / (1 - Math.Pow(GetRatio("d/A"), 4))
            End Select
            stress.First = result
            stress.Second = EngineeringUtil.ConvertPressure(result, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakCombinedOscillatingStressAtRoot() As Pair
        Get
            Dim stress As New Pair

            Dim stresses As New List(Of Double)

            stresses.Add(LiftStressAtRoot.First)
            stresses.Add(PeakOscillatingDragStressAtRoot.First)
            ' Lift and drag are combined as the square root of the sum of their squares before the
            ' root concentration factor is applied. Example: 3000 psi lift and 400 psi drag
            ' combine to √(9,000,000 + 160,000) ≈ 3026.5 psi before scaling.
            Dim stress_SQ As Double = STRESS_CONCENTRATION_FACTOR_ROOT * MathUtil.SquareRootOfSumOfSquares(stresses)

            stress.First = stress_SQ
            stress.Second = EngineeringUtil.ConvertPressure(stress_SQ, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragStressAtStep() As Pair
        Get
            Dim stress As New Pair

            stress.First = ShieldingFactorAtStep * PeakOscillatingDragMagnificationFactor * PeakOscillatingDragForcePerUnitArea.First
            stress.Second = EngineeringUtil.ConvertPressure(stress.First, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakCombinedOscillatingStressAtStep() As Pair
        Get
            Dim stress As New Pair

            Dim stresses As New List(Of Double)

            stresses.Add(LiftStressAtStep.First)
            stresses.Add(PeakOscillatingDragStressAtStep.First)
            ' Mirrors the root combination, but uses the step stresses and the step concentration
            ' factor.
            Dim stress_SQ As Double = STRESS_CONCENTRATION_FACTOR_STEP * MathUtil.SquareRootOfSumOfSquares(stresses)

            stress.First = stress_SQ
            stress.Second = EngineeringUtil.ConvertPressure(stress_SQ, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property AllowableStress() As Pair
        Get
            Dim stress As New Pair
            ' The fatigue limit is scaled by the environmental factor and the modulus temperature
            ' correction; both the resonance check and the combined stresses are measured against
            ' the result.
            stress.First = ENVIRONMENTAL_CORRECTION_FACTOR * ModulusTemperatureCorrectionFactor * FatigueLimit.First
            stress.Second = EngineeringUtil.ConvertPressure(stress.First, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property CyclicStressTypeAtDragResonance() As StressTypes
        Get
            ' For a stepped shank, Lift is reported only when both the root and step resonance
            ' drag stresses are strictly below the allowable stress. Other shanks check only the
            ' root. Any failure, or an exact tie, gives Drag.
            If ThermowellConfiguration.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                If PeakCombinedDragStressAtRoot_Resonance.First < AllowableStress.First And PeakCombinedDragStressAtStep_Resonance.First < AllowableStress.First Then
                    Return StressTypes.Lift
                End If
            Else
                If PeakCombinedDragStressAtRoot_Resonance.First < AllowableStress.First Then
                    Return StressTypes.Lift
                End If
            End If

            Return StressTypes.Drag
        End Get
    End Property

    ReadOnly Property InlineResonanceFrequency() As Double
        Get
            Return InstalledNaturalFrequency / 2.0
        End Get
    End Property

    ReadOnly Property ProcessFluidVelocity_Resonance() As Pair
        Get
            Dim velocity As New Pair
            Dim Bei As Double = ProcessFluidViscosity.First * 32.174048556
            Dim re As Double = ReynoldsNumber
            ' Base resonance velocity is fn·d/(2·St). It stands unchanged when Re is at least
            ' 500000, and also outside every band (below 22 or from 50000000 up), because First is
            ' set to it before the checks.
            Dim x As Double = (InstalledNaturalFrequency * TipDiameter.First) / (2.0 * StrouhalNumber)
            velocity.First = x
            ' The Reynolds and Strouhal numbers used here come from the current process velocity,
            ' not the resonance velocity, so the correction is applied once rather than iterated.
            ' The low and middle bands divide by the process velocity, so a zero velocity makes
            ' the result non-finite.
            If re >= 22 And re < 1300 Then
                Dim y As Double = (22 * Bei) / (TipDiameter.First * ProcessFluidDensity.First)
                velocity.First = (x * (1 - (y / ProcessFluidVelocity.First))) + y
            ElseIf re >= 1300 And re < 500000 Then
                Dim re0 As Integer = 1300
                Dim x0 As Double = Math.Log10(re / re0)
                ' The re / re0 division is done in Double because re is Double, even though re0 is
                ' declared Integer.
                Dim y As Double = (0.0285 * Math.Pow(x0, 2)) - (0.0496 * x0)
                velocity.First = x * (1 - ((y / StrouhalNumber) * Math.Log10(x / ProcessFluidVelocity.First)))
            ElseIf re >= 500000 And re < 50000000 Then
                velocity.First = x
            End If
            velocity.Second = EngineeringUtil.ConvertLength(velocity.First, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return velocity
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragForcePerUnitArea_Resonance() As Pair
        Get
            Dim pressure As New Pair
            ' The same one-tenth drag pressure as PeakOscillatingDragForcePerUnitArea, evaluated
            ' at the resonance velocity instead of the process velocity.
            Dim drag As Double = ((0.5 * 0.1 * ProcessFluidDensity.First * (ProcessFluidVelocity_Resonance.First * 12) ^ 2) / 667160.064)
            pressure.First = drag
            pressure.Second = EngineeringUtil.ConvertPressure(drag, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return pressure
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragStressAtRoot_Resonance() As Pair
        Get
            Dim stress As New Pair
            Dim result As Double
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    ' A fixed resonance magnification constant replaces
                    ' PeakOscillatingDragMagnificationFactor, which would divide by zero at
                    ' exactly 2·fs = fn.
                    result = ShieldingFactorAtRoot * PEAK_OSCILLATING_DRAG_MAGNIFICATION_FACTOR_AT_RESONANCE * PeakOscillatingDragForcePerUnitArea_Resonance.First

                Case Else
                    result = (1.6976527263135504 * Math.Pow(GetRatio("A/L"), -2) * (3 * (1 - Math.Pow(GetRatio("L0/L"), 2)) + 2 * (GetRatio("B/A") - 1) * (1 - Math.Pow(GetRatio("L0/L"), 3))) * PEAK_OSCILLATING_DRAG_MAGNIFICATION_FACTOR_AT_RESONANCE * PeakOscillatingDragForcePerUnitArea_Resonance.First) / (1 - Math.Pow(GetRatio("d/A"), 4))
            End Select
            stress.First = result
            stress.Second = EngineeringUtil.ConvertPressure(result, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakCombinedDragStressAtRoot_Resonance() As Pair
        Get
            Dim stress As New Pair


            ' At in-line resonance only the drag term is taken, with no
            ' square-root-of-sum-of-squares combination with lift, scaled by the root
            ' concentration factor.
            Dim stress_SQ As Double = STRESS_CONCENTRATION_FACTOR_ROOT * PeakOscillatingDragStressAtRoot_Resonance.First

            stress.First = stress_SQ
            stress.Second = EngineeringUtil.ConvertPressure(stress_SQ, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakOscillatingDragStressAtStep_Resonance() As Pair
        Get
            Dim stress As New Pair

            stress.First = ShieldingFactorAtStep * PEAK_OSCILLATING_DRAG_MAGNIFICATION_FACTOR_AT_RESONANCE * PeakOscillatingDragForcePerUnitArea_Resonance.First
            stress.Second = EngineeringUtil.ConvertPressure(stress.First, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    ReadOnly Property PeakCombinedDragStressAtStep_Resonance() As Pair
        Get
            Dim stress As New Pair

            ' Step counterpart of the root resonance stress: drag only, scaled by the step
            ' concentration factor.
            Dim stress_SQ As Double = STRESS_CONCENTRATION_FACTOR_STEP * PeakOscillatingDragStressAtStep_Resonance.First

            stress.First = stress_SQ
            stress.Second = EngineeringUtil.ConvertPressure(stress_SQ, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return stress
        End Get
    End Property

    '/// Based on the appropriate thermowell design equations below that have been incorporated into Mathcad (9/26/2009)
    ReadOnly Property ShieldingFactorAtRoot() As Double
        Get
            ' The branch turns on whether the shielded length ends before the step region, that
            ' is, is shorter than the unsupported length minus the step length. If it does, the
            ' root section governs, so root diameter and d/A are used. Otherwise the tip diameter
            ' and d/B apply with only the L0/L term.
            If ShieldedLength.First < UnsupportedLength.First - StepLength.First Then
                Return 5.092958178940651 * RootDiameter.First ^ -2 * (UnsupportedLength.First ^ 2 / (1 - Math.Pow(GetRatio("d/A"), 4))) * (GetRatio("B/A") + (1 - GetRatio("B/A")) * Math.Pow(1 - GetRatio("Ls/L"), 2) - Math.Pow(GetRatio("L0/L"), 2))
            Else
                Return 5.092958178940651 * TipDiameter.First ^ -2 * (UnsupportedLength.First ^ 2 / (1 - Math.Pow(GetRatio("d/B"), 4))) * (1 - Math.Pow(GetRatio("L0/L"), 2))
            End If
        End Get
    End Property


    ReadOnly Property ShieldingFactorAtStep() As Double
        Get
            ' In the shorter-shielding case only the step length acts over the tip section.
            ' Otherwise the full unsupported length is weighted by (1 − L0/L)(2·Ls/L − 1 + L0/L).
            If ShieldedLength.First < UnsupportedLength.First - StepLength.First Then
                Return 5.092958178940651 * TipDiameter.First ^ -2 * (StepLength.First ^ 2 / (1 - Math.Pow(GetRatio("d/B"), 4)))
            Else
                Return 5.092958178940651 * TipDiameter.First ^ -2 * (UnsupportedLength.First ^ 2 / (1 - Math.Pow(GetRatio("d/B"), 4))) * (1 - GetRatio("L0/L")) * (2 * GetRatio("Ls/L") - 1 + GetRatio("L0/L"))
            End If
        End Get
    End Property

    ReadOnly Property DragForcePerUnitArea_SteadyState() As Pair
        Get
            ' The 0.7 coefficient makes the steady drag pressure 1.4 times the lift pressure for
            ' the same flow, about 0.943 psi in the 62.4 lb/ft³, 10 ft/s example.
            Dim drag As Double = ((0.7 * ProcessFluidDensity.First * (ProcessFluidVelocity.First * 12) ^ 2) / 667160.064)
            Dim result As New Pair
            result.First = drag
            result.Second = EngineeringUtil.ConvertPressure(drag, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Return result
        End Get
    End Property

#End Region

End Class
End Namespace
