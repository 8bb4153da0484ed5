' Models the configurable options of a beaded thermocouple and turns them into catalog option
' codes, display lists, description text and a JSON object graph. Most logic lives in shared
' helpers that take an instance or a single enum value. The instance properties call those
' helpers, and GetCatalogOptions collects eight catalog options in order under ids "1" to "8".
' Many helpers get sizes and categories from enum member names by splitting on underscores or
' checking prefixes. Renaming an enum member can therefore change parsed sizes, categories,
' catalog symbols and the stored JSON. ObjectGraph and FillFromObjectGraph are the paired write
' and read paths for persistence.
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports FormHelper = Shenker.Library.Utilities.Helper

Namespace Core.Engineering.Assemblies.Sensors
	<Serializable>
	Public Class BeadedThermocoupleProperties
		Inherits EngineeringObject

		' Section 1. Thermocouple Type
		Public Enum JunctionTypes
			''' <summary>
			''' Description tests JunctionType = 0 to choose the welded bead wording, so WeldedBead
			''' must keep the value 0.
			''' </summary>
			WeldedBead = 0
			TwistedWeldedBead = 1
		End Enum

		''' <summary>
		''' The member names are used as display text by GetLimitsOfErrorString and are written to
		''' JSON by name.
		''' </summary>
		Public Enum LimitsOfErrorOptions
			Standard
			Special
		End Enum

		''' <summary>
		''' Each value equals its AWG number. GetWireGaugesString, GetWireGaugeCatalogSymbol and
		''' ObjectGraph take the text after the underscore as the gauge digits, and
		''' FillFromObjectGraph puts the underscore back before parsing.
		''' </summary>
		Public Enum WireGauges
			Unknown = 0
			_08 = 8
			_14 = 14
			_20 = 20
			_24 = 24
			_26 = 26
			_30 = 30
			Other = 10000
		End Enum

		''' <summary>
		''' The values left implicit follow 200, so Nipple_Coupling_SS_0250 is 201 up to
		''' Nipple_Coupling_SS_1500 at 206. The last four characters of each name are the process
		''' NPT size times 1000, which GetConnectionTypeProcessNPTSize and GetStandardConnectionType
		''' parse. The "Nipple_Union" prefix is what GetConnectionCategory tests.
		''' </summary>
		Public Enum ConnectionTypes
			None = 0
			Nipple_Union_SS_0500 = 100
			Nipple_Coupling_SS_0125 = 200
			Nipple_Coupling_SS_0250
			Nipple_Coupling_SS_0500
			Nipple_Coupling_SS_0750
			Nipple_Coupling_SS_1000
			Nipple_Coupling_SS_1250
			Nipple_Coupling_SS_1500
		End Enum

		''' <summary>
		''' GetColdEndCategory sorts these by name prefix ("Plug_", "Jack_", "PlugAndJack_",
		''' "Head_", "Head_ExpProof_"). GetColdEndOptionHead parses the text after "Head_" as a
		''' ColdEndTermination.Heads name, so head names must match that enum. The members without a
		''' value count up from the one before them, for example Plug_HighTemp = 101.
		''' </summary>
		Public Enum ColdEndOptions
			BareEnds = 0
			Lug_Spade = 10
			Plug_Standard = 100
			Plug_HighTemp
			Jack_Standard = 200
			Jack_HighTemp
			PlugAndJack_Standard = 300
			PlugAndJack_HighTemp
			Head_FlipTop_Aluminum = 1000
			Head_ScrewCover_Aluminum
			Head_ScrewCover_CastIron
			Head_ScrewCover_316SS
			Head_ExpProof_Aluminum = 2000
			Head_ExpProof_316SS
			OpenTerminalBlock = 3000
		End Enum
		''' <summary>
		''' GetColdEndCategoryIsHead treats any member whose name starts with "Head" as a head
		''' category.
		''' </summary>
		Public Enum ColdEndCategory
			Other = 0
			QuickConnector = 100
			Head_GeneralPurpose = 200
			Head_ExplosionProof = 300
		End Enum
		''' <summary>
		''' Each name holds the head size and conduit size in hundredths of an inch. For example,
		''' _50Head_75Conduit is a 0.5 head with 0.75 conduit. GetHeadConnectionSize and
		''' GetHeadConduitSize parse these names.
		''' </summary>
		Public Enum HeadConnectionSizeOptions
			_50Head_75Conduit = 0
			_75Head_75Conduit = 10
			_50Head_50Conduit = 20
		End Enum

		Public Enum ConnectionCategory
			None = 0
			Nipple_Union = 100
			Nipple_Coupling = 200
		End Enum

		''' <summary>
		''' Other is excluded from GetLeadWireInsulationTypesList. FillFromObjectGraph uses it as
		''' the fallback when a stored lead wire has no readable insulation type.
		''' </summary>
		Public Enum LeadWireInsulationTypes
			FiberglassSleeve = 0
			HeatShrink = 20
			MulliteFishSpineBeads = 30
			Other = 10000
		End Enum

		Public Enum InsulatorMaterialTypes
			Unknown = 0
			Mullite = 10
			Alumina = 20
		End Enum

