' Models a standard temperature sensor assembly that can be set up as an RTD, thermocouple, beaded
' thermocouple or bimetal sensor. It holds one part object per construction element and switches
' on SensorType to choose which part supplies length, diameter, element type, descriptions,
' catalog codes and serialized data. Derived properties such as wire counts, lead-wire defaults
' and armor fittings combine those parts with ConfigurationType and the cold-end termination taken
' from Sensor. Shared helpers turn enum values and diameters into display strings and catalog
' symbols, and GetCatalogOptions assembles them into numbered catalog options. ObjectGraph and
' FillFromObjectGraph mirror each other by keying each part's JSON under its type name, and the
' fill sets ConfigurationType, and through it IsSanitary, before deciding whether to read sanitary
' data.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AugmentedProtectionTubes
Imports LANDAVEL.Apps.Common.Core.Engineering.Sensors.SanitarySensorCalculator
Imports LANDAVEL.Apps.Common.Core.Engineering.Services
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Data
Imports SensorTypes = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ISensor.SensorTypes
Imports ElementTypes = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ISensor.ElementTypes

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors

    ''' <summary>
    ''' Standard temperature sensor
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class StandardSensor
        Inherits Sensor

#Region "Enumerations"

        ''' <summary>
        ''' Only Sanitary is treated specially by the ConfigurationType setter. ObjectGraph writes
        ''' the member name rather than its number, so renaming a member changes saved data, and
        ''' FillFromObjectGraph parses the name back with RemoteMount as its default.
        ''' </summary>
        Enum ConfigurationTypes
            Unknown = 0
            RemoteMount = 100
            DirectMount = 200
            QuickConnect = 300
            WhipStyle = 400
            FastTrax = 500
            Transmitter = 600
            Sanitary = 700
            SinteringTC = 800
        End Enum

        ''' <summary>
        ''' GetInsulatorMaterialString and GetInsulatorMaterialCatalogSymbol turn these members into
        ''' text. Unknown yields String.Empty from both, while Other has its own display label and
        ''' the catalog symbol X.
        ''' </summary>
        Enum InsulatorMaterials
            Unknown = 0
            MagnesiumOxide = 1
            AluminumOxide = 2
            Kapton = 3
            Teflon = 4
            Fiberglass = 5
            Fiberglass_HT = 6
            Hafnia = 7
            Other = 10000
        End Enum

        ''' <summary>
        ''' GetWireSizeString renders each known size as its gauge number followed by AWG; Unknown
        ''' yields String.Empty.
        ''' </summary>
        Enum WireSizes
            Unknown = 0
            AWG13 = 1
            AWG16 = 2
            AWG18 = 3
            AWG24 = 4
        End Enum

#End Region




