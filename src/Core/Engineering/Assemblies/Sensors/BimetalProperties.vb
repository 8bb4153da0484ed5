' Holds the settings of a bimetal thermometer (brand, dial, connection and stem) and turns them
' into pick lists, readable descriptions, numbered catalog part-number options and a JSON graph.
' Most members are Shared functions that take an instance as bm and switch on its Brand, because
' each brand maps the same setting to different names and symbols. GetCatalogOptions is the entry
' point that collects the per-setting CatalogOption builders into numbered positions. The
' temperature range list is rebuilt from the current scale, fill, style and size on every lookup,
' so TempRangeObject, the size 5 and liquid fill rules and the range symbol all depend on those
' fields being set first. ObjectGraph and FillFromObjectGraph save and load the settings by enum
' names, with the dial fields nested in their own sub-object.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil

Namespace Core.Engineering.Assemblies.Sensors

  <Serializable()>
  Public Class BimetalProperties
    Inherits EngineeringObject

    ''' <summary>
    ''' Creates an empty stem material so that a new instance has a non-null StemMaterial;
    ''' GetBimetalOptionsCatalogOption reads StemMaterial.Name and ObjectGraph calls
    ''' StemMaterial.ObjectGraph with no null check.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me._stemMaterial = New Materials.Material
    End Sub

