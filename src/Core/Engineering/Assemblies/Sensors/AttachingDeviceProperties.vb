' Models the attaching device of a sensor assembly: its device type, thread type, process NPT
' size, union or coupling, nipple and length, and fitting material and pressure rating, all held
' as instance fields. Most logic lives in shared functions that take an instance as `ad`, and the
' instance properties delegate to them. Design type is derived from the device type, not stored.
' From this state the code builds three outputs: catalog option lists with symbols and ids,
' readable descriptions, and a JSON graph. Reading the JSON must set AttachingDeviceType first and
' UnionOption before the nipple and fitting fields, because later reads are gated on them.
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports Shenker.Library.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library

Namespace Core.Engineering.Assemblies.Sensors

    ''' <summary>
    ''' One device configuration: a set of independent fields plus read-only views over them, with
    ''' the lookup tables as shared functions so that option lists can be built without an instance.
    ''' </summary>
    <Serializable()>
    Public Class AttachingDeviceProperties
        Inherits EngineeringObject

#Region "ProcessNPTSize"

        Private _processNPTSize As Double

        ''' <summary>
        ''' Stored exactly as assigned. The IsStandard family and the catalog option round it before
        ''' comparing, while GetNippleLength, GetNearestStandardProcessNPTSizeAbove and the
        ''' description text use the raw value.
        ''' </summary>
        Public Property ProcessNPTSize() As Double
            Get
                Return _processNPTSize
            End Get
            Set(ByVal value As Double)
                _processNPTSize = value
            End Set
        End Property

        ''' <summary>
        ''' True when the rounded size is zero or negative (unset counts as standard) or equals 0.5.
        ''' For example, 0 gives True, 0.5 gives True and 0.75 gives False.
        ''' </summary>
        ReadOnly Property ProcessNPTSizeIsStandard() As Boolean
            Get
                Dim size = RoundedInchesValue(ProcessNPTSize)
                Return Not (size > 0 And size <> GetStandardProcessNPTSize())
            End Get
        End Property

        ''' <summary>
        ''' Both this and the larger check require a positive size, so an unset size of 0 is neither
        ''' smaller nor larger than standard.
        ''' </summary>
        ReadOnly Property ProcessNPTSizeIsSmallerThanStandard() As Boolean
            Get
                Dim size = RoundedInchesValue(ProcessNPTSize)
                Return size > 0 And size < GetStandardProcessNPTSize()
            End Get
        End Property

        ReadOnly Property ProcessNPTSizeIsLargerThanStandard() As Boolean
            Get
                Dim size = RoundedInchesValue(ProcessNPTSize)
                Return size > 0 And size > GetStandardProcessNPTSize()
            End Get
        End Property

        ''' <summary>
        ''' The single standard size. GetStandardProcessNPTSizes repeats the same 0.5 literal to
        ''' pick which label gets " (Std)", so both must change together.
        ''' </summary>
        Public Shared Function GetStandardProcessNPTSize() As Double
            Return 0.5
        End Function

        ''' <summary>
        ''' Uses a fresh instance, whose UnionOption is None, so the lookup always sees the full
        ''' eight-size table. A listed size returns its label, including " (Std)" for 0.5. An
        ''' unlisted positive size is formatted as a dimension, and zero or a negative size returns
        ''' the caller's `unknown` text.
        ''' </summary>
        Public Shared Function GetProcessNPTSizeString(size As Double, unknown As String) As String
            Dim standards = GetStandardProcessNPTSizes(New AttachingDeviceProperties)
            ' ContainsKey matches the Double key exactly, so a size like 0.4999 misses the table
            ' and falls through to plain formatting.
            If standards.ContainsKey(size) Then
                For Each standard In standards
                    If standard.Key = size Then Return standard.Value
                Next
            End If
            If size > 0 Then
                Return GetDimensionString_Precise(UnitStandards.English, size)
            Else
                Return unknown
            End If
        End Function

        ''' <summary>
        ''' The available sizes depend on the union and nipple options. None or Coupling yields all
        ''' eight sizes from 0.125 to 1.5. Union with a nipple yields 0.125, 0.25, 0.375 and 0.5.
        ''' Union without a nipple yields only 0.5. The labels are English-unit dimension strings,
        ''' with " (Std)" on 0.5.
        ''' </summary>
        Public Shared Function GetStandardProcessNPTSizes(ad As AttachingDeviceProperties) As Dictionary(Of Double, String)
            Dim [structure] = New Dictionary(Of Double, String)
            Dim array = New List(Of Double)()
            ' `Or` joins the three tests, so a nipple unlocks the small sizes even under a union.
            If ad.UnionOption = UnionOptions.None Or ad.UnionOption = UnionOptions.Coupling Or ad.HasNipple Then
                array.Add(0.125)
                array.Add(0.25)
                array.Add(0.375)
            End If

            array.Add(0.5)
            If ad.UnionOption = UnionOptions.None Or ad.UnionOption = UnionOptions.Coupling Then array.Add(0.75)
            If ad.UnionOption = UnionOptions.None Or ad.UnionOption = UnionOptions.Coupling Then
                array.Add(1.0)
                array.Add(1.25)
                array.Add(1.5)
            End If

            ' Keeps the keys ascending whatever order they were added in.
            ' GetNearestStandardProcessNPTSizeAbove walks the entries relying on this order.
            array.Sort()
            Dim defaultProcessNPTSize = 0.5
            For Each item In array
                ' Keys are distinct literals, so Add cannot hit a duplicate key here.
                [structure].Add(item, GetDimensionString_Precise(UnitStandards.English, item) & (If(item = defaultProcessNPTSize, " (Std)", String.Empty)))
            Next

            Return [structure]
        End Function

        ''' <summary>
        ''' Below the 0.5 standard, the table is walked from largest to smallest and stops at the
        ''' first key at or below the size. For 0.3 this gives 0.25, and for 0.1 the walk runs out
        ''' and keeps the last key visited, 0.125. At or above 0.5, the table is walked upward and
        ''' stops at the first key at or above the size. For 0.6 this gives 0.75, and for 2.0 it
        ''' ends on the largest key, 1.5.
        ''' </summary>
        Public Shared Function GetNearestStandardProcessNPTSizeAbove(ad As AttachingDeviceProperties) As Double
            Dim result As Double
            Dim standardProcessNPTSizes = GetStandardProcessNPTSizes(ad)
            If ad.ProcessNPTSize < GetStandardProcessNPTSize() Then
                ' Enumerable.Reverse is applied over the dictionary's enumeration, which is
                ' assumed to return entries in the ascending order they were inserted.
                For Each item In standardProcessNPTSizes.Reverse()
                    result = item.Key
                    If item.Key <= ad.ProcessNPTSize Then Exit For
                Next
            Else
                For Each item In standardProcessNPTSizes
                    result = item.Key
                    If item.Key >= ad.ProcessNPTSize Then Exit For
                Next
            End If

            Return result
        End Function

        ''' <summary>
        ''' Select Case compares Doubles exactly, so callers round first. Zero maps to "Z", each of
        ''' the eight listed sizes has its own letter, and any other value maps to "X".
        ''' </summary>
        Public Shared Function GetProcessNPTCatalogSymbol(size As Double) As String
            Select Case size
                Case 0.0
                    Return "Z"
                Case 0.125
                    Return "L"
                Case 0.375
                    Return "A"
                Case 0.25
                    Return "M"
                Case 0.5
                    Return "P"
                Case 0.75
                    Return "O"
                Case 1.0
                    Return "J"
                Case 1.25
                    Return "T"
                Case 1.5
                    Return "Y"
                Case Else
                    Return "X"
            End Select
        End Function

        ''' <summary>
        ''' Rounds with RoundedInchesValue_Precise so that a near value lands on an exact case. For
        ''' an "X" symbol, the item carries the size as an English dimension string so that the
        ''' custom size still appears in the catalog entry.
        ''' </summary>
        Public Shared Function GetProcessNPTCatalogOption(optionId As String, ad As AttachingDeviceProperties) As CatalogOption
            Dim size = RoundedInchesValue_Precise(ad.ProcessNPTSize)
            Dim catOption = New CatalogOption(optionId)
            Dim catalogSymbol = GetProcessNPTCatalogSymbol(size)
            Dim item = New CatalogOptionItem("ProcessNPT", catalogSymbol)
            If catalogSymbol = "X" Then item.Description = GetDimensionString(UnitStandards.English, size)
            catOption.Items.Add(item)
            Return catOption
        End Function

#End Region

#Region "ThreadType"

        Private _threadType As ThreadTypes

        ''' <summary>
        ''' The numeric values set the order in which GetTypeThreadTypes lists the choices: double
        ''' (1), then single (2), then single reversed (3). Unknown (0) is never offered there.
        ''' </summary>
        Public Enum ThreadTypes
            Unknown = 0
            _Double = 1
            _Single = 2
            _SingleReversed = 3
        End Enum

        Public Property ThreadType() As ThreadTypes
            Get
                Return _threadType
            End Get
            Set(ByVal value As ThreadTypes)
                _threadType = value
            End Set
        End Property

        ''' <summary>
        ''' When the thread type is Unknown, this and the next two flags are all False.
        ''' </summary>
        ReadOnly Property IsSingleThreaded() As Boolean
            Get
                Return _threadType = ThreadTypes._Single
            End Get
        End Property

        ReadOnly Property IsDoubleThreaded() As Boolean
            Get
                Return _threadType = ThreadTypes._Double
            End Get
        End Property

        ReadOnly Property IsSingleReversedThreaded() As Boolean
            Get
                Return _threadType = ThreadTypes._SingleReversed
            End Get
        End Property

        ''' <summary>
        ''' Unknown and any value outside the enum return an empty string.
        ''' </summary>
        Public Shared Function GetThreadTypeString(threadType As ThreadTypes) As String
            Select Case threadType
                Case ThreadTypes._Double
                    Return "Double Threaded"
                Case ThreadTypes._Single
                    Return "Single Threaded"
                Case ThreadTypes._SingleReversed
                    Return "Single Threaded (Reversed)"
            End Select

            Return String.Empty
        End Function

#End Region

#Region "Design"

        ''' <summary>
        ''' Not stored. It is recomputed from the device type's enum name on every read, so changing
        ''' AttachingDeviceType changes the design immediately.
        ''' </summary>
        ReadOnly Property AttachingDeviceDesignType() As DesignTypes
            Get
                Return GetTypeDesignType(_attachingDeviceType)
            End Get
        End Property

        ReadOnly Property IsWeldedDesign() As Boolean
            Get
                Return AttachingDeviceDesignType = DesignTypes.Welded
            End Get
        End Property

        ReadOnly Property IsCompressionDesign() As Boolean
            Get
                Return AttachingDeviceDesignType = DesignTypes.Compression
            End Get
        End Property

        ReadOnly Property IsSpringLoadedDesign() As Boolean
            Get
                Return AttachingDeviceDesignType = DesignTypes.SpringLoaded
            End Get
        End Property

        ''' <summary>
        ''' Unknown and any other value return an empty string. GetTypeDescriptionString substitutes
        ''' this text for {design}.
        ''' </summary>
        Public Shared Function GetDesignTypeString(designType As DesignTypes) As String
            Select Case designType
                Case DesignTypes.Compression
                    Return "Compression"
                Case DesignTypes.SpringLoaded
                    Return "Spring-Loaded"
                Case DesignTypes.Welded
                    Return "Welded"
                Case Else
                    Return String.Empty
            End Select
        End Function

#End Region

#Region "AttachingDeviceType"

        Private _attachingDeviceType As AttachingDeviceTypes

        ''' <summary>
        ''' The design type is taken from each member's name prefix before "_", not from these
        ''' numbers. For example, Nipple and None have no prefix and resolve to Unknown. Member
        ''' names are also written to JSON and used as list ids, so renaming one changes the design,
        ''' the stored data and the ids.
        ''' </summary>
        Public Enum AttachingDeviceTypes
            None = 0
            Nipple = 100
            Welded_Std = 200
            Compression_SS_SS = 300
            Compression_SS_Teflon = 301
            Compression_SS_Lava = 302
            Compression_SS_Nylon = 303
            Compression_Brass_Brass = 304
            SpringLoaded_Std = 400
            SpringLoaded_Oil = 401
            SpringLoaded_ThreadedRetainer = 402
            SpringLoaded_Nipple = 403
            SpringLoaded_AdjustableSpring = 404
            SpringLoaded_Bayonet = 405
            SpringLoaded_Bayonet_Oil = 406
        End Enum

        ''' <summary>
        ''' Unknown (0) is the result for types whose name has no recognised prefix. GetTypesList
        ''' and GetNippleLengthString treat it as "no design".
        ''' </summary>
        Public Enum DesignTypes
            Unknown = 0
            Welded = 1
            Compression = 2
            SpringLoaded = 3
        End Enum

        Public Property AttachingDeviceType() As AttachingDeviceTypes
            Get
                Return _attachingDeviceType
            End Get
            Set(ByVal value As AttachingDeviceTypes)
                _attachingDeviceType = value
            End Set
        End Property

        ''' <summary>
        ''' This and the next two properties delegate to the shared type tests, so instance and
        ''' list-building code classify types the same way.
        ''' </summary>
        ReadOnly Property HasBayonet() As Boolean
            Get
                Return GetTypeHasBayonet(_attachingDeviceType)
            End Get
        End Property

        ReadOnly Property HasThreadedRetainer() As Boolean
            Get
                Return GetTypeHasThreadedRetainer(_attachingDeviceType)
            End Get
        End Property

        ReadOnly Property HasOilSeal() As Boolean
            Get
                Return GetTypeHasOilSeal(_attachingDeviceType)
            End Get
        End Property

        ReadOnly Property IsAdjustableSpring() As Boolean
            Get
                Select Case _attachingDeviceType
                    Case AttachingDeviceTypes.SpringLoaded_AdjustableSpring
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Tests the device type, not NippleOption. A SpringLoaded_Nipple device can have HasNipple
        ''' False, and a Welded_Std device with a union can have HasNipple True.
        ''' </summary>
        ReadOnly Property IsNipple() As Boolean
            Get
                Select Case _attachingDeviceType
                    Case AttachingDeviceTypes.Nipple
                        Return True
                    Case AttachingDeviceTypes.SpringLoaded_Nipple
                        Return True
                End Select

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Labels for the type picker in GetTypesList. Any value outside the enum returns an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetTypeString(type As AttachingDeviceTypes) As String
            Select Case type
                Case AttachingDeviceTypes.None
                    Return "No Attaching Device"
                Case AttachingDeviceTypes.Nipple
                    Return "Nipple"
                Case AttachingDeviceTypes.Welded_Std
                    Return "Standard Welded Fitting"
                Case AttachingDeviceTypes.Compression_SS_SS
                    Return "SS Fitting w/ SS Ferrule"
                Case AttachingDeviceTypes.Compression_SS_Teflon
                    Return "SS Fitting w/ Teflon Ferrule"
                Case AttachingDeviceTypes.Compression_SS_Lava
                    Return "SS Fitting w/ Lava Ferrule"
                Case AttachingDeviceTypes.Compression_SS_Nylon
                    Return "SS Fitting w/ Nylon Ferrule"
                Case AttachingDeviceTypes.Compression_Brass_Brass
                    Return "Brass Fitting w/ Brass Ferrule"
                Case AttachingDeviceTypes.SpringLoaded_Std
                    Return "Standard Spring Loaded"
                Case AttachingDeviceTypes.SpringLoaded_Oil
                    Return "Spring loaded w/ Oil Seal"
                Case AttachingDeviceTypes.SpringLoaded_ThreadedRetainer
                    Return "Spring Loaded w/ Threaded Retainer"
                Case AttachingDeviceTypes.SpringLoaded_Nipple
                    Return "Nipple (Spring-Loaded Against Terminal Block)"
                Case AttachingDeviceTypes.SpringLoaded_AdjustableSpring
                    Return "Adjustable Spring"
                Case AttachingDeviceTypes.SpringLoaded_Bayonet
                    Return "Spring Loaded w/ Bayonet"
                Case AttachingDeviceTypes.SpringLoaded_Bayonet_Oil
                    Return "Spring Loaded w/ Bayonet and Oil Seal"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Picks a template per device type, fills its placeholders, then may append the NPT size.
        ''' For example, Welded_Std with double thread, no union and size 0.5 becomes "Double
        ''' Threaded", the material name, "Welded", "Fitting", then ", " with the 0.5 dimension and
        ''' " NPTM". None matches no case and returns an empty string.
        ''' </summary>
        Public Shared Function GetTypeDescriptionString(ad As AttachingDeviceProperties) As String
            Dim result = String.Empty
            Select Case ad.AttachingDeviceType
                Case AttachingDeviceTypes.Nipple
                    result = "{material} Nipple"
                Case AttachingDeviceTypes.Welded_Std
                    result = "{thread} {material} {design} Fitting"
                Case AttachingDeviceTypes.Compression_SS_SS
                    result = "{thread} {material} {design} Fitting w/ SS Ferrule"
                Case AttachingDeviceTypes.Compression_SS_Teflon
                    result = "{thread} {material} {design} Fitting w/ Teflon Ferrule"
                Case AttachingDeviceTypes.Compression_SS_Lava
                    result = "{thread} {material} {design} Fitting w/ Lava Ferrule"
                Case AttachingDeviceTypes.Compression_SS_Nylon
                    result = "{thread} {material} {design} Fitting w/ Nylon Ferrule"
                Case AttachingDeviceTypes.Compression_Brass_Brass
                    result = "{thread} {material} {design} Fitting w/ Brass Ferrule"
                Case AttachingDeviceTypes.SpringLoaded_Std
                    result = "{thread} {material} {design} Fitting"
                Case AttachingDeviceTypes.SpringLoaded_Oil
                    result = "{thread} {material} {design} Fitting w/ Oil Seal"
                Case AttachingDeviceTypes.SpringLoaded_ThreadedRetainer
                    result = "{thread} {material} {design} Fitting w/ Threaded Retainer"
                Case AttachingDeviceTypes.SpringLoaded_Nipple
                    result = "{material} Spring-Loaded Nipple"
                Case AttachingDeviceTypes.SpringLoaded_AdjustableSpring
                    result = "Adjustable Spring"
                Case AttachingDeviceTypes.SpringLoaded_Bayonet
                    result = "{thread} {material} {design} Fitting w/ Bayonet"
                Case AttachingDeviceTypes.SpringLoaded_Bayonet_Oil
                    result = "{thread} {material} {design} Fitting w/ Bayonet/Oil Seal"
            End Select

            ' Only filled templates are substituted. AdjustableSpring has no placeholders, so
            ' substitution leaves it unchanged.
            If Not String.IsNullOrEmpty(result) Then
                result = TextUtil.Replace(result, "{thread}", AttachingDeviceProperties.GetThreadTypeString(ad.ThreadType))
                ' Material comes from GetTypeMaterial, so only Compression_Brass_Brass reads as
                ' brass.
                result = TextUtil.Replace(result, "{material}", AttachingDeviceProperties.GetTypeMaterial(ad).Name)
                result = TextUtil.Replace(result, "{design}", AttachingDeviceProperties.GetDesignTypeString(ad.AttachingDeviceDesignType))
            End If

            ' The male-thread size is added only when there is no union or coupling, because
            ' GetUnionNippleDescription states the size in that case. It is also skipped for None
            ' and for AdjustableSpring, which has no thread (see GetTypeHasThread).
            If Not ad.HasUnionOrCoupling And ad.AttachingDeviceType <> 0 And Not ad.IsAdjustableSpring Then result = result & ", " & GetDimensionString_Precise(UnitStandards.English, ad.ProcessNPTSize) & " NPTM"
            Return result
        End Function

        ''' <summary>
        ''' Lower-cases both names and checks whether the type name starts with the design name plus
        ''' "_". For example, "springloaded_oil" matches "springloaded_" and gives SpringLoaded,
        ''' while "nipple" matches nothing and gives Unknown. Unknown itself is skipped so it can
        ''' never match by prefix.
        ''' </summary>
        Public Shared Function GetTypeDesignType(type As AttachingDeviceTypes) As DesignTypes
            For Each item As DesignTypes In [Enum].GetValues(GetType(DesignTypes))
                If item <> DesignTypes.Unknown And type.ToString().ToLower().StartsWith(item.ToString().ToLower() & "_") Then Return item
            Next

            Return DesignTypes.Unknown
        End Function

        ''' <summary>
        ''' Brass is looked up by name. Every other type, None included, gets the material that
        ''' EngineeringHelper returns for 1.
        ''' </summary>
        Public Shared Function GetTypeMaterial(ad As AttachingDeviceProperties) As Material
            Select Case ad.AttachingDeviceType
                Case AttachingDeviceTypes.Compression_Brass_Brass
                    Return EngineeringHelper.GetMaterialByName("Brass")
                Case Else
                    Return EngineeringHelper.GetMaterial(1)
            End Select
        End Function

        ''' <summary>
        ''' Both the plain bayonet type and the bayonet-with-oil type count.
        ''' </summary>
        Public Shared Function GetTypeHasBayonet(type As AttachingDeviceTypes) As Boolean
            Select Case type
                Case AttachingDeviceTypes.SpringLoaded_Bayonet, AttachingDeviceTypes.SpringLoaded_Bayonet_Oil
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' SpringLoaded_Oil counts as having a threaded retainer as well as an oil seal.
        ''' GetTypesList therefore hides it under either of the two disable rules.
        ''' </summary>
        Public Shared Function GetTypeHasThreadedRetainer(type As AttachingDeviceTypes) As Boolean
            Select Case type
                Case AttachingDeviceTypes.SpringLoaded_Oil, AttachingDeviceTypes.SpringLoaded_ThreadedRetainer
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Shared Function GetTypeHasOilSeal(type As AttachingDeviceTypes) As Boolean
            Select Case type
                Case AttachingDeviceTypes.SpringLoaded_Oil, AttachingDeviceTypes.SpringLoaded_Bayonet_Oil
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Only None and AdjustableSpring lack a process thread. This matches the types that get no
        ''' thread choices in GetTypeThreadTypes and no NPT suffix in the description.
        ''' </summary>
        Public Shared Function GetTypeHasThread(type As AttachingDeviceTypes) As Boolean
            Select Case type
                Case AttachingDeviceTypes.None, AttachingDeviceTypes.SpringLoaded_AdjustableSpring
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Adjustable spring gets an empty list. Other types get single and double unless a rule
        ''' disables them, and only Welded_Std can add single reversed. With no rules, Welded_Std
        ''' yields [_Double, _Single, _SingleReversed].
        ''' </summary>
        Public Shared Function GetTypeThreadTypes(type As AttachingDeviceTypes, rules As ThreadRules) As List(Of ThreadTypes)
            Dim list = New List(Of ThreadTypes)()
            If type <> AttachingDeviceTypes.SpringLoaded_AdjustableSpring Then
                If Not rules.HasFlag(ThreadRules.Disabled_Single) Then list.Add(ThreadTypes._Single)
                If Not rules.HasFlag(ThreadRules.Disabled_Double) Then list.Add(ThreadTypes._Double)
                If type = AttachingDeviceTypes.Welded_Std AndAlso Not rules.HasFlag(ThreadRules.Disabled_SingleReverse) Then list.Add(ThreadTypes._SingleReversed)
            End If
            ' Compares by the underlying enum values, so double (1) always sorts before single
            ' (2), regardless of the order the items were added.
            list.Sort(Function(x As ThreadTypes, y As ThreadTypes) CType(x, [Enum]).CompareTo(y))
            Return list
        End Function

        ''' <summary>
        ''' Builds the type picker. Each enum member starts included except Nipple. The ForBeadedTC
        ''' rule reduces the list to None (unless DisableNone) and Nipple. Otherwise a member is
        ''' dropped if any disable rule applies to it. Because every branch of the chain only clears
        ''' the flag, the first matching condition is enough.
        ''' </summary>
        Public Shared Function GetTypesList(rules As AttachingDeviceRules) As List(Of GenericObject)
            Dim list = New List(Of GenericObject)()
            For Each deviceType As AttachingDeviceTypes In [Enum].GetValues(GetType(AttachingDeviceTypes))
                Dim flag = True
                ' Plain Nipple is offered only under ForBeadedTC. No other path sets the flag back
                ' to True.
                If deviceType = AttachingDeviceTypes.Nipple Then
                    flag = False
                End If

                If rules.HasFlag(AttachingDeviceRules.ForBeadedTC) Then
                    flag = False
                    Select Case deviceType
                        Case AttachingDeviceTypes.None
                            flag = Not rules.HasFlag(AttachingDeviceRules.DisableNone)
                        Case AttachingDeviceTypes.Nipple
                            flag = True
                    End Select
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableNone) And deviceType = AttachingDeviceTypes.None Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableNipple) And deviceType = AttachingDeviceTypes.Nipple Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableWelded_Std) And deviceType = AttachingDeviceTypes.Welded_Std Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableSpringLoaded_Std) And deviceType = AttachingDeviceTypes.SpringLoaded_Std Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableSpringLoaded_Nipple) And deviceType = AttachingDeviceTypes.SpringLoaded_Nipple Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableSpringLoaded_AdjustableSpring) And deviceType = AttachingDeviceTypes.SpringLoaded_AdjustableSpring Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableSpringLoaded_OilSeal) And GetTypeHasOilSeal(deviceType) Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableSpringLoaded_ThreadedRetainer) And GetTypeHasThreadedRetainer(deviceType) Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableWelded_All) And GetTypeDesignType(deviceType) = DesignTypes.Welded Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableCompression_All) And GetTypeDesignType(deviceType) = DesignTypes.Compression Then
                    flag = False
                ElseIf rules.HasFlag(AttachingDeviceRules.DisableSpringLoaded_All) And GetTypeDesignType(deviceType) = DesignTypes.SpringLoaded Then
                    flag = False
                End If

                If flag Then
                    ' The category is the design name, used to group the picker. Types that
                    ' resolve to Unknown, such as None and Nipple, get an empty category.
                    Dim [categoryType] = GetTypeDesignType(deviceType)
                    Dim [category] = If(CInt(categoryType) <> 0, categoryType.ToString(), String.Empty)
                    list.Add(New GenericObject() With {
                        .Category = [category],
                        .Id = deviceType.ToString(),
                        .Name = GetTypeString(deviceType)
                    })
                End If
            Next

            Return list
        End Function

        ''' <summary>
        ''' Symbols depend on the device type and often on the thread type. Compression types append
        ''' "2" for double thread, so Compression_SS_SS gives "H2" for double and "H" for single.
        ''' When an inner thread Select finds no match, control leaves the outer Select and "Z" is
        ''' returned. For example, SpringLoaded_Oil with single thread gives "Z", and so does None.
        ''' </summary>
        Public Shared Function GetTypeCatalogSymbol(ad As AttachingDeviceProperties) As String
            Dim adThreadType = ad.ThreadType
            Select Case ad.AttachingDeviceType
                Case AttachingDeviceTypes.Nipple
                    Return "N"
                Case AttachingDeviceTypes.Welded_Std
                    Select Case adThreadType
                        Case ThreadTypes._Double
                            Return "W"
                        Case ThreadTypes._Single
                            Return "G"
                        Case ThreadTypes._SingleReversed
                            Return "F"
                    End Select
                Case AttachingDeviceTypes.Compression_SS_SS
                    ' Any non-double thread, Unknown included, gets the bare letter.
                    Return "H" & (If(adThreadType = ThreadTypes._Double, "2", String.Empty))
                Case AttachingDeviceTypes.Compression_SS_Teflon
                    Return "I" & (If(adThreadType = ThreadTypes._Double, "2", String.Empty))
                Case AttachingDeviceTypes.Compression_SS_Lava
                    Return "J" & (If(adThreadType = ThreadTypes._Double, "2", String.Empty))
                Case AttachingDeviceTypes.Compression_SS_Nylon
                    Return "K" & (If(adThreadType = ThreadTypes._Double, "2", String.Empty))
                Case AttachingDeviceTypes.Compression_Brass_Brass
                    Return "L" & (If(adThreadType = ThreadTypes._Double, "2", String.Empty))
                Case AttachingDeviceTypes.SpringLoaded_Std
                    Select Case adThreadType
                        Case ThreadTypes._Double
                            Return "S"
                        Case ThreadTypes._Single
                            Return "D"
                    End Select
                Case AttachingDeviceTypes.SpringLoaded_Oil
                    Select Case adThreadType
                        Case ThreadTypes._Double
                            Return "C"
                    End Select
                Case AttachingDeviceTypes.SpringLoaded_Nipple
                    ' Plain Nipple and SpringLoaded_Nipple share the symbol "N", so the symbol
                    ' alone cannot tell them apart.
                    Return "N"
                Case AttachingDeviceTypes.SpringLoaded_ThreadedRetainer
                    Select Case adThreadType
                        Case ThreadTypes._Double
                            Return "A"
                    End Select
                Case AttachingDeviceTypes.SpringLoaded_AdjustableSpring
                    Return "E"
                Case AttachingDeviceTypes.SpringLoaded_Bayonet
                    Select Case adThreadType
                        Case ThreadTypes._Double
                            Return "B"
                        Case ThreadTypes._Single
                            Return "BD"
                    End Select
                Case AttachingDeviceTypes.SpringLoaded_Bayonet_Oil
                    Select Case adThreadType
                        Case ThreadTypes._Double
                            Return "BS"
                        Case ThreadTypes._Single
                            Return "BDS"
                    End Select
            End Select

            Return "Z"
        End Function

        ''' <summary>
        ''' GetCatalogOptions places this item first, under the caller's option id.
        ''' </summary>
        Public Shared Function GetTypeCatalogOptionItem(ad As AttachingDeviceProperties) As CatalogOptionItem
            Dim item = New CatalogOptionItem() With {
                .CatalogSymbol = GetTypeCatalogSymbol(ad),
                .Name = "Type"
            }
            Return item
        End Function

        ''' <summary>
        ''' Compression designs get NPT and every other design, Unknown included, gets NPSM.
        ''' </summary>
        Public Shared Function GetTypeInternalThreadStyle(type As AttachingDeviceTypes) As String
            If GetTypeDesignType(type) = DesignTypes.Compression Then Return "NPT"
            Return "NPSM"
        End Function

#End Region

#Region "Union/Coupling, Nipple"

        ''' <summary>
        ''' Returns an empty list without a union or coupling. Otherwise it returns five options in
        ''' a fixed order (union, nipple, length, material, pressure rating), with ids made from the
        ''' base id plus ".1" to ".5".
        ''' </summary>
        Public Shared Function GetUnionNippleCatalogOptions(baseOptionId As String, ad As AttachingDeviceProperties) As List(Of CatalogOption)
            Dim list = New List(Of CatalogOption)

            If ad.HasUnionOrCoupling Then
                list.Add(GetUnionCatalogOption(baseOptionId & ".1", ad))
                list.Add(GetNippleCatalogOption(baseOptionId & ".2", ad))
                list.Add(GetNippleLengthCatalogOption(baseOptionId & ".3", ad))
                list.Add(GetFittingMaterialCatalogOption(baseOptionId & ".4", ad))
                list.Add(GetFittingPressureRatingCatalogOption(baseOptionId & ".5", ad))
            End If

            Return list
        End Function

        ''' <summary>
        ''' A union produces "Union" or "Union-Nipple" with the size in NPTF or NPTM, then material,
        ''' rating and, with a nipple, length. A coupling produces one fixed line with the size in
        ''' NPTF. With neither, the result is an empty string, which GetDescription then leaves out.
        ''' </summary>
        Public Shared Function GetUnionNippleDescription(ad As AttachingDeviceProperties) As String
            Dim stringBuilder = New Text.StringBuilder()
            If ad.HasUnion Then
                stringBuilder.Append("Union")
                If ad.HasNipple Then
                    stringBuilder.Append("-Nipple, " & GetDimensionString_Precise(UnitStandards.English, ad.ProcessNPTSize) & " NPTM")
                Else
                    stringBuilder.Append(", " & GetDimensionString_Precise(UnitStandards.English, ad.ProcessNPTSize) & " NPTF")
                End If

                ' A standard material is shown only when its code differs from the device type's
                ' material name. A non-standard material shows the custom name cut to 15
                ' characters.
                If ad.HasStandardMaterial Then
                    If ad.FittingMaterialCatalogOption.Code <> GetTypeMaterial(ad).Name Then stringBuilder.Append(", " & ad.FittingMaterialCatalogOption.Code)
                Else
                    stringBuilder.Append(", Mat. (" & Left(ad.OtherFittingMaterialName, 15) & ")")
                End If

                ' The rating name is used as listed, which for the 150 PSI rating includes "
                ' (Std)". A custom rating name is cut to 20 characters.
                If ad.HasStandardFittingPressureRating Then
                    stringBuilder.Append(", " & ad.FittingPressureRatingCatalogOption.Name)
                Else
                    stringBuilder.Append(", Rtng. (" & Left(ad.OtherFittingPressureRatingName, 20) & ")")
                End If

                If ad.HasNipple Then stringBuilder.Append(", Len. (" & GetNippleLengthString(UnitStandards.English, ad) & ")")
            ElseIf ad.HasCoupling Then
                stringBuilder.Append("Coupling SS 1/2""x " & GetDimensionString_Precise(UnitStandards.English, ad.ProcessNPTSize) & " NPTF")
            End If

            Dim result = stringBuilder.ToString()
            ' Strip is passed the " (Std)" marker that the standard pressure-rating name carries.
            Strip(result, " (Std)")
            Return result
        End Function

#End Region

#Region "UnionOption"

        ''' <summary>
        ''' Defaults to None (0) on a new instance, which GetProcessNPTSizeString relies on to get
        ''' the full size table.
        ''' </summary>
        Private _unionOption As UnionOptions

        Public Enum UnionOptions
            None = 0
            Union = 1
            Coupling = 2
        End Enum

        Public Property UnionOption() As UnionOptions
            Get
                Return _unionOption
            End Get
            Set(ByVal value As UnionOptions)
                _unionOption = value
            End Set
        End Property

        ReadOnly Property HasUnion() As Boolean
            Get
                Return _unionOption = UnionOptions.Union
            End Get
        End Property

        ReadOnly Property HasCoupling() As Boolean
            Get
                Return _unionOption = UnionOptions.Coupling
            End Get
        End Property

        ''' <summary>
        ''' Gates most union and nipple output, the extra JSON fields and the added nipple length in
        ''' GetNippleLengthString.
        ''' </summary>
        ReadOnly Property HasUnionOrCoupling() As Boolean
            Get
                Return HasUnion Or HasCoupling
            End Get
        End Property

        ''' <summary>
        ''' Required removes None. Disabled_Union or Required_Coupling removes Union.
        ''' Disabled_Coupling or Required_Nipple removes Coupling. Default_Union, Default_Coupling
        ''' and Required_Union do not change this list. Ids are the enum member names.
        ''' </summary>
        Public Shared Function GetUnionOptionList(rules As UnionNippleRules) As List(Of GenericObject)
            Dim list = New List(Of GenericObject)()
            For Each unionValue As UnionOptions In [Enum].GetValues(GetType(UnionOptions))
                Dim flag = True
                If rules.HasFlag(UnionNippleRules.Required) And unionValue = UnionOptions.None Then
                    flag = False
                ElseIf (rules.HasFlag(UnionNippleRules.Disabled_Union) Or rules.HasFlag(UnionNippleRules.Required_Coupling)) And unionValue = UnionOptions.Union Then
                    flag = False
                ElseIf (rules.HasFlag(UnionNippleRules.Disabled_Coupling) Or rules.HasFlag(UnionNippleRules.Required_Nipple)) And unionValue = UnionOptions.Coupling Then
                    flag = False
                End If

                If flag Then list.Add(New GenericObject() With {
                    .Id = unionValue.ToString(),
                    .Name = GetUnionOptionString(unionValue)
                })
            Next

            Return list
        End Function

        Public Shared Function GetUnionOptionString(union As UnionOptions) As String
            Select Case union
                Case UnionOptions.Coupling
                    Return "Coupling"
                Case UnionOptions.Union
                    Return "Union"
                Case UnionOptions.None
                    Return "None"
            End Select

            Return String.Empty
        End Function

        ''' <summary>
        ''' "X" is returned only for values outside the enum.
        ''' </summary>
        Public Shared Function GetUnionCatalogSymbol(union As UnionOptions) As String
            Select Case union
                Case UnionOptions.Coupling
                    Return "O"
                Case UnionOptions.Union
                    Return "U"
                Case UnionOptions.None
                    Return "Z"
                Case Else
                    Return "X"
            End Select
        End Function

        ''' <summary>
        ''' For an "X" symbol, the description is the join of the local list.
        ''' </summary>
        Public Shared Function GetUnionCatalogOption(optionId As String, ad As AttachingDeviceProperties) As CatalogOption
            Dim catOption = New CatalogOption(optionId)
            Dim list = New List(Of String)()
            Dim catalogSymbol = GetUnionCatalogSymbol(ad.UnionOption)
            Dim item = New CatalogOptionItem() With {
                .CatalogSymbol = catalogSymbol,
                .Name = "Union"
            }
            If item.CatalogSymbol.Contains("X") Then item.Description = JoinFromListOfString(list, ", ")
            catOption.Items.Add(item)
            Return catOption
        End Function

