' Models the cold-end termination of a sensor assembly and maps each choice to catalog option
' items. The choices are bare ends or lugs, a head (optionally with a transmitter), a plug/jack
' connector, an open terminal block or an open transmitter. Static lookups keyed on the Heads,
' PlugJackTypes, LugTypes and TerminalBlocks enums supply codes, symbols, labels and traits. The
' list builders turn those lookups into GenericObject picker entries, while GetCatalogOption and
' the Description property assemble per-instance output from the same lookups. Instance state is
' the cold end type plus per-branch selections, and only the fields for the current type are
' written by ObjectGraph. FillFromObjectGraph must set Head before HeadConnectionSize and
' TerminalBlock, because their defaults derive from the head.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities
Namespace Core.Engineering.Assemblies.Sensors
''' <summary>
''' Marked for .NET serialization, but JSON persistence runs through ObjectGraph and
''' FillFromObjectGraph near the end of the class.
''' </summary>
<Serializable()>
Public Class ColdEndTermination
    Inherits EngineeringObject
    '/// constants
#Region "constants"
    ''' <summary>
    ''' Persisted by member name (ToString when saving, ParseEnum when loading), so renaming a
    ''' member breaks stored graphs; the numeric values are not written. OpenTerminalBlock and
    ''' OpenTransmitter are the two members left out when GetColdEndTypesList excludes open types.
    ''' </summary>
    Enum ColdEndTypes
        BareEnds = 0
        Head = 10
        Connector = 20
        OpenTerminalBlock = 30
        OpenTransmitter = 450
    End Enum
    ''' <summary>
    ''' The value feeds the lug SortIndex (1000 + value), and GetLugTypesList uses the integer as
    ''' the entry Id, so renumbering reorders lists and changes ids. None means bare ends with no
    ''' lug.
    ''' </summary>
    Enum LugTypes
        None = 0
        Ring = 1
        Spade = 2
    End Enum
    Enum BodyCoverTypes
        NA = 0
        Hinge = 1
        Yes = 2
        No = 3
    End Enum
    ''' <summary>
    ''' PlugAndJack counts as both plug and jack for ConnectorHasPlug and ConnectorHasJack, and
    ''' makes GetCatalogOption emit a plug item and a jack item. Members are persisted by name.
    ''' </summary>
    Enum ConnectorTypes
        None = 0
        Plug = 2
        Jack = 3
        PlugAndJack = 23
    End Enum
    ''' <summary>
    ''' The integer value is the SortIndex of plug and jack catalog items, and declaration order is
    ''' the order GetPlugJackTypesList offers them. Members are persisted by name.
    ''' </summary>
    Enum PlugJackTypes
        Standard = 0
        StandardHT = 1
        Miniature = 10
        MiniatureHT = 11
        Microphone = 20
        HeavyDuty = 30
        JabIn = 40
        UltraHT_Glazed = 50
        UltraHT_Unglazed = 51
        LowNoise = 60
        DIN_IEC = 70
        Molded_Hermetic = 80
        M12Connector = 90
    End Enum
    ''' <summary>
    ''' GetPlugJackTypeOrder maps only Molded_Hermetic to JackFirst.
    ''' </summary>
    Enum PlugJackOrder
        PlugFirst = 0
        JackFirst = 1
    End Enum
    ''' <summary>
    ''' Each set bit adds one filter in GetPlugJackTypesList, and a type must pass all of them; None
    ''' filters nothing. The values are distinct powers of two, so they combine with Or.
    ''' </summary>
    <Flags()>
    Enum PlugJackTypeFlags
        None = 0
        QuickConnector = 2
        Miniature = 4
        HighTemp = 8
        Prongs = 16
        NotMiniatureHighTemp = 32
        Waterproof = 64
    End Enum
    ''' <summary>
    ''' Member names carry meaning. GetHeadIsExplosionProof and GetHeadCategory test the "ExpProof"
    ''' prefix, and GetHeadIsIndicating tests for "Indicating", so renaming or adding a member
    ''' changes how it is classified. ObjectGraph also stores heads by name. None (0) is skipped by
    ''' GetHeadsList.
    ''' </summary>
    Enum Heads
        None = 0
        FlipTop_Aluminum = 1000
        FlipTop_Aluminum_HighDome = 1001
        ScrewCover_Aluminum = 2000
        ScrewCover_CastIron = 2100
        ScrewCover_316SS = 2200
        ScrewCover_Plastic_White = 2300
        ScrewCover_Plastic_Black = 2301
        MoldedPlastic_350 = 5000
        MoldedPlastic_800 = 5001
        ExpProof_Aluminum = 6000
        ExpProof_Aluminum_IEC = 6001
        ExpProof_Aluminum_Indicating = 6002
        ExpProof_316SS = 6100
        ExpProof_316SS_ATEX = 6101
        ExpProof_316SS_Indicating = 6102
        ExpProof_Aluminum_Indicating_ABB = 6180
        ExpProof_316SS_Indicating_ABB = 6182
        ExpProof_CastIron = 6200
        ExpProof_Rosemount_3144 = 7000
        ExpProof_Rosemount_3144_Indicating = 7001
        ExpProof_Rosemount_644 = 7010
        ExpProof_Rosemount_644_Indicating = 7011
    End Enum
    ''' <summary>
    ''' Derived from the head by GetHeadCategory. HeadTransmitterCombo changes how GetCatalogOption
    ''' treats a transmitter item, because the head item already covers it.
    ''' </summary>
    Enum HeadCategory
        GeneralPurpose = 0
        ExplosionProof = 1
        HeadTransmitterCombo = 2
    End Enum
    Enum HeadStyles
        ScrewCapAndChain = 0
        ScrewCap = 1
        HingedCover = 2
    End Enum
    Enum HeadConnectionStyles
        NPT = 0
    End Enum
    ''' <summary>
    ''' Standard (0) is a placeholder that the TerminalBlock getter resolves per head through
    ''' GetStandardTerminalBlock. The value also feeds SortIndex (100000 + value) and the picker Id.
    ''' </summary>
    Enum TerminalBlocks
        Standard = 0
        Ceramic_BrassTerminals = 1000
        Ceramic_BrassTerminals_Bayonet = 1001
        Ceramic_BrassTerminals_Stepped = 1002
        Ceramic_PlatedTerminals_SolderTab = 1101
        Bakelite_PlatedTerminals = 2000
        Polyimide_PlatedTerminals_Pluggable = 3000
    End Enum
    Enum TerminalBlockMaterialTypes
        ManufacturerStandard = 0
    End Enum
    Enum HeadMaterialTypes
        Aluminum = 0
        StainlessSteel = 1000
        CastIron = 2000
        Plastic_White = 3000
        Plastic_Black = 3100
        NickelPlated = 4000
    End Enum
    Enum HeadClassTypes
        NEMA_4 = 0
        NEMA_4X = 1
    End Enum
#End Region

    '/// properties
#Region "properties"
    ''' <summary>
    ''' Auto-property whose compiler-generated backing field _coldEndType is read directly by the
    ''' IsX, connector and terminal-block properties. A new instance starts as BareEnds (0).
    ''' </summary>
    Public Property ColdEndType As ColdEndTypes
    ''' <summary>
    ''' Builds a picker list over every ColdEndTypes member in declaration order. Id is the member
    ''' name as a string, not the integer, and Name comes from GetColdEndTypeString. With
    ''' excludeOpenTypes set, three entries remain: BareEnds, Head and Connector.
    ''' </summary>
    Public Shared Function GetColdEndTypesList(ByVal excludeOpenTypes As Boolean) As List(Of GenericObject)
        Dim retVal As New List(Of GenericObject)

        For Each t As ColdEndTypes In [Enum].GetValues(GetType(ColdEndTypes)).Cast(Of ColdEndTypes)().ToList()
            Dim addToList = True

            If excludeOpenTypes Then
                Select Case t
                    Case ColdEndTypes.OpenTerminalBlock, ColdEndTypes.OpenTransmitter
                        addToList = False
                End Select
            End If

            If addToList Then retVal.Add(New GenericObject() With {.Id = t.ToString(), .Name = GetColdEndTypeString(t)})
        Next

        Return retVal
    End Function
    Public ReadOnly Property IsBareEnds As Boolean
        Get
            Return _coldEndType = ColdEndTypes.BareEnds
        End Get
    End Property
    Public ReadOnly Property IsHead As Boolean
        Get
            Return _coldEndType = ColdEndTypes.Head
        End Get
    End Property
    Public ReadOnly Property IsConnector As Boolean
        Get
            Return _coldEndType = ColdEndTypes.Connector
        End Get
    End Property
    Public ReadOnly Property IsOpenTerminalBlock As Boolean
        Get
            Return _coldEndType = ColdEndTypes.OpenTerminalBlock
        End Get
    End Property
    Public ReadOnly Property IsOpenTransmitter As Boolean
        Get
            Return _coldEndType = ColdEndTypes.OpenTransmitter
        End Get
    End Property
    ''' <summary>
    ''' Head is the only type with a hand-written label; every other type passes its member name
    ''' through TextUtil.GetParsedOnTitleCase.
    ''' </summary>
    Public Shared Function GetColdEndTypeString(ByVal coldEndType As ColdEndTypes) As String
        If coldEndType = ColdEndTypes.Head Then
            Return "Heads & Indicating Transmitters"
        Else
            Return TextUtil.GetParsedOnTitleCase(coldEndType.ToString())
        End If
    End Function
    ''' <summary>
    ''' Returns one main catalog item for the instance's cold end type. Bare ends give the lug item
    ''' when a lug is set. A connector gives the plug item or the jack item. PlugAndJack, None and
    ''' OpenTransmitter fall out of the Select and get a new empty item. GetCatalogOption is the
    ''' variant that can return several items.
    ''' </summary>
    Public Shared Function GetColdEndTypeCatalogOption(ByVal cet As ColdEndTermination) As CatalogOptionItem
        Select Case cet.ColdEndType
            Case ColdEndTypes.BareEnds
                If cet.HasLug Then
                    Return GetLugCatalogOption(cet.LugType)
                Else
                    Return GetBareEndsCatalogOption()
                End If
            Case ColdEndTypes.Connector
                If cet.ConnectorType = ConnectorTypes.Plug Then
                    Return GetPlugCatalogOption(cet.PlugJackType)
                ElseIf cet.ConnectorType = ConnectorTypes.Jack Then
                    Return GetJackCatalogOption(cet.PlugJackType)
                End If
            Case ColdEndTypes.Head
                ' HeadConnectionSize is the resolved value, so a stored 0 arrives here as the
                ' head's standard size.
                Return GetHeadCatalogOption(cet.Head, cet.HeadConnectionSize)
            Case ColdEndTypes.OpenTerminalBlock
                Return GetTerminalBlockCatalogOption(cet.TerminalBlock)
        End Select
        Return New CatalogOptionItem
    End Function
    '- bare ends
    Public Shared Function GetBareEndsCatalogOption() As CatalogOptionItem
        Dim retVal As CatalogOptionItem

        ' Code and catalog symbol are both "A". No SortIndex or GroupName is set, unlike the lug
        ' item that replaces this one when a lug is chosen.
        retVal = New CatalogOptionItem With {.Code = "A",
                                             .Name = "Bare Ends",
                                             .CatalogSymbol = "A"}

        Return retVal
    End Function
    '- lugs
    Public Property LugType As LugTypes
    ''' <summary>
    ''' Reads the LugType auto-property's backing field; any value other than None counts as a lug.
    ''' </summary>
    Public ReadOnly Property HasLug As Boolean
        Get
            Return (_lugType <> LugTypes.None)
        End Get
    End Property
    ''' <summary>
    ''' Lists every lug type including None, optionally without Ring. Id is the integer value (None
    ''' 0, Ring 1, Spade 2), and Name and Description come from GetLugCatalogOption, so the None
    ''' entry shows as "None".
    ''' </summary>
    Public Shared Function GetLugTypesList(ByVal excludeRingLugs As Boolean) As List(Of GenericObject)
        Dim retVal As New List(Of GenericObject)
        Dim catOptItem As CatalogOptionItem

        For Each t As LugTypes In [Enum].GetValues(GetType(LugTypes))
            Dim addToList = True

            If t = LugTypes.Ring And excludeRingLugs Then
                addToList = False
            End If

            If addToList Then
                catOptItem = GetLugCatalogOption(t)
                retVal.Add(New GenericObject() With {.Id = CInt(t),
                                                     .Name = catOptItem.Name,
                                                     .Description = catOptItem.Description})
            End If
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Builds the catalog item for one lug type. The default name is the member name plus " Lug",
    ''' e.g. "Spade Lug". None is renamed "None" and, like any value not listed below, gets no code
    ''' or symbol.
    ''' </summary>
    Public Shared Function GetLugCatalogOption(ByVal lugType As LugTypes) As CatalogOptionItem
        Dim retVal As CatalogOptionItem

        retVal = New CatalogOptionItem
        ' The enum value is added to 1000: None gives 1000, Ring 1001 and Spade 1002.
        retVal.SortIndex = 1000 + lugType
        retVal.GroupName = "Lugs"
        retVal.Name = lugType.ToString() & " Lug"

        With retVal
            Select Case lugType
                Case LugTypes.Ring
                    .CatalogSymbol = "RL"
                    .Code = "6RL"
                Case LugTypes.Spade
                    .CatalogSymbol = "K"
                    .Code = "6SL"
                Case LugTypes.None
                    .Name = "None"
            End Select
        End With

        Return retVal
    End Function
    Public Shared Function GetLugTypeString(ByVal lugType As LugTypes) As String
        Return TextUtil.GetParsedOnTitleCase(lugType.ToString())
    End Function
    '- heads
    Public Property Head As Heads
    ''' <summary>
    ''' Passing an empty list makes the other overload enumerate every head.
    ''' </summary>
    Public Shared Function GetHeadsList(ByVal headConnectionSize As Double) As List(Of GenericObject)
        Return ColdEndTermination.GetHeadsList(New List(Of Heads), headConnectionSize)
    End Function
    ''' <summary>
    ''' Builds picker entries for the given heads, or for every Heads member when sourceList is
    ''' empty; None is always skipped. Category is the HeadCategory name and Id is the head's member
    ''' name. The catalog code and the item's attributes travel in CustomAttributes, with the
    ''' attributes serialized as a JSON string.
    ''' </summary>
    Public Shared Function GetHeadsList(ByVal sourceList As List(Of Heads), ByVal headConnectionSize As Double) As List(Of GenericObject)
        Dim retVal As New List(Of GenericObject)
        Dim catOptItem As CatalogOptionItem
        Dim genObject As GenericObject, headCat As HeadCategory

        ' Reassigning the ByVal parameter replaces only the local reference; the caller's empty
        ' list is not filled.
        If sourceList.Count = 0 Then sourceList = [Enum].GetValues(GetType(Heads)).Cast(Of Heads)().ToList()

        For Each h As Heads In sourceList
            If CInt(h) <> 0 Then
                catOptItem = GetHeadCatalogOption(h, headConnectionSize)
                headCat = GetHeadCategory(h)
                genObject = New GenericObject With {.Category = headCat.ToString(),
                                                    .Id = h.ToString(),
                                                    .Name = catOptItem.Name,
                                                    .Description = catOptItem.Description}

                genObject.CustomAttributes("CatalogOptionItem_Category") = "Heads"
                genObject.CustomAttributes("CatalogOptionItem_Code") = catOptItem.Code
                ' The attributes dictionary holds only HeadConnectionSize, exactly as passed in,
                ' so this is a one-key JSON object such as {"HeadConnectionSize":0.75}.
                genObject.CustomAttributes("CatalogOptionItem_Attributes") = JsonConvert.SerializeObject(catOptItem.Attributes)

                retVal.Add(genObject)
            End If
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Fixed list of four indicating explosion-proof heads, two aluminum and two stainless, in two
    ''' brand variants. The two other heads whose names contain "Indicating" are not in it.
    ''' </summary>
    Public Shared Function GetLANDAVELIndicatingHeadsList() As List(Of Heads)
        Dim retVal As New List(Of Heads)

        retVal.Add(Heads.ExpProof_Aluminum_Indicating)
        retVal.Add(Heads.ExpProof_Aluminum_Indicating_ABB)
        retVal.Add(Heads.ExpProof_316SS_Indicating)
        retVal.Add(Heads.ExpProof_316SS_Indicating_ABB)

        Return retVal
    End Function
    ''' <summary>
    ''' Keeps heads whose names start with "ExpProof", which includes all eight head-and-transmitter
    ''' heads. With includeIndicating False, any name containing "Indicating" is dropped. Example:
    ''' ExpProof_CastIron always passes, while ExpProof_316SS_Indicating passes only when
    ''' includeIndicating is True.
    ''' </summary>
    Public Shared Function GetExplosionProofHeadsList(ByVal includeIndicating As Boolean) As List(Of Heads)
        Dim retVal As New List(Of Heads)

        For Each h As Heads In [Enum].GetValues(GetType(Heads)).Cast(Of Heads)().ToList()

            If GetHeadIsExplosionProof(h) And (includeIndicating Or Not GetHeadIsIndicating(h)) Then
                retVal.Add(h)
            End If

        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Yields MoldedPlastic_350 and MoldedPlastic_800 in enum order, the only heads
    ''' GetHeadIsMiniature accepts.
    ''' </summary>
    Public Shared Function GetMiniatureHeadsList() As List(Of Heads)
        Dim retVal As New List(Of Heads)

        For Each h As Heads In [Enum].GetValues(GetType(Heads)).Cast(Of Heads)().ToList()

            If GetHeadIsMiniature(h) Then
                retVal.Add(h)
            End If

        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Builds the full catalog item for a head. Six heads switch to a 3/4-inch variant when
    ''' headConnectionSize is exactly 0.75: flip-top aluminum, screw-cover aluminum, screw-cover
    ''' cast iron, screw-cover 316SS, explosion-proof aluminum and explosion-proof 316SS. The
    ''' variant keeps the code but uses symbol "X" and sets a ShortName that GetCatalogOption turns
    ''' into a comment. None and unlisted values leave code, symbol, name and description empty.
    ''' ShortDescription is always rebuilt from the trait lookups after the Select.
    ''' </summary>
    Public Shared Function GetHeadCatalogOption(ByVal head As Heads, ByVal headConnectionSize As Double) As CatalogOptionItem
        Dim retVal As CatalogOptionItem
        ' A single double-quote character (the four-character literal is an escaped quote), used
        ' as the inch mark in the texts below.
        Const QUOT = """"
        Dim code = String.Empty, catSym = String.Empty,
            catName = String.Empty, shortName = String.Empty,
            catDesc = String.Empty, shortDesc = String.Empty
        ' Only the requested connection size is stored, unchanged, so 0 stays 0 here even though
        ' the short description below substitutes the standard size.
        Dim attributes As New Dictionary(Of String, Object)

        attributes.Add("HeadConnectionSize", headConnectionSize)

        Select Case head
            Case Heads.FlipTop_Aluminum
                ' Exact Double comparison: only 0.75 selects the 3/4-inch entry, and any other
                ' value, including 0 or 0.5, gives the standard entry with its own symbol.
                If headConnectionSize = 0.75 Then
                    code = "6L"
                    catSym = "X"
                    catName = "Aluminum w/hinged cover, 3/4" & QUOT & " x 3/4" & QUOT & " (6L34)"
                    shortName = "3/4" & QUOT & " x 3/4" & QUOT & " (6L34)"
                    catDesc = "General purpose aluminum head with hinged cover, 3/4""" + " x 3/4""" + " connection. NEMA 4 compliant 150°C (302 °F) max temp, resists corrosion, dust, & moisture. (6L)"
                Else
                    code = "6L"
                    catSym = "L"
                    catName = "Aluminum w/hinged cover (6L)"
                    catDesc = "General purpose aluminum head with hinged cover, 1/2" & QUOT & " x 1/2" & QUOT & " connection (Standard). NEMA 4 compliant 150°C (302 °F) max temp, resists corrosion, dust, & moisture. (6L)"
                End If
            Case Heads.FlipTop_Aluminum_HighDome
                code = "6R"
                catSym = "R"
                catName = "Aluminum w/hinged high dome cover (6R)"
                catDesc = "High dome, general purpose head with hinged cover, 1/2" & QUOT & " x 1/2" & QUOT & " connection. (6R)"
            Case Heads.ScrewCover_Aluminum
                If headConnectionSize = 0.75 Then
                    code = "6M"
                    catSym = "X"
                    catName = "Aluminum w/screw cover/chain, 3/4" & QUOT & " x 3/4" & QUOT & " (6M34)"
                    shortName = "3/4" & QUOT & " x 3/4" & QUOT & " (6M34)"
                    catDesc = "General purpose aluminum head with cap and chain, 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4 compliant, resistant to corrosion, dust & moisture. (6M34)"
                Else
                    code = "6M"
                    catSym = "M"
                    catName = "Aluminum w/screw cover/chain (6M)"
                    catDesc = "General purpose aluminum head with cap and chain, 1/2" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4 compliant, resistant to corrosion, dust & moisture. (6M)"
                End If
            Case Heads.ScrewCover_CastIron
                If headConnectionSize = 0.75 Then
                    code = "6N"
                    catSym = "X"
                    catName = "Cast Iron w/screw cover/chain, 3/4" & QUOT & " x 3/4" & QUOT & " (6N34)"
                    shortName = "3/4" & QUOT & " x 3/4" & QUOT & " (6N34)"
                    catDesc = "General purpose cast iron head. with cap and chain, 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4 compliant, resistant to corrosion, dust & moisture. (6N34)"
                Else
                    code = "6N"
                    catSym = "N"
                    catName = "Cast Iron w/screw cover/chain (6N)"
                    catDesc = "General purpose cast iron head. with cap and chain, 1/2" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4 compliant, resistant to corrosion, dust & moisture. (6N)"
                End If
            Case Heads.ScrewCover_316SS
                If headConnectionSize = 0.75 Then
                    code = "6SS"
                    catSym = "X"
                    catName = "316 SS w/screw cover/chain, 3/4" & QUOT & " x 3/4" & QUOT & " (6SS34)"
                    shortName = "3/4" & QUOT & " x 3/4" & QUOT & " (6SS34)"
                    catDesc = "General purpose 316L stainless steel head with cap and chain, 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X compliant, resistant to corrosion, dust, & moisture. (6SS34)"
                Else
                    code = "6SS"
                    catSym = "SS"
                    catName = "316 SS w/screw cover/chain (6SS)"
                    catDesc = "General purpose 316L stainless steel head with cap and chain, 1/2" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X compliant, resistant to corrosion, dust, & moisture. (6SS)"
                End If
            Case Heads.ScrewCover_Plastic_White
                code = "6WP"
                catSym = "WP"
                catName = "White plastic, screw cover, Sanitary (6WP)"
                catDesc = "White plastic screw top head (polypropylene), 1/2" & QUOT & " x 3/4" & QUOT & " connection. 198°F (92.2°C) max temperature. (6WP)"
            Case Heads.ScrewCover_Plastic_Black
                code = "6Q"
                catSym = "Q"
                catName = "Black plastic, screw cover (6Q)"
                catDesc = "Black Phynel Polioxide (Noryl) plastic head, 1/2" & QUOT & " x 1/2" & QUOT & " connection. NEMA 4 very light weight. Excellent corrosion resistance. (6Q)"
            Case Heads.MoldedPlastic_350
                code = "6T"
                catSym = "ST"
                catName = "Molded plastic, mini head, 1/4" & QUOT & " NPT, <= 350F (6T)"
                catDesc = "Miniature moulded head, 1/4" & QUOT & " x 1/4" & QUOT & " connection. Integral plated terminals. Max temperature 350°F (176°.C). (6T)"
            Case Heads.MoldedPlastic_800
                code = "6U"
                catSym = "SU"
                catName = "Molded plastic, mini head, 1/4" & QUOT & " NPT, <= 800F (6U)"
                catDesc = "High temp miniature moulded head, 1/4" & QUOT & " x 1/4" & QUOT & " connection. Integral plated terminals. Max temperature 800°F (426°.C). (6U)"
            Case Heads.ExpProof_Aluminum
                If headConnectionSize = 0.75 Then
                    code = "6IA"
                    catSym = "X"
                    catName = "Aluminum, FM, CSA, 3/4" & QUOT & " x 3/4" & QUOT & " (6IA34)"
                    shortName = "3/4" & QUOT & " x 3/4" & QUOT & " (6IA34)"
                    catDesc = "Explosion proof aluminum head, 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM + CSA exolosion proof rated for class 1, 2, & 3 groups B though G. Temperature range -50 to 125°C (-58 to 257°F). (6IA34)"
                Else
                    code = "6IA"
                    catSym = "I"
                    catName = "Aluminum, FM, CSA (6IA)"
                    catDesc = "Explosion proof aluminum head, 1/2" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM + CSA exolosion proof rated for class 1, 2, & 3 groups B though G. Temperature range -50 to 125°C (-58 to 257°F). (6IA)"
                End If
            Case Heads.ExpProof_Aluminum_IEC
                code = "6IAIEC"
                catSym = "P"
                catName = "Aluminum, ATEX, IECEx, FM, CSA (6IAIEC)"
                catDesc = "Explosion proof aluminum head, 1/2" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP66, FM, CSA, ATEX + IECEx class 1, 2, & 3, groups B through G. IECEx SIR 09.0006U. (6IAIEC)"
            Case Heads.ExpProof_Aluminum_Indicating
                code = "8PA"
                catSym = "8PA"
                catName = "LANDAVEL 8PA Indic. Trans. w/ AL Encl ATEX, IECEx, FM, CSA (8PA)"
                catDesc = "Indicating explosion proof aluminum head, 1/2" & QUOT & " x 1/2" & QUOT & " x 1/2" & QUOT & " NPT connection. NEMA 4X, IP66 and IP68, FM, CSA, ATEX, & IECEx class 1, 2, & 3 Groups A-G. (8PA)"
            Case Heads.ExpProof_316SS
                If headConnectionSize = 0.75 Then
                    code = "6ISS"
                    catSym = "X"
                    catName = "316 SS, FM, CSA, 3/4" & QUOT & " x 3/4" & QUOT & " (6ISS34)"
                    shortName = "3/4" & QUOT & " x 3/4" & QUOT & " (6ISS34)"
                    catDesc = "Explosion proof 316 stainless steel head, 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM + CSA exolosion proof rated for class 1, 2, & 3 groups B though G. Temperature range -50 to 125°C (-58 to 257°F). (6ISS34)"
                Else
                    code = "6ISS"
                    catSym = "J"
                    catName = "316 SS, FM, CSA (6ISS)"
                    catDesc = "Explosion proof 316 stainless steel head, 1/2" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM + CSA exolosion proof rated for class 1, 2, & 3 groups B though G. Temperature range -50 to 125°C (-58 to 257°F). (6ISS)"
                End If
            Case Heads.ExpProof_316SS_ATEX
                code = "6ISSATEX"
                catSym = "U"
                catName = "316 SS, ATEX, IECEx, FM, CSA (6ISSATEX)"
                catDesc = "Explosion proof 316 stainless steel head, 1/2" & QUOT & " x 3/4" & QUOT & " connection. ATEX, IECex, NEMA 4X, IP 66, FM + CSA exolosion proof rated for class 1, 2, & 3 groups B though G. Temperature range -50 to 125°C (-58 to 257°F). (6ISSATEX)"
            Case Heads.ExpProof_316SS_Indicating
                code = "8PS"
                catSym = "8PS"
                catName = "LANDAVEL 8PS Indic. Trans. w/ 316 SS Encl ATEX, IECEx, FM, CSA (8PS)"
                catDesc = "Indicating explosion proof 316 stainless steel head, 1/2" & QUOT & " x 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM, CSA, ATEX, & IECEx class 1, 2, & 3, groups A-G. (8PS)"
            Case Heads.ExpProof_Aluminum_Indicating_ABB
                code = "688A1"
                catSym = "GA"
                catName = "ABB TTH300 Indicating with Alum. Enclosure (688A1/TTH300)"
                catDesc = "Indicating explosion proof 316 stainless steel head, 1/2" & QUOT & " x 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM, CSA, ATEX, & IECEx class 1, 2, & 3, groups B-G. (688A1/TTH300)"
            Case Heads.ExpProof_316SS_Indicating_ABB
                code = "688S1"
                catSym = "GS"
                catName = "ABB TTH300 Indicating with SS Enclosure (688S1/TTH300) "
                catDesc = "Indicating explosion proof 316 stainless steel head, 1/2" & QUOT & " x 3/4" & QUOT & " x 3/4" & QUOT & " connection. NEMA 4X, IP 66, FM, CSA, ATEX, & IECEx class 1, 2, & 3, groups B-G. (688S1/TTH300)"
            Case Heads.ExpProof_CastIron
                code = "6I"
                catSym = "SI"
                catName = "Standard Cast Iron Exp Proof (6I)"
                catDesc = "Explosion proof cast iron head, 3/4" & QUOT & " x 3/4" & QUOT & " connection with aluminum cover. NEMA 3 & 4 rated. UL + CSA explosion proof rated for class 1, 2, & 3 groups B through G. (6I)"
            ' The four head-and-transmitter entries from here on use symbol "X" at any size. Each
            ' sets its own ShortName and a shortDesc prefix ending in a space, so the category
            ' text appended below reads on from it.
            Case Heads.ExpProof_Rosemount_3144
                code = "3144_B"
                catSym = "X"
                catName = "Rosemount 3144P"
                shortName = "3144P"
                catDesc = "Rosemount 3144P explosion proof aluminum head, 1/2" & QUOT & " x 1/2" & QUOT & " NPT connection. NEMA 4X, IP66 and IP68, FM, CSA, ATEX, & IECEx class 1, 2, & 3 Groups A-G"
                shortDesc = "Rosemount 3144P "
            Case Heads.ExpProof_Rosemount_3144_Indicating
                code = "3144"
                catSym = "X"
                catName = "Rosemount 3144P Indicating"
                shortName = "3144P Ind."
                catDesc = "Rosemount 3144P Indicating explosion proof aluminum head, 1/2" & QUOT & " x 1/2" & QUOT & " NPT connection. NEMA 4X, IP66 and IP68, FM, CSA, ATEX, & IECEx class 1, 2, & 3 Groups A-G"
                shortDesc = "Rosemount 3144P Indicating "
            Case Heads.ExpProof_Rosemount_644
                code = "644_B"
                catSym = "X"
                catName = "Rosemount 644"
                shortName = "644"
                catDesc = "Rosemount 644 explosion proof aluminum head, 1/2" & QUOT & " x 1/2" & QUOT & " NPT connection. NEMA 4X, IP66 & IP68, FM, CSA, ATEX, & IECEx class 1, 2, & 3 Groups A-G"
                shortDesc = "Rosemount 644 "
            Case Heads.ExpProof_Rosemount_644_Indicating
                code = "644"
                catSym = "X"
                catName = "Rosemount 644 Indicating"
                shortName = "644 Ind."
                catDesc = "Rosemount 644 Indicating explosion proof aluminum head, 1/2" & QUOT & " x 1/2" & QUOT & " NPT connection. NEMA 4X, IP66 & IP68, FM, CSA, ATEX, & IECEx class 1, 2, & 3 Groups A-G"
                shortDesc = "Rosemount 644 Indicating "
        End Select

        ' The short description is assembled from the trait lookups in a fixed order: category
        ' (after any per-head prefix), material, cover style, NEMA class, then connection sizes.
        ' Example: ScrewCover_316SS gives "Head: General Purpose", "Stainless Steel", "Screw Cap &
        ' Chain", "NEMA 4X", then the size entry.
        Dim shortDescStrList As New List(Of String)
        shortDescStrList.Add("Head: " & shortDesc & GetHeadCategoryStringByHead(head, String.Empty))
        shortDescStrList.Add(GetHeadMaterialString(head, String.Empty))
        shortDescStrList.Add(GetHeadStyleString(head, String.Empty))
        shortDescStrList.Add(GetHeadClassTypeString(head, String.Empty))
        Dim connSize As Double
        connSize = headConnectionSize
        ' A non-positive size falls back to the head's standard size; for example, 0 with
        ' MoldedPlastic_350 becomes 0.25.
        If connSize <= 0 Then connSize = GetStandardHeadConnectionSize(head)
        Dim connSizeStr = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, connSize), connSizeSignalSide As String
        connSizeSignalSide = GetHeadSignalSideConnectionSizeString(head, String.Empty)
        ' Process-side size first, then signal side. Example: FlipTop_Aluminum at 0.75 gives the
        ' 0.75 dimension string, " x ", the 0.5 string and " Conduit Conn.". The plain " Conn."
        ' form is used only when the signal-side string is empty.
        If Not String.IsNullOrEmpty(connSizeSignalSide) Then shortDescStrList.Add(connSizeStr & " x " & connSizeSignalSide & " Conduit Conn.") Else shortDescStrList.Add(connSizeStr & " Conn.")
        ' Adds a multiplicity marker such as "(x2)" when a head has more than one signal-side
        ' connection; the count lookup returns 1 for every head as written.
        If GetHeadSignalSideConnectionCount(head) > 1 Then shortDescStrList.Add("(x" & GetHeadSignalSideConnectionCount(head) & ")")
        shortDesc = TextUtil.JoinFromListOfString(shortDescStrList, ", ")

        retVal = New CatalogOptionItem With {.Code = code,
                                             .CatalogSymbol = catSym,
                                             .Name = catName,
                                             .ShortName = shortName,
                                             .Description = catDesc,
                                             .ShortDescription = shortDesc,
                                             .Attributes = attributes}

        Return retVal
    End Function
    ''' <summary>
    ''' Linear search over every head, rebuilding each item at the given size and stopping at the
    ''' first whose Code matches. The size changes only the symbol and the texts, never the Code, so
    ''' the same head matches at any size.
    ''' </summary>
    Public Shared Function GetHeadCatalogOptionByCode(ByVal catalogOptionCode As String, ByVal headConnectionSize As Double) As CatalogOptionItem
        Dim retVal = New CatalogOptionItem

        For Each h As Heads In [Enum].GetValues(GetType(Heads))
            retVal = GetHeadCatalogOption(h, headConnectionSize)

            If retVal.Code = catalogOptionCode Then
                Exit For
            End If
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Written to the object graph only when True; on load, a missing key reads as False.
    ''' </summary>
    Public Property HeadBreakawayChain As Boolean
    ''' <summary>
    ''' The explicit list is checked first, so the eight head-and-transmitter heads are
    ''' HeadTransmitterCombo even though their names also start with "ExpProof". Otherwise the name
    ''' prefix decides: ExpProof_CastIron is ExplosionProof, while ScrewCover_316SS and None are
    ''' GeneralPurpose.
    ''' </summary>
    Public Shared Function GetHeadCategory(ByVal head As Heads) As HeadCategory
        Select Case head
            Case Heads.ExpProof_Aluminum_Indicating, Heads.ExpProof_316SS_Indicating,
                 Heads.ExpProof_Aluminum_Indicating_ABB, Heads.ExpProof_316SS_Indicating_ABB,
                 Heads.ExpProof_Rosemount_3144, Heads.ExpProof_Rosemount_3144_Indicating,
                 Heads.ExpProof_Rosemount_644, Heads.ExpProof_Rosemount_644_Indicating
                Return HeadCategory.HeadTransmitterCombo
        End Select

        Return If(head.ToString().StartsWith("ExpProof"), HeadCategory.ExplosionProof, HeadCategory.GeneralPurpose)
    End Function
    ''' <summary>
    ''' def is returned only for values outside the three categories.
    ''' </summary>
    Public Shared Function GetHeadCategoryString(ByVal headCategory As HeadCategory, ByVal def As String) As String

        Select Case headCategory
            Case HeadCategory.ExplosionProof
                Return "Explosion Proof"
            Case HeadCategory.GeneralPurpose
                Return "General Purpose"
            Case HeadCategory.HeadTransmitterCombo
                Return "Indicating Transmitter with Enclosure"
        End Select

        Return def
    End Function
    ''' <summary>
    ''' Fully qualified call to the two-argument overload with an empty default; it behaves like an
    ''' unqualified call.
    ''' </summary>
    Public Shared Function GetHeadCategoryStringByHead(ByVal head As Heads) As String
        Return LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetHeadCategoryStringByHead(head, String.Empty)
    End Function
    Public Shared Function GetHeadCategoryStringByHead(ByVal head As Heads, ByVal def As String) As String
        Return LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetHeadCategoryString(
            LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination.GetHeadCategory(head), def)
    End Function
    ''' <summary>
    ''' Explicit lists exist only for ScrewCap and HingedCover. Every other head, None included,
    ''' defaults to ScrewCapAndChain, so a new head gets that style unless it is added here.
    ''' </summary>
    Public Shared Function GetHeadStyle(ByVal head As Heads) As HeadStyles
        Select Case head
            Case Heads.ScrewCover_Plastic_White, Heads.ScrewCover_Plastic_Black,
                 Heads.ExpProof_CastIron,
                 Heads.ExpProof_Rosemount_3144, Heads.ExpProof_Rosemount_3144_Indicating,
                 Heads.ExpProof_Rosemount_644, Heads.ExpProof_Rosemount_644_Indicating
                Return HeadStyles.ScrewCap
            Case Heads.FlipTop_Aluminum, Heads.FlipTop_Aluminum_HighDome
                Return HeadStyles.HingedCover
        End Select

        Return HeadStyles.ScrewCapAndChain
    End Function
    ''' <summary>
    ''' The indicating suffix is appended in every branch, including the def fallback. Example:
    ''' ExpProof_Aluminum_Indicating is not in either style list, so it gives "Screw Cap &amp; Chain
    ''' w/Ind. Window".
    ''' </summary>
    Public Shared Function GetHeadStyleString(ByVal head As Heads, ByVal def As String) As String
        Dim suffix = String.Empty
        If GetHeadIsIndicating(head) Then suffix = " w/Ind. Window"

        Select Case GetHeadStyle(head)
            Case HeadStyles.HingedCover
                Return "Hinged Cover" & suffix
            Case HeadStyles.ScrewCap
                Return "Screw Cap" & suffix
            Case HeadStyles.ScrewCapAndChain
                Return "Screw Cap & Chain" & suffix
            Case Else
                Return def & suffix
        End Select
    End Function
    ''' <summary>
    ''' Every head is NPT, so GetHeadConnectionStyleString always returns "NPT" unless this lookup
    ''' changes.
    ''' </summary>
    Public Shared Function GetHeadConnectionStyle(ByVal head As Heads) As HeadConnectionStyles
        Return HeadConnectionStyles.NPT
    End Function
    Public Shared Function GetHeadConnectionStyleString(ByVal head As Heads, ByVal def As String) As String
        Select Case GetHeadConnectionStyle(head)
            Case HeadConnectionStyles.NPT
                Return "NPT"
        End Select

        Return def
    End Function
    Public Shared Function GetHeadIsExplosionProof(ByVal head As Heads) As Boolean
        Return head.ToString().StartsWith("ExpProof")
    End Function
    ''' <summary>
    ''' Substring test on the member name. The two head-and-transmitter heads without "Indicating"
    ''' in their names return False, although GetHeadCategory groups them with the indicating ones.
    ''' </summary>
    Public Shared Function GetHeadIsIndicating(ByVal head As Heads) As Boolean
        Return head.ToString().Contains("Indicating")
    End Function
    ''' <summary>
    ''' The same two molded heads get a 1/4-inch standard size and are the heads
    ''' GetHeadHasIntegratedTerminalBlock marks.
    ''' </summary>
    Public Shared Function GetHeadIsMiniature(ByVal head As Heads) As Boolean
        Select Case head
            Case Heads.MoldedPlastic_350, Heads.MoldedPlastic_800
                Return True
        End Select

        Return False
    End Function
    ''' <summary>
    ''' Zero or a negative value means "use the head's standard size". The getter resolves this on
    ''' every read, so changing Head later changes the size reported for a stored 0.
    ''' </summary>
    Private _headConnectionSize As Double
    Public Property HeadConnectionSize As Double
        Get
            ' Example: a stored 0 reads as 0.75 with ExpProof_CastIron, 0.25 with
            ' MoldedPlastic_800 and 0.5 with any other head.
            Return If(_headConnectionSize > 0, _headConnectionSize, GetStandardHeadConnectionSize(_head))
        End Get
        Set(value As Double)
            _headConnectionSize = value
        End Set
    End Property
    ''' <summary>
    ''' True whenever the resolved size equals the head's standard, which includes a stored 0 or
    ''' negative value.
    ''' </summary>
    Public ReadOnly Property HeadConnectionSizeIsStandard As Boolean
        Get
            Return Not (HeadConnectionSize <> GetStandardHeadConnectionSize(Head))
        End Get
    End Property
    ''' <summary>
    ''' Standard process-side size in inches: 0.25 for the two molded heads, 0.75 for
    ''' ExpProof_CastIron and 0.5 for everything else, None included. It is always positive, which
    ''' is why the HeadConnectionSize getter and GetHeadCatalogOption can fall back to it.
    ''' </summary>
    Public Shared Function GetStandardHeadConnectionSize(ByVal head As Heads) As Double
        Select Case head
            Case Heads.MoldedPlastic_350, Heads.MoldedPlastic_800
                Return 0.25 '1/4" NPT
        End Select

        If head = Heads.ExpProof_CastIron Then
            Return 0.75 '3/4" NPT
        End If

        Return 0.5 '1/2" NPT
    End Function
    ''' <summary>
    ''' The standard size is always positive, so this returns a dimension string and def is not
    ''' reached.
    ''' </summary>
    Public Shared Function GetStandardHeadConnectionSizeString(ByVal head As Heads, ByVal def As String) As String
        Dim connSize = GetStandardHeadConnectionSize(head)

        Return If(connSize > 0, EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, connSize), def)
    End Function
    ''' <summary>
    ''' Signal-side conduit size in inches: 0.5 for the listed heads, 0.25 for the molded heads and
    ''' 0.75 otherwise. It is positive for every head, so the string form below always formats a
    ''' size.
    ''' </summary>
    Public Shared Function GetHeadSignalSideConnectionSize(ByVal head As Heads) As Double
        Select Case head
            Case Heads.FlipTop_Aluminum, Heads.FlipTop_Aluminum_HighDome, Heads.ScrewCover_Plastic_Black, Heads.ExpProof_Aluminum_Indicating,
                 Heads.ExpProof_Rosemount_3144, Heads.ExpProof_Rosemount_3144_Indicating,
                 Heads.ExpProof_Rosemount_644, Heads.ExpProof_Rosemount_644_Indicating
                Return 0.5 '1/2" NPT
            Case Heads.MoldedPlastic_350, Heads.MoldedPlastic_800
                Return 0.25 '1/4" NPT
            Case Else
                Return 0.75 '3/4" NPT
        End Select
    End Function
    Public Shared Function GetHeadSignalSideConnectionSizeString(ByVal head As Heads, ByVal def As String) As String
        Dim connSize = GetHeadSignalSideConnectionSize(head)

        Return If(connSize > 0, EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, connSize), def)
    End Function
    Public Shared Function GetHeadSignalSideConnectionCount(ByVal head As Heads) As Integer
        Return 1
    End Function
    ''' <summary>
    ''' NEMA 4 for the five listed aluminum and cast-iron heads; every other head, including the
    ''' stainless, plastic and indicating heads and None, is NEMA 4X.
    ''' </summary>
    Public Shared Function GetHeadClassType(ByVal head As Heads) As HeadClassTypes
        Select Case head
            Case Heads.FlipTop_Aluminum, Heads.FlipTop_Aluminum_HighDome, Heads.ScrewCover_Aluminum,
                 Heads.ScrewCover_CastIron, Heads.ExpProof_CastIron
                Return HeadClassTypes.NEMA_4
        End Select

        Return HeadClassTypes.NEMA_4X
    End Function
    Public Shared Function GetHeadClassTypeString(ByVal head As Heads, ByVal def As String) As String
        Select Case GetHeadClassType(head)
            Case HeadClassTypes.NEMA_4
                Return "NEMA 4"
            Case HeadClassTypes.NEMA_4X
                Return "NEMA 4X"
        End Select

        Return def
    End Function
    ''' <summary>
    ''' True only for the eight listed explosion-proof heads. ExpProof_CastIron and the four heads
    ''' of the fixed indicating list return False.
    ''' </summary>
    Public Shared Function GetHeadGroundingTerminal(ByVal head As Heads) As Boolean
        Select Case head
            Case Heads.ExpProof_Aluminum, Heads.ExpProof_Aluminum_IEC,
                 Heads.ExpProof_316SS, Heads.ExpProof_316SS_ATEX,
                 Heads.ExpProof_Rosemount_3144, Heads.ExpProof_Rosemount_3144_Indicating,
                 Heads.ExpProof_Rosemount_644, Heads.ExpProof_Rosemount_644_Indicating
                Return True
        End Select

        Return False
    End Function
    ''' <summary>
    ''' Only the stainless, cast-iron and two plastic heads are listed; every other head falls back
    ''' to Aluminum. This lookup never yields NickelPlated, though GetHeadMaterialString has a label
    ''' for it.
    ''' </summary>
    Public Shared Function GetHeadMaterialType(ByVal head As Heads) As HeadMaterialTypes
        Select Case head
            Case Heads.ScrewCover_316SS, Heads.ExpProof_316SS, Heads.ExpProof_316SS_ATEX,
                 Heads.ExpProof_316SS_Indicating, Heads.ExpProof_316SS_Indicating_ABB
                Return HeadMaterialTypes.StainlessSteel
            Case Heads.ScrewCover_CastIron, Heads.ExpProof_CastIron
                Return HeadMaterialTypes.CastIron
            Case Heads.ScrewCover_Plastic_Black
                Return HeadMaterialTypes.Plastic_Black
            Case Heads.ScrewCover_Plastic_White
                Return HeadMaterialTypes.Plastic_White
        End Select

        Return HeadMaterialTypes.Aluminum
    End Function
    Public Shared Function GetHeadMaterialString(ByVal head As Heads, ByVal def As String) As String
        Select Case GetHeadMaterialType(head)
            Case HeadMaterialTypes.Aluminum
                Return "Aluminum"
            Case HeadMaterialTypes.Plastic_Black
                Return "Black Plastic (Polyamid)"
            Case HeadMaterialTypes.CastIron
                Return "Cast Iron"
            Case HeadMaterialTypes.StainlessSteel
                Return "Stainless Steel"
            Case HeadMaterialTypes.Plastic_White
                Return "White Plastic (Polypropylene)"
            Case HeadMaterialTypes.NickelPlated
                Return "Nickel Plated"
        End Select

        Return def
    End Function
    ''' <summary>
    ''' Only the molded heads qualify. GetTerminalBlocksList offers them nothing beyond the Standard
    ''' entry.
    ''' </summary>
    Public Shared Function GetHeadHasIntegratedTerminalBlock(ByVal head As Heads) As Boolean
        Select Case head
            Case Heads.MoldedPlastic_350, Heads.MoldedPlastic_800
                Return True
        End Select

        Return False
    End Function
    ''' <summary>
    ''' This and the next two properties are instance shortcuts to the static name-based tests,
    ''' reading the Head backing field _head.
    ''' </summary>
    Public ReadOnly Property HeadIsExplosionProof As Boolean
        Get
            Return ColdEndTermination.GetHeadIsExplosionProof(_head)
        End Get
    End Property
    Public ReadOnly Property HeadIsIndicating As Boolean
        Get
            Return ColdEndTermination.GetHeadIsIndicating(_head)
        End Get
    End Property
    Public ReadOnly Property HeadIsMiniature As Boolean
        Get
            Return ColdEndTermination.GetHeadIsMiniature(_head)
        End Get
    End Property
    ''' <summary>
    ''' Chooses the indicating counterpart by material alone: any stainless head maps to
    ''' ExpProof_316SS_Indicating, and every other material to ExpProof_Aluminum_Indicating.
    ''' </summary>
    Public Shared Function GetAssociatedIndicatingHead(ByVal referenceHead As Heads) As Heads
        If GetHeadMaterialType(referenceHead) = HeadMaterialTypes.StainlessSteel Then Return Heads.ExpProof_316SS_Indicating

        Return Heads.ExpProof_Aluminum_Indicating
    End Function
    ''' <summary>
    ''' Keeps preferHead when its material matches the reference head's. Example: reference
    ''' ExpProof_316SS_Indicating with preferHead ExpProof_316SS_ATEX returns the ATEX head.
    ''' Otherwise it falls back to the plain explosion-proof head of the reference material,
    ''' stainless or aluminum.
    ''' </summary>
    Public Shared Function GetAssociatedNonIndicatingHead(ByVal referenceHead As Heads, ByVal preferHead As Heads) As Heads
        If GetHeadMaterialType(preferHead) = GetHeadMaterialType(referenceHead) Then Return preferHead

        If GetHeadMaterialType(referenceHead) = HeadMaterialTypes.StainlessSteel Then Return Heads.ExpProof_316SS

        Return Heads.ExpProof_Aluminum
    End Function
    '- connectors
    Public Property ConnectorType As ConnectorTypes
    ''' <summary>
    ''' Both connector checks also require the Connector cold end type, so a ConnectorType left over
    ''' from an earlier selection reads as False. The non-short-circuit And/Or operators only read
    ''' fields here, so evaluation order has no effect.
    ''' </summary>
    Public ReadOnly Property ConnectorHasPlug As Boolean
        Get
            Return (_coldEndType = ColdEndTypes.Connector And (_connectorType = ConnectorTypes.Plug Or _connectorType = ConnectorTypes.PlugAndJack))
        End Get
    End Property
    Public ReadOnly Property ConnectorHasJack As Boolean
        Get
            Return (_coldEndType = ColdEndTypes.Connector And (_connectorType = ConnectorTypes.Jack Or _connectorType = ConnectorTypes.PlugAndJack))
        End Get
    End Property
    Public Shared Function GetConnectorTypeString(ByVal connectorType As ConnectorTypes) As String
        Return TextUtil.GetParsedOnTitleCase(connectorType.ToString())
    End Function
    '- plugs & jacks (note: only one of these can be specified, of course)
    Public Property PlugJackType As PlugJackTypes
    ''' <summary>
    ''' This and the next two properties are instance wrappers over the static plug/jack trait
    ''' tests, reading the backing field _plugJackType.
    ''' </summary>
    Public ReadOnly Property PlugJackTypeIsQuickConnector As Boolean
        Get
            Return GetPlugJackTypeIsQuickConnector(_plugJackType)
        End Get
    End Property
    Public ReadOnly Property PlugJackTypeIsMiniature As Boolean
        Get
            Return GetPlugJackTypeIsMiniatureConnector(_plugJackType)
        End Get
    End Property
    Public ReadOnly Property PlugJackTypeIsHighTemp As Boolean
        Get
            Return GetPlugJackTypeIsHighTempConnector(_plugJackType)
        End Get
    End Property
    ''' <summary>
    ''' Display labels for plug and jack types; a value outside the enum returns "Unknown". These
    ''' labels are also the base of the plug and jack catalog item names.
    ''' </summary>
    Public Shared Function GetPlugJackTypeString(ByVal pjType As PlugJackTypes) As String
        Select Case pjType
            Case PlugJackTypes.Standard
                Return "Standard"
            Case PlugJackTypes.StandardHT
                Return "Standard high temp (< 800F)"
            Case PlugJackTypes.Miniature
                Return "Miniature"
            Case PlugJackTypes.MiniatureHT
                Return "Miniature high temp (< 800F)"
            Case PlugJackTypes.Microphone
                Return "Microphone style"
            Case PlugJackTypes.HeavyDuty
                Return "Solid pin, heavy duty"
            Case PlugJackTypes.JabIn
                Return "Jab in"
            Case PlugJackTypes.UltraHT_Glazed
                Return "Ultra high temp, glazed (< 1200F)"
            Case PlugJackTypes.UltraHT_Unglazed
                Return "Ultra high temp, unglazed (< 1200F)"
            Case PlugJackTypes.LowNoise
                Return "Low noise"
            Case PlugJackTypes.DIN_IEC
                Return "DIN-IEC microphone"
            Case PlugJackTypes.Molded_Hermetic
                Return "Molded/hermetic"
            Case PlugJackTypes.M12Connector
                Return "M12"
        End Select

        Return "Unknown"
    End Function
    ''' <summary>
    ''' Filters plug/jack types in enum order in two stages. First, every flag set in flags must be
    ''' satisfied; then sensor-specific exclusions apply. Example: Miniature Or HighTemp leaves only
    ''' MiniatureHT. QuickConnector alone leaves Microphone, DIN_IEC, Molded_Hermetic and
    ''' M12Connector, and for a beaded thermocouple Molded_Hermetic is then removed.
    ''' </summary>
    Public Shared Function GetPlugJackTypesList(ByVal sensorType As ISensor.SensorTypes, ByVal flags As PlugJackTypeFlags) As List(Of GenericObject)
        Dim sourceList As New List(Of PlugJackTypes)

        For Each pj As PlugJackTypes In [Enum].GetValues(GetType(PlugJackTypes))
            Dim addToList = True

            ' With NotMiniatureHighTemp set, a type passes when it is miniature or high temp:
            ' StandardHT, Miniature and MiniatureHT.
            If (flags.HasFlag(PlugJackTypeFlags.HighTemp) And Not GetPlugJackTypeIsHighTempConnector(pj)) Or
             (flags.HasFlag(PlugJackTypeFlags.Miniature) And Not GetPlugJackTypeIsMiniatureConnector(pj)) Or
             (flags.HasFlag(PlugJackTypeFlags.QuickConnector) And Not GetPlugJackTypeIsQuickConnector(pj)) Or
             (flags.HasFlag(PlugJackTypeFlags.NotMiniatureHighTemp) And Not (GetPlugJackTypeIsMiniatureConnector(pj) Or GetPlugJackTypeIsHighTempConnector(pj))) Or
             (flags.HasFlag(PlugJackTypeFlags.Prongs) And Not GetPlugJackTypeHasProngs(pj)) Or
             (flags.HasFlag(PlugJackTypeFlags.Waterproof) And Not GetPlugJackTypeIsWaterproof(pj)) Then

                addToList = False
            End If

            If addToList Then
                ' Only RTD and BeadedThermocouple add exclusions; other sensor types keep whatever
                ' passed the flags.
                Select Case sensorType
                    Case ISensor.SensorTypes.RTD
                        ' RTD drops JabIn, both UltraHT types and LowNoise.
                        If pj = PlugJackTypes.JabIn OrElse pj = PlugJackTypes.UltraHT_Glazed OrElse pj = PlugJackTypes.UltraHT_Unglazed OrElse pj = PlugJackTypes.LowNoise Then
                            addToList = False
                        End If
                    Case ISensor.SensorTypes.BeadedThermocouple
                        ' Beaded thermocouples drop both miniature types and Molded_Hermetic.
                        If GetPlugJackTypeIsMiniatureConnector(pj) Then
                            addToList = False
                        ElseIf pj = PlugJackTypes.Molded_Hermetic Then
                            addToList = False
                        End If
                End Select

                If addToList Then sourceList.Add(pj)
            End If
        Next

        Return GetPlugJackTypesList(sourceList)
    End Function
    ''' <summary>
    ''' Maps types to picker entries in the given order. Id is the member name and Name is the
    ''' GetPlugJackTypeString label.
    ''' </summary>
    Public Shared Function GetPlugJackTypesList(ByVal sourceList As List(Of PlugJackTypes)) As List(Of GenericObject)

        Dim retVal As New List(Of GenericObject)

        For Each pj As PlugJackTypes In sourceList
            retVal.Add(New GenericObject With {.Id = pj.ToString, .Name = GetPlugJackTypeString(pj)})
        Next

        Return retVal
    End Function
    Public ReadOnly Property PlugJackTypeOrder As PlugJackOrder
        Get
            Return GetPlugJackTypeOrder(_plugJackType)
        End Get
    End Property
    ''' <summary>
    ''' Molded_Hermetic is the only type ordered jack first; every other value, unknown ones
    ''' included, is plug first.
    ''' </summary>
    Public Shared Function GetPlugJackTypeOrder(ByVal pjType As PlugJackTypes) As PlugJackOrder
        Select Case pjType
            Case PlugJackTypes.Molded_Hermetic
                Return PlugJackOrder.JackFirst
        End Select

        Return PlugJackOrder.PlugFirst
    End Function
    ''' <summary>
    ''' These four are also the types GetJackCatalogOption tags with an IsQuickConnector attribute.
    ''' </summary>
    Public Shared Function GetPlugJackTypeIsQuickConnector(ByVal pjType As PlugJackTypes) As Boolean
        Select Case pjType
            Case PlugJackTypes.Microphone, PlugJackTypes.DIN_IEC, PlugJackTypes.Molded_Hermetic,
                 PlugJackTypes.M12Connector
                Return True
        End Select
        Return False
    End Function
    Public Shared Function GetPlugJackTypeIsMiniatureConnector(ByVal pjType As PlugJackTypes) As Boolean
        Select Case pjType
            Case PlugJackTypes.Miniature, PlugJackTypes.MiniatureHT
                Return True
        End Select
        Return False
    End Function
    Public Shared Function GetPlugJackTypeIsHighTempConnector(ByVal pjType As PlugJackTypes) As Boolean
        Select Case pjType
            Case PlugJackTypes.StandardHT, PlugJackTypes.MiniatureHT
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Covers the standard and miniature families, high-temp variants included, so the Prongs
    ''' filter keeps exactly these four.
    ''' </summary>
    Public Shared Function GetPlugJackTypeHasProngs(ByVal pjType As PlugJackTypes) As Boolean
        Select Case pjType
            Case PlugJackTypes.Standard, PlugJackTypes.StandardHT,
                 PlugJackTypes.Miniature, PlugJackTypes.MiniatureHT
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' M12Connector is the only type that passes the Waterproof filter.
    ''' </summary>
    Public Shared Function GetPlugJackTypeIsWaterproof(ByVal pjType As PlugJackTypes) As Boolean
        Select Case pjType
            Case PlugJackTypes.M12Connector
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' SortIndex is the raw enum value (e.g. DIN_IEC gives 70), and Name is the label plus " plug".
    ''' The quick-connector types share their Code with the matching jack (6DA, 6DB, 6DC, 6DY) and
    ''' differ only in CatalogSymbol, so Code alone cannot tell a plug from a jack.
    ''' </summary>
    Public Shared Function GetPlugCatalogOption(ByVal pjType As PlugJackTypes) As CatalogOptionItem
        Dim retVal As CatalogOptionItem

        retVal = New CatalogOptionItem
        retVal.SortIndex = CInt(pjType)
        retVal.GroupName = "Plugs"
        retVal.Name = GetPlugJackTypeString(pjType) & " plug"

        With retVal
            Select Case pjType
                Case PlugJackTypes.Standard
                    .CatalogSymbol = "C"
                    .Code = "6A1C"
                Case PlugJackTypes.StandardHT
                    .CatalogSymbol = "F"
                    .Code = "6A2C"
                Case PlugJackTypes.Miniature
                    .CatalogSymbol = "B"
                    .Code = "6A1B"
                Case PlugJackTypes.MiniatureHT
                    .CatalogSymbol = "BH"
                    .Code = "6A2B"
                Case PlugJackTypes.Microphone
                    .CatalogSymbol = "WM"
                    .Code = "6DA"
                Case PlugJackTypes.HeavyDuty
                    .CatalogSymbol = "WA"
                    .Code = "6A3C"
                Case PlugJackTypes.JabIn
                    .CatalogSymbol = "WC"
                    .Code = "6A4C"
                Case PlugJackTypes.UltraHT_Glazed
                    .CatalogSymbol = "WE"
                    .Code = "6A5C"
                Case PlugJackTypes.UltraHT_Unglazed
                    .CatalogSymbol = "WH"
                    .Code = "6A7C"
                Case PlugJackTypes.LowNoise
                    .CatalogSymbol = "WJ"
                    .Code = "6A6C"
                Case PlugJackTypes.DIN_IEC
                    .CatalogSymbol = "WL"
                    .Code = "6DB"
                Case PlugJackTypes.Molded_Hermetic
                    .CatalogSymbol = "V"
                    .Code = "6DC"
                Case PlugJackTypes.M12Connector
                    .CatalogSymbol = "Y"
                    .Code = "6DY"
            End Select
        End With

        Return retVal
    End Function
    ''' <summary>
    ''' Mirrors GetPlugCatalogOption with the "Jacks" group, the " jack" suffix and the same
    ''' SortIndex. Only here are the four quick-connector types marked, by writing IsQuickConnector
    ''' = True into the item's Attributes dictionary.
    ''' </summary>
    Public Shared Function GetJackCatalogOption(ByVal pjType As PlugJackTypes) As CatalogOptionItem
        Dim retVal As CatalogOptionItem

        retVal = New CatalogOptionItem
        retVal.SortIndex = CInt(pjType)
        retVal.GroupName = "Jacks"
        retVal.Name = GetPlugJackTypeString(pjType) & " jack"

        With retVal
            Select Case pjType
                Case PlugJackTypes.Standard
                    .CatalogSymbol = "E"
                    .Code = "6A1E"
                Case PlugJackTypes.StandardHT
                    .CatalogSymbol = "G"
                    .Code = "6A2E"
                Case PlugJackTypes.Miniature
                    .CatalogSymbol = "D"
                    .Code = "6A1D"
                Case PlugJackTypes.MiniatureHT
                    .CatalogSymbol = "DH"
                    .Code = "6A2D"
                Case PlugJackTypes.Microphone
                    .CatalogSymbol = "WF"
                    .Code = "6DA"
                    .Attributes("IsQuickConnector") = True
                Case PlugJackTypes.HeavyDuty
                    .CatalogSymbol = "WB"
                    .Code = "6A3E"
                Case PlugJackTypes.JabIn
                    .CatalogSymbol = "WD"
                    .Code = "6A4E"
                Case PlugJackTypes.UltraHT_Glazed
                    .CatalogSymbol = "WG"
                    .Code = "6A5E"
                Case PlugJackTypes.UltraHT_Unglazed
                    .CatalogSymbol = "WI"
                    .Code = "6A7E"
                Case PlugJackTypes.LowNoise
                    .CatalogSymbol = "WK"
                    .Code = "6A6E"
                Case PlugJackTypes.DIN_IEC
                    .CatalogSymbol = "WN"
                    .Code = "6DB"
                    .Attributes("IsQuickConnector") = True
                Case PlugJackTypes.Molded_Hermetic
                    .CatalogSymbol = "VF"
                    .Code = "6DC"
                    .Attributes("IsQuickConnector") = True
                Case PlugJackTypes.M12Connector
                    .CatalogSymbol = "YF"
                    .Code = "6DY"
                    .Attributes("IsQuickConnector") = True
            End Select
        End With

        Return retVal
    End Function
    '- open terminal block
    Private _terminalBlock As TerminalBlocks
    ''' <summary>
    ''' A stored Standard is replaced on read by the head's default from GetStandardTerminalBlock,
    ''' so the getter never returns Standard. Example: stored Standard with
    ''' FlipTop_Aluminum_HighDome reads Ceramic_BrassTerminals_Bayonet. The setter stores the raw
    ''' value.
    ''' </summary>
    Public Property TerminalBlock As TerminalBlocks
        Set(value As TerminalBlocks)
            _terminalBlock = value
        End Set
        Get
            Return If(_terminalBlock = TerminalBlocks.Standard, GetStandardTerminalBlock(_head), _terminalBlock)
        End Get
    End Property
    ''' <summary>
    ''' Offers the terminal blocks that fit a head and sensor type. Standard (0) bypasses every
    ''' filter and is always listed first. Metal screw-cover heads lose the pluggable block. The
    ''' black plastic head keeps only Ceramic_BrassTerminals and the solder-tab block. Molded and
    ''' head-and-transmitter heads keep none beyond Standard. Beaded thermocouples also lose the
    ''' bayonet block.
    ''' </summary>
    Public Shared Function GetTerminalBlocksList(ByVal head As Heads, ByVal sensorType As ISensor.SensorTypes) As List(Of GenericObject)
        Dim retVal As New List(Of GenericObject)
        Dim catOptItem As CatalogOptionItem, genObject As GenericObject

        For Each t As TerminalBlocks In [Enum].GetValues(GetType(TerminalBlocks))
            Dim addToList = True

            If CInt(t) <> 0 Then
                Select Case head
                    Case Heads.ScrewCover_Aluminum, Heads.ScrewCover_CastIron, Heads.ScrewCover_316SS
                        If t = TerminalBlocks.Polyimide_PlatedTerminals_Pluggable Then
                            addToList = False
                        End If
                    Case Heads.ScrewCover_Plastic_Black
                        If t = TerminalBlocks.Ceramic_BrassTerminals_Bayonet OrElse t = TerminalBlocks.Ceramic_BrassTerminals_Stepped OrElse
                         t = TerminalBlocks.Bakelite_PlatedTerminals OrElse t = TerminalBlocks.Polyimide_PlatedTerminals_Pluggable Then
                            addToList = False
                        End If
                    Case Heads.MoldedPlastic_350, Heads.MoldedPlastic_800
                        addToList = False
                    Case Heads.ExpProof_Aluminum_Indicating, Heads.ExpProof_316SS_Indicating,
                         Heads.ExpProof_Aluminum_Indicating_ABB, Heads.ExpProof_316SS_Indicating_ABB,
                         Heads.ExpProof_Rosemount_3144, Heads.ExpProof_Rosemount_3144_Indicating,
                         Heads.ExpProof_Rosemount_644, Heads.ExpProof_Rosemount_644_Indicating
                        addToList = False
                End Select

                If sensorType = ISensor.SensorTypes.BeadedThermocouple Then
                    If t = TerminalBlocks.Ceramic_BrassTerminals_Bayonet Then
                        addToList = False
                    End If
                End If
            End If

            If addToList Then
                catOptItem = GetTerminalBlockCatalogOption(t)

                ' Id is the integer value here, unlike GetHeadsList, which uses member names.
                genObject = New GenericObject() With {.Id = CInt(t),
                                                      .Name = catOptItem.Name,
                                                      .Description = catOptItem.Description}

                genObject.CustomAttributes("CatalogOptionItem_Category") = "TerminalBlocks"
                genObject.CustomAttributes("CatalogOptionItem_Code") = catOptItem.Code

                retVal.Add(genObject)
            End If
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' SortIndex is 100000 plus the value, e.g. Bakelite_PlatedTerminals gives 102000. Unlisted
    ''' values, Standard included, keep the default name "&lt;member&gt; TerminalBlock" and get no
    ''' code or symbol.
    ''' </summary>
    Public Shared Function GetTerminalBlockCatalogOption(ByVal terminalBlock As TerminalBlocks) As CatalogOptionItem
        Dim retVal As CatalogOptionItem

        retVal = New CatalogOptionItem
        retVal.SortIndex = 100000 + terminalBlock
        retVal.GroupName = "TerminalBlocks"
        retVal.Name = terminalBlock.ToString() & " TerminalBlock"

        With retVal
            Select Case terminalBlock
                Case TerminalBlocks.Ceramic_BrassTerminals
                    .CatalogSymbol = "O"
                    .Code = "6B"
                    .Name = "Ceramic, brass terminals (6B)"
                    ' Doubled quotes inside the literal produce single inch marks in the text.
                    .Description = "Ceramic block with brass terminal plates. For use with maximum 16 AWG wire. Temperature rating of 200 °C. Dimensions: Diameter = 1.62"", Depth = 0.6"". (6B)"
                Case TerminalBlocks.Ceramic_BrassTerminals_Bayonet
                    .CatalogSymbol = "OB"
                    .Code = "OB"
                    .Name = "Ceramic, bayonet, brass terminals (OB)"
                    .Description = "(OB)"
                Case TerminalBlocks.Ceramic_BrassTerminals_Stepped
                    .CatalogSymbol = "OG"
                    .Code = "6G"
                    .Name = "Ceramic, stepped brass terminals (OG)"
                    .Description = "Ceramic block with brass terminals. For use with 8 to 14 AWG wire. Temperature rating of 200 °C. Dimensions: Width = 2""" + ",  Depth = 1.544""" + ", Height = .790"" (2-terminal); 1.146"" (4-terminal). (OG)"
                Case TerminalBlocks.Ceramic_PlatedTerminals_SolderTab
                    .CatalogSymbol = "OS"
                    .Code = "6C"
                    .Name = "Ceramic, solder tab w/ plated terminals (OS)"
                    .Description = "Ceramic block with 304 SS terminal posts. The terminal posts provide easy access to wires. For use with maximum 18 AWG wires. Temperature rating of 200 °C. Dimensions: Diameter = 1.662"", Depth = 0.995"". (OS)"
                Case TerminalBlocks.Bakelite_PlatedTerminals
                    .CatalogSymbol = "OA"
                    .Code = "6BB"
                    .Name = "Bakelite, plated terminals (OA)"
                    .Description = "Bakelite terminal block with nickel plated brass terminal posts. For use with maximum 20 AWG wires. Temperature rating of 130 °C. Dimensions: Diameter = 1.96"", Depth = 0.905"". (OA)"
                Case TerminalBlocks.Polyimide_PlatedTerminals_Pluggable
                    .CatalogSymbol = "OP"
                    .Code = "6PT"
                    .Name = "Pluggable, polyimide, plated terminals (OP)"
                    .Description = "Unpluggable terminal blocks for easy calibration and removal of sensors. Terminal block is made of 6.6 Polyimide material, with corrosion proof screw clamp parts. For use with 18 AWG to 24 AWG wires. Temperature rating of 100 °C. (OP)"
            End Select
        End With

        Return retVal
    End Function
    ''' <summary>
    ''' Linear search by Code over the TerminalBlocks values, stopping at the first match.
    ''' </summary>
    Public Shared Function GetTerminalBlockCatalogOptionByCode(ByVal catalogOptionCode As String) As CatalogOptionItem
        Dim retVal = New CatalogOptionItem

        For Each h As Heads In [Enum].GetValues(GetType(TerminalBlocks))
            retVal = GetTerminalBlockCatalogOption(h)

            If retVal.Code = catalogOptionCode Then
                Exit For
            End If
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' Terminal blocks apply to heads and open terminal blocks only; for every other cold end type,
    ''' TerminalBlockIsStandard reports True.
    ''' </summary>
    Public ReadOnly Property EnableTerminalBlock() As Boolean
        Get
            Return If(_coldEndType = ColdEndTypes.Head Or _coldEndType = ColdEndTypes.OpenTerminalBlock, True, False)
        End Get
    End Property
    Public ReadOnly Property TerminalBlockIsStandard() As Boolean
        Get
            ' True when terminal blocks do not apply or when the resolved block equals the head's
            ' default, so a stored Standard counts as standard. Description and GetCatalogOption
            ' list a terminal block only when this is False.
            Return Not (EnableTerminalBlock() And TerminalBlock <> GetStandardTerminalBlock(_head))
        End Get
    End Property
    ''' <summary>
    ''' Head-specific defaults: the bayonet ceramic block for the high-dome flip top, the plain
    ''' brass ceramic block for the black plastic head, and the stepped ceramic block for every
    ''' other head, None included. It never returns Standard, which is what the TerminalBlock getter
    ''' relies on.
    ''' </summary>
    Public Shared Function GetStandardTerminalBlock(ByVal head As Heads) As TerminalBlocks
        Select Case head
            Case Heads.FlipTop_Aluminum_HighDome
                Return TerminalBlocks.Ceramic_BrassTerminals_Bayonet
            Case Heads.ScrewCover_Plastic_Black
                Return TerminalBlocks.Ceramic_BrassTerminals
        End Select

        Return TerminalBlocks.Ceramic_BrassTerminals_Stepped
    End Function
    '/// it's a head or transmitter
    Private _transmitterProperties As TransmitterProperties
    ''' <summary>
    ''' Transmitter settings used by the Head and OpenTransmitter cases. The constructor creates the
    ''' instance, so a new object never has Nothing here.
    ''' </summary>
    Public Property Transmitter As TransmitterProperties
        Get
            Return _transmitterProperties
        End Get
        Set(value As TransmitterProperties)
            _transmitterProperties = value
        End Set
    End Property
    ''' <summary>
    ''' Depends only on the transmitter's brand: any brand other than none counts as included,
    ''' whatever the cold end type.
    ''' </summary>
    Public ReadOnly Property IncludeTransmitter As Boolean
        Get
            Return Not _transmitterProperties.BrandIsNone
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Human-readable summary joined with "; ". It holds one entry for the cold end selection,
    ''' optionally a non-standard terminal block for heads, then the transmitter text when a
    ''' transmitter is included. For OpenTransmitter, the transmitter text is added in its branch,
    ''' and the later check is skipped so it does not appear twice.
    ''' </summary>
    Default Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
        Get
            With Me
                Dim strAry As New List(Of String), strJoined As String = ""

                If .IsBareEnds Then

                    If .HasLug Then
                        strAry.Add(GetLugTypeString(.LugType) & " Lug")
                    Else
                        strAry.Add("Bare Ends")
                    End If
                ElseIf .IsHead Then
                    ' Uses the head item's assembled ShortDescription at the resolved connection
                    ' size.
                    strAry.Add(GetHeadCatalogOption(.Head, .HeadConnectionSize).ShortDescription)

                    If TerminalBlockIsStandard = False Then
                        strAry.Add(GetTerminalBlockCatalogOption(.TerminalBlock).ShortDescription)
                    End If
                ElseIf .IsConnector Then
                    ' Example: PlugJackType Miniature with ConnectorType Jack gives "Miniature", a
                    ' space, then the TextUtil rendering of the name Jack.
                    strAry.Add(GetPlugJackTypeString(.PlugJackType) & " " & GetConnectorTypeString(.ConnectorType))
                ElseIf .IsOpenTerminalBlock Then
                    strAry.Add(GetTerminalBlockCatalogOption(.TerminalBlock).ShortDescription)
                ElseIf .IsOpenTransmitter Then
                    ' Transmitter(displaySettings) calls the transmitter's default indexed
                    ' property with the same display settings.
                    strAry.Add(.Transmitter(displaySettings))
                End If

                ' Adds the transmitter text for every type except OpenTransmitter when a brand is
                ' set, bare ends and connectors included.
                If .IsOpenTransmitter = False And .IncludeTransmitter Then
                    strAry.Add(.Transmitter(displaySettings))
                End If

                strJoined = TextUtil.JoinFromListOfString(strAry, "; ")

                Return strJoined

            End With
        End Get
    End Property

    ''' <summary>
    ''' Builds the catalog option for an instance: one or more items per cold end type, plus comment
    ''' strings. Comments are collected for items whose catalog symbol is "X" and for transmitters
    ''' of the brand that the direct item path does not cover. Connectors may add both plug and jack
    ''' items; heads may add a terminal block or a transmitter item. When more than one comment
    ''' accumulates, all items are replaced by a single "X" item.
    ''' </summary>
    Public Shared Function GetCatalogOption(ByVal optionId As String, ByVal cet As ColdEndTermination) As CatalogOption
        Dim retVal As New CatalogOption(optionId)
        Dim commentsAry As New List(Of String), index As Integer = 0
        Dim catOptItem As CatalogOptionItem = Nothing
        ' t is read once and used only in the Head and OpenTransmitter branches.
        Dim t = cet.Transmitter

        If cet.IsBareEnds Then
            If cet.HasLug Then
                catOptItem = GetLugCatalogOption(cet.LugType)
                retVal.Items.Add(catOptItem)

                If catOptItem.CatalogSymbol = "X" Then commentsAry.Add(catOptItem.Description)
            Else
                retVal.Items.Add(GetBareEndsCatalogOption())
            End If
        ElseIf cet.IsHead Then
            Dim headCat = GetHeadCategory(cet.Head)

            catOptItem = GetHeadCatalogOption(cet.Head, cet.HeadConnectionSize)

            ' Size-variant and head-and-transmitter heads carry symbol "X". Their ShortName
            ' becomes a comment and also replaces the item's Description, and ShortName is reset
            ' to "Head". Example: ScrewCover_316SS at 0.75 adds the comment 3/4" x 3/4" (6SS34).
            If catOptItem.CatalogSymbol = "X" Then
                commentsAry.Add(catOptItem.ShortName)
                catOptItem.Description = catOptItem.ShortName
                catOptItem.ShortName = "Head"
            End If

            ' A factory-spanned indicating transmitter that passes the brand check adds its span,
            ' with the degree symbol stripped, as a detail on the head item itself.
            If cet.IncludeTransmitter And t.BrandIsLANDAVEL And t.IsIndicating And t.SpanAtFactory Then
                catOptItem.Details.Add(TextUtil.Strip(TransmitterProperties.GetSpanString(t), TextUtil.SYMBOL_DEGREES))
            End If

            retVal.Items.Add(catOptItem)

            ' Without a transmitter, a non-standard terminal block gets its own item; with a
            ' transmitter, no terminal block is listed.
            If cet.IncludeTransmitter = False Then
                If Not cet.TerminalBlockIsStandard Then
                    Dim terminalBlockCatOptItem = GetTerminalBlockCatalogOption(cet.TerminalBlock)

                    If terminalBlockCatOptItem.CatalogSymbol = "X" Then commentsAry.Add("TerminalBlock=" & terminalBlockCatOptItem.CatalogSymbol)
                    retVal.Items.Add(terminalBlockCatOptItem)
                End If
            Else
                Dim c = t.GetCatalogOptionItem()

                ' For the checked brand, a head-and-transmitter head already represents the
                ' transmitter, so c is added only for other head categories, with the factory span
                ' as a detail. For any other brand, c is always added and also yields a comment:
                ' its description on other heads, or the span on a combo head spanned at the
                ' factory.
                If t.BrandIsLANDAVEL Then
                    If headCat <> HeadCategory.HeadTransmitterCombo Then
                        If t.SpanAtFactory Then
                            c.Details.Add(TextUtil.Strip(TransmitterProperties.GetSpanString(t), TextUtil.SYMBOL_DEGREES))
                        End If

                        retVal.Items.Add(c)
                    End If
                Else
                    If headCat <> HeadCategory.HeadTransmitterCombo Then
                        commentsAry.Add(TextUtil.Strip(c.Description, TextUtil.SYMBOL_DEGREES))
                    ElseIf t.SpanAtFactory Then
                        commentsAry.Add("Span: " & TextUtil.Strip(TransmitterProperties.GetSpanString(t), TextUtil.SYMBOL_DEGREES))
                    End If

                    retVal.Items.Add(c)
                End If
            End If

        ElseIf cet.IsConnector Then
            ' PlugAndJack passes both tests, adding the plug item before the jack item.
            If cet.ConnectorType = ConnectorTypes.Plug Or cet.ConnectorType = ConnectorTypes.PlugAndJack Then
                catOptItem = GetPlugCatalogOption(cet.PlugJackType)
                retVal.Items.Add(catOptItem)

                If catOptItem.CatalogSymbol = "X" Then commentsAry.Add(catOptItem.Description)
            End If

            If cet.ConnectorType = ConnectorTypes.Jack Or cet.ConnectorType = ConnectorTypes.PlugAndJack Then
                catOptItem = GetJackCatalogOption(cet.PlugJackType)
                retVal.Items.Add(catOptItem)

                If catOptItem.CatalogSymbol = "X" Then commentsAry.Add(catOptItem.Description)
            End If
        ElseIf cet.IsOpenTerminalBlock Then
            catOptItem = GetTerminalBlockCatalogOption(cet.TerminalBlock)
            retVal.Items.Add(catOptItem)

            If catOptItem.CatalogSymbol = "X" Then commentsAry.Add(catOptItem.Description)
        ElseIf cet.IsOpenTransmitter Then
            catOptItem = t.GetCatalogOptionItem()
            retVal.Items.Add(catOptItem)

            If catOptItem.CatalogSymbol = "X" Then commentsAry.Add(catOptItem.Description)
        End If

        ' comments
        If commentsAry.Count > 1 Then
            ' Reached only with two or more comments; a single comment is dropped and the items
            ' stay as built. Example: a 3/4-inch general-purpose head with another brand's
            ' transmitter collects two comments and collapses to one "X" item listing them as
            ' Details.
            retVal.Items.Clear()
            catOptItem = New CatalogOptionItem With {.CatalogSymbol = "X",
                                                     .Details = commentsAry}
            retVal.Items.Add(catOptItem)
        End If

        Return retVal
    End Function
    ''' <summary>
    ''' Creates the transmitter so IncludeTransmitter, Description and FillFromObjectGraph can use
    ''' it without a null check.
    ''' </summary>
    Public Sub New()
        _transmitterProperties = New TransmitterProperties
    End Sub
    '/// serialization
