' Describes a probe's cold-end termination by a single Types value and derives its catalog codes,
' part numbers and housing specifications from that value through shared Select Case lookup
' tables. An instance holds the type plus three caller-set values: the breakaway chain flag, the
' ex-union flag and the transmitter part number. The Has* properties ignore those stored values
' and pass the current type to the matching shared Get function. Most String functions first call
' their value lookup and then map that result to display text, so an edit to a lookup table
' carries through to its string. Any Types value not named in a case, including an integer outside
' the declared members, falls to that Select's Else branch.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Probes

    ''' <summary>
    ''' Instances carry per-probe choices, while every shared function depends only on its argument
    ''' and can be called without an instance, for example to fill a list of types before any probe
    ''' exists.
    ''' </summary>
    Public Class ColdEndTermination
        Inherits Shenker.Library.ObjectBase

        ''' <summary>
        ''' A new instance with no type given starts as Types.Unknown, so all three Has* properties
        ''' are False and most lookups give their NA or "N/A" result until Type is set.
        ''' </summary>
        Sub New()
            Me.New(Types.Unknown)
        End Sub

        Sub New(ByVal type As Types)
            Me._type = type
        End Sub

        Private _type As Types
        ''' <summary>
        ''' Changing Type changes HasBreakawayChain, HasExUnion and HasTransmitter at once because
        ''' they read _type on each call; the stored flags and the part number are left as they
        ''' were.
        ''' </summary>
        Public Property Type() As Types
            Get
                Return Me._type
            End Get
            Set(ByVal value As Types)
                Me._type = value
            End Set
        End Property

