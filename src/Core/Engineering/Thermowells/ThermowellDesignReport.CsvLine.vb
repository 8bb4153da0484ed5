' Builds one comma-separated export row for a thermowell design report from the tag profile,
' process conditions, matched sensor, thermowell geometry and material data, rating profile
' results and part numbers. Values are appended in a fixed column order to one list of strings,
' and the list is joined with commas at the end. The process configuration's unit standard picks
' the metric or imperial labels and material values. Missing process data, sensor data or rating
' entries are written as fixed runs of empty fields, so later columns never shift.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.FullAssemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Buyers
Imports LANDAVEL.Apps.Common.Core.Engineering.Geometries
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells
    Partial Public Class ThermowellDesignReport
        Inherits LANDAVEL.Apps.Common.Core.Account.LANDAVELAccountChild

#Region "Exports"
        ''' <summary>
        ''' Builds one comma-joined line whose meaning depends on field position. The process and
        ''' sensor blocks, like the rating blocks, write empty fields when their Id is empty, so the
        ''' line always has as many fields as GetCSVExportHeader_InTools.
        ''' </summary>
        Public Function GetCSVExportLine_InTools() As String

            ' Column order is the order of the Add calls. Numeric values are converted to strings
            ' as they are added, so a reordering or a new Add shifts every later column.
            Dim rtn As New List(Of String)

            ' The line applies no quoting, so commas inside the tag fields are turned into spaces
            ' to keep each value in one column.
            rtn.Add(TextUtil.Replace(ThermowellConfiguration.TagNumberProfile.TagNumber1.Name, ",", " "))
            rtn.Add(TextUtil.Replace(ThermowellConfiguration.TagNumberProfile.TagNumber1.Description, ",", " "))
            rtn.Add(TextUtil.Replace(ThermowellConfiguration.TagNumberProfile.TagNumber1.P_ID, ",", " "))

            ' p is read again for the material and rating units further down. So even when its Id
            ' is empty, the object must exist, and its UnitStandard still picks the units there.
            Dim p As ProcessConfiguration = ProcessConfiguration
            If Not String.IsNullOrEmpty(p.Id) Then
                Dim tempUnit As String = "F"
                Dim tempPress As String = "psig"
                Dim flowrate As String = "lb/h"
                Dim velocity As String = "ft/s"
                Dim viscosity As String = "cP"

                Dim density As String = "lb/ft^3"

                ' Imperial configurations keep viscosity in lbf·s/ft² and are converted to cP
                ' here. Metric values are written unconverted, and both cases carry the cP label.
                Dim viscosityValue As Double = p.FluidViscosity
                If p.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    tempUnit = "C"
                    tempPress = "MPa"
                    flowrate = "kg/h"
                    velocity = "m/s"
                    density = "kg/m^3"
                Else
                    viscosityValue = EngineeringUtil.ConvertViscosity(viscosityValue, EngineeringUtil.ViscosityUnits.PoundForceSecondPerSquareFoot, EngineeringUtil.ViscosityUnits.cP)
                End If

                ' The next fifteen adds give the process block its fixed width: fluid text, fluid
                ' enum, then value/unit pairs. A constant "G" follows the pressure unit.
                rtn.Add(TextUtil.StripQuotes(p.ProcessFluidString))
                rtn.Add(p.ProcessFluid.ToString)
                rtn.Add(p.MaxTemperature)
                rtn.Add(tempUnit)
                rtn.Add(p.MaxPressure)
                rtn.Add(tempPress)
                rtn.Add("G")
                rtn.Add(p.FlowRate)
                rtn.Add(flowrate)
                rtn.Add(p.FluidDensity)
                rtn.Add(density)
                rtn.Add(p.FluidVelocity)
                rtn.Add(velocity)
                rtn.Add(viscosityValue)
                rtn.Add(viscosity)
            Else
                ' Fifteen empty fields match the fifteen adds of the filled branch.
                rtn.AddRange(Enumerable.Repeat(String.Empty, 15))
            End If

            ' sensor
            Dim sens As ProbeConfiguration = ThermowellConfiguration.MatchingSensorConfiguration
            ' sens is also read after this block, for the internal port column and the part
            ' numbers. An empty Id only blanks these 41 sensor fields.
            If Not String.IsNullOrEmpty(sens.Id) Then

                Dim senstype As String = String.Empty
                Dim probeCalibration As String = String.Empty
                Dim wireSize As String = String.Empty
                Dim probeTypeName As String = String.Empty
                Dim limitsOfError As String = String.Empty
                Dim insulatorType As String = String.Empty

                Dim rtdElementMaterial As String = String.Empty
                Dim rtdRef As String = String.Empty

                Dim errantAttach As String = String.Empty
                Dim errantLength As String = String.Empty
                Dim errantName As String = String.Empty

                Dim rtdWireConfig As String = String.Empty
                Dim elementTypeKey As String = String.Empty

                Dim rtdElementTypeKey As String = String.Empty
                Dim rtdElementTCR As String = String.Empty

                ' This first pick is replaced below when the device is a custom nipple-union.
                ' errantName, however, always takes the custom assembly's description, whatever
                ' the device type.
                errantAttach = If(sens.AttachingDeviceType <> ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion,
                        ProbeConfiguration.GetAttachingDeviceTypeString(sens.AttachingDeviceType),
                        sens.CustomNippleUnionAssembly.TypeDescription)

                errantLength = ProbeConfiguration.GetAttachingDeviceLengthString(sens.AttachingDeviceType)
                errantName = sens.CustomNippleUnionAssembly.TypeDescription
                Dim errantFullDescription As String = String.Empty

                ' Only for a custom nipple-union are the length and the "length / material /
                ' pressure rating" description taken from the custom assembly. The length is
                ' formatted as a fraction.
                If sens.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion Then

                    errantAttach = sens.CustomNippleUnionAssembly.TypeDescription
                    errantLength = EngineeringUtil.FormatAsFraction(sens.CustomNippleUnionAssembly.Length)
                    Dim errantItems As New List(Of String)
                    errantItems.Add(EngineeringUtil.FormatAsFraction(sens.CustomNippleUnionAssembly.Length))
                    errantItems.Add(sens.CustomNippleUnionAssembly.Material.Name)
                    errantItems.Add(CustomNippleUnionAssembly.GetPressureRatingString(sens.CustomNippleUnionAssembly.PressureRating))
                    errantFullDescription = TextUtil.JoinFromListOfString(errantItems, " / ")

                End If

                elementTypeKey = ProbeConfiguration.GetElementTypeString(sens.ElementType)

                ' Only the TC and RTD families fill the family-specific strings. Any other family
                ' leaves them empty, and their columns are still written as empty fields.
                Select Case sens.ProbeType.Family
                    Case ProbeTypes.ProbeType.ProbeTypeFamilies.TC
                        senstype = "TC"

                        wireSize = ProbeConfiguration.GetTCWireSizeString(ThermowellConfiguration.BoreSize, sens.ElementType)
                        probeTypeName = sens.ProbeType.Name
                        ' The limits-of-error text gets a fixed standard reference appended.
                        ' Double quotes are stripped from it when it is written.
                        limitsOfError = $"{ProbeConfiguration.GetTCLimitsOfErrorTypeString(sens.TCLimitsOfErrorType)} Limits [ASTME 230-03]"
                        probeCalibration = sens.ProbeType.AltDescription
                        insulatorType = ProbeConfiguration.GetTCInsulatorMaterialStringNoFormat()

                    Case ProbeTypes.ProbeType.ProbeTypeFamilies.RTD
                        senstype = "RTD"
                        wireSize = ProbeConfiguration.GetRTDWireSizeString()
                        limitsOfError = $"{ProbeConfiguration.GetRTDToleranceString(sens.RTDTolerance)} [IEC 60751; 2008]"
                        rtdElementMaterial = "Platinum"
                        ' Chr(176) is the degree sign in this fixed RTD reference text.
                        rtdRef = $"100 Ohm @ 0{Chr(176)}C"
                        rtdWireConfig = ProbeConfiguration.GetRTDWireConfigurationString(sens.RTDWireConfigurationType)
                        probeCalibration = "Manufacturer Standard"
                        rtdElementTypeKey = ProbeConfiguration.GetRTDElementConstructionString(sens.RTDElementConstructionType)
                        rtdElementTCR = "3.851 x 10^-3 Deg C^-1"
                        insulatorType = ProbeConfiguration.GetRTDInsulatorMaterialStringNoFormat(sens.RTDElementConstructionType, sens.MaxTempAtTip)

                End Select

                rtn.Add(senstype)
                rtn.Add(ProbeConfiguration.GetSheathMaterialString(sens.SheathMaterial, sens.SheathMaterialOther))

                ' The combined column is written whenever either part is non-empty. For example,
                ' an empty calibration and a wire size of "X" give " / X". Only when both are
                ' empty is the column left blank.
                If Not (String.IsNullOrEmpty(probeCalibration) And String.IsNullOrEmpty(wireSize)) Then
                    rtn.Add($"{probeCalibration} / {wireSize}")
                Else
                    rtn.Add(String.Empty)
                End If

                rtn.Add(ProbeConfiguration.GetTCMeasuringJunctionTypeString(sens.TCMeasuringJunctionType))
                rtn.Add(probeTypeName)

                ' Double quotes (Chr(34)) are removed from the descriptive strings because the
                ' line is not quoted and a stray quote could upset CSV readers.
                rtn.Add(TextUtil.Replace(limitsOfError, Chr(34), String.Empty))
                rtn.Add(insulatorType)

                rtn.Add(rtdElementMaterial)
                rtn.Add(rtdRef)

                rtn.Add(TextUtil.Replace(rtdWireConfig, Chr(34), String.Empty))
                rtn.Add(TextUtil.Replace(elementTypeKey, Chr(34), String.Empty))

                ' The sensor length is computed from the thermowell's connection, thread,
                ' insertion depth, lag, tip thickness and the sensor's attaching, transition and
                ' family data. It is always labelled in inches.
                rtn.Add(ProbeConfiguration.GetSensorLength(ThermowellConfiguration.ProcessConnection.Type, ThermowellConfiguration.Thread, ThermowellConfiguration.InsertionDepth, ThermowellConfiguration.LagExtension, ThermowellConfiguration.TipThickness, sens.AttachingDeviceType, sens.CustomNippleUnionAssembly.Type, sens.LeadWireArmorTransitionType, sens.ProbeType.Family, sens.Bimetal.ConnectionStyle))
                rtn.Add("in")

                Dim headDiameter As String = ThermowellConfiguration.MatchingSensorConfiguration.Diameter

                rtn.Add(headDiameter)
                rtn.Add("in")

                ' The measuring tip length (0.5) and the thread type "NPT" are constants, not read
                ' from the configuration.
                rtn.Add(0.5)    'measuring tip length
                rtn.Add("in")

                rtn.Add("NPT")  'tw thread

                rtn.Add(TextUtil.Replace(errantAttach, Chr(34), String.Empty))
                rtn.Add(TextUtil.Replace(errantLength, Chr(34), String.Empty))
                rtn.Add("in")

                ' The material source follows the same custom nipple-union switch as errantAttach:
                ' the standard device material, or the custom assembly's material.
                rtn.Add(If(sens.AttachingDeviceType <> ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion,
                    ProbeConfiguration.GetAttachingDeviceMaterial(sens.AttachingDeviceType).Name,
                    sens.CustomNippleUnionAssembly.Material.Name))

                rtn.Add(rtdElementTCR)
                rtn.Add(rtdElementTypeKey)

                ' Label and value pairs for the custom assembly. They are written for every
                ' sensor, and the description is empty unless the device is a custom nipple-union.
                rtn.Add("Custom Assembly Design")
                rtn.Add(errantName)
                rtn.Add("Custom Assembly: Length / Material / Press Rtg")
                rtn.Add(errantFullDescription)

                ' Every cold-end column below is derived from this one termination type through
                ' static lookups on ColdEndTermination.
                Dim coldEndType As ColdEndTermination.Types = sens.ColdEndTermination.Type

                rtn.Add(ColdEndTermination.GetTypeString(coldEndType))
                rtn.Add(ColdEndTermination.GetCoverStyleString(ColdEndTermination.GetCoverStyle(coldEndType)))
                rtn.Add(ColdEndTermination.GetGroundingTerminalString(coldEndType))
                rtn.Add(ColdEndTermination.GetEnclosureMaterialString(coldEndType))
                ' Apostrophes are stripped from the terminal block material, the same way double
                ' quotes are stripped from other fields.
                rtn.Add(TextUtil.Replace(ColdEndTermination.GetTerminalBlockMaterialString(coldEndType), "'", String.Empty))
                rtn.Add($"{ColdEndTermination.GetSignalSideConnectionSizeString(coldEndType)} {ColdEndTermination.GetConnectionStyleString(coldEndType)}")
                rtn.Add(ColdEndTermination.GetSensorNippleConnectionSize(coldEndType))
                rtn.Add("in")

                rtn.Add(ProbeConfiguration.GetAttachingDeviceTypeString(sens.AttachingDeviceType))
                rtn.Add(ProbeConfiguration.GetAttachingDeviceSpringLoadingString(sens.AttachingDeviceType, sens.CustomNippleUnionAssembly.Type))

                rtn.Add(ColdEndTermination.GetBodyCoverTypeString(coldEndType))
                rtn.Add(ColdEndTermination.GetEnclosureClassString(coldEndType))
                rtn.Add(ColdEndTermination.GetExplosionProofCertificationString(coldEndType))

            Else
                ' Forty-one empty fields match the adds of the filled sensor branch.
                rtn.AddRange(Enumerable.Repeat(String.Empty, 41))
            End If

            ' The connection column starts as the type string. When the ProcessConnection indexer
            ' with an empty-string argument returns text, that text is placed in front, separated
            ' by a space.
            Dim cONNECTION As String = ProcessConnection.GetTypeString(ThermowellConfiguration.ProcessConnection.Type)
            Dim InternalPortConnectionTypeString As String = "N/A"
            ' The tagging, internal port, flange and sanitary columns default to "N/A" and only
            ' change when their condition applies.
            Dim Tagging As String = "N/A"

            Dim FlangeInfoString As String = "N/A"
            Dim FlangeLDPAndFullPenString As String = "N/A"
            Dim SanitaryInfoString As String = "N/A"

            If Not String.IsNullOrEmpty(ThermowellConfiguration.ProcessConnection(String.Empty)) Then
                cONNECTION = $"{ThermowellConfiguration.ProcessConnection(String.Empty)} {cONNECTION}"
            End If

            If ThermowellConfiguration.Tagging = LANDAVELAssembly.TaggingOptions.Stamped Then
                Tagging = "Stamped"
            End If

            Dim InternalPortConnectionSizeValue As Double = ThermowellConfiguration.ProcessConnection.GetIntConnectionSize()
            ' Without a sensor, the internal port column stays "N/A". With a sensor and a
            ' non-positive internal connection size, it reads "Call LANDAVEL".
            If Not String.IsNullOrEmpty(sens.Id) Then
                ' The test is strictly greater than zero, so a size of exactly 0 also gives "Call
                ' LANDAVEL".
                If InternalPortConnectionSizeValue > 0.0# Then
                    InternalPortConnectionTypeString = ThermowellConfiguration.InternalConnectionTypeString
                Else
                    InternalPortConnectionTypeString = "Call LANDAVEL"
                End If
            End If

            ' A connection without a flange writes "0" for the root fillet. The step fillet stays
            ' empty unless the shank style is step.
            Dim flangeRf As String = "0"
            Dim stepFillet As String = String.Empty
            ' Flanged and SwiftWell connections share the flange columns. The description is size
            ' / facing / material / rating, and the second column pairs the NDE inspection and
            ' full penetration yes/no values.
            If ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Or ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                Dim flngItems As New List(Of String)
                flngItems.Add(ThermowellConfiguration.Flange.SizeString)
                flngItems.Add(ThermowellConfiguration.Flange.FacingStringShort)
                flngItems.Add(ThermowellConfiguration.Flange.Material.Name)
                flngItems.Add(FlangeProperties.GetRatingString(ThermowellConfiguration.Flange.Rating))
                FlangeInfoString = TextUtil.JoinFromListOfString(flngItems, " / ")

                FlangeLDPAndFullPenString = $"{ThermowellConfiguration.Flange.NDEWeldInspectionYesNo} / {ThermowellConfiguration.Flange.FullPenetrationWeldYesNo}"
                flangeRf = ThermowellConfiguration.RootFillet
            ElseIf ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Capped Or ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In Then
                Dim saniItems As New List(Of String)
                saniItems.Add(SanitaryWellProperties.GetPolishShortString(ThermowellConfiguration.SanitaryWell.Polish))
                saniItems.Add(ThermowellConfiguration.ShankResponseString)
                saniItems.Add(ThermowellConfiguration.SanitaryWell.CapStyleString)
                saniItems.Add(ThermowellConfiguration.SanitaryWell.CapSizeString)
                SanitaryInfoString = TextUtil.JoinFromListOfString(saniItems, " / ")

            End If

            If ThermowellConfiguration.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                stepFillet = ThermowellConfiguration.StepFillet
            End If

            rtn.Add(cONNECTION)
            rtn.Add(InternalPortConnectionTypeString)
            rtn.Add(ThermowellConfiguration.ShankStyleString)
            rtn.Add(ThermowellConfiguration.ThermowellMaterial.Name)

            ' Material properties follow the process unit standard. Metric uses the Second value
            ' of each pair, and imperial uses First.
            If p.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                rtn.Add(Math.Round(MaterialDensity.Second, 2))
                rtn.Add("kg/m^3")
                ' The modulus is written in compact scientific notation. For example, 29000000
                ' formats as "2.9e+7" and 28300000 as "2.83e+7".
                rtn.Add(CDbl(WakeFrequencyWorkSheetProfile.Modulus.Second).ToString("0.###e+0"))
                rtn.Add("MPa")
                rtn.Add(Math.Round(WakeFrequencyWorkSheetProfile.MaxAllowableStress.Second, 2))
                rtn.Add("MPa")
                rtn.Add(Math.Round(WakeFrequencyWorkSheetProfile.FatigueLimit.Second, 2))
                rtn.Add("MPa")

            Else
                ' The imperial density is divided by 1728 and labelled lb/in^3, rounded to three
                ' places. For example, 500 gives 0.289.
                rtn.Add(Math.Round(MaterialDensity.First / 1728.0#, 3))
                rtn.Add("lb/in^3")
                rtn.Add(CDbl(WakeFrequencyWorkSheetProfile.Modulus.First).ToString("0.###e+0"))
                rtn.Add("psi")
                rtn.Add(Math.Round(CDbl(WakeFrequencyWorkSheetProfile.MaxAllowableStress.First), 2))
                rtn.Add("psi")
                rtn.Add(Math.Round(CDbl(WakeFrequencyWorkSheetProfile.FatigueLimit.First), 2))
                rtn.Add("psi")

            End If

            ' Two constant "None" columns, then geometry values that are always labelled in
            ' inches, whatever the unit standard.
            rtn.Add("None")
            rtn.Add("None")
            rtn.Add(ThermowellConfiguration.InsertionDepth)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.StepLength)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.LagExtension)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.OverallLength)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.BoreSize)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.TipThickness)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.TipDiameter)
            rtn.Add("in")
            rtn.Add(ThermowellConfiguration.RootDiameter)
            rtn.Add("in")


            rtn.Add(ThermowellConfiguration.ShieldedLength)
            rtn.Add("in")
            rtn.Add(flangeRf)
            rtn.Add("in")
            rtn.Add(stepFillet)
            rtn.Add("in")
            ' This column restates the step fillet with its unit, or "N/A" when it is empty. For
            ' example, "0.125" gives "0.125 in".
            rtn.Add(If(String.IsNullOrEmpty(stepFillet), "N/A", stepFillet & " in"))
            rtn.Add(String.Empty)
            ' Chr(181) is the micro sign in this fixed surface-finish text. It follows one
            ' deliberately empty column.
            rtn.Add($"0.81 {Chr(181)}m (32 {Chr(181)}in) Ra or better")

            rtn.Add(Tagging)


            ' Each section is written as a fixed label column followed by its value, so the
            ' descriptions travel with the data.
            rtn.Add("Flange: Size / Facing / Material / Rating")
            rtn.Add(FlangeInfoString)
            rtn.Add("Flange: LDP Exam / Full Penetration Weld")
            rtn.Add(FlangeLDPAndFullPenString)

            rtn.Add("Sanitary: Polish / Shank Resp / Cap Style / Size")
            rtn.Add(SanitaryInfoString)


            'Velocity section
            Dim velocityVortexStressRatingUnits As String = "psi"
            ' Stress units switch to MPa for metric, while frequency is always Hz. The five rating
            ' entries are found by exact key match, and any key not matched stays Nothing and
            ' gives empty columns.
            Dim velocityLANDAVELStressRatingUnits As String = "psig"
            Dim velocityVortexShearStressRatingUnits As String = "psi"
            Dim velocityLANDAVELFrequencyUnits As String = "Hz"
            Dim vortexPinP3AtRoot As ThermowellRatingProfileElement = Nothing
            Dim vortexPinP2AtRoot As ThermowellRatingProfileElement = Nothing
            Dim vortexPinP4AtRoot As ThermowellRatingProfileElement = Nothing
            Dim vortexFrequencyWakeInline As ThermowellRatingProfileElement = Nothing
            Dim landavelPinP3AtRoot As ThermowellRatingProfileElement = Nothing
            ' One status variable is reused by every rating block; each block sets it just before
            ' writing it.
            Dim status As ThermowellRatingProfileElement.StatusTypes
            If p.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                velocityLANDAVELStressRatingUnits = "MPa"
                velocityVortexStressRatingUnits = "MPa"
                velocityVortexShearStressRatingUnits = "MPa"
            End If

            ' Keys other than the five literals below are ignored. The key text must match
            ' exactly, including case and hyphens.
            For Each e As KeyValuePair(Of String, ThermowellRatingProfileElement) In ThermowellRatingProfile.ProfileElements
                If e.Key = "Oscillating Stress" Then
                    vortexPinP3AtRoot = e.Value
                End If
                If e.Key = "Steady-State Stress" Then
                    vortexPinP2AtRoot = e.Value
                End If
                If e.Key = "Pressure" Then
                    vortexPinP4AtRoot = e.Value
                End If
                If e.Key = "Frequency" Then
                    vortexFrequencyWakeInline = e.Value
                End If
                If e.Key = "Dimensional Limit" Then
                    landavelPinP3AtRoot = e.Value
                End If
            Next
            If vortexPinP3AtRoot IsNot Nothing Then
                ' When the status cannot be determined, the first column carries the entry's notes
                ' joined by "; " in place of the value, as the line applies no quoting. The limit
                ' and status columns read "N/A".
                If vortexPinP3AtRoot.StatusCanBeDetermined Then
                    ' Values and limits are rounded to two places with Math.Round's default
                    ' midpoint rule (to even). For example, 12345.678 becomes 12345.68.
                    rtn.Add(Math.Round(vortexPinP3AtRoot.Value, 2))
                    rtn.Add(Math.Round(vortexPinP3AtRoot.Limit, 2))
                    rtn.Add(velocityVortexStressRatingUnits)
                    status = vortexPinP3AtRoot.Status
                    rtn.Add(status.ToString)
                Else
                    rtn.Add(TextUtil.JoinFromListOfString(vortexPinP3AtRoot.Notes, "; "))
                    rtn.Add("N/A")
                    rtn.Add(velocityVortexStressRatingUnits)
                    rtn.Add("N/A")
                End If

            Else
                ' Four empty fields keep the width of the value, limit, unit and status columns
                ' when the entry is absent.
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
            End If
            If vortexPinP2AtRoot IsNot Nothing Then
                If vortexPinP2AtRoot.StatusCanBeDetermined Then
                    rtn.Add(Math.Round(vortexPinP2AtRoot.Value, 2))
                    rtn.Add(Math.Round(vortexPinP2AtRoot.Limit, 2))
                    rtn.Add(velocityVortexShearStressRatingUnits)
                    status = vortexPinP2AtRoot.Status
                    rtn.Add(status.ToString)
                Else
                    rtn.Add(TextUtil.JoinFromListOfString(vortexPinP2AtRoot.Notes, "; "))
                    rtn.Add("N/A")
                    rtn.Add(velocityVortexShearStressRatingUnits)
                    rtn.Add("N/A")
                End If

            Else
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
            End If
            ' For the pressure and frequency entries, value and limit are written only for the two
            ' value-comparison profile types. Other types still write a status but show "N/A" for
            ' value and limit.
            If vortexPinP4AtRoot IsNot Nothing Then
                If vortexPinP4AtRoot.StatusCanBeDetermined Then
                    Dim value As String = "N/A"
                    Dim limit As String = "N/A"
                    If vortexPinP4AtRoot.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparison Or vortexPinP4AtRoot.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual Then
                        value = Math.Round(vortexPinP4AtRoot.Value, 2)
                        limit = Math.Round(vortexPinP4AtRoot.Limit, 2)
                    End If
                    rtn.Add(value)
                    rtn.Add(limit)
                    rtn.Add(velocityLANDAVELStressRatingUnits)
                    status = vortexPinP4AtRoot.Status
                    rtn.Add(status.ToString)
                Else
                    rtn.Add(TextUtil.JoinFromListOfString(vortexPinP4AtRoot.Notes, "; "))
                    rtn.Add("N/A")
                    rtn.Add(velocityLANDAVELStressRatingUnits)
                    rtn.Add("N/A")
                End If

            Else
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
            End If
            If vortexFrequencyWakeInline IsNot Nothing Then
                If vortexFrequencyWakeInline.StatusCanBeDetermined Then
                    Dim value As String = "N/A"
                    Dim limit As String = "N/A"
                    If vortexFrequencyWakeInline.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparison Or vortexFrequencyWakeInline.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual Then
                        value = Math.Round(vortexFrequencyWakeInline.Value, 2)
                        limit = Math.Round(vortexFrequencyWakeInline.Limit, 2)
                    End If
                    rtn.Add(value)
                    rtn.Add(limit)
                    rtn.Add(velocityLANDAVELFrequencyUnits)
                    status = vortexFrequencyWakeInline.Status
                    rtn.Add(status.ToString)
                Else
                    rtn.Add(TextUtil.JoinFromListOfString(vortexFrequencyWakeInline.Notes, "; "))
                    rtn.Add("N/A")
                    rtn.Add(velocityLANDAVELFrequencyUnits)
                    rtn.Add("N/A")
                End If
            Else
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
            End If
            ' The dimensional limit block writes only two columns, value and status. Its value is
            ' not rounded, and it has no limit or unit column.
            If landavelPinP3AtRoot IsNot Nothing Then
                If landavelPinP3AtRoot.StatusCanBeDetermined Then
                    Dim value As String = "N/A"
                    If landavelPinP3AtRoot.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparison Or landavelPinP3AtRoot.ProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual Then
                        value = landavelPinP3AtRoot.Value
                    End If
                    rtn.Add(value)
                    status = landavelPinP3AtRoot.Status
                    rtn.Add(status.ToString)
                Else
                    rtn.Add(TextUtil.JoinFromListOfString(landavelPinP3AtRoot.Notes, "; "))
                    rtn.Add("N/A")
                End If

            Else
                rtn.Add(String.Empty)
                rtn.Add(String.Empty)
            End If

            Dim storedTheoreticalMaxUnsupportedLengthThermowell As String = String.Empty
            Dim theoreticalMaxUnsupportedLengthThermowellUnits As String = "in."
            ' The maximum unsupported length starts from the stored imperial value. For socket
            ' weld connections, the unsupported length beyond the insertion depth is subtracted.
            ' For example, 10 − (6 − 4) = 8.
            Dim maxusl As Double = StoredTheoreticalMaxUnsupportedLength.First
            If ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Socket_Weld Then
                maxusl = maxusl - (ThermowellConfiguration.UnsupportedLength - ThermowellConfiguration.InsertionDepth)
            End If
            ' Results of zero or below leave the value column empty, while the "in." unit column
            ' is still written.
            If maxusl > 0.0# Then
                storedTheoreticalMaxUnsupportedLengthThermowell = Math.Round(maxusl, 3)
            End If
            rtn.Add(storedTheoreticalMaxUnsupportedLengthThermowell)
            rtn.Add(theoreticalMaxUnsupportedLengthThermowellUnits)


            ' Two fixed supplier columns precede the part numbers.
            rtn.Add("LANDAVEL Southeast (No Substitutes)")
            rtn.Add("LANDAVEL Southeast")

            ' The sensor part numbers are read even when no sensor was matched. Commas are
            ' replaced with spaces as in the tag fields.
            rtn.Add(TextUtil.Replace(sens.LANDAVELPartNumber, ",", " "))
            rtn.Add(TextUtil.Replace(ThermowellConfiguration.LANDAVELPartNumber, ",", " "))
            rtn.Add("LANDAVEL Spare Part Number")
            rtn.Add(TextUtil.Replace(sens.LANDAVELSparePartNumber, ",", " "))
            rtn.Add(TextUtil.BooleanToYesNo(ThermowellConfiguration.IncludePlugAndChain))

            ' The join adds no quoting or escaping, so each earlier replacement of commas and
            ' quotes is what keeps the field count intact.
            Dim Result As String = TextUtil.JoinFromListOfString(rtn, ",")

            Return Result

        End Function
#End Region

    End Class
End Namespace
