' Holds the configurable attributes of one thermocouple: type, element count, limits of error,
' outside diameter, sheath and insulator materials, length, and a sintering flag with its nested
' sintering properties. Shared helpers turn these attributes into selection lists and into
' single-item catalog options. GetCatalogOptions then gathers those options into one ordered list.
' The IsSintering flag steers most branches: which material the sheath getter returns, which
' insulators are offered, which catalog positions are emitted, and whether the sheath or the
' sintering sub-object is written to and read from JSON. Catalog symbols fall back to "X" when a
' value has no standard code, and the option then carries descriptive text.
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Assemblies.Sensors

<Serializable()>
Public Class ThermocoupleProperties
    Inherits EngineeringObject

#Region " Is Sanitary "

    Private _isSanitary As Boolean
    Public Property IsSanitary() As Boolean
        Get
            Return Me._isSanitary
        End Get
        Set(ByVal value As Boolean)
            Me._isSanitary = value
        End Set
    End Property

#End Region

#Region " Thermocouple Type "

    Private _thermocoupleType As Engineering.Probes.ProbeTypes.TCType.Types
    Public Property ThermocoupleType() As Engineering.Probes.ProbeTypes.TCType.Types
        Get
            Return Me._thermocoupleType
        End Get
        Set(ByVal value As Engineering.Probes.ProbeTypes.TCType.Types)
            Me._thermocoupleType = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one entry per enum member except Unknown, in the order Enum.GetValues returns them,
    ''' which is ascending numeric value. Id holds the member name, so a selection can be parsed
    ''' back to the enum by name.
    ''' </summary>
    Public Shared Function GetThermocoupleTypesList() As List(Of GenericObject)
        Dim mList As New List(Of GenericObject)

        For Each t As Engineering.Probes.ProbeTypes.TCType.Types In System.Enum.GetValues(GetType(Engineering.Probes.ProbeTypes.TCType.Types)).Cast(Of Engineering.Probes.ProbeTypes.TCType.Types)().ToList()
            If t <> Engineering.Probes.ProbeTypes.TCType.Types.Unknown Then
                Dim mObject As New GenericObject
                With mObject
                    .Id = t.ToString
                    ' The display name is followed by a tab rendered for HTML, so this list is
                    ' meant for HTML output rather than plain text.
                    .Name = Engineering.Probes.ProbeTypes.TCType.GetTCType(t, String.Empty) & TextUtil.RenderTab(TextUtil.RenderAsTypes.Html)
                    .Description = Engineering.Probes.ProbeTypes.TCType.GetTypeObject(t).Description
                    mList.Add(mObject)
                End With
            End If
        Next

        Return mList

    End Function

    ''' <summary>
    ''' Only J, K and T count as sanitary. Every other member, Unknown included, returns False.
    ''' </summary>
    Public Shared Function GetThermocoupleTypeIsUsedInSanitary(ByVal tcType As Engineering.Probes.ProbeTypes.TCType.Types) As Boolean
        Select Case tcType
            Case Engineering.Probes.ProbeTypes.TCType.Types.J, Engineering.Probes.ProbeTypes.TCType.Types.K, Engineering.Probes.ProbeTypes.TCType.Types.T
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Only B, E, N, R and S count as sintering. This set does not overlap the sanitary set, and C
    ''' belongs to neither.
    ''' </summary>
    Public Shared Function GetThermocoupleTypeIsUsedInSintering(ByVal tcType As Engineering.Probes.ProbeTypes.TCType.Types) As Boolean
        Select Case tcType
            Case Engineering.Probes.ProbeTypes.TCType.Types.B, Engineering.Probes.ProbeTypes.TCType.Types.E, Engineering.Probes.ProbeTypes.TCType.Types.N, Engineering.Probes.ProbeTypes.TCType.Types.R, Engineering.Probes.ProbeTypes.TCType.Types.S
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The symbol is the enum member name, such as "K" for type K. Unknown maps to "X", the same
    ''' placeholder the other catalog symbol helpers use.
    ''' </summary>
    Public Shared Function GetThermocoupleTypeCatalogSymbol(ByVal tc As ThermocoupleProperties) As String
        If tc.ThermocoupleType <> Engineering.Probes.ProbeTypes.TCType.Types.Unknown Then
            Return tc.ThermocoupleType.ToString
        Else
            Return "X"
        End If
    End Function

    ''' <summary>
    ''' Wraps the type symbol as the only item of an option whose id is the catalog position the
    ''' caller passes in, such as "2".
    ''' </summary>
    Public Shared Function GetThermocoupleTypeCatalogOption(ByVal optionId As String, ByVal tc As ThermocoupleProperties) As CatalogOption
        Dim opt As New CatalogOption(optionId)
        Dim item As New CatalogOptionItem("ThermocoupleType", GetThermocoupleTypeCatalogSymbol(tc))
        opt.Items.Add(item)
        Return opt
    End Function