#Region "Shared Methods Pertaining to Section 1"
		''' <summary>
		''' Returns a fixed set of selectable thermocouple types in display order.
		''' TCType.Types.Unknown is not in the set.
		''' </summary>
		Public Shared Function GetThermocoupleTypesList() As List(Of TCType.Types)
			Dim list As New List(Of TCType.Types) From {
				TCType.Types.J,
			TCType.Types.K,
			TCType.Types.N,
			TCType.Types.B,
			TCType.Types.R,
			TCType.Types.S,
			TCType.Types.C,
			TCType.Types.T,
			TCType.Types.E}
			Return list
		End Function

		''' <summary>
		''' The catalog symbol is the enum name itself, for example "K". An unknown type gets the
		''' placeholder "X".
		''' </summary>
		Public Shared Function GetThermocoupleTypeCatalogSymbol(btc As BeadedThermocoupleProperties) As String
			If Not btc.ThermocoupleType = TCType.Types.Unknown Then
				Return btc.ThermocoupleType.ToString
			Else
				Return "X"
			End If
		End Function

		''' <summary>
		''' Wraps the thermocouple type symbol in a single-item catalog option under the given
		''' option id.
		''' </summary>
		Public Shared Function GetThermocoupleTypeCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Dim cOption As New CatalogOption(optionId)

			Dim catalogSymbol As String = GetThermocoupleTypeCatalogSymbol(btc)
			Dim item As New CatalogOptionItem("ThermocoupleType", catalogSymbol)
			cOption.Items.Add(item)

			Return cOption
		End Function

		Public Shared Function GetElementTypesList() As List(Of ISensor.ElementTypes)
			Dim list As New List(Of ISensor.ElementTypes) From {
			ISensor.ElementTypes._Single,
			ISensor.ElementTypes.Dual}
			Return list
		End Function

		''' <summary>
		''' Uses the enum name directly, so the text is "Standard" or "Special".
		''' </summary>
		Public Shared Function GetLimitsOfErrorString(options As LimitsOfErrorOptions) As String
			Return options.ToString()
		End Function

		''' <summary>
		''' The symbol combines element count and accuracy. Single/Standard is "1", Dual/Standard is
		''' "2", Single/Special is "3" and Dual/Special is "4". Any other element type or limits
		''' value falls through to "X".
		''' </summary>
		Public Shared Function GetLimitsOfErrorCatalogSymbol(btc As BeadedThermocoupleProperties) As String
			Select Case btc.ElementType
				Case ISensor.ElementTypes._Single
					Select Case btc.LimitsOfError
						Case LimitsOfErrorOptions.Standard : Return "1"
						Case LimitsOfErrorOptions.Special : Return "3"
					End Select
				Case ISensor.ElementTypes.Dual
					Select Case btc.LimitsOfError
						Case LimitsOfErrorOptions.Standard : Return "2"
						Case LimitsOfErrorOptions.Special : Return "4"
					End Select
			End Select
			Return "X"
		End Function

		Public Shared Function GetLimitsOfErrorCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Dim cOption As New CatalogOption(optionId)

			Dim catalogSymbol As String = GetLimitsOfErrorCatalogSymbol(btc)
			Dim item As New CatalogOptionItem("LimitsOfError", catalogSymbol)
			cOption.Items.Add(item)

			Return cOption
		End Function

		''' <summary>
		''' Builds the list for the non-common case only, so WeldedBead is shown as "Welded Bead
		''' Only". The enum value becomes the Id.
		''' </summary>
		Public Shared Function GetJunctionTypesList() As List(Of GenericObject)
			Dim list As New List(Of GenericObject)
			For Each jt As JunctionTypes In [Enum].GetValues(GetType(JunctionTypes))
				Dim catOption As CatalogOptionItem = GetJunctionTypeCatalogOption(jt, False)
				list.Add(New GenericObject With {.Id = jt, .Name = catOption.Name, .Description = catOption.Description})
			Next
			Return list
		End Function

		''' <summary>
		''' The catalog symbol depends on both inputs. WeldedBead gives "C" (common) or "B" (not
		''' common), and TwistedWeldedBead gives "T" either way. An undefined value keeps "X" with
		''' an empty name. Code is the enum name, which GetJunctionTypeCatalogOptionByCode matches
		''' against.
		''' </summary>
		Public Shared Function GetJunctionTypeCatalogOption(junctionType As JunctionTypes, isCommonJunction As Boolean) As CatalogOptionItem
			Dim cat As String = "X"
			Dim nm As String = String.Empty
			Dim desc As String = String.Empty
			Select Case junctionType
				Case JunctionTypes.WeldedBead
					If isCommonJunction Then
						cat = "C"
						nm = "Common, Welded Bead"
					Else
						cat = "B"
						nm = "Welded Bead Only"
					End If
				Case JunctionTypes.TwistedWeldedBead
					cat = "T"
					nm = "Twisted And Welded Bead"
			End Select

			Return New CatalogOptionItem With {.Code = junctionType.ToString, .CatalogSymbol = cat, .Name = nm, .Description = desc}
		End Function

		''' <summary>
		''' Compares catalogOptionCode with each enum name in value order and stops at the first
		''' match. When nothing matches, result still holds the item for the last enum value tried,
		''' which is TwistedWeldedBead, not a blank item.
		''' </summary>
		Public Shared Function GetJunctionTypeCatalogOptionByCode(catalogOptionCode As String, isCommonJunction As Boolean) As CatalogOptionItem
			Dim result As New CatalogOptionItem
			For Each jt As BeadedThermocoupleProperties.JunctionTypes In [Enum].GetValues(GetType(BeadedThermocoupleProperties.JunctionTypes))
				result = BeadedThermocoupleProperties.GetJunctionTypeCatalogOption(jt, isCommonJunction)
				If result.Code = catalogOptionCode Then Exit For
			Next
			Return result
		End Function

		Public Shared Function GetJunctionCatalogOption(optionId As String, junctionType As JunctionTypes, isCommonJunction As Boolean) As CatalogOption
			Dim cOption As New CatalogOption(optionId)

			Dim catalogSymbol As String = GetJunctionTypeCatalogOption(junctionType, isCommonJunction).CatalogSymbol
			Dim item As New CatalogOptionItem("Junction", catalogSymbol)
			cOption.Items.Add(item)

			Return cOption
		End Function

		''' <summary>
		''' An 8 gauge is special-cased to give "8 AWG" rather than "08 AWG". Other gauges use the
		''' digits after the underscore, so _20 gives "20 AWG". Other shows the free-text gauge
		''' instead.
		''' </summary>
		Public Shared Function GetWireGaugesString(wireGauge As WireGauges, otherWireGauge As String) As String
			If wireGauge = WireGauges.Other Then
				Return "Wire Guage: " & otherWireGauge
			ElseIf wireGauge = WireGauges._08 Then
				Return "8 AWG"
			End If
			Return TextUtil.RightFrom(wireGauge.ToString, "_") & " AWG"
		End Function

		Public ReadOnly Property WireGaugeIsLarge As Boolean
			Get
				Return GetWireGaugesIsLarge(_wireGauge)
			End Get
		End Property
		''' <summary>
		''' Only 8 and 14 AWG count as large. These are also the gauges that get the wider diameters
		''' in OutsideDiameter.
		''' </summary>
		Public Shared Function GetWireGaugesIsLarge(wireGauge As WireGauges) As Boolean
			Select Case wireGauge
				Case WireGauges._08, WireGauges._14
					Return True
			End Select
			Return False
		End Function

		''' <summary>
		''' Unknown and Other are always left out, along with every gauge in excludedGauges. The
		''' list cannot be Nothing because Contains is called on it for each gauge, since And does
		''' not short-circuit.
		''' </summary>
		Public Shared Function GetWireGaugesList(excludedGauges As List(Of WireGauges)) As List(Of GenericObject)
			Dim list As New List(Of GenericObject)
			For Each wg As WireGauges In [Enum].GetValues(GetType(WireGauges))
				Dim isIncluded As Boolean = (wg <> WireGauges.Unknown And wg <> WireGauges.Other And Not excludedGauges.Contains(wg))
				If isIncluded Then list.Add(New GenericObject With {.Id = wg, .Name = GetWireGaugesString(wg, String.Empty)})
			Next
			Return list
		End Function

		''' <summary>
		''' Unknown and Other both keep "X". _08 is forced to "8", and the rest use the digits after
		''' the underscore, so _26 gives "26".
		''' </summary>
		Public Shared Function GetWireGaugeCatalogSymbol(btc As BeadedThermocoupleProperties) As String
			Dim catalogSymbol As String = "X"
			If btc.WireGauge <> WireGauges.Unknown And btc.WireGauge <> WireGauges.Other Then
				Select Case btc.WireGauge
					Case WireGauges._08 : catalogSymbol = "8"
					Case Else : catalogSymbol = TextUtil.RightFrom(btc.WireGauge.ToString, "_")
				End Select
			End If
			Return catalogSymbol
		End Function

		''' <summary>
		''' When the symbol is "X" (Unknown or Other), the free-text WireGauge_Other value replaces
		''' the item's description so the catalog still carries the gauge requested.
		''' </summary>
		Public Shared Function GetWireGaugeCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Dim cOption As New CatalogOption(optionId)

			Dim catalogSymbol As String = GetWireGaugeCatalogSymbol(btc)
			Dim otherGauges As New List(Of String)
			If catalogSymbol.Contains("X") Then otherGauges.Add(btc.WireGauge_Other)
			Dim item As New CatalogOptionItem("WireGauge", String.Empty, catalogSymbol, "Wire Gauge", "Wire Gauge")
			If item.CatalogSymbol.Contains("X") Then item.Description = TextUtil.JoinFromListOfString(otherGauges, ", ")
			cOption.Items.Add(item)

			Return cOption
		End Function

		''' <summary>
		''' The outside diameter in inches, chosen from the wire gauge. 8 AWG is 0.5 for dual
		''' elements and 0.4375 for single. 14 AWG is 0.25, 20 to 26 AWG are 0.1875, and 30 AWG is
		''' 0.125. Unknown and Other give 0.
		''' </summary>
		Public ReadOnly Property OutsideDiameter As Double
			Get
				Select Case Me.WireGauge
					Case WireGauges._08
						Return If(Me.ElementType = ISensor.ElementTypes.Dual, 0.5, 0.4375)
					Case WireGauges._14
						Return 0.25
					Case WireGauges._20
						Return 0.1875
					Case WireGauges._24
						Return 0.1875
					Case WireGauges._26
						Return 0.1875
					Case WireGauges._30
						Return 0.125
				End Select
				Return 0.0
			End Get
		End Property

		''' <summary>
		''' The symbol is "L" followed by the rounded inch value, for example "L12" for a 12 inch
		''' length.
		''' </summary>
		Public Shared Function GetLengthCatalogSymbol(btc As BeadedThermocoupleProperties) As String
			'Get Inches
			Dim inches As Double = RoundedInchesValue(btc.Length)
			Return "L" & inches
		End Function

		Public Shared Function GetLengthCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Dim cOption As New CatalogOption(optionId)
			Dim catalogSymbol As String = GetLengthCatalogSymbol(btc)
			' Moves the number inside brackets after the leading L, so "L12" becomes "L[12]" in
			' the catalog option.
			If catalogSymbol.StartsWith("L") Then catalogSymbol = "L[" & Right(catalogSymbol, catalogSymbol.Length - 1) & "]"
			Dim item As New CatalogOptionItem("Length", catalogSymbol)
			cOption.Items.Add(item)

			Return cOption
		End Function

		''' <summary>
		''' Any type other than None is classified only by whether its name starts with
		''' "Nipple_Union". Every other member counts as a coupling.
		''' </summary>
		Public Shared Function GetConnectionCategory(connectionType As ConnectionTypes) As ConnectionCategory
			If Not connectionType = ConnectionTypes.None Then
				Return If(connectionType.ToString.StartsWith("Nipple_Union"), ConnectionCategory.Nipple_Union, ConnectionCategory.Nipple_Coupling)
			Else
				Return ConnectionCategory.None
			End If
		End Function

		''' <summary>
		''' def is returned for None and for any unlisted category, so callers choose the label for
		''' that case.
		''' </summary>
		Public Shared Function GetConnectionCategoryString(connectionCategory As ConnectionCategory, def As String) As String
			Select Case connectionCategory
				Case ConnectionCategory.Nipple_Coupling : Return "Nipple-Coupling Attaching Devices"
				Case ConnectionCategory.Nipple_Union : Return "Nipple-Union Attaching Devices"
			End Select
			Return def
		End Function

		Public Shared Function GetConnectionCategoryStringByConnectionType(connectionType As ConnectionTypes, def As String) As String
			Return GetConnectionCategoryString(GetConnectionCategory(connectionType), def)
		End Function

		''' <summary>
		''' An empty source list makes the overload below use every ConnectionTypes value, None
		''' included.
		''' </summary>
		Public Shared Function GetConnectionTypeList(excludeConnectionTypes As List(Of ConnectionTypes)) As List(Of GenericObject)
			Return GetConnectionTypeList(New List(Of ConnectionTypes), excludeConnectionTypes)
		End Function

		Public Shared Function GetConnectionTypeList(sourceList As List(Of ConnectionTypes), excludeConnectionTypes As List(Of ConnectionTypes)) As List(Of GenericObject)
			Dim list As New List(Of GenericObject)
			If sourceList.Count = 0 Then sourceList = [Enum].GetValues(GetType(ConnectionTypes)).Cast(Of ConnectionTypes).ToList
			For Each ct As ConnectionTypes In sourceList
				If Not excludeConnectionTypes.Contains(ct) Then
					' Names in the list are built for a 0.5 head connection size, so coupling
					' names show that head size no matter which head is chosen later.
					Dim option1 As CatalogOptionItem = GetConnectionTypeCatalogOption(ct, 0.5)
					Dim cat As ConnectionCategory = GetConnectionCategory(ct)
					' None has category value 0, so it gets an empty Category string instead of
					' "None".
					Dim cs As String = If(cat = 0, String.Empty, cat.ToString)
					list.Add(New GenericObject With {.Category = cs, .Id = ct.ToString, .Name = option1.Name, .Description = option1.Description})
				End If
			Next
			Return list
		End Function

		''' <summary>
		''' Only CatalogSymbol and Name are filled, and Code, ShortName and Description stay empty.
		''' The union name always shows a 0.5 NPTF size. The coupling name pairs headConnectionSize
		''' with the process NPT size parsed from the enum name, for example a 0.5 head with
		''' Nipple_Coupling_SS_0750 gives 0.5 x 0.75.
		''' </summary>
		Public Shared Function GetConnectionTypeCatalogOption(connectionType As ConnectionTypes, headConnectionSize As Double) As CatalogOptionItem
			Dim cod As String = String.Empty
			Dim cs As String = GetConnectionTypeCatalogSymbol(connectionType)
			Dim nm As String = String.Empty
			Dim shrtNm As String = String.Empty
			Dim desc As String = String.Empty

			'Set name
			Dim nptSize As Double = BeadedThermocoupleProperties.GetConnectionTypeProcessNPTSize(connectionType)
			Select Case connectionType
				Case ConnectionTypes.None : nm = "No Attaching Device"
				Case Else
					Select Case BeadedThermocoupleProperties.GetConnectionCategory(connectionType)
						Case ConnectionCategory.Nipple_Union
							nm = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, 0.5) & " NPTF 304 SS Nipple-Union"
						Case ConnectionCategory.Nipple_Coupling
							nm = "SS " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, headConnectionSize) & " x " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, nptSize) & " NPTF Nipple-Coupling"
					End Select
			End Select

			'Return the option
			Return New CatalogOptionItem With {.Code = cod, .CatalogSymbol = cs, .Name = nm, .ShortName = shrtNm, .Description = desc}
		End Function

		''' <summary>
		''' Each coupling symbol is "C" plus a size suffix. The 0.5 coupling is plain "C" and the
		''' 0.5 union is "U". Values outside the enum give "X".
		''' </summary>
		Public Shared Function GetConnectionTypeCatalogSymbol(connectionType As ConnectionTypes) As String
			Select Case connectionType
				Case ConnectionTypes.None : Return "Z"
				Case ConnectionTypes.Nipple_Union_SS_0500 : Return "U"
				Case ConnectionTypes.Nipple_Coupling_SS_0125 : Return "C18"
				Case ConnectionTypes.Nipple_Coupling_SS_0250 : Return "C14"
				Case ConnectionTypes.Nipple_Coupling_SS_0500 : Return "C"
				Case ConnectionTypes.Nipple_Coupling_SS_0750 : Return "C34"
				Case ConnectionTypes.Nipple_Coupling_SS_1000 : Return "C10"
				Case ConnectionTypes.Nipple_Coupling_SS_1250 : Return "C114"
				Case ConnectionTypes.Nipple_Coupling_SS_1500 : Return "C112"
				Case Else : Return "X"
			End Select
		End Function

		''' <summary>
		''' This is the class's default indexed property. It builds a one-item catalog option from
		''' the instance's connection type and its current head connection size.
		''' </summary>
		Default Public ReadOnly Property GetConnectionCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Get
				Dim cOption As New CatalogOption(optionId)
				Dim item As CatalogOptionItem = GetConnectionTypeCatalogOption(btc.ConnectionType, btc.HeadConnectionSize)
				cOption.Items.Add(item)
				Return cOption
			End Get
		End Property

		''' <summary>
		''' Takes the text after the last underscore as thousandths of an inch. For example,
		''' Nipple_Coupling_SS_1250 gives 1250 / 1000 = 1.25 and Nipple_Union_SS_0500 gives 0.5.
		''' </summary>
		Public Shared Function GetConnectionTypeProcessNPTSize(connectionType As ConnectionTypes) As Double
			Return Math.Round(TextUtil.ParseInt(TextUtil.RightFromLast(connectionType.ToString, "_")) / 1000, 4)
		End Function

		''' <summary>
		''' A 0.5 process size is answered directly because both the union and the 0.5 coupling
		''' parse to 0.5, and the flag chooses between them. Other sizes return the first member
		''' whose parsed size matches, for example 0.75 gives Nipple_Coupling_SS_0750. A size with
		''' no match gives None.
		''' </summary>
		Public Shared Function GetStandardConnectionType(processConnectionSize As Double, defaultConnectionHasUnion As Boolean) As ConnectionTypes
			If Not processConnectionSize = 0.5 Then
				For Each ct As ConnectionTypes In [Enum].GetValues(GetType(ConnectionTypes))
					If Not ct = ConnectionTypes.None Then
						Dim v As Double = Math.Round(TextUtil.ParseInt(TextUtil.RightFromLast(ct.ToString, "_")) / 1000, 4)
						If v = processConnectionSize Then
							Return ct
						End If
					End If
				Next
			Else
				Return If(defaultConnectionHasUnion, ConnectionTypes.Nipple_Union_SS_0500, ConnectionTypes.Nipple_Coupling_SS_0500)
			End If

			Return ConnectionTypes.None
		End Function

		''' <summary>
		''' With no connection, this returns a default AttachingDeviceProperties. Otherwise it
		''' describes a 3 inch double-threaded nipple with the parsed NPT size, plus a union or
		''' coupling chosen by the connection category.
		''' </summary>
		Public Shared Function GetAttachingDevice(unitStandard As EngineeringUtil.UnitStandards, btc As BeadedThermocoupleProperties) As AttachingDeviceProperties
			Dim ad As New AttachingDeviceProperties
			If Not btc.ConnectionType = ConnectionTypes.None Then
				ad.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.Nipple
				ad.ThreadType = AttachingDeviceProperties.ThreadTypes._Double
				ad.ProcessNPTSize = BeadedThermocoupleProperties.GetConnectionTypeProcessNPTSize(btc.ConnectionType)
				ad.NippleLength = 3
				Select Case BeadedThermocoupleProperties.GetConnectionCategory(btc.ConnectionType)
					Case ConnectionCategory.Nipple_Union
						ad.UnionOption = AttachingDeviceProperties.UnionOptions.Union
					Case ConnectionCategory.Nipple_Coupling
						ad.UnionOption = AttachingDeviceProperties.UnionOptions.Coupling
				End Select
				' The fitting material and pressure rating are set only when the device has a
				' union or coupling. They are fixed to 304 SS and 150 PSI in the requested unit
				' standard.
				If ad.HasUnionOrCoupling Then
					ad.FittingMaterialCatalogOption = AttachingDeviceProperties.GetFittingMaterialCatalogOptionByCode("304 SS")
					ad.FittingPressureRatingCatalogOption = AttachingDeviceProperties.GetFittingPressureRatingCatalogOptionByCode(unitStandard, "PSI_150")
				End If
			End If

			Return ad
		End Function

		''' <summary>
		''' Finds the head types this product can use by building a termination for every cold-end
		''' option and keeping the heads that come out. Adding a Head_ option with its case in
		''' GetColdEndTermination adds it here.
		''' </summary>
		Public Shared Function GetAllowableHeadTypes() As List(Of ColdEndTermination.Heads)
			'Logic
			Dim result As New List(Of ColdEndTermination.Heads)
			For Each ce As ColdEndOptions In [Enum].GetValues(GetType(BeadedThermocoupleProperties.ColdEndOptions)).Cast(Of ColdEndOptions).ToList
				Dim cet As ColdEndTermination = GetColdEndTermination(ce, 0.5)
				If cet.IsHead Then result.Add(cet.Head)
			Next

			Return result
		End Function

		''' <summary>
		''' The complement of GetAllowableHeadTypes over every ColdEndTermination.Heads value, in
		''' that enum's order.
		''' </summary>
		Public Shared Function GetExcludedHeadTypes() As List(Of ColdEndTermination.Heads)
			'Logic
			Dim result As New List(Of ColdEndTermination.Heads)
			Dim allowableHeads As List(Of ColdEndTermination.Heads) = BeadedThermocoupleProperties.GetAllowableHeadTypes
			For Each hd As ColdEndTermination.Heads In [Enum].GetValues(GetType(ColdEndTermination.Heads)).Cast(Of ColdEndTermination.Heads).ToList
				If Not allowableHeads.Contains(hd) Then result.Add(hd)
			Next

			Return result
		End Function

		''' <summary>
		''' Attaching devices are enabled only for a 0.5 head connection size. Within that, they are
		''' enabled for any head and for bare ends or spade lugs. Quick connectors and the open
		''' terminal block are never enabled.
		''' </summary>
		Public Shared Function GetEnableAttachingDevices(coldEndOption As BeadedThermocoupleProperties.ColdEndOptions, headConnectionSizeOption As HeadConnectionSizeOptions) As Boolean
			'Logic
			If BeadedThermocoupleProperties.GetHeadConnectionSize(headConnectionSizeOption) = 0.5 Then
				Select Case BeadedThermocoupleProperties.GetColdEndCategory(coldEndOption)
					Case ColdEndCategory.Head_ExplosionProof, ColdEndCategory.Head_GeneralPurpose
						Return True
					Case ColdEndCategory.Other
						If Not coldEndOption = ColdEndOptions.OpenTerminalBlock Then Return True
				End Select
			End If

			Return False
		End Function

		Public ReadOnly Property ColdEndCategoryIsHead As Boolean
			Get
				Return GetColdEndCategoryIsHead(GetColdEndCategory(_coldEndOption))
			End Get
		End Property

		''' <summary>
		''' Tests the category name, so Head_GeneralPurpose and Head_ExplosionProof both count as
		''' heads.
		''' </summary>
		Public Shared Function GetColdEndCategoryIsHead(ceCategory As ColdEndCategory) As Boolean
			Return ceCategory.ToString.StartsWith("Head")
		End Function

		''' <summary>
		''' The order of checks matters. "PlugAndJack_" names already match the Contains("Jack_")
		''' test and become quick connectors. Explosion-proof heads must be checked before the
		''' general "Head_" prefix, or they would be put in the general-purpose group. BareEnds,
		''' Lug_Spade and OpenTerminalBlock fall through to Other.
		''' </summary>
		Public Shared Function GetColdEndCategory(coldEndOption As ColdEndOptions) As ColdEndCategory
			If coldEndOption.ToString.StartsWith("Plug_") Or coldEndOption.ToString.Contains("Jack_") Or coldEndOption.ToString.Contains("PlugAndJack_") Then
				Return ColdEndCategory.QuickConnector
			ElseIf coldEndOption.ToString.StartsWith("Head_ExpProof_") Then
				Return ColdEndCategory.Head_ExplosionProof
			ElseIf coldEndOption.ToString.StartsWith("Head_") Then
				Return ColdEndCategory.Head_GeneralPurpose
			End If
			Return ColdEndCategory.Other
		End Function

		Public Shared Function GetColdEndCategoryString(ceCategory As ColdEndCategory, def As String) As String
			Select Case ceCategory
				Case ColdEndCategory.Head_ExplosionProof : Return "Heads (Explosion Proof)"
				Case ColdEndCategory.Head_GeneralPurpose : Return "Heads (General Purpose)"
				Case ColdEndCategory.Other : Return "Other Cold-End Terminations"
				Case ColdEndCategory.QuickConnector : Return "Quick Connectors"
			End Select
			Return def
		End Function

		Public Shared Function GetColdEndCategoryStringByColdEndOption(coldEndOption As ColdEndOptions, def As String) As String
			Return GetColdEndCategoryString(GetColdEndCategory(coldEndOption), def)
		End Function

		''' <summary>
		''' Only the Other-category options except the open terminal block have lead wire, which
		''' means bare ends and spade lugs.
		''' </summary>
		Public Shared Function GetColdEndOptionHasLeadWire(coldEndOption As ColdEndOptions) As Boolean
			Select Case GetColdEndCategory(coldEndOption)
				Case ColdEndCategory.Other
					If Not coldEndOption = ColdEndOptions.OpenTerminalBlock Then Return True
			End Select
			Return False
		End Function

		''' <summary>
		''' For head options, the text after "Head_" is parsed as a Heads name, so
		''' Head_ExpProof_316SS maps to Heads.ExpProof_316SS. If parsing fails, or the option is not
		''' a head, the result is Heads.None.
		''' </summary>
		Public Shared Function GetColdEndOptionHead(coldEndOption As ColdEndOptions) As ColdEndTermination.Heads
			If GetColdEndCategoryIsHead(GetColdEndCategory(coldEndOption)) Then
				Return TextUtil.ParseEnum(GetType(ColdEndTermination.Heads), TextUtil.RightFromLast(coldEndOption.ToString, "Head_"), ColdEndTermination.Heads.None)
			End If
			Return ColdEndTermination.Heads.None
		End Function

		Public Shared Function GetColdEndOptionList() As List(Of GenericObject)
			Return GetColdEndOptionList(New List(Of ColdEndOptions))
		End Function

		''' <summary>
		''' An empty source list means every ColdEndOptions value. Names and descriptions start from
		''' the termination's catalog item and are then replaced for the non-head options in the
		''' Select below.
		''' </summary>
		Public Shared Function GetColdEndOptionList(sourceList As List(Of ColdEndOptions)) As List(Of GenericObject)
			Dim list As New List(Of GenericObject)
			If sourceList.Count = 0 Then sourceList = [Enum].GetValues(GetType(ColdEndOptions)).Cast(Of ColdEndOptions).ToList
			For Each ceo As ColdEndOptions In sourceList
				' Uses a head connection size of 0 because only names and descriptions are needed
				' for the list.
				Dim option0 As ColdEndTermination = GetColdEndTermination(ceo, 0)
				Dim co As CatalogOptionItem = ColdEndTermination.GetColdEndTypeCatalogOption(option0)

				Dim nm As String = co.Name
				Dim desc As String = co.Description
				Dim descNote As String = "Note: Leads will be 2"" with wire ferrule if noble (Type R, S, B). 2"" if refactory (Type C, A) thermocouples and 3"" if base metal (J, K, N, T, E, L) thermocouples. Dual 8 AWG and 14 AWG thermocouples will have the leads shaped to fit a 6G4 terminal block."
				Select Case ceo
					' Bare ends and spade lugs show the lead-length note as their description,
					' since these are the options that have lead wire.
					Case ColdEndOptions.BareEnds : nm = "Bare Ends" : desc = descNote
					Case ColdEndOptions.Lug_Spade : nm = "Spade Lug" : desc = descNote
					Case ColdEndOptions.Plug_Standard : nm = "Standard Plug (< 425F)"
					Case ColdEndOptions.Plug_HighTemp : nm = "High Temp Plug (< 800F)"
					Case ColdEndOptions.Jack_Standard : nm = "Standard Jack (< 425F)"
					Case ColdEndOptions.Jack_HighTemp : nm = "High Temp Jack (< 800F)"
					Case ColdEndOptions.PlugAndJack_Standard : nm = "Standard Plug and Jack (< 425F)"
					Case ColdEndOptions.PlugAndJack_HighTemp : nm = "High Temp Plug and Jack (< 800F)"
					Case ColdEndOptions.OpenTerminalBlock : nm = "Open Terminal Block" : desc = String.Empty
				End Select

				Dim cat As ColdEndCategory = GetColdEndCategory(ceo)
				list.Add(New GenericObject With {.Category = cat.ToString, .Id = ceo.ToString, .Name = nm, .Description = desc})
			Next

			'Return the Result
			Return list
		End Function

		''' <summary>
		''' A plug-and-jack option produces two items, "Plug" and "Jack", each with its own symbol.
		''' Every other option produces one "ColdEndTermination" item. A head gets a leading "1"
		''' when its head connection size is 0.75. A non-head item gets a suffix for its lead wire
		''' insulation: "H" for heat shrink, "F" for fish spine beads, and none for the fiberglass
		''' sleeve.
		''' </summary>
		Public ReadOnly Property GetColdEndOptionCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Get
				Dim cOption As New CatalogOption(optionId)
				Dim catalogSymbol As String = String.Empty
				Dim cet As ColdEndTermination = GetColdEndTermination(btc.ColdEndOption, 0.5)
				If btc.ColdEndOption.ToString.StartsWith("PlugAndJack_") Then
					Dim plugItem As New CatalogOptionItem("Plug", String.Empty, ColdEndTermination.GetPlugCatalogOption(cet.PlugJackType).CatalogSymbol)
					cOption.Items.Add(plugItem)
					Dim jackItem As New CatalogOptionItem("Jack", String.Empty, ColdEndTermination.GetJackCatalogOption(cet.PlugJackType).CatalogSymbol)
					cOption.Items.Add(jackItem)
				Else
					catalogSymbol = ColdEndTermination.GetColdEndTypeCatalogOption(cet).CatalogSymbol
					If btc.ColdEndCategoryIsHead Then
						If btc.HeadConnectionSize = 0.75 Then catalogSymbol = "1" & catalogSymbol
					Else
						Select Case btc.LeadWireInsulationType
							Case LeadWireInsulationTypes.HeatShrink : catalogSymbol &= "H"
							Case LeadWireInsulationTypes.MulliteFishSpineBeads : catalogSymbol &= "F"
						End Select
					End If
					Dim item As New CatalogOptionItem("ColdEndTermination", String.Empty, catalogSymbol)
					cOption.Items.Add(item)
				End If
				Return cOption
			End Get
		End Property

		''' <summary>
		''' Maps each cold-end option to the termination model. Options not listed in the Select
		''' stay as a default termination. The head connection size is copied only when the result
		''' is a head.
		''' </summary>
		Public Shared Function GetColdEndTermination(coldEndOption As ColdEndOptions, headConnectionSize As Double) As ColdEndTermination
			Dim result As New ColdEndTermination
			Select Case coldEndOption
				Case ColdEndOptions.BareEnds : result.ColdEndType = ColdEndTermination.ColdEndTypes.BareEnds
				Case ColdEndOptions.Lug_Spade : result.ColdEndType = ColdEndTermination.ColdEndTypes.BareEnds : result.LugType = ColdEndTermination.LugTypes.Spade

				Case ColdEndOptions.Head_ExpProof_316SS : result.ColdEndType = ColdEndTermination.ColdEndTypes.Head : result.Head = ColdEndTermination.Heads.ExpProof_316SS
				Case ColdEndOptions.Head_ExpProof_Aluminum : result.ColdEndType = ColdEndTermination.ColdEndTypes.Head : result.Head = ColdEndTermination.Heads.ExpProof_Aluminum
				Case ColdEndOptions.Head_FlipTop_Aluminum : result.ColdEndType = ColdEndTermination.ColdEndTypes.Head : result.Head = ColdEndTermination.Heads.FlipTop_Aluminum
				Case ColdEndOptions.Head_ScrewCover_316SS : result.ColdEndType = ColdEndTermination.ColdEndTypes.Head : result.Head = ColdEndTermination.Heads.ScrewCover_316SS
				Case ColdEndOptions.Head_ScrewCover_Aluminum : result.ColdEndType = ColdEndTermination.ColdEndTypes.Head : result.Head = ColdEndTermination.Heads.ScrewCover_Aluminum
				Case ColdEndOptions.Head_ScrewCover_CastIron : result.ColdEndType = ColdEndTermination.ColdEndTypes.Head : result.Head = ColdEndTermination.Heads.ScrewCover_CastIron

				Case ColdEndOptions.Jack_HighTemp : result.ColdEndType = ColdEndTermination.ColdEndTypes.Connector : result.ConnectorType = ColdEndTermination.ConnectorTypes.Jack : result.PlugJackType = ColdEndTermination.PlugJackTypes.StandardHT
				Case ColdEndOptions.Jack_Standard : result.ColdEndType = ColdEndTermination.ColdEndTypes.Connector : result.ConnectorType = ColdEndTermination.ConnectorTypes.Jack : result.PlugJackType = ColdEndTermination.PlugJackTypes.Standard
				Case ColdEndOptions.Plug_HighTemp : result.ColdEndType = ColdEndTermination.ColdEndTypes.Connector : result.ConnectorType = ColdEndTermination.ConnectorTypes.Plug : result.PlugJackType = ColdEndTermination.PlugJackTypes.StandardHT
				Case ColdEndOptions.Plug_Standard : result.ColdEndType = ColdEndTermination.ColdEndTypes.Connector : result.ConnectorType = ColdEndTermination.ConnectorTypes.Plug : result.PlugJackType = ColdEndTermination.PlugJackTypes.Standard
				Case ColdEndOptions.PlugAndJack_HighTemp : result.ColdEndType = ColdEndTermination.ColdEndTypes.Connector : result.ConnectorType = ColdEndTermination.ConnectorTypes.PlugAndJack : result.PlugJackType = ColdEndTermination.PlugJackTypes.StandardHT
				Case ColdEndOptions.PlugAndJack_Standard : result.ColdEndType = ColdEndTermination.ColdEndTypes.Connector : result.ConnectorType = ColdEndTermination.ConnectorTypes.PlugAndJack : result.PlugJackType = ColdEndTermination.PlugJackTypes.Standard

				Case ColdEndOptions.OpenTerminalBlock : result.ColdEndType = ColdEndTermination.ColdEndTypes.OpenTerminalBlock : result.TerminalBlock = ColdEndTermination.TerminalBlocks.Ceramic_BrassTerminals_Stepped
			End Select

			If result.IsHead Then result.HeadConnectionSize = headConnectionSize

			Return result
		End Function

		''' <summary>
		''' Parses the digits between the first underscore and "Head" as hundredths of an inch. For
		''' example, _75Head_75Conduit gives 75 / 100 = 0.75. If the parse gives 0, the size becomes
		''' 0.5.
		''' </summary>
		Public Shared Function GetHeadConnectionSize(headConnectionSizeOption As HeadConnectionSizeOptions) As Double
			Dim s As String = TextUtil.LeftTo(TextUtil.RightFrom(headConnectionSizeOption.ToString, "_"), "Head")
			Dim v As Double = TextUtil.ParseInt(s) / 100
			If v = 0 Then v = 0.5

			Return v
		End Function

		''' <summary>
		''' Parses the digits between the last underscore and "Conduit" in the same way. For
		''' example, _50Head_75Conduit gives 0.75, and a parse of 0 becomes 0.5.
		''' </summary>
		Public Shared Function GetHeadConduitSize(headConnectionSizeOption As HeadConnectionSizeOptions) As Double
			Dim s As String = TextUtil.LeftTo(TextUtil.RightFromLast(headConnectionSizeOption.ToString, "_"), "Conduit")
			Dim v As Double = TextUtil.ParseInt(s) / 100
			If v = 0 Then v = 0.5

			Return v
		End Function

		''' <summary>
		''' Lists only the sizes this head allows, with each name made of the head size and conduit
		''' size. Only _50Head_75Conduit is marked "(Std)".
		''' </summary>
		Public Shared Function GetHeadConnectionSizeOptionsList(head As ColdEndTermination.Heads) As List(Of GenericObject)
			Dim list As New List(Of GenericObject)
			For Each hcs As HeadConnectionSizeOptions In [Enum].GetValues(GetType(BeadedThermocoupleProperties.HeadConnectionSizeOptions))
				If GetHeadConnectionSizeOptionIsEnabledForHead(hcs, head) Then
					Dim hsize As Double = GetHeadConnectionSize(hcs)
					Dim csize As Double = GetHeadConduitSize(hcs)
					list.Add(New GenericObject With {.Id = hcs.ToString,
									 .Name = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, hsize) & _
									  " x " & EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, csize) & _
									  " Conduit" & If(hcs = HeadConnectionSizeOptions._50Head_75Conduit, " (Std)", String.Empty)})
				End If
			Next

			'Return the result
			Return list
		End Function

		''' <summary>
		''' The FlipTop aluminum head refuses 0.5 x 0.75 and accepts 0.5 x 0.5. Its 0.75 x 0.75
		''' option reaches the final True. Every other head refuses 0.5 x 0.5 and accepts the rest.
		''' </summary>
		Public Shared Function GetHeadConnectionSizeOptionIsEnabledForHead(headConnectionSizeOption As HeadConnectionSizeOptions, head As ColdEndTermination.Heads) As Boolean
			'Logic
			Select Case head
				Case ColdEndTermination.Heads.FlipTop_Aluminum
					Select Case headConnectionSizeOption
						Case HeadConnectionSizeOptions._50Head_75Conduit : Return False
						Case HeadConnectionSizeOptions._50Head_50Conduit : Return True
					End Select
				Case Else
					If headConnectionSizeOption = HeadConnectionSizeOptions._50Head_50Conduit Then Return False

			End Select

			'Return
			Return True
		End Function