#Region "serialization"
    ''' <summary>
    ''' The parameterless form uses an empty key prefix.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ObjectGraph As JObject
        Get
            Return Me.ObjectGraph(String.Empty)
        End Get
    End Property
    ''' <summary>
    ''' Starts from the base graph, drops the base identity and display keys, and writes only the
    ''' fields that matter for the current cold end type, with every enum stored by member name.
    ''' Every key is prefixed with keyPrefix, and FillFromObjectGraph must be given the same prefix
    ''' to read it back.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
        Get
            Dim jObj = MyBase.ObjectGraph(keyPrefix)

            jObj.Remove(keyPrefix & "Id")
            jObj.Remove(keyPrefix & "TypeClass")
            jObj.Remove(keyPrefix & "Name")
            jObj.Remove(keyPrefix & "UserId")
            jObj.Remove(keyPrefix & "DisplaySettings")

            ' ColdEndTermination properties
            jObj(keyPrefix & "ColdEndType") = ColdEndType.ToString()

            Select Case ColdEndType()
                Case ColdEndTypes.BareEnds
                    ' The lug key is written only when a lug is set; loading a graph without it
                    ' yields None.
                    If HasLug Then
                        jObj(keyPrefix & "LugType") = LugType.ToString()
                    End If
                Case ColdEndTypes.Head
                    jObj(keyPrefix & "Head") = Head.ToString()

                    If IsHead Then
                        ' Writes the resolved size, so a stored 0 is saved as the head's standard
                        ' size (e.g. 0.5) and reloads as an explicit value.
                        jObj(keyPrefix & "HeadConnectionSize") = HeadConnectionSize()
                        If HeadBreakawayChain Then jObj(keyPrefix & "HeadBreakawayChain") = HeadBreakawayChain()

                        ' Transmitter and terminal block are mutually exclusive here. The nested
                        ' transmitter graph goes under a key named after its runtime type;
                        ' otherwise the resolved terminal block name is written.
                        If IncludeTransmitter Then
                            jObj(keyPrefix & Transmitter.GetType().Name) = Transmitter.ObjectGraph(keyPrefix)
                        Else
                            jObj(keyPrefix & "TerminalBlock") = TerminalBlock.ToString()
                        End If
                    End If
                Case ColdEndTypes.Connector
                    jObj(keyPrefix & "ConnectorType") = ConnectorType.ToString()
                    jObj(keyPrefix & "PlugJackType") = PlugJackType.ToString()
                Case ColdEndTypes.OpenTerminalBlock
                    jObj(keyPrefix & "TerminalBlock") = TerminalBlock.ToString()
                Case ColdEndTypes.OpenTransmitter
                    jObj(keyPrefix & Transmitter.GetType().Name) = Transmitter.ObjectGraph(keyPrefix)
            End Select

            Return jObj
        End Get
    End Property
    Public Overrides Sub FillFromObjectGraph(jObj As JObject)
        FillFromObjectGraph(jObj, String.Empty)
    End Sub
    ''' <summary>
    ''' Reads every field whatever the ColdEndType, falling back to defaults for keys ObjectGraph
    ''' left out. Head must be set before HeadConnectionSize and TerminalBlock because their
    ''' fallbacks are that head's standard values; reordering would base them on the previous head.
    ''' </summary>
    Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
        MyBase.FillFromObjectGraph(jObj, keyPrefix)

        ' ColdEndTermination properties
        ColdEndType = Helper.ParseEnum(GetType(ColdEndTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ColdEndType"), ColdEndTypes.BareEnds)
        LugType = Helper.ParseEnum(GetType(LugTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "LugType"), LugTypes.None)
        Head = Helper.ParseEnum(GetType(Heads), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Head"), Heads.None)
        HeadBreakawayChain = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "HeadBreakawayChain", False))
        ' A missing size defaults to the head's standard, e.g. 0.75 for ExpProof_CastIron; a
        ' present value is stored as is.
        HeadConnectionSize = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "HeadConnectionSize", GetStandardHeadConnectionSize(Head)))
        ' A missing terminal block is stored as the head's default rather than Standard, so the
        ' getter returns that block directly even if Head changes later.
        TerminalBlock = Helper.ParseEnum(GetType(TerminalBlocks), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TerminalBlock"), GetStandardTerminalBlock(Head))

        ' The key is built from the runtime type name of the existing transmitter, matching the
        ' key ObjectGraph writes. Its value is read as a JSON string and then parsed into a
        ' JObject.
        Dim transmitterJSON As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _transmitterProperties.GetType().Name, String.Empty)

        If Not String.IsNullOrEmpty(transmitterJSON) Then
            Dim transJObj = CType(JsonConvert.DeserializeObject(transmitterJSON), JObject)

            ' Fills the existing transmitter in place rather than replacing it; when the key is
            ' absent, the transmitter keeps its current settings.
            If transJObj IsNot Nothing Then Transmitter.FillFromObjectGraph(transJObj, keyPrefix)
        End If

        ' Missing connector keys default to Plug and Standard, so a graph saved for another type
        ' reloads with those values; they take effect only once ColdEndType is Connector.
        ConnectorType = Helper.ParseEnum(GetType(ConnectorTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ConnectorType"), ConnectorTypes.Plug)
        PlugJackType = Helper.ParseEnum(GetType(PlugJackTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "PlugJackType"), PlugJackTypes.Standard)
    End Sub
#End Region
End Class
End Namespace