#End Region

#Region " Element Type "

    Private _elementType As ISensor.ElementTypes
    Public Property ElementType() As ISensor.ElementTypes
        Get
            Return Me._elementType
        End Get
        Set(ByVal value As ISensor.ElementTypes)
            Me._elementType = value
        End Set
    End Property

    ''' <summary>
    ''' Returns exactly these three element types in this order, whatever other members the enum may
    ''' have.
    ''' </summary>
    Public Shared Function GetElementTypesList() As List(Of ISensor.ElementTypes)
        Dim mList As New List(Of ISensor.ElementTypes)
        mList.Add(ISensor.ElementTypes._Single)
        mList.Add(ISensor.ElementTypes.Dual)
        mList.Add(ISensor.ElementTypes.Triple)
        Return mList
    End Function

#End Region

#Region " Limits of Error "

    Private _limitsOfError As LimitsOfErrorOptions
    Public Property LimitsOfError() As LimitsOfErrorOptions
        Get
            Return Me._limitsOfError
        End Get
        Set(ByVal value As LimitsOfErrorOptions)
            Me._limitsOfError = value
        End Set
    End Property
    ''' <summary>
    ''' The members are implicitly 0 and 1, so a new instance whose field has not been set reads as
    ''' Standard.
    ''' </summary>
    Public Enum LimitsOfErrorOptions As Integer
        Standard
        Special
    End Enum

    ''' <summary>
    ''' Returns the bare member name, which Description splices into text such as "Special Limits of
    ''' Error".
    ''' </summary>
    Public Shared Function GetLimitsOfErrorString(ByVal options As LimitsOfErrorOptions) As String
        Return options.ToString
    End Function

    ''' <summary>
    ''' Standard is always offered. Special is offered for every type except C. For example, K gives
    ''' [Standard, Special] and C gives [Standard].
    ''' </summary>
    Public Shared Function GetLimitsOfErrorList(ByVal tcType As Engineering.Probes.ProbeTypes.TCType.Types) As List(Of LimitsOfErrorOptions)
        Dim mList As New List(Of LimitsOfErrorOptions)
        mList.Add(LimitsOfErrorOptions.Standard)
        Dim noSpecial As New List(Of Engineering.Probes.ProbeTypes.TCType.Types)
        noSpecial.Add(Engineering.Probes.ProbeTypes.TCType.Types.C)
        If Not noSpecial.Contains(tcType) Then
            mList.Add(LimitsOfErrorOptions.Special)
        End If
        Return mList
    End Function

    ''' <summary>
    ''' The symbol encodes element count and limits of error together: Single gives 1 for Standard
    ''' or 3 for Special, Dual gives 2 or 4, and Triple gives 6 for Standard. Any other pairing
    ''' finds no matching inner case and ends at the "X" below. Triple with Special is one such
    ''' pairing.
    ''' </summary>
    Public Shared Function GetLimitsOfErrorCatalogSymbol(ByVal tc As ThermocoupleProperties) As String
        Select Case tc.ElementType
            Case ISensor.ElementTypes._Single
                Select Case tc.LimitsOfError
                    Case LimitsOfErrorOptions.Special
                        Return "3"
                    Case LimitsOfErrorOptions.Standard
                        Return "1"
                End Select
            Case ISensor.ElementTypes.Dual
                Select Case tc.LimitsOfError
                    Case LimitsOfErrorOptions.Special
                        Return "4"
                    Case LimitsOfErrorOptions.Standard
                        Return "2"
                End Select
            Case ISensor.ElementTypes.Triple
                Select Case tc.LimitsOfError
                    Case LimitsOfErrorOptions.Standard
                        Return "6"
                End Select
        End Select
        Return "X"
    End Function

    Public Shared Function GetLimitsOfErrorCatalogOption(ByVal optionId As String, ByVal tc As ThermocoupleProperties) As CatalogOption
        Dim opt As New CatalogOption(optionId)
        Dim item As New CatalogOptionItem("LimitsOfError", GetLimitsOfErrorCatalogSymbol(tc))
        opt.Items.Add(item)
        Return opt
    End Function