#End Region

#Region "Nipple"

        Private _nippleOption As NippleOptions

        Public Enum NippleOptions
            None = 0
            Nipple = 1
        End Enum

        Public Property NippleOption() As NippleOptions
            Get
                Return _nippleOption
            End Get
            Set(ByVal value As NippleOptions)
                _nippleOption = value
            End Set
        End Property

        ''' <summary>
        ''' Any value other than None counts as a nipple, including casts outside the enum.
        ''' </summary>
        ReadOnly Property HasNipple() As Boolean
            Get
                Select Case _nippleOption
                    Case NippleOptions.None
                        Return False
                    Case Else
                        Return True
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Required_Nipple removes None and Disabled_Nipple removes Nipple. If both are set, the
        ''' list is empty.
        ''' </summary>
        Public Shared Function GetNippleOptionList(rules As UnionNippleRules) As List(Of GenericObject)
            Dim list = New List(Of GenericObject)()
            For Each nippleValue As NippleOptions In [Enum].GetValues(GetType(NippleOptions))
                Dim flag = True
                If rules.HasFlag(UnionNippleRules.Required_Nipple) And nippleValue = NippleOptions.None Then
                    flag = False
                ElseIf rules.HasFlag(UnionNippleRules.Disabled_Nipple) And nippleValue = NippleOptions.Nipple Then
                    flag = False
                End If

                If flag Then list.Add(New GenericObject() With {
                    .Id = nippleValue.ToString(),
                    .Name = GetNippleOptionString(nippleValue)
                })
            Next

            Return list
        End Function

        ''' <summary>
        ''' None is shown as a female thread, matching the NPTF wording in GetUnionNippleDescription
        ''' when there is no nipple.
        ''' </summary>
        Public Shared Function GetNippleOptionString(nipple As NippleOptions) As String
            Select Case nipple
                Case NippleOptions.Nipple
                    Return "Nipple"
                Case NippleOptions.None
                    Return "N/A (Female Thread)"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' The same Z/X pattern as the union symbol: "Z" for none and "X" only for values outside
        ''' the enum.
        ''' </summary>
        Public Shared Function GetNippleCatalogSymbol(nipple As NippleOptions) As String
            Select Case nipple
                Case NippleOptions.Nipple
                    Return "N"
                Case NippleOptions.None
                    Return "Z"
                Case Else
                    Return "X"
            End Select
        End Function

        Public Shared Function GetNippleCatalogOption(optionId As String, ad As AttachingDeviceProperties) As CatalogOption
            Dim catOption = New CatalogOption(optionId)
            Dim list = New List(Of String)()
            Dim catalogSymbol = GetNippleCatalogSymbol(ad.NippleOption)
            Dim item = New CatalogOptionItem() With {
                .CatalogSymbol = catalogSymbol,
                .Name = "Nipple"
            }
            If item.CatalogSymbol.Contains("X") Then item.Description = JoinFromListOfString(list, ", ")
            catOption.Items.Add(item)
            Return catOption
        End Function

#End Region

#Region "NippleLength"

        Private _nippleLength As Double

        ''' <summary>
        ''' Used rounded in the catalog symbol and in GetNippleLengthString, and raw in
        ''' GetAttachingDeviceLength and in the JSON.
        ''' </summary>
        Public Property NippleLength() As Double
            Get
                Return _nippleLength
            End Get
            Set(ByVal value As Double)
                _nippleLength = value
            End Set
        End Property

        ''' <summary>
        ''' The base is 2 for compression and 1 for welded or spring-loaded, and only the latter two
        ''' get a "~" prefix. A union or coupling adds the rounded nipple length, or 1 without a
        ''' nipple. For example, welded with a union and a nipple of 3 gives "~" plus the dimension
        ''' for 4. Compression without a union gives 2. Unknown design without a union gives an
        ''' empty string.
        ''' </summary>
        Public Shared Function GetNippleLengthString(unitStandard As UnitStandards, ad As AttachingDeviceProperties) As String
            Dim baseValue As Double = 0
            Dim useSpecial = False
            Select Case ad.AttachingDeviceDesignType
                Case DesignTypes.Compression
                    baseValue = 2.0
                Case DesignTypes.Welded, DesignTypes.SpringLoaded
                    baseValue = 1.0
                    useSpecial = True
            End Select

            If ad.HasUnionOrCoupling Then
                If ad.NippleOption = NippleOptions.Nipple Then
                    baseValue += RoundedInchesValue(ad.NippleLength)
                Else
                    baseValue += 1.0
                End If
            End If

            If baseValue > 0 Then
                ' When unitStandard is 0, the English dimension is appended in parentheses after
                ' the formatted value.
                Return (If(useSpecial, "~", String.Empty)) & GetDimensionString(unitStandard, baseValue) & (If(unitStandard = 0, " (" & GetDimensionString(UnitStandards.English, baseValue) & ")", String.Empty))
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Returns a nipple length from fixed tables keyed by the exact NPT size, and only with a
        ''' union or coupling. Compression designs and single-threaded welded or spring-loaded
        ''' designs share one table. Double-threaded designs use another. For example, welded,
        ''' double threaded, 0.5 gives 3.0. Sizes 1.25 and 1.5, any unlisted size, adjustable spring
        ''' and Unknown thread all return 0.
        ''' </summary>
        Public Shared Function GetNippleLength(unitStandard As UnitStandards, ad As AttachingDeviceProperties) As Double
            Dim baseValue As Double = 0
            If ad.HasUnionOrCoupling Then
                If ad.IsCompressionDesign Then
                    Select Case ad.ProcessNPTSize
                        Case 0.125
                            baseValue = 1.75
                        Case 0.25
                            baseValue = 1.875
                        Case 0.375
                            baseValue = 2.125
                        Case 0.5
                            baseValue = 2.375
                        Case 0.75
                            baseValue = 2.875
                        Case 1.0
                            baseValue = 3.5
                    End Select
                ElseIf ad.IsWeldedDesign Or (ad.IsSpringLoadedDesign And Not ad.IsAdjustableSpring) Then
                    If ad.IsSingleThreaded Then
                        Select Case ad.ProcessNPTSize
                            Case 0.125
                                baseValue = 1.75
                            Case 0.25
                                baseValue = 1.875
                            Case 0.375
                                baseValue = 2.125
                            Case 0.5
                                baseValue = 2.375
                            Case 0.75
                                baseValue = 2.875
                            Case 1.0
                                baseValue = 3.5
                        End Select
                    ElseIf ad.IsDoubleThreaded Then
                        Select Case ad.ProcessNPTSize
                            Case 0.125
                                baseValue = 3.25
                            Case 0.25
                                baseValue = 3.375
                            Case 0.375
                                baseValue = 3.5
                            Case 0.5
                                baseValue = 3.0
                            Case 0.75
                                baseValue = 3.375
                            Case 1.0
                                baseValue = 4.25
                        End Select
                    End If
                End If
            End If

            Return baseValue
        End Function

        ''' <summary>
        ''' With a nipple, the symbol is the rounded length followed by an inch mark, so 2 gives 2".
        ''' A nipple whose rounded length is zero or less gives "X", and no nipple gives "Z".
        ''' </summary>
        Public Shared Function GetNippleLengthCatalogSymbol(ad As AttachingDeviceProperties) As String
            If ad.HasNipple Then
                Dim length = RoundedInchesValue(ad.NippleLength)
                If length > 0 Then
                    Return length & """"
                Else
                    Return "X"
                End If
            Else
                Return "Z"
            End If
        End Function

        Public Shared Function GetNippleLengthCatalogOption(optionId As String, ad As AttachingDeviceProperties) As CatalogOption
            Dim catOption = New CatalogOption(optionId)
            Dim item = New CatalogOptionItem("Length", GetNippleLengthCatalogSymbol(ad))
            ' "X" here means a nipple with no positive length, so the catalog shows "TBD".
            If item.CatalogSymbol = "X" Then item.Description = "TBD"
            catOption.Items.Add(item)
            Return catOption
        End Function

#End Region

#Region "FittingMaterial"

        ''' <summary>
        ''' Starts as a new, non-null item, so HasFittingMaterial is True until the property is set
        ''' to Nothing.
        ''' </summary>
        Private _FittingMaterialCatalogOption As New CatalogOptionItem
        Private _otherFittingMaterialName As String

        Public Property FittingMaterialCatalogOption() As CatalogOptionItem
            Get
                Return _FittingMaterialCatalogOption
            End Get
            Set(ByVal value As CatalogOptionItem)
                _FittingMaterialCatalogOption = value
            End Set
        End Property

        Public Property OtherFittingMaterialName() As String
            Get
                Return _otherFittingMaterialName
            End Get
            Set(ByVal value As String)
                _otherFittingMaterialName = value
            End Set
        End Property

        ''' <summary>
        ''' True when either a catalog item is present or a custom name is set.
        ''' </summary>
        ReadOnly Property HasFittingMaterial() As Boolean
            Get
                If _FittingMaterialCatalogOption IsNot Nothing Then Return True
                If Not String.IsNullOrEmpty(_otherFittingMaterialName) Then Return True
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A material is standard only when the item's symbol is non-empty and not "X". The "Other"
        ''' entry uses "X", so choosing it counts as non-standard.
        ''' </summary>
        ReadOnly Property HasStandardMaterial() As Boolean
            Get
                If HasFittingMaterial And Not (String.IsNullOrEmpty(_FittingMaterialCatalogOption.CatalogSymbol) Or _FittingMaterialCatalogOption.CatalogSymbol = "X") Then Return True
                Return False
            End Get
        End Property

        ''' <summary>
        ''' This code is what ObjectGraph writes. The "Other" entry is replaced by the custom name,
        ''' so a custom material is saved as its own text rather than as "Other".
        ''' </summary>
        ReadOnly Property GetFittingMaterialCode() As String
            Get
                If _FittingMaterialCatalogOption IsNot Nothing Then
                    If _FittingMaterialCatalogOption.Code = "Other" Then Return OtherFittingMaterialName
                    Return _FittingMaterialCatalogOption.Code
                End If

                Return OtherFittingMaterialName
            End Get
        End Property

        ''' <summary>
        ''' Four fixed materials plus "Other" with symbol "X" unless excluded. The items are added
        ''' in SortIndex order already, so sorting only matters if the adds are reordered. A new
        ''' list and new items are built on each call.
        ''' </summary>
        Public Shared Function GetFittingMaterialCatalogOptions(excludeOther As Boolean, sorted As Boolean) As List(Of CatalogOptionItem)
            Dim list = New List(Of CatalogOptionItem)
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 1,
                .Code = "304 SS",
                .CatalogSymbol = "H",
                .Name = "304 Stainless Steel"
            })
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 2,
                .Code = "316 SS",
                .CatalogSymbol = "K",
                .Name = "316 Stainless Steel"
            })
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 3,
                .Code = "Black Steel",
                .CatalogSymbol = "C",
                .Name = "Black Steel"
            })
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 4,
                .Code = "Galvanized Steel",
                .CatalogSymbol = "G",
                .Name = "Galvanized  Steel"
            })
            If Not excludeOther Then list.Add(New CatalogOptionItem() With {
                .SortIndex = 5,
                .Code = "Other",
                .CatalogSymbol = "X",
                .Name = "(Other)"
            })
            If sorted Then list.Sort(Function(x As CatalogOptionItem, y As CatalogOptionItem) x.SortIndex.CompareTo(y.SortIndex))
            Return list
        End Function

        ''' <summary>
        ''' Looks up in the full list, "Other" included, so a saved code of "Other" resolves to the
        ''' "X" item.
        ''' </summary>
        Public Shared Function GetFittingMaterialCatalogOptionByCode(optionItemCode As String) As CatalogOptionItem
            Return CatalogOption.GetCatalogOptionItemByCode(GetFittingMaterialCatalogOptions(False, False), optionItemCode)
        End Function

        ''' <summary>
        ''' Adds the instance's own item rather than a copy. For "X", its Name and Description are
        ''' overwritten on `ad` itself with the short label and the custom name.
        ''' </summary>
        Public Shared Function GetFittingMaterialCatalogOption(optionId As String, ad As AttachingDeviceProperties) As CatalogOption
            Dim catOption = New CatalogOption(optionId)
            Dim materialItem = ad.FittingMaterialCatalogOption
            If materialItem.CatalogSymbol = "X" Then
                materialItem.Name = "Ftng Mat."
                materialItem.Description = ad.OtherFittingMaterialName
            End If

            catOption.Items.Add(materialItem)
            Return catOption
        End Function

#End Region

#Region "FittingPressureRating"

        Private _FittingPressureRatingCatalogOption As New CatalogOptionItem
        Private _otherFittingPressureRatingName As String

        Public Property FittingPressureRatingCatalogOption() As CatalogOptionItem
            Get
                Return _FittingPressureRatingCatalogOption
            End Get
            Set(ByVal value As CatalogOptionItem)
                _FittingPressureRatingCatalogOption = value
            End Set
        End Property

        Public Property OtherFittingPressureRatingName() As String
            Get
                Return _otherFittingPressureRatingName
            End Get
            Set(ByVal value As String)
                _otherFittingPressureRatingName = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as HasFittingMaterial, applied to the pressure rating.
        ''' </summary>
        ReadOnly Property HasFittingPressureRating() As Boolean
            Get
                If _FittingPressureRatingCatalogOption IsNot Nothing Then Return True
                If Not String.IsNullOrEmpty(_otherFittingPressureRatingName) Then Return True
                Return False
            End Get
        End Property

        ReadOnly Property HasStandardFittingPressureRating() As Boolean
            Get
                If HasFittingPressureRating And Not (String.IsNullOrEmpty(_FittingPressureRatingCatalogOption.CatalogSymbol) Or _FittingPressureRatingCatalogOption.CatalogSymbol = "X") Then Return True
                Return False
            End Get
        End Property

        ''' <summary>
        ''' As with the material code, "Other" is saved as the custom rating text.
        ''' </summary>
        ReadOnly Property GetFittingPressureRatingCode() As String
            Get
                If _FittingPressureRatingCatalogOption IsNot Nothing Then
                    If _FittingPressureRatingCatalogOption.Code = "Other" Then Return OtherFittingPressureRatingName
                    Return _FittingPressureRatingCatalogOption.Code
                End If

                Return OtherFittingPressureRatingName
            End Get
        End Property

        ''' <summary>
        ''' Three ASTM ratings plus "Other". The 150 PSI name carries " (Std)", which
        ''' GetUnionNippleDescription passes to Strip.
        ''' </summary>
        Public Shared Function GetFittingPressureRatingCatalogOptions(excludeOther As Boolean, sorted As Boolean) As List(Of CatalogOptionItem)
            Dim list = New List(Of CatalogOptionItem)
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 1,
                .CatalogSymbol = "1",
                .Code = "PSI_150",
                .Name = GetPressureString(UnitStandards.English, 150, 0) & " - A351 Spec (Std)",
                .Description = "ASTM"
            })
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 2,
                .CatalogSymbol = "2",
                .Code = "PSI_3000",
                .Name = GetPressureString(UnitStandards.English, 3000, 0) & " - A182 Spec",
                .Description = "ASTM"
            })
            list.Add(New CatalogOptionItem() With {
                .SortIndex = 3,
                .CatalogSymbol = "3",
                .Code = "PSI_6000",
                .Name = GetPressureString(UnitStandards.English, 6000, 0) & " - A182 Spec",
                .Description = "ASTM"
            })
            If Not excludeOther Then list.Add(New CatalogOptionItem() With {
                .SortIndex = 4,
                .CatalogSymbol = "X",
                .Code = "Other",
                .Name = "(Other)"
            })
            If sorted Then list.Sort(Function(x As CatalogOptionItem, y As CatalogOptionItem) x.SortIndex.CompareTo(y.SortIndex))
            Return list
        End Function

        Public Shared Function GetFittingPressureRatingCatalogOptionByCode(unitStandard As UnitStandards, optionItemCode As String) As CatalogOptionItem
            Return CatalogOption.GetCatalogOptionItemByCode(GetFittingPressureRatingCatalogOptions(False, True), optionItemCode)
        End Function

        ''' <summary>
        ''' Like the material option, this adds and may change the instance's own rating item.
        ''' </summary>
        Public Shared Function GetFittingPressureRatingCatalogOption(optionId As String, ad As AttachingDeviceProperties) As CatalogOption
            Dim catOption = New CatalogOption(optionId)
            Dim ratingItem = ad.FittingPressureRatingCatalogOption
            If ratingItem.CatalogSymbol = "X" Then
                ratingItem.Name = "Ftng Pres. Rtng."
                ratingItem.Description = ad.OtherFittingPressureRatingName
            End If

            catOption.Items.Add(ratingItem)
            Return catOption
        End Function