#Region " Breakaway Chain Properties & Methods "

        ''' <summary>
        ''' Caller-set choice, separate from HasBreakawayChain, which only reports whether the
        ''' current type offers a chain; this flag can stay True after Type moves to a type without
        ''' one.
        ''' </summary>
        Private _breakawayChain As Boolean
        Public Property BreakawayChain() As Boolean
            Get
                Return Me._breakawayChain
            End Get
            Set(ByVal value As Boolean)
                Me._breakawayChain = value
            End Set
        End Property

        Public ReadOnly Property HasBreakawayChain() As Boolean
            Get
                Return ColdEndTermination.GetHasBreakawayChain(Me._type)
            End Get
        End Property

        ''' <summary>
        ''' True only for ExpProof_AlumStd and ExpProof_AlumIEC. GetHasExUnion lists the same pair,
        ''' so for each type the two answers currently agree.
        ''' </summary>
        Public Shared Function GetHasBreakawayChain(ByVal type As Types) As Boolean
            Select Case type
                Case Types.ExpProof_AlumStd, Types.ExpProof_AlumIEC : Return True
                Case Else : Return False
            End Select
        End Function

#End Region

#Region " Ex-Union Fitting Properties & Methods "

        ''' <summary>
        ''' Caller-set choice, kept apart from HasExUnion in the same way as the breakaway chain
        ''' flag.
        ''' </summary>
        Private _exUnion As Boolean
        Public Property ExUnion() As Boolean
            Get
                Return Me._exUnion
            End Get
            Set(ByVal value As Boolean)
                Me._exUnion = value
            End Set
        End Property

        Public ReadOnly Property HasExUnion() As Boolean
            Get
                Return ColdEndTermination.GetHasExUnion(Me._type)
            End Get
        End Property

        Public Shared Function GetHasExUnion(ByVal type As Types) As Boolean
            Select Case type
                Case Types.ExpProof_AlumStd, Types.ExpProof_AlumIEC : Return True
                Case Else : Return False
            End Select
        End Function

#End Region

#Region " Pressure Transmitter Properties & Methods "

        ''' <summary>
        ''' Stored as given and never checked against HasTransmitter, so it can hold a value for a
        ''' type with no transmitter or stay Nothing for a type that has one.
        ''' </summary>
        Private _transmitterPartNumber As String
        Public Property TransmitterPartNumber() As String
            Get
                Return Me._transmitterPartNumber
            End Get
            Set(ByVal value As String)
                Me._transmitterPartNumber = value
            End Set
        End Property

        Public ReadOnly Property HasTransmitter() As Boolean
            Get
                Return ColdEndTermination.GetHasTransmitter(Me._type)
            End Get
        End Property

        ''' <summary>
        ''' True for the four Rosemount types, plain and indicating; every housing-only type,
        ''' BareEnds and Unknown give False.
        ''' </summary>
        Public Shared Function GetHasTransmitter(ByVal type As Types) As Boolean
            Select Case type
                Case Types.Rosemount_3144, Types.Rosemount_3144_Indicating,
                     Types.Rosemount_644, Types.Rosemount_644_Indicating : Return True
                Case Else : Return False
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Display name per type; Unknown and any integer outside the declared members give
        ''' String.Empty, e.g. CType(50, Types) yields an empty name.
        ''' </summary>
        Public Shared Function GetTypeString(ByVal type As Types) As String
            Select Case type
                Case Types.BareEnds : Return "Bare Ends"
                Case Types.ExpProof_316ATEX : Return "Exp Proof 316 ATEX"
                Case Types.ExpProof_316Std : Return "Exp Proof 316 FM/CSA/ATEX/IEC Ex"
                Case Types.ExpProof_AlumStd : Return "Exp Proof Alum. FM/CSA (Std)"
                Case Types.ExpProof_AlumIEC : Return "Exp Proof Alum. IEC Ex"
                Case Types.ExpProof_CastIron : Return "Exp Proof Cast Iron UL/CSA"
                Case Types.ExpProof_AlumDualConduit : Return "Exp Proof Alum. Dual Cond FM/CSA/ATEX/IEC Ex"
                Case Types.FlipTopAlumHead : Return "Flip Top Alum. Head"
                Case Types.FlipTopAlumHead_HighDome : Return "Flip Top Alum. Head - High Dome"
                Case Types.ScrewCoverHead_Alum : Return "Screw Cover Alum. Head"
                Case Types.ScrewCoverHead_BlackPlastic : Return "Screw Cover Black Plastic Head (Polyamid)"
                Case Types.ScrewCoverHead_CastIron : Return "Screw Cover Cast Iron Head"
                Case Types.ScrewCoverHead_SS : Return "Screw Cover SS Head (6SS)"
                Case Types.ScrewCoverHead_WhitePlastic : Return "Screw Cover White Plastic Head (Polypropylene)"
                Case Types.Rosemount_3144 : Return "Rosemount 3144P"
                Case Types.Rosemount_3144_Indicating : Return "Rosemount 3144P Indicating"
                Case Types.Rosemount_644 : Return "Rosemount 644"
                Case Types.Rosemount_644_Indicating : Return "Rosemount 644 Indicating"
                Case Else : Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' The four Rosemount types, Unknown and any undeclared value fall to Else and get "X", the
        ''' same symbol ExpProof_AlumDualConduit returns explicitly, so an "X" result alone does not
        ''' identify one type.
        ''' </summary>
        Public Shared Function GetCatalogSymbol(ByVal type As Types) As String
            Select Case type
                Case Types.BareEnds : Return "A"
                Case Types.ExpProof_316ATEX : Return "U"
                Case Types.ExpProof_316Std : Return "J"
                Case Types.ExpProof_AlumStd : Return "I"
                Case Types.ExpProof_AlumIEC : Return "P"
                Case Types.ExpProof_CastIron : Return "SI"
                Case Types.ExpProof_AlumDualConduit : Return "X"
                Case Types.FlipTopAlumHead : Return "L"
                Case Types.FlipTopAlumHead_HighDome : Return "R"
                Case Types.ScrewCoverHead_Alum : Return "M"
                Case Types.ScrewCoverHead_BlackPlastic : Return "Q"
                Case Types.ScrewCoverHead_CastIron : Return "N"
                Case Types.ScrewCoverHead_SS : Return "SS"
                Case Types.ScrewCoverHead_WhitePlastic : Return "WP"
                Case Else : Return "X"
            End Select
        End Function

        ''' <summary>
        ''' Each housing type maps to its own code. The Rosemount types have separate codes: the
        ''' plain ones carry a "_B" suffix and the indicating ones do not, e.g. Rosemount_644 gives
        ''' "644_B" and Rosemount_644_Indicating gives "644". Unknown and undeclared values give
        ''' "X".
        ''' </summary>
        Public Shared Function GetLANDAVELPartNumber(ByVal type As Types) As String
            Select Case type
                Case Types.BareEnds : Return "A"
                Case Types.ExpProof_316ATEX : Return "6ISSATEX"
                Case Types.ExpProof_316Std : Return "6ISS"
                Case Types.ExpProof_AlumStd : Return "6IA"
                Case Types.ExpProof_AlumIEC : Return "6IAIEC"
                Case Types.ExpProof_CastIron : Return "6I"
                Case Types.ExpProof_AlumDualConduit : Return "6IA70"
                Case Types.FlipTopAlumHead : Return "6L"
                Case Types.FlipTopAlumHead_HighDome : Return "6R"
                Case Types.ScrewCoverHead_Alum : Return "6M"
                Case Types.ScrewCoverHead_BlackPlastic : Return "6Q"
                Case Types.ScrewCoverHead_CastIron : Return "6N"
                Case Types.ScrewCoverHead_SS : Return "6SS"
                Case Types.ScrewCoverHead_WhitePlastic : Return "6WP"
                Case Types.Rosemount_3144 : Return "3144_B"
                Case Types.Rosemount_3144_Indicating : Return "3144"
                Case Types.Rosemount_644 : Return "644_B"
                Case Types.Rosemount_644_Indicating : Return "644"
                Case Else : Return "X"
            End Select
        End Function

        ''' <summary>
        ''' Only Unknown gets plain "N/A". BareEnds, the head types and the Rosemount types all
        ''' reach Else and get "N/A General Purpose", even though GetHousingType classes the
        ''' Rosemount types as ExplosionProof.
        ''' </summary>
        Public Shared Function GetExplosionProofCertificationString(ByVal type As Types) As String
            Select Case type
                Case Types.Unknown : Return "N/A"
                Case Types.ExpProof_316ATEX : Return "ATEX"
                Case Types.ExpProof_316Std : Return "FM/CSA/ATEX/IEC Ex"
                Case Types.ExpProof_AlumStd : Return "FM/CSA"
                Case Types.ExpProof_AlumIEC : Return "IEC"
                Case Types.ExpProof_CastIron : Return "UL/CSA"
                Case Types.ExpProof_AlumDualConduit : Return "FM/CSA/ATEX/IEC Ex"
                Case Else : Return "N/A General Purpose"
            End Select
        End Function

#Region " Housing Type "

        Public Enum HousingTypes
            NA
            GeneralPurpose
            ExplosionProof
        End Enum

        ''' <summary>
        ''' Three groups: Unknown and BareEnds are NA; the six ExpProof types and the four Rosemount
        ''' types are ExplosionProof; the flip-top and screw-cover heads, plus any undeclared value,
        ''' reach Else as GeneralPurpose.
        ''' </summary>
        Public Shared Function GetHousingType(ByVal type As Types) As HousingTypes
            Select Case type
                Case Types.Unknown : Return HousingTypes.NA
                Case Types.BareEnds : Return HousingTypes.NA
                Case Types.ExpProof_316ATEX : Return HousingTypes.ExplosionProof
                Case Types.ExpProof_316Std : Return HousingTypes.ExplosionProof
                Case Types.ExpProof_AlumStd : Return HousingTypes.ExplosionProof
                Case Types.ExpProof_AlumIEC : Return HousingTypes.ExplosionProof
                Case Types.ExpProof_CastIron : Return HousingTypes.ExplosionProof
                Case Types.ExpProof_AlumDualConduit : Return HousingTypes.ExplosionProof
                Case Types.Rosemount_3144 : Return HousingTypes.ExplosionProof
                Case Types.Rosemount_3144_Indicating : Return HousingTypes.ExplosionProof
                Case Types.Rosemount_644 : Return HousingTypes.ExplosionProof
                Case Types.Rosemount_644_Indicating : Return HousingTypes.ExplosionProof
                Case Else : Return HousingTypes.GeneralPurpose
            End Select
        End Function

        ''' <summary>
        ''' NA is special-cased to "N/A"; the other members pass their enum name, such as
        ''' "GeneralPurpose", to TextUtil.GetParsedOnTitleCase, so renaming a member changes the
        ''' text shown.
        ''' </summary>
        Public Shared Function GetHousingTypeString(ByVal type As HousingTypes) As String
            Select Case type
                Case HousingTypes.NA : Return "N/A"
                Case Else : Return TextUtil.GetParsedOnTitleCase(type.ToString)
            End Select
        End Function

#End Region

#Region " Cover Style "

        Public Enum CoverStyles
            NA
            ScrewCap
            ScrewCapAndChain
            HingedCover
        End Enum

        ''' <summary>
        ''' Else covers the remaining screw-cover heads (aluminium, cast iron, stainless, white
        ''' plastic) and five of the six ExpProof types, all giving ScrewCapAndChain;
        ''' ExpProof_CastIron and the black plastic head are listed separately as a plain ScrewCap.
        ''' </summary>
        Public Shared Function GetCoverStyle(ByVal type As Types) As CoverStyles
            Select Case type
                Case Types.Unknown : Return CoverStyles.NA
                Case Types.BareEnds : Return CoverStyles.NA
                Case Types.ExpProof_CastIron : Return CoverStyles.ScrewCap
                Case Types.FlipTopAlumHead : Return CoverStyles.HingedCover
                Case Types.FlipTopAlumHead_HighDome : Return CoverStyles.HingedCover
                Case Types.ScrewCoverHead_BlackPlastic : Return CoverStyles.ScrewCap
                Case Types.Rosemount_3144 : Return CoverStyles.ScrewCap
                Case Types.Rosemount_3144_Indicating : Return CoverStyles.ScrewCap
                Case Types.Rosemount_644 : Return CoverStyles.ScrewCap
                Case Types.Rosemount_644_Indicating : Return CoverStyles.ScrewCap
                Case Else : Return CoverStyles.ScrewCapAndChain
            End Select
        End Function

        ''' <summary>
        ''' Takes a CoverStyles value rather than a Types value, so callers chain it as
        ''' GetCoverStyleString(GetCoverStyle(type)).
        ''' </summary>
        Public Shared Function GetCoverStyleString(ByVal style As CoverStyles) As String
            Select Case style
                Case CoverStyles.HingedCover : Return "Hinged Cover"
                Case CoverStyles.ScrewCap : Return "Screw Cap"
                Case CoverStyles.ScrewCapAndChain : Return "Screw Cap & Chain"
                Case Else : Return "N/A"
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Size as a decimal number: 0 means no nipple connection (Unknown, BareEnds),
        ''' ExpProof_CastIron is 0.75, and every other type, Rosemount included, is 0.5.
        ''' </summary>
        Public Shared Function GetSensorNippleConnectionSize(ByVal type As Types) As Double
            Select Case type
                Case Types.Unknown : Return 0
                Case Types.BareEnds : Return 0
                Case Types.ExpProof_CastIron : Return 0.75
                Case Else : Return 0.5
            End Select
        End Function

        ''' <summary>
        ''' The n &gt; 0 test turns the 0 used for Unknown and BareEnds into "N/A"; for
        ''' ExpProof_CastIron, 0.75 is passed to EngineeringUtil.FormatAsFraction and a double-quote
        ''' character (Chr(34)) is appended.
        ''' </summary>
        Public Shared Function GetSensorNippleConnectionSizeString(ByVal type As Types) As String
            Dim n As Double = GetSensorNippleConnectionSize(type)
            Return If(n > 0, EngineeringUtil.FormatAsFraction(n) & Chr(34), "N/A")
        End Function

        Public Enum ConnectionStyles
            NA
            NPT
        End Enum

        ''' <summary>
        ''' Only two outcomes: NA for Unknown and BareEnds, NPT for every other value, including
        ''' undeclared integers.
        ''' </summary>
        Public Shared Function GetConnectionStyle(ByVal type As Types) As ConnectionStyles
            Select Case type
                Case Types.Unknown : Return ConnectionStyles.NA
                Case Types.BareEnds : Return ConnectionStyles.NA
                Case Else : Return ConnectionStyles.NPT
            End Select
        End Function

        ''' <summary>
        ''' The NPT branch returns the enum member name, so the text "NPT" follows that identifier's
        ''' spelling.
        ''' </summary>
        Public Shared Function GetConnectionStyleString(ByVal type As Types) As String
            Select Case GetConnectionStyle(type)
                Case ConnectionStyles.NPT : Return ConnectionStyles.NPT.ToString
                Case Else : Return "N/A"
            End Select
        End Function

        ''' <summary>
        ''' 0.5 for the high-dome flip top, the dual-conduit housing and the four Rosemount types; 0
        ''' for Unknown and BareEnds; 0.75 for the rest, e.g. ScrewCoverHead_SS gives 0.75.
        ''' </summary>
        Public Shared Function GetSignalSideConnectionSize(ByVal type As Types) As Double
            Select Case type
                Case Types.Unknown : Return 0
                Case Types.BareEnds : Return 0
                Case Types.FlipTopAlumHead_HighDome : Return 0.5
                Case Types.ExpProof_AlumDualConduit : Return 0.5
                Case Types.Rosemount_3144, Types.Rosemount_3144_Indicating, Types.Rosemount_644, Types.Rosemount_644_Indicating : Return 0.5
                Case Else : Return 0.75
            End Select
        End Function

        ''' <summary>
        ''' Same formatting as the sensor-side string: 0 becomes "N/A", and a positive size goes
        ''' through FormatAsFraction with a double-quote character appended.
        ''' </summary>
        Public Shared Function GetSignalSideConnectionSizeString(ByVal type As Types) As String
            Dim n As Double = GetSignalSideConnectionSize(type)
            Return If(n > 0, EngineeringUtil.FormatAsFraction(n) & Chr(34), "N/A")
        End Function

        ''' <summary>
        ''' Returns 1 for every type except ExpProof_AlumDualConduit, which returns 2, so Unknown
        ''' and BareEnds report one connection even though their signal-side size is 0.
        ''' </summary>
        Public Shared Function GetSignalSideConnectionCount(ByVal type As Types) As Integer
            Select Case type
                Case Types.ExpProof_AlumDualConduit : Return 2
                Case Else : Return 1
            End Select
        End Function

#Region " Enclosure Class "

        Public Enum EnclosureClassTypes
            NA
            NEMA_4
            NEMA_4X
        End Enum

        ''' <summary>
        ''' NEMA_4 for cast-iron and aluminium heads that are not explosion-proof plus
        ''' ExpProof_CastIron; Else gives NEMA_4X to the plastic and stainless heads, the other
        ''' ExpProof types and the Rosemount types.
        ''' </summary>
        Public Shared Function GetEnclosureClass(ByVal type As Types) As EnclosureClassTypes
            Select Case type
                Case Types.Unknown : Return EnclosureClassTypes.NA
                Case Types.BareEnds : Return EnclosureClassTypes.NA
                Case Types.ExpProof_CastIron : Return EnclosureClassTypes.NEMA_4
                Case Types.FlipTopAlumHead : Return EnclosureClassTypes.NEMA_4
                Case Types.FlipTopAlumHead_HighDome : Return EnclosureClassTypes.NEMA_4
                Case Types.ScrewCoverHead_Alum : Return EnclosureClassTypes.NEMA_4
                Case Types.ScrewCoverHead_CastIron : Return EnclosureClassTypes.NEMA_4
                Case Else : Return EnclosureClassTypes.NEMA_4X
            End Select
        End Function

        ''' <summary>
        ''' Maps through GetEnclosureClass, so Unknown and BareEnds reach NA and display as "N/A".
        ''' </summary>
        Public Shared Function GetEnclosureClassString(ByVal type As Types) As String
            Select Case GetEnclosureClass(type)
                Case EnclosureClassTypes.NEMA_4 : Return "NEMA 4"
                Case EnclosureClassTypes.NEMA_4X : Return "NEMA 4X"
                Case Else : Return "N/A"
            End Select
        End Function

#End Region

#Region " Grounding Terminal "

        ''' <summary>
        ''' True for five of the six ExpProof types, the aluminium and cast-iron screw-cover heads,
        ''' and all four Rosemount types; ExpProof_CastIron, the flip tops, the stainless and
        ''' plastic heads, BareEnds and Unknown give False.
        ''' </summary>
        Public Shared Function GetGroundingTerminal(ByVal type As Types) As Boolean
            Select Case type
                Case Types.ExpProof_316ATEX, Types.ExpProof_316Std, Types.ExpProof_AlumStd, Types.ExpProof_AlumIEC,
                        Types.ExpProof_AlumDualConduit, Types.ScrewCoverHead_Alum, Types.ScrewCoverHead_CastIron,
                        Types.Rosemount_3144, Types.Rosemount_3144_Indicating, Types.Rosemount_644, Types.Rosemount_644_Indicating : Return True
                Case Else : Return False
            End Select
        End Function

        ''' <summary>
        ''' Passes the Boolean to TextUtil.BooleanToYesNo for display, so it has no separate "N/A"
        ''' case for Unknown or BareEnds.
        ''' </summary>
        Public Shared Function GetGroundingTerminalString(ByVal type As Types) As String
            Return TextUtil.BooleanToYesNo(GetGroundingTerminal(type))
        End Function