#Region "Properties"

        'Special Property Notes:
        'Length and Diameter are aliases for the specific sub-type length and diameter properties.

        Default Public Overrides ReadOnly Property TypeName(shortForm As Boolean) As String
            Get
                ' Forwards unchanged to Sensor, so this class adds no wording of its own to the
                ' type name.
                Return MyBase.TypeName(shortForm)
            End Get
        End Property

        ''' <summary>
        ''' Any chosen sensor type makes the sensor drawable; only Unknown blocks drawing, whatever
        ''' the configuration or the state of the part objects.
        ''' </summary>
        Public Overrides ReadOnly Property CanBeDrawn() As Boolean
            Get
                If Me.SensorType = ISensor.SensorTypes.Unknown Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Pushes the type into the four parts whose behaviour depends on it. The per-type property
        ''' objects and the sanitary data are not updated, and this class's own SensorType is not
        ''' assigned here.
        ''' </summary>
        Public Overrides Sub InitializeSensorType(sensorType As ISensor.SensorTypes)
            _measuringJunctionProperties.SensorType = sensorType
            _leadWireProperties.SensorType = sensorType
            _armorProperties.SensorType = sensorType
            _transitionProperties.SensorType = sensorType
        End Sub

        ''' <summary>
        ''' The configuration picks branches in StandardLeadWireLength, UseLongLeadWire and
        ''' WireCount, and it decides whether ConfigurationType marks the sensor as sanitary.
        ''' </summary>
        Private _configurationType As ConfigurationTypes
        Public Property ConfigurationType() As ConfigurationTypes
            Get
                Return _configurationType
            End Get
            Set(ByVal value As ConfigurationTypes)
                _configurationType = value
                ' Keeps IsSanitary in step with the configuration: Sanitary turns it on and any
                ' other value turns it off. That setter in turn pushes the flag into the
                ' thermocouple and RTD property objects.
                Me.IsSanitary = (value = ConfigurationTypes.Sanitary)
            End Set
        End Property

        ''' <summary>
        ''' Each per-type property object is created in the constructor. A replacement assigned
        ''' through one of these setters keeps its own IsSanitary value until the IsSanitary setter
        ''' runs again.
        ''' </summary>
        Private _tcProperties As ThermocoupleProperties
        Public Property Thermocouple() As ThermocoupleProperties
            Get
                Return _tcProperties
            End Get
            Set(ByVal value As ThermocoupleProperties)
                _tcProperties = value
            End Set
        End Property

        Private _rtdProperties As RTDProperties
        Public Property RTD() As RTDProperties
            Get
                Return _rtdProperties
            End Get
            Set(ByVal value As RTDProperties)
                _rtdProperties = value
            End Set
        End Property

        Private _btcProperties As BeadedThermocoupleProperties
        Public Property BeadedThermocouple() As BeadedThermocoupleProperties
            Get
                Return _btcProperties
            End Get
            Set(ByVal value As BeadedThermocoupleProperties)
                _btcProperties = value
            End Set
        End Property

        Private _bimetalProperties As BimetalProperties
        Public Property Bimetal() As BimetalProperties
            Get
                Return _bimetalProperties
            End Get
            Set(ByVal value As BimetalProperties)
                _bimetalProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Read from whichever part matches SensorType; bimetal is always reported as single and
        ''' any other type as Unknown. WireCount and the sanitary element-type catalog option both
        ''' rely on this value.
        ''' </summary>
        Public Overrides ReadOnly Property ElementType() As ElementTypes
            Get
                Select Case Me.SensorType
                    Case SensorTypes.RTD
                        Return _rtdProperties.ElementType

                    Case SensorTypes.Thermocouple
                        Return _tcProperties.ElementType

                    Case SensorTypes.BeadedThermocouple
                        Return _btcProperties.ElementType

                    Case SensorTypes.Bimetal
                        Return ElementTypes._Single


                    Case Else
                        Return ElementTypes.Unknown

                End Select
            End Get
        End Property

        ''' <summary>
        ''' This part is written and read only for RTD and thermocouple graphs, and it supplies
        ''' option 6 of the sanitary catalog.
        ''' </summary>
        Private _measuringJunctionProperties As MeasuringJunctionProperties
        Public Property MeasuringJunction() As MeasuringJunctionProperties
            Get
                Return _measuringJunctionProperties
            End Get
            Set(ByVal value As MeasuringJunctionProperties)
                _measuringJunctionProperties = value
            End Set
        End Property

        ''' <summary>
        ''' The lead-wire part feeds HasLeadWire, the PVC coil cord case of HasArmor, and the
        ''' bare-wire checks in WireCount and UseLongLeadWire.
        ''' </summary>
        Private _leadWireProperties As LeadWireProperties
        Public Property LeadWire() As LeadWireProperties
            Get
                Return _leadWireProperties
            End Get
            Set(ByVal value As LeadWireProperties)
                _leadWireProperties = value
            End Set
        End Property

        ''' <summary>
        ''' A lead wire counts as present whenever its type is anything but None; its length plays
        ''' no part in this test.
        ''' </summary>
        Public ReadOnly Property HasLeadWire() As Boolean
            Get
                Return _leadWireProperties.LeadWireType <> LeadWireProperties.LeadWireTypes.None
            End Get
        End Property

        ''' <summary>
        ''' A termination with neither bare ends nor a connector returns 1 before the sensor type is
        ''' examined. For thermocouples and RTDs the configuration decides: WhipStyle gives 60,
        ''' RemoteMount 36, and anything else 4.5. Beaded thermocouples defer to their own part. For
        ''' bimetal or Unknown no Case matches, so the getter ends without a Return and VB yields 0.
        ''' </summary>
        Public ReadOnly Property StandardLeadWireLength() As Double
            Get

                'Note: bimetal has no color code provision/no lead wire

                If Not Me.ColdEndTermination.IsBareEnds And Not Me.ColdEndTermination.IsConnector Then
                    Return 1
                End If

                Select Case Me.SensorType
                    Case SensorTypes.Thermocouple, SensorTypes.RTD

                        Select Case Me.ConfigurationType
                            Case ConfigurationTypes.WhipStyle
                                Return 60
                            Case ConfigurationTypes.RemoteMount
                                Return 36
                            Case Else
                                Return 4.5
                        End Select

                    Case SensorTypes.BeadedThermocouple
                        Return Me.BeadedThermocouple.StandardLeadWireLength
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Recomputed on every read from the current sensor type and, for RTDs, from the standard
        ''' insulator material.
        ''' </summary>
        Public ReadOnly Property StandardLeadWireType() As LeadWireProperties.LeadWireTypes
            Get
                Return StandardSensor.GetStandardLeadWireType(Me)
            End Get
        End Property

        ''' <summary>
        ''' Both thermocouple kinds always default to the single lead-wire type named in the first
        ''' Case. RTDs derive their default from the standard insulator material: each fiberglass
        ''' grade maps to the braid of the same grade, the film material maps to the same-named lead
        ''' wire, and every other material, Unknown included, falls to Case Else. Bimetal and
        ''' Unknown sensors fall through to None.
        ''' </summary>
        Public Shared Function GetStandardLeadWireType(s As StandardSensor) As LeadWireProperties.LeadWireTypes

            Select Case s.SensorType
                Case SensorTypes.Thermocouple, SensorTypes.BeadedThermocouple
                    Return LeadWireProperties.LeadWireTypes.Kapton

                Case SensorTypes.RTD

                    Select Case StandardSensor.GetStandardInsulatorMaterial(s)
                        Case InsulatorMaterials.Fiberglass
                            Return LeadWireProperties.LeadWireTypes.FiberglassBraid
                        Case InsulatorMaterials.Fiberglass_HT
                            Return LeadWireProperties.LeadWireTypes.FiberglassBraid_HT
                        Case InsulatorMaterials.Kapton
                            Return LeadWireProperties.LeadWireTypes.Kapton
                        Case Else
                            Return LeadWireProperties.LeadWireTypes.Teflon
                    End Select

            End Select

            Return LeadWireProperties.LeadWireTypes.None

        End Function

        ''' <summary>
        ''' Counts separate lead-wire runs. A termination with neither bare ends nor a connector
        ''' gives 1 at once. An RTD gets 2 only with a lead wire whose SeparateLeadWires flag is
        ''' set. A thermocouple or beaded thermocouple with a lead wire gets its element-type
        ''' number, read straight from its own part rather than from ElementType. Every other case,
        ''' including no lead wire, ends at 1.
        ''' </summary>
        Public ReadOnly Property LeadWireCount() As Integer
            Get

                ' VB And evaluates both operands, so both termination flags are read even when the
                ' first one already decides the result.
                If Not Me.ColdEndTermination.IsBareEnds And Not Me.ColdEndTermination.IsConnector Then
                    Return 1
                End If

                Select Case Me.SensorType
                    Case SensorTypes.RTD
                        If Me.HasLeadWire And _
                           _rtdProperties.SeparateLeadWires Then
                            Return 2
                        End If

                    Case SensorTypes.Thermocouple

                        If Me.HasLeadWire Then
                            Return GetElementTypeNumber(_tcProperties.ElementType)
                        End If

                    Case SensorTypes.BeadedThermocouple

                        If Me.HasLeadWire Then
                            Return GetElementTypeNumber(_btcProperties.ElementType)
                        End If
                End Select

                Return 1
            End Get
        End Property

        ''' <summary>
        ''' The checks run in order and the first True wins. Beaded thermocouples, sensors without a
        ''' lead wire, bare lead wire, RemoteMount with bare-end termination, unarmored lead wire
        ''' and flexible armor on an RTD all give True. Example: an armored thermocouple with
        ''' flexible armor, DirectMount and a connector termination passes every test without a
        ''' Return and ends at False.
        ''' </summary>
        Public ReadOnly Property UseLongLeadWire() As Boolean
            Get
                'Note: bimetal has no color code provision

                If Me.SensorType = SensorTypes.BeadedThermocouple Then
                    Return True
                End If

                If Me.HasLeadWire Then
                    'If bare wires, use long lead wire
                    If Me.LeadWire.IsBareWire Then
                        Return True
                    End If

                    'If Remote-Mount style cord with bare end termination, same as Transmitter, use long lead wire
                    If Me.ConfigurationType = ConfigurationTypes.RemoteMount AndAlso Me.ColdEndTermination.IsBareEnds Then
                        Return True
                    End If

                    If Not Me.HasArmor Then
                        Return True
                    ElseIf Me.Armor.IsFlex AndAlso Me.SensorType = SensorTypes.RTD Then
                        Return True
                    End If

                Else
                    Return True
                End If

                Return False
            End Get
        End Property


        Private _armorProperties As ArmorProperties
        Public Property Armor() As ArmorProperties
            Get
                Return _armorProperties
            End Get
            Set(ByVal value As ArmorProperties)
                _armorProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Armor counts as present for a real armor type, and also when the lead wire is a PVC coil
        ''' cord even though ArmorType is None. In that case both descriptions include the armor
        ''' text.
        ''' </summary>
        Public ReadOnly Property HasArmor() As Boolean
            Get
                Return _armorProperties.ArmorType <> ArmorProperties.ArmorTypes.None Or _leadWireProperties.IsPVCCoilCord
            End Get
        End Property

        ''' <summary>
        ''' Requires a standard transition. When there is one, flexible armor gets an adapter and
        ''' ArmorHasBellSpring covers rigid armor, so at most one of the two properties is True;
        ''' without a standard transition both are False.
        ''' </summary>
        Public ReadOnly Property ArmorHasAdapter() As Boolean
            Get

                If CBool(Me.Transition.TransitionTypeIsStandard) And Me.Armor.IsFlex Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Public ReadOnly Property ArmorHasBellSpring() As Boolean
            Get

                If CBool(Me.Transition.TransitionTypeIsStandard) And Not Me.Armor.IsFlex Then
                    Return True
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' True only for an armored sensor ending in a connector that is neither a quick connector
        ''' nor a miniature plug, and even then only when the armor is not flexible. AndAlso stops
        ''' at the first False, so the plug checks are skipped for unarmored sensors.
        ''' </summary>
        Public Overrides ReadOnly Property HasCableClampBushing() As Boolean
            Get

                With Me.ColdEndTermination

                    If Me.HasArmor AndAlso
                         .IsConnector AndAlso
                        Not .PlugJackTypeIsQuickConnector AndAlso
                        Not .PlugJackTypeIsMiniature Then

                        Return Not Me.Armor.IsFlex

                    End If

                End With

                Return False
            End Get
        End Property

        Private _transitionProperties As TransitionProperties
        Public Property Transition() As TransitionProperties
            Get
                Return _transitionProperties
            End Get
            Set(ByVal value As TransitionProperties)
                _transitionProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Any transition type other than None counts, and it gates the transition entry in both
        ''' descriptions.
        ''' </summary>
        Public ReadOnly Property HasTransition() As Boolean
            Get
                Return _transitionProperties.TransitionType <> TransitionProperties.TransitionTypes.None
            End Get
        End Property

        ''' <summary>
        ''' Mod binds tighter than =, and = binds tighter than And, so this reads as RTD And
        ''' (WireCount Mod 3 = 0). WireCount is evaluated even for other types because And does not
        ''' short-circuit. Example: an RTD whose WireCount is 6 gets 3 prongs, and one whose
        ''' WireCount is 4 gets 2.
        ''' </summary>
        Public Overrides ReadOnly Property ConnectorPlugProngCount() As Integer
            Get
                'If RTD and WireCount is multiple of 3, 3-point, else default 2
                Return If(Me.SensorType = SensorTypes.RTD And Me.WireCount Mod 3 = 0, 3, 2)
            End Get
        End Property

        ''' <summary>
        ''' With noHtml set, only aluminum oxide and hafnia have plain-text forms, since they are
        ''' the only entries with subscript markup. Every other material, and those two when noHtml
        ''' is False, goes through the second Select. Unknown matches nothing and returns
        ''' String.Empty. Example: Hafnia with shortForm True and noHtml False gives
        ''' HfO&lt;sub&gt;2&lt;/sub&gt;.
        ''' </summary>
        Public Shared Function GetInsulatorMaterialString(material As InsulatorMaterials, shortForm As Boolean, noHtml As Boolean) As String


            If noHtml Then
                Select Case material
                    Case InsulatorMaterials.AluminumOxide
                        Return If(shortForm, "Alum. Oxide", "Aluminum Oxide [Al2O3]")

                    Case InsulatorMaterials.Hafnia
                        Return If(shortForm, "HfO2", "Hafnia [HfO2]")
                End Select
            End If

            Select Case material

                Case InsulatorMaterials.AluminumOxide
                    Return If(shortForm, "Al<sub>2</sub>O<sub>3</sub>", "Aluminum Oxide [Al<sub>2</sub>O<sub>3</sub>]")

                Case InsulatorMaterials.Fiberglass
                    Return "Fiberglass"

                Case InsulatorMaterials.Fiberglass_HT
                    Return If(shortForm, "HT Fiberglass", "Hi Temp Fiberglass")

                Case InsulatorMaterials.Kapton
                    Return "Kapton"

                Case InsulatorMaterials.MagnesiumOxide
                    Return If(shortForm, "MgO", "Magnesium Oxide [MgO]")

                Case InsulatorMaterials.Teflon
                    Return "Teflon"

                Case InsulatorMaterials.Hafnia
                    Return If(shortForm, "HfO<sub>2</sub>", "Hafnia [HfO<sub>2</sub>]")

                Case InsulatorMaterials.Other
                    Return If(shortForm, "Other", "(Other)")
            End Select

            Return String.Empty

        End Function

        ''' <summary>
        ''' Only aluminum oxide, hafnia and Other carry a catalog symbol. Magnesium oxide, the film
        ''' and fiberglass insulators, and Unknown all return String.Empty.
        ''' </summary>
        Public Shared Function GetInsulatorMaterialCatalogSymbol(material As InsulatorMaterials) As String

            Select Case material
                Case InsulatorMaterials.AluminumOxide
                    Return "A"

                Case InsulatorMaterials.Hafnia
                    Return "H"

                Case InsulatorMaterials.Other
                    Return "X"
            End Select

            Return String.Empty

        End Function

        ''' <summary>
        ''' RTDs choose their material from the maximum tip temperature in °F and the element
        ''' construction type; thermocouples let their whole property object decide. Every other
        ''' type gets Unknown. GetStandardLeadWireType depends on this for its RTD branch.
        ''' </summary>
        Public Shared Function GetStandardInsulatorMaterial(s As StandardSensor) As InsulatorMaterials
            Select Case s.SensorType
                Case SensorTypes.RTD
                    Return RTDProperties.GetStandardInsulatorMaterial(s.EnvironmentProperties.MaxTempAtTipF, s.RTD.ElementConstructionType)
                Case SensorTypes.Thermocouple
                    Return ThermocoupleProperties.GetStandardInsulatorMaterial(s.Thermocouple)
            End Select

            Return InsulatorMaterials.Unknown
        End Function

        Public Shared Function GetWireSizeString(wireSize As WireSizes) As String

            Select Case wireSize
                Case WireSizes.AWG13
                    Return "13 AWG"
                Case WireSizes.AWG16
                    Return "16 AWG"
                Case WireSizes.AWG18
                    Return "18 AWG"
                Case WireSizes.AWG24
                    Return "24 AWG"
            End Select

            Return String.Empty

        End Function

        ''' <summary>
        ''' For an RTD with a lead wire whose SeparateLeadWires flag is set, the count is the
        ''' wire-configuration number alone. Otherwise that number is multiplied by the element-type
        ''' number; an element number of 2 and a configuration number of 3 give 6. Thermocouples of
        ''' both kinds give the element number times 2 when they are unarmored, bare-wired or
        ''' RemoteMount, and a flat 2 otherwise. Bimetal and Unknown also give 2.
        ''' </summary>
        Public Overrides ReadOnly Property WireCount() As Integer
            Get
                Select Case Me.SensorType
                    Case SensorTypes.RTD
                        If Me.HasLeadWire AndAlso _
                            Me.RTD.SeparateLeadWires Then
                            Return RTDProperties.GetWireConfigurationNumber(Me.RTD.WireConfiguration)
                        End If

                        Return GetElementTypeNumber(Me.ElementType) * RTDProperties.GetWireConfigurationNumber(Me.RTD.WireConfiguration)

                    Case SensorTypes.Thermocouple, SensorTypes.BeadedThermocouple
                        If Not Me.HasArmor OrElse _
                            Me.LeadWire.IsBareWire OrElse _
                            Me.ConfigurationType = ConfigurationTypes.RemoteMount Then
                            Return GetElementTypeNumber(Me.ElementType) * 2
                        End If
                End Select

                Return 2

            End Get
        End Property

        ''' <summary>
        ''' Nullable, so an unset length is Nothing and can be told apart from a real zero.
        ''' </summary>
        Private _stemImageLength As Double?
        Public Property StemImageLength() As Double?
            Get
                Return _stemImageLength
            End Get
            Set(ByVal value As Double?)
                _stemImageLength = value
            End Set
        End Property

        ''' <summary>
        ''' Length comes from whichever part matches the sensor type; for bimetal it is the stem
        ''' length. For Unknown no Case matches, so the getter ends without a Return and VB yields
        ''' 0.
        ''' </summary>
        Public ReadOnly Property Length() As Double
            Get
                Select Case Me.SensorType
                    Case SensorTypes.Bimetal
                        Return Me.Bimetal.StemLength

                    Case SensorTypes.RTD
                        Return Me.RTD.Length

                    Case SensorTypes.Thermocouple
                        Return Me.Thermocouple.Length

                    Case SensorTypes.BeadedThermocouple
                        Return Me.BeadedThermocouple.Length

                End Select
            End Get
        End Property

        ''' <summary>
        ''' Diameter is read from a different member for each type: the stem diameter, the tube
        ''' diameter, the sheath outside diameter or the insulator outside diameter. Unknown yields
        ''' VB's default of 0. GetOutsideDiameterCatalogOption turns this value into a catalog
        ''' symbol.
        ''' </summary>
        Public Overrides ReadOnly Property Diameter() As Double
            Get
                Select Case Me.SensorType
                    Case SensorTypes.Bimetal
                        Return Me.Bimetal.StemDiameter

                    Case SensorTypes.RTD
                        Return Me.RTD.TubeDiameter

                    Case SensorTypes.Thermocouple
                        Return Me.Thermocouple.OutsideDiameter

                    Case SensorTypes.BeadedThermocouple
                        Return Me.BeadedThermocouple.InsulatorOD

                End Select
            End Get
        End Property


        ''' <summary>
        ''' Beaded thermocouple and Unknown get a new empty list, so the display list is empty for
        ''' them and GetStandardDiameterCatalogSymbol returns X. The isSanitary flag only changes
        ''' the RTD and thermocouple lists.
        ''' </summary>
        Public Shared Function GetStandardDiameterValues(sensorType As SensorTypes, isSanitary As Boolean) As List(Of Double)

            Select Case sensorType
                Case SensorTypes.Bimetal
                    Return BimetalProperties.GetStemDiameterValues

                Case SensorTypes.RTD
                    Return RTDProperties.GetStandardTubeDiameterValues(isSanitary)

                Case SensorTypes.Thermocouple
                    Return ThermocoupleProperties.GetStandardOutsideDiameterValues(isSanitary)

            End Select

            Return New List(Of Double)
        End Function

        'Returns a list of standard diameters in selected unit system, with option to highlight the standard
        Public Shared Function GetStandardDiametersList(sensorType As SensorTypes, unitStandard As EngineeringUtil.UnitStandards, standardValue As Double, isSanitary As Boolean) As List(Of GenericObject)
            ' Passes Nothing for both bounds, so every standard diameter of the type is listed.
            Return GetStandardDiametersList(sensorType, unitStandard, standardValue, Nothing, Nothing, isSanitary)
        End Function

        ''' <summary>
        ''' Builds one GenericObject per standard diameter, with Id holding the inch value and Name
        ''' the label in the chosen unit system. A bound that is Nothing, zero or negative is
        ''' ignored; otherwise values above maxValue or below minValue are left out. Example: with
        ''' maxValue 0.25 and minValue 0, a 0.375 entry is dropped and a 0.125 entry is kept. The
        ''' entry equal to standardValue gets (Std) appended.
        ''' </summary>
        Public Shared Function GetStandardDiametersList(sensorType As SensorTypes, unitStandard As EngineeringUtil.UnitStandards, standardValue As Double, maxValue As Double?, minValue As Double?, isSanitary As Boolean) As List(Of GenericObject)

            Dim sensorDiameters As List(Of Double) = StandardSensor.GetStandardDiameterValues(sensorType, isSanitary)

            ' This is the inch value of 6 mm. It is compared by exact equality against the list
            ' entries, so it matches only if the list holds exactly this converted value.
            Dim d12mmEnglish As Double = EngineeringUtil.ConvertMillimetersToInches(6)

            Dim diameters As New List(Of GenericObject)

            ' A standard value of 0 means none was given. 0.25 is then treated as the standard, so
            ' a 0.25 entry is tagged (Std).
            If standardValue = 0.0 Then
                standardValue = 0.25
            End If

            For Each d In sensorDiameters

                Dim add As Boolean = True

                If maxValue IsNot Nothing Then

                    If d > maxValue.Value And maxValue.Value > 0.0 Then
                        add = False
                    End If

                End If

                If add And minValue IsNot Nothing Then
                    If d < minValue.Value And minValue.Value > 0.0 Then
                        add = False
                    End If
                End If

                If add Then
                    Dim sStandard = If(d = standardValue, " (Std)", String.Empty)

                    '6mm (12.mm)
                    If d = d12mmEnglish And unitStandard = EngineeringUtil.UnitStandards.English Then
                        ' In English units this entry is labelled in millimetres and never gets
                        ' (Std), even when it equals standardValue.
                        diameters.Add(New GenericObject With {.Id = d, .Name = "6 mm"})
                    ElseIf d = 0.25 And unitStandard = EngineeringUtil.UnitStandards.Metric Then
                        ' In metric units the 0.25 entry is labelled from the fixed value
                        ' 0.23622047 at two decimals rather than from d. Id still holds 0.25, so a
                        ' selection maps back to the inch value.
                        diameters.Add(New GenericObject With {.Id = d, .Name = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.Metric, 0.23622047, 2) & sStandard})
                    Else
                        'Display with specified unit
                        diameters.Add(New GenericObject With {.Id = d, .Name = EngineeringUtil.GetDimensionString_Precise(unitStandard, d) & sStandard})
                    End If
                End If

            Next

            Return diameters

        End Function

        'Returns bimetal stem diameter, thermocouple or element sheath diameter catalog symbol
        Public Shared Function GetStandardDiameterCatalogSymbol(sensorType As SensorTypes, diameter As Double, isSanitary As Boolean) As String
            Dim d12mmEnglish As Double = EngineeringUtil.ConvertMillimetersToInches(6) 'Note: special case for 6mm / 12mm diameter...

            'Round to Pass [B]
            'e.g. TC's use custom shape in polish tube, feed diameter through as rounded value, result TC is Round To Pass [B]
            diameter = EngineeringObject.RoundedInchesValue_Precise(diameter)

            ' The list entries are rounded the same way before Contains compares them by exact
            ' equality. Values not in the standard list get "X".
            Dim sensorDiameters As List(Of Double) = StandardSensor.GetStandardDiameterValues(sensorType, isSanitary).ConvertAll(AddressOf EngineeringObject.RoundedInchesValue_Precise)

            'If standard...
            If sensorDiameters.Contains(diameter) Then

                ' Matching is exact equality on doubles. 0.313, 0.188 and 0.063 sit beside 0.3125,
                ' 0.1875 and 0.0625 so that either rounded form gives the same symbol. The first matching
                ' Case wins.
                Select Case diameter

                    Case 0.5
                        Return "P"

                    Case 0.375
                        Return "A"

                    Case 0.3125, 0.313
                        Return "Y"

                    Case 0.25
                        Return "B"

                    ' VB allows a computed Case value. Rounding it the same way as diameter makes
                    ' the two comparable. Because 0.25 is tested earlier, a diameter of exactly
                    ' 0.25 always gets B.
                    Case EngineeringObject.RoundedInchesValue_Precise(d12mmEnglish)
                        Return "R"

                    Case 0.1875, 0.188
                        Return "C"

                    Case 0.125
                        Return "D"

                    Case 0.0625, 0.063
                        Return "E"

                    Case 0.04
                        Return "F"

                End Select

            End If

            ' Reached for a diameter that is not in the rounded standard list, and for a listed
            ' diameter that none of the Cases names.
            Return "X"
        End Function

        ''' <summary>
        ''' Combines the diameter symbol with the sanitary reduced-tip prefix, so a sanitary sensor
        ''' with a reduced tip and a 0.25 diameter gives RB. When the symbol contains X, which
        ''' includes RX, the item also carries the rounded diameter as an English dimension, so the
        ''' custom size is spelled out.
        ''' </summary>
        Public Shared Function GetOutsideDiameterCatalogOption(optionId As String, s As StandardSensor) As CatalogOption

            Dim option_ As New CatalogOption(optionId)

            Dim sc = StandardSensor.GetStandardDiameterCatalogSymbol(s.SensorType, s.Diameter, s.IsSanitary)

            If s.IsSanitary Then
                If s.MeasuringJunction.IsReducedTipType Then
                    sc = "R" & sc
                End If
            End If

            Dim coi As New CatalogOptionItem("OD", sc)

            If coi.CatalogSymbol.Contains("X") Then
                coi.Description = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, EngineeringObject.RoundedInchesValue_Precise(s.Diameter))
            End If

            option_.Items.Add(coi)

            Return option_

        End Function

        ''' <summary>
        ''' Maps the fitting's process NPT size to a maximum diameter by exact equality on doubles:
        ''' 1/8 gives 1/4, 1/4 gives 0.315, and 3/8 gives 7/16. Sizes 1/2, 3/4 and 1 share an empty
        ''' Case, and like any unlisted size they return 0.
        ''' </summary>
        Public ReadOnly Property MaxDiameterForProcessNPTSize() As Double
            Get

                Dim npt = Me.AttachingDevice.ProcessNPTSize

                Dim dia As Double = 0

                Select Case npt
                    Case 1 / 8.0
                        dia = 1 / 4.0

                    Case 1 / 4.0
                        dia = 0.315

                    Case 3 / 8.0
                        dia = 7 / 16.0

                    Case 1 / 2.0, 3 / 4.0, 1

                End Select

                Return dia

            End Get
        End Property

        Public ReadOnly Property MaxDiameterForBayonetAdapter() As Double
            Get

                Dim npt = Me.AttachingDevice.ProcessNPTSize

                Dim dia As Double = 0

                Return dia

            End Get
        End Property

        ''' <summary>
        ''' Builds the Options catalog entry from tagging, the fixed selected options and free-text
        ''' custom options. A tag type whose item symbol is X counts as other tagging: its
        ''' description goes into a shared text list instead of being added at once. Any other tag
        ''' type except None is added as it is. Custom options text is also listed, and is added as
        ''' its own item only when tagging is not other.
        ''' </summary>
        Public Shared Function GetOptionsCatalogOption(optionId As String, s As Sensor) As CatalogOption

            Dim option_ As New CatalogOption(optionId)

            Dim otherTagging As Boolean = False
            Dim otherOptions As Boolean = False
            Dim otherOptionsList As New List(Of String)

            'Handle TagType
            Dim coi As CatalogOptionItem

            'Tagging
            coi = AssemblyItemTaggingProperties.GetTagTypeCatalogOptionItem(s.TaggingProperties.TagType, s.TaggingProperties.OtherTagType)

            ' In this branch coi keeps holding the tagging item, because the custom-options lookup
            ' below is skipped whenever otherTagging is True. The final ElseIf depends on that to
            ' add the tagging item.
            If coi.CatalogSymbol = "X" Then
                otherTagging = True

                otherOptionsList.Add("Other Tagging: " & coi.Description)

            ElseIf s.TaggingProperties.TagType <> AssemblyItemTaggingProperties.TagTypes.None Then
                option_.Items.Add(coi)
            End If

            'Fixed Selected Options
            For Each o In s.SelectedOptions
                option_.Items.Add(o)
            Next

            'Custom Options
            'Handle Assembly-Defined Options

            'CustomOptions: Option(s)-1: 
            Dim co As String = Trim(s.CustomOptions)
            ' Trim turns Nothing into an empty string, so a missing value and a blank value both
            ' skip this block.
            If Not String.IsNullOrEmpty(co) Then
                otherOptions = True

                otherOptionsList.Add("Custom Options: " & co)

                'Load custom options into 'Other' item? [Other]
                If Not otherTagging Then
                    coi = AssemblyItem.GetCustomOptionsCatalogOptionItem(s)

                    If coi IsNot Nothing Then
                        option_.Items.Add(coi)
                    End If
                End If

            End If

            'Handle Other Options Item Now
            If otherTagging And otherOptions Then

                coi = New CatalogOptionItem("Options", String.Empty, "X")
                coi.ShortName = "Options"
                coi.Description = TextUtil.JoinFromListOfString(otherOptionsList, "; ")

                option_.Items.Add(coi)

            ElseIf otherTagging Then
                option_.Items.Add(coi)
            End If

            Return option_

        End Function

        ''' <summary>
        ''' Returns every option the sensor type offers, not only the selected ones. Bimetal takes
        ''' its list from BimetalProperties, with the silicone-free option added when the dial is
        ''' filled with liquid silicone. RTDs and thermocouples get standard, premium and ISO
        ''' calibration, and RTDs also get CVD calibration. Every type then gets CE marking; all but
        ''' beaded thermocouples add bar code and MTR, and both thermocouple kinds add the lot and
        ''' material calibrations.
        ''' </summary>
        Public Shared Function GetSensorOptions(s As StandardSensor, sorted As Boolean) As List(Of CatalogOptionItem)
            'Catalog option Item identifications
            'CE
            'BarCode
            'Cal S
            'Cal 3
            'Cal 5

            'SensorType_BarCode [5]
            '2755_5Point [6]
            '2755_10Point [7]
            'SensorType_CE [13]

            Dim options As New List(Of CatalogOptionItem)

            Select Case s.SensorType
                Case SensorTypes.Bimetal
                    With s.Bimetal
                        Dim selectedOptions As New List(Of BimetalProperties.Options)

                        If .DialFillType = BimetalProperties.DialFillTypes.Liquid_Silicone Then
                            selectedOptions.Add(BimetalProperties.Options.SiliconeFree)
                        End If

                        options = BimetalProperties.GetOptionsList(selectedOptions)
                    End With

                Case SensorTypes.RTD, SensorTypes.Thermocouple

                    'Standard Calibration
                    options.Add(New CatalogOptionItem() With {.SortIndex = 10, .SelectionGroup = 1, .GroupName = "Calibration", .CatalogSymbol = "5", .Code = "CAL_PROBE_STD", .Name = "Standard Calibration Report", .Description = "Corrections data is provided for each calibration point only. AMS 2750F/G compliant." _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"Note", "Specify calibration points below."}, {"RequireCalibrationPoints", True}, {"RequireCalibrationContacts", True}} _
                                    })

                    'Premium Calibration
                    options.Add(New CatalogOptionItem() With {.SortIndex = 11, .SelectionGroup = 1, .GroupName = "Calibration", .CatalogSymbol = "6", .Code = "CAL_PROBE_PREM", .Name = "Premium Calibration Report", .Description = "Corrections data is provided for entire temperature range. Increments specified by customer. AMS 2750F/G compliant." _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"Note", "Specify calibration start/end range and report interval below."}, {"RequireCalibrationRange", True}, {"RequireCalibrationReportInterval", True}, {"RequireCalibrationContacts", True}} _
                                    })

                    'Guide 17025 Calibration
                    options.Add(New CatalogOptionItem() With {.SortIndex = 31, .SelectionGroup = 1, .GroupName = "ISOCalibration", .CatalogSymbol = "8", .Code = "CAL_GUIDE17025", .Name = "Guide ISO 17025 Calibration" _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"Note", "Specify calibration points below."}, {"RequireCalibrationPoints", True}, {"RequireCalibrationContacts", True}} _
                                    })

                    'CVD Calibration            
                    If s.SensorType = SensorTypes.RTD Then
                        'Premium Calibration (CVD)
                        options.Add(New CatalogOptionItem() With {.SortIndex = 31, .SelectionGroup = 1, .GroupName = "Calibration", .CatalogSymbol = "6C", .Code = "CAL_CVD_PREM", .Name = "Premium CVD Calibration" _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"Note", "Standard calibration points will be listed below."}, {"UseStandardCalibrationPoints", True}, {"RequireCalibrationContacts", True}} _
                                    })
                    End If

            End Select

            'CE Marking
            options.Add(New CatalogOptionItem() With {.SortIndex = 100, .SelectionGroup = 4, .GroupName = "Identification", .CatalogSymbol = "7", .Code = "CE_MARKING", .Name = "CE Marking"})

            ' The MTR description checks sanitary status first: sanitary sensors describe wetted
            ' parts whatever their type. Otherwise thermocouples and RTDs get their own wording
            ' and bimetal keeps an empty description.
            If s.SensorType <> SensorTypes.BeadedThermocouple Then

                Dim mtrDescription As String = String.Empty

                If s.IsSanitary Then
                    mtrDescription = "Wetted parts"
                Else
                    If s.SensorType = SensorTypes.Thermocouple Then
                        mtrDescription = "Sheath / Tubing / Measuring Junction components"
                    ElseIf s.SensorType = SensorTypes.RTD Then
                        mtrDescription = "Sheath / Tubing / Tip"
                    End If
                End If

                'Bar Code Label
                options.Add(New CatalogOptionItem() With {.SortIndex = 101, .SelectionGroup = 5, .GroupName = "Identification", .CatalogSymbol = "9", .Code = "BAR_CODE", .Name = "Bar Code"})

                'Mill Test Report            
                options.Add(New CatalogOptionItem() With {.SortIndex = 10000, .SelectionGroup = 6, .GroupName = "Traceability", .CatalogSymbol = "M", .Code = "MTR", .Name = "MTR", .Description = mtrDescription})
            End If

            'Lot Calibration (TC, BTC only)
            If s.SensorType = SensorTypes.Thermocouple Or s.SensorType = SensorTypes.BeadedThermocouple Then
                'Standard Lot Calibration
                options.Add(New CatalogOptionItem() With {.SortIndex = 20, .SelectionGroup = 1, .GroupName = "Calibration", .CatalogSymbol = "5L", .Code = "CAL_LOT_STD", .Name = "Standard Lot Calibration Report", .Description = "AMS 2750F/G compliant." _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"Note", "Specify calibration points below."}, {"RequireCalibrationPoints", True}, {"RequireCalibrationContacts", True}} _
                                    })

                'Premium Lot Calibration
                options.Add(New CatalogOptionItem() With {.SortIndex = 21, .SelectionGroup = 1, .GroupName = "Calibration", .CatalogSymbol = "6L", .Code = "CAL_LOT_PREM", .Name = "Premium Lot Calibration Report" _
                                    , .Description = "Corrections data is provided for entire temperature range. AMS 2750F/G compliant." _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"Note", "Specify calibration points below."}, {"RequireCalibrationPoints", True}, {"RequireCalibrationReportInterval", True}, {"RequireCalibrationContacts", True}} _
                                    })

                'Material Calibration                
                options.Add(New CatalogOptionItem() With {.SortIndex = 30, .SelectionGroup = 1, .GroupName = "Calibration", .CatalogSymbol = "5M", .Code = "CAL_MAT", .Name = "Material Calibration Report" _
                                    , .Attributes = New Dictionary(Of String, Object) From {{"RequireCalibrationContacts", True}} _
                                    })

            End If

            ' List.Sort is not stable, so items that share a SortIndex, such as the ISO and CVD
            ' calibrations at 31, may come out in either order. Without sorting, items keep the
            ' order in which they were added.
            If sorted Then
                options.Sort(Function(x, y) x.SortIndex.CompareTo(y.SortIndex))
            End If

            Return options

        End Function

        ''' <summary>
        ''' Builds the full unsorted option list on each call and looks the item up by its Code, for
        ''' example CAL_LOT_STD.
        ''' </summary>
        Public Shared Function GetSensorOption(s As StandardSensor, optionItemCode As String) As CatalogOptionItem
            Return CatalogOption.GetCatalogOptionItemByCode(GetSensorOptions(s, False), optionItemCode)
        End Function

        ''' <summary>
        ''' Only the counts are compared: the result is True when SelectedOptions holds as many
        ''' items as the sensor type offers, whatever those items are.
        ''' </summary>
        Public ReadOnly Property AllSensorOptionsSelected() As Boolean
            Get
                Return (Me.SelectedOptions.Count = GetSensorOptions(Me, False).Count)
            End Get
        End Property

        ''' <summary>
        ''' Setting this flag also pushes it into the thermocouple and RTD property objects; the
        ''' beaded thermocouple and bimetal objects are not updated. The setter needs both objects
        ''' to exist, which the constructor arranges.
        ''' </summary>
        Private _isSanitary As Boolean
        Public Property IsSanitary() As Boolean
            Get
                Return _isSanitary
            End Get
            Set(ByVal value As Boolean)
                _isSanitary = value

                _tcProperties.IsSanitary = value
                _rtdProperties.IsSanitary = value
            End Set
        End Property

        ''' <summary>
        ''' Sanitary data is written and read back only while IsSanitary is True. It supplies the
        ''' cap style, cap size and polish catalog options.
        ''' </summary>
        Private _sanitaryProperties As SanitaryProperties
        Public Property Sanitary() As SanitaryProperties
            Get
                Return _sanitaryProperties
            End Get
            Set(ByVal value As SanitaryProperties)
                _sanitaryProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Sensor-type symbol for the sanitary catalog. RTDs use their RTD-type symbol, with a 3
        ''' prefix for three-wire configurations; thermocouples use their thermocouple-type symbol;
        ''' every other type stays X.
        ''' </summary>
        Public Shared Function GetSanitarySensorTypeCatalogOption(optionId As String, s As StandardSensor) As CatalogOption

            Dim option_ As New CatalogOption(optionId)

            Dim sensorTypeCatSymbol As String = "X"

            Select Case s.SensorType

                Case SensorTypes.RTD
                    sensorTypeCatSymbol = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.RTDProperties.GetRTDTypeCatalogSymbol(s.RTD.RTDType)

                    If s.RTD.WireConfiguration = RTDProperties.WireConfigurations.Wire_3 Then
                        sensorTypeCatSymbol = "3" & sensorTypeCatSymbol
                    End If

                Case SensorTypes.Thermocouple
                    sensorTypeCatSymbol = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ThermocoupleProperties.GetThermocoupleTypeCatalogSymbol(s.Thermocouple)

            End Select

            Dim coi As New CatalogOptionItem("SensorType", sensorTypeCatSymbol)

            option_.Items.Add(coi)

            Return option_

        End Function

        ''' <summary>
        ''' Single elements give 1 and dual elements give 2. Bimetal always reports single, so it
        ''' gets 1; any other element type stays X.
        ''' </summary>
        Public Shared Function GetSanitarySensorElementTypeCatalogOption(optionId As String, s As StandardSensor) As CatalogOption

            Dim option_ As New CatalogOption(optionId)

            Dim elementTypeCatSymbol As String = "X"

            Select Case s.ElementType
                Case ElementTypes._Single
                    elementTypeCatSymbol = "1"

                Case ElementTypes.Dual
                    elementTypeCatSymbol = "2"

            End Select

            Dim coi As New CatalogOptionItem("ElementType", elementTypeCatSymbol)

            option_.Items.Add(coi)

            Return option_

        End Function

        ''' <summary>
        ''' The lead-wire symbol is followed by the rounded length and an inch mark. FiberglassBraid
        ''' gives 1. The film type gives 5 and the fluoropolymer type gives 3, switched to 9 and 7
        ''' with one specific flex armor type. None gives Z with no length, and any other type gives
        ''' X plus the length. Example: the type giving 3 at a length of 36 produces 336".
        ''' </summary>
        Public Shared Function GetSanitarySensorLeadWireCatalogOption(optionId As String, s As StandardSensor) As CatalogOption

            Dim option_ As New CatalogOption(optionId)

            '-Z-
            '-0-
            '-1-
            '-3-
            '-3X-
            '-5-
            '-5X-

            Dim lwCatSymbol As String = "X"

            Select Case s.LeadWire.LeadWireType

                Case LeadWireProperties.LeadWireTypes.None
                    lwCatSymbol = "Z"

                Case LeadWireProperties.LeadWireTypes.FiberglassBraid
                    lwCatSymbol = "1"

                Case LeadWireProperties.LeadWireTypes.Kapton
                    lwCatSymbol = "5"

                    If s.Armor.ArmorType = ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_WHT Then
                        lwCatSymbol = "9"
                    End If

                Case LeadWireProperties.LeadWireTypes.Teflon
                    lwCatSymbol = "3"

                    If s.Armor.ArmorType = ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_WHT Then
                        lwCatSymbol = "7"
                    End If

            End Select

            If s.LeadWire.LeadWireType <> LeadWireProperties.LeadWireTypes.None Then
                ' The Double is joined in its default string form, so 36.0 appears as 36 and 4.5
                ' as 4.5, using the current culture's decimal separator.
                Dim l As Double = EngineeringObject.RoundedInchesValue_Precise(s.LeadWire.Length)
                lwCatSymbol &= l & """"
            End If

            Dim coi As New CatalogOptionItem("LeadWire", lwCatSymbol)

            option_.Items.Add(coi)

            Return option_

        End Function

        Public ReadOnly Property SanitarySectionCatalogOption() As CatalogOption
            Get

                ' This section item is always the same and always sits under option id 1, at the
                ' head of the sanitary catalog list.
                Dim option_ As New CatalogOption("1")

                Dim coi As New CatalogOptionItem("Section", "4S")

                option_.Items.Add(coi)

                Return option_

            End Get
        End Property

        ''' <summary>
        ''' Sanitary sensors and every bimetal sensor share catalog series 4. Non-sanitary RTDs use
        ''' series 3 and both thermocouple kinds use 1. An Unknown sensor gets a default
        ''' CatalogInfo.
        ''' </summary>
        Public Overrides Function GetCatalogInfo() As CatalogInfo
            With Me
                If .IsSanitary OrElse .SensorType = SensorTypes.Bimetal Then
                    Return New CatalogInfo("SC", "4", "Sanitary Sensor")

                Else
                    Select Case .SensorType

                        Case SensorTypes.RTD
                            Return New CatalogInfo("SC", "3", "RTD")

                        Case SensorTypes.Thermocouple, SensorTypes.BeadedThermocouple
                            Return New CatalogInfo("SC", "1", "Thermocouple")

                    End Select
                End If

            End With

            Return New CatalogInfo()

        End Function

        ''' <summary>
        ''' The sanitary branch builds options 1 to 14 here, adding material and length as 5 and 7
        ''' only for RTDs and thermocouples. Otherwise the part object supplies the leading options
        ''' and this method appends cold-end and Options under ids that follow them: 14 and 15 for
        ''' RTDs, 10 and 11 for sintering thermocouples, 13 and 14 for other thermocouples, only 9
        ''' for beaded thermocouples, and nothing extra for bimetal.
        ''' </summary>
        Public Overrides Function GetCatalogOptions() As List(Of CatalogOption)
            With Me
                Dim options As New List(Of CatalogOption)


                'SANITARY
                If .IsSanitary Then
                    'Standard Options

                    options.Add(.SanitarySectionCatalogOption)
                    options.Add(GetSanitarySensorTypeCatalogOption("2", Me))
                    options.Add(GetSanitarySensorElementTypeCatalogOption("3", Me))
                    options.Add(GetOutsideDiameterCatalogOption("4", Me))

                    If .SensorType = SensorTypes.RTD Then
                        options.Add(RTDProperties.GetTubeMaterialCatalogOption("5", .RTD))
                    ElseIf .SensorType = SensorTypes.Thermocouple Then
                        options.Add(ThermocoupleProperties.GetSheathMaterialCatalogOption("5", .Thermocouple))
                    End If

                    options.Add(MeasuringJunctionProperties.GetCatalogOption("6", .MeasuringJunction))


                    If .SensorType = SensorTypes.RTD Then
                        options.Add(RTDProperties.GetLengthCatalogOption("7", .RTD))
                    ElseIf .SensorType = SensorTypes.Thermocouple Then
                        options.Add(ThermocoupleProperties.GetLengthCatalogOption("7", .Thermocouple))
                    End If

                    options.Add(SanitaryProperties.GetCapStyleCatalogOption("8", .Sanitary))
                    options.Add(SanitaryProperties.GetCapSizeCatalogOption("9", .Sanitary))
                    options.Add(SanitaryProperties.GetPolishCatalogOption("10", .Sanitary))
                    options.Add(GetSanitarySensorLeadWireCatalogOption("11", Me))
                    options.Add(TransitionProperties.GetCatalogOption("12", .Transition, .EnvironmentProperties))
                    options.Add(LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetCatalogOption("13", .ColdEndTermination))
                    options.Add(GetOptionsCatalogOption("14", Me))

                Else
                    Select Case .SensorType

                        Case SensorTypes.RTD
                            options.AddRange(.RTD.GetCatalogOptions(Me))
                            options.Add(LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetCatalogOption("14", .ColdEndTermination))
                            options.Add(GetOptionsCatalogOption("15", Me))

                        Case SensorTypes.Thermocouple


                            options.AddRange(.Thermocouple.GetCatalogOptions(Me))

                            'Cold-End no insulated sleeving component
                            If .Thermocouple.IsSintering Then
                                options.Add(LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetCatalogOption("10", .ColdEndTermination))
                                options.Add(GetOptionsCatalogOption("11", Me))

                            Else
                                options.Add(LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetCatalogOption("13", .ColdEndTermination))
                                options.Add(GetOptionsCatalogOption("14", Me))
                            End If

                        Case SensorTypes.BeadedThermocouple
                            options.AddRange(.BeadedThermocouple.GetCatalogOptions(Me))
                            options.Add(GetOptionsCatalogOption("9", Me))

                        Case SensorTypes.Bimetal
                            options.AddRange(.Bimetal.GetCatalogOptions(Me))

                    End Select
                End If

                Return options

            End With

        End Function

        ''' <summary>
        ''' Joins labelled parts with semicolons in a fixed order: the part text first, then
        ''' Fitting, Lead Wire, Armor and Trans when present, and Cold-End always last. Example: an
        ''' RTD with a fitting and a lead wire but no armor or transition gives its RTD text;
        ''' Fitting[...]; Lead Wire[...]; Cold-End[...]. An Unknown sensor starts directly at the
        ''' optional parts.
        ''' </summary>
        Public Overrides ReadOnly Property Description(displaySettings As DisplaySettings) As String
            Get
                With Me

                    Dim components As New List(Of String)

                    'Sensor
                    Select Case .SensorType

                        Case SensorTypes.RTD
                            components.Add(.RTD.Description(displaySettings))

                        Case SensorTypes.Thermocouple
                            components.Add(.Thermocouple.Description(displaySettings))

                        Case SensorTypes.BeadedThermocouple
                            components.Add(.BeadedThermocouple.Description(displaySettings))

                        Case SensorTypes.Bimetal
                            components.Add(.Bimetal.Description(displaySettings))
                    End Select

                    'Fitting
                    If .HasAttachingDevice Then
                        components.Add("Fitting[" & .AttachingDevice.Description(displaySettings) & "]")
                    End If

                    'Lead Wire
                    If .HasLeadWire Then
                        components.Add("Lead Wire[" & .LeadWire.Description(displaySettings) & "]")
                    End If

                    'Armor
                    If .HasArmor Then
                        components.Add("Armor[" & .Armor.Description(displaySettings) & "]")
                    End If

                    'Transition
                    If .HasTransition Then
                        components.Add("Trans[" & .Transition.Description(displaySettings) & "]")
                    End If

                    'Cold-End
                    components.Add("Cold-End[" & .ColdEndTermination.Description(displaySettings) & "]")


                    Dim sAssy As String = TextUtil.JoinFromListOfString(components, "; ")

                    Return sAssy

                End With
            End Get
        End Property

        ''' <summary>
        ''' Unlike Description, this has no labels, no fitting and no cold-end. The sensor text
        ''' comes from the shared per-type GetConstructionDescription, which receives noHtml; the
        ''' lead wire, armor and transition descriptions do not receive it.
        ''' </summary>
        Public ReadOnly Property ConstructionDescription(displaySettings As DisplaySettings, noHtml As Boolean) As String
            Get
                With Me

                    Dim components As New List(Of String)

                    'Sensor
                    Select Case .SensorType

                        Case SensorTypes.RTD
                            components.Add(RTDProperties.GetConstructionDescription(displaySettings, Me, noHtml))

                        Case SensorTypes.Thermocouple
                            components.Add(ThermocoupleProperties.GetConstructionDescription(displaySettings, Me, noHtml))

                        Case SensorTypes.BeadedThermocouple
                            components.Add(BeadedThermocoupleProperties.GetConstructionDescription(displaySettings, Me, noHtml))

                        Case SensorTypes.Bimetal
                            components.Add(BimetalProperties.GetConstructionDescription(displaySettings, Me, noHtml))
                    End Select

                    'Lead Wire
                    If .HasLeadWire Then
                        components.Add(.LeadWire.Description(displaySettings))
                    End If

                    'Armor
                    If .HasArmor Then
                        components.Add(.Armor.Description(displaySettings))
                    End If

                    'Transition
                    If .HasTransition Then
                        components.Add(.Transition.Description(displaySettings))
                    End If

                    Dim sAssy As String = TextUtil.JoinFromListOfString(components, "; ")

                    Return sAssy

                End With
            End Get
        End Property

        ''' <summary>
        ''' The parameterless constructor defaults to RemoteMount, the same value
        ''' FillFromObjectGraph supplies as its fallback.
        ''' </summary>
        Public Sub New()
            Me.New(ConfigurationTypes.RemoteMount)
        End Sub

        Public Sub New(configurationType As ConfigurationTypes)

            MyBase.New(ISensor.SensorCategories.StandardSensor)

            ' The field is written directly, bypassing the setter, so a sensor built with Sanitary
            ' keeps IsSanitary False until ConfigurationType is assigned through the property.
            _configurationType = configurationType

            ' Every part object is created up front, so the getters and the IsSanitary setter do
            ' not meet Nothing unless a caller assigns it later.
            _tcProperties = New ThermocoupleProperties
            _rtdProperties = New RTDProperties
            _btcProperties = New BeadedThermocoupleProperties
            _bimetalProperties = New BimetalProperties
            _sanitaryProperties = New SanitaryProperties()

            _measuringJunctionProperties = New MeasuringJunctionProperties
            _leadWireProperties = New LeadWireProperties
            _armorProperties = New ArmorProperties
            _transitionProperties = New TransitionProperties

        End Sub

        ''' <summary>
        ''' XmlIgnore keeps this JSON graph out of XML serialization. The parameterless form
        ''' delegates with an empty key prefix.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Public Overloads Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base graph, then adds ConfigurationType by name and one nested object
        ''' for each part that matters to the sensor type, keyed by the prefix plus the part's
        ''' runtime type name. RTDs and thermocouples write seven parts; beaded thermocouples write
        ''' only their own object, the fitting and the cold-end; bimetal writes only its own object
        ''' and the fitting. FillFromObjectGraph reads the same keys, so both lists must change
        ''' together.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

                jObj(keyPrefix & "ConfigurationType") = ConfigurationType.ToString

                Select Case SensorType
                    Case SensorTypes.RTD
                        jObj(keyPrefix & RTD.GetType().Name) = RTD.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & MeasuringJunction.GetType().Name) = MeasuringJunction.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & LeadWire.GetType().Name) = LeadWire.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Armor.GetType().Name) = Armor.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Transition.GetType().Name) = Transition.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & AttachingDevice.GetType().Name) = AttachingDevice.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Me.ColdEndTermination.GetType().Name) = Me.ColdEndTermination.ObjectGraph(keyPrefix)

                    Case SensorTypes.Thermocouple
                        jObj(keyPrefix & Thermocouple.GetType().Name) = Thermocouple.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & MeasuringJunction.GetType().Name) = MeasuringJunction.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & LeadWire.GetType().Name) = LeadWire.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Armor.GetType().Name) = Armor.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Transition.GetType().Name) = Transition.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & AttachingDevice.GetType().Name) = AttachingDevice.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Me.ColdEndTermination.GetType().Name) = Me.ColdEndTermination.ObjectGraph(keyPrefix)

                    Case SensorTypes.BeadedThermocouple
                        jObj(keyPrefix & BeadedThermocouple.GetType().Name) = BeadedThermocouple.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & AttachingDevice.GetType().Name) = AttachingDevice.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & Me.ColdEndTermination.GetType().Name) = Me.ColdEndTermination.ObjectGraph(keyPrefix)

                    Case SensorTypes.Bimetal
                        jObj(keyPrefix & Bimetal.GetType().Name) = Bimetal.ObjectGraph(keyPrefix)
                        jObj(keyPrefix & AttachingDevice.GetType().Name) = AttachingDevice.ObjectGraph(keyPrefix)

                End Select

                ' Sanitary data is written only while the flag is set, keyed by the type name of
                ' SanitaryProperties.
                If IsSanitary Then
                    jObj(keyPrefix & GetType(SanitaryProperties).Name) = Sanitary.ObjectGraph(keyPrefix)
                End If

                ' Selected options are stored for every sensor type, after the type-specific
                ' parts.
                jObj(keyPrefix & "SelectedOptions") = Me.SelectedOptionsObjectGraph

                Return jObj
            End Get
        End Property

        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Runs the base fill first, then sets ConfigurationType, whose setter also sets
        ''' IsSanitary; the sanitary block below depends on that order. Each part fills from the
        ''' JSON under the key ObjectGraph wrote, deserialized from the value ParseJSONObjectValue
        ''' returns. Key names come from the runtime types of the current part objects, so a part
        ''' replaced with another type would look under a different key.
        ''' </summary>
        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' RemoteMount is supplied as the default argument of the enum parse, and CInt converts
            ' the parsed result before the property setter runs.
            Me.ConfigurationType = CInt(Helper.ParseEnum(GetType(ConfigurationTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ConfigurationType"), ConfigurationTypes.RemoteMount))

            Select Case SensorType
                Case SensorTypes.RTD
                    Me.RTD.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _rtdProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.MeasuringJunction.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _measuringJunctionProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.LeadWire.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _leadWireProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.Armor.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _armorProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.Transition.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _transitionProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.AttachingDevice.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.AttachingDevice.GetType().Name, Nothing)), keyPrefix)
                    Me.ColdEndTermination.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.ColdEndTermination.GetType().Name, Nothing)), keyPrefix)

                Case SensorTypes.Thermocouple
                    Me.Thermocouple.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _tcProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.MeasuringJunction.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _measuringJunctionProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.LeadWire.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _leadWireProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.Armor.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _armorProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.Transition.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _transitionProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.AttachingDevice.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.AttachingDevice.GetType().Name, Nothing)), keyPrefix)
                    Me.ColdEndTermination.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.ColdEndTermination.GetType().Name, Nothing)), keyPrefix)

                Case SensorTypes.BeadedThermocouple
                    Me.BeadedThermocouple.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _btcProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.AttachingDevice.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.AttachingDevice.GetType().Name, Nothing)), keyPrefix)
                    Me.ColdEndTermination.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.ColdEndTermination.GetType().Name, Nothing)), keyPrefix)

                Case SensorTypes.Bimetal
                    Me.Bimetal.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _bimetalProperties.GetType().Name, Nothing)), keyPrefix)
                    Me.AttachingDevice.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.AttachingDevice.GetType().Name, Nothing)), keyPrefix)

            End Select

            If IsSanitary Then
                Me.Sanitary.FillFromObjectGraph(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & GetType(SanitaryProperties).Name, Nothing)), keyPrefix)
            End If

            ' Options are matched against the full list for the now-filled sensor. This must come
            ' after the parts are filled, because the type, sanitary flag and bimetal dial fill
            ' decide which options exist.
            FillOptionsFromObjectGraph(jObj, keyPrefix, GetSensorOptions(Me, False))

            Dim catOptions = GetCatalogOptions()

        End Sub

#End Region

    End Class

End Namespace
