' Converts a stored thermowell design configuration, and the probe configuration matched to it,
' into an Assembly made of a Thermowell item and, optionally, a StandardSensor item. GetAssembly
' by id loads the configuration from CommonDB and passes it to the configuration overload. That
' overload fills the thermowell field by field. For well-plus-sensor assemblies it then calls
' GetSensor with the matching probe configuration, the process configuration and the well's tag
' numbers. GetSensor sets the type-specific sensor data, then the attaching device, lead wire,
' cold-end head and sensor tags. Most enum values cross between the two models by member name
' through ParseEnum, and Select Case values with no matching case leave the target as it was.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities
Imports Shenker.Library.Utilities.TextUtil

Namespace Core.Engineering
    ''' <summary>
    ''' The class is MustInherit and has only Shared members, so it is never instantiated and is
    ''' called through the type name.
    ''' </summary>
    Public MustInherit Class AssemblyConverter

	 ''' <summary>
	 ''' Opens a new CommonDB for each call, reads the design configuration with the given id, and
	 ''' delegates to the overload that takes the configuration. What happens for an unknown id
	 ''' depends on that lookup.
	 ''' </summary>
	 Public Shared Function GetAssembly(ByVal configurationId As String) As Assembly
		Dim db As New CommonDB
		Dim tc As ThermowellDesignConfiguration = db.GetThermowellDesignConfiguration(configurationId)
		Return GetAssembly(tc)
	 End Function

	 ''' <summary>
	 ''' Builds the assembly in a fixed order: assembly type first, then the thermowell item if its
	 ''' type is usable, then the sensor item, then the display units. The sensor step reads the tag
	 ''' numbers gathered for the well, so the well must be filled first.
	 ''' </summary>
	 Public Shared Function GetAssembly(ByVal twConfig As ThermowellDesignConfiguration) As Assembly
		Dim a As Assembly = New Assembly
		' The assembly becomes WELL_SENSOR only when a matching sensor configuration is specified
		' and its part number is determinable; in every other case it is WELL. With `And` rather
		' than `AndAlso`, both sides are evaluated even when the first is False.
		If twConfig.HasMatchingSensorConfigurationSpecified And twConfig.MatchingSensorConfiguration.PartNumberDeterminable Then a.AssemblyType = Assembly.AssemblyTypes.WELL_SENSOR Else a.AssemblyType = Assembly.AssemblyTypes.WELL
		' The thermowell type is carried across by the text of the process-connection type, so the
		' two enums must share member names. The third argument is the member supplied for text
		' that does not parse.
		Dim tw As New Thermowell With {
				.ThermowellType = ParseEnum(GetType(Thermowell.ThermowellTypes), twConfig.ProcessConnection.Type.ToString(), Thermowell.ThermowellTypes.Unknown)}
		' An enum in an If is converted to Boolean, so this block runs only when the parsed type's
		' numeric value is nonzero. When it is skipped, no well item is added, but tw still exists
		' and is used for tag numbers below.
		If tw.ThermowellType Then
		  ' Only the connection-specific sub-object that matches the connection type is filled.
		  ' The others keep whatever the Thermowell constructor gives them.
		  Select Case twConfig.ProcessConnection.Type
			 Case ProcessConnection.ProcessConnectionTypes.Threaded
				' Thread type falls back to NPT if the configuration's name has no counterpart;
				' the fitting fields are copied as they are.
				tw.Thread.ThreadType = ParseEnum(GetType(Assemblies.Thermowells.ThreadProperties.ThreadTypes), twConfig.Thread.ThreadType.ToString(), Assemblies.Thermowells.ThreadProperties.ThreadTypes.NPT)
				tw.Thread.IncludeFitting = twConfig.Thread.IncludeFitting
				tw.Thread.ThreadLength = twConfig.Thread.ThreadLength
				tw.Thread.FittingLength = twConfig.Thread.FittingLength
				tw.Thread.FittingDiameter = twConfig.Thread.FittingDiameter
				tw.Thread.FittingMaterial = twConfig.Thread.FittingMaterial
			 Case ProcessConnection.ProcessConnectionTypes.Flanged
				' Size and rating are taken from the configuration's ...Value properties, not from
				' its option objects. Facing is parsed by name with Other as the fallback.
				tw.Flange.Size = twConfig.Flange.SizeValue
				tw.Flange.Facing = ParseEnum(GetType(Assemblies.Thermowells.FlangeProperties.FlangeFacing), twConfig.Flange.Facing.ToString(), Assemblies.Thermowells.FlangeProperties.FlangeFacing.Other)
				tw.Flange.PressureRating = twConfig.Flange.RatingValue
				tw.Flange.Material = twConfig.Flange.Material
				tw.Flange.FullPenetrationWeld = twConfig.Flange.FullPenetrationWeld
			 Case ProcessConnection.ProcessConnectionTypes.Sanitary_Capped
				tw.Sanitary.CapSize = twConfig.SanitaryWell.CapSizeValue
				' The source cap-style name is rewritten to the target enum's spelling before
				' parsing. Without this, that style would not match and would fall to Other.
				' Polish falls back to Highpolish.
				tw.Sanitary.CapStyle = ParseEnum(GetType(SanitaryProperties.CapStyles), twConfig.SanitaryWell.CapStyle.ToString().Replace("TriClover", "TriClamp"), SanitaryProperties.CapStyles.Other)
				tw.Sanitary.Polish = ParseEnum(GetType(SanitaryProperties.PolishOptions), twConfig.SanitaryWell.Polish.ToString(), SanitaryProperties.PolishOptions.Highpolish)
			 ' Weld-in sanitary wells have no cap, so only the polish is carried across.
			 Case ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In
				tw.Sanitary.Polish = ParseEnum(GetType(SanitaryProperties.PolishOptions), twConfig.SanitaryWell.Polish.ToString(), SanitaryProperties.PolishOptions.Highpolish)
			 ' These connection types need no extra properties. The empty case keeps them from
			 ' matching anything else.
			 Case ProcessConnection.ProcessConnectionTypes.Socket_Weld, ProcessConnection.ProcessConnectionTypes.SwiftWell, ProcessConnection.ProcessConnectionTypes.Weld_In

		  End Select
		  ' The remaining dimensions and options apply to every well type. Note that StemLength
		  ' receives the configuration's UnsupportedLength.
		  tw.ShankStyle = ParseEnum(GetType(Thermowell.ShankStyles), twConfig.ShankStyle.ToString(), Thermowell.ShankStyles.Unknown)
		  tw.Material = twConfig.ThermowellMaterial
		  tw.ProcessConnectionSize = twConfig.ProcessConnection.Size
		  ' The sensor connection reuses the thread-type enum, with NPSM as the fallback rather
		  ' than the NPT used for process threads.
		  tw.SensorConnectionType = ParseEnum(GetType(Assemblies.Thermowells.ThreadProperties.ThreadTypes), twConfig.InternalConnectionType.ToString(), Assemblies.Thermowells.ThreadProperties.ThreadTypes.NPSM)
		  tw.BoreSize = twConfig.BoreSize
		  tw.StemLength = twConfig.UnsupportedLength
		  tw.LagExtension = twConfig.LagExtension
		  tw.RootDiameter = twConfig.RootDiameter
		  tw.TipDiameter = twConfig.TipDiameter
		  tw.TipThickness = twConfig.TipThickness
		  tw.StepLength = twConfig.StepLength
		  ' Only the Other and Stamped tagging options set a tag type. Any other option leaves
		  ' TagType at its default, which controls whether tag numbers are copied below.
		  Select Case twConfig.Tagging
			 Case LANDAVELAssembly.TaggingOptions.Other
				tw.TaggingProperties.TagType = AssemblyItemTaggingProperties.TagTypes.Other
				' The free-text tag type is stored only with Other, so it describes what "Other"
				' means.
				tw.TaggingProperties.OtherTagType = twConfig.TaggingOther
			 Case LANDAVELAssembly.TaggingOptions.Stamped
				tw.TaggingProperties.TagType = AssemblyItemTaggingProperties.TagTypes.Well_StampedOnWell
		  End Select
		  ' Tag numbers are copied only when TagType converts to True, meaning it has a nonzero
		  ' value. This list is what later seeds the sensor's tags.
		  If tw.TaggingProperties.TagType Then tw.TaggingProperties.TagNumbers = twConfig.TagNumberProfile.TagNumbers
		  tw.IncludePlugAndChain = twConfig.IncludePlugAndChain
		  a.Items.Add(tw)
		End If
		' The sensor gets the well's tag numbers even if the well block was skipped. In that case
		' it receives whatever list a new Thermowell holds, and GetSensor reads its Count, so that
		' list must not be Nothing.
		If a.AssemblyType = Assembly.AssemblyTypes.WELL_SENSOR Then a.Items.Add(GetSensor(twConfig.MatchingSensorConfiguration, twConfig.ProcessConfiguration, tw.TaggingProperties.TagNumbers))
		' Only Metric is applied; any other standard leaves the assembly's default dimension units
		' in place.
		If twConfig.DisplayUnitStandard = EngineeringUtil.UnitStandards.Metric Then a.DisplaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric
		Return a
	 End Function

	 ''' <summary>
	 ''' Fills a StandardSensor from a probe configuration. The probe family chooses which
	 ''' type-specific block (Bimetal, RTD or Thermocouple) is filled. The attaching device, lead
	 ''' wire, cold end and tags are set for every family, including ones handled by Case Else.
	 ''' </summary>
	 Public Shared Function GetSensor(ByVal pConfig As ProbeConfiguration, ByVal process As ProcessConfiguration, ByVal tagNumbers As List(Of String)) As StandardSensor
		Dim sensor As New StandardSensor
		Select Case pConfig.ProbeType.Family
		  Case ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal
			 sensor.SensorType = ISensor.SensorTypes.Bimetal
			 ' Brand must be set before the option lookups below, because those catalog items are
			 ' resolved per brand.
			 sensor.Bimetal.Brand = ParseEnum(GetType(BimetalProperties.Brands), pConfig.Bimetal.Brand.ToString(), BimetalProperties.Brands.LANDAVEL)
			 sensor.Bimetal.DialStyle = ParseEnum(GetType(BimetalProperties.DialStyles), pConfig.Bimetal.DialStyle.ToString(), BimetalProperties.DialStyles.AllAngle)
			 sensor.Bimetal.DialSize = pConfig.Bimetal.DialSize
			 ' Fill type is set only for silicone liquid fill; otherwise the default from
			 ' StandardSensor stays.
			 If pConfig.Bimetal(Probes.Bimetal.Options.SiliconeLiquidFilled) Then sensor.Bimetal.DialFillType = BimetalProperties.DialFillTypes.Liquid_Silicone
			 ' If both window options are flagged, safety glass wins because the acrylic branch is
			 ' only an ElseIf.
			 If pConfig.Bimetal(Probes.Bimetal.Options.SafetyGlass) Then
				sensor.Bimetal.DialWindowType = BimetalProperties.DialWindowTypes.SafetyGlass
			 ElseIf pConfig.Bimetal(Probes.Bimetal.Options.AcrylicWindow) Then
				sensor.Bimetal.DialWindowType = BimetalProperties.DialWindowTypes.Acrylic
			 End If
			 ' The dial scale is parsed from the probe's measurement-unit type, so those enum
			 ' names must line up; otherwise the result is Single_F.
			 sensor.Bimetal.DialScaleType = ParseEnum(GetType(BimetalProperties.DialScaleTypes), pConfig.Bimetal.MeasurementUnitType.ToString(), BimetalProperties.DialScaleTypes.Single_F)
			 sensor.Bimetal.TempRange = pConfig.Bimetal.TempRange
			 sensor.Bimetal.ConnectionStyle = ParseEnum(GetType(BimetalProperties.ConnectionStyles), pConfig.Bimetal.ConnectionStyle.ToString(), BimetalProperties.ConnectionStyles.None)
			 ' Stem material is 316 SS only when that option is flagged; in every other case it is
			 ' 304 SS, looked up by material name.
			 If pConfig.Bimetal(Probes.Bimetal.Options.Material_316SS) Then
				sensor.Bimetal.StemMaterial = EngineeringHelper.GetMaterialByName("316 SS")
			 Else
				sensor.Bimetal.StemMaterial = EngineeringHelper.GetMaterialByName("304 SS")
			 End If
			 sensor.Bimetal.StemLength = pConfig.Bimetal.StemLength
			 ' Stem diameter is binary: 0.375 with the Stem_375 option, otherwise 0.25.
			 If pConfig.Bimetal(Probes.Bimetal.Options.Stem_375) Then sensor.Bimetal.StemDiameter = 0.375 Else sensor.Bimetal.StemDiameter = 0.25
			 ' Each flagged option adds one catalog item to SelectedOptions. A sensor with both
			 ' flags gets two entries, in this order.
			 If pConfig.Bimetal(Probes.Bimetal.Options.IndividualCalibration) Then sensor.SelectedOptions.Add(BimetalProperties.GetOptionCatalogOptionItem(BimetalProperties.Options.IndividualCalibration, sensor.Bimetal.Brand))
			 If pConfig.Bimetal(Probes.Bimetal.Options.SiliconeFree) Then sensor.SelectedOptions.Add(BimetalProperties.GetOptionCatalogOptionItem(BimetalProperties.Options.SiliconeFree, sensor.Bimetal.Brand))
		  Case ProbeTypes.ProbeType.ProbeTypeFamilies.RTD
			 sensor.SensorType = ISensor.SensorTypes.RTD
			 ' The max-temperature pair is read by position: First is °F, Second is °C. English
			 ' processes take First and label it Fahrenheit; every other standard takes Second and
			 ' labels it Celsius.
			 sensor.EnvironmentProperties.MaxTempAtTip = If(process.UnitStandard = EngineeringUtil.UnitStandards.English, pConfig.MaxTempAtTip.First, pConfig.MaxTempAtTip.Second)
			 ' The units follow the same English-or-not test as the value above, so the number and
			 ' its unit always come from the same branch.
			 sensor.EnvironmentProperties.MaxTempAtTipUnits = If(process.UnitStandard = EngineeringUtil.UnitStandards.English, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
			 ' The tolerance choice is mapped to a fixed RTD type of the same family. For example,
			 ' _P3 maps to RTD385_100_P30. A tolerance not listed here leaves RTDType unset.
			 Select Case pConfig.RTDTolerance
				Case ProbeConfiguration.RTDToleranceOptions._P03
				    sensor.RTD.RTDType = RTDProperties.RTDTypes.RTD385_100_P03
				Case ProbeConfiguration.RTDToleranceOptions._P06
				    sensor.RTD.RTDType = RTDProperties.RTDTypes.RTD385_100_P06
				Case ProbeConfiguration.RTDToleranceOptions._P15
				    sensor.RTD.RTDType = RTDProperties.RTDTypes.RTD385_100_P15
				Case ProbeConfiguration.RTDToleranceOptions._P3
				    sensor.RTD.RTDType = RTDProperties.RTDTypes.RTD385_100_P30
			 End Select
			 sensor.RTD.ElementType = ParseEnum(GetType(ISensor.ElementTypes), pConfig.ElementType.ToString(), ISensor.ElementTypes._Single)
			 ' The target enum's name is spelled ElementContstructionTypes and has to be used as
			 ' it stands.
			 sensor.RTD.ElementConstructionType = ParseEnum(GetType(RTDProperties.ElementContstructionTypes), pConfig.RTDElementConstructionType.ToString(), RTDProperties.ElementContstructionTypes.Standard)
			 sensor.RTD.TubeDiameter = pConfig.Diameter
			 ' RTDs always get an ungrounded junction. Thermocouples below parse theirs from the
			 ' configuration instead.
			 sensor.MeasuringJunction.MeasuringJunctionType = MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded
			 sensor.RTD.TubeMaterial = pConfig.SheathMaterial
			 sensor.RTD.Length = pConfig.Length
			 ' If the wire configuration name does not match, the fallback is three-wire.
			 sensor.RTD.WireConfiguration = ParseEnum(GetType(RTDProperties.WireConfigurations), pConfig.RTDWireConfigurationType.ToString(), RTDProperties.WireConfigurations.Wire_3)
		  Case ProbeTypes.ProbeType.ProbeTypeFamilies.TC
			 sensor.SensorType = ISensor.SensorTypes.Thermocouple
			 sensor.Thermocouple.ThermocoupleType = pConfig.TCType
			 sensor.Thermocouple.LimitsOfError = ParseEnum(GetType(ThermocoupleProperties.LimitsOfErrorOptions), pConfig.TCLimitsOfErrorType.ToString(), ThermocoupleProperties.LimitsOfErrorOptions.Standard)
			 sensor.Thermocouple.ElementType = ParseEnum(GetType(ISensor.ElementTypes), pConfig.ElementType.ToString(), ISensor.ElementTypes._Single)
			 sensor.Thermocouple.OutsideDiameter = pConfig.Diameter
			 sensor.Thermocouple.SheathMaterial = pConfig.SheathMaterial
			 ' If the junction name does not match, it falls to Unknown rather than a physical
			 ' junction type.
			 sensor.MeasuringJunction.MeasuringJunctionType = ParseEnum(GetType(MeasuringJunctionProperties.MeasuringJunctionTypes), pConfig.TCMeasuringJunctionType.ToString(), MeasuringJunctionProperties.MeasuringJunctionTypes.Unknown)
			 sensor.Thermocouple.Length = pConfig.Length
		  ' For other families SensorType stays at its default, but the steps below still run.
		  Case Else
			 ' can't be done
		  End Select
		' A new attaching device always uses a double thread and takes the probe's process NPT
		' size, whatever device type follows.
		Dim ad As New AttachingDeviceProperties
		ad.ThreadType = AttachingDeviceProperties.ThreadTypes._Double
		ad.ProcessNPTSize = pConfig.ProcessNPTSize
		Select Case pConfig.AttachingDeviceType
		  Case ProbeConfiguration.AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_Brass_Brass
		  Case ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_LavaFerrule
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Lava
		  Case ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_NylonFerrule
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Nylon
		  Case ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_SSFerrule
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_SS
		  Case ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Teflon
		  ' The fixed nipple-union cases differ only in four values: device type (Std or Nipple),
		  ' nipple length (4 or 6), and material (304 SS for the SS variants, galvanized steel
		  ' otherwise). Every one uses the English PSI_150 pressure rating.
		  Case ProbeConfiguration.AttachingDeviceTypes.NippleUnion_4InSS
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 4
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("304 SS")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.NippleUnion_6InSS
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 6
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("304 SS")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_4In
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Nipple
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 4
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("Galvanized Steel")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_4InSS
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Nipple
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 4
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("304 SS")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_6In
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Nipple
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 6
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("Galvanized Steel")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.NippleUnionNipple_6InSS
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Nipple
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 6
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("304 SS")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.Spring_4InNippleUnion
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 4
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("Galvanized Steel")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  Case ProbeConfiguration.AttachingDeviceTypes.Spring_6InNippleUnion
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
			 ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
			 ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
			 ad.NippleLength = 6
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("Galvanized Steel")
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI_150")
		  ' The bayonet, oil, standard, threaded-retainer and welded cases set only the device
		  ' type. Union, nipple, length, material and rating keep their defaults.
		  Case ProbeConfiguration.AttachingDeviceTypes.Spring_Bayonet
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Bayonet
		  Case ProbeConfiguration.AttachingDeviceTypes.Spring_Oil
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Oil
		  Case ProbeConfiguration.AttachingDeviceTypes.Spring_Std
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
		  Case ProbeConfiguration.AttachingDeviceTypes.SpringLoadedThreadedRetainer
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_ThreadedRetainer
		  Case ProbeConfiguration.AttachingDeviceTypes.Welded
			 ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Welded_Std
		  ' Custom assemblies take the device type from their own sub-type. Every sub-type except
		  ' NippleOnly also sets union, nipple and the custom length. After this inner Select,
		  ' material and rating are always taken from the custom assembly, NippleOnly included.
		  Case ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion
			 Select Case pConfig.CustomNippleUnionAssembly.Type
				Case CustomNippleUnionAssembly.Types.NippleOnly
				    ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Nipple
				Case CustomNippleUnionAssembly.Types.NippleUnion
				    ' If the spring type has no matching case here, the device type stays unset
				    ' while the union and nipple fields are still filled.
				    Select Case pConfig.CustomNippleUnionAssembly.SpringAttachingDeviceType
					   Case CustomNippleUnionAssembly.SpringAttachingDeviceTypes.Dbl_Threaded_Bayonet
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Bayonet
					   Case CustomNippleUnionAssembly.SpringAttachingDeviceTypes.Dbl_Threaded_Retainer
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_ThreadedRetainer
					   Case CustomNippleUnionAssembly.SpringAttachingDeviceTypes.Std_Double_Threaded
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
				    End Select
				    ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
				    ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
				    ad.NippleLength = pConfig.CustomNippleUnionAssembly.Length
				Case CustomNippleUnionAssembly.Types.NippleUnionCompression
				    Select Case pConfig.CustomNippleUnionAssembly.CompressionFittingType
					   Case CustomNippleUnionAssembly.CompressionFittingTypes.Brass_BrassFerrule
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_Brass_Brass
					   Case CustomNippleUnionAssembly.CompressionFittingTypes.SS_LavaFerrule
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Lava
					   Case CustomNippleUnionAssembly.CompressionFittingTypes.SS_NylonFerrule
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Nylon
					   Case CustomNippleUnionAssembly.CompressionFittingTypes.SS_SSFerrule
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_SS
					   Case CustomNippleUnionAssembly.CompressionFittingTypes.SS_TeflonFerrule
						  ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Teflon
				    End Select
				    ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
				    ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
				    ad.NippleLength = pConfig.CustomNippleUnionAssembly.Length
				Case CustomNippleUnionAssembly.Types.NippleUnionNipple
				    ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Nipple
				    ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
				    ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
				    ad.NippleLength = pConfig.CustomNippleUnionAssembly.Length
				Case CustomNippleUnionAssembly.Types.NippleUnionWeld
				    ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Welded_Std
				    ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
				    ad.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
				    ad.NippleLength = pConfig.CustomNippleUnionAssembly.Length
			 End Select
			 ' The material is cast to ObjectBase so that its Name can be used as the catalog
			 ' code. A material that is not an ObjectBase would make the cast throw.
			 ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode(CType(pConfig.CustomNippleUnionAssembly.Material, Shenker.Library.ObjectBase).Name)
			 ' The rating code is built as "PSI" followed by the rating's text. For example, a
			 ' rating whose ToString gives "_150" produces "PSI_150", the same code the fixed
			 ' cases use.
			 ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(EngineeringUtil.UnitStandards.English, "PSI" & pConfig.CustomNippleUnionAssembly.PressureRating.ToString)
		End Select
		sensor.AttachingDevice = ad
		' Only one combined lead-wire, armor and transition choice is recognized: 36 units of PVC
		' lead, flexible armor and a 0.375 transition. Any other value leaves all three at their
		' defaults.
		Select Case pConfig.LeadWireArmorTransitionType
		  Case ProbeConfiguration.LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375
			 sensor.LeadWire.LeadWireType = LeadWireProperties.LeadWireTypes.PVC
			 sensor.LeadWire.Length = 36
			 sensor.Armor.ArmorType = ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_WHT
			 sensor.Transition.TransitionType = TransitionProperties.TransitionTypes.OD_3750
		End Select
		' Head is set as the cold-end type up front, so every case except BareEnds only needs to
		' choose the head itself.
		sensor.ColdEndTermination.ColdEndType = Assemblies.Sensors.ColdEndTermination.ColdEndTypes.Head
		Select Case pConfig.ColdEndTermination.Type
		  Case Probes.ColdEndTermination.Types.BareEnds
			 sensor.ColdEndTermination.ColdEndType = Assemblies.Sensors.ColdEndTermination.ColdEndTypes.BareEnds
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.None
		  Case Probes.ColdEndTermination.Types.ExpProof_316ATEX
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_316SS_ATEX
		  Case Probes.ColdEndTermination.Types.ExpProof_316Std
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_316SS
		  ' This case has no statements, so Head stays at whatever the new StandardSensor set.
		  Case Probes.ColdEndTermination.Types.ExpProof_AlumDualConduit
		  Case Probes.ColdEndTermination.Types.ExpProof_AlumIEC
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_Aluminum_IEC
		  Case Probes.ColdEndTermination.Types.ExpProof_AlumStd
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_Aluminum
		  Case Probes.ColdEndTermination.Types.ExpProof_CastIron
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_CastIron
		  Case Probes.ColdEndTermination.Types.FlipTopAlumHead
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.FlipTop_Aluminum
		  Case Probes.ColdEndTermination.Types.FlipTopAlumHead_HighDome
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.FlipTop_Aluminum_HighDome
		  Case Probes.ColdEndTermination.Types.Rosemount_3144
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_Rosemount_3144
			 ' The transmitter part number is copied even when it is empty. The brand is assigned
			 ' only when there is a part number, so an empty entry leaves a head with no branded
			 ' transmitter.
			 sensor.ColdEndTermination.Transmitter.PartNumber = pConfig.ColdEndTermination.TransmitterPartNumber
			 If String.IsNullOrEmpty(pConfig.ColdEndTermination.TransmitterPartNumber) = False Then sensor.ColdEndTermination.Transmitter.Brand = TransmitterProperties.Brands.Emerson_Rosemount
		  Case Probes.ColdEndTermination.Types.Rosemount_3144_Indicating
			 ' The indicating variants also set IsIndicating, under the same part-number rule.
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_Rosemount_3144_Indicating
			 sensor.ColdEndTermination.Transmitter.PartNumber = pConfig.ColdEndTermination.TransmitterPartNumber
			 If String.IsNullOrEmpty(pConfig.ColdEndTermination.TransmitterPartNumber) = False Then
				sensor.ColdEndTermination.Transmitter.Brand = TransmitterProperties.Brands.Emerson_Rosemount
				sensor.ColdEndTermination.Transmitter.IsIndicating = True
			 End If
		  Case Probes.ColdEndTermination.Types.Rosemount_644
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_Rosemount_644
			 sensor.ColdEndTermination.Transmitter.PartNumber = pConfig.ColdEndTermination.TransmitterPartNumber
			 If String.IsNullOrEmpty(pConfig.ColdEndTermination.TransmitterPartNumber) = False Then sensor.ColdEndTermination.Transmitter.Brand = TransmitterProperties.Brands.Emerson_Rosemount
		  Case Probes.ColdEndTermination.Types.Rosemount_644_Indicating
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ExpProof_Rosemount_644_Indicating
			 sensor.ColdEndTermination.Transmitter.PartNumber = pConfig.ColdEndTermination.TransmitterPartNumber
			 If String.IsNullOrEmpty(pConfig.ColdEndTermination.TransmitterPartNumber) = False Then
				sensor.ColdEndTermination.Transmitter.Brand = TransmitterProperties.Brands.Emerson_Rosemount
				sensor.ColdEndTermination.Transmitter.IsIndicating = True
			 End If
		  Case Probes.ColdEndTermination.Types.ScrewCoverHead_Alum
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ScrewCover_Aluminum
		  Case Probes.ColdEndTermination.Types.ScrewCoverHead_BlackPlastic
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ScrewCover_Plastic_Black
		  Case Probes.ColdEndTermination.Types.ScrewCoverHead_CastIron
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ScrewCover_CastIron
		  Case Probes.ColdEndTermination.Types.ScrewCoverHead_SS
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ScrewCover_316SS
		  Case Probes.ColdEndTermination.Types.ScrewCoverHead_WhitePlastic
			 sensor.ColdEndTermination.Head = Assemblies.Sensors.ColdEndTermination.Heads.ScrewCover_Plastic_White
		  ' Other termination types keep the default cold-end type (Head) and the default head.
		  Case Else
			 ' can't be done
		End Select
		' Sensor tags are added only when the well passed at least one tag. The list is read
		' through Count, so a Nothing list would throw here.
		If tagNumbers.Count > 0 Then
		  sensor.TaggingProperties.TagType = AssemblyItemTaggingProperties.TagTypes.Sensor_SSTag
		  Dim tns As New List(Of String)
		  For Each tn As String In tagNumbers
			 ' Combined well-and-element tags are reduced to the element part, in upper or lower
			 ' case. For example, "TE/TW-101" and "TW/TE-101" both become "TE-101". Mixed case
			 ' such as "Te/Tw" matches none of these tests.
			 If tn.Contains("TE/TW") Or tn.Contains("TW/TE") Or tn.Contains("te/tw") Or tn.Contains("tw/te") Or tn.Contains("TI/TW") Or tn.Contains("TW/TI") Or tn.Contains("ti/tw") Or tn.Contains("tw/ti") Then
				TextUtil.Replace(tn, "TE/TW", "TE")
				TextUtil.Replace(tn, "TW/TE", "TE")
				TextUtil.Replace(tn, "te/tw", "te")
				TextUtil.Replace(tn, "tw/te", "te")
				TextUtil.Replace(tn, "TI/TW", "TI")
				TextUtil.Replace(tn, "TW/TI", "TI")
				TextUtil.Replace(tn, "ti/tw", "ti")
				TextUtil.Replace(tn, "tw/ti", "ti")
			 ElseIf (tn.Contains("TW") Or tn.Contains("tw")) And Not (tn.ToLower.Contains("two") Or tn.ToLower.Contains("twi")) Then
				If sensor.SensorType = ISensor.SensorTypes.Bimetal Then
				    TextUtil.Replace(tn, "TW", "TI")
				    TextUtil.Replace(tn, "tw", "ti")
				Else
				    TextUtil.Replace(tn, "TW", "TE")
				    TextUtil.Replace(tn, "tw", "te")
				End If
			 End If
			 ' A tag is added only if the same text is not already present. Tags that end up with
			 ' the same text after rewriting are therefore stored once, in first-seen order.
			 If tns.Contains(tn) = False Then tns.Add(tn)
			 ' The same list object is reassigned on each pass, so after the loop TagNumbers holds
			 ' every distinct tag.
			 sensor.TaggingProperties.TagNumbers = tns
		  Next
		End If
		Return sensor
	 End Function
    End Class
End Namespace