#End Region

        ''' <summary>
        ''' Compression with single thread gives NippleLength plus 1 when there is both a union or
        ''' coupling and a nipple, and 3 otherwise. For example, a nipple length of 2 gives 3.
        ''' Compression with double thread returns -1, and so does any welded design. Every other
        ''' case, spring-loaded included, returns 0.
        ''' </summary>
        Public Shared Function GetAttachingDeviceLength(ad As AttachingDeviceProperties) As Double
            Dim result As Double
            If ad.IsCompressionDesign Then
                If ad.ThreadType = ThreadTypes._Single Then
                    If ad.HasUnionOrCoupling And ad.HasNipple Then
                        result += ad.NippleLength + 1
                    Else
                        result += 3
                    End If
                ElseIf ad.ThreadType = ThreadTypes._Double Then
                    result = -1
                End If
            ElseIf ad.IsWeldedDesign Then
                result = -1
            End If

            Return result
        End Function

        ''' <summary>
        ''' The first option holds only the type item, under the given id. Union and nipple options
        ''' follow with ids made from the same id plus ".1" to ".5".
        ''' </summary>
        Public Overloads Function GetCatalogOptions(optionId As String) As List(Of CatalogOption)
            Dim aD = Me
            Dim list = New List(Of CatalogOption)
            Dim catOption = New CatalogOption(optionId)
            catOption.Items.Add(GetTypeCatalogOptionItem(aD))
            list.Add(catOption)
            If aD.HasUnionOrCoupling Then list.AddRange(GetUnionNippleCatalogOptions(optionId, aD))
            Return list
        End Function

