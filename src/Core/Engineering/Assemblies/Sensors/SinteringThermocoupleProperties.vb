' Holds the configurable choices for a sintering thermocouple: tube material, fitting type,
' process NPT size and cold-end option. Shared lookup methods turn each enum value into a
' CatalogOptionItem with a display name, catalog symbol and optional description. The list
' builders use those items to produce GenericObject entries for pickers, and the CatalogOption
' wrappers put one item under a caller-supplied option id. GetAttachingDevice and
' GetColdEndTermination derive related assembly objects from the stored choices. ObjectGraph and
' FillFromObjectGraph write and read the four settings as JSON under the same prefixed keys, so
' the two must stay in step.
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json.Linq

Namespace Core.Engineering.Assemblies.Sensors
	<Serializable()>
	Public Class SinteringThermocoupleProperties
        Inherits EngineeringObject

		''' <summary>
		''' Underlying values are explicit and not contiguous. Enum.GetValues returns members in
		''' ascending numeric order, so pickers list Unknown first and Other last.
		''' </summary>
		Public Enum TubeMaterials
			Unknown = 0
			PlatinumRhodium_10 = 110
			PlatinumRhodium_20 = 120
			Inconel_600 = 260
			Alumina_I600Sleeve_3 = 363
			Molybdenum = 400
			Molybdenum_LX = 410
			Molybdenum_TungstenCoated = 450
			Tantalum = 500
			Titanium = 600
			Other = 100000
		End Enum

		''' <summary>
		''' Until set, this defaults to Unknown, because Unknown is the zero member.
		''' </summary>
		Private _tubeMaterial As TubeMaterials
		Public Property TubeMaterial As TubeMaterials
			Get
				Return _tubeMaterial
			End Get
			Set(value As TubeMaterials)
				_tubeMaterial = value
			End Set
		End Property

		''' <summary>
		''' For Unknown this returns the placeholder "(Select Material)".
		''' </summary>
		Public Shared Function GetTubeMaterialOptionString(tubeMaterial As TubeMaterials) As String
			Dim cop As CatalogOptionItem = GetTubeMaterialCatalogOption(tubeMaterial)
			Return cop.Name
		End Function

		''' <summary>
		''' bShow is always True here, so every member, including Unknown and Other, produces one
		''' entry. The Id is the member name (e.g. "Molybdenum_LX"), which is the same text that
		''' FillFromObjectGraph parses back.
		''' </summary>
		Public Shared Function GetTubeMaterialList() As List(Of GenericObject)
			Dim lst As List(Of GenericObject) = New List(Of GenericObject)()

			For Each tubeMaterial As TubeMaterials In [Enum].GetValues(GetType(TubeMaterials)).Cast(Of TubeMaterials)().ToList()
				Dim bShow As Boolean = True
				If bShow Then
					Dim cop As CatalogOptionItem = GetTubeMaterialCatalogOption(tubeMaterial)
					lst.Add(New GenericObject With {.Id = tubeMaterial.ToString(), .Name = cop.Name, .Description = cop.Description})
				End If
			Next

			Return lst
		End Function

        ''' <summary>
        ''' The code defaults to the member name, and only Unknown clears it. The description is
        ''' filled only for the Molybdenum variants, Tantalum and Titanium, and stays empty for the
        ''' rest. Example: Molybdenum_TungstenCoated gives code "Molybdenum_TungstenCoated", symbol
        ''' "RT" and name "Tungsten Coated Molybdenum". An integer cast that matches no case keeps
        ''' its numeric ToString as the code, with an empty symbol and name.
        ''' </summary>
        Public Shared Function GetTubeMaterialCatalogOption(tubeMaterial As TubeMaterials) As CatalogOptionItem
            Dim code As String = tubeMaterial.ToString()
            Dim catSymbol As String = String.Empty
            Dim name As String = String.Empty
            Dim description As String = String.Empty

            Select Case tubeMaterial
                Case TubeMaterials.Unknown
                    code = String.Empty
                    catSymbol = String.Empty
                    name = "(Select Material)"
                Case TubeMaterials.PlatinumRhodium_10
                    catSymbol = "A"
                    name = "Platinum - 10% Rhodium"
                Case TubeMaterials.PlatinumRhodium_20
                    catSymbol = "B"
                    name = "Platinum - 20% Rhodium"
                Case TubeMaterials.Inconel_600
                    catSymbol = "M"
                    name = "Inconel 600"
                Case TubeMaterials.Alumina_I600Sleeve_3
                    catSymbol = "P"
                    ' The doubled quote is VB's escape, so the displayed name contains a single
                    ' inch mark after the 3.
                    name = "Alumina w 3"" I600 sleeve"
                Case TubeMaterials.Molybdenum
                    catSymbol = "R"
                    name = "Molybdenum"
                    description = "Purged and filled with high temperature inert gas"
                Case TubeMaterials.Molybdenum_LX
                    catSymbol = "RK"
                    name = "Molybdenum-LX"
                    description = "Purged and filled with high temperature inert gas"
                Case TubeMaterials.Molybdenum_TungstenCoated
                    catSymbol = "RT"
                    name = "Tungsten Coated Molybdenum"
                    description = "Purged and filled with high temperature inert gas"
                Case TubeMaterials.Tantalum
                    catSymbol = "S"
                    name = "Tantalum"
                    description = "Purged and filled with high temperature inert gas"
                Case TubeMaterials.Titanium
                    catSymbol = "T"
                    name = "Titanium"
                    description = "Purged and filled with high temperature inert gas"
                Case TubeMaterials.Other
                    catSymbol = "X"
                    name = "(Other)"
            End Select

            Return New CatalogOptionItem With {
                    .Code = code,
                    .CatalogSymbol = catSymbol,
                    .Name = name,
                    .Description = description
               }
        End Function

        ''' <summary>
        ''' For Unknown, the lookup is skipped, so the Material gets the name and symbol of a
        ''' freshly constructed CatalogOptionItem rather than the "(Select Material)" placeholder.
        ''' </summary>
        Public Shared Function GetTubeMaterial(tubeMaterial As TubeMaterials) As Material
            Dim leadMaterialCatOptItem As New CatalogOptionItem()
            If tubeMaterial <> TubeMaterials.Unknown Then
                leadMaterialCatOptItem = GetTubeMaterialCatalogOption(tubeMaterial)
            End If

            Return New Material With {.Name = leadMaterialCatOptItem.Name, .LANDAVELCatalogSymbol = leadMaterialCatOptItem.CatalogSymbol}
        End Function

        ''' <summary>
        ''' Reads the material from stc, not from any instance, and returns a CatalogOption holding
        ''' exactly one item.
        ''' </summary>
        Public Shared Function GetTubeMaterialCatalogOption(optionId As String, stc As SinteringThermocoupleProperties) As CatalogOption
            Dim cog As New CatalogOption(optionId)

            Dim cop As CatalogOptionItem = GetTubeMaterialCatalogOption(stc.TubeMaterial)

            cog.Items.Add(cop)

            Return cog
        End Function

        ''' <summary>
        ''' Maps a stem thickness to the next listed size up: 0.375→1/2, 0.25→3/8, 0.1875→1/4,
        ''' 0.125→3/16. Matching uses exact Double equality, so any value not exactly equal to a
        ''' listed case is returned unchanged.
        ''' </summary>
        Private Shared Function GetSleeveDiameter(stemThickness As Double) As Double
			Select Case stemThickness
				Case 0.375
					Return 1 / 2
				Case 0.25
					Return 3 / 8
				Case 0.1875
					Return 1 / 4
				Case 0.125
					Return 3 / 16
				Case Else
					Return stemThickness
			End Select
		End Function

		''' <summary>
		''' None is the zero member, so it is the default for a new instance and the fallback when
		''' parsing.
		''' </summary>
		Public Enum FittingTypes
			None = 0
			Fixed_SS = 200
			Fixed_SS_Reversed = 201
			Compression_SS_SS = 300
			Compression_SS_Teflon = 301
		End Enum

		Private _fittingType As FittingTypes
		Public Property FittingType As FittingTypes
			Get
				Return _fittingType
			End Get
			Set(value As FittingTypes)
				_fittingType = value
			End Set
		End Property

		''' <summary>
		''' Lists every fitting type, including None, in ascending numeric order, with the member
		''' name as Id.
		''' </summary>
		Public Shared Function GetFittingTypeList() As List(Of GenericObject)
			Dim lst As List(Of GenericObject) = New List(Of GenericObject)()

			For Each fittingType As FittingTypes In [Enum].GetValues(GetType(FittingTypes)).Cast(Of FittingTypes)().ToList()
				Dim cop As CatalogOptionItem = GetFittingTypeCatalogOption(fittingType)
				lst.Add(New GenericObject() With {.Id = fittingType.ToString(), .Name = cop.Name, .Description = cop.Description})
			Next

			Return lst
		End Function

		''' <summary>
		''' Code, shortName and description always stay empty, so only the name and the symbol
		''' differ by fitting. Example: Compression_SS_Teflon gives symbol "I" and name "Compression
		''' Fitting SS w/ Teflon Ferrule".
		''' </summary>
		Public Shared Function GetFittingTypeCatalogOption(fittingType As FittingTypes) As CatalogOptionItem
			Dim code As String = String.Empty
			Dim catalogSymbol As String = GetFittingTypeCatalogSymbol(fittingType)
			Dim name As String = String.Empty
			Dim shortName As String = String.Empty
			Dim description As String = String.Empty
			Dim specificsNarrative As String = String.Empty

            Select Case fittingType
                Case FittingTypes.None
                    name = "No Fitting (Std)"
                Case FittingTypes.Fixed_SS
                    name = "Fixed SS to Sheath"
                Case FittingTypes.Fixed_SS_Reversed
                    name = "Fixed SS, Reverse Mounted for Attaching Head"
                Case FittingTypes.Compression_SS_SS
                    name = "Compression Fitting SS w/ SS Ferrule"
                Case FittingTypes.Compression_SS_Teflon
                    name = "Compression Fitting SS w/ Teflon Ferrule"
            End Select

            Return New CatalogOptionItem With {
                    .Code = code,
                    .CatalogSymbol = catalogSymbol,
                    .Name = name,
                    .ShortName = shortName,
                    .Description = description
               }
        End Function

        ''' <summary>
        ''' Any value outside the five members falls through to "X". None maps to "Z", the same
        ''' letter GetProcessNPTCatalogSymbol uses for a zero size.
        ''' </summary>
        Public Shared Function GetFittingTypeCatalogSymbol(fittingType As FittingTypes) As String

            Select Case fittingType
                Case FittingTypes.None
                    Return "Z"
                Case FittingTypes.Fixed_SS
                    Return "G"
                Case FittingTypes.Fixed_SS_Reversed
                    Return "F"
                Case FittingTypes.Compression_SS_SS
                    Return "H"
                Case FittingTypes.Compression_SS_Teflon
                    Return "I"
            End Select

            Return "X"
		End Function


		''' <summary>
		''' Although this is an instance property, it reads the fitting from the stc argument rather
		''' than from Me.
		''' </summary>
		Public ReadOnly Property GetFittingCatalogOption(optionId As String, stc As SinteringThermocoupleProperties) As CatalogOption
			Get
				Dim cog As New CatalogOption(optionId)

				Dim cop As CatalogOptionItem = GetFittingTypeCatalogOption(stc.FittingType)

				cog.Items.Add(cop)

				Return cog
			End Get
		End Property

		''' <summary>
		''' A device is filled in only when a fitting is chosen and the NPT size is positive;
		''' otherwise a default AttachingDeviceProperties comes back. VB's And evaluates both
		''' operands. Example: Fixed_SS_Reversed with 0.25 gives Welded_Std, _SingleReversed and
		''' ProcessNPTSize 0.25. Fixed_SS with size 0 gives an unfilled device.
		''' </summary>
		Public Shared Function GetAttachingDevice(stc As SinteringThermocoupleProperties) As AttachingDeviceProperties
			Dim attDev As New AttachingDeviceProperties()

			If stc.FittingType <> FittingTypes.None And stc.ProcessNPTSize > 0.000 Then
				' _Single is set first, and only the reversed fixed fitting overrides it below.
				attDev.ThreadType = AttachingDeviceProperties.ThreadTypes._Single
				Select Case stc.FittingType
					Case FittingTypes.Fixed_SS
						attDev.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Welded_Std
					Case FittingTypes.Fixed_SS_Reversed
						attDev.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Welded_Std
						attDev.ThreadType = AttachingDeviceProperties.ThreadTypes._SingleReversed
					Case FittingTypes.Compression_SS_SS
						attDev.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_SS
					Case FittingTypes.Compression_SS_Teflon
						attDev.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Compression_SS_Teflon
				End Select
				attDev.ProcessNPTSize = stc.ProcessNPTSize
			End If

			Return attDev
		End Function

		''' <summary>
		''' Zero stands for no process thread: it maps to catalog symbol "Z" and suppresses the
		''' attaching device.
		''' </summary>
		Private _processNPTSize As Double
		Public Property ProcessNPTSize As Double
			Get
				Return _processNPTSize
			End Get
			Set(value As Double)
				_processNPTSize = value
			End Set
		End Property

		''' <summary>
		''' Keys are 0.125, 0.25 and 0.5, each paired with a precise English-unit dimension string
		''' from EngineeringUtil. Zero is not among the keys. Sort keeps the order ascending even if
		''' more values are added out of order.
		''' </summary>
		Public Shared Function GetProcessNPTSizes() As Dictionary(Of Double, String)
			Dim dct As New Dictionary(Of Double, String)
			Dim vals As New List(Of Double)
			vals.Add(0.125)
			vals.Add(0.25)
			vals.Add(0.5)
			vals.Sort()

			For Each v As Double In vals
				Dim s As String = EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, v)
				dct.Add(v, s)
			Next

			Return dct
		End Function

		''' <summary>
		''' Matching uses exact Double equality, so any size other than 0, 1/8, 1/4 or 1/2 yields
		''' "X".
		''' </summary>
		Public Shared Function GetProcessNPTCatalogSymbol(processNPT As Double) As String
            Select Case processNPT
                Case 0.00
                    Return "Z"
                Case 0.125
                    Return "C"
                Case 0.25
                    Return "B"
                Case 0.5
                    Return "A"
            End Select

            Return "X"
		End Function

		''' <summary>
		''' No member has value zero, so an unset field holds 0, which is no named member.
		''' Categories are derived from member-name prefixes, so renaming a member can change its
		''' category.
		''' </summary>
		Public Enum ColdEndOptions
			Plug_Standard = 100
			Plug_HighTemp = 101
			Plug_UltraHT_Glazed = 150
			Plug_UltraHT_Unglazed = 151
			Head_FlipTop_Aluminum = 1000
			Head_ScrewCover_Aluminum = 1001
			Head_ScrewCover_CastIron = 1002
			Head_ExpProof_Aluminum = 2000
		End Enum

		Private _coldEndOption As ColdEndOptions
		Public Property ColdEndOption As ColdEndOptions
			Get
				Return _coldEndOption
			End Get
			Set(value As ColdEndOptions)
				_coldEndOption = value
			End Set
		End Property

		''' <summary>
		''' Composes the category lookup with the head test for the stored option. It is true for
		''' the four Head_ members.
		''' </summary>
		Public ReadOnly Property ColdEndCategoryIsHead As Boolean
			Get
				Return GetColdEndCategoryIsHead(GetColdEndCategory(_coldEndOption))
			End Get
		End Property

		''' <summary>
		''' Relies on category names: Head_GeneralPurpose and Head_ExplosionProof give True, while
		''' Other and QuickConnector give False.
		''' </summary>
		Public Shared Function GetColdEndCategoryIsHead(ceCategory As ColdEndCategory) As Boolean
			Return ceCategory.ToString().StartsWith("Head")
		End Function

		Public Enum ColdEndCategory
			Other = 0
			QuickConnector = 100
			Head_GeneralPurpose = 200
			Head_ExplosionProof = 300
		End Enum

		''' <summary>
		''' Order matters: the Head_ExpProof_ test must come before the broader Head_ test, or
		''' explosion-proof heads would be classed as general purpose. "Plug_" is matched as a
		''' prefix, but "Jack_" and "PlugAndJack_" are matched anywhere in the name. Example:
		''' Head_ScrewCover_CastIron gives Head_GeneralPurpose, and the unnamed value 0 gives Other.
		''' </summary>
		Public Shared Function GetColdEndCategory(coldEndOption As ColdEndOptions) As ColdEndCategory
			If coldEndOption.ToString().StartsWith("Plug_") Or coldEndOption.ToString().[Contains]("Jack_") Or coldEndOption.ToString().[Contains]("PlugAndJack_") Then
				Return ColdEndCategory.QuickConnector
			ElseIf coldEndOption.ToString().StartsWith("Head_ExpProof_") Then
				Return ColdEndCategory.Head_ExplosionProof
			ElseIf coldEndOption.ToString().StartsWith("Head_") Then
				Return ColdEndCategory.Head_GeneralPurpose
			End If

			Return ColdEndCategory.Other
		End Function

		''' <summary>
		''' def is returned only for values outside the four named categories.
		''' </summary>
		Public Shared Function GetColdEndCategoryString(ceCategory As ColdEndCategory, def As String) As String
			Select Case ceCategory
				Case ColdEndCategory.Head_ExplosionProof
					Return "Heads (Explosion Proof)"
				Case ColdEndCategory.Head_GeneralPurpose
					Return "Heads (General Purpose)"
				Case ColdEndCategory.Other
					Return "Other Cold-End Terminations"
				Case ColdEndCategory.QuickConnector
					Return "Quick Connectors"
			End Select

			Return def
		End Function

		Public Shared Function GetColdEndCategoryStringByColdEndOption(coldEndOption As ColdEndOptions, def As String) As String
			Return GetColdEndCategoryString(GetColdEndCategory(coldEndOption), def)
		End Function

		''' <summary>
		''' With headsOnly set, only the four Head_ members pass. The name starts from the
		''' termination's catalog option. Plug entries replace it with fixed names that carry
		''' temperature limits, and head entries get a prefix. The description always comes from the
		''' catalog option. VB Select Case never falls through, so the missing Exit Select on the
		''' explosion-proof case changes nothing.
		''' </summary>
		Public Shared Function GetColdEndOptionList(headsOnly As Boolean) As List(Of GenericObject)
			Dim lst As List(Of GenericObject) = New List(Of GenericObject)()

			For Each ceo As ColdEndOptions In [Enum].GetValues(GetType(ColdEndOptions)).Cast(Of ColdEndOptions)().ToList()
				Dim bShow As Boolean = True
				If headsOnly Then
					If Not GetColdEndCategoryIsHead(GetColdEndCategory(ceo)) Then
						bShow = False
					End If
				End If
				If bShow Then
					Dim cet As ColdEndTermination = GetColdEndTermination(ceo)
					Dim cop As CatalogOptionItem = ColdEndTermination.GetColdEndTypeCatalogOption(cet)
					Dim name As String = cop.Name
					Dim desc As String = cop.Description
					Select Case ceo
						Case ColdEndOptions.Plug_Standard
							name = "Standard Plug [< 425F]"
							Exit Select
						Case ColdEndOptions.Plug_HighTemp
							name = "High Temp Plug [< 800F] (Std)"
							Exit Select
						Case ColdEndOptions.Plug_UltraHT_Glazed
							name = "Ultra High Temp Plug Glazed [< 1200F]"
							Exit Select
						Case ColdEndOptions.Plug_UltraHT_Unglazed
							name = "Ultra High Temp Plug Unglazed [< 1200F]"
							Exit Select
						Case ColdEndOptions.Head_ExpProof_Aluminum
							name = "Head, Exp. Proof - " & name
						Case ColdEndOptions.Head_FlipTop_Aluminum, ColdEndOptions.Head_ScrewCover_Aluminum, ColdEndOptions.Head_ScrewCover_CastIron
							name = "Head - " & name
							Exit Select
					End Select
					Dim ceCategory As ColdEndCategory = GetColdEndCategory(ceo)
					' Category is the ColdEndCategory member name, so a picker can group entries
					' by it.
					lst.Add(New GenericObject() With {.Category = ceCategory.ToString(), .Id = ceo.ToString(), .Name = name, .Description = desc})
				End If
			Next

			Return lst
		End Function

		''' <summary>
		''' Reads the option from stc, not from Me. Only the termination's catalog symbol is carried
		''' into the single item.
		''' </summary>
		Public ReadOnly Property GetColdEndOptionCatalogOption(optionId As String, stc As SinteringThermocoupleProperties) As CatalogOption
			Get
				Dim cog As New CatalogOption(optionId)
				Dim catSymbol As String = String.Empty

				Dim cet As ColdEndTermination = GetColdEndTermination(stc.ColdEndOption)
				catSymbol = ColdEndTermination.GetColdEndTypeCatalogOption(cet).CatalogSymbol

				Dim cop As New CatalogOptionItem("ColdEndTermination", String.Empty, catSymbol)

				cog.Items.Add(cop)

				Return cog
			End Get
		End Property

		''' <summary>
		''' Head options set the type and the head. Plug options set Connector, Plug and a plug/jack
		''' variant. An unmatched value, such as the unset 0, returns the termination as
		''' constructed.
		''' </summary>
		Public Shared Function GetColdEndTermination(coldEndOption As ColdEndOptions) As ColdEndTermination
			Dim cet As New ColdEndTermination()

			Select Case coldEndOption
				Case ColdEndOptions.Head_ExpProof_Aluminum
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Head
					cet.Head = ColdEndTermination.Heads.ExpProof_Aluminum
				Case ColdEndOptions.Head_FlipTop_Aluminum
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Head
					cet.Head = ColdEndTermination.Heads.FlipTop_Aluminum
				Case ColdEndOptions.Head_ScrewCover_Aluminum
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Head
					cet.Head = ColdEndTermination.Heads.ScrewCover_Aluminum
				Case ColdEndOptions.Head_ScrewCover_CastIron
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Head
					cet.Head = ColdEndTermination.Heads.ScrewCover_CastIron
				Case ColdEndOptions.Plug_HighTemp
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Connector
					cet.ConnectorType = ColdEndTermination.ConnectorTypes.Plug
					cet.PlugJackType = ColdEndTermination.PlugJackTypes.StandardHT
				Case ColdEndOptions.Plug_Standard
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Connector
					cet.ConnectorType = ColdEndTermination.ConnectorTypes.Plug
					cet.PlugJackType = ColdEndTermination.PlugJackTypes.Standard
				Case ColdEndOptions.Plug_UltraHT_Glazed
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Connector
					cet.ConnectorType = ColdEndTermination.ConnectorTypes.Plug
					cet.PlugJackType = ColdEndTermination.PlugJackTypes.UltraHT_Glazed
				Case ColdEndOptions.Plug_UltraHT_Unglazed
					cet.ColdEndType = ColdEndTermination.ColdEndTypes.Connector
					cet.ConnectorType = ColdEndTermination.ConnectorTypes.Plug
					cet.PlugJackType = ColdEndTermination.PlugJackTypes.UltraHT_Unglazed
			End Select

			Return cet
		End Function

		''' <summary>
		''' Returns the fixed code "4G" as both the option id and the item, whatever this instance's
		''' settings are.
		''' </summary>
		Public ReadOnly Property SectionCatalogOption As CatalogOption
			Get
				Dim code As String = "4G"
				Dim cog As New CatalogOption(code)

				Dim catalogOptionItem As New CatalogOptionItem("Section", code)

				cog.Items.Add(catalogOptionItem)

				Return cog
			End Get
		End Property

        ''' <summary>
        ''' The fields start at Unknown, None, 0 and the unnamed cold-end value 0.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Uses an empty prefix, so the keys are the bare names such as "TubeMaterial".
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base graph, removes its Id, TypeClass, Name, UserId and DisplaySettings
        ''' keys, and adds the four settings. Enums are written as member names, so renaming a
        ''' member breaks reading graphs already stored. Example: prefix "stc_" gives the key
        ''' "stc_TubeMaterial".
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim job As JObject = MyBase.ObjectGraph(keyPrefix)
                job.Remove(keyPrefix + "Id")
                job.Remove(keyPrefix + "TypeClass")
                job.Remove(keyPrefix + "Name")
                job.Remove(keyPrefix + "UserId")
                job.Remove(keyPrefix + "DisplaySettings")

                job(keyPrefix & "TubeMaterial") = Me.TubeMaterial.ToString()
                job(keyPrefix & "FittingType") = Me.FittingType.ToString()
                job(keyPrefix & "ProcessNPTSize") = Me.ProcessNPTSize
                job(keyPrefix & "ColdEndOption") = Me.ColdEndOption.ToString()

                Return job
            End Get
        End Property

        ''' <summary>
        ''' Uses an empty prefix, so this matches graphs written by the parameterless ObjectGraph.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            ' The base fill runs first, and the fields below are then set from the same prefixed
            ' keys that ObjectGraph writes.
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' Unknown is supplied as the fallback value for this enum.
            Me.TubeMaterial = Helper.ParseEnum(GetType(TubeMaterials), AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "TubeMaterial"), TubeMaterials.Unknown)
            ' A missing size is read with 0 as its default, which means no process thread.
            Me.ProcessNPTSize = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "ProcessNPTSize", 0))
            Me.FittingType = Helper.ParseEnum(GetType(FittingTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "FittingType"), FittingTypes.None)
            ' Plug_HighTemp is the fallback here, not the unnamed 0 that a new instance holds, so
            ' a round trip through an empty graph changes the cold-end option.
            Me.ColdEndOption = Helper.ParseEnum(GetType(ColdEndOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "ColdEndOption"), ColdEndOptions.Plug_HighTemp)
        End Sub

	End Class
End Namespace
