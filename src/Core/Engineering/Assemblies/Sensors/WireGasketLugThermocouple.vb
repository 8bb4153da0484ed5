Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Xml.Serialization
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors

    ''' <summary>
    ''' Thermocouple in wire, gasket, lug, shim or hose-clamp style. Style, thermocouple type and
    ''' gasket material each map to a catalog symbol. The style also decides which gasket material
    ''' is standard.
    ''' </summary>
    <Serializable()> _
    Public Class WireGasketLugThermocouple
        Inherits Sensor

#Region "Style"

        ''' <summary>
        ''' Unknown is 0, so a new instance's style stays Unknown until something sets it, and
        ''' FillFromObjectGraph also falls back to Unknown. In the catalog, Unknown gets symbol "X".
        ''' </summary>
        Public Enum Styles
            Unknown = 0
            Wire = 100
            Gasket = 200
            RingTerminal = 300
            SpadeLug = 400
            Shim = 500
            HoseClamp = 600
        End Enum

        ''' <summary>
        ''' Written directly by FillFromObjectGraph, which bypasses the Style setter.
        ''' </summary>
        Private _style As Styles

        ''' <summary>
        ''' The setter accepts any value, including integers that match no member.
        ''' GetStyleCatalogOption turns such values into symbol "X".
        ''' </summary>
        Public Property Style As Styles
            Get
                Return _style
            End Get
            Set(value As Styles)
                _style = value
            End Set
        End Property

        ''' <summary>
        ''' Every style is listed, including Unknown, which has symbol "X" and an empty name. Id
        ''' holds the enum value itself, while the option Code holds the member name.
        ''' </summary>
        Public Shared Function GetStylesList() As List(Of GenericObject)
            Dim list As New List(Of GenericObject)
            ' [Enum].GetValues returns the members in ascending numeric order, so the list runs
            ' Unknown, Wire, Gasket, RingTerminal, SpadeLug, Shim, HoseClamp.
            For Each style As WireGasketLugThermocouple.Styles In [Enum].GetValues(GetType(WireGasketLugThermocouple.Styles))
                Dim catalogOption = GetStyleCatalogOption(style)
                ' Description is always empty here, because GetStyleCatalogOption never fills it.
                list.Add(New GenericObject With {.Id = style, .Name = catalogOption.Name, .Description = catalogOption.Description})
            Next
            Return list
        End Function

        ''' <summary>
        ''' Unknown and any unlisted value keep "X". The description is always empty.
        ''' </summary>
        Public Shared Function GetStyleCatalogOption(ByVal style As WireGasketLugThermocouple.Styles) As CatalogOptionItem
            ' The defaults stay in place for any style the Select Case does not match.
            Dim catalogSymbol As String = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty
            Select Case style
                Case Styles.Wire
                    catalogSymbol = "G"
                    name = "Wire"
                Case Styles.Gasket
                    catalogSymbol = "H"
                    name = "Gasket"
                Case Styles.RingTerminal
                    catalogSymbol = "L"
                    name = "Ring Terminal"
                Case Styles.SpadeLug
                    catalogSymbol = "S"
                    name = "Spade Lug"
                Case Styles.Shim
                    catalogSymbol = "M"
                    name = "Shim"
                Case Styles.HoseClamp
                    catalogSymbol = "C"
                    name = "Hose Clamp"
            End Select
            ' Code is the enum member name, not the display name. For example, RingTerminal gives
            ' Code "RingTerminal", Name "Ring Terminal" and symbol "L", so lookups by code must
            ' use the member name.
            Return New CatalogOptionItem With {.Code = style.ToString, .CatalogSymbol = catalogSymbol, .Name = name, .Description = description}
        End Function

        ''' <summary>
        ''' If no code matches, the last style from GetValues (HoseClamp) is returned.
        ''' </summary>
        Public Shared Function GetStyleCatalogOptionByCode(ByVal catalogOptionCode As String) As CatalogOptionItem
            ' Overwritten on every pass, so after the loop it holds either the matching option or
            ' the last one visited.
            Dim option1 As New CatalogOptionItem
            For Each style As WireGasketLugThermocouple.Styles In [Enum].GetValues(GetType(WireGasketLugThermocouple.Styles))
                option1 = GetStyleCatalogOption(style)
                ' Compares against the member name. Example: "SpadeLug" stops the loop with symbol
                ' "S", while "Spade Lug" matches nothing and runs on to HoseClamp.
                If option1.Code = catalogOptionCode Then
                    Exit For
                End If
            Next
            Return option1
        End Function

        ''' <summary>
        ''' Wraps just the style symbol in a CatalogOption under optionId, with item code "Style".
        ''' </summary>
        Public Shared Function GetStyleCatalogOption(ByVal optionId As String, ByVal style As WireGasketLugThermocouple.Styles) As CatalogOption
            Dim catalogOption As New CatalogOption(optionId)
            ' Only the symbol is kept. The Code, Name and Description of the style option are
            ' dropped. Example: Wire puts "G" into the item.
            Dim catalogSymbol = GetStyleCatalogOption(style).CatalogSymbol
            Dim item = New CatalogOptionItem("Style", catalogSymbol)
            catalogOption.Items.Add(item)
            Return catalogOption
        End Function

#End Region ' Style

#Region "WRG Thermocouple Type"

        Private _thermocoupleType As ProbeTypes.TCType.Types

        Public Property ThermocoupleType As ProbeTypes.TCType.Types
            Get
                Return _thermocoupleType
            End Get
            Set(value As ProbeTypes.TCType.Types)
                _thermocoupleType = value
            End Set
        End Property

        ''' <summary>
        ''' Derived from ThermocoupleType on every read and not stored separately, so it cannot
        ''' drift from the type.
        ''' </summary>
        Public ReadOnly Property ThermocoupleMetalType As ProbeTypes.TCType.MetalTypes
            Get
                Return ProbeTypes.TCType.GetMetalType(_thermocoupleType)
            End Get
        End Property

        ''' <summary>
        ''' Every thermocouple type except None, in ascending numeric order.
        ''' </summary>
        Public Shared Function GetThermocoupleTypesList() As List(Of ProbeTypes.TCType.Types)
            Dim list As New List(Of ProbeTypes.TCType.Types)
            ' Order follows GetValues, ascending by underlying value.
            For Each type As ProbeTypes.TCType.Types In [Enum].GetValues(GetType(ProbeTypes.TCType.Types))
                ' Unknown is the only member filtered out here.
                If type <> ProbeTypes.TCType.Types.Unknown Then
                    list.Add(type)
                End If
            Next
            Return list
        End Function

        ''' <summary>
        ''' The symbol is the enum member name itself, so renaming a member changes the catalog
        ''' symbol. None gives "X".
        ''' </summary>
        Public Shared Function GetThermocoupleTypeCatalogSymbol(wglt As WireGasketLugThermocouple) As String
            ' Reads the property from the passed sensor, so passing Nothing raises a
            ' NullReferenceException.
            If Not wglt.ThermocoupleType = ProbeTypes.TCType.Types.Unknown Then
                Return wglt.ThermocoupleType.ToString
            Else
                Return "X"
            End If
        End Function

        Public Shared Function GetThermocoupleTypeCatalogOption(ByVal optionId As String, wglt As WireGasketLugThermocouple) As CatalogOption
            Dim catalogOption As New CatalogOption(optionId)
            ' Unlike the style helper, this takes the whole sensor and reads its ThermocoupleType,
            ' rather than taking the enum value directly.
            Dim item = New CatalogOptionItem("ThermocoupleType", GetThermocoupleTypeCatalogSymbol(wglt))
            catalogOption.Items.Add(item)
            Return catalogOption
        End Function