#Region "Description"

        ''' <summary>
        ''' The default indexed property routes to the shared GetDescription, so `ad(settings)` and
        ''' `GetDescription(ad, settings)` give the same text.
        ''' </summary>
        Default Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Return AttachingDeviceProperties.GetDescription(Me, displaySettings)
            End Get
        End Property

        ''' <summary>
        ''' Joins the type description and the union/nipple description with "-", leaving out
        ''' whichever is empty. For a welded fitting with a union, both parts appear.
        ''' </summary>
        Public Shared Function GetDescription(ad As AttachingDeviceProperties, displaySettings As DisplaySettings) As String
            Dim list = New List(Of String)
            Dim typeDescriptionString = GetTypeDescriptionString(ad)
            If Not String.IsNullOrEmpty(typeDescriptionString) Then list.Add(typeDescriptionString)
            Dim unionNippleDescription = GetUnionNippleDescription(ad)
            If Not String.IsNullOrEmpty(unionNippleDescription) Then list.Add(unionNippleDescription)
            Dim result = JoinFromListOfString(list, "-")
            TextUtil.Replace(result, "  ", " ")
            TextUtil.Replace(result, "Standard", "Std")
            Return result
        End Function

#End Region

#Region "Constructor(s)"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "JSON"

        Public Overloads Overrides ReadOnly Property ObjectGraph() As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base graph, then drops the base keys Id, TypeClass, Name, UserId and
        ''' DisplaySettings. Fields are written in layers. The type is always written. Thread, size
        ''' and union option are written only when the type is not None. Nipple and fitting fields
        ''' are written only with a union or coupling. FillFromObjectGraph reads with the same
        ''' gates, so the two must change together.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                jObj.Remove(keyPrefix & "Id")
                jObj.Remove(keyPrefix & "TypeClass")
                jObj.Remove(keyPrefix & "Name")
                jObj.Remove(keyPrefix & "UserId")
                jObj.Remove(keyPrefix & "DisplaySettings")
                ' Enum values are saved as member names, so renaming a member breaks reading older
                ' graphs.
                jObj.Item(keyPrefix & "AttachingDeviceType") = Me.AttachingDeviceType.ToString()
                If Me.AttachingDeviceType <> 0 Then
                    jObj.Item(keyPrefix & "ThreadType") = Me.ThreadType.ToString()
                    jObj.Item(keyPrefix & "ProcessNPTSize") = Me.ProcessNPTSize
                    If HasUnionOrCoupling Then
                        jObj.Item(keyPrefix & "UnionOption") = UnionOption.ToString()
                        jObj.Item(keyPrefix & "NippleOption") = NippleOption.ToString()
                        jObj.Item(keyPrefix & "NippleLength") = NippleLength
                        ' These are the resolved codes, with custom text in place of "Other", so
                        ' FillFromObjectGraph can restore either form.
                        jObj.Item(keyPrefix & "FittingMaterialCode") = GetFittingMaterialCode
                        jObj.Item(keyPrefix & "FittingPressureRatingCode") = GetFittingPressureRatingCode
                    End If
                End If

                Return jObj
            End Get
        End Property

        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Mirrors ObjectGraph. Fields behind a gate that is not met are not assigned, so they keep
        ''' their current values instead of being reset.
        ''' </summary>
        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' A missing or unreadable type is passed None as its fallback, which then skips every
            ' other field.
            Me.AttachingDeviceType = Helper.ParseEnum(GetType(AttachingDeviceTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AttachingDeviceType"), AttachingDeviceTypes.None)
            If Me.AttachingDeviceType <> 0 Then
                Me.ThreadType = Helper.ParseEnum(GetType(ThreadTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ThreadType"), ThreadTypes.Unknown)
                ProcessNPTSize = ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProcessNPTSize", 0))
                ' UnionOption must be set before the HasUnionOrCoupling test below, because that
                ' test reads it.
                UnionOption = Helper.ParseEnum(GetType(UnionOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "UnionOption"), UnionOptions.None)
                If HasUnionOrCoupling Then
                    NippleOption = Helper.ParseEnum(GetType(NippleOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "NippleOption"), NippleOptions.None)
                    NippleLength = ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "NippleLength", 0))
                    Dim fittingMaterialCode = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FittingMaterialCode")
                    ' The looked-up item is stored first, because HasStandardMaterial reads it. If
                    ' it is not standard, the raw code is kept as the custom material name,
                    ' restoring what GetFittingMaterialCode wrote.
                    Me.FittingMaterialCatalogOption = GetFittingMaterialCatalogOptionByCode(fittingMaterialCode)
                    If Not HasStandardMaterial Then Me.OtherFittingMaterialName = fittingMaterialCode
                    Dim fittingPressureRatingCode = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FittingPressureRatingCode")
                    ' Same restore order as the material: set the item, test it, then keep the raw
                    ' code as the custom name when it is not standard.
                    Me.FittingPressureRatingCatalogOption = GetFittingPressureRatingCatalogOptionByCode(UnitStandards.English, fittingPressureRatingCode)
                    If Not HasStandardFittingPressureRating Then Me.OtherFittingPressureRatingName = fittingPressureRatingCode
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Values are distinct powers of two so they can be combined. GetTypeThreadTypes tests them
        ''' with HasFlag.
        ''' </summary>
        <Flags()>
        Public Enum ThreadRules
            None = 0
            Disabled_Single = 2
            Disabled_Double = 4
            Disabled_SingleReverse = 16
        End Enum

        ''' <summary>
        ''' Combinable bits tested with HasFlag by GetUnionOptionList and GetNippleOptionList.
        ''' </summary>
        <Flags()>
        Public Enum UnionNippleRules
            None = 0
            Required = 2
            Default_Union = 4
            Default_Coupling = 8
            Required_Union = 128
            Required_Coupling = 256
            Required_Nipple = 512
            Disabled_Union = 1024
            Disabled_Coupling = 2048
            Disabled_Nipple = 4096
        End Enum

        ''' <summary>
        ''' Combinable bits read by GetTypesList. ForBeadedTC overrides the individual disable bits
        ''' except DisableNone.
        ''' </summary>
        <Flags()>
        Public Enum AttachingDeviceRules
            None = 0
            DisableNone = 2
            DisableWelded_All = 4
            DisableWelded_Std = 8
            DisableCompression_All = 128
            DisableSpringLoaded_All = 16384
            DisableSpringLoaded_Std = 32768
            DisableSpringLoaded_Nipple = 65536
            DisableSpringLoaded_OilSeal = 131072
            DisableSpringLoaded_ThreadedRetainer = 262144
            DisableSpringLoaded_AdjustableSpring = 1048576
            DisableNipple = 2097152
            ForBeadedTC = 16777216
            ForBimetal = 33554432
        End Enum

    End Class

End Namespace