#Region " Brand "

    ''' <summary>
    ''' LANDAVEL is 0, so it is the brand of a new instance. Other is left out of pick lists and has
    ''' no catalog symbol.
    ''' </summary>
    Public Enum Brands
      LANDAVEL
      Ashcroft = 10
      Other = 10000
    End Enum

    Private _brand As Brands
    ''' <summary>
    ''' Brand selects which mapping each Shared lookup below uses. For Other, the style and
    ''' connection lookups find no case and return empty names and symbols, the dial size symbol
    ''' becomes "X", the stem length symbol is empty, and GetCatalogOptions emits only the brand
    ''' position.
    ''' </summary>
    Public Property Brand() As Brands
      Get
        Return Me._brand
      End Get
      Set(ByVal value As Brands)
        Me._brand = value
      End Set
    End Property

    ''' <summary>
    ''' Free-text brand name that only matters when Brand is Other: GetBrandString shows it, and
    ''' ObjectGraph writes it only in that case.
    ''' </summary>
    Private _brandOther As String
    Public Property BrandOther() As String
      Get
        Return Me._brandOther
      End Get
      Set(ByVal value As String)
        Me._brandOther = value
      End Set
    End Property

    ''' <summary>
    ''' For Other, the free-text brand and the part number are combined, so BrandOther "Custom" with
    ''' part number "123" gives "Custom (P/N: 123)". Every other brand uses the display name from
    ''' GetBrandObject, so LANDAVEL gives "LANDAVEL Southeast" and Ashcroft gives its enum name.
    ''' </summary>
    Public Shared Function GetBrandString(ByVal bm As BimetalProperties) As String
      If bm.Brand = Brands.Other Then
        Return $"{bm.BrandOther} (P/N: {bm.NonLANDAVELPartNumber})"
      End If
      Return GetBrandObject(bm.Brand).Name
    End Function

    ''' <summary>
    ''' Enum.GetValues returns the members in ascending value order, so the list is LANDAVEL then
    ''' Ashcroft. Other is skipped so that it is never offered as a choice, and any new brand member
    ''' appears here without further changes.
    ''' </summary>
    Public Shared Function GetBrandList() As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)

      For Each brand As Brands In [Enum].GetValues(GetType(Brands))
        If brand = Brands.Other Then
          Continue For
        End If
        result.Add(GetBrandObject(brand))
      Next

      Return result
    End Function

    ''' <summary>
    ''' Id is always the enum name, the same text ObjectGraph stores for Brand. Only the display
    ''' Name is overridden, and only for LANDAVEL and Other; Ashcroft keeps its enum name as its
    ''' label.
    ''' </summary>
    Public Shared Function GetBrandObject(ByVal brand As Brands) As Shenker.Library.GenericObject
      Dim id As String = brand.ToString
      Dim name As String = brand.ToString
      Select Case brand
        Case Brands.LANDAVEL
          name = "LANDAVEL Southeast"
        Case Brands.Other
          name = "(Other)"
      End Select
      Return New Shenker.Library.GenericObject With {.Id = id, .Name = name}
    End Function

    Public Shared Function GetBrandCatalogSymbol(ByVal bm As BimetalProperties) As String
      ' Any brand without a case, including Other, keeps the empty result. GetBrandCatalogOption
      ' then adds its prefix to it.
      Dim result As String = String.Empty
      Select Case bm.Brand
        Case Brands.LANDAVEL
          result = "B"
        Case Brands.Ashcroft
          result = "A"
      End Select
      Return result
    End Function

    Public Shared Function GetBrandCatalogOption(ByVal optionId As String, ByVal bm As BimetalProperties) As CatalogOption
      Dim result As New CatalogOption(optionId)
      ' The symbol is prefixed with "9": LANDAVEL gives "9B", Ashcroft "9A", and Other just "9".
      Dim brandCatalogSymbol As String = $"9{GetBrandCatalogSymbol(bm)}"
      ' The option holds exactly one item, labelled "Brand", whose symbol is the prefixed brand
      ' letter. The other position builders follow the same one-item pattern.
      Dim cci As New CatalogOptionItem("Brand", brandCatalogSymbol)
      result.Items.Add(cci)
      Return result
    End Function

#End Region

#Region " NonLANDAVELPartNumber "

    Private _nonLANDAVELPartNumber As String
    Public Property NonLANDAVELPartNumber() As String
      Get
        Return Me._nonLANDAVELPartNumber
      End Get
      Set(ByVal value As String)
        Me._nonLANDAVELPartNumber = value
      End Set
    End Property

#End Region

#Region " Dial "

    ''' <summary>
    ''' Joins the dial attributes with commas into one phrase. The parts are the brand-specific
    ''' style name, the size in English units, the window and the fill when they are not their zero
    ''' member, and finally the scale label, with the range name appended when TempRange is set. For
    ''' example, a LANDAVEL AllAngle dial with default window, no fill, Single_F and a listed range
    ''' "0/250" yields "All Angle", the size text, then "Scale: Single (°F) 0/250°F".
    ''' </summary>
    Public Shared Function GetDialDescription(ByVal displaySettings As DisplaySettings, ByVal bm As BimetalProperties) As String
      Dim result As New List(Of String)
      result.Add(GetDialStyleObject(bm.DialStyle, bm.Brand).Name)
      result.Add(GetDimensionString_Precise(UnitStandards.English, bm.DialSize))
      ' HeavyDutyGlass and None are both value 0, so the default window and the no-fill case are
      ' left out of the phrase entirely.
      If Not bm.DialWindowType = 0 Then
        result.Add(GetDialWindowTypeString(bm.DialWindowType))
      End If
      If Not bm.DialFillType = 0 Then
        result.Add($"Fill: {GetDialFillTypeString(bm.DialFillType)}")
      End If
      ' TempRangeString falls back to the raw TempRange text when the range is not in the current
      ' list, so a range that the current settings no longer offer still prints, only without
      ' degree signs.
      result.Add($"Scale: {GetDialScaleTypeString(bm.DialScaleType, True)}{If(Not String.IsNullOrEmpty(bm.TempRange), $" {bm.TempRangeString}", String.Empty)}")
      Return Shenker.Library.Utilities.TextUtil.JoinFromListOfString(result, ", ")
    End Function

    ''' <summary>
    ''' Builds the nested "Dial" object that ObjectGraph stores. FillFromObjectGraph reads the same
    ''' key names back (Style, StyleOther, Size, WindowType, FillType, ScaleType, TempRange), so
    ''' renaming a key here also requires renaming it there. Enum values are written as names.
    ''' </summary>
    Public ReadOnly Property DialObjectGraph As Newtonsoft.Json.Linq.JObject
      Get
        Dim result As New Newtonsoft.Json.Linq.JObject
        result("Style") = DialStyle.ToString
        ' StyleOther is written only for the Other style, while loading reads StyleOther whether
        ' or not the style is Other.
        If DialStyle = DialStyles.Other Then
          result("StyleOther") = DialStyle_Other
        End If
        result("Size") = DialSize
        result("WindowType") = DialWindowType.ToString
        result("FillType") = DialFillType.ToString
        result("ScaleType") = DialScaleType.ToString
        result("TempRange") = TempRange

        Return result
      End Get
    End Property

#Region " DialStyle "

    ''' <summary>
    ''' Enum.GetValues returns the members by value, so GetDialStyleList shows AllAngle, Rear and
    ''' RightAngle in that order. Saved graphs store names, so the numbers themselves are never
    ''' persisted.
    ''' </summary>
    Public Enum DialStyles
      AllAngle
      Rear = 10
      RightAngle = 20
      Other = 10000
    End Enum

    Private _dialStyle As DialStyles
    Public Property DialStyle() As DialStyles
      Get
        Return Me._dialStyle
      End Get
      Set(ByVal value As DialStyles)
        Me._dialStyle = value
      End Set
    End Property

    ''' <summary>
    ''' Free text used when DialStyle is Other. It becomes the description of the "X" style item in
    ''' the catalog option, and it goes into the dial graph only for that style.
    ''' </summary>
    Private _dialStyle_Other As String
    Public Property DialStyle_Other() As String
      Get
        Return Me._dialStyle_Other
      End Get
      Set(ByVal value As String)
        Me._dialStyle_Other = value
      End Set
    End Property

    ''' <summary>
    ''' Other is skipped, so a free-text style is never offered in the list. Names come from the
    ''' brand mapping, so for brand Other every entry has an empty name, because
    ''' GetDialStyleCatalogOptionItem has no case for that brand.
    ''' </summary>
    Public Shared Function GetDialStyleList(ByVal brand As Brands) As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)

      For Each dialStyle As DialStyles In [Enum].GetValues(GetType(DialStyles))
        If dialStyle = DialStyles.Other Then
          Continue For
        End If
        result.Add(GetDialStyleObject(dialStyle, brand))
      Next

      Return result
    End Function

    ''' <summary>
    ''' Maps a style to its display name and part-number letter for each brand. Ashcroft has no case
    ''' for DialStyles.Other, so that pairing, like every style under brand Other, returns an item
    ''' with an empty name and symbol. Rear and RightAngle use the same letters R and L for both
    ''' brands, while AllAngle differs, giving A for LANDAVEL and E for Ashcroft. Code, ShortName
    ''' and Description are left empty.
    ''' </summary>
    Public Shared Function GetDialStyleCatalogOptionItem(ByVal dialStyle As DialStyles, ByVal brand As Brands) As CatalogOptionItem
      Dim id As String = String.Empty
      Dim catalogSymbol As String = String.Empty
      Dim name As String = String.Empty
      Dim shortName As String = String.Empty
      Dim description As String = String.Empty
      Dim attributes As String = String.Empty

      Select Case brand
        Case Brands.LANDAVEL

          Select Case dialStyle
            Case DialStyles.Other
              name = "(Other)"
              catalogSymbol = "X"
            Case DialStyles.AllAngle
              name = "All Angle"
              catalogSymbol = "A"
            Case DialStyles.Rear
              name = "Rear Mount"
              catalogSymbol = "R"
            Case DialStyles.RightAngle
              name = "Right Angle Mount"
              catalogSymbol = "L"
          End Select

        Case Brands.Ashcroft

          Select Case dialStyle
            Case DialStyles.AllAngle
              name = "Everyangle (TM)"
              catalogSymbol = "E"
            Case DialStyles.Rear
              name = "Rear Connection"
              catalogSymbol = "R"
            Case DialStyles.RightAngle
              name = "Lower Connection"
              catalogSymbol = "L"
          End Select

      End Select

      Dim cci As New CatalogOptionItem
      With cci
        .Code = id
        .CatalogSymbol = catalogSymbol
        .Name = name
        .ShortName = shortName
        .Description = description
      End With

      Return cci
    End Function

    ''' <summary>
    ''' Wraps the catalog item as a pick-list entry. The Id is the enum name, so the selection can
    ''' be parsed back into DialStyles, while the Name carries the brand's own wording, for example
    ''' "Everyangle (TM)" for Ashcroft AllAngle.
    ''' </summary>
    Public Shared Function GetDialStyleObject(ByVal dialStyle As DialStyles, ByVal brand As Brands) As Shenker.Library.GenericObject
      Dim catalogOptionItem As CatalogOptionItem = GetDialStyleCatalogOptionItem(dialStyle, brand)
      Dim result As Shenker.Library.GenericObject
      result = New Shenker.Library.GenericObject With {.Id = dialStyle.ToString, .Name = catalogOptionItem.Name, .Description = catalogOptionItem.Description}
      Return result
    End Function

    ''' <summary>
    ''' This is the class's Default property, so GetCatalogOptions reaches it as Me("2", bm) and
    ''' Me("4", bm). Removing Default or giving it to another property changes those calls. Only the
    ''' LANDAVEL Other style maps to "X", and that is when the free-text style goes into the
    ''' description.
    ''' </summary>
    Default Public ReadOnly Property GetDialStyleCatalogOption(ByVal optionId As String, ByVal bm As BimetalProperties) As CatalogOption
      Get
        Dim catalogSymbol As String = GetDialStyleCatalogOptionItem(bm.DialStyle, bm.Brand).CatalogSymbol
        Dim co As New CatalogOption(optionId)
        Dim cci As New CatalogOptionItem("DialStyle", catalogSymbol)
        If cci.CatalogSymbol.Contains("X") Then
          cci.Description = bm.DialStyle_Other
        End If
        co.Items.Add(cci)
        Return co
      End Get
    End Property

#End Region

#Region " DialSize "

    ''' <summary>
    ''' Dial size as a plain Double. GetDialSizesList offers 2, 3 and 5, GetDialDescription formats
    ''' it in English units, and GetTempRangeList compares it exactly with 5 to unlock the
    ''' large-dial ranges.
    ''' </summary>
    Private _dialSize As Double
    Public Property DialSize() As Double
      Get
        Return Me._dialSize
      End Get
      Set(ByVal value As Double)
        Me._dialSize = value
      End Set
    End Property

    ''' <summary>
    ''' The "(Std)" mark normally sits on 5 and moves to 3 when 5 is excluded. An empty exclusion
    ''' list gives 2, 3 and "5 (Std)"; excluding 5 gives 2 and "3 (Std)". excludedSizes must not be
    ''' Nothing, because Contains is called on it directly.
    ''' </summary>
    Public Shared Function GetDialSizesList(ByVal unitStandard As UnitStandards, ByVal excludedSizes As List(Of Double)) As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)

      If Not _
        excludedSizes.Contains(2) _
          Then result.Add(New Shenker.Library.GenericObject With {.Id = 2, .Name = GetDimensionString(unitStandard, 2)})
      If Not excludedSizes.Contains(3) _
        Then result.Add(New Shenker.Library.GenericObject With {.Id = 3, .Name = $"{GetDimensionString(unitStandard, 3)}{If(excludedSizes.Contains(5), " (Std)", String.Empty)}"})
      If Not excludedSizes.Contains(5) _
        Then result.Add(New Shenker.Library.GenericObject With {.Id = 5, .Name = $"{GetDimensionString(unitStandard, 5)} (Std)"})

      Return result
    End Function

    ''' <summary>
    ''' LANDAVEL only has symbols for sizes 3 and 5; every other size, and brand Other, falls
    ''' through to "X". Ashcroft appends "0" and a fill code to the size: size 5 with silicone fill
    ''' gives "50EL", and size 3 with no fill gives "30EI". Select Case on a Double matches 3 and 5
    ''' exactly.
    ''' </summary>
    Public Shared Function GetDialSizeCatalogSymbol(ByVal bm As BimetalProperties) As String
      Select Case bm.Brand
        Case Brands.LANDAVEL
          Select Case bm.DialSize
            Case 3, 5
              ' The Double is converted to text on return, so the symbol is "3" or "5". Any other
              ' LANDAVEL size leaves the Select and falls through to "X".
              Return bm.DialSize
          End Select
        Case Brands.Ashcroft
          Return bm.DialSize & "0" & If(bm.DialFillType = DialFillTypes.Liquid_Silicone, "EL", "EI")
      End Select
      Return "X"
    End Function

    ''' <summary>
    ''' Declared as a parameterized read-only property, it is called like a function from
    ''' GetCatalogOptions. When the symbol is "X", the actual size text is put in the item
    ''' description so that an off-catalog size is still spelled out. The Ashcroft symbol is built
    ''' from digits and "EL" or "EI", so it never contains X and never gets this description.
    ''' </summary>
    Public ReadOnly Property GetDialSizeCatalogOption(ByVal optionId As String, ByVal bm As BimetalProperties) As CatalogOption
      Get
        Dim catalogSymbol As String = GetDialSizeCatalogSymbol(bm)
        Dim co As New CatalogOption(optionId)
        Dim cci As New CatalogOptionItem("DialSize", catalogSymbol)
        If cci.CatalogSymbol.Contains("X") Then
          cci.Description = GetDimensionString(UnitStandards.English, bm.DialSize)
        End If
        co.Items.Add(cci)
        Return co
      End Get
    End Property

    ''' <summary>
    ''' Reads the DialSize_5_Required attribute of the currently selected range. The value is either
    ''' True, meaning size 5 is required for any style, or a pipe-separated list of style names such
    ''' as "AllAngle|RightAngle", meaning it is required only for those styles. With that list, an
    ''' AllAngle dial returns True and a Rear dial returns False. No selected range, or a range
    ''' without the attribute, gives False.
    ''' </summary>
    Public Shared Function GetRequireDialSize_5(ByVal bm As BimetalProperties) As Boolean
      Dim tempRangeObject As Shenker.Library.GenericObject = bm.TempRangeObject
      Dim result As Boolean = False
      If tempRangeObject IsNot Nothing Then
        Dim attribute As String = tempRangeObject.GetAttributeString("DialSize_5_Required", String.Empty)
        If Not String.IsNullOrEmpty(attribute) Then
          If attribute = True.ToString Then
            result = True
          Else
            For Each s As String In Shenker.Library.Utilities.TextUtil.SplitIntoListOfString(attribute, "|")
              ' An unparseable style name falls back to Other, so a bad entry in the list can only
              ' ever match an Other dial style.
              Dim ds As DialStyles = Shenker.Library.Utilities.TextUtil.ParseEnum(GetType(DialStyles), s, DialStyles.Other)
              If bm.DialStyle = ds Then
                result = True
                Exit For
              End If
            Next
          End If
        End If
      End If
      Return result
    End Function

