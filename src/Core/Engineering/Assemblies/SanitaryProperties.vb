' Describes the sanitary end fitting of an assembly, namely cap size, cap style and polish. Shared
' lookups turn each value into a display list, a readable label, a catalog symbol and a
' single-item catalog option built from that symbol. Cap sizes come from one fixed table of
' nominal inch sizes, rebuilt on each call, which the label, catalog-symbol and description code
' all consult. Instances round-trip through a JSON object graph that stores the enums by name and
' drops the base object's identity and display keys.
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports Newtonsoft.Json.Linq
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities


Namespace Core.Engineering.Assemblies

  <Serializable()>
  Public Class SanitaryProperties : Inherits EngineeringObject

    ''' <summary>
    ''' Other has the value zero and stands for no specific style: the style list omits it, the
    ''' description skips the cap text for it, and its catalog symbol is X.
    ''' </summary>
    Public Enum CapStyles
      Other
      TriClamp_16AMP
      BevelSeat_No13HNut
      BevelSeat_13HNut
      IClamp_16AI_14I
      PVGasket_16APV_No13HNut
      PVGasket_16APV_13HNut
      _3A4Adapter
    End Enum

    ''' <summary>
    ''' Highpolish is the first member and is the default both for a new instance and when a stored
    ''' polish is read back.
    ''' </summary>
    Public Enum PolishOptions
      Highpolish
      Electropolish
      Passivate
      Finepolish
      Ultrapolish
    End Enum

#Region " Class Members "

    Private _capSize As Double

    Private _capStyle As CapStyles

    Private _polish As PolishOptions = PolishOptions.Highpolish

#End Region