#End Region

#Region " Outside Diameter "

    Private _outsideDiameter As Double
    Public Property OutsideDiameter() As Double
        Get
            Return Me._outsideDiameter
        End Get
        Set(ByVal value As Double)
            Me._outsideDiameter = value
        End Set
    End Property

    ''' <summary>
    ''' Five sizes are always present. Non-sanitary adds four more, one of them 6 mm converted to
    ''' inches. Sort followed by Reverse yields descending order, so the sanitary list runs 0.375,
    ''' 0.25, 0.1875, 0.125, 0.0625, and the non-sanitary list starts at 0.5 and ends at 0.04.
    ''' </summary>
    Public Shared Function GetStandardOutsideDiameterValues(ByVal isSanitary As Boolean) As List(Of Double)
        Dim mList As New List(Of Double)
        mList.Add(0.375)
        mList.Add(0.25)
        mList.Add(0.1875)
        mList.Add(0.125)
        mList.Add(0.0625)
        If Not isSanitary Then
            mList.Add(0.5)
            mList.Add(0.3125)
            mList.Add(Engineering.Utilities.EngineeringUtil.ConvertMillimetersToInches(6))
            mList.Add(0.04)
        End If
        mList.Sort()
        mList.Reverse()
        Return mList
    End Function

#End Region

#Region " Sheath Material "

    Private _sheathMaterial As Engineering.Materials.Material
    Public Property SheathMaterial() As Engineering.Materials.Material
        Get
            ' For a sintering thermocouple whose tube material is known, the getter returns the
            ' tube material and ignores _sheathMaterial. The setter still writes _sheathMaterial,
            ' so a value set here stays hidden while that condition holds. And does not
            ' short-circuit, so _stcProperties must be non-null even when the thermocouple is not
            ' sintering; New guarantees this unless SinteringTC is set to Nothing.
            If Me.IsSintering And Me._stcProperties.TubeMaterial <> SinteringThermocoupleProperties.TubeMaterials.Unknown Then
                Return SinteringThermocoupleProperties.GetTubeMaterial(Me._stcProperties.TubeMaterial)
            Else
                Return Me._sheathMaterial
            End If
        End Get
        Set(ByVal value As Engineering.Materials.Material)
            Me._sheathMaterial = value
        End Set
    End Property
    ReadOnly Property HasSheathMaterial() As Boolean
        Get
            ' Checks the material the getter returns, which is the tube material for sintering
            ' with a known tube material.
            Dim mat As Engineering.Materials.Material = Me.SheathMaterial
            If mat IsNot Nothing Then
                Return Not String.IsNullOrEmpty(mat.Name)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The temperature is converted to °F, with unitStandard cast directly to a TemperatureUnits
    ''' value. Up to 1600 °F returns material 4, anything hotter returns material 33, and a missing
    ''' temperature returns material 4. For example, if the cast yields Celsius, 900 becomes 1652 °F
    ''' and selects 33.
    ''' </summary>
    Public Shared Function GetRecommendedSheathMaterial(ByVal unitStandard As Engineering.Utilities.EngineeringUtil.UnitStandards, ByVal maxTempAtTip As Double?) As Engineering.Materials.Material
        'Here we look at the maxTempAtTip temperature range for recommending a jacket material.
        If maxTempAtTip IsNot Nothing Then
            Dim maxTempAtTipF As Double = Engineering.Utilities.EngineeringUtil.ConvertTemp(maxTempAtTip, CType(unitStandard, Engineering.Utilities.EngineeringUtil.TemperatureUnits), Engineering.Utilities.EngineeringUtil.TemperatureUnits.DegF)
            If maxTempAtTipF <= 1600 Then
                Return EngineeringHelper.GetMaterial(4)
            ElseIf maxTempAtTipF <= 2000 Then
                Return EngineeringHelper.GetMaterial(33)
            Else
                Return EngineeringHelper.GetMaterial(33)
            End If
        Else
            Return EngineeringHelper.GetMaterial(4)
        End If
    End Function

    ''' <summary>
    ''' The symbol comes straight from the material. When it is "X", the material name is appended
    ''' to the caller's details list so the option can spell it out. SheathMaterial must not be
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetSheathMaterialCatalogSymbol(ByVal tc As ThermocoupleProperties, ByRef details As List(Of String)) As String
        Dim rtnVal As String = tc.SheathMaterial.LANDAVELCatalogSymbol
        If rtnVal = "X" Then
            details.Add(tc.SheathMaterial.Name)
        End If
        Return rtnVal
    End Function

    ''' <summary>
    ''' The description is filled only for an "X" symbol, so a material without a catalog code
    ''' carries its name, while coded materials carry the symbol alone.
    ''' </summary>
    Public Shared Function GetSheathMaterialCatalogOption(ByVal optionId As String, ByVal tc As ThermocoupleProperties) As CatalogOption
        Dim opt As New CatalogOption(optionId)
        Dim details As New List(Of String)
        Dim catalogSymbol As String = GetSheathMaterialCatalogSymbol(tc, details)
        Dim item As New CatalogOptionItem("SheathMaterial", String.Empty, catalogSymbol, "SheathMaterial", "Sheath Mat.")
        If item.CatalogSymbol.Contains("X") Then
            item.Description = TextUtil.JoinFromListOfString(details, ", ")
        End If
        opt.Items.Add(item)
        Return opt
    End Function