#End Region

		''' <summary>
		''' The symbol is the rounded inch value followed by an inch mark, for example 6" for a 6
		''' inch lead.
		''' </summary>
		Public Shared Function GetLeadWireLengthCatalogSymbol(btc As BeadedThermocoupleProperties) As String
			Dim inches As Double = RoundedInchesValue(btc.LeadWireLength)
			Return inches & """"
		End Function

		Public Shared Function GetLeadWireLengthCatalogOption(optionId As String, btc As BeadedThermocoupleProperties) As CatalogOption
			Dim cOption As New CatalogOption(optionId)

			Dim catalogSymbol As String = GetLeadWireLengthCatalogSymbol(btc)
			Dim item As New CatalogOptionItem("LeadWireLength", catalogSymbol)
			cOption.Items.Add(item)

			Return cOption
		End Function

		''' <summary>
		''' Unlisted values, including Other, fall back to the enum name.
		''' </summary>
		Public Shared Function GetLeadWireInsulationTypeString(leadWireInsulationType As LeadWireInsulationTypes) As String
			Select Case leadWireInsulationType
				Case LeadWireInsulationTypes.FiberglassSleeve : Return "Fiberglass Sleeve (Std)"
				Case LeadWireInsulationTypes.HeatShrink : Return "Heat Shrink"
				Case LeadWireInsulationTypes.MulliteFishSpineBeads : Return "Mullite Fish Spine Beads"
				Case Else : Return leadWireInsulationType.ToString
			End Select
		End Function

		Public Shared Function GetLeadWireInsulationTypesList() As List(Of GenericObject)
			Dim list As New List(Of GenericObject)
			For Each lit As LeadWireInsulationTypes In [Enum].GetValues(GetType(LeadWireInsulationTypes))
				Dim include As Boolean = (lit <> LeadWireInsulationTypes.Other)
				If include Then list.Add(New GenericObject With {.Id = lit, .Name = GetLeadWireInsulationTypeString(lit)})
			Next

			'Return the list
			Return list
		End Function

		''' <summary>
		''' The nested object stored under the "LeadWire" key by ObjectGraph. FillFromObjectGraph
		''' reads it back by deserializing that key's value as JSON text.
		''' </summary>
		Public ReadOnly Property LeadWireObjectGraph As JObject
			Get
				Dim jobj As New JObject
				jobj("Length") = LeadWireLength
				jobj("InsulationType") = LeadWireInsulationType.ToString
				Return jobj
			End Get
		End Property

		Public ReadOnly Property InsulatorOD As Double
			Get
				Return 1.0
			End Get
		End Property

		''' <summary>
		''' Unknown is left out. Names and descriptions come from the same catalog items used for
		''' the insulator catalog symbol.
		''' </summary>
		Public Shared Function GetInsulatorMaterialTypesList() As List(Of GenericObject)
			'Get the List
			Dim list As New List(Of GenericObject)
			For Each imt As InsulatorMaterialTypes In [Enum].GetValues(GetType(InsulatorMaterialTypes))
				If imt <> InsulatorMaterialTypes.Unknown Then
					Dim co As CatalogOptionItem = GetInsulatorMaterialTypeCatalogOption(imt)
					list.Add(New GenericObject With {.Id = imt, .Name = co.Name, .Description = co.Description})
				End If
			Next

			'Return the list
			Return list
		End Function
		''' <summary>
		''' Alumina gives "A" and Mullite gives "M". Unknown and any other value give "X" with an
		''' empty name.
		''' </summary>
		Public Shared Function GetInsulatorMaterialTypeCatalogOption(insulatorMaterialType As InsulatorMaterialTypes) As CatalogOptionItem
			Dim cat As String = "X"
			Dim nm As String = String.Empty
			Dim desc As String = String.Empty

			Select Case insulatorMaterialType
				Case InsulatorMaterialTypes.Alumina : cat = "A" : nm = "Alumina (Std for Noble Metals)"
				Case InsulatorMaterialTypes.Mullite : cat = "M" : nm = "Mullite (Std for Base Metals)"
			End Select

			Return New CatalogOptionItem With {.Code = insulatorMaterialType.ToString, .CatalogSymbol = cat, .Name = nm, .Description = desc}
		End Function
		Public Shared Function GetInsulatorMaterialCatalogOption(optionId As String, insulatorMaterialType As InsulatorMaterialTypes) As CatalogOption
			Dim cOption As New CatalogOption(optionId)

			Dim catalogSymbol As String = GetInsulatorMaterialTypeCatalogOption(insulatorMaterialType).CatalogSymbol
			Dim item As New CatalogOptionItem("InsulatorMaterial", catalogSymbol)
			cOption.Items.Add(item)

			Return cOption
		End Function
		''' <summary>
		''' Always the first option, with id "1" and the fixed symbol "1H", whatever the instance's
		''' values.
		''' </summary>
		Public ReadOnly Property SectionCatalogOption As CatalogOption
			Get
				Dim cOption As New CatalogOption("1")
				Dim catalogSymbol As String = "1H"
				Dim item As New CatalogOptionItem("Section", catalogSymbol)
				cOption.Items.Add(item)
				Return cOption
			End Get
		End Property

		''' <summary>
		''' The order here fixes the order of the catalog options: section, type, limits of error,
		''' junction, gauge, length, connection, cold end. Ids run "1" to "8".
		''' </summary>
		Public Function GetCatalogOptions(s As StandardSensor) As List(Of CatalogOption)
			'Setup
			Dim btc As BeadedThermocoupleProperties = Me

			'Logic
			Dim result As New List(Of CatalogOption)

			'Section
			result.Add(SectionCatalogOption)

			'Overall Length
			result.Add(GetThermocoupleTypeCatalogOption("2", btc))
			result.Add(GetLimitsOfErrorCatalogOption("3", btc))
			result.Add(GetJunctionCatalogOption("4", btc.JunctionType, btc.IsCommonJunction))
			result.Add(GetWireGaugeCatalogOption("5", btc))
			result.Add(GetLengthCatalogOption("6", btc))

			'Connection
			result.Add(GetConnectionCatalogOption("7", btc))

			'Cold End
			result.Add(GetColdEndOptionCatalogOption("8", btc))

			'Return the result
			Return result
		End Function

		''' <summary>
		''' Joins the wire gauge text and the length, adding the English length in parentheses when
		''' metric units are shown. Any " (Std)" markers are removed from the joined text.
		''' </summary>
		Public Shared Function GetConstructionDescription(displaySettings As DisplaySettings, s As StandardSensor, noHtml As Boolean) As String
			Dim btc As BeadedThermocoupleProperties = s.BeadedThermocouple

			Dim items As New List(Of String)
			items.Add(GetWireGaugesString(btc.WireGauge, btc.WireGauge_Other))
			items.Add(EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, btc.Length) & If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, " (" & EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, btc.Length) & ")", String.Empty) & " L")
			Return TextUtil.Replace(TextUtil.JoinFromListOfString(items, "; "), " (Std)", String.Empty)
		End Function

		''' <summary>
		''' With an unknown thermocouple type, only the generic label is returned. Otherwise it
		''' lists type, element, limits, junction and length. The lead wire entry is added only for
		''' bare ends or spade lugs, the options that have lead wire.
		''' </summary>
		Public Overrides ReadOnly Property Description(displaySettings As DisplaySettings) As String
			Get
				'Setup
				Dim btc As BeadedThermocoupleProperties = Me

				'Set Values
				Dim items As New List(Of String)
				If Not btc.ThermocoupleType = TCType.Types.Unknown Then
					items.Add("Type " & btc.ThermocoupleType.ToString & " Beaded Thermocouple")
					items.Add(Sensor.GetElementTypeString(btc.ElementType) & " Element, " & BeadedThermocoupleProperties.GetLimitsOfErrorString(btc.LimitsOfError) & " Limits of Error, " & If(btc.JunctionType = 0, "Welded bead", "Twisted and welded bead"))
					items.Add("L=" & EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, btc.Length) & If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, " (" & EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, btc.Length) & ")", String.Empty))
					If btc.ColdEndOption = ColdEndOptions.BareEnds Or btc.ColdEndOption = ColdEndOptions.Lug_Spade Then
						items.Add(EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, btc.LeadWireLength) & If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, " (" & EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, btc.LeadWireLength) & ")", String.Empty) & " " & BeadedThermocoupleProperties.GetLeadWireInsulationTypeString(btc.LeadWireInsulationType) & " LW" & If(btc.ColdEndOption = ColdEndOptions.Lug_Spade, " w/Spade Lugs", String.Empty))
					End If
				Else
					items.Add("Beaded Thermocouple")
				End If

				'Return the result
				Dim result As String = TextUtil.JoinFromListOfString(items, "; ")

				Return result
			End Get
		End Property

		Public Overrides ReadOnly Property ObjectGraph As JObject
			Get
				Return Me.ObjectGraph(String.Empty)
			End Get
		End Property
		''' <summary>
		''' Starts from the base graph, removes the base keys this object does not persist, then
		''' writes every option under keyPrefix. Enums are written by name, and WireGauge is written
		''' as its digits only, for example "20". OtherWireGauge is written only for an Other gauge,
		''' and HeadConnectionSizeOption only when the cold end is a head.
		''' </summary>
		Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
			Get
				Dim jo As JObject = MyBase.ObjectGraph(keyPrefix)
				jo.Remove(keyPrefix & "Id")
				jo.Remove(keyPrefix & "TypeClass")
				jo.Remove(keyPrefix & "Name")
				jo.Remove(keyPrefix & "UserId")
				jo.Remove(keyPrefix & "DisplaySettings")
				jo(keyPrefix & "ThermocoupleType") = ThermocoupleType.ToString
				jo(keyPrefix & "ElementType") = ElementType.ToString
				jo(keyPrefix & "LimitsOfError") = LimitsOfError.ToString
				jo(keyPrefix & "JunctionType") = JunctionType.ToString
				jo(keyPrefix & "IsCommonJunction") = IsCommonJunction
				jo(keyPrefix & "WireGauge") = TextUtil.RightFrom(WireGauge.ToString, "_")
				If WireGauge = WireGauges.Other Then jo(keyPrefix & "OtherWireGauge") = WireGauge_Other
				jo(keyPrefix & "Length") = Length
				jo(keyPrefix & "ConnectionType") = ConnectionType.ToString
				jo(keyPrefix & "ColdEndOption") = ColdEndOption.ToString
				If ColdEndCategoryIsHead Then jo(keyPrefix & "HeadConnectionSizeOption") = HeadConnectionSizeOption.ToString
				jo(keyPrefix & "LeadWire") = LeadWireObjectGraph
				jo(keyPrefix & "InsulatorMaterialType") = InsulatorMaterialType.ToString
				Return jo
			End Get
		End Property

		Public Overrides Sub FillFromObjectGraph(jObj As JObject)
			Me.FillFromObjectGraph(jObj, String.Empty)
		End Sub
		''' <summary>
		''' Reads back what ObjectGraph writes, giving each enum its own fallback when the value is
		''' missing or does not parse. Lead wire values are changed only when a non-empty "LeadWire"
		''' value deserializes to an object. Otherwise the existing LeadWireLength and insulation
		''' type stay as they are.
		''' </summary>
		Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
			MyBase.FillFromObjectGraph(jObj, keyPrefix)
			ThermocoupleType = FormHelper.ParseEnum(GetType(TCType.Types), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ThermocoupleType"), TCType.Types.Unknown)
			ElementType = FormHelper.ParseEnum(GetType(ISensor.ElementTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ElementType"), ISensor.ElementTypes._Single)
			LimitsOfError = FormHelper.ParseEnum(GetType(LimitsOfErrorOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "LimitsOfError"), LimitsOfErrorOptions.Standard)
			JunctionType = FormHelper.ParseEnum(GetType(JunctionTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "JunctionType"), JunctionTypes.WeldedBead)
			IsCommonJunction = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "IsCommonJunction", False))
			Dim wireGaugeDisplayName As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WireGauge")
			' Numeric gauge text such as "20" or "08" gets its underscore back so it parses as _20
			' or _08. Non-numeric text is parsed as written.
			WireGauge = FormHelper.ParseEnum(GetType(WireGauges), If(IsNumeric(wireGaugeDisplayName), "_", String.Empty) & wireGaugeDisplayName, WireGauges.Unknown)
			WireGauge_Other = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OtherWireGauge", String.Empty))
			Length = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Length", 0))
			ConnectionType = FormHelper.ParseEnum(GetType(ConnectionTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ConnectionType"), ConnectionTypes.None)
			ColdEndOption = FormHelper.ParseEnum(GetType(ColdEndOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ColdEndOption"), ColdEndOptions.BareEnds)
			' A missing value, as ObjectGraph writes for non-head cold ends, falls back to the 0.5
			' head with 0.75 conduit.
			HeadConnectionSizeOption = FormHelper.ParseEnum(GetType(HeadConnectionSizeOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "HeadConnectionSizeOption"), HeadConnectionSizeOptions._50Head_75Conduit)
			Dim leadWireString As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "LeadWire", String.Empty)
			If Not String.IsNullOrEmpty(leadWireString) Then
				Dim lw As JObject = JsonConvert.DeserializeObject(leadWireString)
				If Not lw Is Nothing Then
					LeadWireLength = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(lw, "Length", 0))
					LeadWireInsulationType = FormHelper.ParseEnum(GetType(LeadWireInsulationTypes), AppHelper.ParseJSONObjectValue(lw, "InsulationType"), LeadWireInsulationTypes.Other)
				End If
			End If
			InsulatorMaterialType = FormHelper.ParseEnum(GetType(InsulatorMaterialTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "InsulatorMaterialType"), InsulatorMaterialTypes.Unknown)
		End Sub

		Public ReadOnly Property ThermocoupleMetalType() As TCType.MetalTypes
			Get
				Return TCType.GetMetalType(_thermocoupleType)
			End Get
		End Property

		Private _thermocoupleType As TCType.Types
		Public Property ThermocoupleType() As TCType.Types
			Get
				Return _thermocoupleType
			End Get
			Set(ByVal value As TCType.Types)
				_thermocoupleType = value
			End Set
		End Property


		' Beaded Thermocouple
		Private _elementType As ISensor.ElementTypes
		Public Property ElementType() As ISensor.ElementTypes
			Get
				Return _elementType
			End Get
			Set(ByVal value As ISensor.ElementTypes)
				_elementType = value
			End Set
		End Property

		Private _limitsOfError As LimitsOfErrorOptions
		Public Property LimitsOfError() As LimitsOfErrorOptions
			Get
				Return _limitsOfError
			End Get
			Set(ByVal value As LimitsOfErrorOptions)
				_limitsOfError = value
			End Set
		End Property

		Private _junction As JunctionTypes
		Public Property JunctionType() As JunctionTypes
			Get
				Return _junction
			End Get
			Set(ByVal value As JunctionTypes)
				_junction = value
			End Set
		End Property

		Private _isCommonJunction As Boolean
		Public Property IsCommonJunction() As Boolean
			Get
				Return _isCommonJunction
			End Get
			Set(ByVal value As Boolean)
				_isCommonJunction = value
			End Set
		End Property

		Private _wireGauge As WireGauges
		Public Property WireGauge() As WireGauges
			Get
				Return _wireGauge
			End Get
			Set(ByVal value As WireGauges)
				_wireGauge = value
			End Set
		End Property
		Private _wireGauge_Other As String
		Public Property WireGauge_Other() As String
			Get
				Return _wireGauge_Other
			End Get
			Set(ByVal value As String)
				_wireGauge_Other = value
			End Set
		End Property

		Private _length As Double
		Public Property Length() As Double
			Get
				Return _length
			End Get
			Set(ByVal value As Double)
				_length = value
			End Set
		End Property

		Private _connectionType As ConnectionTypes
		Public Property ConnectionType() As ConnectionTypes
			Get
				Return _connectionType
			End Get
			Set(ByVal value As ConnectionTypes)
				_connectionType = value
			End Set
		End Property

		' Section 2. Cold End
		Private _coldEndOption As ColdEndOptions
		Public Property ColdEndOption() As ColdEndOptions
			Get
				Return _coldEndOption
			End Get
			Set(ByVal value As ColdEndOptions)
				_coldEndOption = value
			End Set
		End Property
		Public ReadOnly Property ColdEndOptionHasLeadWire As Boolean
			Get
				Return GetColdEndOptionHasLeadWire(_coldEndOption)
			End Get
		End Property
		Public ReadOnly Property ColdEndOptionHead As ColdEndTermination.Heads
			Get
				Return GetColdEndOptionHead(_coldEndOption)
			End Get
		End Property

		Private _headConnectionSizeOption As HeadConnectionSizeOptions
		Public Property HeadConnectionSizeOption() As HeadConnectionSizeOptions
			Get
				Return _headConnectionSizeOption
			End Get
			Set(ByVal value As HeadConnectionSizeOptions)
				_headConnectionSizeOption = value
			End Set
		End Property

		''' <summary>
		''' Derived from the selected option through GetHeadConnectionSize, so it is 0.5 or 0.75.
		''' </summary>
		Public ReadOnly Property HeadConnectionSize As Double
			Get
				Return GetHeadConnectionSize(_headConnectionSizeOption)
			End Get
		End Property

		' Section 3. Lead Wire
		Private _leadWireLength As Double
		Public Property LeadWireLength() As Double
			Get
				Return _leadWireLength
			End Get
			Set(ByVal value As Double)
				_leadWireLength = value
			End Set
		End Property
		''' <summary>
		''' 2 inches for noble-metal types and for type C, and 3 inches for every other type. This
		''' agrees with the lead length note shown for bare ends and spade lugs.
		''' </summary>
		Public ReadOnly Property StandardLeadWireLength() As Double
			Get
				Return If(Me.ThermocoupleMetalType = TCType.MetalTypes.Noble Or Me.ThermocoupleType = TCType.Types.C, 2.0, 3.0)
			End Get
		End Property

		Private _leadWireInsulationType As LeadWireInsulationTypes
		Public Property LeadWireInsulationType() As LeadWireInsulationTypes
			Get
				Return _leadWireInsulationType
			End Get
			Set(ByVal value As LeadWireInsulationTypes)
				_leadWireInsulationType = value
			End Set
		End Property
		Private _leadWireInsulationType_Other As String
		Public Property LeadWireInsulationType_Other() As String
			Get
				Return _leadWireInsulationType_Other
			End Get
			Set(ByVal value As String)
				_leadWireInsulationType_Other = value
			End Set
		End Property

		' Section 4. Insulator
		Private _insulatorMaterialType As InsulatorMaterialTypes
		Public Property InsulatorMaterialType() As InsulatorMaterialTypes
			Get
				Return _insulatorMaterialType
			End Get
			Set(ByVal value As InsulatorMaterialTypes)
				_insulatorMaterialType = value
			End Set
		End Property
	End Class
End Namespace