#End Region

#Region " Enclosure Material "

        Public Enum EnclosureMaterialTypes
            NA
            StainlessSteel
            Aluminum
            CastIron
            WhitePlastic
            BlackPlastic
        End Enum

        ''' <summary>
        ''' Else returns Aluminum for the flip tops, ScrewCoverHead_Alum, ExpProof_AlumStd,
        ''' ExpProof_AlumIEC and any undeclared value; the Rosemount case gives that same result
        ''' explicitly.
        ''' </summary>
        Public Shared Function GetEnclosureMaterial(ByVal type As Types) As EnclosureMaterialTypes
            Select Case type
                Case Types.Unknown : Return EnclosureMaterialTypes.NA
                Case Types.BareEnds : Return EnclosureMaterialTypes.NA
                Case Types.ExpProof_316ATEX, Types.ExpProof_316Std : Return EnclosureMaterialTypes.StainlessSteel
                Case Types.ExpProof_CastIron : Return EnclosureMaterialTypes.CastIron
                Case Types.ExpProof_AlumDualConduit : Return EnclosureMaterialTypes.Aluminum
                Case Types.ScrewCoverHead_CastIron : Return EnclosureMaterialTypes.CastIron
                Case Types.ScrewCoverHead_SS : Return EnclosureMaterialTypes.StainlessSteel
                Case Types.ScrewCoverHead_BlackPlastic : Return EnclosureMaterialTypes.BlackPlastic
                Case Types.ScrewCoverHead_WhitePlastic : Return EnclosureMaterialTypes.WhitePlastic
                Case Types.Rosemount_3144, Types.Rosemount_3144_Indicating, Types.Rosemount_644, Types.Rosemount_644_Indicating : Return EnclosureMaterialTypes.Aluminum
                Case Else : Return EnclosureMaterialTypes.Aluminum
            End Select
        End Function

        ''' <summary>
        ''' Maps through GetEnclosureMaterial, so only Unknown and BareEnds reach NA and display as
        ''' "N/A"; the plastic strings name the polymer in brackets.
        ''' </summary>
        Public Shared Function GetEnclosureMaterialString(ByVal type As Types) As String
            Select Case GetEnclosureMaterial(type)
                Case EnclosureMaterialTypes.Aluminum : Return "Aluminum"
                Case EnclosureMaterialTypes.BlackPlastic : Return "Black Plastic (Polyamid)"
                Case EnclosureMaterialTypes.CastIron : Return "Cast Iron"
                Case EnclosureMaterialTypes.StainlessSteel : Return "Stainless Steel"
                Case EnclosureMaterialTypes.WhitePlastic : Return "White Plastic (Polypropylene)"
                Case Else : Return "N/A"
            End Select
        End Function

#End Region

#Region " Enclosure Notes "

        ''' <summary>
        ''' Only the four Rosemount types get a note; the returned text keeps its trailing spaces,
        ''' so a caller that joins it to other text gets them as they are. Every other type gives
        ''' String.Empty.
        ''' </summary>
        Public Shared Function GetEnclosureNoteString(ByVal type As Types) As String
            Select Case type
                Case Types.Rosemount_3144 : Return "Rosemount 3144  "
                Case Types.Rosemount_3144_Indicating : Return "Rosemount 3144 Indicating "
                Case Types.Rosemount_644 : Return "Rosemount 644 "
                Case Types.Rosemount_644_Indicating : Return "Rosemount 644 Indicating "
                Case Else : Return String.Empty
            End Select
        End Function


