' Builds one row of a tabular datasheet for a single tagged thermowell and its matching sensor,
' reading the class's process, thermowell and sensor configuration and its rating results, and
' appending the row to the caller's DataTable. Columns are filled in blocks: tag text, process
' conditions, sensor and head details, well geometry and material, rating checks, maximum
' insertion depth, then part numbers. Process and sensor blocks are written only when their
' configuration has an Id, so those columns stay unset otherwise. Unit labels follow
' ProcessConfiguration.UnitStandard, while all lengths are labelled in inches. Option Strict Off
' lets numbers be stored into String locals such as MaxLength and Val without explicit conversion.
Option Strict Off
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes

Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells
    Partial Public Class ThermowellDesignReport
        Inherits LANDAVEL.Apps.Common.Core.Account.LANDAVELAccountChild

        ''' <summary>
        ''' Fills one new row and appends it to dt; dt must already define every column named below,
        ''' since an unknown column name throws before the row is added, leaving dt unchanged.
        ''' </summary>
        Public Sub AddDataRow_InTools(ByRef dt As DataTable, ByVal tag As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.TagNumber)
            ' NewRow takes dt's schema but is not part of dt until the Rows.Add at the end of this
            ' method.
            Dim Row As DataRow = dt.NewRow

            'Application Information
            Row("Tag_Number") = TextUtil.Replace(tag.Name, ",", " ")
            Row("Service") = TextUtil.Replace(tag.Description, ",", " ")
            Row("P_ID_Number") = TextUtil.Replace(tag.P_ID, ",", " ")

            ' Skipped when the process configuration has no Id, which leaves every process column
            ' unset in the row.
            With ProcessConfiguration
                ' Unit labels start as imperial and are switched to metric below; the viscosity
                ' label stays cP in both systems.
                If Not String.IsNullOrEmpty(.Id) Then
                    Dim TempSuffix = "F"
                    Dim PressureSuffix = "psig"
                    Dim FlowSuffix = "lb/h"
                    Dim VelocitySuffix = "ft/s"
                    Dim ViscositySuffix = "cP"
                    Dim DensitySuffix = "lb/ft^3"

                    ' Viscosity is copied first so only the imperial branch converts it; in metric
                    ' the stored value is written unchanged under the cP label.
                    Dim Viscosity = .FluidViscosity

                    If .UnitStandard = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.UnitStandards.Metric Then
                        TempSuffix = "C"
                        PressureSuffix = "MPa"
                        FlowSuffix = "kg/h"
                        VelocitySuffix = "m/s"
                        DensitySuffix = "kg/m^3"
                    Else
                        ' Imperial viscosity is converted from pound-force second per square foot
                        ' to cP, so the value matches the ViscositySuffix written below.
                        Viscosity = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.ConvertViscosity(Viscosity, LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.ViscosityUnits.PoundForceSecondPerSquareFoot, LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.ViscosityUnits.cP)
                    End If

                    Row("Process_Fluid_Name") = TextUtil.StripQuotes(.ProcessFluidString)
                    Row("Process_Fluid_State") = .ProcessFluid.ToString
                    Row("Max_Temperature") = .MaxTemperature
                    Row("Temperature_Unit") = TempSuffix
                    Row("Max_Pressure") = .MaxPressure
                    Row("Pressure_Unit") = PressureSuffix
                    ' The flag is always G, matching the gauge units psig or MPa chosen above.
                    Row("Pressure_Unit_Flag") = "G"
                    Row("Oper_Flow") = .FlowRate
                    Row("Oper_Flow_Unit") = FlowSuffix
                    Row("Oper_Density") = .FluidDensity
                    Row("Oper_Density_Unit") = DensitySuffix
                    Row("Oper_Velocity") = .FluidVelocity
                    Row("Oper_Velocity_Unit") = VelocitySuffix
                    Row("Oper_Viscosity") = Viscosity
                    Row("Oper_Viscosity_Unit") = ViscositySuffix

                End If
            End With

            'Sensor Configuration Information (matching sensor config)
            With ThermowellConfiguration.MatchingSensorConfiguration
                ' The whole sensor block depends on the matching sensor configuration having an
                ' Id; without one, none of the sensor, head or extension columns are written.
                If Not String.IsNullOrEmpty(.Id) Then

                    ' Fields default to empty strings so that columns not relevant to the sensor
                    ' family (for example RTD fields on a thermocouple) are written as empty text.
                    Dim Element_Type As String = String.Empty
                    Dim Wire_Material As String = String.Empty
                    Dim Wire_Gauge As String = String.Empty
                    Dim TC_Type = String.Empty
                    Dim Socket = String.Empty
                    Dim Tolerance_Class = String.Empty
                    Dim Insulator_Material = String.Empty
                    Dim RTD_Material = String.Empty
                    Dim RTD_Resistance = String.Empty
                    Dim Wire_Configuration As String = String.Empty
                    Dim Single_Double_or_Other As String = String.Empty
                    Dim Extension_Type As String = String.Empty
                    Dim Extension_Length As String = String.Empty
                    Dim Free_Field_1_Header As String = "Custom Assembly Design"
                    Dim Free_Field_1_Data As String = String.Empty
                    Dim Free_Field_2_Header As String = "Custom Assembly: Length / Material / Press Rtg"
                    Dim Free_Field_2_Data As String = String.Empty
                    Dim RTD_Temp_Coefficient As String = String.Empty
                    Dim RTD_Construction As String = String.Empty

                    ' For a custom nipple union the assembly's own description is used; any other
                    ' attaching device is described by the type-string lookup.
                    Extension_Type = If(.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion, .CustomNippleUnionAssembly.TypeDescription, ProbeConfiguration.GetAttachingDeviceTypeString(.AttachingDeviceType))
                    Extension_Length = ProbeConfiguration.GetAttachingDeviceLengthString(.AttachingDeviceType)

                    ' Free field 1 always carries the custom assembly description, even when the
                    ' attaching device is not a custom nipple union.
                    Free_Field_1_Data = .CustomNippleUnionAssembly.TypeDescription
                    Free_Field_2_Data = String.Empty

                    ' For a custom nipple union, the length comes from the assembly and free field
                    ' 2 joins length, material and pressure rating, e.g. parts A, B and C give "A
                    ' / B / C".
                    If .AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion Then
                        Extension_Type = .CustomNippleUnionAssembly.TypeDescription
                        Extension_Length = EngineeringUtil.FormatAsFraction(.CustomNippleUnionAssembly.Length)
                        Dim FFLIst As New List(Of String)
                        FFLIst.Add(EngineeringUtil.FormatAsFraction(.CustomNippleUnionAssembly.Length))
                        FFLIst.Add(.CustomNippleUnionAssembly.Material.Name)
                        FFLIst.Add(CustomNippleUnionAssembly.GetPressureRatingString(.CustomNippleUnionAssembly.PressureRating))
                        Free_Field_2_Data = TextUtil.JoinFromListOfString(FFLIst, " / ")
                    End If

                    ' The single/double element text comes from ElementType and is written for
                    ' both sensor families.
                    Single_Double_or_Other = ProbeConfiguration.GetElementTypeString(.ElementType)

                    ' Family selects which group of fields is filled; a family that is neither
                    ' thermocouple nor RTD leaves all of them empty.
                    If .ProbeType.Family = LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes.ProbeType.ProbeTypeFamilies.TC Then
                        Element_Type = "TC"
                        ' Thermocouple wire size depends on both the thermowell bore size and the
                        ' element type, so the same sensor can report different gauges in
                        ' different wells.
                        Wire_Gauge = ProbeConfiguration.GetTCWireSizeString(ThermowellConfiguration.BoreSize, .ElementType)
                        TC_Type = .ProbeType.Name
                        Tolerance_Class = ProbeConfiguration.GetTCLimitsOfErrorTypeString(.TCLimitsOfErrorType) & " Limits [ASTM E230-11]"
                        Wire_Material = .ProbeType.AltDescription
                        Insulator_Material = ProbeConfiguration.GetTCInsulatorMaterialStringNoFormat()
                    ' The RTD branch fills fixed resistance, material, coefficient and wire
                    ' material texts, plus lookups for tolerance, wire configuration and
                    ' construction.
                    ElseIf .ProbeType.Family = LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes.ProbeType.ProbeTypeFamilies.RTD Then
                        Element_Type = "RTD"
                        Wire_Gauge = ProbeConfiguration.GetRTDWireSizeString()
                        Tolerance_Class = ProbeConfiguration.GetRTDToleranceString(.RTDTolerance) & " [IEC 60751; 2008]"
                        RTD_Resistance = "100 Ohm @ 0" & Chr(176) & "C"
                        RTD_Material = "Platinum"
                        Wire_Configuration = ProbeConfiguration.GetRTDWireConfigurationString(.RTDWireConfigurationType)
                        Wire_Material = "Manufacturer Standard"
                        RTD_Construction = ProbeConfiguration.GetRTDElementConstructionString(.RTDElementConstructionType)
                        RTD_Temp_Coefficient = "3.851 x 10^-3 Deg C^-1"
                        ' RTD insulator text depends on the element construction and the maximum
                        ' temperature at the tip.
                        Insulator_Material = ProbeConfiguration.GetRTDInsulatorMaterialStringNoFormat(.RTDElementConstructionType, .MaxTempAtTip)
                    End If

                    Row("Element_Type") = Element_Type
                    Row("Sheath_Material") = ProbeConfiguration.GetSheathMaterialString(.SheathMaterial, .SheathMaterialOther)
                    ' Written only when at least one of material or gauge is non-empty; with both
                    ' empty (neither family matched) the column stays unset instead of showing a
                    ' bare " / ".
                    If Not (String.IsNullOrEmpty(Wire_Material) And String.IsNullOrEmpty(Wire_Gauge)) Then
                        Row("Wire_Material_Gauge") = Wire_Material & " / " & Wire_Gauge
                    End If
                    ' The junction text is looked up for every sensor, RTD included, since it does
                    ' not depend on family.
                    Row("Ground") = ProbeConfiguration.GetTCMeasuringJunctionTypeString(.TCMeasuringJunctionType)
                    Row("TC_ISA_Type") = TC_Type
                    ' Double quotes are stripped from the tolerance, wire configuration and
                    ' element texts before they go into the row.
                    Row("Tolerance_Class") = TextUtil.Replace(Tolerance_Class, """", String.Empty)
                    Row("Insulator_Material") = Insulator_Material
                    Row("RTD_Material") = RTD_Material
                    Row("RTD_Resistance") = RTD_Resistance
                    Row("Wire_Configuration") = TextUtil.Replace(Wire_Configuration, """", String.Empty)
                    Row("Single_Double_or_Other") = TextUtil.Replace(Single_Double_or_Other, """", String.Empty)

                    ' Sensor length is derived from the thermowell's connection type, thread,
                    ' insertion depth, lag extension and tip thickness together with the sensor's
                    ' attaching device, lead-wire transition, family and bimetal connection style.
                    Row("Element_Length") = ProbeConfiguration.GetSensorLength(ThermowellConfiguration.ProcessConnection.Type,
                                                                                     ThermowellConfiguration.Thread,
                                                                                     ThermowellConfiguration.InsertionDepth,
                                                                                     ThermowellConfiguration.LagExtension,
                                                                                     ThermowellConfiguration.TipThickness,
                                                                                     .AttachingDeviceType,
                                                                                     .CustomNippleUnionAssembly.Type,
                                                                                     .LeadWireArmorTransitionType,
                                                                                     .ProbeType.Family,
                                                                                     .Bimetal.ConnectionStyle)
                    Row("Element_Length_Unit") = "in"
                    Row("Diameter") = ThermowellConfiguration.MatchingSensorConfiguration.Diameter
                    Row("Diameter_Unit") = "in"
                    ' Fitting size, unit and style are fixed values, not read from the
                    ' configuration.
                    Row("Fitting_Size") = 0.5
                    Row("Fitting_Size_Unit") = "in"
                    Row("Fitting_Style") = "NPT"
                    ' Quote characters, used in inch notation, are removed so the separate unit
                    ' column carries the unit.
                    Row("Extension_Type") = TextUtil.Replace(Extension_Type, """", String.Empty)
                    Row("Extension_Length") = TextUtil.Replace(Extension_Length, """", String.Empty)
                    Row("Extension_Length_Unit") = "in"
                    ' Fitting material follows the same rule as Extension_Type: custom assembly
                    ' material for a custom nipple union, otherwise the material looked up for the
                    ' attaching device.
                    Row("Fitting_Material") = If(.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion, .CustomNippleUnionAssembly.Material.Name, ProbeConfiguration.GetAttachingDeviceMaterial(.AttachingDeviceType).Name)
                    Row("RTD_Temp_Coefficient") = RTD_Temp_Coefficient
                    Row("RTD_Construction") = RTD_Construction
                    ' The free-field headers are constant labels; only the data cells vary with
                    ' the configuration.
                    Row("Row_30_Free_Field_Header") = Free_Field_1_Header
                    Row("Row_30_Free_Field_Data") = Free_Field_1_Data
                    Row("Row_31_Free_Field_Header") = Free_Field_2_Header
                    Row("Row_31_Free_Field_Data") = Free_Field_2_Data

                    ' The cold-end termination type is read once and passed to every head-related
                    ' lookup below.
                    Dim NewCET = .ColdEndTermination.Type

                    Row("Type") = ColdEndTermination.GetTypeString(NewCET)
                    Row("Cover_Style") = ColdEndTermination.GetCoverStyleString(ColdEndTermination.GetCoverStyle(NewCET))
                    Row("Grounding_Terminal") = ColdEndTermination.GetGroundingTerminalString(NewCET)
                    Row("Head_Material") = ColdEndTermination.GetEnclosureMaterialString(NewCET)
                    ' Single quotes are stripped from the terminal block text.
                    Row("Terminal_Block") = TextUtil.Replace(ColdEndTermination.GetTerminalBlockMaterialString(NewCET), "'", String.Empty)
                    ' Conduit combines the signal-side connection size and connection style with
                    ' one space between them.
                    Row("Conduit") = ColdEndTermination.GetSignalSideConnectionSizeString(NewCET) & " " & ColdEndTermination.GetConnectionStyleString(NewCET)
                    Row("Nipple_Size") = ColdEndTermination.GetSensorNippleConnectionSize(NewCET)
                    Row("Nipple_Size_Unit") = "in"
                    ' Union shows the plain attaching-device type string, unlike Extension_Type,
                    ' which substitutes the custom assembly description.
                    Row("Union") = ProbeConfiguration.GetAttachingDeviceTypeString(.AttachingDeviceType)
                    Row("Spring_Loaded") = ProbeConfiguration.GetAttachingDeviceSpringLoadingString(.AttachingDeviceType, .CustomNippleUnionAssembly.Type)
                    Row("Cover_Chain") = ColdEndTermination.GetBodyCoverTypeString(NewCET)
                    Row("Enclosure_Class") = ColdEndTermination.GetEnclosureClassString(NewCET)
                    Row("Exp_Proof_Certifications") = ColdEndTermination.GetExplosionProofCertificationString(NewCET)

                End If

            End With

            ' These defaults stay "N/A" unless a matching connection type, tagging option or
            ' sensor below replaces them.
            Dim ConnectionType = ProcessConnection.GetTypeString(ThermowellConfiguration.ProcessConnection.Type)
            Dim IntTermination = "N/A"
            Dim Tagging = "N/A"
            Dim TotalUnsupportedLength = "N/A"
            Dim NDE_Weld = "N/A"
            Dim Hydro_Test = "N/A"

            ' A non-empty value from the ProcessConnection indexer is put in front of the type
            ' string, separated by a space.
            If Not String.IsNullOrEmpty(ThermowellConfiguration.ProcessConnection("")) Then
                ConnectionType = ThermowellConfiguration.ProcessConnection("") & " " & ConnectionType
            End If

            If (ThermowellConfiguration.Tagging = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.LANDAVELAssembly.TaggingOptions.Stamped) Then
                Tagging = "Stamped"
            End If

            ' The internal connection size decides what the element connection column shows.
            Dim BoreSize = ThermowellConfiguration.ProcessConnection.GetIntConnectionSize()

            ' With a matching sensor, a positive internal size gives the thermowell's internal
            ' connection text, and zero or less gives the fixed contact text; without a sensor it
            ' remains "N/A".
            If Not String.IsNullOrEmpty(ThermowellConfiguration.MatchingSensorConfiguration.Id) Then
                If BoreSize > 0 Then
                    IntTermination = ThermowellConfiguration.InternalConnectionTypeString
                Else
                    IntTermination = "Call LANDAVEL"
                End If
            End If

            ' Holds the root fillet text; it stays "0" for any connection type other than Flanged
            ' and SwiftWell.
            Dim BoreSizeString = "0"
            Dim StepFillet = String.Empty
            Dim StepFilletString = "N/A"

            ' Flanged and SwiftWell connections fill the flange summary, the weld inspection pair
            ' and the root fillet; these values feed the Row_51, Row_52 and Root_Fillet columns.
            If ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Or ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                Dim Buffer As New List(Of String)
                Buffer.Add(ThermowellConfiguration.Flange.SizeString)
                Buffer.Add(ThermowellConfiguration.Flange.FacingStringShort)
                Buffer.Add(ThermowellConfiguration.Flange.Material.Name)
                Buffer.Add(FlangeProperties.GetRatingString(ThermowellConfiguration.Flange.Rating))
                ' Four flange parts A, B, C, D are joined into "A / B / C / D" for free field 51.
                TotalUnsupportedLength = TextUtil.JoinFromListOfString(Buffer, " / ")
                NDE_Weld = ThermowellConfiguration.Flange.NDEWeldInspectionYesNo & " / " & ThermowellConfiguration.Flange.FullPenetrationWeldYesNo
                BoreSizeString = ThermowellConfiguration.RootFillet
            ElseIf ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Capped Or ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In Then
                Dim Buffer As New List(Of String)
                Buffer.Add(SanitaryWellProperties.GetPolishShortString(ThermowellConfiguration.SanitaryWell.Polish))
                Buffer.Add(ThermowellConfiguration.ShankResponseString)
                Buffer.Add(ThermowellConfiguration.SanitaryWell.CapStyleString)
                Buffer.Add(ThermowellConfiguration.SanitaryWell.CapSizeString)
                Hydro_Test = TextUtil.JoinFromListOfString(Buffer, " / ")
            End If

            ' Only a stepped shank gets a step fillet; otherwise the value stays empty and its
            ' text column reads "N/A".
            If ThermowellConfiguration.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                StepFillet = ThermowellConfiguration.StepFillet
                ' E.g. a step fillet of 0.125 produces "0.125 in" for the text column, while
                ' Step_Fillet keeps the bare value.
                StepFilletString = StepFillet & " in"
            End If

            Row("Process_Connection") = ConnectionType
            Row("Element_Connection") = IntTermination
            Row("Construction_Type") = ThermowellConfiguration.ShankStyleString

            Row("Well_Material") = ThermowellConfiguration.ThermowellMaterial.Name
            ' Material properties come in pairs: the Second member is used for metric and the
            ' First for imperial.
            If ProcessConfiguration.UnitStandard = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.UnitStandards.Metric Then
                Row("Well_Material_Density") = Math.Round(Me.MaterialDensity.Second, 2)
                Row("Well_Material_Density_Unit") = "kg/m^3"
                ' The modulus is written as text in short scientific form, e.g. 28300000 becomes
                ' "2.83e+7".
                Row("Well_Material_Modulus") = CDbl(WakeFrequencyWorkSheetProfile.Modulus.Second).ToString("0.###e+0")
                Row("Well_Material_Modulus_Unit") = "MPa"
                Row("Well_Material_AllowableStress") = Math.Round(WakeFrequencyWorkSheetProfile.MaxAllowableStress.Second, 2)
                Row("Well_Material_AllowableStress_Unit") = "MPa"
                Row("Well_Material_FatigueLImit") = Math.Round(WakeFrequencyWorkSheetProfile.FatigueLimit.Second, 2)
                Row("Well_Material_FatigueLImit_Unit") = "MPa"
            Else
                ' Dividing by 1728 (12 cubed) turns a per-cubic-foot density into per cubic inch,
                ' e.g. 490 / 1728 = 0.2836, rounded to 0.284 lb/in^3.
                Row("Well_Material_Density") = Math.Round(Me.MaterialDensity.First / 1728.0, 3)
                Row("Well_Material_Density_Unit") = "lb/in^3"
                Row("Well_Material_Modulus") = CDbl(WakeFrequencyWorkSheetProfile.Modulus.First).ToString("0.###e+0")
                Row("Well_Material_Modulus_Unit") = "psi"
                Row("Well_Material_AllowableStress") = Math.Round(CDbl(WakeFrequencyWorkSheetProfile.MaxAllowableStress.First), 2)
                Row("Well_Material_AllowableStress_Unit") = "psi"
                Row("Well_Material_FatigueLImit") = Math.Round(CDbl(WakeFrequencyWorkSheetProfile.FatigueLimit.First), 2)
                Row("Well_Material_FatigueLImit_Unit") = "psi"
            End If

            ' Sheathing and coating are always written as "None"; treatments are written as empty
            ' text.
            Row("Sheathing") = "None"
            Row("Coating") = "None"

            ' Geometry values are written as stored with an "in" unit, regardless of UnitStandard.
            Row("Length_Below_Thread_Flange_U_Dim") = ThermowellConfiguration.InsertionDepth
            Row("Length_Below_Thread_Flange_U_Dim_Unit") = "in"
            Row("Step_Length") = ThermowellConfiguration.StepLength
            Row("Step_Length_Unit") = "in"
            Row("Lagging_Extension_T_Dim") = ThermowellConfiguration.LagExtension
            Row("Lagging_Extension_T_Dim_Unit") = "in"
            Row("Overall_Length") = ThermowellConfiguration.OverallLength
            Row("Overall_Length_Unit") = "in"
            Row("Bore_Diameter") = ThermowellConfiguration.BoreSize
            Row("Bore_Diameter_Unit") = "in"
            Row("Tip_Thickness") = ThermowellConfiguration.TipThickness
            Row("Tip_Thickness_Unit") = "in"
            Row("Outside_Diameter_at_Tip") = ThermowellConfiguration.TipDiameter
            Row("Outside_Diameter_at_Tip_Unit") = "in"
            Row("Outside_Diameter_at_Shank") = ThermowellConfiguration.RootDiameter
            Row("Outside_Diameter_at_Shank_Unit") = "in"
            Row("Shielded_Length") = ThermowellConfiguration.ShieldedLength
            Row("Shielded_Length_Unit") = "in"
            ' Root fillet text is "0" unless a flanged or SwiftWell connection supplied it above.
            Row("Root_Fillet") = BoreSizeString
            Row("Root_Fillet_Unit") = "in"
            Row("Step_Fillet") = StepFillet
            Row("Step_Fillet_Unit") = "in"
            Row("Step_Fillet_String") = StepFilletString
            Row("Treatments") = String.Empty

            ' The surface finish is a fixed text, not read from the configuration.
            Row("Finish") = "0.81 " & Chr(181) & "m (32 " & Chr(181) & "in) Ra or better"

            Row("Stamping") = Tagging
            ' Each free-field header is constant while its data is "N/A" unless the matching
            ' connection type filled it above.
            Row("Row_51_Free_Field_Header") = "Flange: Size / Facing / Material / Rating"
            Row("Row_51_Free_Field_Data") = TotalUnsupportedLength
            Row("Row_52_Free_Field_Header") = "Flange: LDP Exam / Full Penetration Weld"
            Row("Row_52_Free_Field_Data") = NDE_Weld
            Row("Row_53_Free_Field_Header") = "Sanitary: Polish / Shank Resp / Cap Style / Size"
            Row("Row_53_Free_Field_Data") = Hydro_Test

            ' Unit labels default to imperial; metric replaces the stress and pressure units, and
            ' the frequency and length units stay the same.
            Dim OscStressValue As Double = 0.0
            Dim OscStressLimit As Double = 0.0
            Dim OscStressUnit = "psi"
            Dim OscStressStatus = String.Empty
            Dim SSStressValue As Double = 0.0
            Dim SSStressLimit As Double = 0.0
            Dim SSStressUnit = "psi"
            Dim SSStressStatus = String.Empty
            Dim PressureValue As Double = 0.0
            Dim PressureLimit As Double = 0.0
            Dim PressureUnit = "psig"
            Dim PressureStatus = String.Empty
            Dim FrequencyValue As Double = 0.0
            Dim FrequencyLimit As Double = 0.0
            Dim FrequencyUnit = "Hz"
            Dim FrequencyStatus = String.Empty
            Dim DimensionalLimitValue = String.Empty
            Dim DimensionalLimitStatus = String.Empty
            Dim MaxUnsupportedLengthValue As Double = 0
            Dim MaxUnsupportedLengthUnit = "in."

            ' Frequency is not converted, so it stays labelled Hz in both unit systems.
            If ProcessConfiguration.UnitStandard = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.UnitStandards.Metric Then
                OscStressUnit = "MPa"
                SSStressUnit = "MPa"
                PressureUnit = "MPa"
            End If

            ' Each stays Nothing unless the rating profile holds an element with the matching key,
            ' in which case its columns are left unset.
            Dim OscStress As ThermowellRatingProfileElement = Nothing
            Dim SSStress As ThermowellRatingProfileElement = Nothing
            Dim Pressure As ThermowellRatingProfileElement = Nothing
            Dim Frequency As ThermowellRatingProfileElement = Nothing
            Dim DimensionalLimit As ThermowellRatingProfileElement = Nothing

            ' Elements are matched by exact key text; if a key appears more than once the last
            ' match is used.
            For Each Element As KeyValuePair(Of String, ThermowellRatingProfileElement) In Me.ThermowellRatingProfile.ProfileElements
                If Element.Key = "Oscillating Stress" Then OscStress = Element.Value
                If Element.Key = "Steady-State Stress" Then SSStress = Element.Value
                If Element.Key = "Pressure" Then Pressure = Element.Value
                If Element.Key = "Frequency" Then Frequency = Element.Value
                If Element.Key = "Dimensional Limit" Then DimensionalLimit = Element.Value
            Next

            ' When a status can be determined, value and limit are rounded to two decimals;
            ' otherwise the element's notes, joined with ", ", go in the value column and the
            ' limit and status read "N/A".
            If OscStress IsNot Nothing Then
                If OscStress.StatusCanBeDetermined Then
                    Row("Oscillating_Stress_Value") = Math.Round(OscStress.Value, 2)
                    Row("Oscillating_Stress_Limit") = Math.Round(OscStress.Limit, 2)
                    Row("Oscillating_Stress_Unit") = OscStressUnit
                    Row("Oscillating_Stress_Status") = OscStress.Status.ToString
                Else
                    Row("Oscillating_Stress_Value") = TextUtil.JoinFromListOfString(OscStress.Notes, ", ")
                    Row("Oscillating_Stress_Limit") = "N/A"
                    Row("Oscillating_Stress_Unit") = OscStressUnit
                    Row("Oscillating_Stress_Status") = "N/A"
                End If
            End If

            If SSStress IsNot Nothing Then
                If SSStress.StatusCanBeDetermined Then
                    Row("SteadyState_Stress_Value") = Math.Round(SSStress.Value, 2)
                    Row("SteadyState_Stress_Limit") = Math.Round(SSStress.Limit, 2)
                    Row("SteadyState_Stress_Unit") = SSStressUnit
                    Row("SteadyState_Stress_Status") = SSStress.Status.ToString
                Else
                    Row("SteadyState_Stress_Value") = TextUtil.JoinFromListOfString(SSStress.Notes, ", ")
                    Row("SteadyState_Stress_Limit") = "N/A"
                    Row("SteadyState_Stress_Unit") = SSStressUnit
                    Row("SteadyState_Stress_Status") = "N/A"
                End If
            End If

            ' Pressure writes numbers only for value-comparison profile types; other determinable
            ' types show "N/A" for value and limit but still report the status.
            If Pressure IsNot Nothing Then
                If Pressure.StatusCanBeDetermined Then
                    Dim Val = "N/A"
                    Dim Lim = "N/A"
                    If Pressure.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparison Or Pressure.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual Then
                        ' Under Option Strict Off the rounded Double is stored in the String local
                        ' as its text form.
                        Val = Math.Round(Pressure.Value, 2)
                        Lim = Math.Round(Pressure.Limit, 2)
                    End If
                    Row("Pressure_Stress_Value") = Val
                    Row("Pressure_Stress_Limit") = Lim
                    Row("Pressure_Stress_Unit") = PressureUnit
                    Row("Pressure_Stress_Status") = Pressure.Status.ToString
                Else
                    Row("Pressure_Stress_Value") = TextUtil.JoinFromListOfString(Pressure.Notes, ", ")
                    Row("Pressure_Stress_Limit") = "N/A"
                    Row("Pressure_Stress_Unit") = PressureUnit
                    Row("Pressure_Stress_Status") = "N/A"
                End If
            End If

            ' Same rule as pressure: numeric value and limit only for the two value-comparison
            ' profile types.
            If Frequency IsNot Nothing Then
                If Frequency.StatusCanBeDetermined Then
                    Dim Val = "N/A"
                    Dim Lim = "N/A"
                    If Frequency.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparison Or Frequency.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual Then
                        Val = Math.Round(Frequency.Value, 2)
                        Lim = Math.Round(Frequency.Limit, 2)
                    End If
                    Row("Wake_Frequency_Value") = Val
                    Row("Wake_Frequency_Limit") = Lim
                    Row("Wake_Frequency_Unit") = FrequencyUnit
                    Row("Wake_Frequency_Status") = Frequency.Status.ToString
                Else
                    Row("Wake_Frequency_Value") = TextUtil.JoinFromListOfString(Frequency.Notes, ", ")
                    Row("Wake_Frequency_Limit") = "N/A"
                    Row("Wake_Frequency_Unit") = FrequencyUnit
                    Row("Wake_Frequency_Status") = "N/A"
                End If
            End If

            ' Dimensional limit has no limit column, and its value is written without rounding.
            If DimensionalLimit IsNot Nothing Then
                If DimensionalLimit.StatusCanBeDetermined Then
                    Dim Val = "N/A"
                    If DimensionalLimit.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparison Or DimensionalLimit.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual Then
                        Val = DimensionalLimit.Value
                    End If
                    Row("Dimensional_Limit_Value") = Val
                    Row("Dimensional_Limit_Status") = DimensionalLimit.Status.ToString
                Else
                    Row("Dimensional_Limit_Value") = TextUtil.JoinFromListOfString(DimensionalLimit.Notes, ", ")
                    Row("Dimensional_Limit_Status") = "N/A"
                End If
            End If

            Dim MaxLength = ""
            Dim MaxLengthUnit = "in."

            ' The stored maximum unsupported length starts from the pair's First member.
            Dim NewStoredTheoreticalMaxUnsupportedLength As Double = StoredTheoreticalMaxUnsupportedLength.First

            ' For socket-weld connections the excess of unsupported length over insertion depth is
            ' subtracted, e.g. 10 - (6 - 5) = 9.
            If ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Socket_Weld Then
                NewStoredTheoreticalMaxUnsupportedLength = NewStoredTheoreticalMaxUnsupportedLength - (ThermowellConfiguration.UnsupportedLength - ThermowellConfiguration.InsertionDepth)
            End If

            ' Zero or negative results leave the value as empty text; positive ones are rounded to
            ' three decimals, e.g. 8.12345 becomes 8.123.
            If NewStoredTheoreticalMaxUnsupportedLength > 0 Then
                MaxLength = Math.Round(NewStoredTheoreticalMaxUnsupportedLength, 3)
            End If

            Row("Max_InsertionDepth_Value") = MaxLength
            Row("Max_InsertionDepth_Unit") = MaxLengthUnit

            'Vendor Information
            Dim LANDAVELPartNumber = ThermowellConfiguration.MatchingSensorConfiguration.LANDAVELPartNumber
            Dim RosemountPartNumber = String.Empty
            ' Vendor and manufacturer are fixed text values, not taken from the configuration.
            Row("Vendor") = "LANDAVEL Southeast (No Substitutes)"
            Row("Manufacturer") = "LANDAVEL Southeast"
            ' Model takes the matching sensor's part number, while Detailed_Model takes the
            ' thermowell's own part number, both with commas replaced by spaces.
            Row("Model") = TextUtil.Replace(ThermowellConfiguration.MatchingSensorConfiguration.LANDAVELPartNumber, ",", " ")
            Row("Detailed_Model") = TextUtil.Replace(ThermowellConfiguration.LANDAVELPartNumber, ",", " ")
            Row("Row_60_Free_Field_Header") = "LANDAVEL Spare Part Number"
            Row("Row_60_Free_Field_Data") = TextUtil.Replace(ThermowellConfiguration.MatchingSensorConfiguration.LANDAVELSparePartNumber, ",", " ")
            ' The plug-and-chain flag is written as yes/no text instead of a Boolean.
            Row("Plug_Chain") = TextUtil.BooleanToYesNo(ThermowellConfiguration.IncludePlugAndChain)

            ' The row joins dt only here, after every column assignment has succeeded.
            dt.Rows.Add(Row)
        End Sub

    End Class
End Namespace
