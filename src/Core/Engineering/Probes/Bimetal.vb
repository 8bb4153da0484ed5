' Models one bimetal thermometer configuration, turns it into a catalogue part number for two
' brands, and supplies the choice lists a form can bind to. Each Get...List method builds
' GenericObject entries: the Id is the value to store back into a property (an enum member name, a
' numeric size or range text) and the Name is display text. Each Get...CatalogSymbol method reads
' one property of a Bimetal and returns that segment's code for the instance's Brand, or an empty
' string when the brand has no code. BuildPartNumber joins those segments in a brand-specific
' order, and GetCatalogOptions returns the same segments keyed by position. PartNumberDeterminable
' and GetTempRangeErrors check whether enough has been set and which combinations are refused.
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Probes

''' <summary>
''' Holds one thermometer setup and builds its catalogue part number from per-segment symbols. Those
''' symbols are defined only for LANDAVEL and Ashcroft; Brand Other is handled through its entered
''' part number.
''' </summary>
Public Class Bimetal
    Inherits ObjectBase

#Region "Enums"

    ''' <summary>
    ''' A new instance starts as LANDAVEL, since that member is 0.
    ''' </summary>
    Public Enum Brands
        LANDAVEL = 0
        Ashcroft = 10
        ''' <summary>
        ''' Other has no segment symbols. BuildPartNumber outputs NonLANDAVELPartNumber as it
        ''' stands, and PartNumberDeterminable checks BrandOther and that number instead of the
        ''' segment fields.
        ''' </summary>
        Other = 100
    End Enum

    ''' <summary>
    ''' Unknown is 0, so a new Bimetal has no connection style, and PartNumberDeterminable returns
    ''' False until one is set. ConnectionStyleIsAdjustable groups the two members in the 100 range.
    ''' </summary>
    Public Enum ConnectionStyles
        Unknown = 0
        Fixed = 10
        Fixed_UnionNipple = 11
        Adjustable = 100
        Adjustable_UnionNipple = 101
    End Enum

    ''' <summary>
    ''' AllAngle is 0 and so is the default. It is the only style whose symbol differs between the
    ''' two brands: A for LANDAVEL and E for Ashcroft.
    ''' </summary>
    Public Enum DialStyles
        AllAngle = 0
        Rear = 10
        RightAngle = 20
    End Enum

    ''' <summary>
    ''' Single_F and Single_C take the implicit values 0 and 1, so Single_F is the default. In the
    ''' dual types the named scale is the inner one. Only that scale's letter reaches the part
    ''' number, through GetMeasurementUnitTypeString_Inner.
    ''' </summary>
    Public Enum MeasurementUnitTypes
        Single_F
        Single_C
        Dual_F_Inner = 10
        Dual_C_Inner = 11
    End Enum

    ''' <summary>
    ''' Unknown (0) is never offered by GetOptionsList and maps to no symbol. SiliconeLiquidFilled
    ''' also feeds the Ashcroft dial-size segment and the liquid-fill rule in GetTempRangeErrors.
    ''' </summary>
    Public Enum Options
        Unknown = 0
        DualScale = 10
        DialMarking = 20
        SSTag = 30
        AcrylicWindow = 40
        SafetyGlass = 50
        Material_316SS = 60
        IndividualCalibration = 70
        SiliconeFree = 80
        Stem_375 = 90
        SiliconeLiquidFilled = 100
    End Enum

#End Region