#End Region

#Region " Terminal Block "

        Public Enum TerminalBlockMaterialTypes
            NA
            ManufacturerStandard
        End Enum

        ''' <summary>
        ''' Two outcomes only: NA for Unknown and BareEnds, ManufacturerStandard for everything
        ''' else.
        ''' </summary>
        Public Shared Function GetTerminalBlockMaterial(ByVal type As Types) As TerminalBlockMaterialTypes
            Select Case type
                Case Types.Unknown : Return TerminalBlockMaterialTypes.NA
                Case Types.BareEnds : Return TerminalBlockMaterialTypes.NA
                Case Else : Return TerminalBlockMaterialTypes.ManufacturerStandard
            End Select
        End Function

        Public Shared Function GetTerminalBlockMaterialString(ByVal type As Types) As String
            Select Case GetTerminalBlockMaterial(type)
                Case TerminalBlockMaterialTypes.ManufacturerStandard : Return "Manufacturer Standard"
                Case Else : Return "N/A"
            End Select
        End Function

#End Region

#Region " Body Cover "

        Public Enum BodyCoverTypes
            NA
            Hinge
            Yes
            No
        End Enum

        ''' <summary>
        ''' Answers whether the body has a cover: No for the black plastic head, ExpProof_CastIron
        ''' and the Rosemount types; Hinge for both flip tops; Yes for the rest; NA for Unknown and
        ''' BareEnds.
        ''' </summary>
        Public Shared Function GetBodyCoverType(ByVal type As Types) As BodyCoverTypes
            Select Case type
                Case Types.Unknown : Return BodyCoverTypes.NA
                Case Types.BareEnds : Return BodyCoverTypes.NA
                Case Types.ScrewCoverHead_BlackPlastic, Types.ExpProof_CastIron : Return BodyCoverTypes.No
                Case Types.FlipTopAlumHead, Types.FlipTopAlumHead_HighDome : Return BodyCoverTypes.Hinge
                Case Types.Rosemount_3144, Types.Rosemount_3144_Indicating, Types.Rosemount_644, Types.Rosemount_644_Indicating : Return BodyCoverTypes.No
                Case Else : Return BodyCoverTypes.Yes
            End Select
        End Function

        ''' <summary>
        ''' Maps through GetBodyCoverType, so each BodyCoverTypes member has its own text and NA
        ''' shows as "N/A".
        ''' </summary>
        Public Shared Function GetBodyCoverTypeString(ByVal type As Types) As String
            Select Case GetBodyCoverType(type)
                Case BodyCoverTypes.Hinge : Return "Hinge"
                Case BodyCoverTypes.No : Return "No"
                Case BodyCoverTypes.Yes : Return "Yes"
                Case Else : Return "N/A"
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Every member has an explicit value, so reordering members leaves their integers
        ''' unchanged; the numbers are grouped with heads at 1 to 7, explosion-proof housings at 8
        ''' to 13 and Rosemount types at 14 to 17.
        ''' </summary>
        Public Enum Types
            Unknown = 0

            FlipTopAlumHead = 1
            FlipTopAlumHead_HighDome = 2
            ScrewCoverHead_Alum = 3
            ScrewCoverHead_CastIron = 4
            ScrewCoverHead_SS = 5
            ScrewCoverHead_WhitePlastic = 6
            ScrewCoverHead_BlackPlastic = 7

            ExpProof_AlumStd = 8
            ExpProof_AlumIEC = 9
            ExpProof_CastIron = 10
            ExpProof_316Std = 11
            ExpProof_316ATEX = 12
            ExpProof_AlumDualConduit = 13

            Rosemount_3144 = 14
            Rosemount_3144_Indicating = 15
            Rosemount_644 = 16
            Rosemount_644_Indicating = 17

            ''' <summary>
            ''' Set well apart from the 1 to 17 range; each lookup handles it explicitly or through
            ''' Else, e.g. it gets "A" from GetCatalogSymbol but "N/A General Purpose" from
            ''' GetExplosionProofCertificationString.
            ''' </summary>
            BareEnds = 100
        End Enum


    End Class
End Namespace
