' Holds one temperature-probe configuration (thermocouple, RTD or bimetal) and turns its
' selections into catalog text. Enum-backed properties hold the choices, and shared lookup
' functions map each enum value to display text, a material, a length or a catalog symbol.
' BuildLANDAVELPartNumber assembles part numbers with <<...>> placeholders, which one of the two
' Process functions must then fill from thermowell geometry or from passed-in values.
' GetCatalogOptions gives the same selections as a numbered dictionary, which
' CatalogOptionsDelimitedString and CatalogOptionsJSON reformat. The constructor's Double.MaxValue
' tip-temperature sentinel marks "no temperature yet" throughout.
Imports System.Web.UI
Imports Newtonsoft.Json
Imports Shenker.Library
Imports Shenker.Library.Utilities

Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells

Namespace Core.Engineering.Probes

    Public Class ProbeConfiguration
        Inherits LANDAVELAssembly
        Implements IMemberChild, IAssemblyItemOld

#Region "Shared Variables"

#Region "Probe Config Variables"

        ''' <summary>
        ''' Passes straight through to the base class, so DiameterString,
        ''' StandardSheathDiametersList, StandardProcessNPTSizes and GetCatalogOptions all read the
        ''' same unit choice; in Metric those members treat _diameter and _length as millimetres.
        ''' </summary>
        Public Shadows Property DisplayUnitStandard As UnitStandards
            Get
                Return MyBase.DisplayUnitStandard
            End Get
            Set(value As UnitStandards)
                MyBase.DisplayUnitStandard = value
            End Set
        End Property

        Public Enum StatusOptions
            Incomplete = 0
            Complete = 1
        End Enum
        Private _status As StatusOptions
        ''' <summary>
        ''' Recomputed from PartNumberDeterminable on every read rather than stored, so it follows
        ''' the current selections; Complete means only that every check in that property passed.
        ''' </summary>
        Public ReadOnly Property Status As StatusOptions
            Get
                If PartNumberDeterminable Then Return StatusOptions.Complete Else Return StatusOptions.Incomplete
            End Get
        End Property
        Public ReadOnly Property StatusString As String
            Get
                ' Status can only yield Incomplete or Complete, which map to Red and Green; Black
                ' is just the starting value before the Select.
                Dim sColor = "Black"
                Select Case Status
                    Case StatusOptions.Incomplete : sColor = "Red"
                    Case StatusOptions.Complete : sColor = "Green"
                End Select
                Return Shenker.Library.Utilities.TextUtil.ApplyStyleClass(Status.ToString, sColor)
            End Get

        End Property

        Private _userId As String
        ''' <summary>
        ''' Backs IMemberChild.UserId with a field of this class; the setter stores the value
        ''' unchecked, including Nothing.
        ''' </summary>
        Public Shadows Property UserId As String Implements IMemberChild.UserId
            Get
                Return _userId
            End Get
            Set(ByVal Value As String)
                _userId = Value

            End Set
        End Property

        Private _probeType As ProbeType
        ''' <summary>
        ''' The constructor assigns a plain ProbeType; code that needs a thermocouple must assign a
        ''' TCType instance, because TCType and GetCatalogOptions test or cast the runtime type, not
        ''' only Family.
        ''' </summary>
        Public Property ProbeType As ProbeType
            Get
                Return _probeType
            End Get
            Set(value As ProbeType)
                _probeType = value
            End Set
        End Property

        Public Enum ElementTypes
            _Single
            Dual
        End Enum

        Private _elementType As ElementTypes
        Public Property ElementType As ElementTypes
            Get
                Return _elementType
            End Get
            Set(value As ElementTypes)
                _elementType = value
            End Set
        End Property

        ''' <summary>
        ''' Members without an explicit value follow the previous one, so Spring_Std is 1 and
        ''' CompressionFittingBrass_BrassFerrule is 16, and the block starting at 101 runs to 107.
        ''' Several shared lookups below have no case for the members from 101 up, so those fall
        ''' through to each lookup's default.
        ''' </summary>
        Public Enum AttachingDeviceTypes
            Unknown = 0

            Spring_Std
            Spring_Oil
            Spring_Bayonet

            Spring_4InNippleUnion
            Spring_6InNippleUnion

            NippleUnion_4InSS
            NippleUnion_6InSS
            NippleUnionNipple_4In
            NippleUnionNipple_6In
            NippleUnionNipple_4InSS
            NippleUnionNipple_6InSS

            CompressionFittingSS_SSFerrule
            CompressionFittingSS_TeflonFerrule
            CompressionFittingSS_LavaFerrule
            CompressionFittingSS_NylonFerrule
            CompressionFittingBrass_BrassFerrule

            SpringLoadedThreadedRetainer = 30

            Welded = 50

            CustomNippleUnion = 100

            ' Brass and 1/16" nipple-union devices
            Nipple_Union_Nipple_SS_1_16In = 101
            Nipple_Union_Nipple_Brass_1_16In
            Nipple_Union_2_8in_Brass
            Nipple_Union_2_4in_Brass
            Nipple_Union_2_2in_Brass
            Nipple_Union_3_4in_Brass
            Nipple_Union_1in_Brass
        End Enum
        Private _attachingDeviceType As AttachingDeviceTypes
        Public Property AttachingDeviceType As AttachingDeviceTypes
            Get
                Return _attachingDeviceType
            End Get
            Set(value As AttachingDeviceTypes)
                _attachingDeviceType = value
            End Set
        End Property
        ''' <summary>
        ''' True for the five compression fittings, or for CustomNippleUnion when the custom
        ''' assembly's type is NippleUnionCompression; the custom type is always read but only
        ''' matters for CustomNippleUnion.
        ''' </summary>
        Public ReadOnly Property AttachingDeviceIsCompressionType As Boolean
            Get
                Return GetAttachingDeviceIsCompression(_attachingDeviceType, _customNippleUnionAssembly.Type)
            End Get
        End Property

        ''' <summary>
        ''' Created in the constructor and read without a null check; its Type is read by
        ''' AttachingDeviceIsCompressionType whatever device is selected, so assigning Nothing makes
        ''' that property throw.
        ''' </summary>
        Private _customNippleUnionAssembly As CustomNippleUnionAssembly
        Public Property CustomNippleUnionAssembly As CustomNippleUnionAssembly
            Get
                Return _customNippleUnionAssembly
            End Get
            Set(value As CustomNippleUnionAssembly)
                _customNippleUnionAssembly = value
            End Set
        End Property

        ''' <summary>
        ''' With None, both part-number builders and GetCatalogOptions write their own Z filler
        ''' instead of the triple from GetLeadWireArmorTransitionCatalogSymbols.
        ''' </summary>
        Public Enum LeadWireArmorTransitionTypes
            None
            PVC36_TeflonFlex_T375
        End Enum

        Private _leadWireArmorTransitionType As LeadWireArmorTransitionTypes
        Public Property LeadWireArmorTransitionType As LeadWireArmorTransitionTypes
            Get
                Return _leadWireArmorTransitionType
            End Get
            Set(value As LeadWireArmorTransitionTypes)
                _leadWireArmorTransitionType = value
            End Set
        End Property

        ''' <summary>
        ''' Its Type, HasTransmitter, TransmitterPartNumber, BreakawayChain and ExUnion feed
        ''' PartNumberDeterminable, BuildLANDAVELPartNumber and GetCatalogOptions; none of those
        ''' read it for a bimetal.
        ''' </summary>
        Private _coldEndTermination As ColdEndTermination
        Public Property ColdEndTermination As ColdEndTermination
            Get
                Return _coldEndTermination
            End Get
            Set(value As ColdEndTermination)
                _coldEndTermination = value
            End Set
        End Property

        Public ReadOnly Property TCType As TCType.Types
            Get
                ' Unknown is returned both when the probe is not a TCType and when it is one with
                ' no type chosen, so PartNumberDeterminable treats the two cases alike.
                If TypeOf _probeType Is TCType Then
                    Dim tc = CType(_probeType, TCType)
                    Return tc.Type
                Else
                    Return LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes.TCType.Types.Unknown
                End If
            End Get
        End Property
        ''' <summary>
        ''' There is no Unknown member, so a new configuration defaults to Standard (value 0), which
        ''' PartNumberDeterminable never rejects.
        ''' </summary>
        Public Enum TCLimitsOfErrorTypes
            Standard
            Special
        End Enum
        Private _tcLimitsOfErrorType As TCLimitsOfErrorTypes
        Public Property TCLimitsOfErrorType As TCLimitsOfErrorTypes
            Get
                Return _tcLimitsOfErrorType
            End Get
            Set(value As TCLimitsOfErrorTypes)
                _tcLimitsOfErrorType = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to Ungrounded, the zero value; the measuring junction is never checked by
        ''' PartNumberDeterminable.
        ''' </summary>
        Public Enum TCMeasuringJunctionTypes
            Ungrounded
            Grounded
            Isolated
        End Enum
        Private _tcMeasuringJunctionType As TCMeasuringJunctionTypes
        Public Property TCMeasuringJunctionType As TCMeasuringJunctionTypes
            Get
                Return _tcMeasuringJunctionType
            End Get
            Set(value As TCMeasuringJunctionTypes)
                _tcMeasuringJunctionType = value
            End Set
        End Property

        ''' <summary>
        ''' Unknown makes PartNumberDeterminable false and maps to catalog symbol X;
        ''' GetRTDToleranceFromValue converts a numeric tolerance into these members.
        ''' </summary>
        Public Enum RTDToleranceOptions
            Unknown = 0
            _P3
            _P15
            _P06
            _P03
        End Enum
        Private _rtdTolerance As RTDToleranceOptions
        Public Property RTDTolerance As RTDToleranceOptions
            Get
                Return _rtdTolerance
            End Get
            Set(value As RTDToleranceOptions)
                _rtdTolerance = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to Standard, which selects the temperature-banded insulation in
        ''' GetRTDInsulatorMaterial and the temperature-dependent prefix in the RTD long form;
        ''' Swaged takes fixed values instead.
        ''' </summary>
        Public Enum RTDElementConstructionTypes
            Standard
            Swaged
        End Enum
        Private _rtdElementConstructionType As RTDElementConstructionTypes
        Public Property RTDElementConstructionType As RTDElementConstructionTypes
            Get
                Return _rtdElementConstructionType
            End Get
            Set(value As RTDElementConstructionTypes)
                _rtdElementConstructionType = value
            End Set
        End Property

        ''' <summary>
        ''' Each value equals its wire count, so casting 2, 3 or 4 gives the matching member; any
        ''' other number is not a named member and maps to empty text and symbol.
        ''' </summary>
        Public Enum RTDWireConfigurationTypes
            Unknown = 0
            Wire_2 = 2
            Wire_3 = 3
            Wire_4 = 4
        End Enum
        Private _rtdWireConfigurationType As RTDWireConfigurationTypes
        Public Property RTDWireConfigurationType As RTDWireConfigurationTypes
            Get
                Return _rtdWireConfigurationType
            End Get
            Set(value As RTDWireConfigurationTypes)
                _rtdWireConfigurationType = value
            End Set
        End Property

        Private _landavelSparePartNumber As String
        Public Property LANDAVELSparePartNumber As String
            Get
                Return _landavelSparePartNumber
            End Get
            Set(value As String)
                _landavelSparePartNumber = value
            End Set
        End Property
        ''' <summary>
        ''' Appends a styled alert when the stored number contains an uppercase X, since Contains is
        ''' case-sensitive: X123 becomes X123 followed by the styled notice. Null or empty text is
        ''' returned as stored.
        ''' </summary>
        Public ReadOnly Property LANDAVELSparePartNumberString As String
            Get
                If Not String.IsNullOrEmpty(_landavelSparePartNumber) Then
                    If _landavelSparePartNumber.Contains("X") Then
                        Return _landavelSparePartNumber & ApplyStyleClass(" - Call LANDAVEL", "Alert")
                    End If
                End If

                Return _landavelSparePartNumber
            End Get
        End Property

        Private _associatedProcessConfiguration As ProcessConfiguration

        ''' <summary>
        ''' Does not check the RTD max tip temperature, which BuildLANDAVELPartNumber needs for
        ''' RTDs. An RTD reported Complete without one still yields an empty Pair.
        ''' </summary>
        Public ReadOnly Property PartNumberDeterminable As Boolean
            Get
                ' The Family check runs first, so an Unknown family never reaches the member reads
                ' below.
                If _probeType.Family = ProbeType.ProbeTypeFamilies.Unknown Then Return False

                ' A bimetal is judged only by its own object; the cold-end, sheath,
                ' attaching-device and sensor checks below apply to every other family.
                If _probeType.Family = ProbeType.ProbeTypeFamilies.Bimetal Then
                    Return _bimetal.PartNumberDeterminable
                Else        ' Not a Bimetal

                    ' A transmitter also needs its part number; the X cold-end callouts in
                    ' BuildLANDAVELPartNumber and GetCatalogOptions append that number when it is
                    ' present.
                    If Me.ColdEndTermination.Type = ColdEndTermination.Types.Unknown Then Return False
                    If _coldEndTermination.HasTransmitter And String.IsNullOrEmpty(_coldEndTermination.TransmitterPartNumber) Then Return False

                    ' Either material name is enough: the builders use the standard material's
                    ' symbol when its name is set and otherwise fall back to X with the other
                    ' material's name.
                    If String.IsNullOrEmpty(_sheathMaterial.Name) Then
                        If String.IsNullOrEmpty(_sheathMaterialOther.Name) Then Return False
                    End If

                    If Me.AttachingDeviceType = AttachingDeviceTypes.Unknown Then Return False
                    ' A custom nipple-union needs type, length, material and pressure rating; the
                    ' spring-device check applies only to NippleUnion and the compression-fitting
                    ' check only to NippleUnionCompression, so other custom types skip both.
                    If Me.AttachingDeviceType = AttachingDeviceTypes.CustomNippleUnion Then
                        If _customNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.Unknown Then Return False
                        If _customNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.NippleUnion Then
                            If _customNippleUnionAssembly.SpringAttachingDeviceType = CustomNippleUnionAssembly.SpringAttachingDeviceTypes.Unknown Then Return False
                        ElseIf _customNippleUnionAssembly.Type = CustomNippleUnionAssembly.Types.NippleUnionCompression Then
                            If _customNippleUnionAssembly.CompressionFittingType = CustomNippleUnionAssembly.CompressionFittingTypes.Unknown Then Return False
                        End If
                        ' Zero length is rejected here, so a Complete configuration with a custom
                        ' device never gets 0 from AttachingDeviceLength.
                        If _customNippleUnionAssembly.Length = 0 Then Return False

                        If String.IsNullOrEmpty(_customNippleUnionAssembly.Material.Name) Then Return False
                        If Me.CustomNippleUnionAssembly.PressureRating = CustomNippleUnionAssembly.PressureRatingOptions.Unknown Then Return False
                    End If

                    ' TC needs a known TC type and RTD needs tolerance and wire configuration;
                    ' junction, limits of error, element and construction type always hold a value
                    ' because their enums have no Unknown member.
                    If _probeType.Family = ProbeType.ProbeTypeFamilies.TC Then
                        If TCType = ProbeTypes.TCType.Types.Unknown Then Return False
                    ElseIf _probeType.Family = ProbeType.ProbeTypeFamilies.RTD Then
                        If RTDTolerance = RTDToleranceOptions.Unknown Then Return False
                        If RTDWireConfigurationType = RTDWireConfigurationTypes.Unknown Then Return False
                    End If

                    ' A non-bimetal family other than TC or RTD reaches this point after passing
                    ' only the shared checks.
                    Return True

                End If
            End Get
        End Property

        ''' <summary>
        ''' Second is read as the tip temperature in degrees Celsius by the catalog-symbol, prefix
        ''' and insulator lookups, while the RTD part-number builder compares First against 660.
        ''' Pair stores Object values, so every comparison on them is late-bound.
        ''' </summary>
        Private _maxTempAtTip As Pair
        Public Property MaxTempAtTip As Pair
            Get
                Return _maxTempAtTip
            End Get
            Set(value As Pair)
                _maxTempAtTip = value
            End Set
        End Property

        ''' <summary>
        ''' Any Second below the sentinel, including a negative value, is handed to the probe type's
        ''' IsWithinPracticalLimits check.
        ''' </summary>
        Public ReadOnly Property IsValidProbeType As Boolean
            Get
                Dim maxTemp As Double = _maxTempAtTip.Second
                If maxTemp < Double.MaxValue Then
                    Return _probeType.IsWithinPracticalLimits(_maxTempAtTip.Second)
                Else
                    Return True     ' No probe type selected yet. Return True so that the notification isn't shown.
                End If
            End Get
        End Property

        ''' <summary>
        ''' Starts as an empty Material; a non-empty Name here wins over SheathMaterialOther in
        ''' GetSheathMaterialString and in both builders.
        ''' </summary>
        Private _sheathMaterial As Material
        Public Property SheathMaterial As Material
            Get
                Return _sheathMaterial
            End Get
            Set(value As Material)
                _sheathMaterial = value
            End Set
        End Property

        ''' <summary>
        ''' Read only when SheathMaterial has no name; its Name then goes into the X: Sheath
        ''' Material callout or the X:: catalog option.
        ''' </summary>
        Private _sheathMaterialOther As Material
        Public Property SheathMaterialOther As Material
            Get
                Return _sheathMaterialOther
            End Get
            Set(value As Material)
                _sheathMaterialOther = value
            End Set
        End Property

        ''' <summary>
        ''' Gives the same lengths that GetAttachingDeviceLengthString formats, except that a custom
        ''' nipple-union returns its assembly's Length here. Unknown and the members from 101 up
        ''' have no case and return 0.
        ''' </summary>
        Public ReadOnly Property AttachingDeviceLength As Double
            Get
                Select Case AttachingDeviceType
                    Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return 2.0
                    Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return 2.0
                    Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return 2.0
                    Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return 2.0
                    Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return 2.0
                    Case AttachingDeviceTypes.CustomNippleUnion : Return _customNippleUnionAssembly.Length
                    Case AttachingDeviceTypes.NippleUnionNipple_4In : Return 4.0
                    Case AttachingDeviceTypes.NippleUnion_4InSS : Return 4.0
                    Case AttachingDeviceTypes.NippleUnionNipple_4InSS : Return 4.0
                    Case AttachingDeviceTypes.NippleUnionNipple_6In : Return 6.0
                    Case AttachingDeviceTypes.NippleUnion_6InSS : Return 6.0
                    Case AttachingDeviceTypes.NippleUnionNipple_6InSS : Return 6.0
                    Case AttachingDeviceTypes.Spring_4InNippleUnion : Return 4.0
                    Case AttachingDeviceTypes.Spring_6InNippleUnion : Return 6.0
                    Case AttachingDeviceTypes.Spring_Bayonet : Return 1.0
                    Case AttachingDeviceTypes.Spring_Oil : Return 1.0
                    Case AttachingDeviceTypes.Spring_Std : Return 1.0
                    Case AttachingDeviceTypes.SpringLoadedThreadedRetainer : Return 1.0
                    Case AttachingDeviceTypes.Welded : Return 1.0
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' GetCatalogOptions reads this as millimetres in Metric, converting it to inches, and as
        ''' inches otherwise.
        ''' </summary>
        Private _length As Double
        Public Property Length As Double
            Get
                Return _length
            End Get
            Set(value As Double)
                _length = value
            End Set
        End Property

        ''' <summary>
        ''' GetSheathDiameterCatalogSymbol compares this value exactly with the standard diameters,
        ''' so 0.24999 gets symbol X instead of the quarter-inch symbol.
        ''' </summary>
        Private _diameter As Double
        Public Property Diameter As Double
            Get
                Return _diameter
            End Get
            Set(value As Double)
                _diameter = value
            End Set
        End Property
        ''' <summary>
        ''' Treats _diameter as millimetres in Metric and inches otherwise: 6 gives "6mm" in Metric.
        ''' </summary>
        Public ReadOnly Property DiameterString As String
            Get
                ' Rounds to two places, so 7.9375 shows as 7.94mm; the English branch formats the
                ' value as a fraction followed by an inch mark.
                If DisplayUnitStandard = UnitStandards.Metric Then
                    Return Math.Round(_diameter, 2) & "mm"
                Else
                    Return FormatAsFraction(_diameter) & """"
                End If
            End Get
        End Property

        Private _hasTag As Boolean
        Public Property HasTag As Boolean
            Get
                Return _hasTag
            End Get
            Set(value As Boolean)
                _hasTag = value
            End Set
        End Property

        ''' <summary>
        ''' GetCatalogOptions appends the note to the last key (tagging) as an X:: part.
        ''' </summary>
        Private _note As String
        Public Property Note As String
            Get
                Return _note
            End Get
            Set(value As String)
                _note = value
            End Set
        End Property

        ''' <summary>
        ''' Created in the constructor; PartNumberDeterminable, BuildLANDAVELPartNumber and
        ''' GetCatalogOptions use it only when Family is Bimetal.
        ''' </summary>
        Private _bimetal As Bimetal
        Public Property Bimetal As Bimetal
            Get
                Return _bimetal
            End Get
            Set(value As Bimetal)
                _bimetal = value
            End Set
        End Property

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Both shorter constructors chain to the three-argument one with empty strings, so every
        ''' instance gets the same defaults.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal id As String)
            Me.New(id, String.Empty)
        End Sub

        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
            ' Every reference member that other members dereference without a null check is
            ' created here; setting one of them to Nothing later makes those readers throw.
            _probeType = New ProbeType
            _customNippleUnionAssembly = New CustomNippleUnionAssembly
            ' Both halves start at Double.MaxValue, the sentinel meaning no tip temperature, so a
            ' new RTD configuration builds no part number and gets no catalog options until
            ' MaxTempAtTip is set.
            _maxTempAtTip = New Pair
            _maxTempAtTip.First = Double.MaxValue
            _maxTempAtTip.Second = Double.MaxValue
            _sheathMaterial = New Material
            _sheathMaterialOther = New Material
            _coldEndTermination = New ColdEndTermination
            _bimetal = New Bimetal
        End Sub

#End Region

#Region "Shared Methods"

#Region "Probe Config Methods"
        ''' <summary>
        ''' Returns the family's enum name, such as TC or RTD.
        ''' </summary>
        Public Shared Function GetProbeTypeString(ByVal pType As ProbeType) As String
            Return pType.Family.ToString
        End Function

        ''' <summary>
        ''' Only RTD and TC have a catalog symbol, and any other family gives an empty string. The
        ''' argument is converted at run time to RTDType or TCType, which throws if the instance is
        ''' a plain ProbeType.
        ''' </summary>
        Public Shared Function GetProbeTypeCatalogSymbol(ByVal pType As ProbeType) As String
            Select Case pType.Family
                Case ProbeType.ProbeTypeFamilies.RTD : Return GetRTDTypeCatalogSymbol(pType)
                Case ProbeType.ProbeTypeFamilies.TC : Return GetTCTypeCatalogSymbol(pType)
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' An integer cast to ElementTypes outside the two members returns an empty string.
        ''' </summary>
        Public Shared Function GetElementTypeString(ByVal type As ElementTypes) As String
            Select Case type
                Case ElementTypes._Single : Return "Single"
                Case ElementTypes.Dual : Return "Dual"
                Case Else : Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Long display text. The short text, catalog symbol, length text and material lookups
        ''' below use the same case set, and Unknown and every member from 101 up return empty here.
        ''' </summary>
        Public Shared Function GetAttachingDeviceTypeString(ByVal type As AttachingDeviceTypes) As String
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return "Compression fitting brass w/ brass ferrule"
                Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return "Compression fitting ss w/ lava ferrule"
                Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return "Compression fitting ss w/ nylon ferrule"
                Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return "Compression fitting ss w/ ss ferrule"
                Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return "Compression fitting ss w/ teflon ferrule"
                Case AttachingDeviceTypes.CustomNippleUnion : Return "Custom Nipple/Union Assembly"
                Case AttachingDeviceTypes.NippleUnionNipple_4In : Return "4"" Nipple-Union-Nipple (NUN4G1)"
                Case AttachingDeviceTypes.NippleUnion_4InSS : Return "4"" SS Nipple-Union (NU4H1)"
                Case AttachingDeviceTypes.NippleUnionNipple_4InSS : Return "4"" SS Nipple-Union-Nipple (NUN4H1)"
                Case AttachingDeviceTypes.NippleUnionNipple_6In : Return "6"" Nipple-Union-Nipple (NUN6G1)"
                Case AttachingDeviceTypes.NippleUnion_6InSS : Return "6"" SS Nipple-Union (NU6H1)"
                Case AttachingDeviceTypes.NippleUnionNipple_6InSS : Return "6"" SS Nipple-Union-Nipple (NUN6H1)"
                Case AttachingDeviceTypes.Spring_4InNippleUnion : Return "4"" Spring Loaded Union Nipple"
                Case AttachingDeviceTypes.Spring_6InNippleUnion : Return "6"" Spring Loaded Union Nipple"
                Case AttachingDeviceTypes.Spring_Bayonet : Return "Bayonet Spring Loaded"
                Case AttachingDeviceTypes.Spring_Oil : Return "Spring Loaded with Oil Seal"
                Case AttachingDeviceTypes.Spring_Std : Return "Standard Spring Loaded"
                Case AttachingDeviceTypes.SpringLoadedThreadedRetainer : Return "Spring Loaded w/Threaded Retainer"
                Case AttachingDeviceTypes.Welded : Return "Welded"
                Case Else : Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Abbreviated text; GetAttachingDeviceDesignTypeString returns exactly this value.
        ''' </summary>
        Public Shared Function GetAttachingDeviceTypeShortString(ByVal type As AttachingDeviceTypes) As String
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return "Brass Compr Ftg"
                Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return "SS Compr Ftg w/lava Fer"
                Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return "SS Compr Ftg w/Nyl. Fer"
                Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return "SS Compr Ftg w/SS Fer"
                Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return "SS Compr Ftg w/Tef. Fer"
                Case AttachingDeviceTypes.CustomNippleUnion : Return "Custom Assembly"
                Case AttachingDeviceTypes.NippleUnionNipple_4In : Return "4"" N-U-N (NUN4G1)"
                Case AttachingDeviceTypes.NippleUnion_4InSS : Return "4"" SS N-U (NU4H1)"
                Case AttachingDeviceTypes.NippleUnionNipple_4InSS : Return "4"" SS N-U-N (NUN4H1)"
                Case AttachingDeviceTypes.NippleUnionNipple_6In : Return "6"" N-U-N (NUN6G1)"
                Case AttachingDeviceTypes.NippleUnionNipple_6InSS : Return "6"" SS N-U-N (NUN6H1)"
                Case AttachingDeviceTypes.NippleUnion_6InSS : Return "6"" SS N-U (NU6H1)"
                Case AttachingDeviceTypes.Spring_4InNippleUnion : Return "4"" Spring Loaded U-N"
                Case AttachingDeviceTypes.Spring_6InNippleUnion : Return "6"" Spring Loaded U-N"
                Case AttachingDeviceTypes.Spring_Bayonet : Return "Bayonet Spring"
                Case AttachingDeviceTypes.Spring_Oil : Return "STD Spring w/Oil Seal"
                Case AttachingDeviceTypes.Spring_Std : Return "STD Spring"
                Case AttachingDeviceTypes.SpringLoadedThreadedRetainer : Return "Spring w/Thrded Ret"
                Case AttachingDeviceTypes.Welded : Return "Welded"
                Case Else : Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' A braced symbol is a letter followed by characters that GetCatalogOptions splits into
        ''' keys 8.1 to 8.5, while BuildLANDAVELPartNumber writes the symbol unchanged, braces
        ''' included.
        ''' </summary>
        Public Shared Function GetAttachingDeviceCatalogSymbol(ByVal type As AttachingDeviceTypes) As String
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return "L"
                Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return "J"
                Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return "K"
                Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return "H"
                Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return "I"
                Case AttachingDeviceTypes.NippleUnionNipple_4In : Return "N{UN4G1}"
                Case AttachingDeviceTypes.NippleUnion_4InSS : Return "S{UN4H1}"
                Case AttachingDeviceTypes.NippleUnionNipple_4InSS : Return "N{UN4H1}"
                Case AttachingDeviceTypes.NippleUnionNipple_6In : Return "N{UN6G1}"
                Case AttachingDeviceTypes.NippleUnionNipple_6InSS : Return "N{UN6H1}"
                Case AttachingDeviceTypes.NippleUnion_6InSS : Return "S{UN6H1}"
                Case AttachingDeviceTypes.Spring_4InNippleUnion : Return "S{UN4G1}"
                Case AttachingDeviceTypes.Spring_6InNippleUnion : Return "S{UN6G1}"
                Case AttachingDeviceTypes.Spring_Bayonet : Return "B"
                Case AttachingDeviceTypes.Spring_Oil : Return "C"
                Case AttachingDeviceTypes.Spring_Std : Return "S"
                Case AttachingDeviceTypes.SpringLoadedThreadedRetainer : Return "A"
                Case AttachingDeviceTypes.Welded : Return "W"
                Case AttachingDeviceTypes.CustomNippleUnion ' CustomNippleUnionAssembly has it's own BuildLANDAVELPartNumber
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Lengths match AttachingDeviceLength; spring-loaded and welded entries get a leading
        ''' tilde, and a custom nipple-union returns empty here because its length is the assembly's
        ''' Length.
        ''' </summary>
        Public Shared Function GetAttachingDeviceLengthString(ByVal type As AttachingDeviceTypes) As String
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return FormatAsFraction(2.0) & """"
                Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return FormatAsFraction(2.0) & """"
                Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return FormatAsFraction(2.0) & """"
                Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return FormatAsFraction(2.0) & """"
                Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return FormatAsFraction(2.0) & """"
                Case AttachingDeviceTypes.CustomNippleUnion : Return String.Empty
                Case AttachingDeviceTypes.NippleUnionNipple_4In : Return FormatAsFraction(4.0) & """"
                Case AttachingDeviceTypes.NippleUnion_4InSS : Return FormatAsFraction(4.0) & """"
                Case AttachingDeviceTypes.NippleUnionNipple_4InSS : Return FormatAsFraction(4.0) & """"
                Case AttachingDeviceTypes.NippleUnionNipple_6In : Return FormatAsFraction(6.0) & """"
                Case AttachingDeviceTypes.NippleUnion_6InSS : Return FormatAsFraction(6.0) & """"
                Case AttachingDeviceTypes.NippleUnionNipple_6InSS : Return FormatAsFraction(6.0) & """"
                Case AttachingDeviceTypes.Spring_4InNippleUnion : Return FormatAsFraction(4.0) & """"
                Case AttachingDeviceTypes.Spring_6InNippleUnion : Return FormatAsFraction(6.0) & """"
                Case AttachingDeviceTypes.Spring_Bayonet : Return "~" & FormatAsFraction(1.0) & """"
                Case AttachingDeviceTypes.Spring_Oil : Return "~" & FormatAsFraction(1.0) & """"
                Case AttachingDeviceTypes.Spring_Std : Return "~" & FormatAsFraction(1.0) & """"
                Case AttachingDeviceTypes.SpringLoadedThreadedRetainer : Return "~" & FormatAsFraction(1.0) & """"
                Case AttachingDeviceTypes.Welded : Return "~" & FormatAsFraction(1.0) & """"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' The steel grades are looked up by exact name in CustomNippleUnionAssembly's standard
        ''' list on every call; a name missing from that list makes List.Find return Nothing, which
        ''' is then returned for the matching device types.
        ''' </summary>
        Public Shared Function GetAttachingDeviceMaterial(ByVal type As AttachingDeviceTypes) As Material
            Dim mList = CustomNippleUnionAssembly.GetStandardMaterials()
            Dim _304SS As Material = mList.Find(Function(mId) mId.Name = "304 SS")
            Dim _gal As Material = mList.Find(Function(mId) mId.Name = "Galvanized Steel")
            Dim _black As Material = mList.Find(Function(mId) mId.Name = "Black Steel")
            ' Brass does not come from that list; a new Material named Brass is built on each
            ' call.
            Dim _brass As New Material("Brass")

            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return _brass
                Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return _304SS
                Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return _304SS
                Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return _304SS
                Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return _304SS
                ' A custom nipple-union returns an empty Material, since its material belongs to
                ' the assembly; Unknown and the members from 101 up also end with an empty
                ' Material.
                Case AttachingDeviceTypes.CustomNippleUnion : Return New Material()
                Case AttachingDeviceTypes.NippleUnionNipple_4In : Return _gal
                Case AttachingDeviceTypes.NippleUnion_4InSS : Return _304SS
                Case AttachingDeviceTypes.NippleUnionNipple_4InSS : Return _304SS
                Case AttachingDeviceTypes.NippleUnionNipple_6In : Return _gal
                Case AttachingDeviceTypes.NippleUnion_6InSS : Return _304SS
                Case AttachingDeviceTypes.NippleUnionNipple_6InSS : Return _304SS
                Case AttachingDeviceTypes.Spring_4InNippleUnion : Return _gal
                Case AttachingDeviceTypes.Spring_6InNippleUnion : Return _gal
                Case AttachingDeviceTypes.Spring_Bayonet : Return _304SS
                Case AttachingDeviceTypes.Spring_Oil : Return _304SS
                Case AttachingDeviceTypes.Spring_Std : Return _304SS
                Case AttachingDeviceTypes.SpringLoadedThreadedRetainer : Return _304SS
                Case AttachingDeviceTypes.Welded : Return _304SS
            End Select
            Return New Material()
        End Function

        ''' <summary>
        ''' There is no separate design-type text; this returns the short string.
        ''' </summary>
        Public Shared Function GetAttachingDeviceDesignTypeString(ByVal type As AttachingDeviceTypes) As String
            Return GetAttachingDeviceTypeShortString(type)
        End Function

        ''' <summary>
        ''' Compression fittings and Welded are not spring loaded, and a custom nipple-union is
        ''' spring loaded only for the NippleUnion, NippleUnionCompression and NippleUnionNipple
        ''' designs. Every other value, including Unknown and the members from 101 up, falls through
        ''' to True.
        ''' </summary>
        Public Shared Function GetAttachingDeviceSpringLoading(ByVal type As AttachingDeviceTypes, ByVal customDesignType As CustomNippleUnionAssembly.Types) As Boolean
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule : Return False
                Case AttachingDeviceTypes.CompressionFittingSS_LavaFerrule : Return False
                Case AttachingDeviceTypes.CompressionFittingSS_NylonFerrule : Return False
                Case AttachingDeviceTypes.CompressionFittingSS_SSFerrule : Return False
                Case AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return False
                Case AttachingDeviceTypes.Welded : Return False
                Case AttachingDeviceTypes.CustomNippleUnion
                    Select Case customDesignType
                        Case CustomNippleUnionAssembly.Types.NippleUnion, CustomNippleUnionAssembly.Types.NippleUnionCompression, CustomNippleUnionAssembly.Types.NippleUnionNipple : Return True
                    End Select
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Welded is checked before the boolean lookup so it gets a worded answer instead of No;
        ''' custom devices take their text wholly from CustomNippleUnionAssembly.
        ''' </summary>
        Public Shared Function GetAttachingDeviceSpringLoadingString(ByVal type As AttachingDeviceTypes, ByVal customDesignType As CustomNippleUnionAssembly.Types) As String
            If type = AttachingDeviceTypes.CustomNippleUnion Then
                Return CustomNippleUnionAssembly.GetSpringLoadingString(customDesignType)
            ElseIf type = AttachingDeviceTypes.Welded Then
                Return "No. Welded."
            Else
                Return BooleanToYesNo(GetAttachingDeviceSpringLoading(type, customDesignType))
            End If
        End Function

        ''' <summary>
        ''' The custom design type matters only when type is CustomNippleUnion; every
        ''' non-compression value returns False.
        ''' </summary>
        Public Shared Function GetAttachingDeviceIsCompression(ByVal type As AttachingDeviceTypes, ByVal customDesignType As CustomNippleUnionAssembly.Types) As Boolean
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_LavaFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_NylonFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_SSFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return True
                Case AttachingDeviceTypes.CustomNippleUnion
                    If customDesignType = CustomNippleUnionAssembly.Types.NippleUnionCompression Then Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Only the five compression fittings are NPT; every other value, including
        ''' CustomNippleUnion and Unknown, returns NPSM.
        ''' </summary>
        Public Shared Function GetAttachingDeviceInternalThreadStyle(ByVal type As AttachingDeviceTypes) As String
            Select Case type
                Case AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_LavaFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_NylonFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_SSFerrule,
                    AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule : Return "NPT"
                Case Else
                    Return "NPSM"
            End Select
        End Function

        ''' <summary>
        ''' Any value other than the one transition type reads None; the short form below returns
        ''' the same text.
        ''' </summary>
        Public Shared Function GetLeadWireArmorTransitionTypeString(ByVal type As LeadWireArmorTransitionTypes) As String
            Select Case type
                Case LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375 : Return "3ft PVC/FEP Coated flex"
            End Select
            Return "None"
        End Function

        Public Shared Function GetLeadWireArmorTransitionTypeShortString(ByVal type As LeadWireArmorTransitionTypes) As String
            Select Case type
                Case LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375 : Return GetLeadWireArmorTransitionTypeString(type)
            End Select
            Return "None"
        End Function

        ''' <summary>
        ''' Returns the three pieces that fill positions 9 to 11 of a TC number, or 11, 12 and 14 of
        ''' an RTD number. For the one transition type the middle piece is X, which triggers a
        ''' description callout. The Z triple for None is not used by the builders, which write
        ''' their own filler.
        ''' </summary>
        Public Shared Function GetLeadWireArmorTransitionCatalogSymbols(ByVal type As LeadWireArmorTransitionTypes) As Tuple(Of String, String, String)
            Select Case type
                Case LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375 : Return New Tuple(Of String, String, String)("3-36", "X", "T2")
            End Select
            Return New Tuple(Of String, String, String)("Z", "Z", "Z")
        End Function

        ''' <summary>
        ''' Same triple as above, but the first piece uses the bracketed form the catalog options
        ''' need in place of the hyphenated one.
        ''' </summary>
        Public Shared Function GetLeadWireArmorTransitionCatalogSymbolsForCatalogOptions(ByVal type As LeadWireArmorTransitionTypes) As Tuple(Of String, String, String)
            Select Case type
                Case LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375 : Return New Tuple(Of String, String, String)("3[36]", "X", "T2")
            End Select
            Return New Tuple(Of String, String, String)("Z", "Z", "Z")
        End Function

        ''' <summary>
        ''' Fills only the middle description, the piece that is X in the triple. It reads the
        ''' configuration's TC type, so J, K and E each get their own text, while any other TC type,
        ''' and every RTD (whose TCType is Unknown), gets the default.
        ''' </summary>
        Public Shared Function GetLeadWireArmorTransitionCatalogSymbolDescriptions(ByVal pc As ProbeConfiguration) As Tuple(Of String, String, String)
            Select Case pc.LeadWireArmorTransitionType
                Case LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375
                    Dim item2 = "6FLEX188PB"
                    Select Case pc.TCType
                        Case ProbeTypes.TCType.Types.J : item2 = "6FLEX188TR"
                        Case ProbeTypes.TCType.Types.K : item2 = "6FLEX188YWPVC"
                        Case ProbeTypes.TCType.Types.E : item2 = "6FLEX188PRPVC"
                    End Select
                    Return New Tuple(Of String, String, String)(String.Empty, item2, String.Empty)
            End Select
            Return New Tuple(Of String, String, String)(String.Empty, String.Empty, String.Empty)
        End Function

        ''' <summary>
        ''' The standard name comes first, then the other name with an Other: prefix; with both
        ''' names empty the result is Unspecified.
        ''' </summary>
        Public Shared Function GetSheathMaterialString(ByVal sheathMaterial As Material, ByVal otherSheathMaterial As Material) As String
            If Not String.IsNullOrEmpty(sheathMaterial.Name) Then Return sheathMaterial.Name
            If Not String.IsNullOrEmpty(otherSheathMaterial.Name) Then Return "Other: " & otherSheathMaterial.Name
            Return "Unspecified"
        End Function

        Public Enum InsulatorMaterial
            Unknown = 0
            MagnesiumOxide
            AluminumOxide
            Kapton
            Teflon
            Fiberglass
            Fiberglass_HT
        End Enum

        ''' <summary>
        ''' Formatted for HTML with subscript tags; the NoFormat variant below gives the same text
        ''' without markup. Unknown returns empty.
        ''' </summary>
        Public Shared Function GetInsulatorMaterialString(ByVal material As InsulatorMaterial) As String
            Select Case material
                Case InsulatorMaterial.AluminumOxide : Return "Aluminum Oxide (Al<sub>2</sub>O<sub>3</sub>)"
                Case InsulatorMaterial.Fiberglass : Return "Fiberglass"
                Case InsulatorMaterial.Fiberglass_HT : Return "Hi Temp Fiberglass"
                Case InsulatorMaterial.Kapton : Return "Kapton"
                Case InsulatorMaterial.MagnesiumOxide : Return "Magnesium Oxide (MgO)"
                Case InsulatorMaterial.Teflon : Return "Teflon"
            End Select
            Return String.Empty
        End Function

        Public Shared Function GetInsulatorMaterialStringNoFormat(ByVal material As InsulatorMaterial) As String
            Select Case material
                Case InsulatorMaterial.AluminumOxide : Return "Aluminum Oxide (Al2O3)"
                Case InsulatorMaterial.Fiberglass : Return "Fiberglass"
                Case InsulatorMaterial.Fiberglass_HT : Return "Hi Temp Fiberglass"
                Case InsulatorMaterial.Kapton : Return "Kapton"
                Case InsulatorMaterial.MagnesiumOxide : Return "Magnesium Oxide (MgO)"
                Case InsulatorMaterial.Teflon : Return "Teflon"
            End Select
            Return String.Empty
        End Function

        Public Enum WireSizes
            Unknown = 0
            AWG13
            AWG16
            AWG18
            AWG24
        End Enum

        ''' <summary>
        ''' Unknown returns an empty string.
        ''' </summary>
        Public Shared Function GetWireSizeString(ByVal wireSize As WireSizes) As String
            Select Case wireSize
                Case WireSizes.AWG13 : Return "13 AWG"
                Case WireSizes.AWG16 : Return "16 AWG"
                Case WireSizes.AWG18 : Return "18 AWG"
                Case WireSizes.AWG24 : Return "24 AWG"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Builds text such as Type K from the TC type's enum name.
        ''' </summary>
        Public Shared Function GetTCTypeString(ByVal tc As TCType) As String
            Return "Type " & tc.Type.ToString
        End Function

        ''' <summary>
        ''' Prefixes 1 to the TC type name, so type K gives 1K; GetCatalogOptions reproduces this as
        ''' key 1 set to 1 and key 2 set to the type name.
        ''' </summary>
        Public Shared Function GetTCTypeCatalogSymbol(ByVal tc As TCType) As String
            Return "1" & tc.Type.ToString
        End Function

        ''' <summary>
        ''' The enum name serves as display text, so the values read Standard or Special.
        ''' </summary>
        Public Shared Function GetTCLimitsOfErrorTypeString(ByVal type As TCLimitsOfErrorTypes) As String
            Return type.ToString
        End Function
        ''' <summary>
        ''' Single elements use 1 for Standard and 3 for Special, dual elements 2 and 4; an element
        ''' value outside the enum returns empty.
        ''' </summary>
        Public Shared Function GetLimitsOfErrorCatalogSymbol(ByVal type As TCLimitsOfErrorTypes, ByVal elementType As ElementTypes) As String
            Select Case elementType
                Case ElementTypes._Single
                    Select Case type
                        Case TCLimitsOfErrorTypes.Special : Return "3"
                        Case TCLimitsOfErrorTypes.Standard : Return "1"
                    End Select
                Case ElementTypes.Dual
                    Select Case type
                        Case TCLimitsOfErrorTypes.Special : Return "4"
                        Case TCLimitsOfErrorTypes.Standard : Return "2"
                    End Select
            End Select
            Return String.Empty
        End Function

        Public Shared Function GetTCMeasuringJunctionTypeString(ByVal type As TCMeasuringJunctionTypes) As String
            Return type.ToString
        End Function

        ''' <summary>
        ''' Maps each junction type to its first letter: U, G or I.
        ''' </summary>
        Public Shared Function GetMeasuringJunctionCatalogSymbol(ByVal type As TCMeasuringJunctionTypes) As String
            Select Case type
                Case TCMeasuringJunctionTypes.Grounded : Return "G"
                Case TCMeasuringJunctionTypes.Isolated : Return "I"
                Case TCMeasuringJunctionTypes.Ungrounded : Return "U"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Thermocouples always report magnesium oxide insulation, whatever the temperature, unlike
        ''' the RTD lookup.
        ''' </summary>
        Public Shared Function GetTCInsulatorMaterial() As InsulatorMaterial
            Return InsulatorMaterial.MagnesiumOxide
        End Function

        Public Shared Function GetTCInsulatorMaterialString() As String
            Return GetInsulatorMaterialString(GetTCInsulatorMaterial)
        End Function

        Public Shared Function GetTCInsulatorMaterialStringNoFormat() As String
            Return GetInsulatorMaterialStringNoFormat(GetTCInsulatorMaterial)
        End Function

        ''' <summary>
        ''' Bore size is compared exactly with 0.26: a single element gets 16 AWG at 0.26 and 13 AWG
        ''' otherwise, a dual element 18 AWG and 16 AWG. A bore of 0.2600001 therefore takes the 13
        ''' or 16 AWG branch.
        ''' </summary>
        Public Shared Function GetTCWireSize(ByVal boreSize As Double, ByVal elementType As ElementTypes) As WireSizes
            Select Case elementType
                Case ElementTypes._Single
                    If boreSize = 0.26 Then Return WireSizes.AWG16 Else Return WireSizes.AWG13
                Case ElementTypes.Dual
                    If boreSize = 0.26 Then Return WireSizes.AWG18 Else Return WireSizes.AWG16
            End Select
            Return WireSizes.Unknown
        End Function

        Public Shared Function GetTCWireSizeString(ByVal boreSize As Double, ByVal elementType As ElementTypes) As String
            Return GetWireSizeString(GetTCWireSize(boreSize, elementType))
        End Function

        ''' <summary>
        ''' Accepts anything up to and including 660, so 660.1 returns False; NaN returns True
        ''' because the greater-than test on it is false.
        ''' </summary>
        Public Shared Function IsValidTemperature(ByVal tempC As Double) As Boolean
            If tempC > 660 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Every RTD shares catalog symbol 3, which also appears as key 1 of the RTD catalog
        ''' options; the argument is not read.
        ''' </summary>
        Public Shared Function GetRTDTypeCatalogSymbol(ByVal rtd As RTDType) As String
            Return "3"
        End Function

        ''' <summary>
        ''' Chr(177) and Chr(176) give the plus-minus and degree signs under a Western code page;
        ''' _P15 and _P3 add the class labels A and B. Unknown returns empty.
        ''' </summary>
        Public Shared Function GetRTDToleranceString(ByVal tolerance As RTDToleranceOptions) As String
            Select Case tolerance
                Case RTDToleranceOptions._P03 : Return Chr(177) & "0.03" & Chr(176)
                Case RTDToleranceOptions._P06 : Return Chr(177) & "0.06" & Chr(176)
                Case RTDToleranceOptions._P15 : Return Chr(177) & "0.15" & Chr(176) & " (Cl. A)"
                Case RTDToleranceOptions._P3 : Return Chr(177) & "0.30" & Chr(176) & " (Cl. B)"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Unknown, or any value outside the four tolerances, returns X.
        ''' </summary>
        Public Shared Function GetRTDToleranceCatalogSymbol(ByVal tolerance As RTDToleranceOptions) As String
            Select Case tolerance
                Case RTDToleranceOptions._P03 : Return "S"
                Case RTDToleranceOptions._P06 : Return "P"
                Case RTDToleranceOptions._P15 : Return "E"
                Case RTDToleranceOptions._P3 : Return "B"
            End Select
            Return "X"
        End Function
        ''' <summary>
        ''' Select Case compares Doubles exactly, so only the literal values 0.03, 0.06, 0.15 and
        ''' 0.3 match; a computed 0.1 + 0.2, which is 0.30000000000000004, returns Unknown.
        ''' </summary>
        Public Shared Function GetRTDToleranceFromValue(ByVal tolerance As Double) As RTDToleranceOptions
            Select Case tolerance
                Case 0.03 : Return RTDToleranceOptions._P03
                Case 0.06 : Return RTDToleranceOptions._P06
                Case 0.15 : Return RTDToleranceOptions._P15
                Case 0.3 : Return RTDToleranceOptions._P3
            End Select
            Return RTDToleranceOptions.Unknown
        End Function

        ''' <summary>
        ''' Standard is abbreviated to Std; any other value, such as Swaged, returns its enum name.
        ''' </summary>
        Public Shared Function GetRTDElementConstructionString(ByVal constructionType As RTDElementConstructionTypes) As String
            Select Case constructionType
                Case RTDElementConstructionTypes.Standard : Return "Std"
            End Select
            Return constructionType.ToString
        End Function

        ''' <summary>
        ''' Single elements use S and J, dual elements D and K, for Standard and Swaged
        ''' respectively.
        ''' </summary>
        Public Shared Function GetRTDElementConstructionCatalogSymbol(ByVal type As RTDElementConstructionTypes, ByVal elementType As ElementTypes) As String
            Select Case elementType
                Case ElementTypes._Single
                    Select Case type
                        Case RTDElementConstructionTypes.Standard : Return "S"
                        Case RTDElementConstructionTypes.Swaged : Return "J"
                    End Select
                Case ElementTypes.Dual
                    Select Case type
                        Case RTDElementConstructionTypes.Standard : Return "D"
                        Case RTDElementConstructionTypes.Swaged : Return "K"
                    End Select
            End Select
            Return String.Empty
        End Function

        Public Shared Function GetRTDWireConfigurationString(ByVal type As RTDWireConfigurationTypes) As String
            Select Case type
                Case RTDWireConfigurationTypes.Wire_2 : Return "2 Wire"
                Case RTDWireConfigurationTypes.Wire_3 : Return "3 Wire"
                Case RTDWireConfigurationTypes.Wire_4 : Return "4 Wire"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' 2, 3 and 4 wires map to T, Y and W; Unknown returns empty, which leaves that position
        ''' blank in the part number.
        ''' </summary>
        Public Shared Function GetRTDWireConfigurationCatalogSymbol(ByVal type As RTDWireConfigurationTypes) As String
            Select Case type
                Case RTDWireConfigurationTypes.Wire_2 : Return "T"
                Case RTDWireConfigurationTypes.Wire_3 : Return "Y"
                Case RTDWireConfigurationTypes.Wire_4 : Return "W"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Swaged construction always gets magnesium oxide. For Standard, Second is tested in
        ''' ascending bands with inclusive upper limits of 0, 200, 285, 350 and 600, so 285 is still
        ''' in the third band and 285.5 in the fourth. Anything above 600, including the
        ''' Double.MaxValue sentinel, falls through to magnesium oxide.
        ''' </summary>
        Public Shared Function GetRTDInsulatorMaterial(ByVal elementConstructionType As RTDElementConstructionTypes, ByVal maxTemp As Pair) As InsulatorMaterial
            If elementConstructionType = RTDElementConstructionTypes.Standard Then
                If maxTemp.Second <= 0 Then Return InsulatorMaterial.Kapton
                If maxTemp.Second > 0 And maxTemp.Second <= 200 Then Return InsulatorMaterial.Teflon
                If maxTemp.Second > 200 And maxTemp.Second <= 285 Then Return InsulatorMaterial.Kapton
                If maxTemp.Second > 285 And maxTemp.Second <= 350 Then Return InsulatorMaterial.Fiberglass
                If maxTemp.Second > 350 And maxTemp.Second <= 600 Then Return InsulatorMaterial.Fiberglass_HT
            End If
            Return InsulatorMaterial.MagnesiumOxide
        End Function

        Public Shared Function GetRTDInsulatorMaterialString(ByVal elementConstructionType As RTDElementConstructionTypes, ByVal maxTemp As Pair) As String
            Return GetInsulatorMaterialString(GetRTDInsulatorMaterial(elementConstructionType, maxTemp))
        End Function

        Public Shared Function GetRTDInsulatorMaterialStringNoFormat(ByVal elementConstructionType As RTDElementConstructionTypes, ByVal maxTemp As Pair) As String
            Return GetInsulatorMaterialStringNoFormat(GetRTDInsulatorMaterial(elementConstructionType, maxTemp))
        End Function

        ''' <summary>
        ''' RTDs always report 24 AWG, whatever the element type or bore.
        ''' </summary>
        Public Shared Function GetRTDWireSize() As WireSizes
            Return WireSizes.AWG24
        End Function

        Public Shared Function GetRTDWireSizeString() As String
            Return GetWireSizeString(GetRTDWireSize)
        End Function

        ''' <summary>
        ''' Bands use strict less-than, so each limit belongs to the next band: 199.9 gives B and
        ''' 200 gives C. A value of 660 or more, including the Double.MaxValue sentinel, gives X,
        ''' which the Process functions turn into a Deg C callout.
        ''' </summary>
        Public Shared Function GetMaxTempAtTipCatalogSymbol(ByVal maxTemp As Pair) As String
            If maxTemp.Second < 0 Then Return "A"
            If maxTemp.Second < 200 Then Return "B"
            If maxTemp.Second < 285 Then Return "C"
            If maxTemp.Second < 350 Then Return "D"
            If maxTemp.Second < 660 Then Return "E"
            Return "X"
        End Function

        ''' <summary>
        ''' Uses the same band edges as the catalog symbol but yields the prefix that replaces the
        ''' standard-construction placeholder in the RTD long form: 250 gives 5 and 300 gives 1. At
        ''' 660 or above it returns empty, which leaves that prefix blank.
        ''' </summary>
        Public Shared Function GetMaxTempAtTipStandardElementConstructionPrefix(ByVal maxTemp As Pair) As String
            If maxTemp.Second < 0 Then Return "5"
            If maxTemp.Second < 200 Then Return "3"
            If maxTemp.Second < 285 Then Return "5"
            If maxTemp.Second < 350 Then Return "1"
            If maxTemp.Second < 660 Then Return "4"
            Return String.Empty
        End Function

        ''' <summary>
        ''' Works in Fahrenheit, unlike the Celsius tip values elsewhere. For RTD, a value up to
        ''' 500, or either extreme sentinel, gives 316 SS and a value up to 2000 the second
        ''' material; TC raises the first limit to 1600. Above 2000 both families leave the Select
        ''' for the final material, and any other family always gets 316 SS. Example: at 800 an RTD
        ''' gets the second material and a TC 316 SS.
        ''' </summary>
        Public Shared Function GetRecommendedSheathMaterial(ByVal maxTempAtTipF As Double, ByVal family As ProbeType.ProbeTypeFamilies) As Material
            Select Case family
                Case ProbeType.ProbeTypeFamilies.RTD
                    If maxTempAtTipF <= 500 Or maxTempAtTipF = Double.MaxValue Or maxTempAtTipF = Double.MinValue Then Return EngineeringHelper.GetMaterialByName("316 SS")
                    If maxTempAtTipF <= 2000 Then Return EngineeringHelper.GetMaterialByName("Inconel 600")
                Case ProbeType.ProbeTypeFamilies.TC
                    If maxTempAtTipF <= 1600 Or maxTempAtTipF = Double.MaxValue Or maxTempAtTipF = Double.MinValue Then Return EngineeringHelper.GetMaterialByName("316 SS")
                    If maxTempAtTipF <= 2000 Then Return EngineeringHelper.GetMaterialByName("Inconel 600")
                Case Else
                    Return EngineeringHelper.GetMaterialByName("316 SS")
            End Select
            Return EngineeringHelper.GetMaterialByName("Stabaloy")
        End Function

        ''' <summary>
        ''' Follows DisplayUnitStandard, so keys are millimetres in Metric and inches otherwise.
        ''' </summary>
        Public ReadOnly Property StandardSheathDiametersList As Dictionary(Of Double, String)
            Get
                Return GetStandardSheathDiametersList(DisplayUnitStandard)
            End Get
        End Property

        ''' <summary>
        ''' Metric keys are millimetres, and every one except 6.0 is an inch size times 25.4;
        ''' English keys are inches. In the Metric case the loop variable holds millimetres despite
        ''' its name. Labels round millimetres to two places (7.9375 shows as 7.94mm) or format
        ''' inches as a fraction, and the standard size, 6 mm or 0.25 inch, is tagged (Std).
        ''' </summary>
        Public Shared Function GetStandardSheathDiametersList(ByVal inUnitStandard As UnitStandards) As Dictionary(Of Double, String)
            Dim diameters As New List(Of Double)
            Dim result As New Dictionary(Of Double, String)

            If inUnitStandard = UnitStandards.Metric Then
                diameters.Add(12.7)
                diameters.Add(9.525)
                diameters.Add(7.9375)
                diameters.Add(6.0)
                diameters.Add(4.7625)
                diameters.Add(3.175)
                diameters.Add(1.5875)
                diameters.Add(1.016)
            Else
                diameters.Add(0.5)
                diameters.Add(0.375)
                diameters.Add(0.3125)
                diameters.Add(0.25)
                diameters.Add(0.1875)
                diameters.Add(0.125)
                diameters.Add(0.0625)
                diameters.Add(0.04)
            End If

            For Each diameterInches In diameters
                ' IIf returns Object, so the comparison is late-bound and matches only the exact
                ' value 6 in Metric or 0.25 otherwise.
                Dim tag = If(diameterInches = IIf(inUnitStandard = UnitStandards.Metric, 6, 0.25), " (Std)", String.Empty)
                If inUnitStandard = UnitStandards.Metric Then
                    result.Add(diameterInches, Math.Round(diameterInches, 2) & "mm" & tag)
                Else
                    result.Add(diameterInches, FormatAsFraction(diameterInches) & """" & tag)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Matches exact Doubles against the diameters GetStandardSheathDiametersList offers, plus
        ''' rounded alternates such as 0.313 beside 0.3125 and 7.9502 beside 7.9375. The two
        ''' smallest sizes map to E and F only for TC, so an RTD at 0.0625 inch gets X. Metric 6 mm
        ''' gets R while the English quarter inch gets B, so the two tables do not share every
        ''' symbol.
        ''' </summary>
        Public Shared Function GetSheathDiameterCatalogSymbol(ByVal diameter As Double, ByVal probeFamily As ProbeType.ProbeTypeFamilies, ByVal unitStandard As UnitStandards) As String
            If unitStandard = UnitStandards.Metric Then
                Select Case diameter
                    Case 12.7 : Return "P"
                    Case 9.525 : Return "A"
                    Case 7.9375, 7.9502 : Return "Y"
                    Case 6.0 : Return "R"
                    Case 4.7625, 4.7752 : Return "C"
                    Case 3.175 : Return "D"
                    Case Else
                        If probeFamily = ProbeType.ProbeTypeFamilies.TC Then
                            Select Case diameter
                                Case 1.5875, 1.6002 : Return "E"
                                Case 1.016 : Return "F"
                            End Select
                        End If
                End Select
            Else
                Select Case diameter
                    Case 0.5 : Return "P"
                    Case 0.375 : Return "A"
                    Case 0.3125, 0.313 : Return "Y"
                    Case 0.25 : Return "B"
                    Case 0.1875, 0.188 : Return "C"
                    Case 0.125 : Return "D"
                    Case Else
                        If probeFamily = ProbeType.ProbeTypeFamilies.TC Then
                            Select Case diameter
                                Case 0.0625, 0.063 : Return "E"
                                Case 0.04 : Return "F"
                            End Select
                        End If
                End Select
            End If
            ' Any diameter that matches no case, including a value off by rounding, ends here as
            ' X; the Process functions then add an X: Sheath Diameter callout.
            Return "X"
        End Function

        ''' <summary>
        ''' Builds two part-number strings in a Pair. First carries the cold-end termination symbol
        ''' and every special-order callout. Second uses the long lead-wire form, has no cold-end
        ''' symbol and skips the cold-end callouts. Both still contain &lt;&lt;...&gt;&gt;
        ''' placeholders. ProcessLANDAVELPartNumber or ProcessLANDAVELPartNumberWithThermowell must
        ''' replace them before the text is shown. For an RTD with no max tip temperature, or for an
        ''' Unknown family, First and Second stay Nothing.
        ''' </summary>
        Public Function BuildLANDAVELPartNumber(ByVal isStandardDiameter As Boolean) As Pair

            ' msgListFirst collects callouts for First and msgListSecond those for Second; most go
            ' into both lists, but the cold-end callouts go only to First.
            Dim landavelPartNumber As New Pair
            Dim msgListFirst As New List(Of String)
            Dim msgListSecond As New List(Of String)

            ' pn holds the shared leading positions; its text is copied into Second and then into
            ' First, so both strings continue from the same prefix.
            Dim pn = New Text.StringBuilder

            ' Computed once for both families; the descriptions read this configuration's TC type,
            ' so for an RTD they use the default text.
            Dim lwat = GetLeadWireArmorTransitionCatalogSymbols(_leadWireArmorTransitionType)
            Dim lwatDescs = GetLeadWireArmorTransitionCatalogSymbolDescriptions(Me)

            ' TC example: a type K, single element, standard limits, a sheath whose catalog symbol
            ' is M, a grounded junction and a standard spring give the prefix
            ' 1K1<<Sensor_Diameter_Symbol>>MG<<Sensor_Length>>S.
            If _probeType.Family = ProbeType.ProbeTypeFamilies.TC Then
                pn.Append(GetProbeTypeCatalogSymbol(_probeType))    '1
                pn.Append(GetLimitsOfErrorCatalogSymbol(_tcLimitsOfErrorType, _elementType))    '2
                ' The diameter symbol is left for the Process functions, which know the actual
                ' sheath diameter; a non-standard diameter also queues a suffix placeholder in
                ' both callout lists.
                pn.Append("<<Sensor_Diameter_Symbol>>") '3
                If Not isStandardDiameter Then
                    msgListFirst.Add("<<Sensor_Diameter_Suffix>>")
                    msgListSecond.Add("<<Sensor_Diameter_Suffix>>")
                End If

                ' The symbol comes from a fresh lookup by name through EngineeringHelper, not from
                ' the stored Material's own LANDAVELCatalogSymbol.
                If Not String.IsNullOrEmpty(_sheathMaterial.Name) Then
                    pn.Append(EngineeringHelper.GetMaterialByName(_sheathMaterial.Name).LANDAVELCatalogSymbol)     '4
                Else
                    ' With no standard name this position is X and the other material's name
                    ' becomes a callout in both strings; if both names are empty the callout ends
                    ' after the dash.
                    pn.Append("X")  '4
                    msgListFirst.Add("X: Sheath Material - " & _sheathMaterialOther.Name)
                    msgListSecond.Add("X: Sheath Material - " & _sheathMaterialOther.Name)
                End If

                pn.Append(GetMeasuringJunctionCatalogSymbol(_tcMeasuringJunctionType))  '5
                pn.Append("<<Sensor_Length>>")    '6

                ' A custom nipple-union adds its own part-number text; any other device adds its
                ' catalog symbol, braces included.
                If _attachingDeviceType = AttachingDeviceTypes.CustomNippleUnion Then
                    pn.Append(_customNippleUnionAssembly.BuildLANDAVELPartNumber)    '7
                Else
                    pn.Append(GetAttachingDeviceCatalogSymbol(_attachingDeviceType))    '7
                End If
                ' Second, the long lead-wire form: with no transition it appends a fixed lead-wire
                ' segment, otherwise all three triple pieces as they stand, X included. The X
                ' callouts queued further down for First also go into msgListSecond, so Second
                ' still lists them.
                landavelPartNumber.Second = pn.ToString '=2
                landavelPartNumber.Second &= "<<ProcessNPT_Symbol>>"     '8
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    landavelPartNumber.Second &= "7-3.5GZ"    '9
                Else
                    landavelPartNumber.Second &= lwat.Item1    '9
                    landavelPartNumber.Second &= lwat.Item2    '10
                    landavelPartNumber.Second &= lwat.Item3    '11
                End If
                landavelPartNumber.Second &= "A"     '12

                ' First restarts from the same prefix so that its positions from 9 onward can
                ' differ from Second.
                landavelPartNumber.First = pn.ToString   '=1
                landavelPartNumber.First &= "<<ProcessNPT_Symbol>>"      '8
                ' No transition writes ZZZ for positions 9 to 11; otherwise each piece is written,
                ' and an X piece also adds its description to both lists. With the one transition
                ' type only the middle piece is X, so a type K thermocouple gets the callout X:
                ' 6FLEX188YWPVC.
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    landavelPartNumber.First &= "ZZZ"    '9
                Else
                    If lwat.Item1 = "X" Then
                        landavelPartNumber.First &= "X"      '9
                        msgListFirst.Add("X: " & lwatDescs.Item1)
                        msgListSecond.Add("X: " & lwatDescs.Item1)
                    Else
                        landavelPartNumber.First &= lwat.Item1    '9
                    End If

                    If lwat.Item2 = "X" Then
                        landavelPartNumber.First &= "X"     '10
                        msgListFirst.Add("X: " & lwatDescs.Item2)
                        msgListSecond.Add("X: " & lwatDescs.Item2)
                    Else
                        landavelPartNumber.First &= lwat.Item2    '10
                    End If

                    If lwat.Item3 = "X" Then
                        landavelPartNumber.First &= "X"     '11
                        msgListFirst.Add("X: " & lwatDescs.Item3)
                        msgListSecond.Add("X: " & lwatDescs.Item3)
                    Else
                        landavelPartNumber.First &= lwat.Item3    '11
                    End If
                End If

                ' The cold-end symbol goes only into First. An X symbol adds the termination's
                ' type text, plus any transmitter number, as a callout and then ignores the
                ' extras; otherwise a breakaway chain or Ex union appends one more X, and with
                ' both set the callout reads X: Clasp (6SPL316H), 3/4" Ex Union (6UNA34MF).
                Dim cst = LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetCatalogSymbol(_coldEndTermination.Type)
                landavelPartNumber.First &= cst            '13
                If cst = "X" Then
                    msgListFirst.Add("X: " & LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetTypeString(_coldEndTermination.Type) & If(String.IsNullOrEmpty(_coldEndTermination.TransmitterPartNumber), String.Empty, " " & _coldEndTermination.TransmitterPartNumber))
                ElseIf _coldEndTermination.BreakawayChain Or _coldEndTermination.ExUnion Then
                    Dim lst As New List(Of String)
                    If _coldEndTermination.BreakawayChain Then lst.Add("Clasp (6SPL316H)")
                    If _coldEndTermination.ExUnion Then lst.Add("3/4"" Ex Union (6UNA34MF)")
                    landavelPartNumber.First &= "X"           '14
                    msgListFirst.Add("X: " & JoinFromListOfString(lst, ", "))
                End If

                ' The tagging suffix placeholder is always queued, so both lists hold at least one
                ' item and the joined callouts are always appended after a semicolon separator.
                landavelPartNumber.First &= "<<Tagging_Symbol>>"     '14
                landavelPartNumber.Second &= "<<Tagging_Symbol>>"    '15
                msgListFirst.Add("<<Tagging_Suffix>>")
                msgListSecond.Add("<<Tagging_Suffix>>")
                If msgListFirst.Count > 0 Then landavelPartNumber.First &= "; " & JoinFromListOfString(msgListFirst, "; ")
                If msgListSecond.Count > 0 Then landavelPartNumber.Second &= "; " & JoinFromListOfString(msgListSecond, "; ")

            ElseIf _probeType.Family = ProbeType.ProbeTypeFamilies.RTD And _maxTempAtTip.Second < Double.MaxValue And Not Double.IsNaN(_maxTempAtTip.Second) Then

                ' Taken only for an RTD whose MaxTempAtTip.Second is a real number below the
                ' Double.MaxValue sentinel. For example, tolerance _P15 with a Standard single
                ' element starts 3ES, followed by the diameter placeholder, a fixed N, the sheath
                ' symbol, the length and temperature placeholders and the device symbol.
                pn.Append(GetProbeTypeCatalogSymbol(_probeType))   '1
                pn.Append(GetRTDToleranceCatalogSymbol(_rtdTolerance))  '2
                pn.Append(GetRTDElementConstructionCatalogSymbol(_rtdElementConstructionType, _elementType))  '3
                pn.Append("<<Sensor_Diameter_Symbol>>") '4
                If Not isStandardDiameter Then
                    msgListFirst.Add("<<Sensor_Diameter_Suffix>>")
                    msgListSecond.Add("<<Sensor_Diameter_Suffix>>")
                End If
                ' Position 5 is a fixed N for every RTD; GetCatalogOptions adds the same N to its
                ' key 4 after the diameter symbol.
                pn.Append("N") '5

                If Not String.IsNullOrEmpty(_sheathMaterial.Name) Then
                    pn.Append(EngineeringHelper.GetMaterialByName(_sheathMaterial.Name).LANDAVELCatalogSymbol) '6
                Else
                    pn.Append("X")  '6
                    msgListFirst.Add("X: Sheath Material - " & _sheathMaterialOther.Name)
                    msgListSecond.Add("X: Sheath Material - " & _sheathMaterialOther.Name)
                End If
                pn.Append("<<Sensor_Length>>")  '7

                ' Always a placeholder, filled from Second by GetMaxTempAtTipCatalogSymbol. The
                ' suffix placeholder is queued when First reaches 660, but the Process functions
                ' give it text only when the Second-based symbol is X and otherwise replace it
                ' with nothing.
                pn.Append("<<RTDMaxTempAtTip_Symbol>>")     '8
                If _maxTempAtTip.First >= 660 Then
                    msgListFirst.Add("<<RTDMaxTempAtTip_Suffix>>")
                    msgListSecond.Add("<<RTDMaxTempAtTip_Suffix>>")
                End If

                If _attachingDeviceType = AttachingDeviceTypes.CustomNippleUnion Then
                    pn.Append(_customNippleUnionAssembly.BuildLANDAVELPartNumber)    '9
                Else
                    pn.Append(GetAttachingDeviceCatalogSymbol(_attachingDeviceType))    ' Attaching Device - 9
                End If
                ' RTD long form: with no transition, a Standard element gets the
                ' temperature-prefix placeholder and a Swaged element a fixed 6, each followed by
                ' the 3.5-inch text, so a 250 °C tip ends up as 5 - 3.5". Then come Z or the
                ' middle piece, the wire symbol, Z or the third piece, and a closing A.
                landavelPartNumber.Second = pn.ToString '=2
                landavelPartNumber.Second &= "<<ProcessNPT_Symbol>>"     '10
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    If _rtdElementConstructionType = RTDElementConstructionTypes.Standard Then
                        landavelPartNumber.Second &= "<<RTDMaxTempAtTip_StandardElementConstructionPrefix>> - 3.5"""
                    Else
                        landavelPartNumber.Second &= "6 - 3.5"""   '11
                    End If
                Else
                    landavelPartNumber.Second &= lwat.Item1    '11
                End If
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    landavelPartNumber.Second &= "Z"    '12
                Else
                    landavelPartNumber.Second &= lwat.Item2    '12
                End If
                landavelPartNumber.Second &= GetRTDWireConfigurationCatalogSymbol(_rtdWireConfigurationType)     '13
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    landavelPartNumber.Second &= "Z"   '14
                Else
                    landavelPartNumber.Second &= lwat.Item3    '14
                End If
                landavelPartNumber.Second &= "A"     '15

                ' The RTD short form writes ZZ for positions 11 and 12 when there is no
                ' transition, puts the wire symbol at 13 and Z or the third piece at 14, and
                ' queues X callouts as in the TC branch.
                landavelPartNumber.First = pn.ToString   '=1
                landavelPartNumber.First &= "<<ProcessNPT_Symbol>>"      '10
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    landavelPartNumber.First &= "ZZ"    '11
                Else
                    If lwat.Item1 = "X" Then
                        landavelPartNumber.First &= "X"      '11
                        msgListFirst.Add("X: " & lwatDescs.Item1)
                        msgListSecond.Add("X: " & lwatDescs.Item1)
                    Else
                        landavelPartNumber.First &= lwat.Item1    '11
                    End If
                    If lwat.Item2 = "X" Then
                        landavelPartNumber.First &= "X"     '12
                        msgListFirst.Add("X: " & lwatDescs.Item2)
                        msgListSecond.Add("X: " & lwatDescs.Item2)
                    Else
                        landavelPartNumber.First &= lwat.Item2    '12
                    End If
                End If
                landavelPartNumber.First &= GetRTDWireConfigurationCatalogSymbol(_rtdWireConfigurationType)     '13
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    landavelPartNumber.First &= "Z"   '14
                Else
                    If lwat.Item3 = "X" Then
                        landavelPartNumber.First &= "X"     '14
                        msgListFirst.Add("X: " & lwatDescs.Item3)
                        msgListSecond.Add("X: " & lwatDescs.Item3)
                    Else
                        landavelPartNumber.First &= lwat.Item3    '14
                    End If
                End If

                ' The cold end is handled as in the TC branch: only First gets the symbol and
                ' extras, and the extras are listed only when the symbol is not already X.
                Dim cst = LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetCatalogSymbol(_coldEndTermination.Type)
                landavelPartNumber.First &= cst            '15
                If cst = "X" Then
                    msgListFirst.Add("X: " & LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetTypeString(_coldEndTermination.Type) & If(String.IsNullOrEmpty(_coldEndTermination.TransmitterPartNumber), String.Empty, " " & _coldEndTermination.TransmitterPartNumber))
                ElseIf _coldEndTermination.BreakawayChain Or _coldEndTermination.ExUnion Then
                    Dim lst As New List(Of String)
                    If _coldEndTermination.BreakawayChain Then lst.Add("Clasp (6SPL316H)")
                    If _coldEndTermination.ExUnion Then lst.Add("3/4"" Ex Union (6UNA34MF)")
                    landavelPartNumber.First &= "X"           '16
                    msgListFirst.Add("X: " & JoinFromListOfString(lst, ", "))
                End If

                ' The closing steps match the TC branch; the tagging suffix just queued keeps both
                ' lists non-empty.
                landavelPartNumber.First &= "<<Tagging_Symbol>>"     '16
                landavelPartNumber.Second &= "<<Tagging_Symbol>>"    '17
                msgListFirst.Add("<<Tagging_Suffix>>")
                msgListSecond.Add("<<Tagging_Suffix>>")
                If msgListFirst.Count > 0 Then landavelPartNumber.First &= "; " & JoinFromListOfString(msgListFirst, "; ")
                If msgListSecond.Count > 0 Then landavelPartNumber.Second &= "; " & JoinFromListOfString(msgListSecond, "; ")

            ElseIf _probeType.Family = ProbeType.ProbeTypeFamilies.Bimetal Then
                ' A bimetal sets only First, taken whole from the bimetal's own builder; Second
                ' stays Nothing and no sensor placeholders are added here.
                Dim bm = _bimetal.BuildPartNumber
                landavelPartNumber.First = bm    '=1
            End If
            Return landavelPartNumber
        End Function

        Public Shared Function ProcessLANDAVELPartNumberWithThermowell(ByVal landavelPartNumber As String, ByVal probeFamily As ProbeType.ProbeTypeFamilies, ByVal connectionType As LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes,
             ByVal threadInfo As ThreadProperties, ByVal boreSize As Double, ByVal rootDiameter As Double, ByVal insertionDepth As Double, ByVal lagExtension As Double, ByVal tipThickness As Double, ByVal tagging As TaggingOptions, ByVal taggingOther As String, ByVal maxTempAtTipC As Double, ByVal attachingDeviceType As AttachingDeviceTypes, ByVal customDesignType As CustomNippleUnionAssembly.Types, ByVal leadWirArmorTransition As LeadWireArmorTransitionTypes, ByVal bm As Bimetal) As String
            ' The bore size, rounded to four places, is matched to a standard sensor diameter,
            ' which is always classified in inches whatever the display units.
            Dim sheathDiameter = ThermowellDesignConfiguration.GetStandardMatchingSensorDiameter(Math.Round(boreSize, 4))
            Dim sheathDiameterSymbol = GetSheathDiameterCatalogSymbol(sheathDiameter, probeFamily, UnitStandards.English)
            Dim sheathDiameterSuffix = String.Empty
            If sheathDiameterSymbol = "X" Then
                sheathDiameterSuffix = "X: Sheath Diameter - " + FormatAsFraction(sheathDiameter) + """"
            End If
            ' The NPT symbol is P unless the connection is weld-in or sanitary weld-in: then a
            ' root diameter under 0.75 gives L, 0.75 through 1.125 gives M, and anything larger
            ' keeps P. A weld-in with root diameter 1.0 yields M.
            Dim processNPTSymbol = "P"
            If connectionType = ProcessConnection.ProcessConnectionTypes.Weld_In Or connectionType = ProcessConnection.ProcessConnectionTypes.Sanitary_Weld_In Then
                If rootDiameter < 0.75 Then
                    processNPTSymbol = "L"
                ElseIf rootDiameter <= 1.125 Then
                    processNPTSymbol = "M"
                End If
            End If
            ' Tagging symbol X brings a free-text suffix; with any other symbol <<Tagging_Suffix>>
            ' is replaced by an empty string.
            Dim taggingSymbol = GetTaggingCatalogSymbol(tagging)
            Dim taggingSuffix = ""
            If taggingSymbol = "X" Then
                taggingSuffix = "X: Tagging - " & taggingOther
            End If

            ' Only Second is set because the temperature helpers read nothing else; First stays
            ' Nothing.
            Dim maxTempPair = New Pair()
            maxTempPair.Second = maxTempAtTipC

            ' Example: 700 °C gives symbol X, an empty prefix and the suffix X: 700 Deg C at tip.
            Dim maxTempAtTipCatalogSymbol = GetMaxTempAtTipCatalogSymbol(maxTempPair)
            Dim maxTempAtTipSuffix = String.Empty
            Dim rtdStandardElementConstructionPrefix = GetMaxTempAtTipStandardElementConstructionPrefix(maxTempPair)
            If maxTempAtTipCatalogSymbol = "X" Then
                maxTempAtTipSuffix = "X: " + CStr(Math.Round(CDbl(maxTempPair.Second), 3)) & " Deg C at tip"
            End If

            ' Replace substitutes every occurrence; a placeholder the text does not contain, such
            ' as an RTD one in a TC number, has no effect.
            landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Diameter_Symbol>>", sheathDiameterSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Diameter_Suffix>>", sheathDiameterSuffix)
            ' The sensor length is computed from thermowell geometry with the bimetal connection
            ' style Unknown and rounded to two places; GetSensorLength shows the allowances it
            ' adds.
            landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Length>>", CStr(Math.Round(GetSensorLength(connectionType, threadInfo, insertionDepth, lagExtension, tipThickness, attachingDeviceType, customDesignType, leadWirArmorTransition, probeFamily, Probes.Bimetal.ConnectionStyles.Unknown), 2)))
            landavelPartNumber = Replace(landavelPartNumber, "<<ProcessNPT_Symbol>>", processNPTSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<RTDMaxTempAtTip_Symbol>>", maxTempAtTipCatalogSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<RTDMaxTempAtTip_Suffix>>", maxTempAtTipSuffix)
            landavelPartNumber = Replace(landavelPartNumber, "<<RTDMaxTempAtTip_StandardElementConstructionPrefix>>", rtdStandardElementConstructionPrefix)
            landavelPartNumber = Replace(landavelPartNumber, "<<Tagging_Symbol>>", taggingSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<Tagging_Suffix>>", taggingSuffix)

            ' Match lengths for T/W and Std NK bimetals but do not match lengths for Guarded NKs
            If bm IsNot Nothing Then
                ' For a bimetal the length is recomputed with its real connection style. A stem
                ' length of 0, or one longer than the sensor, is replaced by the sensor length,
                ' and GetBimetalStemLength then snaps it down to the brand's step: a 9.37 sensor
                ' with stem 0 becomes 9.25 on a 0.25 step.
                Dim sensorLength = Math.Round(GetSensorLength(connectionType, threadInfo, insertionDepth, lagExtension, tipThickness, attachingDeviceType, customDesignType, leadWirArmorTransition, probeFamily, bm.ConnectionStyle), 2)
                Dim bmStemLength = bm.StemLength

                If bm.StemLength = 0 Or bm.StemLength > sensorLength Then bmStemLength = sensorLength
                Dim bmStemLengthTru = GetBimetalStemLength(bm.Brand, bmStemLength)
                landavelPartNumber = Replace(landavelPartNumber, "<<Bimetal_StemLength_Symbol>>", Bimetal.GetStemLengthCatalogSymbol(bm.Brand, bmStemLengthTru)) ' match stem length of T/W/ Std bimetals to sensor length
            End If

            Return landavelPartNumber
        End Function


        ''' <summary>
        ''' Resolves the same placeholders as ProcessLANDAVELPartNumberWithThermowell, but from
        ''' values passed in. In Metric, sheathDiameter, sensorLength and the bimetal stem length
        ''' are millimetres and are converted to inches before they go into the text.
        ''' </summary>
        Public Shared Function ProcessLANDAVELPartNumber(ByVal unitStandard As UnitStandards, ByVal landavelPartNumber As String, ByVal probeFamily As ProbeType.ProbeTypeFamilies, ByVal sensorLength As Double, ByVal sheathDiameter As Double, ByVal processNPTSymbol As String, ByVal tagging As TaggingOptions, ByVal taggingOther As String, ByVal maxTempAtTip As Pair, ByVal bm As Bimetal) As String
            ' The diameter is rounded to four places and classified in the caller's unit standard;
            ' an X symbol adds a suffix in inches, with millimetres converted first in Metric.
            Dim sheathDiameterSymbol = GetSheathDiameterCatalogSymbol(Math.Round(sheathDiameter, 4), probeFamily, unitStandard)
            Dim sheathDiameterSuffix = String.Empty
            ' In Metric, a 2 mm diameter becomes 0.002 m, about 0.00656 ft, which times 12 gives
            ' about 0.0787 inch before fraction formatting.
            If unitStandard = UnitStandards.Metric Then
                If sheathDiameterSymbol = "X" Then
                    Dim diameterInches = 12 * ConvertLength(Math.Round(sheathDiameter, 4) / 1000, LengthUnits.Meter, LengthUnits.Foot)
                    sheathDiameterSuffix = "X: Sheath Diameter - " & FormatAsFraction(diameterInches) & """"
                End If
            Else
                If sheathDiameterSymbol = "X" Then
                    sheathDiameterSuffix = "X: Sheath Diameter - " & FormatAsFraction(Math.Round(sheathDiameter, 4)) & """"
                End If
            End If


            ' An empty NPT symbol defaults to P, the symbol GetProcessNPTCatalogSymbol gives for
            ' the standard half-inch size.
            If String.IsNullOrEmpty(processNPTSymbol) Then processNPTSymbol = "P"
            Dim taggingSymbol = GetTaggingCatalogSymbol(tagging)
            Dim taggingSuffix = ""
            If taggingSymbol = "X" Then
                taggingSuffix = "X: Tagging - " & taggingOther
            End If
            ' The caller's Pair is used as given, and only its Second is read by the symbol and
            ' prefix helpers.
            Dim maxTempAtTipCatalogSymbol = GetMaxTempAtTipCatalogSymbol(maxTempAtTip)
            Dim maxTempAtTipSuffix = String.Empty
            Dim rtdStandardElementConstructionPrefix = GetMaxTempAtTipStandardElementConstructionPrefix(maxTempAtTip)
            If maxTempAtTipCatalogSymbol = "X" Then
                maxTempAtTipSuffix = "X: " + CStr(Math.Round(CDbl(maxTempAtTip.Second), 3)) & " Deg C at tip"
            End If

            landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Diameter_Symbol>>", sheathDiameterSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Diameter_Suffix>>", sheathDiameterSuffix)
            ' Metric lengths are millimetres: 300 mm becomes 0.3 m, about 0.984 ft, which times 12
            ' rounds to 11.81 inches.
            If unitStandard = UnitStandards.Metric Then
                Dim sensorLengthMeters = sensorLength / 1000
                landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Length>>", CStr(Math.Round(ConvertLength(sensorLengthMeters, LengthUnits.Meter, LengthUnits.Foot) * 12, 2)))
            Else
                landavelPartNumber = Replace(landavelPartNumber, "<<Sensor_Length>>", CStr(Math.Round(sensorLength, 2)))
            End If
            landavelPartNumber = Replace(landavelPartNumber, "<<ProcessNPT_Symbol>>", processNPTSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<RTDMaxTempAtTip_Symbol>>", maxTempAtTipCatalogSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<RTDMaxTempAtTip_Suffix>>", maxTempAtTipSuffix)
            landavelPartNumber = Replace(landavelPartNumber, "<<RTDMaxTempAtTip_StandardElementConstructionPrefix>>", rtdStandardElementConstructionPrefix)
            landavelPartNumber = Replace(landavelPartNumber, "<<Tagging_Symbol>>", taggingSymbol)
            landavelPartNumber = Replace(landavelPartNumber, "<<Tagging_Suffix>>", taggingSuffix)

            ' Match lengths for T/W and Std NK bimetals but do not match lengths for Guarded NKs
            If bm IsNot Nothing Then
                ' The stem length is only converted here and is not matched to the sensor length
                ' or snapped to a step as in the thermowell version; Metric millimetres are
                ' rounded to four places and turned into inches.
                Dim bmStemLength = bm.StemLength
                If unitStandard = UnitStandards.Metric Then
                    bmStemLength = 12 * ConvertLength(Math.Round(bmStemLength, 4) / 1000, LengthUnits.Meter, LengthUnits.Foot)
                End If
                landavelPartNumber = Replace(landavelPartNumber, "<<Bimetal_StemLength_Symbol>>", Bimetal.GetStemLengthCatalogSymbol(bm.Brand, bmStemLength))
            End If

            Return landavelPartNumber
        End Function