#Region " Public Properties "

    Public Property CapSize() As Double
      Get
        Return _capSize
      End Get
      Set(ByVal value As Double)
        _capSize = value
      End Set
    End Property

    ''' <summary>
    ''' Returns dictionary of preset standard cap sizes with decimal value representing inches as a key 
    ''' and GenericObject representing formatted string for display. 
    ''' GenericObject.Id: inches key value equal to key in dictionary.
    ''' GenericObject.Name: nearest fractional value and decimal notation for display matched to local standards
    ''' and enhanced for decimal value with common fraction when applicable [vg1.875/d1.87/" or 1-7/8/d1.87/"]
    ''' </summary>
    Public Shared Function GetStandardCapSizes(ByVal unitStandard As EngineeringUtil.UnitStandards) As Dictionary(Of Double, GenericObject)
      ' The result is keyed by nominal size; the helper dictionary below pairs each nominal size
      ' with the second number that the label shows in precise notation.
      Dim capSizes As New Dictionary(Of Double, GenericObject)
      Dim capSizesItems As New Dictionary(Of Double, Double)

      ' sanitary standard cap sizes (inches)
      capSizesItems.Add(0.5, 0.984)
      capSizesItems.Add(1, 1.984)
      capSizesItems.Add(2, 2.516)
      capSizesItems.Add(2.5, 3.047)
      capSizesItems.Add(3, 3.579)
      capSizesItems.Add(4, 4.682)
      capSizesItems.Add(6, 6.57)
      capSizesItems.Add(8, 8.563)
      capSizesItems.Add(10, 10.563)
      capSizesItems.Add(12, 12.563)

      ' Keys are exact Double values, so later lookups only match these ten nominal sizes; for
      ' example 0.75 is not a key even though it appears in the 1/2 label.
      For Each capSizeItem As KeyValuePair(Of Double, Double) In capSizesItems
        Dim capSizeNominal As Double = capSizeItem.Key
        Dim capSizeValue As Double = capSizeItem.Value

        ' create english symbolic value based on fraction/decimal
        Dim capSizeNominalString_Eng As String = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, capSizeNominal)
        ' The 1/2 and 1 entries also name 3/4 and 1-1/2, so their labels take the form of two
        ' English dimension strings joined by " or ".
        If capSizeNominal = 0.5 Then
          capSizeNominalString_Eng = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 0.5) & " or " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 0.75)
        ElseIf capSizeNominal = 1 Then
          capSizeNominalString_Eng = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 1) & " or " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 1.5)
        End If

        ' The Id is the nominal size as text; the Name joins the English nominal label, three
        ' spaces and, in brackets, the paired value formatted for the requested unit standard
        ' followed by the slash-zero symbol. For nominal 2 the bracket holds 2.516 in that
        ' standard.
        capSizes.Add(capSizeNominal, New GenericObject() With {.Id = CStr(capSizeNominal),
                                                          .Name = capSizeNominalString_Eng & TextUtil.RenderSpaces(3) & "[" & EngineeringUtil.GetDimensionString_Precise(unitStandard, capSizeValue) & " " & TextUtil.SYMBOL_SLASHZERO & "]"})
      Next

      Return capSizes
    End Function

    ''' <summary>
    ''' One inch, which is a key of the standard table.
    ''' </summary>
    Public Shared Function GetDefaultCapSize() As Double
      Return 1
    End Function

    Public Shared Function GetCapSizeString(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal capSize As Double) As String
      Dim capSizes As Dictionary(Of Double, GenericObject)
      Dim capSizeItem As New GenericObject

      capSizes = GetStandardCapSizes(unitStandard)
      ' Any size that is not an exact key, such as 0.75 or 5, yields an empty string instead of an
      ' error.
      If Not capSizes.TryGetValue(capSize, capSizeItem) Then
        Return String.Empty
      End If

      Return capSizeItem.Name
    End Function

    ''' <summary>
    ''' Maps a cap size to the two- or three-character size code used in catalog numbers, or to X
    ''' when the rounded size is not standard.
    ''' </summary>
    Public Shared Function GetCapSizeCatalogSymbol(ByVal capSize As Double) As String
      Dim capSizeInches As Double = RoundedInchesValue(capSize)

      ' 3/4 and 1-1/2 are listed under the 1/2 and 1 entries, so they count as standard too.
      If GetStandardCapSizes(EngineeringUtil.UnitStandards.English).ContainsKey(capSizeInches) OrElse capSizeInches = 0.75 OrElse capSizeInches = 1.5 Then
        ' Worked codes: 0.5 or 0.75 give 05, 1 or 1.5 give 15, 2.5 gives 25, and every other
        ' standard size takes the rounded whole number plus a zero, so 2 gives 20, 4 gives 40 and
        ' 12 gives 120.
        Select Case capSizeInches
          Case 0.5, 0.75
            Return "05"    ' 1/2 (or 3/4)
          Case 1, 1.5
            Return "15"    ' 1 (or 1-1/2)
          Case 2.5
            Return "25"    ' 2-1/2
          Case Else
            ' round value and add zero
            Return (Math.Round(capSizeInches, 0)).ToString() & "0"
        End Select

      End If ' standard cap size check

      ' Reached for any size outside the table and the two extra sizes, for example 5 inches.
      Return "X"    ' not standard cap size
    End Function

    ''' <summary>
    ''' Wraps the cap size code in a single-item catalog option; when the code is X the item also
    ''' carries the raw cap size in inches as its description, so the nonstandard value still shows.
    ''' </summary>
    Public Shared Function GetCapSizeCatalogOption(ByVal optionId As String, ByVal sanitaryProps As SanitaryProperties) As CatalogOption
      Dim catOption As New CatalogOption(optionId)
      Dim capSizeCatSymbol As String = GetCapSizeCatalogSymbol(sanitaryProps.CapSize)

      Dim optionItem As New CatalogOptionItem("CapSize",
                                              "Cap Size",
                                              capSizeCatSymbol)

      If optionItem.CatalogSymbol.Contains("X") Then
        optionItem.Description = EngineeringUtil.GetInchesString(sanitaryProps.CapSize)
      End If

      catOption.Items.Add(optionItem)

      Return catOption
    End Function

    Public Property CapStyle() As CapStyles
      Get
        Return _capStyle
      End Get
      Set(ByVal value As CapStyles)
        _capStyle = value
      End Set
    End Property

    ''' <summary>
    ''' Lists every cap style except Other, with the enum name as Id and the long label as Name.
    ''' </summary>
    Public Shared Function GetCapStyleList() As List(Of GenericObject)
      Dim capStyleList As New List(Of GenericObject)

      Dim capStyleItem As CapStyles
      For Each capStyleItem In [Enum].GetValues(GetType(CapStyles))
        If Not capStyleItem = 0 Then
          capStyleList.Add(New GenericObject() With {.Id = capStyleItem.ToString(),
                                                     .Name = GetCapStyleString(capStyleItem, False)})
        End If
      Next

      Return capStyleList
    End Function

    ''' <summary>
    ''' The long format adds the gasket or clamp part designation and the nut wording; Other, and
    ''' any undefined value, return an empty string.
    ''' </summary>
    Public Shared Function GetCapStyleString(ByVal capStyle As CapStyles, ByVal shortFormat As Boolean) As String
      Select Case capStyle
        Case CapStyles._3A4Adapter
          Return If(shortFormat, "3A4 Adapter", "3A4 Adapter")
        Case CapStyles.BevelSeat_13HNut
          Return If(shortFormat, "Bevel Seat (13H Nut)", "Bevel Seat w/ 13H Nut")
        Case CapStyles.BevelSeat_No13HNut
          Return If(shortFormat, "Bevel Seat", "Bevel Seat w/o 13H Nut")
        Case CapStyles.IClamp_16AI_14I
          Return If(shortFormat, "I Clamp", "I Clamp (16AI-14I)")
        Case CapStyles.PVGasket_16APV_13HNut
          Return If(shortFormat, "PV Gasket (13H Nut)", "PV Gasket (16APV) w/ 13H Nut")
        Case CapStyles.PVGasket_16APV_No13HNut
          Return If(shortFormat, "PV Gasket", "PV Gasket (16APV) w/o 13H Nut")
        Case CapStyles.TriClamp_16AMP
          Return If(shortFormat, "Tri-Clamp", "Tri-Clamp (16 AMP)")
        Case Else
          Return String.Empty
      End Select
    End Function

    ''' <summary>
    ''' One- or two-letter catalog codes; an H suffix marks the 13H nut variants, and Other falls to
    ''' X.
    ''' </summary>
    Public Shared Function GetCapStyleCatalogSymbol(ByVal capStyle As CapStyles) As String
      Select Case capStyle
        Case CapStyles._3A4Adapter
          Return "A"
        Case CapStyles.BevelSeat_13HNut
          Return "BH"
        Case CapStyles.BevelSeat_No13HNut
          Return "B"
        Case CapStyles.IClamp_16AI_14I
          Return "I"
        Case CapStyles.PVGasket_16APV_13HNut
          Return "PH"
        Case CapStyles.PVGasket_16APV_No13HNut
          Return "P"
        Case CapStyles.TriClamp_16AMP
          Return "T"
        Case Else
          Return "X"
      End Select
    End Function

    ''' <summary>
    ''' Builds a single-item catalog option from the current cap style's code, with no description
    ''' added even when the code is X.
    ''' </summary>
    Public Shared Function GetCapStyleCatalogOption(ByVal optionId As String, ByVal sanitaryProps As SanitaryProperties) As CatalogOption
      Dim catOption As New CatalogOption(optionId)

      Dim optionItem As New CatalogOptionItem("CapStyle",
                                              "Cap Style",
                                              GetCapStyleCatalogSymbol(sanitaryProps.CapStyle))

      catOption.Items.Add(optionItem)

      Return catOption
    End Function

    ''' <summary>
    ''' Example: a 2 inch cap gives 1.86; the value tracks CapSize directly, nonstandard sizes
    ''' included.
    ''' </summary>
    Public ReadOnly Property CapMaxRootDiameter() As Double
      Get
        Return Me.CapSize - 0.14    ' based on research of PartsList catalog cap max root diameters
      End Get
    End Property

    Public Property Polish() As PolishOptions
      Get
        Return _polish
      End Get
      Set(ByVal value As PolishOptions)
        _polish = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike the cap style list, every polish option is included, in enum order.
    ''' </summary>
    Public Shared Function GetPolishList() As List(Of GenericObject)
      Dim polishes As New List(Of GenericObject)

      Dim polishItem As PolishOptions
      For Each polishItem In [Enum].GetValues(GetType(PolishOptions))
        polishes.Add(New GenericObject() With {.Id = polishItem.ToString(),
                                               .Name = GetPolishString(polishItem, False)})
      Next

      Return polishes
    End Function

    ''' <summary>
    ''' The short form is derived from the enum member name by the title-case helper; the long form
    ''' names the finish and its roughness limit.
    ''' </summary>
    Public Shared Function GetPolishString(ByVal polish As PolishOptions, ByVal shortFormat As Boolean) As String
      If shortFormat Then
        ' short description
        Return TextUtil.GetParsedOnTitleCase(polish.ToString())
      Else
        ' long description
        Select Case polish
          Case PolishOptions.Electropolish
            Return "Electropolish After #4 Finish (<= 32 µin)"
          Case PolishOptions.Highpolish
            Return "High Polish #4 Finish (<= 32 µin)"
          Case PolishOptions.Passivate
            Return "Passivate After #4 Finish (<= 32 µin)"
          Case PolishOptions.Ultrapolish
            Return "Ultra Polish 8G Finish (<= 8 µin)"
          Case PolishOptions.Finepolish
            Return "Fine Polish (<= 20 µin)"
          Case Else
            Return "X"
        End Select
      End If
    End Function

    ''' <summary>
    ''' Single-letter catalog codes, with X for any value outside the five defined members.
    ''' </summary>
    Public Shared Function GetPolishCatalogSymbol(ByVal polish As PolishOptions) As String
      Select Case polish
        Case PolishOptions.Electropolish
          Return "E"
        Case PolishOptions.Highpolish
          Return "H"
        Case PolishOptions.Passivate
          Return "P"
        Case PolishOptions.Ultrapolish
          Return "V"
        Case PolishOptions.Finepolish
          Return "F"
        Case Else
          Return "X"
      End Select
    End Function

    Public Shared Function GetPolishCatalogOption(ByVal optionId As String, ByVal sanitaryProps As SanitaryProperties) As CatalogOption
      Dim catOption As New CatalogOption(optionId)

      Dim optionItem As New CatalogOptionItem("Polish",
                                              "Polish",
                                              GetPolishCatalogSymbol(sanitaryProps.Polish))

      catOption.Items.Add(optionItem)

      Return catOption
    End Function

#End Region

#Region " Construction "

    Public Sub New()
    End Sub

#End Region


#Region " Indexers "

    ''' <summary>
    ''' Default indexed property that summarizes the fitting for a given display settings object,
    ''' whose dimension units choose the cap size notation.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
      Get
        Dim result As New List(Of String)

        ' The cap part appears only when a style other than Other is set; a nonstandard size gives
        ' an empty size label, leaving only the style text after "Cap: ".
        If (Not _capStyle = 0) Then
          result.Add("Cap: " & GetCapSizeString(displaySettings.DimensionUnits, CapSize) & " " & GetCapStyleString(CapStyle, False))
        End If

        result.Add("Polish: " & GetPolishString(Polish, True))

        ' Example: a standard 2 inch Tri-Clamp with high polish yields "Cap: ", the 2 inch label,
        ' " Tri-Clamp (16 AMP), Polish: " and the short polish text.
        Dim myResult As String = TextUtil.JoinFromListOfString(result, ", ")

        Return myResult
      End Get
    End Property

