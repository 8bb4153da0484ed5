Imports LANDAVEL.Apps.Common.Core.Account
Imports LANDAVEL.Apps.Common.Core.Engineering.Attributes
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells

    Partial Public Class ThermowellDesignReport
        Inherits LANDAVELAccountChild

#Region "Methods"

        ''' <summary>
        ''' Builds the report text for one unit system. It only reads values that must already be
        ''' computed; it computes nothing itself. Any standard other than English takes the metric
        ''' branch.
        ''' </summary>
        Public Function GetDetails(ByVal unitStandard As EngineeringUtil.UnitStandards) As String

            ' All lines are gathered in one StringBuilder and turned into a single string only at
            ' the end. If any property read below throws, the exception reaches the caller and no
            ' partial text is returned.
            Dim sb As New System.Text.StringBuilder

            ' Exactly one branch runs per call. Both branches start with a units header, so the
            ' first line of the returned text shows which half of each paired value was read. For
            ' example, a call with English on a design whose ProcessTemperature.First is 500
            ' yields the line "Temperature: 500 Deg F".
            If (unitStandard = EngineeringUtil.UnitStandards.English) Then

                ' The header text keeps a trailing space after the last colon, before the newline.
                ' A reader that compares whole lines must include that space.
                sb.Append("Units: English: " + TextUtil.RenderNewLine)

                ' Pipe is dereferenced only inside this test, so for any fluid other than steam
                ' this method runs without touching the pipe. The same test is repeated in the
                ' metric branch, and a change to one condition has to be made to both.
                If ProcessConfiguration.ProcessFluid = ProcessConfiguration.ProcessFluids.Steam Then
                    ' The pipe inner diameter is not a paired value. It is printed as stored, with
                    ' no unit, and it appears only when the fluid is steam.
                    sb.Append("PipeId: " & ProcessConfiguration.Pipe.InnerDiameter & TextUtil.RenderNewLine)
                End If

                ' Each paired value holds the English figure in First and the metric one in
                ' Second. This branch reads only First, so every unit label here must describe
                ' First. None of these properties is checked for Nothing before First is read, so
                ' all of them must be set before this call.
                sb.Append("Temperature: " & Me.ProcessTemperature.First & " Deg F" + TextUtil.RenderNewLine)
                ' When a value is numeric, & turns it into text with the current culture, so the
                ' decimal separator in these lines can differ from one machine to another.
                sb.Append("Pressure: " & Me.ProcessPressure.First & " psi" + TextUtil.RenderNewLine)
                ' In each of these lines + joins the unit and the newline before & attaches them
                ' to the value, because + binds tighter than & in Visual Basic. With string
                ' operands the result is the same as plain left-to-right joining.
                sb.Append("Fluid Velocity: " & Me.ProcessFluidVelocity.First & " ft/s" + TextUtil.RenderNewLine)
                sb.Append("Fluid Density: " & Me.ProcessFluidDensity.First & " lb/ft^3" + TextUtil.RenderNewLine)

                ' English lengths, the fillet included, are labeled in feet rather than inches.
                ' This matches the ft^4 second moment and the lb/ft mass per unit length printed
                ' further down.
                sb.Append("Root Diameter: " & Me.RootDiameter.First & " ft" + TextUtil.RenderNewLine)
                sb.Append("Root Fillet: " & Me.FilletAtBase.First & " ft" + TextUtil.RenderNewLine)
                sb.Append("Bore Diameter: " & Me.BoreDiameter.First & " ft" + TextUtil.RenderNewLine)
                sb.Append("Average Diameter: " & Me.AverageDiameter.First & " ft" + TextUtil.RenderNewLine)

                ' lb-s/ft^2 is a unit of dynamic viscosity, the same kind of quantity as the cP
                ' used in the metric branch, so First and Second describe one property in two unit
                ' systems.
                sb.Append("Fluid Viscosity: " & Me.ProcessFluidViscosity.First & " lb-s/ft^2" + TextUtil.RenderNewLine)
                sb.Append("Second Moment: " & Me.SecondMoment.First & " ft^4" + TextUtil.RenderNewLine)
                ' This line prints the raw material density in lb/in^3, taken straight from the
                ' material. The next line prints the paired value in lb/ft^3. The metric branch
                ' has only the paired line.
                sb.Append("Thermowell Material Density0: " & ThermowellConfiguration.ThermowellMaterial.Density & " lb/in^3" + TextUtil.RenderNewLine)
                sb.Append("Thermowell Material Density: " & Me.MaterialDensity.First & " lb/ft^3" + TextUtil.RenderNewLine)

                sb.Append("Mass per unit length: " & Me.MassPerUnitLength.First & " lb/ft" + TextUtil.RenderNewLine)
                ' The moduli use the same psi label as the stresses below even though they are
                ' material properties, not loads. Both lines read the First half like every other
                ' paired value in this branch.
                sb.Append("Modulus @ operating Temp: " & Me.ModulusAtOperatingTemperature.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Modulus Ref: " & Me.ModulusReference.First & " psi" + TextUtil.RenderNewLine)

                sb.Append("MAWS @ operating Temp: " & Me.MAWSAtOperatingTemperature.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Fatigue Limit: " & Me.FatigueLimit.First & " psi" + TextUtil.RenderNewLine)
                ' The dimensionless numbers, the H factors, the stress concentration constants and
                ' every frequency have no First/Second pair. They print the same way in both
                ' branches, and the frequencies are always in Hz.
                sb.Append("Reynolds #: " & Me.ReynoldsNumber & TextUtil.RenderNewLine)
                ' Unpaired values are followed only by the newline, so these lines carry no unit
                ' text at all.
                sb.Append("Strouhal #: " & Me.StrouhalNumber & TextUtil.RenderNewLine)
                sb.Append("Scruton #: " & Me.ScrutonNumber & TextUtil.RenderNewLine)

                ' The ratio is looked up by this key in both branches. It has no unit, so a single
                ' call serves both.
                sb.Append("d/B: " & Me.GetRatio("d/B") & TextUtil.RenderNewLine)

                ' Each of these labels holds two colons, one after the short symbol and one after
                ' the name. A reader that splits on the first colon gets only the symbol, so "Hf:
                ' Correction Factor: 1.2" gives the key "Hf" and the rest "Correction Factor:
                ' 1.2".
                sb.Append("Hf: Correction Factor: " & Me.CorrectionFactor & TextUtil.RenderNewLine)
                sb.Append("Haf: Fluid Loading Factor: " & Me.FluidLoadingFactor & TextUtil.RenderNewLine)
                sb.Append("Has: Sensor Loading Factor: " & Me.SensorLoadingFactor & TextUtil.RenderNewLine)
                sb.Append("Hc: Compliance Factor: " & Me.ComplianceFactor & TextUtil.RenderNewLine)
                ' Force per unit area is labeled psi, the same unit as the lift stresses that
                ' follow.
                sb.Append("Lift Force Per Unit Area: " & Me.LiftForcePerUnitArea.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Lift Stress (Root): " & Me.LiftStressAtRoot.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Lift Stress (Step): " & Me.LiftStressAtStep.First & " psi" + TextUtil.RenderNewLine)
                ' The magnification factor is unpaired and has no unit, yet it sits between paired
                ' lines. A line's position therefore does not tell a reader whether its value is
                ' paired or carries a unit.
                sb.Append("Peak Oscillating Drag Magnification: " & Me.PeakOscillatingDragMagnificationFactor & TextUtil.RenderNewLine)

                sb.Append("Peak Oscillating Drag Force Per Unit Area: " & Me.PeakOscillatingDragForcePerUnitArea.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Stress (Root): " & Me.PeakOscillatingDragStressAtRoot.First & " psi" + TextUtil.RenderNewLine)

                sb.Append("Peak Oscillating Drag Stress (Step): " & Me.PeakOscillatingDragStressAtStep.First & " psi" + TextUtil.RenderNewLine)
                ' The combined oscillating stresses come after the separate lift and drag stresses
                ' for the same two locations, root first and step second.
                sb.Append("Peak Combined Oscillating Stress (Root): " & Me.PeakCombinedOscillatingStressAtRoot.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Peak Combined Oscillating Stress (Step): " & Me.PeakCombinedOscillatingStressAtStep.First & " psi" + TextUtil.RenderNewLine)


                ' These are fixed constants, not per-design results. They show which factors were
                ' applied to the root and step stresses listed above.
                sb.Append("Stress Concentration (Root): " & Me.STRESS_CONCENTRATION_FACTOR_ROOT & TextUtil.RenderNewLine)
                sb.Append("Stress Concentration (Step): " & Me.STRESS_CONCENTRATION_FACTOR_STEP & TextUtil.RenderNewLine)
                ' Inline resonance frequency is the only frequency printed before the resonance
                ' block. Every other frequency comes after the steady-state stresses.
                sb.Append("Inline Resonance Frequency: " & Me.InlineResonanceFrequency & " Hz" + TextUtil.RenderNewLine)

                ' Values ending in _Resonance are evaluated at the drag-resonance velocity shown
                ' here, not at the process velocity.
                sb.Append("Fluid Velocity at Drag Resonance Condition: " & Me.ProcessFluidVelocity_Resonance.First & " ft/s" + TextUtil.RenderNewLine)

                ' Ur in this label refers to the resonance velocity printed just above. The metric
                ' branch gives this value a different label, so a reader matching on labels needs
                ' both spellings.
                sb.Append("Peak Oscillating Drag Force Per Unit Area Ur: " & Me.PeakOscillatingDragForcePerUnitArea_Resonance.First & " psi" + TextUtil.RenderNewLine)
                ' The label here is the property name itself, with no spaces. The factor is
                ' unpaired, and the report prints it only for the root.
                sb.Append("ShieldingFactorAtRoot: " & Me.ShieldingFactorAtRoot & TextUtil.RenderNewLine)

                sb.Append("Peak Oscillating Drag Stress at Ur (Root): " & Me.PeakOscillatingDragStressAtRoot_Resonance.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Stress at Ur (Step): " & Me.PeakOscillatingDragStressAtStep_Resonance.First & " psi" + TextUtil.RenderNewLine)

                sb.Append("Peak Combined Drag Stress at Ur (Root): " & Me.PeakCombinedDragStressAtRoot_Resonance.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Peak Combined Drag Stress at Ur (Step): " & Me.PeakCombinedDragStressAtStep_Resonance.First & " psi" + TextUtil.RenderNewLine)

                ' The steady-state block starts here. It prints drag force, then drag stresses,
                ' then axial and hoop pressure stresses, then the maximum, and each stress appears
                ' for the root and then the step.
                sb.Append("Steady State Drag Force Per Unit Area: " & Me.DragForcePerUnitArea_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Steady State Drag Stress (Root): " & Me.DragStressAtRoot_SteadyState.First & " psi" + TextUtil.RenderNewLine)

                sb.Append("Steady State Drag Stress (Step): " & Me.DragStressAtStep_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Axial Pressure Stress (Root): " & Me.AxialPressureStressAtRoot_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Axial Pressure Stress (Step): " & Me.AxialPressureStressAtStep_SteadyState.First & " psi" + TextUtil.RenderNewLine)

                sb.Append("Hoop Pressure Stress (Root): " & Me.HoopPressureStressAtRoot_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Hoop Pressure Stress (Step): " & Me.HoopPressureStressAtStep_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Maximum Stress (Root): " & Me.MaximumStressAtRoot_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Maximum Stress (Step): " & Me.MaximumStressAtStep_SteadyState.First & " psi" + TextUtil.RenderNewLine)

                ' The steady-state maximum and Von Mises stresses at root and step are meant to be
                ' read against this allowable stress.
                sb.Append("AllowableStress: " & Me.AllowableStress_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Von Mises Criteria Stress (Root): " & Me.VonMisesCriteriaStressAtRoot_SteadyState.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Von Mises Criteria Stress (Step): " & Me.VonMisesCriteriaStressAtStep_SteadyState.First & " psi" + TextUtil.RenderNewLine)

                ' The wake, natural, installed and approximate frequencies are unpaired and
                ' labeled Hz in both branches. Their lines read exactly the same in English and
                ' metric output when the values are equal.
                sb.Append("Wake Frequency: " & Me.WakeFrequency & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Natural Frequency: " & Me.NaturalFrequency & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Installed Natural Frequency: " & Me.InstalledNaturalFrequency & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Approx Frequency: " & Me.ApproximateFrequency & " Hz" + TextUtil.RenderNewLine)


                ' The controlling limit follows the inline and transverse limits so that all three
                ' can be compared in one place.
                sb.Append("Inline Frequency Limit: " & Me.InlineFrequencyLimit & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Transverse Frequency Limit: " & Me.TransverseFrequencyLimit & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Controlling Frequency Limit: " & Me.ControllingFrequencyLimit & " Hz" + TextUtil.RenderNewLine)


                ' The four pressure ratings are listed separately, one for each part, so the
                ' limiting part can be seen.
                sb.Append("Pressure Rating Of Thermowell: " & Me.PressureRatingOfThermowell.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Pressure Rating Of Shank: " & Me.PressureRatingOfShank.First & " psi" + TextUtil.RenderNewLine)
                sb.Append("Pressure Rating Of Tip: " & Me.PressureRatingOfTip.First & " psi" + TextUtil.RenderNewLine)
                ' This is the last line of the English report. With steam as the fluid, the
                ' English text has one line more than with any other fluid.
                sb.Append("Pressure Rating Of Flange: " & Me.PressureRatingOfFlange.First & " psi" + TextUtil.RenderNewLine)

            Else

                ' Labels and line order differ between the two branches. Viscosity and second
                ' moment come before the diameters here, and some labels are spelled differently.
                ' Anything reading this text must match whole labels, not line positions or line
                ' counts.
                sb.Append("Units: Metric: " + TextUtil.RenderNewLine)

                ' This is the same steam test as in the English branch. The expression for the
                ' pipe inner diameter is also the same, so the PipeId line reads the same in both
                ' outputs.
                If ProcessConfiguration.ProcessFluid = ProcessConfiguration.ProcessFluids.Steam Then
                    sb.Append("PipeId: " & ProcessConfiguration.Pipe.InnerDiameter & TextUtil.RenderNewLine)
                End If

                ' This branch reads only Second. Metric pressures and stresses are labeled MPa,
                ' and viscosity is labeled cP rather than lb-s/ft^2.
                sb.Append("Temperature: " & Me.ProcessTemperature.Second & " Deg C" + TextUtil.RenderNewLine)
                ' Metric temperature is labeled Deg C. With ProcessTemperature.Second equal to
                ' 260, the line reads "Temperature: 260 Deg C".
                sb.Append("Pressure: " & Me.ProcessPressure.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Fluid Velocity: " & Me.ProcessFluidVelocity.Second & " m/s" + TextUtil.RenderNewLine)
                sb.Append("Fluid Density: " & Me.ProcessFluidDensity.Second & " kg/m^3" + TextUtil.RenderNewLine)
                sb.Append("Fluid Viscosity: " & Me.ProcessFluidViscosity.Second & " cP" + TextUtil.RenderNewLine)

                sb.Append("Second Moment: " & Me.SecondMoment.Second & " m^4" + TextUtil.RenderNewLine)

                ' Metric lengths are labeled in metres, not millimetres. This fits the m^4 second
                ' moment above and the kg/m mass per unit length below.
                sb.Append("Root Diameter: " & Me.RootDiameter.Second & " m" + TextUtil.RenderNewLine)
                sb.Append("Root Fillet: " & Me.FilletAtBase.Second & " m" + TextUtil.RenderNewLine)
                sb.Append("Bore Diameter: " & Me.BoreDiameter.Second & " m" + TextUtil.RenderNewLine)
                sb.Append("Average Diameter: " & Me.AverageDiameter.Second & " m" + TextUtil.RenderNewLine)

                ' Only the paired density appears in this branch. Without the raw lb/in^3 line, a
                ' metric report has exactly one line fewer than an English report for the same
                ' fluid.
                sb.Append("Thermowell Material Density: " & Me.MaterialDensity.Second & " kg/m^3" + TextUtil.RenderNewLine)

                sb.Append("Mass per unit length: " & Me.MassPerUnitLength.Second & " kg/m" + TextUtil.RenderNewLine)
                ' Moduli, MAWS and the fatigue limit are labeled MPa, the same unit as the
                ' stresses further down.
                sb.Append("Modulus @ operating Temp: " & Me.ModulusAtOperatingTemperature.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Modulus Ref: " & Me.ModulusReference.Second & " MPa" + TextUtil.RenderNewLine)

                sb.Append("MAWS @ operating Temp: " & Me.MAWSAtOperatingTemperature.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Fatigue Limit: " & Me.FatigueLimit.Second & " MPa" + TextUtil.RenderNewLine)

                ' This label has no space before the hash, unlike the English line. A match on
                ' "Reynolds #" therefore finds this value only in English output.
                sb.Append("Reynolds#: " & Me.ReynoldsNumber & TextUtil.RenderNewLine)
                sb.Append("Strouhal #: " & Me.StrouhalNumber & TextUtil.RenderNewLine)
                sb.Append("Scruton #: " & Me.ScrutonNumber & TextUtil.RenderNewLine)

                sb.Append("d/B: " & Me.GetRatio("d/B") & TextUtil.RenderNewLine)

                ' These four factor lines read the same unpaired properties as the English branch
                ' and print identical text.
                sb.Append("Hf: Correction Factor: " & Me.CorrectionFactor & TextUtil.RenderNewLine)
                sb.Append("Haf: Fluid Loading Factor: " & Me.FluidLoadingFactor & TextUtil.RenderNewLine)
                sb.Append("Has: Sensor Loading Factor: " & Me.SensorLoadingFactor & TextUtil.RenderNewLine)
                sb.Append("Hc: Compliance Factor: " & Me.ComplianceFactor & TextUtil.RenderNewLine)

                ' From here to the pressure ratings, every paired value reads Second and is
                ' labeled MPa or m/s. The order follows the English branch from this point on.
                sb.Append("Lift Force Per Unit Area: " & Me.LiftForcePerUnitArea.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Lift Stress (Root): " & Me.LiftStressAtRoot.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Lift Stress (Step): " & Me.LiftStressAtStep.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Magnification: " & Me.PeakOscillatingDragMagnificationFactor & TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Force Per Unit Area: " & Me.PeakOscillatingDragForcePerUnitArea.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Stress (Root): " & Me.PeakOscillatingDragStressAtRoot.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Stress (Step): " & Me.PeakOscillatingDragStressAtStep.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Combined Oscillating Stress (Root): " & Me.PeakCombinedOscillatingStressAtRoot.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Combined Oscillating Stress (Step): " & Me.PeakCombinedOscillatingStressAtStep.Second & " MPa" + TextUtil.RenderNewLine)
                ' The stress concentration constants produce the same text in both branches.
                sb.Append("Stress Concentration (Root): " & Me.STRESS_CONCENTRATION_FACTOR_ROOT & TextUtil.RenderNewLine)
                sb.Append("Stress Concentration (Step): " & Me.STRESS_CONCENTRATION_FACTOR_STEP & TextUtil.RenderNewLine)
                sb.Append("Inline Resonance Frequency: " & Me.InlineResonanceFrequency & " Hz" + TextUtil.RenderNewLine)

                ' The resonance velocity is labeled m/s here, against ft/s in the English branch.
                sb.Append("Fluid Velocity at Drag Resonance Condition: " & Me.ProcessFluidVelocity_Resonance.Second & " m/s" + TextUtil.RenderNewLine)
                ' The English branch labels this value "Peak Oscillating Drag Force Per Unit Area
                ' Ur". Here it has a slash and "at", so the two labels share only their first four
                ' words.
                sb.Append("Peak Oscillating Drag Force /Unit Area at Ur: " & Me.PeakOscillatingDragForcePerUnitArea_Resonance.Second & " MPa" + TextUtil.RenderNewLine)
                ' ShieldingFactorAtRoot keeps its property-name label in this branch too.
                sb.Append("ShieldingFactorAtRoot: " & Me.ShieldingFactorAtRoot & TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Stress at Ur (Root): " & Me.PeakOscillatingDragStressAtRoot_Resonance.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Oscillating Drag Stress at Ur (Step): " & Me.PeakOscillatingDragStressAtStep_Resonance.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Combined Drag Stress at Ur (Root): " & Me.PeakCombinedDragStressAtRoot_Resonance.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Peak Combined Drag Stress at Ur (Step): " & Me.PeakCombinedDragStressAtStep_Resonance.Second & " MPa" + TextUtil.RenderNewLine)
                ' The steady-state lines keep the English order: drag force, drag stresses, axial
                ' and hoop pressure stresses, and maximum stresses, each at root and then step.
                sb.Append("Steady State Drag Force Per Unit Area: " & Me.DragForcePerUnitArea_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Steady State Drag Stress (Root): " & Me.DragStressAtRoot_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Steady State Drag Stress (Step): " & Me.DragStressAtStep_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Axial Pressure Stress (Root): " & Me.AxialPressureStressAtRoot_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Axial Pressure Stress (Step): " & Me.AxialPressureStressAtStep_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Hoop Pressure Stress (Root): " & Me.HoopPressureStressAtRoot_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Hoop Pressure Stress (Step): " & Me.HoopPressureStressAtStep_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Maximum Stress (Root): " & Me.MaximumStressAtRoot_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Maximum Stress (Step): " & Me.MaximumStressAtStep_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                ' As in the English branch, the allowable stress sits between the maximum stresses
                ' and the Von Mises stresses.
                sb.Append("AllowableStress: " & Me.AllowableStress_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Von Mises Criteria Stress (Root): " & Me.VonMisesCriteriaStressAtRoot_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Von Mises Criteria Stress (Step): " & Me.VonMisesCriteriaStressAtStep_SteadyState.Second & " MPa" + TextUtil.RenderNewLine)
                ' These frequency lines match the English branch in label, unit and order.
                sb.Append("Wake Frequency: " & Me.WakeFrequency & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Natural Frequency: " & Me.NaturalFrequency & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Installed Natural Frequency: " & Me.InstalledNaturalFrequency & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Approx Frequency: " & Me.ApproximateFrequency & " Hz" + TextUtil.RenderNewLine)

                ' The three frequency limits keep the same Hz labels and order as in the English
                ' branch, with the controlling limit last.
                sb.Append("Inline Frequency Limit: " & Me.InlineFrequencyLimit & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Transverse Frequency Limit: " & Me.TransverseFrequencyLimit & " Hz" + TextUtil.RenderNewLine)
                sb.Append("Controlling Frequency Limit: " & Me.ControllingFrequencyLimit & " Hz" + TextUtil.RenderNewLine)

                ' The four pressure ratings end the metric report in the same order as the English
                ' one.
                sb.Append("Pressure Rating Of Thermowell: " & Me.PressureRatingOfThermowell.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Pressure Rating Of Shank: " & Me.PressureRatingOfShank.Second & " MPa" + TextUtil.RenderNewLine)
                sb.Append("Pressure Rating Of Tip: " & Me.PressureRatingOfTip.Second & " MPa" + TextUtil.RenderNewLine)
                ' After this line, control falls through to the single return below, which both
                ' branches share.
                sb.Append("Pressure Rating Of Flange: " & Me.PressureRatingOfFlange.Second & " MPa" + TextUtil.RenderNewLine)

            End If

            ' Every line, including the last one, ends with TextUtil.RenderNewLine. Callers that
            ' join reports should not add their own separator.
            Return sb.ToString

        End Function

#End Region

    End Class

End Namespace
