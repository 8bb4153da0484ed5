' Describes a thermowell flange by its nominal size, facing, pressure rating, material and a
' full-penetration-weld flag, and turns those values into display text, selection lists, catalog
' option codes and JSON. The shared functions either build option dictionaries or lists for a
' thermowell type, or map one stored value to a catalog symbol; the catalog-option builders call
' those mappers and add a free-text description whenever the symbol contains "X". The weld flag
' affects both the size symbol and the extended facing text. ObjectGraph and FillFromObjectGraph
' use the same prefixed keys, so a graph written by one can be read back by the other.
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Assemblies.Thermowells
    <Serializable()> _
    Public Class FlangeProperties
        Inherits EngineeringObject

#Region " Size "

        Private _size As Double
        Public Property Size() As Double
            Get
                Return _size
            End Get
            Set(value As Double)
                _size = value
            End Set
        End Property
        ''' <summary>
        ''' The overloads chain into the two-argument version, defaulting to the English unit
        ''' standard and to the Unknown thermowell type, which keeps every size.
        ''' </summary>
        Public Shared Function GetStandardSizes() As Dictionary(Of Double, GenericObject)
            Return GetStandardSizes(EngineeringUtil.UnitStandards.English)
        End Function
        Public Shared Function GetStandardSizes(thermowellType As Thermowell.ThermowellTypes) As Dictionary(Of Double, GenericObject)
            Return GetStandardSizes(EngineeringUtil.UnitStandards.English, thermowellType)
        End Function
        Public Shared Function GetStandardSizes(unitStandard As EngineeringUtil.UnitStandards) As Dictionary(Of Double, GenericObject)
            Return GetStandardSizes(unitStandard, Thermowell.ThermowellTypes.Unknown)
        End Function
        ''' <summary>
        ''' Builds the selectable flange sizes in inches, keyed by the numeric size, in ascending
        ''' order. The display names are always formatted with the English unit standard, whatever
        ''' unitStandard is passed.
        ''' </summary>
        Public Shared Function GetStandardSizes(unitStandard As EngineeringUtil.UnitStandards, thermowellType As Thermowell.ThermowellTypes) As Dictionary(Of Double, GenericObject)
            Dim standards As New Dictionary(Of Double, GenericObject)
            Dim standardsList As New List(Of Double)
            standardsList.Add(0.5)
            ' For the one excluded thermowell type, 0.75, 1.75 and everything above 3.0 are left
            ' out, so that type gets 0.5, 1.0, 1.5, 2.0, 2.5 and 3.0.
            If thermowellType <> Thermowell.ThermowellTypes.SwiftWell Then
                standardsList.Add(0.75)
            End If
            standardsList.Add(1.0)
            standardsList.Add(1.5)
            If thermowellType <> Thermowell.ThermowellTypes.SwiftWell Then
                standardsList.Add(1.75)
            End If
            standardsList.Add(2.0)
            standardsList.Add(2.5)
            standardsList.Add(3.0)
            If thermowellType <> Thermowell.ThermowellTypes.SwiftWell Then
                standardsList.Add(4.0)
                standardsList.Add(6.0)
                standardsList.Add(8.0)
                standardsList.Add(10.0)
                standardsList.Add(12.0)
            End If
            ' The Id is the size as a string and the Name is its precise inch text; Dictionary.Add
            ' would throw on a repeated size, but the list has none.
            For Each dbl As Double In standardsList
                standards.Add(dbl, New GenericObject With {.Id = CStr(dbl), .Name = EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, dbl)})
            Next
            Return standards
        End Function
        Public Shared Function GetSizeString(size As Double) As String
            Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, size)
        End Function
        ''' <summary>
        ''' Rounds the size first and then matches it exactly, so only 1, 1.5, 2 and 3 inches get a
        ''' numeric code; any other size gets "X". For example, 1.5 gives "4", and with the weld
        ''' flag set it gives "F4".
        ''' </summary>
        Public Shared Function GetSizeCatalogSymbol(flange As FlangeProperties) As String
            Dim value = EngineeringObject.RoundedInchesValue(flange.Size)
            Dim symbol As String = "X"
            Select Case value
                Case 1.0
                    symbol = "3"
                Case 1.5
                    symbol = "4"
                Case 2.0
                    symbol = "5"
                Case 3.0
                    symbol = "6"
            End Select
            ' The weld prefix is applied after the size lookup, so an unlisted size with the weld
            ' flag set becomes "FX".
            If flange.FullPenetrationWeld Then
                symbol = "F" & symbol
            End If
            Return symbol
        End Function
        Public Shared Function GetSizeCatalogOption(optionId As String, flange As FlangeProperties) As CatalogOption
            Dim [option] As New CatalogOption(optionId)
            Dim sizeSym = GetSizeCatalogSymbol(flange)
            Dim optionItem As New CatalogOptionItem("FlangeSize", "Flange Size", sizeSym)
            ' Contains is used rather than an equality test so that both "X" and "FX" get the inch
            ' text as their description.
            If optionItem.CatalogSymbol.Contains("X") Then
                optionItem.Description = EngineeringUtil.GetInchesString(flange.Size)
            End If
            [option].Items.Add(optionItem)
            Return [option]
        End Function