#End Region ' Thermocouple Type

#Region "WRG Gasket Material"

        ''' <summary>
        ''' None is 0, so it is the field default and the FillFromObjectGraph fallback. Other maps
        ''' to symbol "X" with an empty name. Neither value appears in GetGasketMaterialTypesList.
        ''' </summary>
        Public Enum GasketMaterialTypes
            None = 0
            Other = 1
            Copper = 10
            Steel = 20
        End Enum

        ''' <summary>
        ''' The stored material is independent of Style. Changing the style does not apply
        ''' GetStandardGasketMaterialType, so callers must do that themselves if they want the
        ''' standard material.
        ''' </summary>
        Private _gasketMaterialType As GasketMaterialTypes

        Public Property GasketMaterialType As GasketMaterialTypes
            Get
                Return _gasketMaterialType
            End Get
            Set(value As GasketMaterialTypes)
                _gasketMaterialType = value
            End Set
        End Property

        ''' <summary>
        ''' RingTerminal and SpadeLug default to Steel. Every other style, including Unknown,
        ''' defaults to Copper.
        ''' </summary>
        Public Shared Function GetStandardGasketMaterialType(ByVal style As WireGasketLugThermocouple.Styles) As WireGasketLugThermocouple.GasketMaterialTypes
            ' Example: SpadeLug gives Steel, while Shim, HoseClamp or Unknown give Copper.
            Select Case style
                Case Styles.RingTerminal, Styles.SpadeLug
                    Return GasketMaterialTypes.Steel
                Case Else
                    Return GasketMaterialTypes.Copper
            End Select
        End Function

        Public Shared Function GetGasketMaterialTypeString(ByVal type As WireGasketLugThermocouple.GasketMaterialTypes) As String
            ' Returns the member name, such as "Copper", which is the same text used as the Code
            ' in GetGasketMaterialTypeCatalogOption.
            Return type.ToString
        End Function

        ''' <summary>
        ''' Only Copper and Steel are listed, because None and Other are skipped. The standard
        ''' material for the style gets " (Std)". Example: RingTerminal gives "Copper", "Steel
        ''' (Std)", while Wire gives "Copper (Std)", "Steel".
        ''' </summary>
        Public Shared Function GetGasketMaterialTypesList(ByVal style As WireGasketLugThermocouple.Styles) As List(Of GenericObject)
            Dim list As New List(Of GenericObject)
            ' Computed once per call, so every entry is compared against the same standard
            ' material.
            Dim standardType As WireGasketLugThermocouple.GasketMaterialTypes = GetStandardGasketMaterialType(style)
            For Each type As WireGasketLugThermocouple.GasketMaterialTypes In [Enum].GetValues(GetType(WireGasketLugThermocouple.GasketMaterialTypes))
                ' With And, both comparisons always run. The filter leaves only Copper and Steel.
                If type <> WireGasketLugThermocouple.GasketMaterialTypes.None And type <> WireGasketLugThermocouple.GasketMaterialTypes.Other Then
                    Dim catalogOption As CatalogOptionItem = WireGasketLugThermocouple.GetGasketMaterialTypeCatalogOption(type, style)
                    ' Description comes from the catalog option, so Steel carries the
                    ' nickel-plated note when the style is RingTerminal or SpadeLug. Id holds the
                    ' enum value itself.
                    list.Add(New GenericObject With {.Id = type, .Name = catalogOption.Name & If(standardType = type, " (Std)", String.Empty), .Description = catalogOption.Description})
                End If
            Next
            Return list
        End Function

        ''' <summary>
        ''' None maps to "Z" with name "N/A". Other keeps "X" with an empty name. The nickel-plated
        ''' note is added to Steel only for ring and spade lugs.
        ''' </summary>
        Public Shared Function GetGasketMaterialTypeCatalogOption(gasketMaterialType As WireGasketLugThermocouple.GasketMaterialTypes, style As WireGasketLugThermocouple.Styles) As CatalogOptionItem
            ' Other reaches the end unmatched and keeps these defaults.
            Dim catalogSymbol As String = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty
            Select Case gasketMaterialType
                Case [GasketMaterialTypes].None
                    catalogSymbol = "Z"
                    name = "N/A"
                Case GasketMaterialTypes.Copper
                    catalogSymbol = "C"
                    name = "Copper"
                Case [GasketMaterialTypes].Steel
                    catalogSymbol = "S"
                    name = "Steel"
                    ' Only the Steel case looks at the style. Copper and None ignore it.
                    Select Case style
                        Case Styles.RingTerminal, Styles.SpadeLug
                            description = "Standard material for ring/spade lugs is nickel-plated steel."
                    End Select
            End Select
            ' Code is the member name, such as "Steel", not the display name.
            Return New CatalogOptionItem With {.Code = gasketMaterialType.ToString, .CatalogSymbol = catalogSymbol, .Name = name, .Description = description}
        End Function

        Public Shared Function GetGasketMaterialCatalogOption(ByVal optionId As String, gasketMaterialType As GasketMaterialTypes, style As WireGasketLugThermocouple.Styles) As CatalogOption
            Dim catalogOption As New CatalogOption(optionId)
            ' Only the symbol is kept. Example: Steel gives "S" with any style, and None gives
            ' "Z".
            Dim catalogSymbol As String = GetGasketMaterialTypeCatalogOption(gasketMaterialType, style).CatalogSymbol
            Dim item As New CatalogOptionItem("GasketMaterial", catalogSymbol)
            catalogOption.Items.Add(item)
            Return catalogOption
        End Function