#Region "Properties: Generated"

    ''' <summary>
    ''' Tells whether BuildPartNumber has the inputs it needs. For Brands.Other that means a
    ''' non-blank BrandOther and NonLANDAVELPartNumber, since those are all it outputs. For the
    ''' other brands it means dial size, connection style and temperature range. DialStyle,
    ''' StemLength, MeasurementUnitType and options are not examined, so a True result can still go
    ''' with a stem-length placeholder when StemLength is 0.
    ''' </summary>
    Public ReadOnly Property PartNumberDeterminable As Boolean
        Get
            If _brand = Brands.Other Then
                ' Both Other fields are trimmed first, so text made only of whitespace counts as
                ' missing.
                If String.IsNullOrEmpty(Trim(_brandOther)) Then
                    Return False
                ElseIf String.IsNullOrEmpty(Trim(_nonLANDAVELPartNumber)) Then
                    Return False
                End If
            Else
                ' Nothing for a Double is 0, so this rejects the unset default dial size. Any
                ' nonzero value passes, not only the listed 5 and 3.
                If _dialSize = Nothing Then Return False
                If _connectionStyle = ConnectionStyles.Unknown Then Return False
                ' TempRange is not trimmed, unlike the Other fields, so a value made only of
                ' whitespace is accepted here.
                If String.IsNullOrEmpty(_tempRange) Then Return False
            End If

            Return True
        End Get
    End Property

#End Region

#Region "Properties: Fundamental"

    Private _brand As Brands
    Public Property Brand() As Brands
        Get
            Return _brand
        End Get
        Set(ByVal value As Brands)
            _brand = value
        End Set
    End Property

    ''' <summary>
    ''' Free-text brand name, read only when Brand is Other (by GetBrandString and
    ''' PartNumberDeterminable).
    ''' </summary>
    Private _brandOther As String
    Public Property BrandOther() As String
        Get
            Return _brandOther
        End Get
        Set(ByVal value As String)
            _brandOther = value
        End Set
    End Property

    ''' <summary>
    ''' Gives a display name for the brand. For Other it combines the entered name and part number:
    ''' BrandOther "Model X" with NonLANDAVELPartNumber "123" gives "Model X (P/N: 123)". Otherwise
    ''' it reuses the Name from GetBrandObject, so the list label and this string stay in step.
    ''' </summary>
    Public Shared Function GetBrandString(ByVal bm As Bimetal) As String
        If bm.Brand = Brands.Other Then
            Return bm.BrandOther & " " & String.Format("(P/N: {0})", bm.NonLANDAVELPartNumber)
        Else
            Return GetBrandObject(bm.Brand).Name
        End If
    End Function

    Public Shared Function GetBrandList() As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        ' Enum.GetValues returns members in order of value, so the list reads LANDAVEL, Ashcroft,
        ' Other.
        For Each e As Brands In [Enum].GetValues(GetType(Brands))
            list.Add(GetBrandObject(e))
        Next

        Return list
    End Function

    ''' <summary>
    ''' Builds one list entry. The Id is the enum member name, which a caller can parse back into
    ''' Brands; the Name is display text. Ashcroft keeps its member name as its text, and the other
    ''' two members get fixed labels.
    ''' </summary>
    Public Shared Function GetBrandObject(ByVal brand As Brands) As GenericObject
        Dim dbVal = brand.ToString
        Dim text = brand.ToString

        Select Case brand
            Case Brands.LANDAVEL
                text = "LANDAVEL Southeast"
            Case Brands.Other
                text = "(Other)"
            Case Else
        End Select

        Return New GenericObject With {.Id = dbVal, .Name = text}
    End Function

    ''' <summary>
    ''' First segment of the part number. Other yields an empty string because its part number comes
    ''' whole from NonLANDAVELPartNumber.
    ''' </summary>
    Public Shared Function GetBrandCatalogSymbol(ByVal bm As Bimetal) As String
        Select Case bm.Brand
            Case Bimetal.Brands.LANDAVEL
                Return "9B"
            Case Bimetal.Brands.Ashcroft
                Return "9A"
            Case Else
                Return String.Empty
        End Select
    End Function

#End Region

#Region "Properties: Specific"

#Region "Dial"

    ''' <summary>
    ''' Entered part number, used as it stands by BuildPartNumber and shown by GetBrandString when
    ''' Brand is Other. It is ignored for the other brands.
    ''' </summary>
    Private _nonLANDAVELPartNumber As String
    Public Property NonLANDAVELPartNumber() As String
        Get
            Return _nonLANDAVELPartNumber
        End Get
        Set(ByVal value As String)
            _nonLANDAVELPartNumber = value
        End Set
    End Property


    Private _dialStyle As DialStyles
    Public Property DialStyle() As DialStyles
        Get
            Return _dialStyle
        End Get
        Set(ByVal value As DialStyles)
            _dialStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Lists every DialStyles member in value order (AllAngle, Rear, RightAngle). The brand only
    ''' changes the AllAngle label.
    ''' </summary>
    Public Shared Function GetDialStyleList(ByVal brand As Brands) As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        For Each e As DialStyles In [Enum].GetValues(GetType(DialStyles))
            list.Add(GetDialStyleObject(e, brand))
        Next

        Return list
    End Function

    ''' <summary>
    ''' The Id is the member name, and the text starts from TextUtil.GetParsedOnTitleCase of that
    ''' name. AllAngle is relabelled EveryAngle for Ashcroft. For any brand, AllAngle also gets the
    ''' " (Std)" suffix, which marks it as the default.
    ''' </summary>
    Public Shared Function GetDialStyleObject(ByVal dialStyle As DialStyles, ByVal brand As Brands) As GenericObject
        Dim dbVal = dialStyle.ToString
        Dim text = TextUtil.GetParsedOnTitleCase(dialStyle.ToString)

        Select Case dialStyle
            Case DialStyles.AllAngle
                text = If(brand = Brands.Ashcroft, "EveryAngle", text) & " (Std)"
            Case Else
        End Select

        Return New GenericObject With {.Id = dbVal, .Name = text}
    End Function

    ''' <summary>
    ''' Both brands use R for Rear and L for RightAngle; only AllAngle differs. A brand or style
    ''' with no case falls through to the empty string, so that segment simply drops out of the part
    ''' number.
    ''' </summary>
    Public Shared Function GetDialStyleCatalogSymbol(ByVal bm As Bimetal) As String
        Select Case bm.Brand
            Case Bimetal.Brands.LANDAVEL
                Select Case bm.DialStyle
                    Case DialStyles.AllAngle
                        Return "A"
                    Case DialStyles.Rear
                        Return "R"
                    Case DialStyles.RightAngle
                        Return "L"
                    Case Else
                End Select
            Case Bimetal.Brands.Ashcroft
                Select Case bm.DialStyle
                    Case DialStyles.AllAngle
                        Return "E"
                    Case DialStyles.Rear
                        Return "R"
                    Case DialStyles.RightAngle
                        Return "L"
                    Case Else
                End Select
            Case Else
        End Select

        Return String.Empty
    End Function


    ''' <summary>
    ''' Dial diameter as a number; GetDialSizesList offers 5 and 3. Zero means unset, which
    ''' PartNumberDeterminable rejects. GetTempRangeErrors tests for exactly 5.
    ''' </summary>
    Private _dialSize As Double
    Public Property DialSize() As Double
        Get
            Return _dialSize
        End Get
        Set(ByVal value As Double)
            _dialSize = value
        End Set
    End Property

    ''' <summary>
    ''' The Ids are the numbers a caller stores in DialSize. 5 comes first and is marked as
    ''' standard. Labels are always formatted with the English unit standard.
    ''' </summary>
    Public Shared Function GetDialSizesList() As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        list.Add(New GenericObject With {.Id = 5, .Name = Utilities.EngineeringUtil.GetDimensionString(Utilities.EngineeringUtil.UnitStandards.English, 5) & " (Std)"})
        list.Add(New GenericObject With {.Id = 3, .Name = Utilities.EngineeringUtil.GetDimensionString(Utilities.EngineeringUtil.UnitStandards.English, 3)})

        Return list
    End Function

    ''' <summary>
    ''' The Double is converted to text implicitly. For LANDAVEL, 5 gives "5". For Ashcroft a "0"
    ''' and a fill code follow: 5 with SiliconeLiquidFilled gives "50EL", and without it "50EI".
    ''' Because the fill is encoded here, GetSelectedOptionsCatalogSymbol leaves out the Ashcroft EL
    ''' option symbol so that it does not appear twice.
    ''' </summary>
    Public Shared Function GetDialSizeCatalogSymbol(ByVal bm As Bimetal) As String
        Select Case bm.Brand
            Case Brands.LANDAVEL
                Return bm.DialSize
            Case Brands.Ashcroft
                Return bm.DialSize & "0" & If(bm.HasSelectedOption(Options.SiliconeLiquidFilled), "EL", "EI")
            Case Else
        End Select

        Return String.Empty
    End Function

#End Region

#Region "Connection"

    ''' <summary>
    ''' Unknown, the default, makes PartNumberDeterminable return False. It is never offered by
    ''' GetConnectionStyleList.
    ''' </summary>
    Private _connectionStyle As ConnectionStyles
    Public Property ConnectionStyle() As ConnectionStyles
        Get
            Return _connectionStyle
        End Get
        Set(ByVal value As ConnectionStyles)
            _connectionStyle = value
        End Set
    End Property

    ''' <summary>
    ''' True only for Adjustable and Adjustable_UnionNipple; Unknown and both fixed styles give
    ''' False.
    ''' </summary>
    Public ReadOnly Property ConnectionStyleIsAdjustable As Boolean
        Get
            Select Case _connectionStyle
                Case ConnectionStyles.Adjustable, ConnectionStyles.Adjustable_UnionNipple
                    Return True
                Case Else
            End Select

            Return False
        End Get
    End Property

    ''' <summary>
    ''' The order comes from the Add calls, not from enum values, and Unknown is never added.
    ''' Brands.Other gets the same list as Brands.Ashcroft.
    ''' </summary>
    Public Shared Function GetConnectionStyleList(ByVal brand As Brands) As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        list.Add(GetConnectionStyleObject(ConnectionStyles.Fixed))
        list.Add(GetConnectionStyleObject(ConnectionStyles.Fixed_UnionNipple))
        ' Adjustable without union nipple is offered only for LANDAVEL. The Ashcroft symbol for it
        ' is empty.
        If brand = Brands.LANDAVEL Then
            list.Add(GetConnectionStyleObject(ConnectionStyles.Adjustable))
        End If
        list.Add(GetConnectionStyleObject(ConnectionStyles.Adjustable_UnionNipple))

        Return list
    End Function

    ''' <summary>
    ''' The Id is the member name. The two union-nipple members get readable labels; the rest show
    ''' their member name.
    ''' </summary>
    Public Shared Function GetConnectionStyleObject(ByVal connectionStyle As ConnectionStyles) As GenericObject
        Dim dbVal = connectionStyle.ToString
        Dim text = connectionStyle.ToString

        Select Case connectionStyle
            Case ConnectionStyles.Adjustable_UnionNipple
                text = "Adjustable w/union-nipple"
            Case ConnectionStyles.Fixed_UnionNipple
                text = "Fixed w/union-nipple"
            Case Else
        End Select

        Return New GenericObject With {.Id = dbVal, .Name = text}
    End Function

    ''' <summary>
    ''' For Brands.Ashcroft, Adjustable maps to an empty string. If that style is chosen anyway, the
    ''' segment vanishes and the part number runs straight from dial size to dial style. Unknown
    ''' gives an empty string for both brands.
    ''' </summary>
    Public Shared Function GetConnectionStyleCatalogSymbol(ByVal bm As Bimetal) As String
        Select Case bm.Brand
            Case Bimetal.Brands.LANDAVEL
                Select Case bm.ConnectionStyle
                    Case ConnectionStyles.Fixed
                        Return "G"
                    Case ConnectionStyles.Fixed_UnionNipple
                        Return "GN"
                    Case ConnectionStyles.Adjustable
                        Return "I"
                    Case ConnectionStyles.Adjustable_UnionNipple
                        Return "IN"
                    Case Else
                End Select
            Case Bimetal.Brands.Ashcroft
                Select Case bm.ConnectionStyle
                    Case Bimetal.ConnectionStyles.Fixed
                        Return "60"
                    Case Bimetal.ConnectionStyles.Fixed_UnionNipple
                        Return "42"
                    Case Bimetal.ConnectionStyles.Adjustable
                        Return String.Empty
                    Case Bimetal.ConnectionStyles.Adjustable_UnionNipple
                        Return "70"
                    Case Else
                End Select
            Case Else
        End Select

        Return String.Empty
    End Function

