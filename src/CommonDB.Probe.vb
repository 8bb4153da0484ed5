' Fills a probe configuration object from one database row of a sensor data feed, as part of the
' partial CommonDB class. The single public method runs top to bottom: shared fields first, then
' part numbers with fallbacks, cold-end and sheath settings, then a branch on the sensor family
' that sets the probe type and its family-specific settings. Attaching device, lead wire,
' dimensions, tip temperature and note follow. Nearly every text column is trimmed and mapped to
' an enum with an explicit fallback, so blank or unrecognised values become defaults instead of
' raising errors.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering

Imports Shenker.Library.Utilities

Partial Public Class CommonDB
    Inherits Shenker.Library.ObjectBase

#Region "Data feed hydration"

    ''' <summary>
    ''' Writes into the passed configuration's existing sub-objects (ColdEndTermination, Bimetal,
    ''' CustomNippleUnionAssembly, MaxTempAtTip) rather than creating them, so these must already be
    ''' non-null on entry. Fields whose branch is skipped keep whatever values they held before the
    ''' call.
    ''' </summary>
    Public Sub HydrateMatchingSensorConfiguration(ByRef config As ProbeConfiguration, dr As DataRow)
        ' Runs first, so any value it sets on the same properties is overwritten by the
        ' assignments below.
        HydrateLANDAVELMemberChild(config, dr, "matchingsensorconfiguration")

        ' The matching-sensor part numbers take priority, and the Sensor_ columns are read only as
        ' fallbacks.
        config.LANDAVELPartNumber = Trim(DBUtil.CheckFieldForNull(dr, "matchingsensorjmspartnumber", String.Empty))
        config.LANDAVELSparePartNumber = Trim(DBUtil.CheckFieldForNull(dr, "matchingsensorjmssparepartnumber", String.Empty))

        ' The fallback is checked after trimming, so a stored value of "   " counts as empty and
        ' is replaced by Sensor_LANDAVELPartNumber.
        If String.IsNullOrEmpty(config.LANDAVELPartNumber) Then config.LANDAVELPartNumber = Trim(DBUtil.CheckFieldForNull(dr, "Sensor_LANDAVELPartNumber", String.Empty))
        If String.IsNullOrEmpty(config.LANDAVELSparePartNumber) Then config.LANDAVELSparePartNumber = Trim(DBUtil.CheckFieldForNull(dr, "Sensor_LANDAVELPartNumber_Spare", String.Empty))

        ' A null, blank or unrecognised unit standard falls back to English.
        config.DisplayUnitStandard = Helper.GetEnumValueFromName(GetType(EngineeringUtil.UnitStandards), Trim(DBUtil.CheckFieldForNull(dr, "DisplayUnitStandard", String.Empty)), EngineeringUtil.UnitStandards.English)

        config.ColdEndTermination.Type = Helper.GetEnumValueFromName(GetType(ColdEndTermination.Types), Trim(DBUtil.CheckFieldForNull(dr, "coldendtermination", String.Empty)), ColdEndTermination.Types.Unknown)
        ' A null flag becomes False, but a non-null value that CBool cannot convert raises an
        ' exception here.
        config.ColdEndTermination.BreakawayChain = CBool(DBUtil.CheckFieldForNull(dr, "breakawaychain", False))
        config.ColdEndTermination.ExUnion = CBool(DBUtil.CheckFieldForNull(dr, "exunion", False))
        config.ColdEndTermination.TransmitterPartNumber = Trim(DBUtil.CheckFieldForNull(dr, "transmitterpartnumber", String.Empty))

        ' The sheath material is looked up by name, while SheathMaterialOther keeps the raw text
        ' as a new Material object, even when that text is empty.
        config.SheathMaterial = EngineeringHelper.GetMaterialByName(Trim(DBUtil.CheckFieldForNull(dr, "sheathmaterial", String.Empty)))
        config.SheathMaterialOther = New Material(Trim(DBUtil.CheckFieldForNull(dr, "sheathmaterialother", String.Empty)))

        config.ElementType = Helper.GetEnumValueFromName(GetType(ProbeConfiguration.ElementTypes), Trim(DBUtil.CheckFieldForNull(dr, "elementtype", String.Empty)), ProbeConfiguration.ElementTypes._Single)

        ' The family decides which block below runs, and only that block sets ProbeType; Unknown
        ' or any unmatched family goes to Case Else, which leaves ProbeType and every
        ' family-specific field unchanged.
        Dim sensorType As ProbeType.ProbeTypeFamilies = Helper.GetEnumValueFromName(GetType(ProbeType.ProbeTypeFamilies), Trim(DBUtil.CheckFieldForNull(dr, "sensortype", String.Empty)), ProbeType.ProbeTypeFamilies.Unknown)
        Select Case sensorType
            Case ProbeType.ProbeTypeFamilies.Bimetal
                ' Bimetal gets a fresh BimetalType instance on each call, whereas the RTD and TC
                ' branches obtain theirs through GetTypeObject.
                config.ProbeType = New ProbeTypes.BimetalType()

                Dim bmBrand = Trim(DBUtil.CheckFieldForNull(dr, "Bimetal_Brand", String.Empty))
                ' An unrecognised brand becomes Other, and the next line keeps the raw text. For
                ' example, "XYZ" gives Brand = Other and BrandOther = "XYZ". An empty column also
                ' gives Other, with BrandOther set to "".
                config.Bimetal.Brand = Helper.GetEnumValueFromName(GetType(Probes.Bimetal.Brands), bmBrand, Probes.Bimetal.Brands.Other)
                If config.Bimetal.Brand = Probes.Bimetal.Brands.Other Then config.Bimetal.BrandOther = bmBrand
                config.Bimetal.DialStyle = Helper.GetEnumValueFromName(GetType(Probes.Bimetal.DialStyles), Trim(DBUtil.CheckFieldForNull(dr, "Bimetal_DialStyle", String.Empty)), Probes.Bimetal.DialStyles.AllAngle)
                ' A null dial size defaults to 5, and a null stem length defaults to 0.
                config.Bimetal.DialSize = DBUtil.CheckFieldForNull(dr, "Bimetal_DialSize", 5)
                config.Bimetal.ConnectionStyle = Helper.GetEnumValueFromName(GetType(Probes.Bimetal.ConnectionStyles), Trim(DBUtil.CheckFieldForNull(dr, "Bimetal_ConnectionStyle", String.Empty)), Probes.Bimetal.ConnectionStyles.Unknown)
                config.Bimetal.StemLength = DBUtil.CheckFieldForNull(dr, "Bimetal_StemLength", 0)

                ' Options are stored as one pipe-separated string. For "A|Bad", each token is
                ' parsed on its own and "Bad" is dropped.
                Dim bimetalOptions = TextUtil.SplitIntoListOfString(Trim(DBUtil.CheckFieldForNull(dr, "Bimetal_Options", String.Empty)), "|")
                For Each s In bimetalOptions
                    ' Tokens that fail to parse come back as Unknown and are skipped by the next
                    ' line, so Unknown is never added to the list.
                    Dim eo As Probes.Bimetal.Options = TextUtil.ParseEnum(GetType(Probes.Bimetal.Options), s, Probes.Bimetal.Options.Unknown)
                    If eo = Probes.Bimetal.Options.Unknown Then Continue For

                    ' Options are appended to SelectedOptions without clearing it first, so
                    ' entries already in the list remain.
                    config.Bimetal.SelectedOptions.Add(eo)
                Next

                config.Bimetal.MeasurementUnitType = Helper.GetEnumValueFromName(GetType(Probes.Bimetal.MeasurementUnitTypes), Trim(DBUtil.CheckFieldForNull(dr, "Bimetal_MeasurementUnit", String.Empty)), Probes.Bimetal.MeasurementUnitTypes.Single_F)
                config.Bimetal.TempRange = Trim(DBUtil.CheckFieldForNull(dr, "Bimetal_TempRange", String.Empty))

            Case ProbeType.ProbeTypeFamilies.RTD
                ' Every RTD row is given the RTD385 type object, because no RTD subtype column is
                ' read.
                config.ProbeType = ProbeTypes.RTDType.GetTypeObject(ProbeTypes.RTDType.Types.RTD385)
                config.RTDTolerance = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.RTDToleranceOptions), Trim(DBUtil.CheckFieldForNull(dr, "rtdtolerance", String.Empty)), ProbeConfiguration.RTDToleranceOptions.Unknown), ProbeConfiguration.RTDToleranceOptions)
                config.RTDElementConstructionType = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.RTDElementConstructionTypes), Trim(DBUtil.CheckFieldForNull(dr, "rtdelementconstruction", String.Empty)), ProbeConfiguration.RTDElementConstructionTypes.Standard), ProbeConfiguration.RTDElementConstructionTypes)
                config.RTDWireConfigurationType = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.RTDWireConfigurationTypes), Trim(DBUtil.CheckFieldForNull(dr, "rtdwireconfiguration", String.Empty)), ProbeConfiguration.RTDWireConfigurationTypes.Unknown), ProbeConfiguration.RTDWireConfigurationTypes)

            Case ProbeType.ProbeTypeFamilies.TC
                ' The thermocouple subtype comes from the tctype column and falls back to
                ' TCType.Types.Unknown when the column is blank or unrecognised.
                config.ProbeType = ProbeTypes.TCType.GetTypeObject(CType(Helper.GetEnumValueFromName(GetType(ProbeTypes.TCType.Types), Trim(DBUtil.CheckFieldForNull(dr, "tctype", String.Empty)), ProbeTypes.TCType.Types.Unknown), ProbeTypes.TCType.Types))
                config.TCLimitsOfErrorType = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.TCLimitsOfErrorTypes), Trim(DBUtil.CheckFieldForNull(dr, "tclimitsoferror", String.Empty)), ProbeConfiguration.TCLimitsOfErrorTypes.Standard), ProbeConfiguration.TCLimitsOfErrorTypes)
                config.TCMeasuringJunctionType = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.TCMeasuringJunctionTypes), Trim(DBUtil.CheckFieldForNull(dr, "tcmeasuringjunction", String.Empty)), ProbeConfiguration.TCMeasuringJunctionTypes.Ungrounded), ProbeConfiguration.TCMeasuringJunctionTypes)

            Case Else
                'Do nothing
        End Select

        config.AttachingDeviceType = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.AttachingDeviceTypes), Trim(DBUtil.CheckFieldForNull(dr, "attachingdevice", String.Empty)), ProbeConfiguration.AttachingDeviceTypes.Unknown), ProbeConfiguration.AttachingDeviceTypes)

        ' The custom assembly columns are read only for the CustomNippleUnion device. For any
        ' other device, CustomNippleUnionAssembly keeps its prior values.
        If config.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion Then
            Dim customAssemblyDesign = Trim(DBUtil.CheckFieldForNull(dr, "customassemblydesign", String.Empty))

            If customAssemblyDesign = "NippleUnion" Then customAssemblyDesign = CustomNippleUnionAssembly.Types.NippleUnion.ToString

            config.CustomNippleUnionAssembly.Type = CType(Helper.GetEnumValueFromName(GetType(CustomNippleUnionAssembly.Types), customAssemblyDesign, CustomNippleUnionAssembly.Types.Unknown), CustomNippleUnionAssembly.Types)
            ' A null assembly length defaults to 0, and the material text is wrapped in a new
            ' Material even when empty.
            config.CustomNippleUnionAssembly.Length = DBUtil.CheckFieldForNull(dr, "customassemblylength", 0)
            config.CustomNippleUnionAssembly.Material = New Material(Trim(DBUtil.CheckFieldForNull(dr, "customassemblymaterial", String.Empty)))
            config.CustomNippleUnionAssembly.PressureRating = CType(Helper.GetEnumValueFromName(GetType(CustomNippleUnionAssembly.PressureRatingOptions), Trim(DBUtil.CheckFieldForNull(dr, "customassemblypressurerating", String.Empty)), CustomNippleUnionAssembly.PressureRatingOptions.Unknown), CustomNippleUnionAssembly.PressureRatingOptions)
            config.CustomNippleUnionAssembly.SpringAttachingDeviceType = CType(Helper.GetEnumValueFromName(GetType(CustomNippleUnionAssembly.SpringAttachingDeviceTypes), Trim(DBUtil.CheckFieldForNull(dr, "CustomAssemblySpringAttachingDevice", String.Empty)), CustomNippleUnionAssembly.SpringAttachingDeviceTypes.Unknown), CustomNippleUnionAssembly.SpringAttachingDeviceTypes)
            config.CustomNippleUnionAssembly.CompressionFittingType = CType(Helper.GetEnumValueFromName(GetType(CustomNippleUnionAssembly.CompressionFittingTypes), Trim(DBUtil.CheckFieldForNull(dr, "CustomAssemblyCompressionFitting", String.Empty)), CustomNippleUnionAssembly.CompressionFittingTypes.Unknown), CustomNippleUnionAssembly.CompressionFittingTypes)
        End If

        ' A missing or unrecognised lead-wire value means None rather than Unknown.
        config.LeadWireArmorTransitionType = CType(Helper.GetEnumValueFromName(GetType(ProbeConfiguration.LeadWireArmorTransitionTypes), Trim(DBUtil.CheckFieldForNull(dr, "leadwire", String.Empty)), ProbeConfiguration.LeadWireArmorTransitionTypes.None), ProbeConfiguration.LeadWireArmorTransitionTypes)

        ' A null diameter or length defaults to 0, so callers cannot tell a missing dimension from
        ' a zero one.
        config.Diameter = DBUtil.CheckFieldForNull(dr, "sheathDiameter", 0)
        config.Length = DBUtil.CheckFieldForNull(dr, "sensorLength", 0)

        ' The feed stores the tip temperature in Celsius. When the column is null, Double.MaxValue
        ' is used and is passed through the same conversion.
        Dim mtatC As Double = DBUtil.CheckFieldForNull(dr, "MaxTempAtTipC", Double.MaxValue)
        ' First holds the Fahrenheit form and Second holds the original Celsius value, so 100 °C
        ' gives First = 212 and Second = 100.
        config.MaxTempAtTip.First = EngineeringUtil.ConvertTemp(mtatC, EngineeringUtil.TemperatureUnits.DegC, EngineeringUtil.TemperatureUnits.DegF)
        config.MaxTempAtTip.Second = mtatC

        ' The note is decoded first and trimmed afterwards, so any whitespace produced by decoding
        ' is removed as well.
        config.Note = Trim(DBUtil.Decode(DBUtil.CheckFieldForNull(dr, "SensorNote", String.Empty)))
    End Sub

#End Region

End Class