#End Region ' Gasket Material

#Region "Hose Clamp Style"

#End Region ' Hose Clamp Style

#Region "Hose Clamp Size"

#End Region ' Hose Clmap Size

#Region "Bolt Diameter"

        ''' <summary>
        ''' May be Nothing. ObjectGraph writes it only when it is set.
        ''' </summary>
        Private _boltDiameterCatalogOption As CatalogOptionItem

        Public Property BoltDiameterCatalogOption As CatalogOptionItem
            Get
                Return _boltDiameterCatalogOption
            End Get
            Set(value As CatalogOptionItem)
                _boltDiameterCatalogOption = value
            End Set
        End Property

        ''' <summary>
        ''' Backs OtherBoltDiameterCatalogOption despite the different name. It is serialized under
        ''' the property's name, not the field's.
        ''' </summary>
        Private _otherBoltDiameter As String

        Public Property OtherBoltDiameterCatalogOption As String
            Get
                Return _otherBoltDiameter
            End Get
            Set(value As String)
                _otherBoltDiameter = value
            End Set
        End Property

        ''' <summary>
        ''' Two fixed bolt sizes. "#10" keeps the same name in every unit standard, while the 1/4
        ''' size is formatted in the given standard. SortIndex already follows insertion order, so
        ''' sorting matters only if entries are added out of order.
        ''' </summary>
        Public Shared Function GetAllBoltDiameterCatalogOptions(unitStandard As LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.UnitStandards, sorted As Boolean) As List(Of CatalogOptionItem)
            Dim list As New List(Of CatalogOptionItem)
            ' "#10" is a fixed label that does not go through GetDimensionString, so it reads the
            ' same in every unit standard.
            list.Add(New CatalogOptionItem With {.SortIndex = 1, .CatalogSymbol = "A", .Code = "A", .Name = "#10"})
            ' In VB, 1 / 4 is floating-point division, so GetDimensionString receives 0.25, not
            ' the integer 0.
            list.Add(New CatalogOptionItem With {.SortIndex = 2, .CatalogSymbol = "C", .Code = "C", .Name = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.GetDimensionString(unitStandard, 1 / 4)})
            If sorted Then
                ' The lambda orders by SortIndex alone. The two indexes differ, so the result is
                ' fully determined.
                list.Sort(Function(ByVal x As CatalogOptionItem, ByVal y As CatalogOptionItem)
                              Return x.SortIndex.CompareTo(y.SortIndex)
                          End Function)
            End If
            Return list
        End Function

