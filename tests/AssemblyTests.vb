' Sensor, thermowell and protection-tube assemblies: part numbers, pick lists, JSON, the old probe
' form, the old-to-new converter, thermocouple curves and tagging. Materials are built in code
' (names that are not in the material list), so no result depends on the database.
Imports System.Globalization
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports ProbeConfiguration = LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeConfiguration
Imports EU = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports OldWells = LANDAVEL.Apps.Common.Core.Engineering.Thermowells

''' <summary>
''' Each helper call builds a new object, so a test can change what it gets back without touching
''' any other test. The assertions pin exact part numbers, option strings and descriptions, so any
''' change in symbol or text formatting fails here.
''' </summary>
Public Class AssemblyTests

    ''' <summary>
    ''' Sets the catalog symbol directly instead of looking the material up. A Material built by
    ''' name alone, such as Test Alloy, has no symbol, so its part numbers show X and name the
    ''' material in the suffix.
    ''' </summary>
    Private Shared Function Mat(name As String, symbol As String) As Material
        Return New Material(name) With {.LANDAVELCatalogSymbol = symbol}
    End Function

    ' Type K, single element, special limits, 1/4" x 12", grounded, brass compression fitting,
    ' 1/2" NPT, 36" Teflon lead wire, general-purpose aluminium head.
    Private Shared Function Thermocouple(sheath As Material) As StandardSensor
        ' Every sensor test that calls this changes single fields from this configuration, so each
        ' expected string in those tests traces back to these settings.
        Dim s As New StandardSensor()
        s.SensorType = ISensor.SensorTypes.Thermocouple
        With s.Thermocouple
            .ThermocoupleType = TCType.Types.K
            .ElementType = ISensor.ElementTypes._Single
            .LimitsOfError = ThermocoupleProperties.LimitsOfErrorOptions.Special
            .OutsideDiameter = 0.25
            .Length = 12
            .SheathMaterial = sheath
        End With
        s.MeasuringJunction.MeasuringJunctionType = MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded
        s.AttachingDevice.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_Brass_Brass
        s.AttachingDevice.ThreadType = AttachingDeviceProperties.ThreadTypes._Double
        s.AttachingDevice.ProcessNPTSize = 0.5
        s.LeadWire.LeadWireType = LeadWireProperties.LeadWireTypes.Teflon
        s.LeadWire.Length = 36
        s.ColdEndTermination.ColdEndType = ColdEndTermination.ColdEndTypes.Head
        s.ColdEndTermination.Head = ColdEndTermination.Heads.FlipTop_Aluminum
        Return s
    End Function

    ''' <summary>
    ''' From this well the tests expect 52TT2NCZK. The tagging and JSON tests build on that value,
    ''' and the size-symbol test changes only BoreSize, to 0.385.
    ''' </summary>
    Private Shared Function ThreadedWell() As Thermowell
        Return New Thermowell With {.ThermowellType = Thermowell.ThermowellTypes.Threaded, .ProcessConnectionSize = 0.75,
            .ShankStyle = Thermowell.ShankStyles.Tapered, .BoreSize = 0.26, .StemLength = 4.5,
            .Material = Mat("316 SS", "K"), .SensorConnectionType = ThreadProperties.ThreadTypes.NPT}
    End Function

    ''' <summary>
    ''' Uses the older ProbeConfiguration form. The sheath material has no catalog symbol, and no
    ''' process NPT size is set, so the options string later reports the standard P.
    ''' </summary>
    Private Shared Function OldThermocouple() As ProbeConfiguration
        Dim p As New ProbeConfiguration()
        p.ProbeType = TCType.GetTypeObject(TCType.Types.K)
        p.TCLimitsOfErrorType = ProbeConfiguration.TCLimitsOfErrorTypes.Special
        p.TCMeasuringJunctionType = ProbeConfiguration.TCMeasuringJunctionTypes.Grounded
        p.SheathMaterial = New Material("Test Alloy")
        p.AttachingDeviceType = ProbeConfiguration.AttachingDeviceTypes.Spring_Std
        p.ColdEndTermination.Type = Probes.ColdEndTermination.Types.FlipTopAlumHead
        p.Diameter = 0.25
        p.Length = 12
        Return p
    End Function

    <Fact>
    Public Sub Thermocouple_GivesPartNumberCatalogInfoOptionsAndDescription()
        Dim s = Thermocouple(Mat("316 SS", "K"))
        ' The head's standard terminal block adds no "OG" item.
        Assert.Equal("1K3BKG12""L2P336""ZZL", s.LANDAVELPartNumber)
        ' A stainless indicating head maps to the stainless explosion-proof head.
        Assert.Equal(ColdEndTermination.Heads.ExpProof_316SS,
                     ColdEndTermination.GetAssociatedNonIndicatingHead(ColdEndTermination.Heads.ExpProof_316SS_Indicating, ColdEndTermination.Heads.ExpProof_Aluminum))
        ' The section and product codes are joined with slashes so that one assertion checks all
        ' three values together.
        Dim info = s.GetCatalogInfo()
        Assert.Equal("SC/1/Thermocouple", info.SectionCode & "/" & info.ProductCode & "/" & info.ProductDescription)
        ' Option 14 is empty because no tag is set. The tagging test shows that it becomes 1 once
        ' a stainless tag number is added.
        Assert.Equal("Option_1=1|Option_2=K|Option_3=3|Option_4=B|Option_5=K|Option_6=G|Option_7=12""|Option_8=L2|Option_9=P|Option_10=3[36""]|Option_11=Z|Option_12=Z|Option_13=L|Option_14=",
                     s.GetCatalogOptionsDelimitedString("|", True))
        Assert.Equal("Type K Thermocouple; Single Element, Special Limits of Error; OD=1/4"", L=12""; " &
                     "Fitting[Double Threaded Brass Compression Fitting w/ Brass Ferrule, 1/2"" NPTM]; Lead Wire[36"" (36"") LW, Teflon Coated]; " &
                     "Cold-End[Head: General Purpose, Aluminum, Hinged Cover, NEMA 4, 1/2"" x 1/2"" Conduit Conn.]", s.Description(New DisplaySettings))
    End Sub

    <Fact>
    Public Sub OtherSensorTypes_GiveTheirPartNumbersAndDescriptions()
        Dim rtd As New StandardSensor()
        rtd.SensorType = ISensor.SensorTypes.RTD
        With rtd.RTD
            .RTDType = RTDProperties.RTDTypes.RTD385_100_P15
            .ElementType = ISensor.ElementTypes._Single
            .TubeDiameter = 0.25
            .Length = 6
            .TubeMaterial = Mat("316 SS", "K")
            .WireConfiguration = RTDProperties.WireConfigurations.Wire_3
        End With
        rtd.MeasuringJunction.MeasuringJunctionType = MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded
        rtd.Armor.ArmorType = ArmorProperties.ArmorTypes.FlexArmor_SS_1875
        Assert.Equal("SC/3", rtd.GetCatalogInfo().SectionCode & "/" & rtd.GetCatalogInfo().ProductCode)
        ' No maximum tip temperature is set, so the part number ends with an X suffix saying it is
        ' unspecified.
        Assert.Equal("3ESBNK6""XZZZAYZA; X: MaxTempAtTip=Unspecified", rtd.LANDAVELPartNumber)
        ' An Other tip construction carries its description.
        rtd.MeasuringJunction.MeasuringJunctionType = MeasuringJunctionProperties.MeasuringJunctionTypes.Other
        rtd.MeasuringJunction.MeasuringJunctionDescription = "Spring tip"
        Assert.Contains("Tip Constr.=Spring tip", rtd.LANDAVELPartNumber)
        ' Restores the Ungrounded junction and an empty description, so the description and
        ' sanitary assertions below see the same RTD as the first part-number check.
        rtd.MeasuringJunction.MeasuringJunctionType = MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded : rtd.MeasuringJunction.MeasuringJunctionDescription = String.Empty
        ' Even with metric environment units the expected text keeps the sizes in inches
        ' (OD=1/4"), so the unit standard does not change these dimensions.
        Dim metric As New DisplaySettings With {.EnvironmentUnits = EU.UnitStandards.Metric}
        Assert.Equal("RTD; 100 Ω, α=0.00385, ±0.15°C Accuracy at 0°C; Single Element, Standard Construction; OD=1/4"", L=6""; Armor[0.188"" ID SS Flex Armor]; Cold-End[Bare Ends]",
                     rtd.Description(metric))

        Dim btc As New StandardSensor()
        btc.SensorType = ISensor.SensorTypes.BeadedThermocouple
        btc.BeadedThermocouple.ThermocoupleType = TCType.Types.J
        btc.BeadedThermocouple.ElementType = ISensor.ElementTypes._Single
        btc.BeadedThermocouple.Length = 24
        ' No wire gauge is set, so the X suffix names Wire Gauge with an empty value.
        Assert.Equal("1HJ1BXL24ZA; X: Wire Gauge=", btc.LANDAVELPartNumber)

        ' A bimetal needs no stem material set before its part number is read.
        Dim gauge As New StandardSensor()
        gauge.SensorType = ISensor.SensorTypes.Bimetal
        With gauge.Bimetal
            .DialSize = 3
            .ConnectionStyle = BimetalProperties.ConnectionStyles.Fixed
            .StemLength = 4
            .StemDiameter = 0.25
            .TempRange = "0/200F"
        End With
        Assert.Equal("9BA3GL4""ZX; X: Dial Scale=Single (F); 0/200F", gauge.LANDAVELPartNumber)
        Assert.Equal("Sanitary Sensor", gauge.GetCatalogInfo().ProductDescription)

        ' A 3/4" cap shares the 1/2" code.
        rtd.ConfigurationType = StandardSensor.ConfigurationTypes.Sanitary
        ' The RTD is reused, so only the configuration type, the removed armor and the sanitary
        ' cap differ from the description checked above.
        rtd.Armor.ArmorType = ArmorProperties.ArmorTypes.None
        rtd.Sanitary.CapSize = 0.75
        rtd.Sanitary.CapStyle = SanitaryProperties.CapStyles.TriClamp_16AMP
        Assert.Equal("Option_1=4S|Option_2=3E|Option_3=1|Option_4=B|Option_5=K|Option_6=N|Option_7=6""|Option_8=T|Option_9=05|Option_10=H|Option_11=Z|Option_12=Z|Option_13=A|Option_14=",
                     rtd.GetCatalogOptionsDelimitedString("|", True))
    End Sub

    <Fact>
    Public Sub ThermowellAndProtectionTubes_GivePartNumbersAndMatchingSensorSize()
        Dim tw = ThreadedWell()
        Assert.Equal("52TT2NCZK", tw.LANDAVELPartNumber)
        Assert.Equal("WL/5/Thermowell", tw.GetCatalogInfo().SectionCode & "/" & tw.GetCatalogInfo().ProductCode & "/" & tw.GetCatalogInfo().ProductDescription)
        Assert.Equal("Threaded Thermowell; 316 SS Tapered Shank; (U) Length=4-1/2""; NPT Thread, 3/4"", ; IC=1/2"" NPT", tw.Description(New DisplaySettings))
        Dim tc As New StandardSensor()
        tc.SensorType = ISensor.SensorTypes.Thermocouple
        ' A 4.5" stem gives a 6.25" sensor, so for this well the matching sensor is 1.75" longer
        ' than the stem.
        Assert.Equal(6.25, tw.MatchingSensorLength(tc), 6)
        tw.BoreSize = 0.3
        ' With a 0.3" bore the plain matching diameter is 0.29", which is 0.01" under the bore.
        Assert.Equal(0.29, tw.MatchingSensorDiameter, 6)
        ' Asking for a standard thermocouple size gives 0.25" instead, a size from the standard
        ' list below 0.29".
        Assert.Equal(0.25, tw.MatchingSensorDiameter(ISensor.SensorTypes.Thermocouple, True), 6)

        Dim ceramic As New ProtectionTube With {.Type = ProtectionTube.ProtectionTubeTypes.Ceramic}
        ceramic.Ceramic.MaterialType = CeramicProtectionTubeProperties.MaterialTypes.Alumina
        ceramic.Ceramic.TubeSize = CeramicProtectionTubeProperties.TubeSizes._12
        ceramic.Ceramic.AttachingDevice = CeramicProtectionTubeProperties.AttachingDevices.HexBushing
        ceramic.Ceramic.Length = 24
        Assert.Equal("5DAB12D", ceramic.LANDAVELPartNumber)
        Assert.Equal("Ceramic Protection Tube; Material[Alumina]; Tube size[1/2"" ID x 3/4"" OD; length (L): 24""]; Attaching Device[Hex Bushing]", ceramic.Description(New DisplaySettings))
        ' The 24" ceramic tube matches a 22.5" sensor, 1.5" shorter. The 1/2" ID tube matches the
        ' standard 0.375" size.
        Assert.Equal(22.5, ceramic.MatchingSensorLength(tc), 6)
        Assert.Equal(0.375, ceramic.MatchingSensorDiameter(ISensor.SensorTypes.Thermocouple, True), 6)

        ' The metal tube searches the standard diameters of the sensor type asked for.
        Dim metal As New ProtectionTube With {.Type = ProtectionTube.ProtectionTubeTypes.Metal}
        metal.Metal.Pipe = New Processes.Pipe(1.0, 1.315)
        metal.Metal.OverallLength = 24
        ' Unlike the ceramic tube, the metal tube's sensor length equals its overall length, 24"
        ' for 24".
        Assert.Equal(24, metal.MatchingSensorLength(tc), 6)
        Assert.Equal(0.5, metal.MatchingSensorDiameter(ISensor.SensorTypes.Thermocouple, True), 6)
    End Sub

    <Fact>
    Public Sub StandardSizesGetTheirOwnSymbols_AndSubOptionsTheirBraces()
        ' 3/16" OD (C) with a 3/8" NPT fitting (A), and a 0.385" bore (3N).
        Dim s = Thermocouple(Mat("316 SS", "K"))
        s.Thermocouple.OutsideDiameter = 0.1875
        s.AttachingDevice.ProcessNPTSize = 0.375
        ' Compared with the helper's 1K3BKG…L2P…, the B changes to C for 3/16" and the P changes
        ' to A for 3/8".
        Assert.Equal("1K3CKG12""L2A336""ZZL", s.LANDAVELPartNumber)
        Dim tw = ThreadedWell()
        tw.BoreSize = 0.385
        Assert.Equal("52TT3NCZK", tw.LANDAVELPartNumber)
        ' Nine symbols in the order of the standard diameter list, including B for 1/4" and C for
        ' 3/16" as seen in the part numbers above.
        Assert.Equal("P,A,Y,B,R,C,D,E,F", String.Join(",", ThermocoupleProperties.GetStandardOutsideDiameterValues(False).Select(
            Function(d) StandardSensor.GetStandardDiameterCatalogSymbol(ISensor.SensorTypes.Thermocouple, d, False))))
        ' Eight NPT sizes map one to one onto eight symbols: 0.375 gives A and 0.5 gives P, which
        ' agrees with both part numbers in this test.
        Assert.Equal("L,M,A,P,O,J,T,Y", String.Join(",", {0.125, 0.25, 0.375, 0.5, 0.75, 1.0, 1.25, 1.5}.Select(
            Function(d) AttachingDeviceProperties.GetProcessNPTCatalogOption("1", New AttachingDeviceProperties With {.ProcessNPTSize = d}).CatalogSymbolString)))

        ' A bushing (K) gives sub-options 3.1 to 3.4, of which only the 1" size (3) has a symbol.
        Dim metal As New ProtectionTube With {.Type = ProtectionTube.ProtectionTubeTypes.Metal}
        metal.Metal.Pipe = New Processes.Pipe(1.0, 1.315)
        metal.Metal.ProcessConnectionType = MetalProtectionTubeProperties.ProcessConnectionTypes.Fixed_Bushing_SS
        metal.Metal.ProcessConnectionSize = 1.0
        ' Only the start is checked, up to the braced sub-option and the size code that follows
        ' it.
        Assert.StartsWith("5P2K{3}10", metal.LANDAVELPartNumber)
        metal.Metal.Pipe = New Processes.Pipe(0.125, 0.405)
        ' The list argument starts empty; only the returned symbol for a 1/8" pipe is checked.
        Assert.Equal("18", MetalProtectionTubeProperties.GetPipeSizeCatalogSymbol(metal.Metal, New List(Of String)))
    End Sub

    <Fact>
    Public Sub PickLists_OfferTheChoicesForAForm()
        Assert.Equal({"None", "Well_StampedOnWell", "Other"},
                     AssemblyItemTaggingProperties.GetTagTypesList(AssemblyItemTaggingProperties.TaggingCategories.Well).Select(Function(o) o.Id))
        Assert.Equal({"Sanitary_Capped", "Sanitary_Weld_In", "Sanitary_SlimWell"},
                     Thermowell.GetThermowellTypeList(Thermowell.ConfigurationTypes.Sanitary).Select(Function(o) o.Id))
        ' Type C offers only Standard limits while type K also offers Special, so the helper's
        ' Special setting is valid for its type K.
        Assert.Equal("Standard", String.Join(",", ThermocoupleProperties.GetLimitsOfErrorList(TCType.Types.C)))
        Assert.Equal("Standard,Special", String.Join(",", ThermocoupleProperties.GetLimitsOfErrorList(TCType.Types.K)))
        ' Names run from largest to smallest, and 6 mm (about 0.236") falls between 1/4" and 3/16"
        ' by size. Passing 0.25 marks that entry (Std).
        Assert.Equal({"1/2""", "3/8""", "5/16""", "1/4"" (Std)", "6 mm", "3/16""", "1/8"""},
                     StandardSensor.GetStandardDiametersList(ISensor.SensorTypes.RTD, EU.UnitStandards.English, 0.25, False).Select(Function(o) o.Name))
    End Sub

    <Fact>
    Public Sub ItemAndAssembly_KeepTheirPartNumbersThroughJson()
        ' Test Alloy has no catalog symbol, so the sheath shows as X and the material is named in
        ' the suffix.
        Dim s = Thermocouple(New Material("Test Alloy"))
        Dim partNumber = s.LANDAVELPartNumber
        Assert.Equal("1K3BXG12""L2P336""ZZL; X: Sheath Mat.=Test Alloy", partNumber)
        ' Calibration contacts and a report interval are kept even without points.
        s.CalibrationContacts.Add(New LANDAVEL.Apps.Common.Core.ContactInfo With {.FirstName = "Lee"})
        s.CalibrationReportInterval = 50
        Dim graph = s.ObjectGraph
        ' The item is recreated from the TypeClass name in the graph plus the LANDAVEL.Apps
        ' assembly name and then filled. This checks that the graph names a type that reflection
        ' can create.
        Dim loaded As IAssemblyItem = Activator.CreateInstance(Type.GetType(CStr(graph("TypeClass")) & ", LANDAVEL.Apps"))
        CType(loaded, StandardSensor).FillFromObjectGraph(graph)
        Assert.Equal(partNumber, loaded.LANDAVELPartNumber)
        Assert.Equal("Lee", CType(loaded, StandardSensor).CalibrationContacts.Single.FirstName)
        Assert.Equal(50.0, CType(loaded, StandardSensor).CalibrationReportInterval)

        Dim a As New Assembly
        a.Items.Add(ThreadedWell())
        a.Items.Add(s)
        Dim copy As New Assembly
        ' The graph goes through text and JObject.Parse, so the check covers serialised JSON and
        ' not only the in-memory object graph.
        copy.FillFromObjectGraph(JObject.Parse(a.ObjectGraph.ToString()))
        Assert.Equal({"Thermowell", "StandardSensor"}, copy.Items.Select(Function(i) i.GetType().Name))
        Assert.Equal(partNumber, copy.Items(1).LANDAVELPartNumber)
        ' The material symbol K set by Mat is not restored by the round trip, so the copy spells
        ' out 316 SS under X. The original well gives 52TT2NCZK.
        Assert.Equal("52TT2NCZX; X: Mat.=316 SS", copy.Items(0).LANDAVELPartNumber)

        ' A SwiftWell's standard tip follows its flange, which comes back with the SwiftWell part.
        Dim sw As New Thermowell With {.ThermowellType = Thermowell.ThermowellTypes.SwiftWell, .ShankStyle = Thermowell.ShankStyles.Tapered,
            .Flange = New Assemblies.Thermowells.FlangeProperties With {.Size = 2}}
        sw.SwiftWell.ConnectionRating = SwiftWellProperties.ConnectionRatings._3000
        Dim swCopy As New Thermowell
        swCopy.FillFromObjectGraph(JObject.Parse(sw.ObjectGraph.ToString()))
        ' The value is read from the copy, so it comes from the restored flange size 2 and 3000
        ' rating rather than from state left in sw.
        Assert.Equal(0.875, swCopy.StandardTipDiameter)
    End Sub

    <Fact>
    Public Sub OldFormProbe_BuildsAndFillsItsPartNumber()
        Dim p = OldThermocouple()
        ' The helper sets everything the status needs. Clearing the cold end at the end of the
        ' test turns the status Incomplete.
        Assert.Equal(ProbeConfiguration.StatusOptions.Complete, p.Status)
        Dim pn = p.BuildLANDAVELPartNumber(True)
        ' First holds a template whose << >> placeholders are filled in later by
        ' ProcessLANDAVELPartNumber.
        Assert.Equal("1K3<<Sensor_Diameter_Symbol>>XG<<Sensor_Length>>S<<ProcessNPT_Symbol>>ZZZL<<Tagging_Symbol>>; <<Tagging_Suffix>>", pn.First)
        ' Worked through the template: diameter 0.25 fills in as B, length as 12, the process NPT
        ' as P and Other tagging as X, and the tag text becomes the suffix "X: Tagging - Brass
        ' tag".
        Assert.Equal("1K3BXG12SPZZZLX; X: Tagging - Brass tag",
                     ProbeConfiguration.ProcessLANDAVELPartNumber(EU.UnitStandards.English, pn.First, p.ProbeType.Family, 12, 0.25, "", LANDAVELAssembly.TaggingOptions.Other, "Brass tag", p.MaxTempAtTip, Nothing))
        ' An unset process size is the standard 1/2" (P) in the options too.
        Assert.Equal("Option_1=1|Option_2=K|Option_3=3|Option_4=B|Option_5=X[Test Alloy]|Option_6=G|Option_7=[12]|Option_8=S|Option_9=P|Option_10=Z|Option_11=Z|Option_12=Z|Option_13=L|Option_14=",
                     p.CatalogOptionsDelimitedString("|"))
        p.ColdEndTermination.Type = Probes.ColdEndTermination.Types.Unknown
        Assert.Equal(ProbeConfiguration.StatusOptions.Incomplete, p.Status)
    End Sub

    <Fact>
    Public Sub Converter_MapsTheOldProbeAndWellOntoNewItems()
        Dim process As New Processes.ProcessConfiguration
        ' Three well-style tags give two sensor tags: both forms of 101 collapse into one TE-101,
        ' and TW-102 becomes TE-102.
        Dim s = AssemblyConverter.GetSensor(OldThermocouple(), process, New List(Of String) From {"TE/TW-101", "TW-102", "TW/TE-101"})
        ' Unlike the old form's own number, the converted one puts an inch mark after the length
        ' and a 1 in the tagging position.
        Assert.Equal("1K3BXG12""SPZZZL1; X: Sheath Mat.=Test Alloy", s.LANDAVELPartNumber)
        Assert.Equal({"TE-101", "TE-102"}, s.TaggingProperties.TagNumbers)

        ' The tip temperature pair is (°F, °C).
        Dim rtd As New ProbeConfiguration()
        rtd.ProbeType = RTDType.GetTypeObject(RTDType.Types.RTD385)
        rtd.RTDTolerance = ProbeConfiguration.RTDToleranceOptions._P15
        rtd.MaxTempAtTip.First = 392.0
        rtd.MaxTempAtTip.Second = 200.0
        ' 392 °F is exactly 200 °C. A new process gives the °F side, and after switching to metric
        ' the °C side is taken.
        Dim env = AssemblyConverter.GetSensor(rtd, process, New List(Of String)).EnvironmentProperties
        Assert.Equal("392 DegF", env.MaxTempAtTip & " " & env.MaxTempAtTipUnits.ToString())
        process.UnitStandard = EU.UnitStandards.Metric
        env = AssemblyConverter.GetSensor(rtd, process, New List(Of String)).EnvironmentProperties
        Assert.Equal("200 DegC", env.MaxTempAtTip & " " & env.MaxTempAtTipUnits.ToString())

        Dim config As New OldWells.ThermowellDesignConfiguration
        config.ProcessConnection.Type = OldWells.ProcessConnection.ProcessConnectionTypes.Flanged
        config.Flange.Facing = OldWells.FlangeProperties.FlangeFacing.Raised
        ' Facing carries across between the old and new FlangeProperties types, which share a name
        ' but not a namespace.
        Dim well = CType(AssemblyConverter.GetAssembly(config).Items.Single(), Thermowell)
        Assert.Equal(Assemblies.Thermowells.FlangeProperties.FlangeFacing.Raised, well.Flange.Facing)
        config.ProcessConnection.Type = OldWells.ProcessConnection.ProcessConnectionTypes.Sanitary_Capped
        config.SanitaryWell.CapStyle = OldWells.SanitaryWellProperties.CapStyles.TriClover_16AMP
        well = CType(AssemblyConverter.GetAssembly(config).Items.Single(), Thermowell)
        ' The old TriClover cap style maps onto the new TriClamp style of the same rating.
        Assert.Equal(SanitaryProperties.CapStyles.TriClamp_16AMP, well.Sanitary.CapStyle)
    End Sub

    <Fact>
    Public Sub ThermocoupleCurves_HoldInAnyCulture()
        ' Type T at 400 °C is 20.872 mV in the NIST ITS-90 table.
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' de-DE writes a comma as the decimal separator, so any curve parsing or formatting that
        ' relied on the current culture would change the result. Finally puts the thread's culture
        ' back for the tests that run after this one.
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Assert.Equal(20.872, TCType.GetTypeObject(TCType.Types.T).Convert_CtoMV(400), 3)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub Tagging_ListsTagNumbersPerItemAndAssembly()
        Dim s = Thermocouple(Mat("316 SS", "K"))
        s.TaggingProperties.TagType = AssemblyItemTaggingProperties.TagTypes.Sensor_SSTag
        s.TaggingProperties.TagNumbers.Add("TE-101")
        ' A stainless sensor tag with one number sets option 14 to 1, where the first test showed
        ' it empty.
        Assert.EndsWith("|Option_14=1", s.GetCatalogOptionsDelimitedString("|", True))
        Dim tw = ThreadedWell()
        tw.TaggingProperties.TagNumbers.AddRange({"TW-101", "TW-102"})
        Dim a As New Assembly
        a.Items.Add(tw)
        a.Items.Add(s)
        ' The keys follow item order and use the group names Thermowell and Sensor, not the class
        ' names.
        Assert.Equal({"Thermowell", "Sensor"}, a.TagNumbers.Keys)
        ' With True, each group starts with a {LBL} line before its numbers. Without it only the
        ' numbers remain, in the same order.
        Assert.Equal({"{LBL}Thermowell", "TW-101", "TW-102", "{LBL}Sensor", "TE-101"}, a.TagNumbersList(True))
        Assert.Equal({"TW-101", "TW-102", "TE-101"}, a.TagNumbersList)
    End Sub

End Class