#End Region

#Region " Insulator Material "

    Private _insulatorMaterial As StandardSensor.InsulatorMaterials
    Public Property InsulatorMaterial() As StandardSensor.InsulatorMaterials
        Get
            Return Me._insulatorMaterial
        End Get
        Set(ByVal value As StandardSensor.InsulatorMaterials)
            Me._insulatorMaterial = value
        End Set
    End Property

    ''' <summary>
    ''' Free text that describes the insulator. GetInsulatorMaterialCatalogOption uses it as the
    ''' detail when the catalog lookup yields "X", and the construction text uses it when
    ''' InsulatorMaterial is Other.
    ''' </summary>
    Private _insulatorMaterial_Other As String
    Public Property InsulatorMaterial_Other() As String
        Get
            Return Me._insulatorMaterial_Other
        End Get
        Set(ByVal value As String)
            Me._insulatorMaterial_Other = value
        End Set
    End Property

    ''' <summary>
    ''' The standard insulator depends only on the sintering flag: aluminum oxide for sintering,
    ''' magnesium oxide otherwise.
    ''' </summary>
    Public Shared Function GetStandardInsulatorMaterial(ByVal tc As ThermocoupleProperties) As StandardSensor.InsulatorMaterials
        If tc.IsSintering Then
            Return StandardSensor.InsulatorMaterials.AluminumOxide
        Else
            Return StandardSensor.InsulatorMaterials.MagnesiumOxide
        End If
    End Function

    ''' <summary>
    ''' Sintering offers three insulators, including Other for free text, while non-sintering offers
    ''' only magnesium oxide. The entry matching GetStandardInsulatorMaterial gets a " (Std)"
    ''' suffix, which GetConstructionDescription strips again from its own output.
    ''' </summary>
    Shared Function GetInsulatorList(ByVal tc As ThermocoupleProperties, ByVal shortForm As Boolean) As List(Of GenericObject)
        Dim mList As New List(Of GenericObject)
        Dim iConsts As New List(Of StandardSensor.InsulatorMaterials)
        If tc.IsSintering Then
            iConsts.Add(Sensors.StandardSensor.InsulatorMaterials.AluminumOxide)
            iConsts.Add(Sensors.StandardSensor.InsulatorMaterials.Hafnia)
            iConsts.Add(Sensors.StandardSensor.InsulatorMaterials.Other)
        Else
            iConsts.Add(Sensors.StandardSensor.InsulatorMaterials.MagnesiumOxide)
        End If
        Dim iStd As StandardSensor.InsulatorMaterials = GetStandardInsulatorMaterial(tc)
        For Each i As StandardSensor.InsulatorMaterials In iConsts
            If i <> StandardSensor.InsulatorMaterials.Unknown Then
                Dim mObject As New GenericObject
                With mObject
                    .Id = i.ToString
                    .Name = Engineering.Assemblies.Sensors.StandardSensor.GetInsulatorMaterialString(i, shortForm, False)
                    If i = iStd Then
                        .Name &= " (Std)"
                    End If
                    mList.Add(mObject)
                End With
            End If
        Next
        Return mList
    End Function

    ''' <summary>
    ''' An empty lookup symbol is forced to "X", and the material's own description becomes the
    ''' detail. A lookup that already returns "X" uses the free-text InsulatorMaterial_Other
    ''' instead. Either way, the joined details become the item description.
    ''' </summary>
    Public Shared Function GetInsulatorMaterialCatalogOption(ByVal optionId As String, ByVal tc As ThermocoupleProperties) As CatalogOption
        Dim opt As New CatalogOption(optionId)
        Dim details As New List(Of String)
        Dim catalogSymbol As String = StandardSensor.GetInsulatorMaterialCatalogSymbol(tc.InsulatorMaterial)
        If String.IsNullOrEmpty(catalogSymbol) Then
            catalogSymbol = "X"
            details.Add(StandardSensor.GetInsulatorMaterialString(tc.InsulatorMaterial, True, True))
        ElseIf catalogSymbol = "X" Then
            details.Add(tc.InsulatorMaterial_Other)
        End If
        Dim item As New CatalogOptionItem("Insulator", String.Empty, catalogSymbol, "Insulator", "Insul.")
        If item.CatalogSymbol.Contains("X") Then
            item.Description = TextUtil.JoinFromListOfString(details, ", ")
        End If
        opt.Items.Add(item)
        Return opt
    End Function

#End Region

#Region " Length "

    Private _length As Double
    Public Property Length() As Double
        Get
            Return Me._length
        End Get
        Set(ByVal value As Double)
            Me._length = value
        End Set
    End Property

    ''' <summary>
    ''' Rounds the length and appends an inch mark, so a length that rounds to 12 yields the symbol
    ''' 12".
    ''' </summary>
    Public Shared Function GetLengthCatalogSymbol(ByVal tc As ThermocoupleProperties) As String
        Dim len As Double = EngineeringObject.RoundedInchesValue_Precise(tc.Length)
        Return len & """"
    End Function

    Public Shared Function GetLengthCatalogOption(ByVal optionId As String, ByVal tc As ThermocoupleProperties) As CatalogOption
        Dim opt As New CatalogOption(optionId)
        Dim item As New CatalogOptionItem("Length", GetLengthCatalogSymbol(tc))
        opt.Items.Add(item)
        Return opt
    End Function

#End Region

#Region " Is Sintering "

    Private _isSintering As Boolean
    Public Property IsSintering() As Boolean
        Get
            Return Me._isSintering
        End Get
        Set(ByVal value As Boolean)
            Me._isSintering = value
        End Set
    End Property

#End Region

#Region " Sintering Thermocouple Properties "

    Private _stcProperties As SinteringThermocoupleProperties
    Public Property SinteringTC() As SinteringThermocoupleProperties
        Get
            Return Me._stcProperties
        End Get
        Set(ByVal value As SinteringThermocoupleProperties)
            Me._stcProperties = value
        End Set
    End Property

#End Region

#Region " Sections "

    ''' <summary>
    ''' Default indexed property that reads the sintering flag from its argument, not from Me.
    ''' GetCatalogOptions passes Me. The symbol is "1" normally and "4G" for sintering, and the same
    ''' string serves as both the option id and the item symbol.
    ''' </summary>
    Default ReadOnly Property SectionCatalogOption(ByVal tc As ThermocoupleProperties) As CatalogOption
        Get
            Dim sectionSymbol As String = "1"
            If tc.IsSintering Then
                sectionSymbol = "4G"
            End If
            Dim opt As New CatalogOption(sectionSymbol)
            Dim item As New CatalogOptionItem("Section", sectionSymbol)
            opt.Items.Add(item)
            Return opt
        End Get
    End Property