#End Region ' Bolt Diameter

#Region "Wire Insulation (Lead Wire)"

        ''' <summary>
        ''' Unknown is 0, so it is the field default and the FillFromObjectGraph fallback.
        ''' </summary>
        Public Enum WireInsulationTypes
            Unknown = 0
            FiberglassBraid = 20
            FiberglassBraid_HT = 21
            FiberglassBraid_SSOverbraid = 22
            FEPTeflon = 40
            Kapton = 50
        End Enum

        Private _wireInsulationType As WireInsulationTypes

        Public Property WireInsulationType As WireInsulationTypes
            Get
                Return _wireInsulationType
            End Get
            Set(ByVal value As WireInsulationTypes)
                _wireInsulationType = value
            End Set
        End Property

        ''' <summary>
        ''' Written to JSON only when non-empty. It reads back as String.Empty when absent.
        ''' </summary>
        Private _otherWireInsulationType As String

        Public Property OtherWireInsulationType As String
            Get
                Return _otherWireInsulationType
            End Get
            Set(ByVal value As String)
                _otherWireInsulationType = value
            End Set
        End Property

        Public Shared Function GetWireInsulationTypesList() As List(Of GenericObject)
        End Function

        Public Shared Function GetWireInsulationTypeCatalogOption(ByVal wireInsulationType As WireInsulationTypes) As CatalogOptionItem
        End Function

        Public Shared Function GetWireInsulationTypesDescription(tc As ThermocoupleProperties, displaySettings As DisplaySettings) As String
        End Function

        Public Shared Function GetWireInsulationTypesCatalogOptionByCode(ByVal catalogOptionCode As String) As CatalogOptionItem
        End Function

        ''' <summary>
        ''' Unlike the string fields, this is always written to JSON, even when False.
        ''' </summary>
        Private _wireInsulationIsStranded As Boolean

        Public Property WireInsulationIsStranded As Boolean
            Get
                Return _wireInsulationIsStranded
            End Get
            Set(ByVal value As Boolean)
                _wireInsulationIsStranded = value
            End Set
        End Property

        Public Shared Function GetWireInsulationCatalogOption(ByVal optionId As String, tc As ThermocoupleProperties) As CatalogOption
        End Function

#End Region ' Wire Insulation (Lead Wire)

#Region "Catalog Options"

        ''' <summary>
        ''' Delegates to StandardSensor, passing this sensor.
        ''' </summary>
        Public Shared Function GetOptionsCatalogOption(ByVal optionId As String, wglt As WireGasketLugThermocouple) As CatalogOption
            Return StandardSensor.GetOptionsCatalogOption(optionId, wglt)
        End Function

        Public Shared Function GetOptions(sorted As Boolean) As List(Of CatalogOptionItem)
            Dim list As New List(Of CatalogOptionItem)
            Return list
        End Function

        Public Shared Function GetOption(optionItemCode As String) As CatalogOptionItem
            Dim list = GetOptions(False)
            Return CatalogOption.GetCatalogOptionItemByCode(list, optionItemCode)
        End Function

        ''' <summary>
        ''' GetOptions returns an empty list, so this is true only when SelectedOptions has no
        ''' entries.
        ''' </summary>
        Public ReadOnly Property AllSensorOptionsSelected As Boolean
            Get
                Dim list = GetOptions(False)
                Return SelectedOptions.Count = list.Count
            End Get
        End Property