#End Region

#Region " DialWindowType "

    ''' <summary>
    ''' HeavyDutyGlass is 0, so it is the window of a new instance, the window GetDialDescription
    ''' omits, and the fallback when a saved window name cannot be parsed.
    ''' </summary>
    Public Enum DialWindowTypes
      HeavyDutyGlass
      SafetyGlass = 10
      Acrylic = 100
    End Enum

    Private _dialWindowType As DialWindowTypes
    Public Property DialWindowType() As DialWindowTypes
      Get
        Return Me._dialWindowType
      End Get
      Set(ByVal value As DialWindowTypes)
        Me._dialWindowType = value
      End Set
    End Property

    Private _dialWindowType_Other As String
    Public Property DialWindowType_Other() As String
      Get
        Return Me._dialWindowType_Other
      End Get
      Set(ByVal value As String)
        Me._dialWindowType_Other = value
      End Set
    End Property

    ''' <summary>
    ''' Every window type is offered, except that Ashcroft with silicone liquid fill allows only
    ''' HeavyDutyGlass. The fill type should therefore be known before this list is built. Ashcroft
    ''' with no fill and LANDAVEL with any fill get all three types.
    ''' </summary>
    Public Shared Function GetDialWindowTypeList(ByVal brand As Brands,
                                                 ByVal dialFillType As DialFillTypes) _
      As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)

      For Each dialWindowType As DialWindowTypes In [Enum].GetValues(GetType(DialWindowTypes))
        Dim isAvailable As Boolean = True
        If brand = Brands.Ashcroft Then
          If dialFillType = DialFillTypes.Liquid_Silicone Then
            Select Case dialWindowType
              Case _
                DialWindowTypes.SafetyGlass,
                DialWindowTypes.Acrylic
                isAvailable = False
            End Select
          End If
        End If
        If isAvailable Then result.Add(GetDialWindowTypeObject(dialWindowType))
      Next

      Return result
    End Function

    ''' <summary>
    ''' The Id is the enum name, and the Name is the same title-case text that GetDialDescription
    ''' prints for the window.
    ''' </summary>
    Public Shared Function GetDialWindowTypeObject(ByVal dialWindowType As DialWindowTypes) _
      As Shenker.Library.GenericObject
      Dim id As String = dialWindowType.ToString
      Dim name As String = GetDialWindowTypeString(dialWindowType)
      Return New Shenker.Library.GenericObject With {.Id = id, .Name = name}
    End Function

    Public Shared Function GetDialWindowTypeString(ByVal dialWindowType As DialWindowTypes) As String
      Return Shenker.Library.Utilities.TextUtil.GetParsedOnTitleCase(dialWindowType.ToString)
    End Function

#End Region

#Region " DialFillType "

    ''' <summary>
    ''' None is 0 and is left out of GetDialDescription. Liquid_Silicone is the only fill that
    ''' changes catalog output: the Ashcroft size symbol ends in "EL" and LANDAVEL adds option "L".
    ''' It also removes the DisableLiquidFilled ranges from GetTempRangeList.
    ''' </summary>
    Public Enum DialFillTypes
      None
      Liquid_Silicone = 100
      Other = 10000
    End Enum

    Private _dialFillType As DialFillTypes
    Public Property DialFillType() As DialFillTypes
      Get
        Return Me._dialFillType
      End Get
      Set(ByVal value As DialFillTypes)
        Me._dialFillType = value
      End Set
    End Property

    Private _dialFillType_Other As String
    Public Property DialFillType_Other() As String
      Get
        Return Me._dialFillType_Other
      End Get
      Set(ByVal value As String)
        Me._dialFillType_Other = value
      End Set
    End Property

    ''' <summary>
    ''' Other is never offered, and excludedDialFillTypes removes further members, so it must not be
    ''' Nothing. And is the non-short-circuit operator, so Contains is called for every member,
    ''' including Other.
    ''' </summary>
    Public Shared Function GetDialFillTypeList(ByVal excludedDialFillTypes As List(Of DialFillTypes)) _
      As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)

      For Each dialFillType As DialFillTypes In [Enum].GetValues(GetType(DialFillTypes))
        If Not dialFillType = DialFillTypes.Other And Not excludedDialFillTypes.Contains(dialFillType) Then
          result.Add(GetDialFillTypeObject(dialFillType))
        End If
      Next

      Return result
    End Function

    ''' <summary>
    ''' The "(Other)" label only matters to callers that build an entry for Other directly, because
    ''' GetDialFillTypeList skips that member.
    ''' </summary>
    Public Shared Function GetDialFillTypeObject(ByVal dialFillType As DialFillTypes) As Shenker.Library.GenericObject
      Dim id As String = dialFillType.ToString
      Dim name As String = GetDialFillTypeString(dialFillType)
      Select Case dialFillType
        Case DialFillTypes.Other
          name = "(Other)"
      End Select
      Return New Shenker.Library.GenericObject With {.Id = id, .Name = name}
    End Function

    ''' <summary>
    ''' Only the silicone fill has its own label. None and Other print their enum names, so a
    ''' free-text fill shows as "Fill: Other" in GetDialDescription.
    ''' </summary>
    Public Shared Function GetDialFillTypeString(ByVal dialFillType As DialFillTypes) As String
      Select Case dialFillType
        Case DialFillTypes.Liquid_Silicone
          Return "Silicone Liquid"
      End Select
      Return dialFillType.ToString
    End Function

    ''' <summary>
    ''' True when the selected range carries DisableLiquidFilled. Those ranges are listed only while
    ''' the fill is not silicone, so a selected Single_C "-50/50" gives True. A range that is
    ''' missing from the current list gives False, because TempRangeObject is then Nothing.
    ''' </summary>
    Public Shared Function GetDisableLiquidFilled(ByVal bm As BimetalProperties) As Boolean
      Dim tempRangeObject As Shenker.Library.GenericObject = bm.TempRangeObject
      Dim result As Boolean = False
      If tempRangeObject IsNot Nothing Then
        result = tempRangeObject.GetAttribute("DisableLiquidFilled", False)
      End If
      Return result
    End Function

#End Region

#Region " DialScaleType "

    ''' <summary>
    ''' The single scales are 0 and 1 and the dual scales are 10 and 11. DialScaleIsDual tests the
    ''' "Dual" prefix of the name, so a new dual member must keep that prefix. Single_F is 0, so it
    ''' is both the scale of a new instance and the fallback on load.
    ''' </summary>
    Public Enum DialScaleTypes
      Single_F
      Single_C
      Dual_F_Inner = 10
      Dual_C_Inner = 11
    End Enum

    Private _dialScaleType As DialScaleTypes
    Public Property DialScaleType() As DialScaleTypes
      Get
        Return Me._dialScaleType
      End Get
      Set(ByVal value As DialScaleTypes)
        Me._dialScaleType = value
      End Set
    End Property

    ''' <summary>
    ''' Drives the "Dual" option item in GetBimetalOptionsCatalogOption, whose symbol is CS for
    ''' Ashcroft and D for other brands.
    ''' </summary>
    Public ReadOnly Property DialScaleIsDual As Boolean
      Get
        If Me._dialScaleType.ToString.StartsWith("Dual") Then
          Return True
        End If
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Lists all four scales in ascending value order: Single_F, Single_C, Dual_F_Inner,
    ''' Dual_C_Inner. The labels include degree signs.
    ''' </summary>
    Public Shared Function GetDialScaleTypeList() As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)

      For Each dialScaleType As DialScaleTypes In [Enum].GetValues(GetType(DialScaleTypes))
        result.Add(GetDialScaleTypeObject(dialScaleType))
      Next

      Return result
    End Function

    Public Shared Function GetDialScaleTypeObject(ByVal dialScaleType As DialScaleTypes) As Shenker.Library.GenericObject
      Dim id As String = dialScaleType.ToString
      Dim name As String = GetDialScaleTypeString(dialScaleType, True)
      Return New Shenker.Library.GenericObject With {.Id = id, .Name = name}
    End Function

    ''' <summary>
    ''' The label names the large primary scale. Passing includeDegreeSymbol False gives "Dual
    ''' (Large C Inner)" instead of the degree-marked form, which is what the off-list range
    ''' description uses. An undefined scale value returns the empty string.
    ''' </summary>
    Public Shared Function GetDialScaleTypeString(ByVal dialScaleType As DialScaleTypes, ByVal includeDegreeSymbol As Boolean) As String
      Dim s As String = If(includeDegreeSymbol, Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES, String.Empty)
      Select Case dialScaleType
        Case DialScaleTypes.Single_F
          Return $"Single ({s}F)"
        Case DialScaleTypes.Single_C
          Return $"Single ({s}C)"
        Case DialScaleTypes.Dual_F_Inner
          Return $"Dual (Large {s}F Inner)"
        Case DialScaleTypes.Dual_C_Inner
          Return $"Dual (Large {s}C Inner)"
      End Select
      Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the unit of the primary scale: C for Single_C and Dual_C_Inner, and F for the other
    ''' two and for any undefined value. GetTempRangeCatalogSymbol appends this letter to the range.
    ''' </summary>
    Public Shared Function GetDialScaleTypeTempScale(ByVal dialScaleType As DialScaleTypes) As String
      Select Case dialScaleType
        Case DialScaleTypes.Single_C, DialScaleTypes.Dual_C_Inner
          Return "C"
      End Select
      Return "F"
    End Function