#End Region


#Region " Public Overrides "

    Public Overrides ReadOnly Property ObjectGraph() As JObject
      Get
        Return ObjectGraph(String.Empty)
      End Get
    End Property

    ''' <summary>
    ''' Starts from the base graph and removes the identity, type, name, user and display keys,
    ''' leaving only the three sanitary values.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
      Get
        Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)

        ' remove properties from base object that do not apply
        jObj.Remove(keyPrefix & "Id")
        jObj.Remove(keyPrefix & "TypeClass")
        jObj.Remove(keyPrefix & "Name")
        jObj.Remove(keyPrefix & "UserId")
        jObj.Remove(keyPrefix & "DisplaySettings")

        ' SanitaryProperties Class
        jObj(keyPrefix & "CapSize") = _capSize
        ' Enums are stored by member name rather than number, and FillFromObjectGraph parses these
        ' names back.
        jObj(keyPrefix & "CapStyle") = _capStyle.ToString()
        jObj(keyPrefix & "Polish") = _polish.ToString()

        Return jObj
      End Get
    End Property


    Public Overloads Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub

    ''' <summary>
    ''' Reads back the keys that ObjectGraph writes, passing 0, Other and Highpolish as the fallback
    ''' values for cap size, cap style and polish.
    ''' </summary>
    Public Overloads Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
      ' EngineeringObject Class
      MyBase.FillFromObjectGraph(jObj, keyPrefix)

      ' SanitaryProperties Class
      CapSize = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CapSize"), 0)
      CapStyle = Helper.ParseEnum(GetType(CapStyles), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CapStyle"), CapStyles.Other)
      Polish = Helper.ParseEnum(GetType(PolishOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Polish"), PolishOptions.Highpolish)
    End Sub

#End Region

  End Class

End Namespace