#End Region 'Catalog Options

#Region " Section "

        ''' <summary>
        ''' The section symbol is always "1D" under option id "1", whatever the style.
        ''' </summary>
        Public Function SectionCatalogOption() As CatalogOption
            ' The option id "1" is fixed here, not taken as a parameter like the shared option
            ' helpers.
            Dim catalogOption As New CatalogOption("1")
            Dim item = New CatalogOptionItem("Section", "1D")
            catalogOption.Items.Add(item)
            Return catalogOption
        End Function

        ''' <summary>
        ''' Holds only the section option. The style, thermocouple type and gasket material options
        ''' come from the shared functions above, which this list does not call.
        ''' </summary>
        Public Overrides Function GetCatalogOptions() As List(Of CatalogOption)
            Dim value As New List(Of CatalogOption)
            value.Add(SectionCatalogOption())
            Return value
        End Function

#End Region ' Section

#Region "WRG Thermocouple Description"

        Public Overrides ReadOnly Property Description(displaySettings As DisplaySettings) As String
            Get
                Dim list As New List(Of String)
                If Not ThermocoupleType = ProbeTypes.TCType.Types.Unknown Then
                End If
                Dim value As String = TextUtil.JoinFromListOfString(list, "; ")
                Return value
            End Get
        End Property

#End Region ' WRG Thermocouple Description

#Region "Constructors"

        ''' <summary>
        ''' The category passed to the base marks this sensor as a WireGasketLugThermocouple.
        ''' </summary>
        Public Sub New()
            MyBase.New(ISensor.SensorCategories.WireGasketLugThermocouple)
        End Sub