#End Region

#Region " TempRange "

    ''' <summary>
    ''' Stores the Id of an entry from GetTempRangeList, such as "-40/160" on a single scale or
    ''' "0/100|30/210" on a dual scale. On a dual scale, the part before the bar is the primary
    ''' unit's range and the part after it is the secondary unit's range.
    ''' </summary>
    Private _tempRange As String
    Public Property TempRange() As String
      Get
        Return Me._tempRange
      End Get
      Set(ByVal value As String)
        Me._tempRange = value
      End Set
    End Property

    ''' <summary>
    ''' Looks the Id up in a freshly built GetTempRangeList, so the result is Nothing whenever the
    ''' current scale, fill, style or size leaves that range out. Changing those fields can
    ''' therefore drop the selection without touching TempRange. The single ranges "-40/160" and
    ''' "0/100" exist under both Single_C and Single_F, so switching between those scales keeps them
    ''' matched even though the unit changes.
    ''' </summary>
    Public ReadOnly Property TempRangeObject As Shenker.Library.GenericObject
      Get
        For Each rangeObject As Shenker.Library.GenericObject In GetTempRangeList(Me)
          If rangeObject.Id = Me.TempRange Then
            Return rangeObject
          End If
        Next
        Return Nothing
      End Get
    End Property

    Public ReadOnly Property TempRangeString As String
      Get
        Dim tempRangeObject As Shenker.Library.GenericObject = Me.TempRangeObject
        If tempRangeObject IsNot Nothing Then
          Return tempRangeObject.Name
        End If
        Return Me.TempRange
      End Get
    End Property

    ''' <summary>
    ''' Takes the primary range (the text before the bar), reads the number after its slash, and
    ''' converts it to Fahrenheit when the primary scale is Celsius. For Dual_C_Inner "0/500|30/930"
    ''' it reads 500 °C, which is about 932 °F. For Dual_F_Inner "0/700|-20/370" it returns 700
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property TempRangeHighTempF As Double
      Get
        Dim result As Double = Shenker.Library.Utilities.TextUtil.ParseDbl(Shenker.Library.Utilities.TextUtil.RightFrom(Shenker.Library.Utilities.TextUtil.LeftTo(Me._tempRange, "|"), "/"))
        Select Case Me.DialScaleType
          Case DialScaleTypes.Single_C, DialScaleTypes.Dual_C_Inner
            result = ConvertTemp(result, TemperatureUnits.DegC, TemperatureUnits.DegF)
        End Select
        Return result
      End Get
    End Property

    ''' <summary>
    ''' The comparison is &gt;=, so reaching the limit exactly counts. Dual_F_Inner "100/800|50/430"
    ''' reads 800 and is out of range, while "0/700|-20/370" reads 700 and is not.
    ''' </summary>
    Public ReadOnly Property IsHighTempOutOfRange As Boolean
      Get
        Return TempRangeHighTempF >= Me.ContinuousUseHighTempLimitF
      End Get
    End Property

    ''' <summary>
    ''' Fixed at 800, the same figure that appears in the Fahrenheit warning text attached to the
    ''' hottest ranges in GetTempRangeList.
    ''' </summary>
    Public ReadOnly Property ContinuousUseHighTempLimitF As Double
      Get
        Return 800
      End Get
    End Property

    ''' <summary>
    ''' Returns "X" when TempRange is not in the current list. Otherwise it returns the dial range
    ''' plus the scale letter. LANDAVEL wraps the result in parentheses, so Dual_C_Inner
    ''' "0/100|30/210" gives "(0/100C)". Ashcroft Single_F "0/250" gives "0/250F".
    ''' </summary>
    Public Shared Function GetTempRangeCatalogSymbol(ByVal bm As BimetalProperties) As String
      Dim catalogSymbol As String = "X"
      If bm.TempRangeObject IsNot Nothing Then
        If Not String.IsNullOrEmpty(bm.TempRange) Then
          catalogSymbol = Shenker.Library.Utilities.TextUtil.LeftTo(bm.TempRange, "|")
        End If
        ' The unit letter follows the primary scale. The secondary range after the bar is left out
        ' of the symbol altogether.
        catalogSymbol &= GetDialScaleTypeTempScale(bm.DialScaleType)
        If bm.Brand = Brands.LANDAVEL Then
          catalogSymbol = $"({catalogSymbol})"
        End If
      End If
      Return catalogSymbol
    End Function

    ''' <summary>
    ''' When the range is not in the current list, the item code becomes "Dial Scale", and the
    ''' description spells out the scale without a degree sign followed by the raw TempRange. An
    ''' off-list Single_F range "5/95" therefore gives "Single (F); 5/95". A listed range's symbol
    ''' holds only digits, signs, slashes, parentheses and C or F, so it never triggers this branch.
    ''' </summary>
    Public Shared Function GetTempRangeCatalogOption(ByVal optionId As String, ByVal bm As BimetalProperties) As CatalogOption
      Dim result As New CatalogOption(optionId)
      Dim catalogSymbol As String = GetTempRangeCatalogSymbol(bm)
      Dim cci As New CatalogOptionItem("TempRange", catalogSymbol)
      If cci.CatalogSymbol.Contains("X") Then
        cci.Description = $"{GetDialScaleTypeString(bm.DialScaleType, False)}; {bm.TempRange}"
        cci.Code = "Dial Scale"
      End If
      result.Items.Add(cci)
      Return result
    End Function

    ''' <summary>
    ''' Builds the ranges that can be selected for the instance's current scale, fill, style and
    ''' size. Each entry's Id is the text stored in TempRange, and its Name is the label with degree
    ''' signs. Nothing is cached, so TempRangeObject, TempRangeString, the catalog symbol and the
    ''' size and fill checks each rebuild this list on every call. An undefined scale value matches
    ''' no case and yields an empty list.
    ''' </summary>
    Public Shared Function GetTempRangeList(ByVal bm As BimetalProperties) As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)
      ' The Celsius warning goes on the hottest ranges of the Celsius-primary lists (Single_C and
      ' Dual_C_Inner). The Fahrenheit warning goes on those of the Fahrenheit-primary lists
      ' (Single_F and Dual_F_Inner).
      Dim messageHighTall As String = "Continuous Operation at or above 425C not recommended."
      Dim messageHigh As String = "Continuous Operation at or above 800F not recommended."

      Select Case bm.DialScaleType
        Case DialScaleTypes.Single_C
          ' Cold ranges are listed only while the fill is not silicone. Each one carries
          ' DisableLiquidFilled, so if one is chosen first, GetDisableLiquidFilled reports True.
          If Not bm.DialFillType = DialFillTypes.Liquid_Silicone Then
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/50",
                        .Name = $"-50/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/180",
                        .Name = $"-50/180{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/100",
                                .Name = $"-40/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/160",
                                .Name = $"-40/160{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-30/70",
                                .Name = $"-30/70{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-20/180",
                                .Name = $"-20/180{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-10/50",
                                .Name = $"-10/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-10/110",
                                .Name = $"-10/110{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          ' This range is listed only for a Rear or Other style or a size 5 dial. Its attribute
          ' names AllAngle and RightAngle, so GetRequireDialSize_5 returns True for those styles,
          ' which can only see the range at size 5.
          If (bm.DialStyle = DialStyles.Rear) Or
             (bm.DialStyle = DialStyles.Other) Or
             (bm.DialSize = 5) Then
            result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/50",
                                .Name = $"0/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                                .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", "AllAngle|RightAngle"}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/60",
                                .Name = $"0/60{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/100",
                                .Name = $"0/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/120",
                                .Name = $"0/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/150",
                                .Name = $"0/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/200",
                                .Name = $"0/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/250",
                                .Name = $"0/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/300",
                                .Name = $"0/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          ' Ranges tagged with a plain True are added here only at size 5, so a 3 inch Single_C
          ' dial never shows 0/400 or 0/500.
          If bm.DialSize = 5 Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "0/400",
                                  .Name = $"0/400{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "0/500",
                                  .Name = $"0/500{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                                  .Description = messageHighTall,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "10/150",
                                .Name = $"10/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C"})
          ' The same size 5 gate applies to the two hottest Celsius ranges, both of which also
          ' carry the Celsius warning.
          If bm.DialSize = 5 Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "50/450",
                                  .Name = $"50/450{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                                  .Description = messageHighTall,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "100/500",
                                  .Name = $"100/500{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C",
                                  .Description = messageHighTall,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          End If

        ' The Fahrenheit single list follows the same pattern with its own values. It has four
        ' cold ranges that are left out for silicone fill, three style-gated ranges (-20/120,
        ' 20/120 and 30/130), and five ranges that need size 5 (0/700, 100/800, 150/750, 200/700
        ' and 200/1000).
        Case DialScaleTypes.Single_F
          If Not bm.DialFillType = DialFillTypes.Liquid_Silicone Then
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-100/100",
                        .Name = $"-100/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-80/120",
                        .Name = $"-80/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/200",
                        .Name = $"-50/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/250",
                        .Name = $"-50/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/120",
                                .Name = $"-40/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/160",
                                .Name = $"-40/160{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          If (bm.DialStyle = DialStyles.Rear) Or
             (bm.DialStyle = DialStyles.Other) Or
             (bm.DialSize = 5) Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "-20/120",
                                  .Name = $"-20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", "AllAngle|RightAngle"}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/100",
                                .Name = $"0/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/150",
                                .Name = $"0/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/200",
                                .Name = $"0/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/250",
                                .Name = $"0/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/300",
                                .Name = $"0/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/500",
                                .Name = $"0/500{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          If bm.DialSize = 5 Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "0/700",
                                  .Name = $"0/700{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          End If
          If (bm.DialStyle = DialStyles.Rear) Or
             (bm.DialStyle = DialStyles.Other) Or
             (bm.DialSize = 5) Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "20/120",
                                  .Name = $"20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", "AllAngle|RightAngle"}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "30/130",
                                  .Name = $"30/130{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", "AllAngle|RightAngle"}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "30/240",
                                .Name = $"30/240{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/300",
                                .Name = $"50/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/400",
                                .Name = $"50/400{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/550",
                                .Name = $"50/550{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F"})
          ' 100/800 and 200/1000 reach the 800 °F limit and carry the warning. 150/750 and 200/700
          ' stay below it and carry none, although they still need size 5.
          If bm.DialSize = 5 Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "100/800",
                                  .Name = $"100/800{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .Description = messageHigh,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "150/750",
                                  .Name = $"150/750{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "200/700",
                                  .Name = $"200/700{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "200/1000",
                                  .Name = $"200/1000{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F",
                                  .Description = messageHigh,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          End If

        ' Each dual Id holds the primary Celsius range, a bar, then the matching Fahrenheit range,
        ' which the Name shows in parentheses. Unlike the single lists, the four
        ' DialSize_5_Required ranges here (0/400, 0/500, 50/450 and 100/500) are not gated on
        ' DialSize and are listed at every size; only GetRequireDialSize_5 flags them. This list
        ' has no style-gated ranges.
        Case DialScaleTypes.Dual_C_Inner
          If Not bm.DialFillType = DialFillTypes.Liquid_Silicone Then
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/50|-50/120",
                        .Name = $"-50/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (-50/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/180|-50/350",
                        .Name = $"-50/180{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (-50/350{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/100|-40/210",
                                .Name = $"-40/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (-40/210{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/160|-40/320",
                                .Name = $"-40/160{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (-40/320{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-30/70|-20/160",
                                .Name = $"-30/70{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (-20/160{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-20/180|0/350",
                                .Name = $"-20/180{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (0/350{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-20/120|0/250",
                                .Name = $"-20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (0/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-10/50|20/120",
                                .Name = $"-10/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-10/110|20/230",
                                .Name = $"-10/110{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (20/230{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/60|30/140",
                                .Name = $"0/60{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/140{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/100|30/210",
                                .Name = $"0/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/210{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/120|30/250",
                                .Name = $"0/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/150|30/300",
                                .Name = $"0/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/200|30/400",
                                .Name = $"0/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/400{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/250|30/480",
                                .Name = $"0/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/480{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/300|30/570",
                                .Name = $"0/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/570{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/400|30/750",
                                .Name = $"0/400{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/750{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)",
                                .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/500|30/930",
                                .Name = $"0/500{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (30/930{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)",
                                .Description = messageHighTall,
                                .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "10/150|50/300",
                                .Name = $"10/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (50/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/450|120/840",
                                .Name = $"50/450{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (120/840{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)",
                                .Description = messageHighTall,
                                .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "100/500|220/930",
                                .Name = $"100/500{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C (220/930{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F)",
                                .Description = messageHighTall,
                                .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})

        ' The primary range here is Fahrenheit and the secondary one after the bar is Celsius. The
        ' gates match Single_F: 0/700 and the four ranges from 100/800 onward need size 5, and
        ' 20/120 and 30/130 need a Rear or Other style or size 5. The dual -20/120 range is listed
        ' in every case.
        Case DialScaleTypes.Dual_F_Inner
          If Not bm.DialFillType = DialFillTypes.Liquid_Silicone Then
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-100/100|-70/40",
                        .Name = $"-100/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-70/40{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-80/120|-60/50",
                        .Name = $"-80/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-60/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/200|-40/93",
                        .Name = $"-50/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-40/93{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
            result.Add(New Shenker.Library.GenericObject With
                       {.Id = "-50/250|-40/120",
                        .Name = $"-50/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-40/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                            .CustomAttributes = New Dictionary(Of Object, Object) From {{"DisableLiquidFilled", True}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-40/160|-40/70",
                                .Name = $"-40/160{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-40/70{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "-20/120|-30/50",
                                .Name = $"-20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-30/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/100|-20/40",
                                .Name = $"0/100{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/40{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/150|-20/65",
                                .Name = $"0/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/65{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/200|-20/93",
                                .Name = $"0/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/93{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/250|-20/120",
                                .Name = $"0/250{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/300|-20/150",
                                .Name = $"0/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/350|-20/170",
                                .Name = $"0/350{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/170{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "0/500|-20/260",
                                .Name = $"0/500{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/260{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          If bm.DialSize = 5 Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "0/700|-20/370",
                                  .Name = $"0/700{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-20/370{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          End If
          If (bm.DialStyle = DialStyles.Rear) Or
             (bm.DialStyle = DialStyles.Other) Or
             (bm.DialSize = 5) Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "20/120|-5/50",
                                  .Name = $"20/120{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (-5/50{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", "AllAngle|RightAngle"}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "30/130|0/55",
                                  .Name = $"30/130{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (0/55{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", "AllAngle|RightAngle"}}})
          End If
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "30/240|0/115",
                                .Name = $"30/240{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (0/115{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/300|10/150",
                                .Name = $"50/300{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (10/150{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/400|10/200",
                                .Name = $"50/400{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (10/200{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          result.Add(New Shenker.Library.GenericObject With
                               {.Id = "50/550|10/290",
                                .Name = $"50/550{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (10/290{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)"})
          If bm.DialSize = 5 Then
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "100/800|50/430",
                                  .Name = $"100/800{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (50/430{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .Description = messageHigh,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "150/750|65/395",
                                  .Name = $"150/750{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (65/395{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "200/700|100/370",
                                  .Name = $"200/700{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (100/370{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
            result.Add(New Shenker.Library.GenericObject With
                                 {.Id = "200/1000|100/550",
                                  .Name = $"200/1000{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}F (100/550{Shenker.Library.Utilities.TextUtil.SYMBOL_DEGREES}C)",
                                  .Description = messageHigh,
                                  .CustomAttributes = New Dictionary(Of Object, Object) From {{"DialSize_5_Required", True}}})
          End If

      End Select

      Return result
    End Function