#End Region

#End Region


        ''' <summary>
        ''' Kept in this class's own field for IAssemblyItemOld; the setter stores the value
        ''' unchecked.
        ''' </summary>
        Private _assemblyId As String
        Public Shadows Property AssemblyId As String Implements IAssemblyItemOld.AssemblyId
            Get
                Return _assemblyId
            End Get
            Set(ByVal Value As String)
                _assemblyId = Value
            End Set
        End Property

        Private _assemblyName As String
        Public Shadows Property AssemblyName As String Implements IAssemblyItemOld.AssemblyName
            Get
                Return _assemblyName
            End Get
            Set(ByVal Value As String)
                _assemblyName = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns empty here; it is Overridable, so a derived class can supply its own
        ''' description.
        ''' </summary>
        Public Overridable Function GetItemDescription() As String Implements IAssemblyItemOld.GetItemDescription
            Return String.Empty
        End Function

        ''' <summary>
        ''' GetCatalogOptions rebuilds the dictionary on every read, so each access reflects the
        ''' current selections.
        ''' </summary>
        Public Overrides ReadOnly Property CatalogOptions As Dictionary(Of String, String) Implements IAssemblyItemOld.CatalogOptions
            Get
                Return GetCatalogOptions()
            End Get
        End Property

        ''' <summary>
        ''' Produces Option_key=value entries joined by the delimiter. Each value is split on *, and
        ''' any part containing :: is rewritten with the text after the last :: in square brackets
        ''' after the prefix. A final pass removes a double quote just before ], so a key-4 value of
        ''' X::1/8" would end as Option_4=X[1/8].
        ''' </summary>
        Public ReadOnly Property CatalogOptionsDelimitedString(ByVal delimiter As String) As String Implements IAssemblyItemOld.CatalogOptionsDelimitedString
            Get
                Dim lstFormatted As New List(Of String)
                For Each catalogOption In CatalogOptions
                    Dim itemText = "Option_" & catalogOption.Key & "="
                    Dim lst = SplitIntoListOfString(catalogOption.Value, "*")
                    Dim lstRevised As New List(Of String)
                    For Each item In lst
                        If item.Contains("::") Then
                            Dim prefix = LeftTo(item, "::")
                            lstRevised.Add(prefix & "[" & RightFromLast(item, "::") & "]")
                        Else
                            lstRevised.Add(item)
                        End If
                    Next
                    lstFormatted.Add(itemText & JoinFromListOfString(lstRevised, "*"))
                Next

                Dim result = JoinFromListOfString(lstFormatted, delimiter)
                Return TextUtil.Replace(result, """]", "]")
            End Get
        End Property

        ''' <summary>
        ''' Serializes the same dictionary with Newtonsoft.Json; any exception is swallowed and an
        ''' empty string returned.
        ''' </summary>
        Public ReadOnly Property CatalogOptionsJSON As String Implements IAssemblyItemOld.CatalogOptionsJSON
            Get
                Try
                    Return JsonConvert.SerializeObject(CatalogOptions)
                Catch ex As Exception
                End Try
                Return String.Empty
            End Get
        End Property


        ''' <summary>
        ''' Keys are position numbers as strings, and their meaning depends on the family: TC uses 1
        ''' to 14 and RTD 1 to 15, plus 8.1 to 8.5 for braced device symbols. Values are a plain
        ''' symbol, X:: with free text, or such parts joined by *. Dictionary.Add throws on a
        ''' duplicate key, so entries merged from the custom nipple-union must not reuse a key
        ''' already present.
        ''' </summary>
        Public Function GetCatalogOptions() As Dictionary(Of String, String)
            Dim result = New Dictionary(Of String, String)

#Region "TC"

            ' Key 1 is a fixed 1 and key 2 the TC type name, together matching the 1K-style symbol
            ' in the part number; the DirectCast throws InvalidCastException if the family is TC
            ' but the instance is not a TCType.
            If _probeType.Family = ProbeType.ProbeTypeFamilies.TC Then
                '1
                result.Add("1", "1")
                '2
                result.Add("2", DirectCast(_probeType, ProbeTypes.TCType).Type.ToString())

                '3
                Dim lec = GetLimitsOfErrorCatalogSymbol(_tcLimitsOfErrorType, _elementType)
                result.Add("3", lec)

                '4
                Dim sheathDiameterSymbol = GetSheathDiameterCatalogSymbol(_diameter, _probeType.Family, DisplayUnitStandard)
                ' A non-standard diameter is stored as X:: with the inch fraction, converting
                ' millimetres in Metric; no placeholder is needed because _diameter is known here.
                If sheathDiameterSymbol = "X" Then
                    Dim sheathDiameterDisplayStandard = String.Empty
                    If DisplayUnitStandard = UnitStandards.Metric Then
                        Dim diameterInches = 12 * ConvertLength(Math.Round(_diameter, 4) / 1000, LengthUnits.Meter, LengthUnits.Foot)
                        sheathDiameterDisplayStandard = FormatAsFraction(diameterInches) & """"
                    Else
                        sheathDiameterDisplayStandard = FormatAsFraction(Math.Round(_diameter, 4)) & """"
                    End If
                    result.Add("4", "X::" & sheathDiameterDisplayStandard)
                Else
                    result.Add("4", sheathDiameterSymbol)
                End If

                '5
                If _sheathMaterial.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_sheathMaterial.LANDAVELCatalogSymbol) Then
                    ' Key 5 falls back to X:: with a name when the material's own symbol is X or
                    ' empty, using the standard name if set and otherwise the other name; the
                    ' part-number builders instead look the symbol up by name.
                    result.Add("5", "X::" & If(String.IsNullOrEmpty(_sheathMaterial.Name), _sheathMaterialOther.Name, _sheathMaterial.Name))
                Else
                    result.Add("5", _sheathMaterial.LANDAVELCatalogSymbol)
                End If

                '6
                Dim mjs = GetMeasuringJunctionCatalogSymbol(_tcMeasuringJunctionType)
                result.Add("6", mjs)

                '7
                If DisplayUnitStandard = UnitStandards.Metric Then
                    ' Key 7 holds the length in inches inside brackets; Metric millimetres are
                    ' converted, so 300 mm gives [11.81].
                    Dim lengthMeters = _length / 1000
                    result.Add("7", "[" & CStr(Math.Round(ConvertLength(lengthMeters, LengthUnits.Meter, LengthUnits.Foot) * 12, 2)) & "]")
                Else
                    result.Add("7", "[" & CStr(Math.Round(_length, 2)) & "]")
                End If

                '8
                If _attachingDeviceType = AttachingDeviceTypes.CustomNippleUnion Then
                    ' A custom nipple-union supplies its own entries in place of key 8.
                    For Each catalogOption In _customNippleUnionAssembly.GetCatalogOptions()
                        result.Add(catalogOption.Key, catalogOption.Value)
                    Next
                Else
                    ' For N{UN4G1}, key 8 gets the text before the brace and 8.1 to 8.5 get U, N,
                    ' 4, G and 1; a symbol without braces, such as S, adds no subkeys, and a
                    ' shorter brace body leaves the remaining subkeys empty.
                    Dim raw = GetAttachingDeviceCatalogSymbol(_attachingDeviceType)
                    result.Add("8", LeftTo(raw, "{"))

                    If raw.Contains("{") And raw.Contains("}") Then
                        Dim values = BetweenCurlyBraces(raw).ToCharArray
                        result.Add("8.1", If(values.Length > 0, values(0), String.Empty))
                        result.Add("8.2", If(values.Length > 1, values(1), String.Empty))
                        result.Add("8.3", If(values.Length > 2, values(2), String.Empty))
                        result.Add("8.4", If(values.Length > 3, values(3), String.Empty))
                        result.Add("8.5", If(values.Length > 4, values(4), String.Empty))
                    End If
                End If
                '9
                result.Add("9", GetProcessNPTCatalogSymbol(ProcessNPTSize))
                '10
                Dim lwat = GetLeadWireArmorTransitionCatalogSymbolsForCatalogOptions(_leadWireArmorTransitionType)
                ' Key 9 comes from ProcessNPTSize, which reports 0.5, and so P, when nothing is
                ' set. Keys 10 to 12 take the bracketed triple: None gives Z three times, and an X
                ' piece becomes X:: with its description.
                Dim lwatDescs = GetLeadWireArmorTransitionCatalogSymbolDescriptions(Me)
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    result.Add("10", "Z")
                    result.Add("11", "Z")
                    result.Add("12", "Z")
                Else
                    If lwat.Item1 = "X" Then
                        result.Add("10", "X::" & lwatDescs.Item1)
                    Else
                        result.Add("10", lwat.Item1)
                    End If
                    If lwat.Item2 = "X" Then
                        result.Add("11", "X::" & lwatDescs.Item2)
                    Else
                        result.Add("11", lwat.Item2)
                    End If
                    If lwat.Item3 = "X" Then
                        result.Add("12", "X::" & lwatDescs.Item3)
                    Else
                        result.Add("12", lwat.Item3)
                    End If
                End If
                '13
                Dim cst = LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetCatalogSymbol(_coldEndTermination.Type)
                ' Key 13 follows the part-number cold-end rules, but the extras become a second
                ' part after the symbol, for example the symbol followed by *X::Clasp (6SPL316H).
                If cst = "X" Then
                    result.Add("13", "X::" & LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetTypeString(_coldEndTermination.Type) & If(String.IsNullOrEmpty(_coldEndTermination.TransmitterPartNumber), String.Empty, " " & _coldEndTermination.TransmitterPartNumber))
                ElseIf _coldEndTermination.BreakawayChain Or _coldEndTermination.ExUnion Then
                    Dim lst As New List(Of String)
                    If _coldEndTermination.BreakawayChain Then lst.Add("Clasp (6SPL316H)")
                    If _coldEndTermination.ExUnion Then lst.Add("3/4"" Ex Union (6UNA34MF)")
                    result.Add("13", cst & "*X::" & JoinFromListOfString(lst, ", "))
                Else
                    result.Add("13", cst)
                End If

                '14
                If TaggingCatalogSymbol = "X" Then
                    ' Key 14 merges tagging and the note: an X tag gives X::Tagging= with the
                    ' other text and the note; no tag symbol gives X:: with the note, or an empty
                    ' value; any other symbol is kept, with *X:: and the note added when there is
                    ' one.
                    result.Add("14", "X::Tagging=" & TaggingOther & If(String.IsNullOrEmpty(_note), String.Empty, ", " & _note))
                ElseIf TaggingCatalogSymbol = String.Empty Then
                    result.Add("14", If(String.IsNullOrEmpty(_note), String.Empty, "X::" & _note))
                Else
                    result.Add("14", TaggingCatalogSymbol & If(String.IsNullOrEmpty(_note), String.Empty, "*X::" & _note))
                End If

#End Region

#Region "RTD"

            ElseIf _probeType.Family = ProbeType.ProbeTypeFamilies.RTD And _maxTempAtTip.Second < Double.MaxValue And Not Double.IsNaN(_maxTempAtTip.Second) Then

                '1
                result.Add("1", "3")
                '2
                result.Add("2", GetRTDToleranceCatalogSymbol(_rtdTolerance))

                '3
                Dim constructionSymbol = GetRTDElementConstructionCatalogSymbol(_rtdElementConstructionType, _elementType)
                ' The RTD branch runs under the same condition as in BuildLANDAVELPartNumber; key
                ' 1 is the fixed 3 shared by every RTD, key 2 the tolerance symbol (X when
                ' Unknown), and key 3 the construction symbol.
                result.Add("3", constructionSymbol)

                '4
                Dim sheathDiameterSymbol = GetSheathDiameterCatalogSymbol(_diameter, _probeType.Family, DisplayUnitStandard)
                ' Key 4 holds the diameter and the fixed N as two * parts, for example B*N for a
                ' quarter inch or R*N for 6 mm.
                Dim n = "N"
                If sheathDiameterSymbol = "X" Then
                    Dim sheathDiameterDisplayStandard = String.Empty
                    If DisplayUnitStandard = UnitStandards.Metric Then
                        Dim diameterInches = 12 * ConvertLength(Math.Round(_diameter, 4) / 1000, LengthUnits.Meter, LengthUnits.Foot)
                        sheathDiameterDisplayStandard = FormatAsFraction(diameterInches) & """"
                    Else
                        sheathDiameterDisplayStandard = FormatAsFraction(Math.Round(_diameter, 4)) & """"
                    End If
                    result.Add("4", "X::" & sheathDiameterDisplayStandard & "*" & n)
                Else
                    result.Add("4", sheathDiameterSymbol & "*" & n)
                End If

                '5
                If _sheathMaterial.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_sheathMaterial.LANDAVELCatalogSymbol) Then
                    result.Add("5", "X::" & If(String.IsNullOrEmpty(_sheathMaterial.Name), _sheathMaterialOther.Name, _sheathMaterial.Name))
                Else
                    result.Add("5", _sheathMaterial.LANDAVELCatalogSymbol)
                End If

                '6
                If DisplayUnitStandard = UnitStandards.Metric Then
                    ' RTD has no junction key, so the length is key 6 and the tip temperature key
                    ' 7, one earlier than the TC layout.
                    Dim lengthMeters = _length / 1000
                    result.Add("6", "[" & CStr(Math.Round(ConvertLength(lengthMeters, LengthUnits.Meter, LengthUnits.Foot) * 12, 2)) & "]")
                Else
                    result.Add("6", "[" & CStr(Math.Round(_length, 2)) & "]")
                End If

                '7
                Dim maxTempAtTipCatalogSymbol = GetMaxTempAtTipCatalogSymbol(_maxTempAtTip)
                ' Key 7 stores the temperature symbol, or X:: with the Celsius value rounded to
                ' three places, so 700.12345 gives X::700.123 Deg C at tip.
                If maxTempAtTipCatalogSymbol = "X" Then
                    result.Add("7", "X::" & CStr(Math.Round(CDbl(_maxTempAtTip.Second), 3)) & " Deg C at tip")
                Else
                    result.Add("7", maxTempAtTipCatalogSymbol)
                End If

                '8
                If _attachingDeviceType = AttachingDeviceTypes.CustomNippleUnion Then
                    For Each catalogOption In _customNippleUnionAssembly.GetCatalogOptions()
                        result.Add(catalogOption.Key, catalogOption.Value)
                    Next
                Else
                    Dim raw = GetAttachingDeviceCatalogSymbol(_attachingDeviceType)
                    result.Add("8", LeftTo(raw, "{"))

                    If raw.Contains("{") And raw.Contains("}") Then
                        Dim values = BetweenCurlyBraces(raw).ToCharArray
                        result.Add("8.1", If(values.Length > 0, values(0), String.Empty))
                        result.Add("8.2", If(values.Length > 1, values(1), String.Empty))
                        result.Add("8.3", If(values.Length > 2, values(2), String.Empty))
                        result.Add("8.4", If(values.Length > 3, values(3), String.Empty))
                        result.Add("8.5", If(values.Length > 4, values(4), String.Empty))
                    End If
                End If
                '9
                result.Add("9", GetProcessNPTCatalogSymbol(ProcessNPTSize))
                '10
                Dim lwat = GetLeadWireArmorTransitionCatalogSymbolsForCatalogOptions(_leadWireArmorTransitionType)
                ' Keys 10 and 11 follow the TC pattern; then the wire symbol takes key 12 and the
                ' third piece key 13, the same order as the RTD part number, where the wire symbol
                ' sits between the second and third pieces.
                Dim lwatDescs = GetLeadWireArmorTransitionCatalogSymbolDescriptions(Me)
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    result.Add("10", "Z")
                    result.Add("11", "Z")
                Else
                    If lwat.Item1 = "X" Then
                        result.Add("10", "X::" & lwatDescs.Item1)
                    Else
                        result.Add("10", lwat.Item1)
                    End If
                    If lwat.Item2 = "X" Then
                        result.Add("11", "X::" & lwatDescs.Item2)
                    Else
                        result.Add("11", lwat.Item2)
                    End If
                End If
                result.Add("12", GetRTDWireConfigurationCatalogSymbol(_rtdWireConfigurationType))
                If _leadWireArmorTransitionType = LeadWireArmorTransitionTypes.None Then
                    result.Add("13", "Z")
                Else
                    If lwat.Item3 = "X" Then
                        result.Add("13", "X::" & lwatDescs.Item3)
                    Else
                        result.Add("13", lwat.Item3)
                    End If
                End If
                '14
                Dim cst = LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetCatalogSymbol(_coldEndTermination.Type)
                ' The cold end moves to key 14 and tagging to key 15, under the same rules as keys
                ' 13 and 14 in the TC branch.
                If cst = "X" Then
                    result.Add("14", "X::" & LANDAVEL.Apps.Common.Core.Engineering.Probes.ColdEndTermination.GetTypeString(_coldEndTermination.Type) & If(String.IsNullOrEmpty(_coldEndTermination.TransmitterPartNumber), String.Empty, " " & _coldEndTermination.TransmitterPartNumber))
                ElseIf _coldEndTermination.BreakawayChain Or _coldEndTermination.ExUnion Then
                    Dim lst As New List(Of String)
                    If _coldEndTermination.BreakawayChain Then lst.Add("Clasp (6SPL316H)")
                    If _coldEndTermination.ExUnion Then lst.Add("3/4"" Ex Union (6UNA34MF)")
                    result.Add("14", cst & "*X::" & JoinFromListOfString(lst, ", "))
                Else
                    result.Add("14", cst)
                End If

                '15
                If TaggingCatalogSymbol = "X" Then
                    result.Add("15", "X::Tagging=" & TaggingOther & If(String.IsNullOrEmpty(_note), String.Empty, ", " & _note))
                ElseIf TaggingCatalogSymbol = String.Empty Then
                    result.Add("15", If(String.IsNullOrEmpty(_note), String.Empty, "X::" & _note))
                Else
                    result.Add("15", TaggingCatalogSymbol & If(String.IsNullOrEmpty(_note), String.Empty, "*X::" & _note))
                End If

#End Region

#Region "Bimetal"

            ElseIf _probeType.Family = ProbeType.ProbeTypeFamilies.Bimetal Then
                ' A bimetal replaces the whole dictionary with the one built by the bimetal class,
                ' so none of the keys above appear.
                result = LANDAVEL.Apps.Common.Core.Engineering.Probes.Bimetal.GetCatalogOptions(_bimetal)

#End Region

            End If

            ' A family other than TC, RTD or Bimetal, or an RTD without a tip temperature, returns
            ' an empty dictionary.
            Return result
        End Function

        ''' <summary>
        ''' Builds candidate stem lengths from 2.5 upward in the brand's step, 0.5 for the one brand
        ''' tested and 0.25 otherwise, and returns the longest candidate not above maxSensorLength.
        ''' Example: 7.3 gives 7.25 on a 0.25 step and 7.0 on a 0.5 step; anything below 2.5 returns
        ''' 0.
        ''' </summary>
        Public Shared Function GetBimetalStemLength(ByVal brand As Bimetal.Brands, ByVal maxSensorLength As Double) As Double
            Dim lstStemLen2 As New List(Of Double)
            Dim bmStemStep As Double = 0.25

            If brand = Bimetal.Brands.Ashcroft Then bmStemStep = 0.5

            ' The list ends at the sensor length rounded to two places, or at 24 when
            ' Double.MaxValue is passed; in that case every candidate passes the test below, so 24
            ' is returned.
            Dim bmMaxSensorLen = If(maxSensorLength < Double.MaxValue, Math.Round(maxSensorLength, 2), 24)

            For i = 2.5 To bmMaxSensorLen Step bmStemStep
                lstStemLen2.Add(i)
            Next

            lstStemLen2.Sort()
            Dim closestBmStemLenLessThanSensorLen = 0.0
            For Each slen In lstStemLen2
                If slen <= maxSensorLength Then
                    closestBmStemLenLessThanSensorLen = slen
                Else
                    Exit For
                End If
            Next
            Return closestBmStemLenLessThanSensorLen
        End Function

        ''' <summary>
        ''' The sensor length starts as insertion depth plus lag extension minus tip thickness, and
        ''' fixed allowances follow. Example: 10 + 2 − 0.25 = 11.75; a threaded MT connection with
        ''' thread length 0.75 adds 0.75 + 0.75 for 13.25; a TC or RTD with a compression fitting
        ''' adds 3.5 for 16.75, and the flex transition adds 2.25 for 19.0.
        ''' </summary>
        Public Shared Function GetSensorLength(ByVal processConnectionType As ProcessConnection.ProcessConnectionTypes, ByVal threadInfo As ThreadProperties, ByVal insertionDepth As Double, ByVal lagExtension As Double, ByVal tipThickness As Double, ByVal attachingDeviceType As AttachingDeviceTypes, ByVal customDesignType As CustomNippleUnionAssembly.Types, ByVal leadWireArmorTransitionType As LeadWireArmorTransitionTypes, ByVal probeTypeFamily As Probes.ProbeTypes.ProbeType.ProbeTypeFamilies, ByVal bimetalConnectionStyle As Bimetal.ConnectionStyles) As Double
            Dim len = insertionDepth + lagExtension - tipThickness
            ' Flanged connections add 0.5; threaded ones add only when the thread type is MT, and
            ' every other connection type adds nothing.
            If processConnectionType = ProcessConnection.ProcessConnectionTypes.Flanged Then
                len += 0.5
            ElseIf processConnectionType = ProcessConnection.ProcessConnectionTypes.Threaded Then
                If threadInfo.ThreadType = ThreadProperties.ThreadTypes.MT Then
                    len += 0.75 + threadInfo.ThreadLength
                End If
            End If

            Select Case probeTypeFamily
                Case Probes.ProbeTypes.ProbeType.ProbeTypeFamilies.TC, Probes.ProbeTypes.ProbeType.ProbeTypeFamilies.RTD
                    ' Compression fittings add 3.5; welded devices and the weld or compression
                    ' custom designs add 1; other custom designs and every remaining device,
                    ' Unknown included, add 1.75.
                    Select Case attachingDeviceType
                        Case Probes.ProbeConfiguration.AttachingDeviceTypes.CompressionFittingBrass_BrassFerrule,
                            Probes.ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_LavaFerrule,
                            Probes.ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_NylonFerrule,
                            Probes.ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_SSFerrule,
                            Probes.ProbeConfiguration.AttachingDeviceTypes.CompressionFittingSS_TeflonFerrule
                            len += 3.5
                        Case Probes.ProbeConfiguration.AttachingDeviceTypes.Welded
                            len += 1
                        Case Probes.ProbeConfiguration.AttachingDeviceTypes.CustomNippleUnion
                            If customDesignType = Probes.CustomNippleUnionAssembly.Types.NippleUnionWeld Or customDesignType = Probes.CustomNippleUnionAssembly.Types.NippleUnionCompression Then
                                len += 1
                            Else
                                len += 1.75
                            End If
                        Case Else
                            len += 1.75
                    End Select

                    Select Case leadWireArmorTransitionType
                        Case Probes.ProbeConfiguration.LeadWireArmorTransitionTypes.PVC36_TeflonFlex_T375
                            len += 2.25
                    End Select

                ' A bimetal adds a flat 1.75 and never gets the lead-wire transition allowance;
                ' any other family gets no device allowance at all.
                Case Probes.ProbeTypes.ProbeType.ProbeTypeFamilies.Bimetal
                    len += 1.75
            End Select

            Return len

        End Function

        ''' <summary>
        ''' The getter reports 0.5 when nothing is set. ProcessNPTSizeString reads the field
        ''' directly, so an unset size shows there as the unknown text.
        ''' </summary>
        Private _processNPTSize As Double
        ''' <summary>
        ''' GetProcessNPTCatalogSymbol compares this value exactly against the four standard sizes,
        ''' so a stored 0 comes back as 0.5 and gives P.
        ''' </summary>
        Public Property ProcessNPTSize As Double
            Get
                If _processNPTSize = 0 Then Return 0.5
                Return _processNPTSize
            End Get
            Set(value As Double)
                _processNPTSize = value
            End Set
        End Property

        ''' <summary>
        ''' Searches the standard sizes by exact value and returns their label, such as the one
        ''' tagged (Std) for 0.5; an unlisted positive size is formatted in the display units, and
        ''' zero or a negative value returns the caller's unknown text.
        ''' </summary>
        Public Shadows ReadOnly Property ProcessNPTSizeString(ByVal unknown As String) As String
            Get
                Dim stdProcessNPTSizes = StandardProcessNPTSizes
                If stdProcessNPTSizes.ContainsValue(_processNPTSize) Then
                    For Each size In stdProcessNPTSizes
                        If size.Value = _processNPTSize Then
                            Return size.Key
                        End If
                    Next
                End If
                If _processNPTSize > 0 Then
                    Return Utilities.EngineeringUtil.GetDimensionString(DisplayUnitStandard, _processNPTSize)
                End If
                Return unknown
            End Get
        End Property

        ''' <summary>
        ''' Labels come from GetDimensionString in the current display units, and the 0.5 entry is
        ''' tagged (Std); the dictionary is rebuilt on every read.
        ''' </summary>
        Public ReadOnly Property StandardProcessNPTSizes() As Dictionary(Of String, Double)
            Get
                Dim result = New Dictionary(Of String, Double)
                result.Add(Utilities.EngineeringUtil.GetDimensionString(DisplayUnitStandard, 0.125), 0.125)
                result.Add(Utilities.EngineeringUtil.GetDimensionString(DisplayUnitStandard, 0.25), 0.25)
                result.Add(Utilities.EngineeringUtil.GetDimensionString(DisplayUnitStandard, 0.5) & " (Std)", 0.5)
                result.Add(Utilities.EngineeringUtil.GetDimensionString(DisplayUnitStandard, 0.75), 0.75)
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Exact match on four sizes: 0.125 gives L, 0.25 gives M, 0.5 gives P and 0.75 gives O;
        ''' anything else, such as 1.0, gives X.
        ''' </summary>
        Public Shared Function GetProcessNPTCatalogSymbol(ByVal size As Double) As String
            Select Case size
                Case 0.125 : Return "L"
                Case 0.25 : Return "M"
                Case 0.5 : Return "P"
                Case 0.75 : Return "O"
                Case Else : Return "X"
            End Select
        End Function

    End Class

End Namespace