#End Region

#Region "Measurement"

    ''' <summary>
    ''' Stem length as a number. Any value of 0 or less makes BuildPartNumber and GetCatalogOptions
    ''' emit a placeholder instead of a stem symbol.
    ''' </summary>
    Private _stemLength As Double
    Public Property StemLength() As Double
        Get
            Return _stemLength
        End Get
        Set(ByVal value As Double)
            _stemLength = value
        End Set
    End Property

    ''' <summary>
    ''' The Ids are the eight fixed English values from 2.5 to 24, whatever unitStandard is passed.
    ''' Only the label is formatted for the requested standard, so StemLength always holds these
    ''' same numbers.
    ''' </summary>
    Public Shared Function GetStemLengthsList(ByVal unitStandard As Utilities.EngineeringUtil.UnitStandards) As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        Dim List_EnglishStandard As New List(Of Double)
        List_EnglishStandard.Add(2.5)
        List_EnglishStandard.Add(4)
        List_EnglishStandard.Add(6)
        List_EnglishStandard.Add(9)
        List_EnglishStandard.Add(12)
        List_EnglishStandard.Add(15)
        List_EnglishStandard.Add(18)
        List_EnglishStandard.Add(24)

        For Each entry In List_EnglishStandard
            list.Add(New GenericObject With {.Id = entry, .Name = Utilities.EngineeringUtil.GetDimensionString(unitStandard, entry)})
        Next

        Return list
    End Function

    ''' <summary>
    ''' Takes the brand and length directly rather than a Bimetal. The number is converted to text
    ''' implicitly: length 4 gives "L4" for LANDAVEL and "4" for Ashcroft. Other gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetStemLengthCatalogSymbol(ByVal brand As Brands, ByVal stemLength As Double) As String
        Select Case brand
            Case Brands.LANDAVEL
                Return "L" & stemLength
            Case Brands.Ashcroft
                Return stemLength
            Case Else
        End Select

        Return String.Empty
    End Function