#End Region

#Region " Facing "

        Private _flangeFacing As FlangeFacing
        ''' <summary>
        ''' Facing is stored in JSON by its name, so renaming a member breaks reading graphs that
        ''' were saved earlier.
        ''' </summary>
        Public Enum FlangeFacing
            Other = 0
            Raised = 1
            Flat = 2
            RingJointType = 3
            VanStone = 4
            VanStone_Lapping = 5
        End Enum

        Public Property Facing() As FlangeFacing
            Get
                Return _flangeFacing
            End Get
            Set(value As FlangeFacing)
                _flangeFacing = value
            End Set
        End Property
        ''' <summary>
        ''' Free text shown after "Other: " when Facing is Other; the facing catalog option also
        ''' uses it as its description.
        ''' </summary>
        Private _facingOther As String
        Public Property FacingOther() As String
            Get
                Return _facingOther
            End Get
            Set(value As String)
                _facingOther = value
            End Set
        End Property
        ''' <summary>
        ''' Splits the enum name into words; for example, RingJointType becomes "Ring Joint Type" in
        ''' long form and "Ring Joint" in short form, because "Type" is removed first. An underscore
        ''' followed by a space becomes a hyphen, so VanStone_Lapping reads with a hyphen between
        ''' its parts.
        ''' </summary>
        Public Shared Function GetFacingString(facing As FlangeFacing, shortForm As Boolean) As String
            Dim str As String
            If shortForm Then
                str = TextUtil.SeparateOnTitleCase(facing.ToString.Replace("Type", "")).Replace("_ ", "-")
            Else
                str = TextUtil.SeparateOnTitleCase(facing.ToString)
                str = TextUtil.Replace(str, "_ ", "-")
            End If
            Return str
        End Function
        ''' <summary>
        ''' Lists the selectable facings with the enum name as Id, which lets FillFromObjectGraph's
        ''' enum parse read the choice back. Other is never offered. For the excluded thermowell
        ''' type the list is Raised (Std), Flat and Ring Joint Type.
        ''' </summary>
        Public Shared Function GetFlangeFacingList(thermowellType As Thermowell.ThermowellTypes) As List(Of GenericObject)
            Dim options As New List(Of GenericObject)
            ' Enum.GetValues returns the members in numeric order, which sets the display order.
            For Each fReq As FlangeFacing In [Enum].GetValues(GetType(FlangeFacing))
                If fReq <> FlangeFacing.Other Then
                    Dim add = True
                    Select Case fReq
                        Case FlangeFacing.VanStone, FlangeFacing.VanStone_Lapping
                            If thermowellType = Thermowell.ThermowellTypes.SwiftWell Then
                                add = False
                            End If
                    End Select
                    If add Then
                        Dim name = GetFacingString(fReq, False)
                        If fReq = FlangeFacing.Raised Then
                            name = name + " (Std)"
                        End If
                        options.Add(New GenericObject With {.Id = fReq.ToString, .Name = name})
                    End If
                End If
            Next
            Return options
        End Function
        ''' <summary>
        ''' Other always gives "Other: " plus FacingOther, even if that text is empty. Otherwise the
        ''' facing is described in one of two ways, chosen by the weld flag and the facing type.
        ''' </summary>
        Public Shared Function GetFacingString(flange As FlangeProperties, extended As Boolean, shortForm As Boolean) As String
            If flange.Facing = FlangeFacing.Other Then
                Return "Other: " + flange.FacingOther
            Else
                ' This branch runs only when the weld flag is set and the facing is not one of the
                ' two VanStone values. shortForm is ignored here, and "; FPW" is appended only
                ' when extended is True; for example, Raised with extended set gives "Raised;
                ' FPW".
                If flange.Facing = FlangeFacing.VanStone = False And flange.Facing = FlangeFacing.VanStone_Lapping = False _
                    And flange.FullPenetrationWeld Then
                    Dim str = TextUtil.SeparateOnTitleCase(flange.Facing.ToString)
                    Dim list As New List(Of String)
                    If extended Then
                        If flange.FullPenetrationWeld Then
                            list.Add("FPW")
                        End If
                    End If
                    If list.Count > 0 Then
                        str = str + "; " + TextUtil.JoinFromListOfString(list, ", ")
                    End If
                    Return str
                Else
                    ' Reached for both VanStone facings, and for any facing when the weld flag is
                    ' off, so the weld flag never appears in the text in those cases.
                    Return GetFacingString(flange.Facing, shortForm)
                End If
            End If
        End Function
        ''' <summary>
        ''' Other and any unlisted value match empty cases, fall out of the Select, and return
        ''' "OTH".
        ''' </summary>
        Public Shared Function GetFacingAbbreviation(facing As FlangeFacing) As String
            Select Case facing
                Case FlangeFacing.Flat
                    Return "FF"
                Case FlangeFacing.Raised
                    Return "RF"
                Case FlangeFacing.RingJointType
                    Return "RJT"
                Case FlangeFacing.VanStone
                    Return "VS"
                Case FlangeFacing.VanStone_Lapping
                    Return "VSL"
                Case FlangeFacing.Other
                Case Else
            End Select
            Return "OTH"
        End Function
        ''' <summary>
        ''' Facing catalog digits run 1 to 5 in the order Raised, Flat, RingJointType, VanStone,
        ''' VanStone_Lapping. Other falls through to "X".
        ''' </summary>
        Public Shared Function GetFacingCatalogSymbol(facing As FlangeFacing) As String
            Select Case facing
                Case FlangeFacing.Flat
                    Return "2"
                Case FlangeFacing.Raised
                    Return "1"
                Case FlangeFacing.RingJointType
                    Return "3"
                Case FlangeFacing.VanStone
                    Return "4"
                Case FlangeFacing.VanStone_Lapping
                    Return "5"
                Case FlangeFacing.Other
                Case Else
            End Select
            Return "X"
        End Function
        Public Shared Function GetFacingCatalogOption(optionId As String, flange As FlangeProperties) As CatalogOption
            Dim [option] As New CatalogOption(optionId)
            Dim facingSym = GetFacingCatalogSymbol(flange.Facing)
            Dim optionItem As New CatalogOptionItem("FlangeFacing", "Flange Facing", facingSym)
            ' The description is set to FacingOther for every facing, not only when the symbol is
            ' "X".
            optionItem.Description = flange.FacingOther
            [option].Items.Add(optionItem)
            Return [option]
        End Function

#End Region

#Region " Pressure Rating "

        Private _pressureRating As Double
        Public Property PressureRating() As Double
            Get
                Return _pressureRating
            End Get
            Set(value As Double)
                _pressureRating = value
            End Set
        End Property
        Public Shared Function GetStandardPressureRatings(pressureUnit As EngineeringUtil.UnitStandards) As Dictionary(Of Double, GenericObject)
            '   currently, only psi is supported, but return a dictionary of pressure ratings based on pressure unit standard for future use
            Dim standards As New Dictionary(Of Double, GenericObject)
            Dim standardsList As New List(Of Double)
            standardsList.Add(150)
            standardsList.Add(300)
            standardsList.Add(400)
            standardsList.Add(600)
            standardsList.Add(900)
            standardsList.Add(1500)
            standardsList.Add(2500)
            For Each pr As Double In standardsList
                ' Names carry a "#" suffix, so 600 is listed as "600#".
                standards.Add(pr, New GenericObject With {.Id = CStr(pr), .Name = CStr(pr) + "#"})
            Next
            Return standards
        End Function
        Public Shared Function GetPressureRatingString(unitStandard As EngineeringUtil.UnitStandards, pressureRating As Double, unknown As String) As String
            Return CStr(pressureRating) + "#"
        End Function
        ''' <summary>
        ''' Rounds to a PSI value and then matches it exactly against the listed classes, from 150
        ''' ("A") to 2500 ("G"). Any other rating, such as 750, gives "X".
        ''' </summary>
        Public Shared Function GetPressureRatingCatalogSymbol(pressureRating As Double) As String
            Dim value = EngineeringObject.RoundedPSIValue(pressureRating)
            Select Case value
                Case 150.0
                    Return "A"
                Case 300.0
                    Return "B"
                Case 400.0
                    Return "C"
                Case 600.0
                    Return "D"
                Case 900.0
                    Return "E"
                Case 1500.0
                    Return "F"
                Case 2500.0
                    Return "G"
                Case Else
            End Select
            Return "X"
        End Function
        Public Shared Function GetPressureRatingCatalogOption(optionId As String, flange As FlangeProperties) As CatalogOption
            Dim [option] As New CatalogOption(optionId)
            Dim pressureSym = GetPressureRatingCatalogSymbol(flange.PressureRating)
            Dim optionItem As New CatalogOptionItem("FlangePressureRating", "Flange Rating", pressureSym)
            ' Only an unlisted rating gets a description, here the rating formatted as PSI text.
            If optionItem.CatalogSymbol.Contains("X") Then
                optionItem.Description = EngineeringUtil.GetPSIString(flange.PressureRating)
            End If
            [option].Items.Add(optionItem)
            Return [option]
        End Function

#End Region

#Region " Material "

        Private _flangeMaterial As New Material
        Public Property Material() As Material
            Get
                Return _flangeMaterial
            End Get
            Set(value As Material)
                _flangeMaterial = value
            End Set
        End Property
        ''' <summary>
        ''' False when no Material object is set or when its name is null or empty.
        ''' </summary>
        Public ReadOnly Property HasMaterial() As Boolean
            Get
                Return If(_flangeMaterial Is Nothing, False, Not String.IsNullOrEmpty(_flangeMaterial.Name))
            End Get
        End Property
        ''' <summary>
        ''' The symbol comes from the material's own catalog symbol, not from a table in this class.
        ''' </summary>
        Public Shared Function GetMaterialCatalogOption(optionId As String, flange As FlangeProperties) As CatalogOption
            Dim [option] As New CatalogOption(optionId)
            Dim materialSym = flange.Material.LANDAVELCatalogSymbol
            Dim optionItem As New CatalogOptionItem("FlangeMaterial", String.Empty, materialSym, "FlangeMaterial", "Flange Mat.")
            ' As with size and rating, a symbol containing "X" gets the material name as its
            ' description.
            If optionItem.CatalogSymbol.Contains("X") Then
                optionItem.Description = flange.Material.Name
            End If
            [option].Items.Add(optionItem)
            Return [option]
        End Function

#End Region

#Region " Other "

        Private _fullPenetrationWeld As Boolean
        Public Property FullPenetrationWeld() As Boolean
            Get
                Return _fullPenetrationWeld
            End Get
            Set(value As Boolean)
                _fullPenetrationWeld = value
            End Set
        End Property

#End Region

#Region " Overrides "

        ''' <summary>
        ''' Joins size, extended facing text, pressure rating and material name with commas; the
        ''' weld flag shows up only through the facing text.
        ''' </summary>
        Overloads Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Dim data As New List(Of String)
                data.Add(GetSizeString(Size))
                data.Add(GetFacingString(Me, True, False))
                data.Add(GetPressureRatingString(displaySettings.DimensionUnits, PressureRating, String.Empty))
                data.Add(_flangeMaterial.Name)
                Dim result = TextUtil.JoinFromListOfString(data, ", ")
                Return result
            End Get
        End Property

#End Region

#Region " JSON "

        Overloads Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property
        Overloads Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                ' Starts from the base graph and removes the base-object keys, then writes this
                ' class's values under the same prefix so the result can sit beside other keys in
                ' one object.
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                'these fields are not shared as properties among all Engineering Properties objects. Ensure they are removed
                jObj.Remove(keyPrefix + "Id")
                jObj.Remove(keyPrefix + "TypeClass")
                jObj.Remove(keyPrefix + "Name")
                jObj.Remove(keyPrefix + "UserId")
                jObj.Remove(keyPrefix + "DisplaySettings")
                jObj(keyPrefix & "Size") = Size
                ' The facing is written by name; FillFromObjectGraph parses it back and falls back
                ' to Other.
                jObj(keyPrefix & "Facing") = Facing.ToString
                jObj(keyPrefix & "PressureRating") = PressureRating
                ' The material is nested as its own graph, and FillFromObjectGraph rebuilds it
                ' from the value under the same key.
                jObj(keyPrefix & "Material") = Material.ObjectGraph(False)
                jObj(keyPrefix & "FullPenetrationWeld") = FullPenetrationWeld
                Return jObj
            End Get
        End Property

        Overloads Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' Reads back the keys written by ObjectGraph. A missing or unparsable size or rating
        ''' becomes 0.0, the weld flag becomes False, and the facing becomes Other.
        ''' </summary>
        Overloads Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            Size = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Size"), 0.0)
            Facing = CType(Helper.ParseEnum(GetType(FlangeFacing), AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Facing"), FlangeFacing.Other), FlangeFacing)
            PressureRating = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "PressureRating"), 0.0)
            Material = Materials.Material.GetMaterialFromObjectGraph(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Material", String.Empty))
            FullPenetrationWeld = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "FullPenetrationWeld"), False)
        End Sub

#End Region

    End Class
End Namespace
