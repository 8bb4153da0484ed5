' Describes a custom nipple-and-union probe assembly and turns its chosen options into display
' text, a catalog part-number string and a keyed set of catalog options. Shared functions map the
' option enums and the material name to labels or to one-letter or one-digit catalog symbols.
' Instance properties hold the selections. TypeDescription and TypeDescriptionShort combine the
' type with the chosen device or fitting. The part-number builder and GetCatalogOptions read Type,
' the device or fitting, Length, Material.Name and PressureRating, and encode material and rating
' through the shared symbol functions. Nothing is cached, so every result reflects the properties
' at the moment of the call.
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials

Namespace Core.Engineering.Probes
Public Class CustomNippleUnionAssembly

#Region " Static "

  ''' <summary>
  ''' Unknown = 0 is the default value of a new instance's enum properties, so an option that was
  ''' never set reaches the Case Else or fallback branches below.
  ''' </summary>
  Public Enum Types
    Unknown = 0
    NippleOnly = 1
    NippleUnion = 2
    NippleUnionNipple = 3
    NippleUnionWeld = 4
    NippleUnionCompression = 5
  End Enum

  Public Enum SpringAttachingDeviceTypes
    Unknown = 0
    Std_Double_Threaded = 1
    Dbl_Threaded_Retainer = 2
    Dbl_Threaded_Bayonet = 3
  End Enum

  Public Enum CompressionFittingTypes
    Unknown = 0
    SS_SSFerrule = 1
    SS_TeflonFerrule = 2
    SS_LavaFerrule = 3
    SS_NylonFerrule = 4
    Brass_BrassFerrule = 5
  End Enum

  Public Enum PressureRatingOptions
    Unknown = 0
    _150 = 1
    _3000 = 2
    _6000 = 3
  End Enum

  ''' <summary>
  ''' The label carries the drawing number; Unknown gives an empty string.
  ''' </summary>
  Public Shared Function GetTypeString(ByVal type As Types) As String
    Select Case type
      Case Types.NippleOnly
        Return "Nipple Only (DWG #1)"
      Case Types.NippleUnion
        Return "Nipple-Union (DWG #2)"
      Case Types.NippleUnionNipple
        Return "Nipple-Union-Nipple (DWG #3)"
      Case Types.NippleUnionWeld
        Return "Nipple-Union-Weld (DWG #4)"
      Case Types.NippleUnionCompression
        Return "Nipple-Union-Comp (DWG #5)"
      Case Else
        Return String.Empty
    End Select
  End Function

  Public Shared Function GetSpringAttachingDeviceString(ByVal type As SpringAttachingDeviceTypes) As String
    Select Case type
      Case SpringAttachingDeviceTypes.Dbl_Threaded_Bayonet
        Return "Double Threaded w/Bayonet"
      Case SpringAttachingDeviceTypes.Dbl_Threaded_Retainer
        Return "Double Threaded w/Retainer"
      Case SpringAttachingDeviceTypes.Std_Double_Threaded
        Return "Standard Double Threaded"
      Case Else
        Return String.Empty
    End Select
  End Function

  ''' <summary>
  ''' This long label is the one TypeDescription puts in parentheses for compression assemblies.
  ''' </summary>
  Public Shared Function GetCompressionFittingString(ByVal type As CompressionFittingTypes) As String
    Select Case type
      Case CompressionFittingTypes.Brass_BrassFerrule
        Return "Brass Compr Ftg"
      Case CompressionFittingTypes.SS_LavaFerrule
        Return "SS Compr Ftg w/lava Fer"
      Case CompressionFittingTypes.SS_NylonFerrule
        Return "SS Compr Ftg w/Nyl. Fer"
      Case CompressionFittingTypes.SS_SSFerrule
        Return "SS Compr Ftg w/SS Fer"
      Case CompressionFittingTypes.SS_TeflonFerrule
        Return "SS Compr Ftg w/Tef. Fer"
      Case Else
        Return String.Empty
    End Select
  End Function

  ''' <summary>
  ''' This is the shorter counterpart used by TypeDescriptionShort, so a fitting added to the enum
  ''' needs a case here and in GetCompressionFittingString.
  ''' </summary>
  Public Shared Function GetCompressionFittingStringShort(ByVal type As CompressionFittingTypes) As String
    Select Case type
      Case CompressionFittingTypes.Brass_BrassFerrule
        Return "Brass Ftg"
      Case CompressionFittingTypes.SS_LavaFerrule
        Return "SS Ftg w/lava Fer"
      Case CompressionFittingTypes.SS_NylonFerrule
        Return "SS Ftg w/Nyl. Fer"
      Case CompressionFittingTypes.SS_SSFerrule
        Return "SS Ftg w/SS Fer"
      Case CompressionFittingTypes.SS_TeflonFerrule
        Return "SS Ftg w/Tef. Fer"
      Case Else
        Return String.Empty
    End Select
  End Function


  ''' <summary>
  ''' Only the weld and compression types report no spring loading; every other value, Unknown
  ''' included, returns "Yes".
  ''' </summary>
  Public Shared Function GetSpringLoadingString(ByVal type As Types) As String

    If type = Types.NippleUnionWeld Then
      Return "No. Welded."
    ElseIf type = Types.NippleUnionCompression Then
      Return "No. Compression."
    End If

    Return "Yes"

  End Function

  ''' <summary>
  ''' A new list is built on each call, so callers may change it freely. These names must match the
  ''' cases in GetMaterialCatalogSymbol, or the material gets no catalog letter.
  ''' </summary>
  Public Shared Function GetStandardMaterials() As List(Of Material)

    Dim lst As New List(Of Material)

    lst.Add(New Material("304 SS"))
    lst.Add(New Material("316 SS"))
    lst.Add(New Material("Black Steel"))
    lst.Add(New Material("Galvanized Steel"))

    Return lst

  End Function

  ''' <summary>
  ''' For example, "316 SS" gives "K". Any other text, including a differently spelled name, gives
  ''' an empty string, which GetCatalogOptions turns into an "X::" entry and the part number simply
  ''' omits.
  ''' </summary>
  Public Shared Function GetMaterialCatalogSymbol(materialName As String) As String

    Select Case materialName
      Case "304 SS"
        Return "H"
      Case "316 SS"
        Return "K"
      Case "Black Steel"
        Return "C"
      Case "Galvanized Steel"
        Return "G"
      Case Else
        Return String.Empty
    End Select

  End Function

  ''' <summary>
  ''' The number shown comes from the enum member name, such as "_3000", passed to RightFrom with
  ''' the underscore. Renaming a member therefore changes the text. Unknown returns the word
  ''' "Unknown", not an empty string.
  ''' </summary>
  Public Shared Function GetPressureRatingString(ByVal rating As PressureRatingOptions) As String

    If Not rating = PressureRatingOptions.Unknown Then

      Return RightFrom(rating.ToString(), "_") & " lb."

    End If

    Return PressureRatingOptions.Unknown.ToString

  End Function

  ''' <summary>
  ''' The digits follow enum order, 1 to 3. Unknown gives an empty string.
  ''' </summary>
  Public Shared Function GetPressureRatingCatalogSymbol(ByVal rating As PressureRatingOptions) As String

    Select Case rating
      Case PressureRatingOptions._150
        Return "1"
      Case PressureRatingOptions._3000
        Return "2"
      Case PressureRatingOptions._6000
        Return "3"
      Case Else
        Return String.Empty
    End Select

  End Function

  Public Shared Function GetAttachingDeviceCatalogSymbol(ByVal springAttachingDeviceType As SpringAttachingDeviceTypes, ByVal compressionFittingType As CompressionFittingTypes) As String
    Return String.Empty
  End Function

#End Region

  Public Property Type As Types
  ''' <summary>
  ''' _type is the backing field of the auto-property Type. Only NippleUnion appends the device, and
  ''' only compression appends the fitting label in parentheses. An Unknown type returns an empty
  ''' string.
  ''' </summary>
  Public Function TypeDescription() As String
    Dim d As String = String.Empty
    Select Case _type
      Case Types.NippleOnly
        d = "Nipple Only"
      Case Types.NippleUnion
        d = "Nipple-Union"
        Select Case _springAttachingDeviceType
          Case SpringAttachingDeviceTypes.Dbl_Threaded_Bayonet
            d &= "-Dbl Thread w/Bayonet"
          Case SpringAttachingDeviceTypes.Dbl_Threaded_Retainer
            d &= "-Dbl Thread w/Retainer"
          Case SpringAttachingDeviceTypes.Std_Double_Threaded
            d &= "-Dbl Threaded"
        End Select
      Case Types.NippleUnionNipple
        d = "Nipple-Union-Nipple"
      Case Types.NippleUnionWeld
        d = "Nipple-Union-Weld"
      Case Types.NippleUnionCompression
        d = "Nipple-Union-Comp (" & GetCompressionFittingString(_compressionFittingType) & ")"
    End Select
    Return d
  End Function

  ''' <summary>
  ''' This matches TypeDescription but uses the short fitting labels. Standard double threaded adds
  ''' no suffix here, so it reads just "Nipple-Union".
  ''' </summary>
  Public Function TypeDescriptionShort() As String
    Dim d As String = String.Empty
    Select Case _type
      Case Types.NippleOnly
        d = "Nipple Only"
      Case Types.NippleUnion
        d = "Nipple-Union"
        Select Case _springAttachingDeviceType
          Case SpringAttachingDeviceTypes.Dbl_Threaded_Bayonet
            d &= "-Bayonet"
          Case SpringAttachingDeviceTypes.Dbl_Threaded_Retainer
            d &= "-Retainer"
          Case SpringAttachingDeviceTypes.Std_Double_Threaded
        End Select
      Case Types.NippleUnionNipple
        d = "Nipple-Union-Nipple"
      Case Types.NippleUnionWeld
        d = "Nipple-Union-Weld"
      Case Types.NippleUnionCompression
        d = "Nipple-Union-Comp (" & GetCompressionFittingStringShort(_compressionFittingType) & ")"
    End Select
    Return d
  End Function

  Public Property SpringAttachingDeviceType As SpringAttachingDeviceTypes
  Public Property CompressionFittingType As CompressionFittingTypes
  Public Property Length As Double
  ''' <summary>
  ''' It starts as a new Material, so the builders can read Material.Name before a material is
  ''' assigned.
  ''' </summary>
  Public Property Material As New Material
  Public Property PressureRating As PressureRatingOptions

  ''' <summary>
  ''' This uses the same member-name parsing as GetPressureRatingString, converted with CDbl, so
  ''' _6000 gives 6000. Unknown gives 0.
  ''' </summary>
  Public ReadOnly Property PressureRatingValue As Double
    Get
      If Not _pressureRating = PressureRatingOptions.Unknown Then
        Return CDbl(RightFrom(_pressureRating.ToString(), "_"))

      End If
      Return 0
    End Get
  End Property

  ''' <summary>
  ''' The result is the type prefix, then Length rounded to four places (Math.Round's default
  ''' to-even midpoint, formatted with the current culture), the material letter, the rating digit
  ''' and "}". For example, retainer NippleUnion, length 6, "316 SS", _3000 gives "A{UN6K2}".
  ''' </summary>
  Public Function BuildLANDAVELPartNumber() As String
    Dim s As New Text.StringBuilder
    Select Case Type
      Case Types.NippleOnly
        s.Append("N{ZZ")
      ' Any device other than standard or retainer, Unknown included, gets the "B" prefix.
      Case Types.NippleUnion
        'attaching device
        s.Append(If(SpringAttachingDeviceType = SpringAttachingDeviceTypes.Std_Double_Threaded, "S{UN",
            If(SpringAttachingDeviceType = SpringAttachingDeviceTypes.Dbl_Threaded_Retainer, "A{UN", "B{UN")))
      Case Types.NippleUnionNipple
        s.Append("N{UN")
      Case Types.NippleUnionWeld
        s.Append("W{UN")
      ' The fitting letter comes before "2{UN". Any fitting other than the four named ones,
      ' including Unknown, falls through to "K". For example, SS_TeflonFerrule, 4.5, "304 SS",
      ' _6000 gives "I2{UN4.5H3}".
      Case Types.NippleUnionCompression
        'compression body and ferrule
        s.Append("" & If((CompressionFittingType = CompressionFittingTypes.Brass_BrassFerrule), "L", If((CompressionFittingType = CompressionFittingTypes.SS_SSFerrule), "H",
          If((CompressionFittingType = CompressionFittingTypes.SS_TeflonFerrule), "I",
          If((CompressionFittingType = CompressionFittingTypes.SS_LavaFerrule), "J", "K")))))
        s.Append("2{UN")
    End Select
    'length
    s.Append(Math.Round(Length, 4))
    'material
    s.Append(GetMaterialCatalogSymbol(Material.Name))
    'presure rating
    s.Append(GetPressureRatingCatalogSymbol(_pressureRating))
    ' An unmatched material or an Unknown rating appends nothing, and an Unknown Type leaves out
    ' the prefix, so the string then starts with the length.
    s.Append("}")
    Return s.ToString


  End Function

  ''' <summary>
  ''' Keys "8" to "8.5" carry the same fields as the part number, one value per key. Each path adds
  ''' each key once, because Dictionary.Add throws on a duplicate. An Unknown type adds only 8.3 to
  ''' 8.5.
  ''' </summary>
  Public Function GetCatalogOptions() As Dictionary(Of String, String)

    Dim options As New Dictionary(Of String, String)

    Select Case Type
      Case Types.NippleOnly
        options.Add("8", "N")
        options.Add("8.1", "Z")
        options.Add("8.2", "Z")
      Case Types.NippleUnion
        Select Case SpringAttachingDeviceType
          Case SpringAttachingDeviceTypes.Std_Double_Threaded
            options.Add("8", "S")
          Case SpringAttachingDeviceTypes.Dbl_Threaded_Retainer
            options.Add("8", "A")
          Case Else
            options.Add("8", "B")
        End Select
        options.Add("8.1", "U")
        options.Add("8.2", "N")
      Case Types.NippleUnionNipple
        options.Add("8", "N")
        options.Add("8.1", "U")
        options.Add("8.2", "N")
      Case Types.NippleUnionWeld
        options.Add("8", "W")
        options.Add("8.1", "U")
        options.Add("8.2", "N")
      Case Types.NippleUnionCompression
        'compression body and ferrule
        Dim body As String = String.Empty
        ' Unlike the part-number builder, an Unknown fitting leaves body empty here, so key "8"
        ' becomes just "2".
        Select Case CompressionFittingType
          Case CompressionFittingTypes.Brass_BrassFerrule
            body = "L"
          Case CompressionFittingTypes.SS_SSFerrule
            body = "H"
          Case CompressionFittingTypes.SS_TeflonFerrule
            body = "I"
          Case CompressionFittingTypes.SS_LavaFerrule
            body = "J"
          Case CompressionFittingTypes.SS_NylonFerrule
            body = "K"
        End Select
        options.Add("8", body & "2")
        options.Add("8.1", "U")
        options.Add("8.2", "N")
    End Select

    'length
    options.Add("8.3", CStr(Math.Round(Length, 4)))

    ' An unmatched material name is passed through as free text, such as "Brass" giving
    ' "X::Brass", or "X::??" when the name is empty or Nothing.
    Dim s = GetMaterialCatalogSymbol(Material.Name)
    If s = "X" Or String.IsNullOrEmpty(s) Then
      options.Add("8.4", "X::" & If(Not String.IsNullOrEmpty(Material.Name), Material.Name, "??"))
    Else
      options.Add("8.4", s)
    End If


    ' The rating has no free-text fallback, so Unknown always yields "X::??".
    Dim p = GetPressureRatingCatalogSymbol(_pressureRating)
    If p = "X" Or String.IsNullOrEmpty(p) Then
      options.Add("8.5", "X::??")
    Else
      options.Add("8.5", p)
    End If

    Return options

  End Function

End Class
End Namespace