#End Region

#Region " Catalog Options "

    ''' <summary>
    ''' Option ids are catalog positions in string form. Sintering emits positions 2 to 8 with the
    ''' tube material and insulator. Otherwise it emits positions 2 to 12 with limits of error,
    ''' sheath, process NPT, lead wire, armor and transition, and no insulator. The outside diameter
    ''' and the sub-assemblies come from s, so s and its MeasuringJunction, AttachingDevice,
    ''' LeadWire, Armor and Transition must be set. The attaching device may contribute several
    ''' options under id "8".
    ''' </summary>
    Public Function GetCatalogOptions(ByVal s As StandardSensor) As List(Of CatalogOption)
        Dim p As ThermocoupleProperties = Me
        Dim mList As New List(Of CatalogOption)

        'Create the options.
        mList.Add(Me.SectionCatalogOption(p))
        mList.Add(ThermocoupleProperties.GetThermocoupleTypeCatalogOption("2", p))
        If p.IsSintering Then
            Dim stcProperties As SinteringThermocoupleProperties = p.SinteringTC
            mList.Add(StandardSensor.GetOutsideDiameterCatalogOption("3", s))
            mList.Add(SinteringThermocoupleProperties.GetTubeMaterialCatalogOption("4", stcProperties))
            mList.Add(MeasuringJunctionProperties.GetCatalogOption("5", s.MeasuringJunction))
            mList.Add(ThermocoupleProperties.GetLengthCatalogOption("6", p))
            mList.Add(ThermocoupleProperties.GetInsulatorMaterialCatalogOption("7", p))
            mList.AddRange(s.AttachingDevice.GetCatalogOptions("8"))
        Else
            mList.Add(ThermocoupleProperties.GetLimitsOfErrorCatalogOption("3", p))
            mList.Add(StandardSensor.GetOutsideDiameterCatalogOption("4", s))
            mList.Add(ThermocoupleProperties.GetSheathMaterialCatalogOption("5", p))
            mList.Add(MeasuringJunctionProperties.GetCatalogOption("6", s.MeasuringJunction))
            mList.Add(ThermocoupleProperties.GetLengthCatalogOption("7", p))
            mList.AddRange(s.AttachingDevice.GetCatalogOptions("8"))
            mList.Add(AttachingDeviceProperties.GetProcessNPTCatalogOption("9", s.AttachingDevice))
            mList.Add(LeadWireProperties.GetCatalogOption("10", s.LeadWire))
            mList.Add(ArmorProperties.GetCatalogOption("11", s.Armor))
            mList.Add(TransitionProperties.GetCatalogOption("12", s.Transition, s.EnvironmentProperties))
        End If

        Return mList

    End Function