#End Region

#End Region

#Region " ConnectionStyle "

    ''' <summary>
    ''' The members combine two traits, fixed or adjustable and with or without a union-nipple, and
    ''' the helper functions test them member by member, not by number. None is 0, so it is the
    ''' value of a new instance and the fallback on load.
    ''' </summary>
    Public Enum ConnectionStyles
      None
      Fixed = 100
      Fixed_UnionNipple = 110
      Adjustable = 200
      Adjustable_UnionNipple = 210
    End Enum

    Private _connectionStyle As ConnectionStyles
    Public Property ConnectionStyle() As ConnectionStyles
      Get
        Return Me._connectionStyle
      End Get
      Set(ByVal value As ConnectionStyles)
        Me._connectionStyle = value
      End Set
    End Property

    Public ReadOnly Property ConnectionStyleIsAdjustable As Boolean
      Get
        Return GetConnectionStyleIsAdjustable(Me._connectionStyle)
      End Get
    End Property

    ''' <summary>
    ''' The Shared form takes a raw enum value so that it can be tested without an instance. Only
    ''' the two adjustable members return True; None and both fixed members return False.
    ''' </summary>
    Public Shared Function GetConnectionStyleIsAdjustable(ByVal connectionStyle As ConnectionStyles) As Boolean
      Select Case connectionStyle
        Case ConnectionStyles.Adjustable, ConnectionStyles.Adjustable_UnionNipple
          Return True
      End Select
      Return False
    End Function

    Public ReadOnly Property ConnectionStyleHasUnionNipple As Boolean
      Get
        Return GetConnectionStyleHasUnionNipple(Me._connectionStyle)
      End Get
    End Property

    ''' <summary>
    ''' True only for the two _UnionNipple members. GetAttachingDevice uses this test to add the
    ''' union, the nipple and their fitting options.
    ''' </summary>
    Public Shared Function GetConnectionStyleHasUnionNipple(ByVal connectionStyle As ConnectionStyles) As Boolean
      Select Case connectionStyle
        Case ConnectionStyles.Fixed_UnionNipple, ConnectionStyles.Adjustable_UnionNipple
          Return True
      End Select
      Return False
    End Function

    ''' <summary>
    ''' Adjustable without a union-nipple is offered only for LANDAVEL, because Ashcroft has no
    ''' symbol for it.
    ''' </summary>
    Public Shared Function GetConnectionStyleList(ByVal brand As Brands, ByVal includeNone As Boolean) As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)
      ' includeNone puts None first. Ashcroft still gets an adjustable choice through
      ' Adjustable_UnionNipple, which has an Ashcroft symbol.
      If includeNone Then
        result.Add(GetConnectionStyleObject(ConnectionStyles.None, brand))
      End If
      result.Add(GetConnectionStyleObject(ConnectionStyles.Fixed, brand))
      result.Add(GetConnectionStyleObject(ConnectionStyles.Fixed_UnionNipple, brand))
      If brand = Brands.LANDAVEL Then
        result.Add(GetConnectionStyleObject(ConnectionStyles.Adjustable, brand))
      End If
      result.Add(GetConnectionStyleObject(ConnectionStyles.Adjustable_UnionNipple, brand))
      Return result
    End Function

    Public Shared Function GetConnectionStyleCatalogOptionItem(ByVal connectionStyle As ConnectionStyles,
                                                               ByVal brand As Brands) As CatalogOptionItem
      Dim id As String = String.Empty
      Dim catalogSymbol As String = String.Empty
      Dim name As String = String.Empty
      Dim shortName As String = String.Empty
      Dim description As String = String.Empty
      Dim attributes As String = String.Empty

      Select Case brand
        Case Brands.LANDAVEL

          Select Case connectionStyle
            Case ConnectionStyles.None
              name = "No Attaching Device"
              catalogSymbol = "Z"
            Case ConnectionStyles.Fixed
              name = "Fixed"
              catalogSymbol = "G"
            Case ConnectionStyles.Fixed_UnionNipple
              name = "Fixed w/Union-Nipple"
              catalogSymbol = "GN"
            Case ConnectionStyles.Adjustable
              name = "Adjustable"
              catalogSymbol = "I"
            Case ConnectionStyles.Adjustable_UnionNipple
              name = "Adjustable w/Union-Nipple"
              catalogSymbol = "IN"
          End Select

        Case Brands.Ashcroft

          Select Case connectionStyle
            Case ConnectionStyles.None
              name = "Plain – No Attaching Device"
              catalogSymbol = "40"
            Case ConnectionStyles.Fixed
              name = "1/2"" NPT Fixed Attaching Device"
              catalogSymbol = "60"
            Case ConnectionStyles.Fixed_UnionNipple
              name = "1/2"" NPT Union-Nipple"
              catalogSymbol = "42"
              description = "Allows thermometer to be rotated to desired orientatio"
            Case ConnectionStyles.Adjustable_UnionNipple
              name = "1/2"" NPT Adjustable Union-Nipple"
              catalogSymbol = "70"
              description = "Allows thermometer to be rotated and insertion length adjusted"
          End Select

      End Select

      Dim cci As New CatalogOptionItem
      With cci
        .Code = id
        .CatalogSymbol = catalogSymbol
        .Name = name
        .ShortName = shortName
        .Description = description
      End With

      Return cci
    End Function

    ''' <summary>
    ''' The Id is the enum name. Name and Description come from the brand mapping, so Ashcroft
    ''' entries show their descriptions in the pick list and LANDAVEL entries have none.
    ''' </summary>
    Public Shared Function GetConnectionStyleObject(ByVal connectionStyle As ConnectionStyles,
                                                    ByVal brand As Brands) As Shenker.Library.GenericObject
      Dim catalogOptionItem As CatalogOptionItem = GetConnectionStyleCatalogOptionItem(connectionStyle, brand)
      Dim result As Shenker.Library.GenericObject
      result = New Shenker.Library.GenericObject With
               {.Id = connectionStyle.ToString,
                .Name = catalogOptionItem.Name,
                .Description = catalogOptionItem.Description}
      Return result
    End Function

    ''' <summary>
    ''' Unlike the style and size options, this option has no "X" fallback. An unmapped pairing
    ''' produces an item with an empty symbol.
    ''' </summary>
    Public ReadOnly Property GetConnectionStyleCatalogOption(ByVal optionId As String, ByVal bm As BimetalProperties) As CatalogOption
      Get
        Dim catalogSymbol As String = GetConnectionStyleCatalogOptionItem(bm.ConnectionStyle, bm.Brand).CatalogSymbol
        Dim co As New CatalogOption(optionId)
        Dim cci As New CatalogOptionItem("Connection", catalogSymbol)
        co.Items.Add(cci)
        Return co
      End Get
    End Property

    ''' <summary>
    ''' Builds an attaching device from the connection style. Every style gets a single thread and
    ''' the standard process NPT size. Adjustable styles use the compression type and fixed styles
    ''' the welded type, while None sets no type at all. Union-nipple styles also get a union, a
    ''' nipple with NippleLength 3, the "304 SS" fitting material and the "PSI_150" pressure rating
    ''' looked up for the given unit standard.
    ''' </summary>
    Public Shared Function GetAttachingDevice(ByVal unitStandard As UnitStandards, ByVal bm As BimetalProperties) As AttachingDeviceProperties
      Dim result As New AttachingDeviceProperties
      result.ThreadType = AttachingDeviceProperties.ThreadTypes._Single
      result.ProcessNPTSize = AttachingDeviceProperties.GetStandardProcessNPTSize

      Select Case bm.ConnectionStyle
        Case ConnectionStyles.Adjustable, ConnectionStyles.Adjustable_UnionNipple
          result.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Teflon
        Case ConnectionStyles.Fixed, ConnectionStyles.Fixed_UnionNipple
          result.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Welded_Std
      End Select

      If bm.ConnectionStyleHasUnionNipple Then
        result.UnionOption = AttachingDeviceProperties.UnionOptions.Union
        result.NippleOption = AttachingDeviceProperties.NippleOptions.Nipple
        result.NippleLength = 3
        result.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("304 SS")
        result.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(unitStandard, "PSI_150")
      End If

      Return result
    End Function