#End Region ' Constructors

#Region " JSON Conversion "

        ''' <summary>
        ''' XmlIgnore keeps XmlSerializer away from the JObject. The parameterless form uses an
        ''' empty prefix, so keys are unprefixed.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                ' The base class builds the object first, and this class adds its keys to it. The
                ' prefix goes in front of every key: with "S1_", Style is stored as "S1_Style".
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                ' Enums are stored as member names, not numbers. FillFromObjectGraph parses those
                ' names back by the same keys.
                jObj(keyPrefix & "Style") = Style.ToString
                jObj(keyPrefix & "ThermocoupleType") = ThermocoupleType.ToString
                jObj(keyPrefix & "GasketMaterialType") = GasketMaterialType.ToString
                ' Nested as a JObject produced by the item itself. The key is left out entirely
                ' when no bolt diameter is set.
                If BoltDiameterCatalogOption IsNot Nothing Then jObj(keyPrefix & "BoltDiameterCatalogOption") = BoltDiameterCatalogOption.ObjectGraph
                ' Skipped for Nothing and for empty strings alike, so both read back as
                ' String.Empty.
                If Not String.IsNullOrEmpty(OtherBoltDiameterCatalogOption) Then jObj(keyPrefix & "OtherBoltDiameterCatalogOption") = OtherBoltDiameterCatalogOption
                jObj(keyPrefix & "WireInsulationType") = WireInsulationType.ToString
                If Not String.IsNullOrEmpty(OtherWireInsulationType) Then jObj(keyPrefix & "OtherWireInsulationType") = OtherWireInsulationType
                ' Always written, read from the backing field. FillFromObjectGraph reads it back
                ' with a default of False.
                jObj(keyPrefix & "WireInsulationIsStranded") = _wireInsulationIsStranded
                Return jObj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
            ' Uses the same empty prefix as the parameterless ObjectGraph, so the keys line up.
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            ' The base fields are restored first, with the same prefix, mirroring the order in
            ' which ObjectGraph writes them.
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' Unknown is passed to ParseEnum as the fallback value. The backing field is assigned
            ' directly, bypassing the setter.
            _style = Helper.ParseEnum(GetType(Styles), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Style"), Styles.Unknown)
            _thermocoupleType = Helper.ParseEnum(GetType(ProbeTypes.TCType.Types), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ThermocoupleType"), ProbeTypes.TCType.Types.Unknown)
            ' The fallback is None, not the style's standard material.
            _gasketMaterialType = Helper.ParseEnum(GetType(GasketMaterialTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "GasketMaterialType"), GasketMaterialTypes.None)
            ' The nested object is read as text and then re-parsed with JObject.Parse, which
            ' throws if the text is not a valid JSON object.
            Dim boltDiameter As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "BoltDiameterCatalogOption", String.Empty)
            ' When the key is absent, the field is not reset. A reused instance keeps its earlier
            ' bolt diameter, while a new one stays Nothing.
            If Not String.IsNullOrEmpty(boltDiameter) Then
                _boltDiameterCatalogOption = New CatalogOptionItem
                _boltDiameterCatalogOption.FillFromObjectGraph(JObject.Parse(boltDiameter))
            End If
            ' A missing key yields String.Empty rather than Nothing.
            _otherBoltDiameter = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OtherBoltDiameterCatalogOption", String.Empty)
            _wireInsulationType = Helper.ParseEnum(GetType(WireInsulationTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WireInsulationType"), WireInsulationTypes.Unknown)
            _otherWireInsulationType = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OtherWireInsulationType", String.Empty)
            ' The value, with False as its default, is passed through TextUtil.ParseBool to get
            ' the stored Boolean.
            _wireInsulationIsStranded = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WireInsulationIsStranded", False))
        End Sub

#End Region ''JSON Conversion
    End Class

End Namespace