#End Region

#Region " Construction Description "

    ''' <summary>
    ''' Reads s.Thermocouple rather than an instance of this class. It joins sheath, insulator,
    ''' outside diameter and length with ", ".
    ''' </summary>
    Public Shared Function GetConstructionDescription(ByVal displaySettings As DisplaySettings, ByVal s As StandardSensor, ByVal noHtml As Boolean) As String
        Dim mList As New List(Of String)
        With s.Thermocouple

            'Sheath Material
            If Not .HasSheathMaterial Then
            ElseIf Not .IsSintering AndAlso Not EngineeringHelper.IsLANDAVELMaterial(.SheathMaterial.Name) Then
                mList.Add("Mat. (" & Left(.SheathMaterial.Name, 25) & ")")
            Else
                mList.Add(.SheathMaterial.Name)
            End If

            'Insulator Material
            If .InsulatorMaterial <> StandardSensor.InsulatorMaterials.Other Then
                ' " Swaged" is appended only for non-sintering thermocouples. Other is shown with
                ' its free text, cut to 25 characters.
                mList.Add(StandardSensor.GetInsulatorMaterialString(.InsulatorMaterial, True, noHtml) & If(.IsSintering, String.Empty, " Swaged"))
            Else
                mList.Add("Insul. (" & Left(.InsulatorMaterial_Other, 25) & ")")
            End If

            'Dimensions
            mList.Add(String.Concat(EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, .OutsideDiameter), If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, String.Concat(" (", EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, .OutsideDiameter), ")"), String.Empty), " OD"))
            mList.Add(String.Concat(EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, .Length), If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, String.Concat(" (", EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, .Length), ")"), String.Empty), " L"))

        End With

        Dim tcDesc As String = TextUtil.JoinFromListOfString(mList, ", ")
        ' Removes any " (Std)" marker carried in by the material or insulator strings so the
        ' construction text shows plain names.
        Return TextUtil.Replace(tcDesc, " (Std)", String.Empty)

    End Function