#End Region

#Region " StemMaterial "

    Private _stemMaterial As Materials.Material
    Public Property StemMaterial() As Materials.Material
      Get
        Return Me._stemMaterial
      End Get
      Set(ByVal value As Materials.Material)
        Me._stemMaterial = value
      End Set
    End Property

    ''' <summary>
    ''' False both when the material is Nothing and when its Name is empty or Nothing, so an unnamed
    ''' placeholder counts as no material.
    ''' </summary>
    Public ReadOnly Property HasStemMaterial As Boolean
      Get
        If Me._stemMaterial IsNot Nothing Then
          Return Not String.IsNullOrEmpty(Me._stemMaterial.Name)
        End If
        Return False
      End Get
    End Property

#End Region

#Region " StemLength "

    ''' <summary>
    ''' Stem length as a Double. The catalog symbol rounds it through RoundedInchesValue, and the
    ''' descriptions format it with GetDimensionString_Precise.
    ''' </summary>
    Private _stemLength As Double
    Public Property StemLength() As Double
      Get
        Return Me._stemLength
      End Get
      Set(ByVal value As Double)
        Me._stemLength = value
      End Set
    End Property

    ''' <summary>
    ''' Offers eight fixed lengths from 2.5 to 24 in ascending order. The Id holds the number
    ''' itself, and the Name is formatted for the given unit standard.
    ''' </summary>
    Public Shared Function GetStemLengthsList(ByVal unitStandard As UnitStandards) As List(Of Shenker.Library.GenericObject)
      Dim result As New List(Of Shenker.Library.GenericObject)
      Dim l As New List(Of Double)
      l.Add(2.5)
      l.Add(4)
      l.Add(6)
      l.Add(9)
      l.Add(12)
      l.Add(15)
      l.Add(18)
      l.Add(24)

      For Each v As Double In l
        result.Add(New Shenker.Library.GenericObject With {.Id = v, .Name = GetDimensionString(unitStandard, v)})
      Next

      Return result
    End Function

    ''' <summary>
    ''' LANDAVEL gives "L" plus inches and an inch mark, so 2.5 becomes L2.5". Ashcroft gives one
    ''' decimal with the point stripped, zero-padded below 10: 2.5 becomes "025", 4 becomes "040"
    ''' and 12 becomes "120". Brand Other gets an empty symbol.
    ''' </summary>
    Public Shared Function GetStemLengthCatalogSymbol(ByVal bm As BimetalProperties) As String
      Dim value As Double = RoundedInchesValue(bm.StemLength)
      Select Case bm.Brand
        Case Brands.LANDAVEL
          Return "L" & value & """"
        Case Brands.Ashcroft
          If value < 10 Then Return "0" & Shenker.Library.Utilities.TextUtil.Strip(value.ToString("0.0"), ".")
          Return Shenker.Library.Utilities.TextUtil.Strip(value.ToString("0.0"), ".")
      End Select
      Return String.Empty
    End Function

    Public Shared Function GetStemLengthCatalogOption(ByVal optionId As String, ByVal bm As BimetalProperties) As CatalogOption
      Dim result As New CatalogOption(optionId)
      Dim cci As New CatalogOptionItem("StemLength", GetStemLengthCatalogSymbol(bm))
      result.Items.Add(cci)
      Return result
    End Function

#End Region

#Region " StemDiameter "

    ''' <summary>
    ''' Of the diameters, only a value of exactly 0.375 changes the catalog, by adding the "Stem
    ''' Dia." option item. 0.25 and any other value add nothing.
    ''' </summary>
    Private _stemDiameter As Double
    Public Property StemDiameter() As Double
      Get
        Return Me._stemDiameter
      End Get
      Set(ByVal value As Double)
        Me._stemDiameter = value
      End Set
    End Property

    ''' <summary>
    ''' Sorting and then reversing returns the values largest first, 0.375 then 0.25, whatever order
    ''' they are added in.
    ''' </summary>
    Public Shared Function GetStemDiameterValues() As List(Of Double)
      Dim result As New List(Of Double)
      result.Add(0.375)
      result.Add(0.25)
      result.Sort()
      result.Reverse()
      Return result
    End Function

#End Region

    ''' <summary>
    ''' Unknown is 0 and stands for a selected code that does not parse. GetSelectedOptions and
    ''' GetOptionsList both drop it.
    ''' </summary>
    Public Enum Options
      Unknown
      IndividualCalibration = 70
      SiliconeFree = 80
    End Enum

    Public Shared Function GetOptionString(ByVal opt As Options) As String
      Return Shenker.Library.Utilities.TextUtil.GetParsedOnTitleCase(opt.ToString)
    End Function

    ''' <summary>
    ''' Parses each selected item's Code back to an Options member by name.
    ''' GetOptionCatalogOptionItem sets Code to the enum name, so items made there round-trip. Codes
    ''' that are not Options names fall back to Unknown and are skipped.
    ''' </summary>
    Public Shared Function GetSelectedOptions(ByVal s As StandardSensor) As List(Of Options)
      Dim result As New List(Of Options)
      For Each sop As CatalogOptionItem In s.SelectedOptions
        Dim opt As Options = Shenker.Library.Utilities.TextUtil.ParseEnum(GetType(Options), sop.Code, Options.Unknown)
        If Not opt = 0 Then
          result.Add(opt)
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Display labels for the parsed options, in the order they were selected.
    ''' </summary>
    Public Shared Function GetSelectedOptionsStringList(ByVal s As StandardSensor) As List(Of String)
      Dim result As New List(Of String)
      For Each opt As Options In GetSelectedOptions(s)
        result.Add(GetOptionString(opt))
      Next
      Return result
    End Function

    ''' <summary>
    ''' excludedOptions must not be null. The list always carries LANDAVEL symbols.
    ''' </summary>
    Public Shared Function GetOptionsList(ByVal excludedOptions As List(Of Options)) _
      As List(Of CatalogOptionItem)
      Dim result As New List(Of CatalogOptionItem)

      For Each opt As Options In [Enum].GetValues(GetType(Options))
        If excludedOptions.Contains(opt) Then
          Continue For
        End If
        ' Unknown is skipped even when the caller does not exclude it.
        If opt = 0 Then
          Continue For
        End If
        result.Add(GetOptionCatalogOptionItem(opt, Brands.LANDAVEL))
      Next

      Return result
    End Function

    ''' <summary>
    ''' Code is the enum name, which GetSelectedOptions parses back. The symbols differ by brand:
    ''' IndividualCalibration is "C4" for Ashcroft and "5" otherwise, and SiliconeFree is "S1" or
    ''' "C". Both options use sort order 20. Any other member keeps sort order 0, an empty symbol
    ''' and no description.
    ''' </summary>
    Public Shared Function GetOptionCatalogOptionItem(ByVal opt As Options, ByVal brand As Brands) As CatalogOptionItem
      Dim sortOrder As Integer = 0
      Dim code As String = opt.ToString
      Dim name As String = Shenker.Library.Utilities.TextUtil.GetParsedOnTitleCase(opt.ToString)
      Dim catalogSymbol As String = String.Empty
      Dim description As String = String.Empty
      Dim attributes As New Dictionary(Of String, Object)
      Select Case opt
        Case Options.IndividualCalibration
          sortOrder = 20
          catalogSymbol = If(brand = Brands.Ashcroft, "C4", "5")
        Case Options.SiliconeFree
          sortOrder = 20
          catalogSymbol = If(brand = Brands.Ashcroft, "S1", "C")
          description = "Cannot be selected with silicone liquid dial fill type."
      End Select
      Return New CatalogOptionItem With {.Code = code, .Name = name, .CatalogSymbol = catalogSymbol, .Description = description, .Attributes = attributes}
    End Function

    ''' <summary>
    ''' Items are added in a fixed sequence, and that sequence is their order in the result. For
    ''' Ashcroft the silicone fill adds nothing here because it is already carried by "EL" in the
    ''' dial size symbol. Free-text extras (other tagging) collect in additionalOptions. Only
    ''' LANDAVEL prints them, under "X".
    ''' </summary>
    Public Shared Function GetBimetalOptionsCatalogOption(ByVal optionId As String, ByVal s As StandardSensor) As CatalogOption
      Dim bm As BimetalProperties = s.Bimetal
      Dim additionalOptions As New List(Of String)
      Dim result As New CatalogOption(optionId)
      Dim selectedOptions As List(Of Options) = GetSelectedOptions(s)

      ' For a LANDAVEL dual-scale dial with an SS tag and no other options, the items are D then
      ' 1. The same dial under Ashcroft gives X$, CS, NH, because the Ashcroft prefix is inserted
      ' at the front at the end.
      If bm.DialScaleIsDual Then
        result.Items.Add(New CatalogOptionItem("Dual", If(bm.Brand = Brands.Ashcroft, "CS", "D")))
      End If
      ' The tag type is a single value, so the SS tag and Other tagging cannot both apply. Only
      ' Other tagging adds free text, and that text only prints for LANDAVEL.
      If s.TaggingProperties.TagType = Assemblies.AssemblyItemTaggingProperties.TagTypes.Sensor_SSTag Then
        result.Items.Add(New CatalogOptionItem("SSTag", If(bm.Brand = Brands.Ashcroft, "NH", "1")))
      Else
        If s.TaggingProperties.TagType = Assemblies.AssemblyItemTaggingProperties.TagTypes.Other Then
          additionalOptions.Add($"Other Tagging: {s.TaggingProperties.OtherTagType}")
        End If
      End If
      ' HeavyDutyGlass, the default, adds no item.
      Select Case bm.DialWindowType
        Case BimetalProperties.DialWindowTypes.Acrylic
          result.Items.Add(New CatalogOptionItem("AcrylicWindow", If(bm.Brand = Brands.Ashcroft, "PD", "P")))
        Case BimetalProperties.DialWindowTypes.SafetyGlass
          result.Items.Add(New CatalogOptionItem("SafetyGlass", If(bm.Brand = Brands.Ashcroft, "SG", "S")))
      End Select
      ' The name is compared exactly, so only a
      ' material named "316 SS" adds the stem material option.
      If bm.StemMaterial.Name = "316 SS" Then
        result.Items.Add(New CatalogOptionItem("Stem Mat.", If(bm.Brand = Brands.Ashcroft, "YW", "K")))
      End If

      If selectedOptions.Contains(Options.IndividualCalibration) Then
        result.Items.Add(GetOptionCatalogOptionItem(Options.IndividualCalibration, bm.Brand))
      End If
      If selectedOptions.Contains(Options.SiliconeFree) Then
        result.Items.Add(GetOptionCatalogOptionItem(Options.SiliconeFree, bm.Brand))
      End If

      ' The diameter is compared exactly with 0.375, the larger of the two listed values.
      If bm.StemDiameter = 0.375 Then
        result.Items.Add(New CatalogOptionItem("Stem Dia.", If(bm.Brand = Brands.Ashcroft, "3B", "A")))
      End If

      If bm.DialFillType = DialFillTypes.Liquid_Silicone Then
        If bm.Brand = Brands.LANDAVEL Then
          result.Items.Add(New CatalogOptionItem("SiliconeLiquid", "L"))
        End If
      End If

      ' For LANDAVEL, "Z" stands for no options at all. For Ashcroft, a leading "X$" is inserted
      ' before the options whenever any option or extra exists. Brand Other gets neither.
      Select Case bm.Brand
        Case Brands.LANDAVEL
          ' And evaluates both counts, and "Z" is added only when both are zero. With a dual scale
          ' and Other tagging "Red", the items are D, then X with the description "Other Tagging:
          ' Red". With free text and nothing else, X is the only item.
          If result.Items.Count = 0 And additionalOptions.Count = 0 Then
            result.Items.Add(New CatalogOptionItem("Options", "Z"))
          Else
            If additionalOptions.Count > 0 Then
              Dim co As New CatalogOptionItem("Options", "X")
              co.Description = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(additionalOptions, "; ")
              result.Items.Add(co)
            End If
          End If
        Case Brands.Ashcroft
          If result.Items.Count > 0 Or additionalOptions.Count > 0 Then
            Dim co As New CatalogOptionItem(String.Empty, "X$")
            result.Items.Insert(0, co)
          End If
      End Select

      Return result
    End Function

    ''' <summary>
    ''' Option ids "1" to "7" are the part-number positions, and the order differs by brand.
    ''' LANDAVEL uses brand, style, size, connection, length, options, range. Ashcroft uses brand,
    ''' size, connection, style, length, options, range. Brand Other gets only the brand option. The
    ''' options entry reads s.Bimetal, not Me, so s.Bimetal is expected to be this instance.
    ''' </summary>
    Public Function GetCatalogOptions(ByVal s As StandardSensor) As List(Of CatalogOption)
      Dim bm As BimetalProperties = Me
      Dim result As New List(Of CatalogOption)

      result.Add(GetBrandCatalogOption("1", bm))
      Select Case bm.Brand
        Case Brands.LANDAVEL
          result.Add(Me("2", bm))
          result.Add(GetDialSizeCatalogOption("3", bm))
          result.Add(GetConnectionStyleCatalogOption("4", bm))
          result.Add(GetStemLengthCatalogOption("5", bm))
          result.Add(GetBimetalOptionsCatalogOption("6", s))
          result.Add(GetTempRangeCatalogOption("7", bm))
        Case Brands.Ashcroft
          result.Add(GetDialSizeCatalogOption("2", bm))
          result.Add(GetConnectionStyleCatalogOption("3", bm))
          result.Add(Me("4", bm))
          result.Add(GetStemLengthCatalogOption("5", bm))
          result.Add(GetBimetalOptionsCatalogOption("6", s))
          result.Add(GetTempRangeCatalogOption("7", bm))
      End Select

      Return result
    End Function

    ''' <summary>
    ''' Builds "Stem: &lt;diameter&gt; OD, &lt;length&gt; L" in the display units. When the display
    ''' units are Metric, the English value is added in parentheses after each one. The final
    ''' Replace removes any " (Std)" marker from the joined text.
    ''' </summary>
    Public Shared Function GetConstructionDescription(ByVal displaySettings As DisplaySettings, ByVal s As StandardSensor, ByVal noHtml As Boolean) As String
      Dim bm As BimetalProperties = s.Bimetal
      Dim result As New List(Of String)

      result.Add($"Stem: {GetDimensionString_Precise(displaySettings.DimensionUnits, bm.StemDiameter)}{If(displaySettings.DimensionUnits = UnitStandards.Metric, $" ({GetDimensionString_Precise(UnitStandards.English, bm.StemDiameter)})", String.Empty)} OD, {GetDimensionString_Precise(displaySettings.DimensionUnits, bm.StemLength)}{If(displaySettings.DimensionUnits = UnitStandards.Metric, $" ({GetDimensionString_Precise(UnitStandards.English, bm.StemLength)})", String.Empty)} L")
      Return Shenker.Library.Utilities.TextUtil.Replace(Shenker.Library.Utilities.TextUtil.JoinFromListOfString(result, ", "), " (Std)", String.Empty)
    End Function

    ''' <summary>
    ''' Joins three parts with semicolons: the brand string followed by "Bimetal Thermometer", the
    ''' dial phrase, and the L= length then OD= diameter, each with the English value added in
    ''' parentheses for Metric display. For brand Other, the first part reads like "Custom (P/N:
    ''' 123) Bimetal Thermometer".
    ''' </summary>
    Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
      Get
        Dim bm As BimetalProperties = Me
        Dim descriptionParts As New List(Of String)
        descriptionParts.Add($"{GetBrandString(bm)} Bimetal Thermometer")
        descriptionParts.Add($"Dial: {GetDialDescription(displaySettings, bm)}")
        Dim constructionPart As String = String.Empty
        constructionPart &= $"L={GetDimensionString_Precise(displaySettings.DimensionUnits, bm.StemLength)}{If(displaySettings.DimensionUnits = UnitStandards.Metric, $" ({GetDimensionString_Precise(UnitStandards.English, bm.StemLength)})", String.Empty)}"
        constructionPart &= $", OD={GetDimensionString_Precise(displaySettings.DimensionUnits, bm.StemDiameter)}{If(displaySettings.DimensionUnits = UnitStandards.Metric, $" ({GetDimensionString_Precise(UnitStandards.English, bm.StemDiameter)})", String.Empty)}"
        descriptionParts.Add(constructionPart)
        Dim result As String = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(descriptionParts, "; ")
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Delegates with an empty prefix, so the keys are written without any prefix.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
      Get
        Return Me.ObjectGraph(String.Empty)
      End Get
    End Property

    ''' <summary>
    ''' The base keys Id, TypeClass, Name, UserId and DisplaySettings are removed, so the graph
    ''' holds only thermometer settings. Enum values are saved by name, so renaming any enum member
    ''' breaks loading of saved graphs.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
      Get
        Dim result As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

        result.Remove($"{keyPrefix}Id")
        result.Remove($"{keyPrefix}TypeClass")
        result.Remove($"{keyPrefix}Name")
        result.Remove($"{keyPrefix}UserId")
        result.Remove($"{keyPrefix}DisplaySettings")
        ' Brand is stored by name. BrandOther and the part number are written only for Other,
        ' which matches the only case in which FillFromObjectGraph reads them.
        result($"{keyPrefix}Brand") = Brand.ToString
        If Brand = Brands.Other Then
          result($"{keyPrefix}BrandOther") = BrandOther
          result($"{keyPrefix}NonLANDAVELPartNumber") = NonLANDAVELPartNumber
        End If

        ' The dial settings are stored as one nested object under the prefixed "Dial" key, not as
        ' flat keys. Loading expects that nesting under the same key.
        result($"{keyPrefix}Dial") = DialObjectGraph

        result($"{keyPrefix}ConnectionStyle") = ConnectionStyle.ToString
        ' StemMaterial is dereferenced without a check, so it must not be Nothing when the graph
        ' is built. The constructor supplies an instance.
        result($"{keyPrefix}StemMaterial") = StemMaterial.ObjectGraph(False)
        result($"{keyPrefix}StemLength") = StemLength
        result($"{keyPrefix}StemDiameter") = StemDiameter

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Loads with an empty prefix, the counterpart of the parameterless ObjectGraph.
    ''' </summary>
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub

    ''' <summary>
    ''' A Brand that is missing or unparseable loads as Other, not as LANDAVEL, which is the default
    ''' of a new instance. BrandOther and the part number are read only for Other; for any other
    ''' brand they keep their previous values.
    ''' </summary>
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, ByVal keyPrefix As String)
      ' Base fields load first, then each thermometer field is read from the keys that ObjectGraph
      ' writes under the same prefix.
      MyBase.FillFromObjectGraph(jObj, keyPrefix)

      Brand = Shenker.Library.Utilities.Helper.ParseEnum(GetType(Brands), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Brand"), Brands.Other)
      If Brand = Brands.Other Then
        BrandOther = Trim$(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "BrandOther"))
        NonLANDAVELPartNumber = Trim$(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "NonLANDAVELPartNumber"))
      End If

      ' Dial
      Dim dialGraph As String = AppHelper.ParseJSONObjectValue(jObj, $"{keyPrefix}Dial", String.Empty)
      ' The nested dial object is read back as JSON text and parsed again. When the key is missing
      ' or empty, every dial field keeps its current value instead of being reset.
      If Not String.IsNullOrEmpty(dialGraph) Then
        Dim jObjDial As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.JsonConvert.DeserializeObject(dialGraph)
        ' Each dial enum falls back to its zero member when the saved name is missing or unknown:
        ' AllAngle, HeavyDutyGlass, None and Single_F. Brand, by contrast, falls back to Other.
        DialStyle = Shenker.Library.Utilities.Helper.ParseEnum(GetType(DialStyles), AppHelper.ParseJSONObjectValue(jObjDial, "Style"), DialStyles.AllAngle)
        DialStyle_Other = Trim$(AppHelper.ParseJSONObjectValue(jObjDial, "StyleOther"))
        ' A missing size loads as 0. For LANDAVEL that yields dial size symbol "X", and
        ' TempRangeObject then hides the size 5 only ranges.
        DialSize = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObjDial, "Size", 0))
        DialWindowType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(DialWindowTypes), AppHelper.ParseJSONObjectValue(jObjDial, "WindowType"), DialWindowTypes.HeavyDutyGlass)
        DialFillType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(DialFillTypes), AppHelper.ParseJSONObjectValue(jObjDial, "FillType"), DialFillTypes.None)
        DialScaleType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(DialScaleTypes), AppHelper.ParseJSONObjectValue(jObjDial, "ScaleType"), DialScaleTypes.Single_F)
        ' TempRange is restored as plain text and is not checked against GetTempRangeList.
        ' TempRangeObject resolves it later against the loaded scale, fill, style and size.
        TempRange = Trim$(AppHelper.ParseJSONObjectValue(jObjDial, "TempRange"))
      End If

      ' The connection falls back to None. The stem length and diameter below fall back to 0 when
      ' their keys are absent.
      ConnectionStyle = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ConnectionStyles), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ConnectionStyle"), ConnectionStyles.None)
      ' The stem material is rebuilt from its own nested graph, the counterpart of
      ' StemMaterial.ObjectGraph(False) in ObjectGraph.
      StemMaterial = Materials.Material.GetMaterialFromObjectGraph(AppHelper.ParseJSONObjectValue(jObj, $"{keyPrefix}StemMaterial", String.Empty))
      StemLength = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "StemLength", 0))
      StemDiameter = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "StemDiameter", 0))
    End Sub

  End Class

End Namespace
