' Holds the settings of one resistance temperature detector and turns them into JSON, catalog
' option codes and readable descriptions. The rating of each type (alpha, ohms and tolerance) is
' not kept in a table but parsed from the enum member names by the shared GetRTDType functions,
' which feed both the catalog option item and the description text. Most settings come with a
' property, a shared catalog-symbol function and a shared catalog-option function, and
' GetCatalogOptions chains these with options from the owning StandardSensor's other parts under
' ids "1" to "13". The temperature-driven choices (insulator, max-temp symbol, calibration points)
' share one set of Fahrenheit bands that ends at 1220. ObjectGraph and FillFromObjectGraph must
' agree on key names and enum member names for saved data to load back.
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports Shenker.Library.Utilities.TextUtil
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil

Namespace Core.Engineering.Assemblies.Sensors

    ''' <summary>
    ''' Instance members only store state, and nearly all catalog logic sits in Shared functions
    ''' that take an RTDProperties or StandardSensor, so the same rules can be applied without an
    ''' instance.
    ''' </summary>
    <Serializable()>
    Public Class RTDProperties
        Inherits EngineeringObject

        'Resistance Temperature Detector
        Public Enum RTDTypes
            ''' <summary>
            ''' Member names carry the data as RTD&lt;alpha x 100000&gt;_&lt;ohms at 0 deg
            ''' C&gt;_P&lt;tolerance in hundredths of a deg C&gt;. The GetRTDType functions parse
            ''' these names, so renaming a member changes its alpha, ohms and precision. A rename
            ''' also stops saved JSON from loading, since ObjectGraph stores the name.
            ''' </summary>
            Other = 0
            ''' <summary>
            ''' Four 100-ohm variants share alpha 385 and differ only in the _P suffix. That suffix
            ''' sets the precision (0.30, 0.15, 0.06, 0.03) and, through the Select Case tables, the
            ''' class and catalog letter.
            ''' </summary>
            RTD385_100_P30 = 100
            RTD385_100_P15 = 101
            RTD385_100_P06 = 102
            RTD385_100_P03 = 103
            ''' <summary>
            ''' Parses to alpha 0.00672, 120 ohms and precision 0.74. It maps to class "Non-Std" and
            ''' symbol "N", and GetRTDTypeIsUsedInSanitary returns False for it.
            ''' </summary>
            RTD672_120_P74 = 200
            RTD385_1000_P30 = 300 '1000 Ohms at 0 deg C 
        End Enum

        ''' <summary>
        ''' ObjectGraph and GetTubeMaterialCatalogSymbol dereference TubeMaterial directly, so a new
        ''' instance starts with an empty Material rather than Nothing.
        ''' </summary>
        Public Sub New()
            _tubeMaterial = New Material
        End Sub

        Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
            Get
                ' Delegates with an empty prefix, so keys are written without any prefix.
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                ' Every key is prefixed with keyPrefix, which lets these fields sit beside other
                ' objects' fields in one JObject. FillFromObjectGraph must be called with the same
                ' prefix to find them.
                Dim result As JObject = MyBase.ObjectGraph(keyPrefix)

                ' The base class's identity and display keys are removed, so the graph holds the
                ' RTD fields plus whatever other keys the base writes.
                result.Remove(keyPrefix & "Id")
                result.Remove(keyPrefix & "TypeClass")
                result.Remove(keyPrefix & "Name")
                result.Remove(keyPrefix & "UserId")
                result.Remove(keyPrefix & "DisplaySettings")

                ' Enums are written by member name, not number. FillFromObjectGraph parses the
                ' name back, so renaming a member makes older saved data fall back to the default.
                result.Item(keyPrefix & "RTDType") = RTDType.ToString
                ' The free-text type is written whenever it has text or the type is Other, so an
                ' Other entry always carries the key, even if empty.
                If Not String.IsNullOrEmpty(RTDType_Other) Or (RTDType = RTDTypes.Other) Then result.Item(keyPrefix & "RTDType_Other") = RTDType_Other

                result.Item(keyPrefix & "ElementType") = ElementType.ToString
                result.Item(keyPrefix & "ElementConstructionType") = ElementConstructionType.ToString
                result.Item(keyPrefix & "TubeDiameter") = TubeDiameter
                result.Item(keyPrefix & "Length") = Length
                ' The material is nested as its own JObject, and GetMaterialFromObjectGraph reads
                ' it back on load.
                result.Item(keyPrefix & "TubeMaterial") = TubeMaterial.ObjectGraph(False)
                result.Item(keyPrefix & "WireConfiguration") = WireConfiguration.ToString
                result.Item(keyPrefix & "SeparateLeadWires") = SeparateLeadWires

                Return result
            End Get
        End Property
        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' The base fill runs first, then each field is read with a fallback. A missing or
        ''' unparsable key gives Other, _Single, Standard, 0, Unknown or False, instead of throwing.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            RTDType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(RTDTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "RTDType"), RTDTypes.Other)
            ' Trim keeps stray spaces out of the text that GetRTDTypeCatalogOption later uses as
            ' the description for an "X" symbol.
            RTDType_Other = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "RTDType_Other"))
            ElementType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ISensor.ElementTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ElementType"), ISensor.ElementTypes._Single)
            ElementConstructionType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ElementContstructionTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ElementConstructionType"), ElementContstructionTypes.Standard)
            TubeDiameter = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TubeDiameter", 0))
            Length = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Length", 0))
            TubeMaterial = Materials.Material.GetMaterialFromObjectGraph(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TubeMaterial", String.Empty))
            WireConfiguration = Shenker.Library.Utilities.Helper.ParseEnum(GetType(WireConfigurations), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WireConfiguration"), WireConfigurations.Unknown)
            SeparateLeadWires = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SeparateLeadWires", False))

        End Sub

        Public Property IsSanitary As Boolean
            Get
                Return _isSanitary
            End Get
            Set(value As Boolean)
                _isSanitary = value
            End Set
        End Property

        Public Property RTDType As RTDTypes
            Get
                Return _rtdType
            End Get
            Set(value As RTDTypes)
                _rtdType = value
            End Set
        End Property
        Public Property RTDType_Other As String
            Get
                Return _rtdTypeOther
            End Get
            Set(value As String)
                _rtdTypeOther = value
            End Set
        End Property
        ''' <summary>
        ''' The next three properties are computed from the current type on every read. For Other
        ''' each returns 0.0.
        ''' </summary>
        Public ReadOnly Property RTDTypeAlpha As Double
            Get
                Return GetRTDTypeAlpha(_rtdType)
            End Get
        End Property
        Public ReadOnly Property RTDTypeOhms As Double
            Get
                Return GetRTDTypeOhms(_rtdType)
            End Get
        End Property
        Public ReadOnly Property RTDTypePrecision As Double
            Get
                Return GetRTDTypePrecision(_rtdType)
            End Get
        End Property
        Public Shared Function GetRTDTypeAlpha(rtdType As RTDTypes) As Double
            If rtdType <> RTDTypes.Other Then
                ' Alpha is the number after "RTD": RTD385_100_P30 gives 385 / 100000 = 0.00385, and
                ' RTD672_120_P74 gives 0.00672.
                Return ParseInt(Between(rtdType.ToString, "RTD", "_")) / 100000.0
            Else
                Return 0.0
            End If
        End Function
        ''' <summary>
        ''' The inner Between pulls out the alpha digits so the outer call can start after
        ''' "RTD&lt;alpha&gt;_". For RTD385_1000_P30, the start marker becomes "RTD385_" and the
        ''' text up to the next "_" is "1000", giving 1000.0.
        ''' </summary>
        Public Shared Function GetRTDTypeOhms(rtdType As RTDTypes) As Double
            If rtdType <> RTDTypes.Other Then
                Return ParseDbl(Between(rtdType.ToString,
                                        "RTD" & Between(rtdType.ToString, "RTD", "_") & "_", "_"))
            Else
                Return 0.0
            End If
        End Function
        ''' <summary>
        ''' Takes the text after the last "_P" and divides by 100. P30 gives 0.30, P06 gives 0.06
        ''' and P74 gives 0.74, in hundredths of a degree C as the enum summary describes.
        ''' </summary>
        Public Shared Function GetRTDTypePrecision(rtdType As RTDTypes) As Double
            If rtdType <> RTDTypes.Other Then
                Return ParseDbl(RightFromLast(rtdType.ToString, "_P")) / 100
            Else
                Return 0.0
            End If
        End Function
        ''' <summary>
        ''' Other and any unlisted value fall out of the Select and get an empty string. The catalog
        ''' item and description then show "Class=" with nothing after it when includeClass is set.
        ''' </summary>
        Public Shared Function GetRTDTypeThermometerClass(rtdType As RTDTypes) As String

            Select Case rtdType
                Case RTDTypes.RTD385_100_P30
                    Return "B"
                Case RTDTypes.RTD385_100_P15
                    Return "A"
                Case RTDTypes.RTD385_100_P06
                    Return "AA"
                Case RTDTypes.RTD385_100_P03
                    Return "1/4 AA"
                Case RTDTypes.RTD672_120_P74
                    Return "Non-Std"
                Case RTDTypes.RTD385_1000_P30
                    Return "B"
            End Select
            Return String.Empty

        End Function
        ''' <summary>
        ''' Other maps to "X". GetRTDTypeCatalogOption tests for that letter to attach the free-text
        ''' RTDType_Other as the item description.
        ''' </summary>
        Public Shared Function GetRTDTypeCatalogSymbol(rtdType As RTDTypes) As String

            Select Case rtdType
                Case RTDTypes.RTD385_100_P30
                    Return "B"
                Case RTDTypes.RTD385_100_P15
                    Return "E"
                Case RTDTypes.RTD385_100_P06
                    Return "P"
                Case RTDTypes.RTD385_100_P03
                    Return "S"
                Case RTDTypes.RTD672_120_P74
                    Return "N"
                Case RTDTypes.RTD385_1000_P30
                    Return "M"
                Case Else
                    Return "X"
            End Select

        End Function
        ''' <summary>
        ''' Only the four alpha-385, 100-ohm types return True. The 1000-ohm type shares alpha 385
        ''' but is excluded.
        ''' </summary>
        Public Shared Function GetRTDTypeIsUsedInSanitary(rtdType As RTDTypes) As Boolean

            Select Case rtdType
                Case RTDTypes.RTD385_100_P30, RTDTypes.RTD385_100_P15, RTDTypes.RTD385_100_P06, RTDTypes.RTD385_100_P03
                    Return True
                Case Else
                    Return False
            End Select

        End Function
        ''' <summary>
        ''' Enum.GetValues yields members in ascending numeric order, so the list follows the enum
        ''' values. Other is skipped. Id holds the member name, which is the same text ParseEnum
        ''' reads back in FillFromObjectGraph.
        ''' </summary>
        Public Shared Function GetRTDTypesList(unitStandard As EngineeringUtil.UnitStandards, includeClass As Boolean) As List(Of GenericObject)

            Dim result = New List(Of GenericObject)
            For Each rtdType As RTDTypes In System.Enum.GetValues(GetType(RTDTypes))
                If rtdType <> RTDTypes.Other Then
                    Dim coi As CatalogOptionItem = GetRTDTypeCatalogOptionItem(unitStandard, rtdType, includeClass)
                    result.Add(New GenericObject() With {.Id = rtdType.ToString _
                        , .Name = coi.Name _
                        , .Description = coi.Description})
                End If
            Next
            Return result

        End Function
        ''' <summary>
        ''' Builds a CatalogOptionItem whose symbol, parenthetical text and description are all
        ''' derived from the parsed rating. For Other, alpha, ohms and precision are all 0.0 and the
        ''' symbol is "X".
        ''' </summary>
        Public Shared Function GetRTDTypeCatalogOptionItem(unitStandard As EngineeringUtil.UnitStandards, rtdType As RTDTypes, includeClass As Boolean) As CatalogOptionItem

            Dim temperatureUnitsDegC = EngineeringUtil.TemperatureUnits.DegC
            Dim temperatureUnitsDegF = EngineeringUtil.TemperatureUnits.DegF

            Dim alpha = GetRTDTypeAlpha(rtdType)
            Dim ohms = GetRTDTypeOhms(rtdType)
            Dim precision = GetRTDTypePrecision(rtdType)
            Dim thermometerClass = GetRTDTypeThermometerClass(rtdType)

            Dim catalogSymbol = GetRTDTypeCatalogSymbol(rtdType)
            ' The precision is passed through ConvertDegrees from DegC to DegF before
            ' GetDegreesString formats it for unitStandard. The class is appended only when
            ' includeClass is True.
            Dim parenthesesName = SYMBOL_PLUSMINUS & EngineeringUtil.GetDegreesString(unitStandard, EngineeringUtil.ConvertDegrees(precision, temperatureUnitsDegC, temperatureUnitsDegF)) & (If(includeClass, "; Class=" & thermometerClass, String.Empty))
            ' For RTD385_100_P30 this reads "100 Ω, α=0.00385, ±<0.30 converted> Accuracy at <32.0
            ' formatted>", with ", Class=B" inserted after alpha when includeClass is set.
            Dim description = CStr(ohms) & " " & SYMBOL_OMEGA & ", " _
                & SYMBOL_ALPHA_LOWER & "=" & CStr(alpha) & (If(includeClass, ", Class=" & thermometerClass, String.Empty)) & ", " _
                & SYMBOL_PLUSMINUS & EngineeringUtil.GetDegreesString(unitStandard, EngineeringUtil.ConvertDegrees(precision, temperatureUnitsDegC, temperatureUnitsDegF)) & " Accuracy at " & EngineeringUtil.GetTemperatureString(unitStandard, 32.0)

            Dim coi = New CatalogOptionItem(rtdType.ToString,
                                            String.Empty,
                                            catalogSymbol,
                                            parenthesesName,
                                            String.Empty)
            coi.Description = description
            ' Callers that read the ohms value must use this exact key spelling, "Ohmns".
            coi.Attributes("Ohmns") = ohms
            coi.Attributes("Alpha") = alpha
            coi.Attributes("Precision") = precision

            Return coi

        End Function
        ''' <summary>
        ''' Produces a single-item option whose symbol is the type's catalog letter. The free-text
        ''' description is attached only when the symbol contains "X", which in practice means the
        ''' type is Other.
        ''' </summary>
        Shared Function GetRTDTypeCatalogOption(optionId As String, rtd As RTDProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            Dim detailsList As New List(Of String)

            Dim rtdType_Symbol = GetRTDTypeCatalogSymbol(rtd.RTDType)
            Dim rtdType_Item As CatalogOptionItem = New CatalogOptionItem("RTDType",
                                    String.Empty,
                                    rtdType_Symbol,
                                    "RTDType",
                                    "RTDType")
            If rtdType_Item.CatalogSymbol.Contains("X") Then
                rtdType_Item.Description = rtd.RTDType_Other
            End If
            catalogOption.Items.Add(rtdType_Item)

            Return catalogOption

        End Function

        Public Enum ElementContstructionTypes
            Standard
            Swaged
        End Enum
        Public Property ElementType As ISensor.ElementTypes
            Get
                Return _elementType
            End Get
            Set(value As ISensor.ElementTypes)
                _elementType = value
            End Set
        End Property
        Public Shared Function GetElementTypesList() As List(Of ISensor.ElementTypes)

            Return New List(Of ISensor.ElementTypes) From {ISensor.ElementTypes._Single _
                , ISensor.ElementTypes.Dual}

        End Function
        Public Property ElementConstructionType As ElementContstructionTypes
            Get
                Return _elementConstructionType
            End Get
            Set(value As ElementContstructionTypes)
                _elementConstructionType = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the enum member name, so the output is "Standard" or "Swaged".
        ''' </summary>
        Public Shared Function GetElementConstructionString(elementConstructionType As ElementContstructionTypes) As String

            Return elementConstructionType.ToString

        End Function
        ''' <summary>
        ''' The four-letter code combines element count and construction: S single standard, J
        ''' single swaged, D dual standard, K dual swaged. Any other ElementType falls through to an
        ''' empty string.
        ''' </summary>
        Public Shared Function GetElementConstructionCatalogSymbol(rtd As RTDProperties) As String
            With rtd
                Select Case .ElementType
                    Case ISensor.ElementTypes._Single
                        Select Case .ElementConstructionType
                            Case ElementContstructionTypes.Standard
                                Return "S"  'Single Element 
                            Case ElementContstructionTypes.Swaged
                                Return "J" 'Single Element Swaged
                        End Select
                    Case ISensor.ElementTypes.Dual
                        Select Case .ElementConstructionType
                            Case ElementContstructionTypes.Standard
                                Return "D" 'Double Element
                            Case ElementContstructionTypes.Swaged
                                Return "K"  'Double Element Swaged
                        End Select

                End Select
                Return String.Empty
            End With
        End Function
        Public Shared Function GetElementConstructionCatalogOption(optionId As String, rtd As RTDProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            Dim catalogSymbol = GetElementConstructionCatalogSymbol(rtd)
            Dim ecType As New CatalogOptionItem("ElementConstruction",
                                        String.Empty,
                                        catalogSymbol,
                                        "ElementConstruction",
                                        "Elem. Constr.")
            catalogOption.Items.Add(ecType)

            Return catalogOption

        End Function

        Public Property TubeDiameter As Double
            Get
                Return _tubeDiameter
            End Get
            Set(value As Double)
                _tubeDiameter = value
            End Set
        End Property
        ''' <summary>
        ''' Values are in inches, as the 6 mm entry converted with ConvertMillimetersToInches shows.
        ''' The four shared sizes are always present. Non-sanitary adds 0.5, 0.3125 and about 0.236,
        ''' and sanitary adds 0.0625.
        ''' </summary>
        Public Shared Function GetStandardTubeDiameterValues(isSanitary As Boolean) As List(Of Double)

            Dim result As New List(Of Double)

            result.Add(0.375)
            result.Add(0.25)
            result.Add(0.1875)
            result.Add(0.125)
            If Not isSanitary Then
                result.Add(0.5)
                result.Add(0.3125)
                result.Add(ConvertMillimetersToInches(6))
            End If
            If isSanitary Then
                result.Add(0.0625)
            End If

            ' Sort then Reverse gives descending order. For example, non-sanitary returns 0.5,
            ' 0.375, 0.3125, 0.25, ~0.236, 0.1875, 0.125.
            result.Sort()
            result.Reverse()

            Return result

        End Function
        ''' <summary>
        ''' Puts two items in one option: the tube OD symbol from StandardSensor and the tip
        ''' construction symbol from the measuring junction. Each item gets a description only when
        ''' its symbol contains "X".
        ''' </summary>
        Public Shared Function GetTubeDiameterAndTipConstructionCatalogOption(optionId As String, rtd As RTDProperties, mjp As MeasuringJunctionProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            'RTD Tube Diameter
            Dim tubeOD As New CatalogOptionItem("OD",
                                        StandardSensor.GetStandardDiameterCatalogSymbol(ISensor.SensorTypes.RTD, rtd.TubeDiameter, rtd.IsSanitary))
            ' A non-standard diameter gets the English dimension string of the rounded diameter as
            ' its description, whatever units the rest of the output uses.
            If tubeOD.CatalogSymbol.Contains("X") Then
                tubeOD.Description = GetDimensionString(UnitStandards.English, EngineeringObject.RoundedInchesValue_Precise(rtd.TubeDiameter))
            End If
            catalogOption.Items.Add(tubeOD)

            Dim tipConstruction_Details As New List(Of String)
            'Tip Construction
            Dim tipConstruction_Symbol = MeasuringJunctionProperties.GetMeasuringJunctionCatalogSymbol(mjp)
            Dim tipConstruction_Item As CatalogOptionItem = New CatalogOptionItem("TipConstruction",
                                    String.Empty,
                                    tipConstruction_Symbol,
                                    "TipConstruction",
                                    "Tip Constr.")
            ' The junction description is collected for any symbol, but it is used only in the "X"
            ' branch below. A standard tip therefore shows no description even when one is set.
            If Not String.IsNullOrEmpty(mjp.MeasuringJunctionDescription) Then
                tipConstruction_Details.Add(mjp.MeasuringJunctionDescription)
            End If
            If tipConstruction_Item.CatalogSymbol.Contains("X") Then
                tipConstruction_Item.Description = TextUtil.JoinFromListOfString(tipConstruction_Details, ", ")
            End If
            catalogOption.Items.Add(tipConstruction_Item)

            Return catalogOption

        End Function

        Public Property TubeMaterial As Material
            Get
                Return _tubeMaterial
            End Get
            Set(value As Material)
                _tubeMaterial = value
            End Set
        End Property
        ''' <summary>
        ''' True only when a material object exists and has a non-empty name. The default empty
        ''' Material from the constructor counts as no material.
        ''' </summary>
        Public ReadOnly Property HasTubeMaterial As Boolean
            Get
                Return (_tubeMaterial IsNot Nothing AndAlso Not String.IsNullOrEmpty(_tubeMaterial.Name))
            End Get
        End Property
        ''' <summary>
        ''' maxTempAtTip is in unitStandard's units and is converted to Fahrenheit first. Up to 500
        ''' F and a missing value both give material id 4, up to 2000 F gives id 33, and above that
        ''' the material is looked up by name. A value of 300 in Metric converts to 572 F and gives
        ''' id 33.
        ''' </summary>
        Public Shared Function GetRecommendedTubeMaterial(unitStandard As EngineeringUtil.UnitStandards _
                                                          , maxTempAtTip As Double?) As Material

            If maxTempAtTip.HasValue Then
                Dim maxTempDegreesF = EngineeringUtil.ConvertTemp(maxTempAtTip, unitStandard, TemperatureUnits.DegF)
                If maxTempDegreesF <= 500 Then
                    Return EngineeringHelper.GetMaterial(4)
                ElseIf maxTempDegreesF <= 2000 Then
                    Return EngineeringHelper.GetMaterial(33)
                Else
                    Return EngineeringHelper.GetMaterialByName("Stabaloy")
                End If
            Else
                Return EngineeringHelper.GetMaterial(4)
            End If

        End Function
        ''' <summary>
        ''' Appends the material name to details only when the symbol is exactly "X". The caller
        ''' passes its own list ByRef and joins it into the description.
        ''' </summary>
        Public Shared Function GetTubeMaterialCatalogSymbol(rtd As RTDProperties, ByRef details As List(Of String)) As String

            Dim result = rtd.TubeMaterial.LANDAVELCatalogSymbol
            If result = "X" Then
                details.Add(rtd.TubeMaterial.Name)
            End If

            Return result

        End Function
        Public Shared Function GetTubeMaterialCatalogOption(optionId As String, rtd As RTDProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            Dim details As New List(Of String)
            Dim tubeMaterialSymbol = GetTubeMaterialCatalogSymbol(rtd, details)
            Dim enclType As New CatalogOptionItem("TubeMaterial",
                                        String.Empty,
                                        tubeMaterialSymbol,
                                        "TubeMaterial",
                                        "Tube Mat.")
            If enclType.CatalogSymbol.Contains("X") Then
                enclType.Description = TextUtil.JoinFromListOfString(details, ", ")
            End If
            catalogOption.Items.Add(enclType)

            Return catalogOption

        End Function
        ''' <summary>
        ''' The temperature is rounded before comparison, and the bands match
        ''' GetMaxTempAtTipCatalogSymbol's A to E: Kapton, Teflon, Kapton, Fiberglass,
        ''' Fiberglass_HT. Swaged construction, no temperature, or anything above 1220 F all fall to
        ''' MagnesiumOxide. A Standard element at 400 F lands in the 392–550 band and gets Kapton.
        ''' </summary>
        Public Shared Function GetStandardInsulatorMaterial(maxTempAtTipF As Double?, rtdConstructionType As ElementContstructionTypes) As StandardSensor.InsulatorMaterials

            If maxTempAtTipF.HasValue Then
                maxTempAtTipF = EngineeringObject.RoundedTempValue(UnitStandards.English, maxTempAtTipF.Value)
                If rtdConstructionType = ElementContstructionTypes.Standard Then
                    If maxTempAtTipF <= 32.0 Then
                        Return StandardSensor.InsulatorMaterials.Kapton
                    ElseIf maxTempAtTipF > 32.0 AndAlso maxTempAtTipF <= 392.0 Then
                        Return StandardSensor.InsulatorMaterials.Teflon
                    ElseIf maxTempAtTipF > 392.0 AndAlso maxTempAtTipF <= 550.0 Then
                        Return StandardSensor.InsulatorMaterials.Kapton
                    ElseIf maxTempAtTipF > 550.0 AndAlso maxTempAtTipF <= 662.0 Then
                        Return StandardSensor.InsulatorMaterials.Fiberglass
                    ElseIf maxTempAtTipF > 662.0 AndAlso maxTempAtTipF <= 1220.0 Then
                        Return StandardSensor.InsulatorMaterials.Fiberglass_HT
                    End If
                End If
            End If
            Return StandardSensor.InsulatorMaterials.MagnesiumOxide

        End Function
        Public Property Length As Double
            Get
                Return _length
            End Get
            Set(value As Double)
                _length = value
            End Set
        End Property
        ''' <summary>
        ''' The symbol is the rounded inch value followed by an inch mark. A length of 6 gives the
        ''' text 6 followed by a double-quote character.
        ''' </summary>
        Public Shared Function GetLengthCatalogSymbol(rtd As RTDProperties) As String
            With rtd
                Dim lengthInches = EngineeringObject.RoundedInchesValue_Precise(.Length)
                Return CStr(lengthInches) & """"
            End With
        End Function
        Public Shared Function GetLengthCatalogOption(optionId As String, rtd As RTDProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            Dim lengthOption As New CatalogOptionItem("Length",
                                                      GetLengthCatalogSymbol(rtd))
            catalogOption.Items.Add(lengthOption)

            Return catalogOption

        End Function

        ''' <summary>
        ''' Wire_2 to Wire_4 are numbered to match their wire counts. Unknown is 0.
        ''' </summary>
        Public Enum WireConfigurations
            Unknown
            Wire_2 = 2
            Wire_3 = 3
            Wire_4 = 4
        End Enum
        Public Property WireConfiguration As WireConfigurations
            Get
                Return _wireConfiguration
            End Get
            Set(value As WireConfigurations)
                _wireConfiguration = value
            End Set
        End Property
        ''' <summary>
        ''' Unknown and any unlisted value return 1, not 0.
        ''' </summary>
        Public Shared Function GetWireConfigurationNumber(wireConfiguration As WireConfigurations) As Integer

            Select Case wireConfiguration
                Case WireConfigurations.Wire_2
                    Return 2
                Case WireConfigurations.Wire_3
                    Return 3
                Case WireConfigurations.Wire_4
                    Return 4
                Case Else
                    Return 1
            End Select

        End Function
        Public Shared Function GetWireConfigurationString(wireConfiguration As WireConfigurations) As String

            Select Case wireConfiguration
                Case WireConfigurations.Wire_2
                    Return "2 Wire"
                Case WireConfigurations.Wire_3
                    Return "3 Wire"
                Case WireConfigurations.Wire_4
                    Return "4 Wire"
                Case Else
                    Return String.Empty
            End Select

        End Function
        ''' <summary>
        ''' T, Y and W stand for 2, 3 and 4 wires. Unknown gives an empty symbol, which leaves
        ''' option "12" blank.
        ''' </summary>
        Public Shared Function GetWireConfigurationCatalogSymbol(rtd As RTDProperties) As String
            With rtd
                Select Case .WireConfiguration
                    Case WireConfigurations.Wire_2
                        Return "T"
                    Case WireConfigurations.Wire_3
                        Return "Y"
                    Case WireConfigurations.Wire_4
                        Return "W"
                    Case Else
                        Return String.Empty
                End Select
            End With
        End Function
        ''' <summary>
        ''' Reads the wire settings from s.RTD rather than from the instance that called
        ''' GetCatalogOptions.
        ''' </summary>
        Public Shared Function GetWireConfigurationCatalogOption(optionId As String, s As StandardSensor) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            Dim catalogSymbol = GetWireConfigurationCatalogSymbol(s.RTD)
            ' A dual element with separate lead wires and no head termination repeats the symbol
            ' once per element, so a 3-wire dual becomes "YY". And evaluates all three operands,
            ' so s.ColdEndTermination must be set even for single elements.
            If s.RTD.ElementType = ISensor.ElementTypes.Dual And s.RTD.SeparateLeadWires And Not s.ColdEndTermination.IsHead Then
                catalogSymbol = catalogSymbol & catalogSymbol 'Two wires each element (dual wires))
            End If
            Dim wireConfiguration As New CatalogOptionItem("WireConfiguration",
                                        String.Empty,
                                        catalogSymbol,
                                        "Wire Configuration",
                                        "Wire Config.")
            catalogOption.Items.Add(wireConfiguration)

            Return catalogOption

        End Function

        Public Property SeparateLeadWires As Boolean
            Get
                Return _separateLeadWires
            End Get
            Set(value As Boolean)
                _separateLeadWires = value
            End Set
        End Property

        ''' <summary>
        ''' The wire size is fixed at AWG24 and does not depend on any property.
        ''' </summary>
        Public Shared Function GetWireSize() As StandardSensor.WireSizes
            Return StandardSensor.WireSizes.AWG24
        End Function
        Public Shared Function GetWireSizeString() As String
            Return StandardSensor.GetWireSizeString(GetWireSize())
        End Function

        ''' <summary>
        ''' 1220 is the top of band E in GetMaxTempAtTipCatalogSymbol. It is returned as a string.
        ''' </summary>
        Public Shared Function GetMaxTempAtTipF() As String
            Return CStr(1220)
        End Function
        ''' <summary>
        ''' The value is rounded before banding. Anything at or below 32 F, including negatives, is
        ''' "A", so a non-null value gets "X" only above 1220 F. For example, 600 F falls in 550–662
        ''' and gives "D".
        ''' </summary>
        Public Shared Function GetMaxTempAtTipCatalogSymbol(maxTempF As Double?) As String

            If maxTempF.HasValue Then
                maxTempF = EngineeringObject.RoundedTempValue(UnitStandards.English, maxTempF.Value)
                If maxTempF <= 32.0 Then
                    Return "A"
                ElseIf maxTempF > 32.0 AndAlso maxTempF <= 392.0 Then
                    Return "B"
                ElseIf maxTempF > 392.0 AndAlso maxTempF <= 550.0 Then
                    Return "C"
                ElseIf maxTempF > 550.0 AndAlso maxTempF <= 662.0 Then
                    Return "D"
                ElseIf maxTempF > 662.0 AndAlso maxTempF <= 1220.0 Then
                    Return "E"
                End If
            End If
            Return "X"

        End Function
        Public Shared Function GetMaxTempAtTipCatalogOption(optionId As String, maxTempAtTipF As Double?) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            'Max Temperature At Tip
            Dim maxTempAtTipSymbol = GetMaxTempAtTipCatalogSymbol(maxTempAtTipF)
            Dim maxTempAtTip As New CatalogOptionItem("MaxTempAtTip",
                                                      maxTempAtTipSymbol)
            ' "X" means either no temperature or one above 1220 F, and the description shows which
            ' of the two it was.
            If maxTempAtTipSymbol = "X" Then
                maxTempAtTip.Description = If(maxTempAtTipF.HasValue, "Above 1220F (" & CStr(EngineeringObject.RoundedTempValue(UnitStandards.English, maxTempAtTipF.Value)) & ")", "Unspecified")
            End If

            catalogOption.Items.Add(maxTempAtTip)

            Return catalogOption

        End Function

        ''' <summary>
        ''' Points are chosen in degrees C from the same A–E band as the max-temp symbol. No
        ''' temperature or band X gives an empty list. At 100 F the band is "B" and the result is
        ''' -30, 0, 100 and 150 C, or -22, 32, 212 and 302 when tempUnits is DegF.
        ''' </summary>
        Public Shared Function GetStandardCalibrationPoints(maxTempF As Double?, tempUnits As TemperatureUnits) As List(Of Double)

            Dim result As New List(Of Double)

            If maxTempF.HasValue Then
                maxTempF = EngineeringObject.RoundedTempValue(UnitStandards.English, maxTempF.Value)
                Select Case GetMaxTempAtTipCatalogSymbol(maxTempF)
                    Case "A"
                        result.Add(-30.0)
                        result.Add(0.0)
                        result.Add(50.0)
                        result.Add(100.0)
                    Case "B"
                        result.Add(-30.0)
                        result.Add(0.0)
                        result.Add(100.0)
                        result.Add(150.0)
                    Case "C"
                        result.Add(-30.0)
                        result.Add(0.0)
                        result.Add(100.0)
                        result.Add(150.0)
                        result.Add(200.0)
                        result.Add(250.0)
                    Case "D"
                        result.Add(0.0)
                        result.Add(100.0)
                        result.Add(200.0)
                        result.Add(300.0)
                        result.Add(350.0)
                    Case "E"
                        result.Add(0.0)
                        result.Add(100.0)
                        result.Add(200.0)
                        result.Add(300.0)
                        result.Add(400.0)
                        result.Add(500.0)
                        result.Add(600.0)
                End Select
            End If

            ' Each Celsius point is converted separately and rounded to two decimals. Any other
            ' unit value returns the Celsius list unchanged.
            If tempUnits = TemperatureUnits.DegF Then
                Dim resultDegF As New List(Of Double)
                For Each p As Double In result
                    resultDegF.Add(Math.Round(EngineeringUtil.ConvertTemp(p, TemperatureUnits.DegC, TemperatureUnits.DegF), 2))
                Next
                Return resultDegF
            Else
                Return result
            End If

        End Function

        ''' <summary>
        ''' A new option is built on each read, with fixed id "1" and symbol "3".
        ''' </summary>
        Public ReadOnly Property SectionCatalogOption As CatalogOption
            Get
                Dim catalogOption As New CatalogOption("1")

                Dim sectionOption As New CatalogOptionItem("Section",
                                                          "3")
                catalogOption.Items.Add(sectionOption)

                Return catalogOption
            End Get
        End Property
        ''' <summary>
        ''' The option ids "1" to "13" set the order of the catalog code. Options 2 to 6 use this
        ''' instance's properties, and the rest come from s's measuring junction, environment,
        ''' attaching device, lead wire, armor and transition. All of these must be set before the
        ''' call.
        ''' </summary>
        Public Function GetCatalogOptions(s As StandardSensor) As List(Of CatalogOption)

            Dim result As List(Of CatalogOption) = Nothing
            With Me

                result = New List(Of CatalogOption) From {.SectionCatalogOption _
                    , GetRTDTypeCatalogOption("2", Me) _
                    , GetElementConstructionCatalogOption("3", Me) _
                    , GetTubeDiameterAndTipConstructionCatalogOption("4", Me, s.MeasuringJunction) _
                    , GetTubeMaterialCatalogOption("5", Me) _
                    , GetLengthCatalogOption("6", Me) _
                    , GetMaxTempAtTipCatalogOption("7", s.EnvironmentProperties.MaxTempAtTipF)}
                ' The attaching device may return several options under id "8", so the list can
                ' hold more than thirteen entries.
                result.AddRange(s.AttachingDevice.GetCatalogOptions("8"))
                result.Add(AttachingDeviceProperties.GetProcessNPTCatalogOption("9", s.AttachingDevice))
                result.Add(LeadWireProperties.GetCatalogOption("10", s.LeadWire))
                result.Add(ArmorProperties.GetCatalogOption("11", s.Armor))
                result.Add(GetWireConfigurationCatalogOption("12", s))
                result.Add(TransitionProperties.GetCatalogOption("13", s.Transition, s.EnvironmentProperties))

            End With

            Return result

        End Function

        ''' <summary>
        ''' Builds a comma-separated summary of construction, insulator, max tip temperature,
        ''' material, OD and length. The insulator choice uses the Fahrenheit max temperature, while
        ''' the displayed temperature uses its own units.
        ''' </summary>
        Public Shared Function GetConstructionDescription(displaySettings As DisplaySettings, s As StandardSensor, noHtml As Boolean) As String

            Dim list As New List(Of String)

            With s.RTD
                list.Add(GetElementConstructionString(.ElementConstructionType) & " Constr.")
                list.Add("Insul. " & StandardSensor.GetInsulatorMaterialString(GetStandardInsulatorMaterial(s.EnvironmentProperties.MaxTempAtTipF, .ElementConstructionType), True, noHtml))
                If s.EnvironmentProperties.MaxTempAtTip.HasValue Then
                    list.Add("Max at Tip: " & EngineeringUtil.GetTemperatureString(s.EnvironmentProperties.MaxTempAtTipUnits, EngineeringObject.RoundedTempValue(s.EnvironmentProperties.MaxTempAtTipUnits, s.EnvironmentProperties.MaxTempAtTip.Value)))
                End If
                ' A recognized material name is shown as is. Anything else, including an empty
                ' default material, is wrapped as "Mat. (...)" and cut to 25 characters.
                If .HasTubeMaterial And EngineeringHelper.IsLANDAVELMaterial(.TubeMaterial.Name) Then
                    list.Add(.TubeMaterial.Name)
                Else
                    list.Add("Mat. (" & Left(.TubeMaterial.Name, 25) & ")")
                End If
                ' With Metric units the English value follows in parentheses. Length below
                ' uses the same rule.
                list.Add(GetDimensionString_Precise(displaySettings.DimensionUnits, .TubeDiameter) & If(displaySettings.DimensionUnits = UnitStandards.Metric, " (" & GetDimensionString_Precise(UnitStandards.English, .TubeDiameter) & ")", String.Empty) & " OD")
                list.Add(GetDimensionString_Precise(displaySettings.DimensionUnits, .Length) & If(displaySettings.DimensionUnits = UnitStandards.Metric, " (" & GetDimensionString_Precise(UnitStandards.English, .Length) & ")", String.Empty) & " L")
            End With
            ' " (Std)" is removed from the whole joined text, wherever it appears in any part.
            Return TextUtil.Replace(TextUtil.JoinFromListOfString(list, ", "), " (Std)", String.Empty)

        End Function

        ''' <summary>
        ''' A type of Other yields just "RTD". Otherwise the rating text (without class), element
        ''' description and OD/length follow, joined with "; ". The rating is formatted with
        ''' EnvironmentUnits, and the dimensions use DimensionUnits.
        ''' </summary>
        Default Public Overrides ReadOnly Property Description(displaySettings As DisplaySettings) As String
            Get
                With Me

                    Dim list As New List(Of String)

                    list.Add("RTD")
                    If Me.RTDType <> RTDTypes.Other Then

                        list.Add(GetRTDTypeCatalogOptionItem(displaySettings.EnvironmentUnits, Me.RTDType, False).Description)
                        list.Add(Sensor.GetElementTypeString(.ElementType) & " Element" _
                            & ", " & GetElementConstructionString(.ElementConstructionType) & " Construction")
                        ' In Metric mode each dimension is followed by its English value in
                        ' parentheses, as in GetConstructionDescription.
                        list.Add("OD=" & GetDimensionString_Precise(displaySettings.DimensionUnits, .TubeDiameter) & If(displaySettings.DimensionUnits = UnitStandards.Metric, " (" & GetDimensionString_Precise(UnitStandards.English, .TubeDiameter) & ")", String.Empty) & ", L=" & GetDimensionString_Precise(displaySettings.DimensionUnits, .Length) & If(displaySettings.DimensionUnits = UnitStandards.Metric, " (" & GetDimensionString_Precise(UnitStandards.English, .Length) & ")", String.Empty))

                    End If

                    Return TextUtil.JoinFromListOfString(list, "; ")

                End With
            End Get
        End Property

        ''' <summary>
        ''' Backing fields for the properties above. _rtdTypeOther carries text only used when the
        ''' type is Other or the symbol is "X", and _tubeMaterial starts as an empty Material from
        ''' the constructor.
        ''' </summary>
        Private _isSanitary As Boolean
        Private _rtdType As RTDTypes
        Private _rtdTypeOther As String
        Private _elementType As ISensor.ElementTypes
        Private _elementConstructionType As ElementContstructionTypes
        Private _tubeDiameter As Double
        Private _tubeMaterial As Material
        Private _length As Double
        Private _wireConfiguration As WireConfigurations
        Private _separateLeadWires As Boolean

    End Class


End Namespace