#End Region

#Region "Options"

    ''' <summary>
    ''' Chosen options, in the order they were added. The constructor sets an empty list, and this
    ''' must not be set to Nothing, because HasSelectedOption, GetSelectedOptionsStringList and
    ''' GetSelectedOptionsCatalogSymbol use it without a check.
    ''' </summary>
    Private _selectedOptions As List(Of Options)
    Public Property SelectedOptions() As List(Of Options)
        Get
            Return _selectedOptions
        End Get
        Set(ByVal value As List(Of Options))
            _selectedOptions = value
        End Set
    End Property

    ''' <summary>
    ''' As the default property, bm(Options.DualScale) reads the same as
    ''' bm.HasSelectedOption(Options.DualScale). It is a linear search of SelectedOptions, and
    ''' GetDialSizeCatalogSymbol and GetTempRangeErrors depend on it.
    ''' </summary>
    Default Public ReadOnly Property HasSelectedOption(ByVal opt As Options) As Boolean
        Get
            Return _selectedOptions.Contains(opt)
        End Get
    End Property

    ''' <summary>
    ''' Member names of the selected options in stored order. For example, {DualScale, SSTag} gives
    ''' "DualScale" and "SSTag"; these match the Ids made by GetOptionObject.
    ''' </summary>
    Public ReadOnly Property GetSelectedOptionsStringList() As List(Of String)
        Get
            Dim list As New List(Of String)

            For Each e As Options In Me._selectedOptions
                list.Add(e.ToString)
            Next

            Return list
        End Get
    End Property

    ''' <summary>
    ''' Lists every option except Unknown, in value order from DualScale to SiliconeLiquidFilled.
    ''' </summary>
    Public Shared Function GetOptionsList() As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        For Each e As Options In [Enum].GetValues(GetType(Options))
            If Not e = Options.Unknown Then list.Add(GetOptionObject(e))
        Next

        Return list
    End Function

    ''' <summary>
    ''' The Id is the member name, and the text starts from TextUtil.GetParsedOnTitleCase of that
    ''' name. SSTag, Material_316SS and Stem_375 get explicit labels; Stem_375 uses the English
    ''' dimension format for 0.375.
    ''' </summary>
    Public Shared Function GetOptionObject(ByVal opt As Options) As GenericObject
        Dim dbVal = opt.ToString
        Dim text = TextUtil.GetParsedOnTitleCase(opt.ToString)

        Select Case opt
            Case Options.SSTag
                text = "SS Tag"
            Case Options.Material_316SS
                text = "316 SS"
            Case Options.Stem_375
                text = Utilities.EngineeringUtil.GetDimensionString(Utilities.EngineeringUtil.UnitStandards.English, 0.375) & " Stem"
            Case Else
        End Select

        Return New GenericObject With {.Id = dbVal, .Name = text}
    End Function

    ''' <summary>
    ''' Maps one option to its brand code: one character for LANDAVEL, two for Ashcroft. Unknown, or
    ''' any option under Brands.Other, gives an empty string.
    ''' </summary>
    Public Shared Function GetOptionCatalogSymbol(ByVal opt As Options, ByVal brand As Brands) As String
        Select Case brand
            Case Brands.LANDAVEL
                Select Case opt
                    Case Options.AcrylicWindow : Return "P"
                    Case Options.DialMarking : Return "M"
                    Case Options.DualScale : Return "D"
                    Case Options.IndividualCalibration : Return "5"
                    Case Options.Material_316SS : Return "K"
                    Case Options.SafetyGlass : Return "S"
                    Case Options.SiliconeFree : Return "C"
                    Case Options.SiliconeLiquidFilled : Return "L"
                    Case Options.SSTag : Return "1"
                    Case Options.Stem_375 : Return "A"
                    Case Else
                End Select
            Case Brands.Ashcroft
                Select Case opt
                    Case Options.AcrylicWindow : Return "PD"
                    Case Options.DialMarking : Return "DM"
                    Case Options.DualScale : Return "CS"
                    Case Options.IndividualCalibration : Return "C4"
                    Case Options.Material_316SS : Return "YW"
                    Case Options.SafetyGlass : Return "SG"
                    Case Options.SiliconeFree : Return "S1"
                    Case Options.SiliconeLiquidFilled : Return "EL"
                    Case Options.SSTag : Return "NH"
                    Case Options.Stem_375 : Return "3B"
                    Case Else
                End Select
            Case Else
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Joins with no delimiter. BuildPartNumber appends this form, while GetCatalogOptions calls
    ''' the two-argument overload with "*".
    ''' </summary>
    Public Shared Function GetSelectedOptionsCatalogSymbol(ByVal bm As Bimetal) As String
        Return GetSelectedOptionsCatalogSymbol(bm, String.Empty)
    End Function

    ''' <summary>
    ''' Walks SelectedOptions once and collects one symbol per entry. For Brands.Ashcroft with only
    ''' SiliconeLiquidFilled selected, the list stays empty and the result is an empty string. The Z
    ''' rule below is limited to LANDAVEL and tests the option count, not the collected symbols.
    ''' </summary>
    Public Shared Function GetSelectedOptionsCatalogSymbol(ByVal bm As Bimetal, ByVal delimiter As String) As String
        Dim list As New List(Of String)

        For Each opt In bm.SelectedOptions
            Dim bInclude = True

            ' Check special cases for excluding the catalog symbol in the part number:
            If bm.Brand = Brands.Ashcroft And opt = Options.SiliconeLiquidFilled Then
                bInclude = False
            End If

            ' If we've indicated that the option should be included, then add it to the list:
            If bInclude Then
                list.Add(GetOptionCatalogSymbol(opt, bm.Brand))
            End If
        Next

        ' LANDAVEL needs a symbol in the option position, so "Z" is used when no option is
        ' selected. Ashcroft gets nothing in that position.
        If bm.Brand = Brands.LANDAVEL And bm.SelectedOptions.Count = 0 Then
            list.Add("Z")
        End If

        ' Symbols keep the order of SelectedOptions, and duplicates are not removed. Example for
        ' LANDAVEL with DualScale then SSTag: "D1" with no delimiter, or "D*1" with "*".
        Return TextUtil.JoinFromListOfString(list, delimiter)
    End Function

#End Region

#Region "Temperature"

    ''' <summary>
    ''' Chooses the dial scale or scales. It decides which list GetTempRangeList returns and which
    ''' letter ends the temperature segment.
    ''' </summary>
    Private _measurementUnitType As MeasurementUnitTypes
    Public Property MeasurementUnitType() As MeasurementUnitTypes
        Get
            Return _measurementUnitType
        End Get
        Set(ByVal value As MeasurementUnitTypes)
            _measurementUnitType = value
        End Set
    End Property

    ''' <summary>
    ''' Lists members in value order (Single_F, Single_C, Dual_F_Inner, Dual_C_Inner), each labelled
    ''' with degree symbols.
    ''' </summary>
    Public Shared Function GetMeasurementUnitTypeList() As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        For Each e As MeasurementUnitTypes In [Enum].GetValues(GetType(MeasurementUnitTypes))
            list.Add(GetMeasurementUnitTypeObject(e))
        Next

        Return list
    End Function

    Public Shared Function GetMeasurementUnitTypeObject(ByVal measurementUnitType As MeasurementUnitTypes) As GenericObject
        Dim dbVal = measurementUnitType.ToString
        ' List labels use the form with the degree symbol.
        Dim text = GetMeasurementUnitTypeString(measurementUnitType, True)

        Return New GenericObject With {.Id = dbVal, .Name = text}
    End Function

    ''' <summary>
    ''' Describes the whole scale, naming the inner scale first for the dual types. With
    ''' includeDegreeSymbol False, Dual_F_Inner gives "F (Inner) C (Outer)". An undefined value
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function GetMeasurementUnitTypeString(ByVal measurementUnitType As MeasurementUnitTypes, ByVal includeDegreeSymbol As Boolean) As String
        Dim s = If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty)
        Select Case measurementUnitType
            Case MeasurementUnitTypes.Single_F : Return s & "F"
            Case MeasurementUnitTypes.Single_C : Return s & "C"
            Case MeasurementUnitTypes.Dual_F_Inner : Return s & "F (Inner) " & s & "C (Outer)"
            Case MeasurementUnitTypes.Dual_C_Inner : Return s & "C (Inner) " & s & "F (Outer)"
            Case Else
        End Select

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns only the letter of the inner or single scale, so Single_F and Dual_F_Inner both give
    ''' "F". GetTempRangeCatalogSymbol passes False, so no degree symbol enters the part number.
    ''' </summary>
    Public Shared Function GetMeasurementUnitTypeString_Inner(ByVal measurementUnitType As MeasurementUnitTypes, ByVal includeDegreeSymbol As Boolean) As String
        Dim s = If(includeDegreeSymbol, TextUtil.SYMBOL_DEGREES, String.Empty)
        Select Case measurementUnitType
            Case MeasurementUnitTypes.Single_F, MeasurementUnitTypes.Dual_F_Inner : Return s & "F"
            Case MeasurementUnitTypes.Single_C, MeasurementUnitTypes.Dual_C_Inner : Return s & "C"
            Case Else
        End Select

        Return String.Empty
    End Function

    '------------------------------------------------------------------------------------------------------------

    Private _tempRange As String
    ''' <summary>
    ''' Holds a range Id from GetTempRangeList: "lo/hi" for a single scale, "inner|outer" for a dual
    ''' scale. GetTempRangeErrors compares its derived symbol with literal strings, so the stored
    ''' text must match those Ids exactly.
    ''' </summary>
    Public Property TempRange() As String
        Get
            Return _tempRange
        End Get
        Set(ByVal value As String)
            _tempRange = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the text before the pipe and appends the inner scale letter. Dual_F_Inner with
    ''' "0/200|-20/93" gives "0/200F", and Single_C with "0/100" gives "0/100C". LANDAVEL wraps this
    ''' in parentheses; Ashcroft does not.
    ''' </summary>
    Public Shared Function GetTempRangeCatalogSymbol(ByVal bm As Bimetal) As String
        Dim s = TextUtil.LeftTo(bm.TempRange, "|")

        ' For an undefined unit type the letter is empty, so the symbol has no suffix and no rule
        ' in GetTempRangeErrors can match it.
        s &= GetMeasurementUnitTypeString_Inner(bm.MeasurementUnitType, False)

        Return s
    End Function

    ''' <summary>
    ''' Returns fixed ranges for the given unit type; a value outside the four cases gives an empty
    ''' list. Each Id is what TempRange stores. For the dual types the Id holds the inner range, a
    ''' pipe, then the outer range. The Name shows the inner range with its unit, then the outer
    ''' range in parentheses.
    ''' </summary>
    Public Shared Function GetTempRangeList(ByVal measurementUnitType As MeasurementUnitTypes, ByVal dialSize As Double) As List(Of GenericObject)
        Dim list As New List(Of GenericObject)

        Select Case measurementUnitType
            Case MeasurementUnitTypes.Single_C
                list.Add(New GenericObject With {.Id = "-50/50", .Name = "-50/50" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-50/180", .Name = "-50/180" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-40/100", .Name = "-40/100" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-40/160", .Name = "-40/160" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-30/70", .Name = "-30/70" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-20/180", .Name = "-20/180" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-10/50", .Name = "-10/50" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "-10/110", .Name = "-10/110" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/50", .Name = "0/50" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/60", .Name = "0/60" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/100", .Name = "0/100" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/120", .Name = "0/120" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/150", .Name = "0/150" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/200", .Name = "0/200" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/250", .Name = "0/250" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/300", .Name = "0/300" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "10/150", .Name = "10/150" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/400", .Name = "0/400" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "0/500", .Name = "0/500" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "50/450", .Name = "50/450" & TextUtil.SYMBOL_DEGREES & "C"})
                list.Add(New GenericObject With {.Id = "100/500", .Name = "100/500" & TextUtil.SYMBOL_DEGREES & "C"})

            Case MeasurementUnitTypes.Single_F
                list.Add(New GenericObject With {.Id = "-100/100", .Name = "-100/100" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "-80/120", .Name = "-80/120" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "-50/200", .Name = "-50/200" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "-50/250", .Name = "-50/250" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "-40/120", .Name = "-40/120" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "-40/160", .Name = "-40/160" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "-20/120", .Name = "-20/120" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/100", .Name = "0/100" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/150", .Name = "0/150" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/200", .Name = "0/200" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/250", .Name = "0/250" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/300", .Name = "0/300" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/500", .Name = "0/500" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "20/120", .Name = "20/120" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "30/130", .Name = "30/130" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "30/240", .Name = "30/240" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "50/300", .Name = "50/300" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "50/400", .Name = "50/400" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "50/550", .Name = "50/550" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "0/700", .Name = "0/700" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "100/800", .Name = "100/800" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "150/750", .Name = "150/750" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "200/700", .Name = "200/700" & TextUtil.SYMBOL_DEGREES & "F"})
                list.Add(New GenericObject With {.Id = "200/1000", .Name = "200/1000" & TextUtil.SYMBOL_DEGREES & "F"})

            ' These Ids start with the Celsius range, so the entry "0/100|30/210" yields the
            ' symbol "0/100C".
            Case MeasurementUnitTypes.Dual_C_Inner
                list.Add(New GenericObject With {.Id = "-50/50|-50/120", .Name = "-50/50" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(-50/120" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-50/180|-50/350", .Name = "-50/180" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(-50/350" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-40/100|-40/210", .Name = "-40/100" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(-40/210" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-40/160|-40/320", .Name = "-40/160" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(-40/320" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-30/70|-20/160", .Name = "-30/70" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(-20/160" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-20/180|0/350", .Name = "-20/180" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(0/350" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-20/120|0/250", .Name = "-20/120" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(0/250" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-10/50|20/120", .Name = "-10/50" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(20/120" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "-10/110|20/230", .Name = "-10/110" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(20/230" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/60|30/140", .Name = "0/60" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/140" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/100|30/210", .Name = "0/100" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/210" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/120|30/250", .Name = "0/120" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/250" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/150|30/300", .Name = "0/150" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/300" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/200|30/400", .Name = "0/200" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/400" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/250|30/480", .Name = "0/250" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/480" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/300|30/570", .Name = "0/300" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/570" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "10/150|50/300", .Name = "10/150" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(50/300" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/400|30/750", .Name = "0/400" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/750" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "0/500|30/930", .Name = "0/500" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(30/930" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "50/450|120/840", .Name = "50/450" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(120/840" & TextUtil.SYMBOL_DEGREES & "F)"})
                list.Add(New GenericObject With {.Id = "100/500|220/930", .Name = "100/500" & TextUtil.SYMBOL_DEGREES & "C" & " " & "(220/930" & TextUtil.SYMBOL_DEGREES & "F)"})

            Case MeasurementUnitTypes.Dual_F_Inner
                list.Add(New GenericObject With {.Id = "-100/100|-70/40", .Name = "-100/100" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-70/40" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "-80/120|-60/50", .Name = "-80/120" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-60/50" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "-50/200|-40/93", .Name = "-50/200" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-40/93" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "-50/250|-40/120", .Name = "-50/250" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-40/120" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "-40/160|-40/70", .Name = "-40/160" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-40/70" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "-20/120|-30/50", .Name = "-20/120" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-30/50" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/100|-20/40", .Name = "0/100" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/40" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/150|-20/65", .Name = "0/150" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/65" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/200|-20/93", .Name = "0/200" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/93" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/250|-20/120", .Name = "0/250" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/120" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/300|-20/150", .Name = "0/300" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/150" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/350|-20/170", .Name = "0/350" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/170" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/500|-20/260", .Name = "0/500" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/260" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "20/120|-5/50", .Name = "20/120" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-5/50" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "30/130|0/55", .Name = "30/130" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(0/55" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "30/240|0/115", .Name = "30/240" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(0/115" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "50/300|10/150", .Name = "50/300" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(10/150" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "50/400|10/200", .Name = "50/400" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(10/200" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "50/550|10/290", .Name = "50/550" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(10/290" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "0/700|-20/370", .Name = "0/700" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(-20/370" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "100/800|50/430", .Name = "100/800" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(50/430" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "150/750|65/395", .Name = "150/750" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(65/395" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "200/700|100/370", .Name = "200/700" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(100/370" & TextUtil.SYMBOL_DEGREES & "C)"})
                list.Add(New GenericObject With {.Id = "200/1000|100/550", .Name = "200/1000" & TextUtil.SYMBOL_DEGREES & "F" & " " & "(100/550" & TextUtil.SYMBOL_DEGREES & "C)"})

        End Select

        Return list
    End Function

    ''' <summary>
    ''' Returns one message per broken rule, or an empty list when the combination is allowed; Brand
    ''' is not consulted. Every rule compares ts, the derived range symbol, with literal strings. So
    ''' ts ends in "C" for the Celsius types and in "F" for the Fahrenheit types, and only the inner
    ''' range matters.
    ''' </summary>
    Public Function GetTempRangeErrors() As List(Of String)
        Dim list As New List(Of String)

        Dim ts = Bimetal.GetTempRangeCatalogSymbol(Me)

        ' Options:

        If HasSelectedOption(Options.SiliconeLiquidFilled) Then
            ' Liquid fill is refused for the coldest ranges of each scale: -50/50C and -50/180C,
            ' and four Fahrenheit ranges down to -50/250F.
            Dim bInvalid = False

            Select Case Me.MeasurementUnitType
                Case MeasurementUnitTypes.Single_C, MeasurementUnitTypes.Dual_C_Inner
                    If ts = "-50/50C" OrElse ts = "-50/180C" Then
                        bInvalid = True
                    Else
                    End If
                Case MeasurementUnitTypes.Single_F, MeasurementUnitTypes.Dual_F_Inner
                    If ts = "-100/100F" OrElse ts = "-80/120F" OrElse ts = "-50/200F" OrElse ts = "-50/250F" Then
                        bInvalid = True
                    Else
                    End If
                Case Else
            End Select
            If bInvalid Then
                list.Add("Liquid filled option not available for the selected temperature range.")
            End If
        End If

        ' Dial Style and Size
        Dim bDialSize5 = False
        ' First dial-size rule: it applies only to AllAngle and RightAngle (not Rear) with a dial
        ' other than 5. Example: RightAngle, dial 3, Single_F, "30/130" gives ts "30/130F" and the
        ' first message.
        If Me.DialStyle = DialStyles.AllAngle Or Me.DialStyle = DialStyles.RightAngle Then
            If Not Me.DialSize = 5 Then
                Select Case Me.MeasurementUnitType
                    Case MeasurementUnitTypes.Single_C, MeasurementUnitTypes.Dual_C_Inner
                        If ts = "0/50C" Then
                            bDialSize5 = True
                        Else
                        End If
                    Case MeasurementUnitTypes.Single_F, MeasurementUnitTypes.Dual_F_Inner
                        If ts = "-20/120F" OrElse ts = "20/120F" OrElse ts = "30/130F" Then
                            bDialSize5 = True
                        Else
                        End If
                    Case Else
                End Select
                If bDialSize5 Then
                    list.Add("Dial size must be 5"" for All Angle and Right Angle Mounts and the selected temperature range.")
                End If
            End If
        End If

        ' The second rule applies to every dial style, but runs only when the first did not fire,
        ' so at most one dial-size message is added. Example: Rear, dial 3, Dual_C_Inner,
        ' "0/400|30/750" gives ts "0/400C" and the second message. A dial of 5 skips both rules.
        If Not bDialSize5 And Not Me.DialSize = 5 Then
            Select Case Me.MeasurementUnitType
                Case MeasurementUnitTypes.Single_C, MeasurementUnitTypes.Dual_C_Inner
                    If ts = "0/400C" OrElse ts = "0/500C" OrElse ts = "50/450C" OrElse ts = "100/500C" Then
                        bDialSize5 = True
                    Else
                    End If
                Case MeasurementUnitTypes.Single_F, MeasurementUnitTypes.Dual_F_Inner
                    If ts = "0/700F" OrElse ts = "100/800F" OrElse ts = "150/750F" OrElse ts = _
                        "200/700F" OrElse ts = "200/1000F" Then
                        bDialSize5 = True
                    Else
                    End If
                Case Else
            End Select
            If bDialSize5 Then
                list.Add("Dial size must be 5"" for the selected temperature range.")
            End If
        End If

        Return list
    End Function

#End Region

#End Region

#Region "Methods"

    Public Sub New()
        ' Starting with an empty list lets HasSelectedOption and the option symbols work before
        ' any option is chosen. It also gives LANDAVEL its "Z" option symbol.
        _selectedOptions = New List(Of Options)
    End Sub

    ''' <summary>
    ''' Instance shortcut to the shared BuildPartNumber for this object.
    ''' </summary>
    Public Function BuildPartNumber() As String
        Return BuildPartNumber(Me)
    End Function

    ''' <summary>
    ''' Returns the same segments as BuildPartNumber, keyed by position "1" to "7" in each brand's
    ''' own order. The keys therefore do not name the same field for both brands: key "2" is dial
    ''' style for LANDAVEL but dial size for Ashcroft. Options are joined with "*" here, unlike in
    ''' the part number. Brands.Other returns an empty dictionary.
    ''' </summary>
    Public Shared Function GetCatalogOptions(ByVal bm As Bimetal) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)

        Select Case bm.Brand
            Case Brands.LANDAVEL
                dict.Add("1", GetBrandCatalogSymbol(bm))
                dict.Add("2", GetDialStyleCatalogSymbol(bm))
                dict.Add("3", GetDialSizeCatalogSymbol(bm))
                dict.Add("4", GetConnectionStyleCatalogSymbol(bm))
                ' A StemLength of 0 (the default) or any negative value produces the placeholder
                ' text instead of a symbol.
                If bm.StemLength > 0 Then
                    dict.Add("5", GetStemLengthCatalogSymbol(bm.Brand, bm.StemLength))
                Else
                    dict.Add("5", "<<Bimetal_StemLength_Symbol>>")
                End If
                dict.Add("6", GetSelectedOptionsCatalogSymbol(bm, "*"))
                ' Only the LANDAVEL part number wraps the range in parentheses.
                dict.Add("7", "(" & GetTempRangeCatalogSymbol(bm) & ")")
            Case Brands.Ashcroft
                dict.Add("1", GetBrandCatalogSymbol(bm))
                dict.Add("2", GetDialSizeCatalogSymbol(bm))
                dict.Add("3", GetConnectionStyleCatalogSymbol(bm))
                dict.Add("4", GetDialStyleCatalogSymbol(bm))
                If bm.StemLength > 0 Then
                    dict.Add("5", GetStemLengthCatalogSymbol(bm.Brand, bm.StemLength))
                Else
                    dict.Add("5", "<<Bimetal_StemLength_Symbol>>")
                End If
                dict.Add("6", GetSelectedOptionsCatalogSymbol(bm, "*"))
                dict.Add("7", GetTempRangeCatalogSymbol(bm))
        End Select

        Return dict
    End Function

    ''' <summary>
    ''' There are no separators between segments. Example for LANDAVEL, All Angle, 5", Fixed, 4"
    ''' stem, no options, 0/200 Single_F: "9B" "A" "5" "G" "L4" "Z" "(0/200F)" gives
    ''' "9BA5GL4Z(0/200F)". The same setup for Ashcroft gives "9A" "50EI" "60" "E" "4" "" "0/200F",
    ''' which is "9A50EI60E40/200F".
    ''' </summary>
    Public Shared Function BuildPartNumber(ByVal bm As Bimetal) As String
        Dim pn As New Text.StringBuilder

        ' Segment order differs by brand: LANDAVEL puts dial style before size and connection, and
        ' Ashcroft puts it after them.
        Select Case bm.Brand
            Case Brands.LANDAVEL
                pn.Append(GetBrandCatalogSymbol(bm))
                pn.Append(GetDialStyleCatalogSymbol(bm))
                pn.Append(GetDialSizeCatalogSymbol(bm))
                pn.Append(GetConnectionStyleCatalogSymbol(bm))
                If bm.StemLength > 0 Then
                    pn.Append(GetStemLengthCatalogSymbol(bm.Brand, bm.StemLength))
                Else
                    ' When no stem length is set, this placeholder text ends up inside the part
                    ' number. PartNumberDeterminable does not look at StemLength, so it still
                    ' returns True in that case.
                    pn.Append("<<Bimetal_StemLength_Symbol>>")
                End If
                pn.Append(GetSelectedOptionsCatalogSymbol(bm))
                pn.Append("(" & GetTempRangeCatalogSymbol(bm) & ")")
            Case Brands.Ashcroft
                pn.Append(GetBrandCatalogSymbol(bm))
                pn.Append(GetDialSizeCatalogSymbol(bm))
                pn.Append(GetConnectionStyleCatalogSymbol(bm))
                pn.Append(GetDialStyleCatalogSymbol(bm))
                If bm.StemLength > 0 Then
                    pn.Append(GetStemLengthCatalogSymbol(bm.Brand, bm.StemLength))
                Else
                    pn.Append("<<Bimetal_StemLength_Symbol>>")
                End If
                pn.Append(GetSelectedOptionsCatalogSymbol(bm))
                ' The range is not wrapped in parentheses for Ashcroft.
                pn.Append(GetTempRangeCatalogSymbol(bm))
            Case Brands.Other
                ' The entered number is used as it stands, and none of the segment properties are
                ' read for Other.
                pn.Append(bm.NonLANDAVELPartNumber)
            ' An undefined Brands value appends nothing, so the result is an empty string.
            Case Else
        End Select

        Return pn.ToString
    End Function

#End Region

End Class

End Namespace