#End Region

#Region " Description "

    ''' <summary>
    ''' With a known type, the parts "Type K Thermocouple", the element and limits text, and "OD=…,
    ''' L=…" are joined with "; ". Sintering adds " Sintering" to the first part and drops the
    ''' limits of error. An Unknown type collapses to "Thermocouple" or "Sintering Thermocouple".
    ''' </summary>
    Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
        Get
            With Me
                Dim mList As New List(Of String)
                If .ThermocoupleType <> Engineering.Probes.ProbeTypes.TCType.Types.Unknown Then
                    mList.Add("Type " & .ThermocoupleType.ToString & If(.IsSintering, " Sintering", String.Empty) & " Thermocouple")
                    mList.Add(Sensor.GetElementTypeString(.ElementType) & " Element" & If(Not .IsSintering, ", " & ThermocoupleProperties.GetLimitsOfErrorString(.LimitsOfError) & " Limits of Error", String.Empty))
                    mList.Add("OD=" & EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, .OutsideDiameter) & If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, " (" & EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, .OutsideDiameter) & ")", String.Empty) & ", L=" & EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, .Length) & If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, " (" & EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, .Length) & ")", String.Empty))
                Else
                    mList.Add(If(.IsSintering, "Sintering ", String.Empty) & "Thermocouple")
                End If
                Return TextUtil.JoinFromListOfString(mList, "; ")
            End With
        End Get
    End Property

#End Region

#Region " New "

    ''' <summary>
    ''' Both objects are created up front because the SheathMaterial getter, the catalog helpers and
    ''' the serializer dereference them without null checks.
    ''' </summary>
    Sub New()
        Me._sheathMaterial = New Engineering.Materials.Material
        Me._stcProperties = New SinteringThermocoupleProperties

    End Sub

#End Region

    Public Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
        Get
            Return MyBase.ObjectGraph()
        End Get
    End Property

    ''' <summary>
    ''' Drops the base identity keys, then writes each attribute under the prefixed key, with enums
    ''' written as member names. IsSintering is written only when true, which FillFromObjectGraph
    ''' reads back as False when absent. Exactly one of the sintering sub-object or the sheath
    ''' material is written, matching the branch FillFromObjectGraph takes.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
        Get
            Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

            'Remove unwanted properties
            jObj.Remove(keyPrefix & "Id")
            jObj.Remove(keyPrefix & "TypeClass")
            jObj.Remove(keyPrefix & "Name")
            jObj.Remove(keyPrefix & "UserId")
            jObj.Remove(keyPrefix & "DisplaySettings")

            'Add properties
            If IsSintering Then
                jObj.Item(keyPrefix & "IsSintering") = IsSintering
            End If
            jObj.Item(keyPrefix & "ThermocoupleType") = ThermocoupleType.ToString
            jObj.Item(keyPrefix & "ElementType") = ElementType.ToString
            jObj.Item(keyPrefix & "LimitsOfError") = LimitsOfError.ToString
            jObj.Item(keyPrefix & "OutsideDiameter") = OutsideDiameter
            jObj.Item(keyPrefix & "Length") = Length
            If IsSintering Then
                ' The key is the runtime type name of the sintering object, and
                ' FillFromObjectGraph builds the same key from _stcProperties when reading.
                jObj.Item(keyPrefix & Me.SinteringTC.GetType.Name) = Me.SinteringTC.ObjectGraph(keyPrefix)
            Else
                jObj.Item(keyPrefix & "SheathMaterial") = SheathMaterial.ObjectGraph(False)
            End If
            jObj.Item(keyPrefix & "InsulatorMaterial") = InsulatorMaterial.ToString
            Return jObj

        End Get
    End Property

    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
        FillFromObjectGraph(jObj, String.Empty)
    End Sub

    ''' <summary>
    ''' IsSintering must be read before the branch below because it decides which nested object is
    ''' read. Enum keys that are missing or cannot be parsed fall back to Unknown type, Single
    ''' element, Standard limits and Unknown insulator. Missing diameter and length fall back to 0.
    ''' </summary>
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, ByVal keyPrefix As String)
        MyBase.FillFromObjectGraph(jObj, keyPrefix)

        'Populate the properties
        IsSintering = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "IsSintering", False))
        ThermocoupleType = CType(Helper.ParseEnum(GetType(Engineering.Probes.ProbeTypes.TCType.Types), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ThermocoupleType"), Engineering.Probes.ProbeTypes.TCType.Types.Unknown), Engineering.Probes.ProbeTypes.TCType.Types)
        ElementType = CType(Helper.ParseEnum(GetType(ISensor.ElementTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ElementType"), ISensor.ElementTypes._Single), ISensor.ElementTypes)
        LimitsOfError = CType(Helper.ParseEnum(GetType(LimitsOfErrorOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "LimitsOfError"), LimitsOfErrorOptions.Standard), LimitsOfErrorOptions)
        OutsideDiameter = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OutsideDiameter", 0))
        Length = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Length", 0))
        If Me.IsSintering Then
            ' The nested value is parsed as JSON text into a JObject and filled with the same key
            ' prefix used for this object.
            Me.SinteringTC.FillFromObjectGraph(CType(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _stcProperties.GetType.Name, Nothing)), Newtonsoft.Json.Linq.JObject), keyPrefix)
        Else
            ' Assigning SheathMaterial sets the backing field, which the getter returns whenever
            ' the sintering tube-material override does not apply.
            Me.SheathMaterial = Materials.Material.GetMaterialFromObjectGraph(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SheathMaterial", String.Empty))
        End If
        InsulatorMaterial = CType(Helper.ParseEnum(GetType(StandardSensor.InsulatorMaterials), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "InsulatorMaterial"), StandardSensor.InsulatorMaterials.Unknown), StandardSensor.InsulatorMaterials)

    End Sub

End Class

End Namespace
