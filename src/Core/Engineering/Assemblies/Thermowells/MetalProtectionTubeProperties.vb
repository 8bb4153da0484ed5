' Holds the settings of a metal protection tube: process connection type and size, thread or
' flange, pipe, lengths, tip style and cap and chain. It turns these settings into catalog
' options, pick lists, a text description and a JSON object graph. Most logic sits in shared
' functions that take the instance as `mpt`, so instance members and callers use the same rules.
' The connection type is the key switch throughout: it decides whether the flange or the thread
' settings count in catalog symbols, the description and serialization. `GetCatalogOptions` walks
' the sections in a fixed id order, and `FillFromObjectGraph` must read the connection type before
' anything that depends on it.
#Region " Imports "

Imports Shenker

#End Region

Namespace Core.Engineering.Assemblies.Thermowells

#Region " MetalProtectionTubeProperties "

	''' <summary>
	''' Serializable engineering object whose private fields are filled with empty thread, flange
	''' and pipe objects by the constructor.
	''' </summary>
	<Serializable()> _
	Public Class MetalProtectionTubeProperties

		Inherits EngineeringObject

#Region " Structures "

		''' <summary>
		''' Fixed values run 100 to 300 and adjustable values 1000 to 4000, but whether a type is
		''' fixed or adjustable is decided from the member name prefix, not from the number.
		''' </summary>
		Public Enum ProcessConnectionTypes

			None = 0

			Fixed_Bushing_SS = 100
			Fixed_Flange = 200
			Fixed_ThreadedFlange = 300

			Adjustable_Bushing_SS = 1000
			Adjustable_Flange = 2000
			Adjustable_FloorFlange = 4000

		End Enum

		Public Property ProcessConnectionType() As ProcessConnectionTypes
			Get
				Return _processConnectionType
			End Get
			Set(ByVal value As ProcessConnectionTypes)
				_processConnectionType = value
			End Set
		End Property

		''' <summary>
		''' True only for the fixed and the adjustable stainless steel bushing.
		''' </summary>
		Public ReadOnly Property ProcessConnectionTypeIsBushing() As Boolean
			Get
				Select Case _processConnectionType
					Case ProcessConnectionTypes.Adjustable_Bushing_SS, _
						 ProcessConnectionTypes.Fixed_Bushing_SS
						Return True
				End Select
				Return False
			End Get
		End Property

		''' <summary>
		''' Standard flanges are the fixed flange, the fixed threaded flange and the adjustable
		''' flange; the adjustable floor flange is not one, so it gets neither flange nor thread
		''' handling elsewhere in this class.
		''' </summary>
		Public ReadOnly Property ProcessConnectionTypeIsStandardFlange() As Boolean
			Get
				Return MetalProtectionTubeProperties. _
				  GetProcessConnectionTypeIsStandardFlange(_processConnectionType)
			End Get
		End Property

		Public ReadOnly Property HasProcessConnectionType() As Boolean
			Get
				Return _processConnectionType <> MetalProtectionTubeProperties. _
				  ProcessConnectionTypes.None
			End Get
		End Property

		''' <summary>
		''' Shared so that callers can classify a type without an instance; the instance property
		''' passes in the current type.
		''' </summary>
		Public Shared Function GetProcessConnectionTypeIsStandardFlange( _
		  ByVal processConnectionType As ProcessConnectionTypes) As Boolean
			Select Case processConnectionType
				Case ProcessConnectionTypes.Fixed_ThreadedFlange, _
					 ProcessConnectionTypes.Fixed_Flange, _
						ProcessConnectionTypes.Adjustable_Flange
					Return True
				Case Else
					Return False
			End Select
		End Function

		Public ReadOnly Property ProcessConnectionTypeIsFixed() As Boolean
			Get
				Return GetProcessConnectionTypeIsFixed(_processConnectionType)
			End Get
		End Property

		''' <summary>
		''' Matches on the enum member name, so renaming a member changes the result; `None` and any
		''' undefined numeric value (whose ToString is digits) are neither fixed nor adjustable.
		''' </summary>
		Public Shared Function GetProcessConnectionTypeIsFixed( _
		  ByVal type As ProcessConnectionTypes) As Boolean
			Return type.ToString().StartsWith("Fixed")
		End Function

		Public ReadOnly Property ProcessConnectionTypeIsAdjustable() As Boolean
			Get
				Return GetProcessConnectionTypeIsAdjustable(_processConnectionType)
			End Get
		End Property

		Public Shared Function GetProcessConnectionTypeIsAdjustable( _
		  ByVal type As ProcessConnectionTypes) As Boolean
			Return type.ToString().StartsWith("Adjustable")
		End Function

		''' <summary>
		''' Gives readable labels for the six known types; `None` and undefined values fall back to
		''' the raw enum text.
		''' </summary>
		Public Shared Function GetProcessConnectionTypeString( _
		  ByVal type As ProcessConnectionTypes) As String
			Select Case type
				Case ProcessConnectionTypes.Fixed_Bushing_SS
					Return "Fixed SS Bushing"
				Case ProcessConnectionTypes.Fixed_Flange
					Return "Fixed Flange"
				Case ProcessConnectionTypes.Fixed_ThreadedFlange
					Return "Fixed Threaded Flange"
				Case ProcessConnectionTypes.Adjustable_Bushing_SS
					Return "Adjustable SS Bushing"
				Case ProcessConnectionTypes.Adjustable_Flange
					Return "Adjustable Flange"
				Case ProcessConnectionTypes.Adjustable_FloorFlange
					Return "Adjustable Floor Flange"
				Case Else
					Return type.ToString()
			End Select
		End Function

		''' <summary>
		''' Enum.GetValues includes `None`, so the list has seven entries, with `None` given an
		''' empty category.
		''' </summary>
		Public Shared Function GetProcessConnectionTypeList() As List(Of Library.GenericObject)
			Dim objList As New List(Of Library.GenericObject)

			Dim type As ProcessConnectionTypes
			For Each type In [Enum].GetValues(GetType(ProcessConnectionTypes))
				Dim obj As Library.GenericObject =
				  GetProcessConnectionTypeObject(type)
				Dim category As String = String.Empty
				If GetProcessConnectionTypeIsFixed(type) Then
					category = "Fixed"
				ElseIf GetProcessConnectionTypeIsAdjustable(type) Then
					category = "Adjustable"
				End If
				obj.Category = category
				objList.Add(obj)
			Next
			Return objList
		End Function

		Public Shared Function GetProcessConnectionTypeObject( _
		  ByVal type As ProcessConnectionTypes) As Library.GenericObject
			Dim id As String = type.ToString()
			Dim name As String = GetProcessConnectionTypeString(type)
			Return New Library.GenericObject() With {.Id = id, .Name = name}
		End Function

		''' <summary>
		''' Every defined type is mapped, so the starting "X" survives only for an undefined enum
		''' value; `None` maps to "Z", and both bushings share "K".
		''' </summary>
		Public Shared Function GetProcessConnectionTypeCatalogSymbol( _
		  ByVal mpt As MetalProtectionTubeProperties) As String

			Dim catalogSymbol As String = "X"
			Select Case mpt.ProcessConnectionType

					Case ProcessConnectionTypes.Fixed_Bushing_SS,
					  ProcessConnectionTypes.Adjustable_Bushing_SS
						catalogSymbol = "K"

					Case ProcessConnectionTypes.Adjustable_FloorFlange
						catalogSymbol = "J"

					Case ProcessConnectionTypes.Fixed_Flange
						catalogSymbol = "F"

					Case ProcessConnectionTypes.Fixed_ThreadedFlange,
					  ProcessConnectionTypes.Adjustable_Flange
						catalogSymbol = "T"

					Case ProcessConnectionTypes.None
						catalogSymbol = "Z"

			End Select

			Return catalogSymbol

		End Function

		''' <summary>
		''' Builds an option with a single "AttachingDevice" item whose symbol comes from the
		''' connection type.
		''' </summary>
		Public Shared Function GetProcessConnectionCatalogOption( _
		  ByVal optionId As String, _
		  ByVal mpt As MetalProtectionTubeProperties
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim item As New CatalogOptionItem("AttachingDevice",
			  GetProcessConnectionTypeCatalogSymbol(mpt))
			catOpt.Items.Add(item)

			Return catOpt

		End Function

#End Region

#Region " Process Connection Size "

		''' <summary>
		''' A floor flange always reads as size 0 even though the stored field keeps its value. The
		''' setter also copies the size into the thread settings, so the thread must not be Nothing
		''' when it runs.
		''' </summary>
		Public Property ProcessConnectionSize() As Double
			Get
				If _processConnectionType =
				  ProcessConnectionTypes.Adjustable_FloorFlange Then
					Return 0
				Else
					Return _processConnectionSize
				End If
			End Get
			Set(ByVal value As Double)

				_processConnectionSize = value

				_threadProperties.Size = value

			End Set
		End Property

		Public Property ProcessConnectionSize_Other() As String
			Get
				Return _processConnection_Other
			End Get
			Set(ByVal value As String)
				_processConnection_Other = value
			End Set
		End Property

		''' <summary>
		''' Returns False when the stored size is not positive. Otherwise it returns True unless the
		''' rounded size is positive and missing from the standard list; because `And` does not
		''' short-circuit, the list is always built. Example: a 0.5 NPT bushing is standard, while
		''' any positive size on a flange type is not, because the list for flanges is empty.
		''' </summary>
		Public ReadOnly Property ProcessConnectionSizeIsStandard() As Boolean
			Get
				If _processConnectionSize > 0 Then
					Dim val As Double = RoundedInchesValue(ProcessConnectionSize)
					Return Not (val > 0 And Not GetStandardProcessConnectionSizesList(Me).ContainsKey(val))
				End If
				Return False
			End Get
		End Property

		''' <summary>
		''' Looks up the unrounded size by exact key; on a miss TryGetValue sets the output to
		''' Nothing, so the result is Nothing rather than an empty string.
		''' </summary>
		Public Shared Function GetStandardProcessConnectionSizeDescription(
		  ByVal mpt As MetalProtectionTubeProperties
		) As String
			Dim desc As String = String.Empty
			GetStandardProcessConnectionSizesList(mpt).TryGetValue(
			  mpt.ProcessConnectionSize, desc)
			Return desc
		End Function

		''' <summary>
		''' Only an NPT bushing gets entries: eight sizes from 1/4 to 3 inches, keyed by diameter.
		''' Every other type or thread gives an empty dictionary. The 0.75 size gets a " (Std)"
		''' suffix.
		''' </summary>
		Public Shared Function GetStandardProcessConnectionSizesList(
		  ByVal mpt As MetalProtectionTubeProperties
		) As Dictionary(Of Double, String)

			Dim lst As New Dictionary(Of Double, String)

			Dim sizes As New List(Of Tuple(Of Double, String))

			' Stays 0 unless the NPT bushing branch sets it, and in that case no sizes are listed
			' anyway.
			Dim tExtensionStd As Double

			If mpt.ProcessConnectionTypeIsBushing Then

				If mpt.Thread.ThreadType = ThreadProperties.ThreadTypes.NPT Then

					sizes.Add(New Tuple(Of Double, String)(0.25, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(0.50, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(0.75, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(1.0, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(1.25, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(1.5, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(2.0, " NPT"))
					sizes.Add(New Tuple(Of Double, String)(3.0, " NPT"))

					tExtensionStd = 0.75

				End If

			End If

			For Each tItem As Tuple(Of Double, String) In sizes

				Dim diameter As Double = tItem.Item1
				Dim strSize As String = _
				 tItem.Item2 & If(diameter = tExtensionStd, " (Std)", String.Empty)

				If mpt.ProcessConnectionTypeIsBushing Then
					If mpt.Thread.ThreadType = ThreadProperties.ThreadTypes.NPT Then
						lst.Add(diameter, Utilities.EngineeringUtil. _
						 GetDimensionString(Utilities.EngineeringUtil. _
						  UnitStandards.English, diameter) & strSize)
					End If
				End If

			Next

			Return lst

		End Function

		''' <summary>
		''' Select Case True takes the first branch whose condition holds. Standard flanges report a
		''' fixed 1.25, bushings use the thread diameter, and every other type uses the raw stored
		''' size, which for a floor flange ignores the zero shown by ProcessConnectionSize.
		''' </summary>
		Public Function ProcessConnectionOuterDiameter() As Double
			Select Case True
				Case ProcessConnectionTypeIsStandardFlange : Return 1.25
				Case ProcessConnectionTypeIsBushing : Return ThreadProperties.GetThreadDiameter(_threadProperties)
				Case Else : Return _processConnectionSize
			End Select
		End Function

		''' <summary>
		''' Returns a one-character size symbol and appends free text to `details` when the symbol
		''' stays "X". Floor flanges give "Z", standard flanges are keyed on the flange size and
		''' bushings on the connection size. Any other type keeps "X" without adding details.
		''' </summary>
		Public Shared Function GetProcessConnectionSizeCatalogSymbol(
		  ByVal mpt As MetalProtectionTubeProperties,
		  ByRef details As List(Of String)
		) As String

			Dim rndVal As Double = RoundedInchesValue(mpt.ProcessConnectionSize)

			Dim catalogSymbol As String = "X"

			If mpt.ProcessConnectionType = ProcessConnectionTypes.Adjustable_FloorFlange Then

				catalogSymbol = "Z"

			ElseIf mpt.ProcessConnectionTypeIsStandardFlange Then

				' Matching is exact on the Double value. Example: a 1.25 flange gives "7", while a
				' 2.5 flange gives "X" and adds "Flng Size" followed by its inch text to the
				' details.
				Select Case mpt.Flange.Size
					Case 0.5 : catalogSymbol = "1"
					Case 0.75 : catalogSymbol = "2"
					Case 1.0 : catalogSymbol = "3"
					Case 1.25 : catalogSymbol = "7"
					Case 1.5 : catalogSymbol = "4"
					Case 1.75 : catalogSymbol = "X"
					Case 2.0 : catalogSymbol = "5"
					Case 2.5 : catalogSymbol = "X"
					Case 3.0 : catalogSymbol = "6"
					Case 4.0 : catalogSymbol = "X"
					Case 6.0 : catalogSymbol = "X"
					Case 8.0 : catalogSymbol = "X"
					Case 10.0 : catalogSymbol = "X"
					Case 12.0 : catalogSymbol = "X"
				End Select

				If catalogSymbol = "X" Then details.Add(
				  "Flng Size " & Utilities.EngineeringUtil. _
				   GetInchesString(mpt.Flange.Size, False))

			ElseIf mpt.ProcessConnectionTypeIsBushing Then

				Select Case mpt.ProcessConnectionSize
					Case 0.25 : catalogSymbol = "8"
					Case 0.5 : catalogSymbol = "1"
					Case 0.75 : catalogSymbol = "2"
					Case 1.0 : catalogSymbol = "3"
					Case 1.25 : catalogSymbol = "7"
					Case 1.5 : catalogSymbol = "4"
					Case 2.0 : catalogSymbol = "5"
					Case 3.0 : catalogSymbol = "6"
				End Select

				' For an unlisted bushing size, the detail is the numeric size in inches when it
				' is positive; otherwise it is the free-text `ProcessConnectionSize_Other`.
				If catalogSymbol = "X" Then
					If mpt.ProcessConnectionSize > 0 Then
						details.Add(Utilities.EngineeringUtil. _
						  GetInchesString(mpt.ProcessConnectionSize, False))
					Else
						details.Add(mpt.ProcessConnectionSize_Other)
					End If

				End If

			End If

			Return catalogSymbol

		End Function

		''' <summary>
		''' The item description is filled from the collected details only when the symbol contains
		''' "X", so standard sizes carry no text.
		''' </summary>
		Public Shared Function GetProcessConnectionSizeCatalogOption( _
		  ByVal optionId As String, _
		  ByVal mpt As MetalProtectionTubeProperties
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim details As New List(Of String)
			Dim catSym As String =
			  GetProcessConnectionSizeCatalogSymbol(mpt, details)

			Dim catOptItem As New CatalogOptionItem(
			  "Connection Size", String.Empty, catSym)
			If catOptItem.CatalogSymbol.Contains("X") Then
				catOptItem.Description = Library.Utilities.TextUtil.JoinFromListOfString(details, ", ")
			End If
			catOpt.Items.Add(catOptItem)

			Return catOpt

		End Function

		''' <summary>
		''' Returns an empty list for `None`. Otherwise option 3.1 is always the size, and 3.2 to
		''' 3.4 are pressure rating, facing and flange material for standard flanges. For the other
		''' types, empty 3.2 to 3.4 options are added so the same ids are always present.
		''' </summary>
		Public Shared Function GetProcessConnectionCatalogOptions(
		  ByVal mpt As MetalProtectionTubeProperties) As List(Of CatalogOption)

			Dim catOptions As New List(Of CatalogOption)

			If mpt.ProcessConnectionType _
			  <> ProcessConnectionTypes.None Then

				catOptions.Add(GetProcessConnectionSizeCatalogOption("3.1", mpt))

				If mpt.ProcessConnectionTypeIsStandardFlange Then

					catOptions.Add(FlangeProperties.GetPressureRatingCatalogOption("3.2", mpt.Flange))
					catOptions.Add(FlangeProperties.GetFacingCatalogOption("3.3", mpt.Flange))

					Dim catOpt As New CatalogOption("3.4")

					Dim details As New List(Of String)

					Dim catOptItem As New CatalogOptionItem("FlangeMaterial", mpt.Flange.Material.LANDAVELCatalogSymbol)
					' A flange material whose catalog symbol is "X" is spelled out by name in the
					' description.
					If catOptItem.CatalogSymbol = "X" Then catOptItem.Description = mpt.Flange.Material.Name
					catOpt.Items.Add(catOptItem)

					catOptions.Add(catOpt)
				Else
					catOptions.Add(New CatalogOption("3.2"))
					catOptions.Add(New CatalogOption("3.3"))
					catOptions.Add(New CatalogOption("3.4"))
				End If

			End If

			Return catOptions

		End Function

		''' <summary>
		''' Returns the smallest standard connection size that is at least the pipe size, or 0 when
		''' the pipe size is not positive or nothing qualifies. Example: a 0.5 pipe on an NPT
		''' bushing gives 0.5. Any non-bushing type gives 0 because its standard list is empty.
		''' </summary>
		Public Shared Function GetMinimumProcessConnectionSize(
		  ByVal mpt As MetalProtectionTubeProperties) As Double

			Dim sizes As New List(Of Double)

			If mpt.Pipe.Size > 0 Then

				Dim item As KeyValuePair(Of Double, String)
				For Each item In GetStandardProcessConnectionSizesList(mpt)

					Dim connSize As Double = Library.Utilities.TextUtil.ParseDbl(item.Key)
					If connSize >= mpt.Pipe.Size Then sizes.Add(connSize)

				Next

				sizes.Sort()

			End If

			If sizes.Count > 0 Then
				Return sizes(0)
			Else
				Return 0
			End If

		End Function

		''' <summary>
		''' Falls back to 0.5 when no pipe size is set.
		''' </summary>
		Public Shared Function GetSensorConnectionSize(
		  ByVal mpt As MetalProtectionTubeProperties) As Double
			Return If(mpt.Pipe.Size > 0, mpt.Pipe.Size, 0.5)
		End Function

		''' <summary>
		''' Formats the sensor connection size and appends " NPTM".
		''' </summary>
		Public Shared Function GetSensorConnectionSizeString(
		  ByVal mpt As MetalProtectionTubeProperties) As String
			Return Utilities.EngineeringUtil.
			  GetDimensionString_Precise(
				Utilities.EngineeringUtil.UnitStandards.English,
				GetSensorConnectionSize(mpt)) & " NPTM"
		End Function

#End Region

#Region " IncludeCapAndChain "

		Public Property IncludeCapAndChain() As Boolean
			Get
				Return _includeCapAndChain
			End Get
			Set(ByVal value As Boolean)
				_includeCapAndChain = value
			End Set
		End Property

#End Region

#Region " Pipe "

		Public Property Pipe() As Processes.Pipe
			Get
				Return _pipe
			End Get
			Set(ByVal value As Processes.Pipe)
				_pipe = value
			End Set
		End Property

		''' <summary>
		''' Derived from the stored connection size, not from the current pipe.
		''' </summary>
		Public ReadOnly Property RecommendedPipe() As Processes.Pipe
			Get
				Return GetRecommendedPipe(_processConnectionSize)
			End Get
		End Property

		''' <summary>
		''' Exact match on the connection size: 0.25 gives a 0.125 pipe, 0.5 gives 0.25, and any
		''' other value, including 0, gives 0.5. The pipe is always forced to schedule 40.
		''' </summary>
		Public Shared Function GetRecommendedPipe(
		  ByVal processConnectionSize As Double
		) As Processes.Pipe

			Dim pSize As Double = 0.0

			Select Case processConnectionSize
				Case 0.25 : pSize = 0.125
				Case 0.5 : pSize = 0.25
				Case Else : pSize = 0.5
			End Select

			Dim pipe As Processes.Pipe = EngineeringHelper.GetPipe(pSize)
			pipe.Schedule = Processes.Pipe.Schedules._40

			Return pipe

		End Function

		''' <summary>
		''' Offers the five sizes from 1/8 to 1 inch that are strictly below the connection size, or
		''' all five when the size is 0. The size equal to the recommended pipe is marked " (Std)".
		''' Example: connection 0.75 gives 0.125, 0.25 and 0.5, with 0.5 marked Std; connection
		''' 0.125 gives an empty list.
		''' </summary>
		Public Shared Function GetPipeSizesList(
		  ByVal processConnectionSize As Double) As List(Of Library.GenericObject)

			Dim objList As New List(Of Library.GenericObject)

			Dim pipeStd As Double = GetRecommendedPipe(processConnectionSize).Size

			Dim gasketSizes As New List(Of Double)
			gasketSizes.Add(0.125)
			gasketSizes.Add(0.25)
			gasketSizes.Add(0.5)
			gasketSizes.Add(0.75)
			gasketSizes.Add(1.0)

			Dim size As Double
			For Each size In gasketSizes

				If processConnectionSize = 0 Or size < processConnectionSize Then

					Dim strSize As String = If(size = pipeStd, " (Std)", String.Empty)
					objList.Add(New Library.GenericObject() With {.Id = CStr(size),
					 .Name = Utilities.EngineeringUtil.GetDimensionString(Utilities.EngineeringUtil. _
					  UnitStandards.English, size) & strSize})

				End If

			Next

			Return objList

		End Function

		''' <summary>
		''' Rounds the pipe size before exact matching, so small floating errors still hit a
		''' standard symbol. Sizes outside the five known values give "X" plus an inch text in the
		''' details.
		''' </summary>
		Public Shared Function GetPipeSizeCatalogSymbol(
		  ByVal mpt As MetalProtectionTubeProperties,
		  ByRef details As List(Of String)
		) As String

			Dim rndVal As Double = RoundedInchesValue_Precise(mpt.Pipe.Size)

			Dim catalogSymbol As String = "X"
			Select Case rndVal
				Case 0.125 : catalogSymbol = "18"
				Case 0.25 : catalogSymbol = "14"
				Case 0.5 : catalogSymbol = "12"
				Case 0.75 : catalogSymbol = "34"
				Case 1.0 : catalogSymbol = "10"
			End Select

			If catalogSymbol = "X" Then details.Add(Utilities.EngineeringUtil.
			  GetInchesString(rndVal, False))

			Return catalogSymbol

		End Function

		''' <summary>
		''' Adds a size item, then a "Pipe" item only for schedules 10, 80 and 160. Schedule 40 and
		''' any other schedule add no second item. Only schedule 10 ("X") gets a "SCH" description.
		''' </summary>
		Public Shared Function GetPipeSizeCatalogOption(
		  ByVal optionId As String, _
		  ByVal mpt As MetalProtectionTubeProperties
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim details As New List(Of String)
			Dim catSym As String = GetPipeSizeCatalogSymbol(mpt, details)

			Dim catOptItem As New CatalogOptionItem(
			  "PipeSize", String.Empty, catSym)
			If catOptItem.CatalogSymbol.Contains("X") Then
				catOptItem.Description = Library.Utilities.TextUtil.JoinFromListOfString(details, ", ")
			End If
			catOpt.Items.Add(catOptItem)

			Dim pipeType As String = String.Empty

			Select Case mpt.Pipe.Schedule
				Case Processes.Pipe.Schedules._10
					pipeType = "X"
				Case Processes.Pipe.Schedules._80
					pipeType = "S"
				Case Processes.Pipe.Schedules._160
					pipeType = "SS"
			End Select

			If Not String.IsNullOrEmpty(pipeType) Then

				Dim catOptItem2 As New CatalogOptionItem("Pipe", String.Empty, pipeType)

				If pipeType = "X" Then
					catOptItem2.Description = "SCH " & Processes.Pipe.
					  GetScheduleName(mpt.Pipe.Schedule)
				End If

				catOpt.Items.Add(catOptItem2)

			End If

			Return catOpt

		End Function

		''' <summary>
		''' Choices depend only on the pipe size. Schedule 10 is offered up to 0.25, schedule 40
		''' (marked Std) and 80 always, and schedule 160 above 0.375. Example: 0.25 gives 10, 40 and
		''' 80; 0.5 gives 40, 80 and 160.
		''' </summary>
		Public Shared Function GetPipeSchedulesList(
		  ByVal unitStandard As Utilities.EngineeringUtil.UnitStandards,
		  ByVal processConnectionSize As Double,
		  ByVal pipeSize As Double) As List(Of Library.GenericObject)

			Dim objList As New List(Of Library.GenericObject)

			If pipeSize <= 0.25 Then
				objList.Add(New Library.GenericObject() With
				 {.Id = Processes.Pipe.Schedules._10.ToString(),
				 .Name = "SCH " & Processes.Pipe.
				   GetScheduleName(Processes.Pipe.Schedules._10)})
			End If

			objList.Add(New Library.GenericObject() With
			 {.Id = Processes.Pipe.Schedules._40.ToString(),
			 .Name = "SCH " & Processes.Pipe.
			   GetScheduleName(Processes.Pipe.Schedules._40) & " (Std)"})

			objList.Add(New Library.GenericObject() With
			 {.Id = Processes.Pipe.Schedules._80.ToString(),
			 .Name = "SCH " & Processes.Pipe.
			   GetScheduleName(Processes.Pipe.Schedules._80)})

			Dim selected As Boolean = False
			If pipeSize > 0.375 Then
				objList.Add(New Library.GenericObject() With
			   {.Id = Processes.Pipe.Schedules._160.ToString(),
			   .Name = "SCH " & Processes.Pipe.
				 GetScheduleName(Processes.Pipe.Schedules._160)})
			End If

			Return objList

		End Function

		''' <summary>
		''' Uses the property, so a floor flange or a size of 0 counts as compatible. Otherwise the
		''' pipe may not exceed the connection size.
		''' </summary>
		Public ReadOnly Property PipeSizeIsCompatibleWithBushingSize() As Boolean
			Get
				If ProcessConnectionSize > 0 Then
					Return Pipe.Size <= ProcessConnectionSize
				End If
				Return True
			End Get
		End Property

		''' <summary>
		''' GetPipeSizesList only returns sizes strictly below the connection size, so the result is
		''' the largest of those, or 0 when none exist or the size is not positive. Example:
		''' connection 0.75 gives 0.5, and connection 2 gives 1.0.
		''' </summary>
		Public Shared Function GetMaximumPipeSize(
		  ByVal processConnectionSize As Double
		) As Double

			Dim sizes As New List(Of Double)

			If processConnectionSize > 0 Then

				Dim item As Library.GenericObject
				For Each item In GetPipeSizesList(processConnectionSize)

					Dim pipeSize As Double = Library.Utilities.TextUtil.ParseDbl(item.Id)
					If pipeSize <= processConnectionSize Then sizes.Add(pipeSize)

				Next

				sizes.Sort()
				sizes.Reverse()

			End If

			If sizes.Count > 0 Then
				Return sizes(0)
			Else
				Return 0
			End If

		End Function

#End Region

#Region " Material "

		''' <summary>
		''' Judged by the pipe material name only.
		''' </summary>
		Public ReadOnly Property HasMaterial() As Boolean
			Get
				Return Not String.IsNullOrEmpty(_pipe.Material.Name)
			End Get
		End Property

		''' <summary>
		''' An "X" material symbol means no catalog code exists, so the material name is added to
		''' the details instead.
		''' </summary>
		Public Shared Function GetMaterialCatalogSymbol(
		  ByVal mpt As MetalProtectionTubeProperties,
		  ByRef details As List(Of String)
		) As String

			Dim catalogSymbol As String = mpt.Pipe.Material.LANDAVELCatalogSymbol
			If catalogSymbol = "X" Then details.Add(mpt.Pipe.Material.Name)

			Return catalogSymbol

		End Function

		Public Shared Function GetMaterialCatalogOption(
		  ByVal optionId As String, _
		  ByVal mpt As MetalProtectionTubeProperties
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim details As New List(Of String)
			Dim catSym As String = GetMaterialCatalogSymbol(mpt, details)

			Dim catOptItem As New CatalogOptionItem(
			  "TubeMaterial", String.Empty, catSym, "Material", "Mat.")
			If catOptItem.CatalogSymbol.Contains("X") Then
				catOptItem.Description = Library.Utilities.TextUtil.JoinFromListOfString(details, ", ")
			End If
			catOpt.Items.Add(catOptItem)

			Return catOpt

		End Function

#End Region

#Region " StemLength "

		Public Property StemLength() As Double
			Get
				Return _stemLength
			End Get
			Set(ByVal value As Double)
				_stemLength = value
			End Set
		End Property

		''' <summary>
		''' Fixed types and `None` encode the rounded stem length after "U", while adjustable types
		''' use "Z". The details list is not used here.
		''' </summary>
		Public Shared Function GetStemLengthCatalogSymbol(
		  ByVal mpt As MetalProtectionTubeProperties,
		  ByRef details As List(Of String)
		) As String

			If Not mpt.ProcessConnectionTypeIsAdjustable() Then
				Dim rndVal As Double = RoundedInchesValue_Precise(mpt.StemLength)
				Return "U" & rndVal
			Else
				Return "Z"
			End If

		End Function

		Public Shared Function GetStemLengthCatalogOption(
		  ByVal optionId As String,
		  ByVal mpt As MetalProtectionTubeProperties
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim details As New List(Of String)
			Dim catSym As String = GetStemLengthCatalogSymbol(mpt, details)
			' Wraps the number in brackets by dropping the leading "U". Example: "U6" becomes
			' "U[6]".
			If catSym.StartsWith("U") Then catSym = "U[" & Microsoft.VisualBasic.Right(catSym, catSym.Length - 1) & "]"

			Dim catOptItem As New CatalogOptionItem(
			  "StemLength", "U", catSym)
			catOpt.Items.Add(catOptItem)

			Return catOpt

		End Function

#End Region

#Region " OverallLength "

		Public Property OverallLength() As Double
			Get
				Return _overallLength
			End Get
			Set(ByVal value As Double)
				_overallLength = value
			End Set
		End Property

		''' <summary>
		''' Seven fixed lengths from 12 to 60 inches, labeled in the requested unit standard and
		''' independent of the tube passed in.
		''' </summary>
		Public Shared Function GetStandardOverallLengthsList(
		  ByVal unitStandard As Utilities.EngineeringUtil.UnitStandards,
		  ByVal mpt As MetalProtectionTubeProperties) As List(Of Library.GenericObject)

			Dim objList As New List(Of Library.GenericObject)

			Dim stdValues As New List(Of Double)
			stdValues.Add(12.0)
			stdValues.Add(18.0)
			stdValues.Add(24.0)
			stdValues.Add(30.0)
			stdValues.Add(36.0)
			stdValues.Add(48.0)
			stdValues.Add(60.0)

			Dim val As Double
			For Each val In stdValues

				objList.Add(New Library.GenericObject() With {.Id = CStr(val),
				 .Name = Utilities.EngineeringUtil.GetDimensionString_Precise(unitStandard, val)})

			Next

			Return objList

		End Function

		''' <summary>
		''' The seven standard lengths map to letters "A" to "G". Any other rounded length becomes
		''' "P", the number and an inch mark; example: 15 gives P15".
		''' </summary>
		Public Shared Function GetOverallLengthCatalogSymbol(
		  ByVal mpt As MetalProtectionTubeProperties,
		  ByRef details As List(Of String)
		) As String

			Dim rndVal As Double = RoundedInchesValue_Precise(mpt.OverallLength)

			Select Case rndVal
				Case 12.0 : Return "A"
				Case 18.0 : Return "B"
				Case 24.0 : Return "C"
				Case 30.0 : Return "D"
				Case 36.0 : Return "E"
				Case 48.0 : Return "F"
				Case 60.0 : Return "G"
			End Select

			Return "P" & rndVal & Chr(Asc(""""))

		End Function

		Public Shared Function GetOverallLengthCatalogOption(
		  ByVal optionId As String,
		  ByVal mpt As MetalProtectionTubeProperties
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim details As New List(Of String)
			Dim catSym As String = GetOverallLengthCatalogSymbol(mpt, details)
			' Example: P15" becomes P[15"]; the letters "A" to "G" pass through unchanged.
			If catSym.StartsWith("P") Then
				catSym = "P[" & Microsoft.VisualBasic.Right(catSym, catSym.Length - 1) & "]"
			End If

			Dim catOptItem As New CatalogOptionItem(
			  "OverallLength", "P", catSym)
			catOpt.Items.Add(catOptItem)

			Return catOpt

		End Function

#End Region

#Region " Tip Style "

		Public Enum TipStyles
			Standard = 0
			FastResponse = 10
		End Enum

		Public Property TipStyle() As TipStyles
			Get
				Return _tipStyle
			End Get
			Set(ByVal value As TipStyles)
				_tipStyle = value
			End Set
		End Property

		''' <summary>
		''' The label is derived from the enum member name, so renaming a member changes the
		''' displayed text.
		''' </summary>
		Public Shared Function GetTipStyleString(
		  ByVal style As TipStyles
		) As String
			Return Library.Utilities.TextUtil.GetParsedOnTitleCase(style.ToString())
		End Function

		Public Shared Function GetTipStyleList() As List(Of Library.GenericObject)
			Dim objList As New List(Of Library.GenericObject)
			Dim style As TipStyles
			For Each style In [Enum].GetValues(GetType(TipStyles))
				objList.Add(GetTipStyleObject(style))
			Next
			Return objList
		End Function

		Public Shared Function GetTipStyleObject(
		  ByVal style As TipStyles) As Library.GenericObject
			Dim id As String = style.ToString()
			Dim name As String = GetTipStyleString(style)
			Return New Library.GenericObject() With {.Id = id, .Name = name}
		End Function

		''' <summary>
		''' An undefined tip style gives an empty symbol.
		''' </summary>
		Public Shared Function GetTipStyleCatalogSymbol(
		  ByVal mpt As MetalProtectionTubeProperties) As String

			Dim catalogSymbol As String = String.Empty
			Select Case mpt.TipStyle

				Case TipStyles.FastResponse
					catalogSymbol = "1"

				Case TipStyles.Standard
					catalogSymbol = "2"

			End Select

			Return catalogSymbol

		End Function

		''' <summary>
		''' Cap and chain is encoded as a "W" prefix on the tip symbol. Example: a standard tip with
		''' cap and chain gives "W2".
		''' </summary>
		Public Shared Function GetTipStyleCatalogOption(
		  ByVal optionId As String, _
		  ByVal mpt As MetalProtectionTubeProperties, _
		  ByVal includeCapAndChain As Boolean
		) As CatalogOption

			Dim catOpt As New CatalogOption(optionId)

			Dim details As New List(Of String)
			Dim catSym As String =
				GetTipStyleCatalogSymbol(mpt)

			If includeCapAndChain Then catSym = "W" & catSym

			Dim catOptItem As New CatalogOptionItem(
			  "TipStyle", String.Empty, catSym)
			catOpt.Items.Add(catOptItem)

			Return catOpt

		End Function

#End Region

#Region " Threads/Flange "

		Public Property Thread() As ThreadProperties
			Get
				Return _threadProperties
			End Get
			Set(ByVal value As ThreadProperties)
				_threadProperties = value
			End Set
		End Property

		Public Property Flange() As FlangeProperties
			Get
				Return _flangeProperties
			End Get
			Set(ByVal value As FlangeProperties)
				_flangeProperties = value
			End Set
		End Property

#End Region

#Region " MatchingSensor "

		''' <summary>
		''' Default indexed property: it subtracts 1.5 from the overall length for beaded
		''' thermocouples or welded attaching devices and clamps the result at 0. Example: a 12 inch
		''' tube and a welded sensor give 10.5.
		''' </summary>
		Default Public Overloads ReadOnly Property MatchingSensorLength(
		  ByVal matchingSensor As Sensors.Sensor
		) As Double
			Get

				Dim matchLength As Double = OverallLength

				Select Case matchingSensor.SensorType

					Case Sensors.ISensor.SensorTypes.BeadedThermocouple
						matchLength -= 1.5

					Case Else
						If matchingSensor.AttachingDevice. _
						  IsWeldedDesign Then matchLength -= 1.5

				End Select

				If matchLength > 0 Then
					Return matchLength
				Else
					Return 0
				End If

			End Get
		End Property

		Public Overloads ReadOnly Property MatchingSensorDiameter(
		  ByVal sensorType As Sensors.ISensor.SensorTypes, ByVal preferStandard As Boolean
		) As Double
			Get

				' Leaves 0.01 of clearance inside the pipe bore.
				Dim diameter As Double = _pipe.InnerDiameter - 0.01

				' With no positive diameter, no preference, or SensorTypes.Unknown, the clearance
				' diameter is returned as is.
				If diameter > 0 And preferStandard Then

					Select Case sensorType

						Case Sensors.ISensor.SensorTypes.Unknown

						Case Else

							' The metric list of the sensor type is queried. The first parsable value not above the
							' clearance diameter wins, so the list's order decides which fitting
							' size is chosen. Entries that do not parse are skipped.
							For Each item In Sensors.StandardSensor. _
							  GetStandardDiametersList(sensorType,
								Utilities.EngineeringUtil.UnitStandards.Metric,
								0, diameter, Nothing, False)

								Dim stdDia As Double = Library.Utilities.TextUtil.ParseDbl(item.Id, Double.NaN)

								If Not Double.IsNaN(stdDia) Then

									If stdDia <= diameter Then

										Return stdDia

									End If

								End If

							Next

					End Select

				End If

				Return diameter

			End Get
		End Property

#End Region

#Region " GetCatalogOptions() "

		''' <summary>
		''' Collects options in catalog order: tip style "2", attaching device "3", connection
		''' details "3.1" to "3.4", pipe "4", overall length "5", stem length "6" and material "7".
		''' For `None`, the 3.x entries are left out.
		''' </summary>
		Public Function GetCatalogOptions() As List(Of CatalogOption)

			Dim mpt As MetalProtectionTubeProperties = Me

			Dim options As New List(Of CatalogOption)

			options.Add(GetTipStyleCatalogOption("2", mpt, mpt.IncludeCapAndChain))

			options.Add(GetProcessConnectionCatalogOption("3", mpt))
			options.AddRange(
			  GetProcessConnectionCatalogOptions(mpt))

			options.Add(GetPipeSizeCatalogOption("4", mpt))

			options.Add(GetOverallLengthCatalogOption("5", mpt))

			options.Add(GetStemLengthCatalogOption("6", mpt))

			options.Add(GetMaterialCatalogOption("7", mpt))

			Return options

		End Function

#End Region

#Region " GetDescription() "

		''' <summary>
		''' Joins segments with "; ". A flange or thread segment appears only for a standard flange
		''' or a bushing, so a floor flange or `None` ends after the dimensions.
		''' </summary>
		Public Overloads ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
			Get

				Dim catOptions As New List(Of String)

				catOptions.Add("Metal Protection Tube" & If(IncludeCapAndChain, " w/ Cap & Chain", String.Empty))

				catOptions.Add(
				  "Pipe[" & Utilities.EngineeringUtil.GetDimensionString_Precise(
					displaySettings.DimensionUnits, _pipe.Size) & " " & _pipe.ScheduleNameShort & ",  " & _pipe.Material.Name &
						   If(_tipStyle = TipStyles.FastResponse, " (Fast Response tip)", String.Empty) & "]")

				catOptions.Add(
				"Dimensions[(U) Len: " & Utilities.EngineeringUtil.GetDimensionString_Precise(
				  displaySettings.DimensionUnits, _stemLength) & ", (P) Len: " & Utilities.EngineeringUtil.GetDimensionString_Precise(
					displaySettings.DimensionUnits, _overallLength) & "]")

				If ProcessConnectionTypeIsStandardFlange Then
					catOptions.Add("Flange[" &
					  _flangeProperties.Description() & "]")
				ElseIf ProcessConnectionTypeIsBushing Then
					catOptions.Add("Thread[" &
					  _threadProperties.Description() & "]")
				End If

				Dim descr As String = Library.Utilities.TextUtil.JoinFromListOfString(catOptions, "; ")

				Return descr

			End Get
		End Property

#End Region

#Region " Private Region "

		''' <summary>
		''' The connection type that drives flange, thread and catalog choices; it defaults to
		''' `None`.
		''' </summary>
		Private _processConnectionType As ProcessConnectionTypes
		''' <summary>
		''' Raw stored size. The property can hide it as 0 for floor flanges, while some members
		''' read this field directly.
		''' </summary>
		Private _processConnectionSize As Double
		''' <summary>
		''' Free-text size used in catalog details when no numeric bushing size is given.
		''' </summary>
		Private _processConnection_Other As String
		Private _includeCapAndChain As Boolean
		Private _pipe As Processes.Pipe
		Private _stemLength As Double
		Private _overallLength As Double
		Private _tipStyle As TipStyles
		Private _threadProperties As ThreadProperties
		Private _flangeProperties As FlangeProperties

#End Region

#Region " Constructors "

		''' <summary>
		''' All constructors chain to the two-argument form, so the thread, flange and pipe objects
		''' always exist before any setter runs.
		''' </summary>
		Public Sub New()
			MyClass.New(0)
		End Sub

		Public Sub New(ByVal id As Integer)
			MyClass.New(id, String.Empty)
		End Sub

		Public Sub New(ByVal id As Integer, ByVal name As String)

			MyBase.New(id, name)

			' These are created here because the ProcessConnectionSize setter and most getters
			' dereference them without a null check.
			Me._flangeProperties = New FlangeProperties()
			Me._threadProperties = New ThreadProperties()
			Me._pipe = New Processes.Pipe()

		End Sub

#End Region

#Region " ObjectGraph "

		<System.Xml.Serialization.XmlIgnore()> _
		Public Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
			Get
				Return ObjectGraph(String.Empty)
			End Get
		End Property

		''' <summary>
		''' Writes the connection type first and then nests only the flange or thread graph that
		''' matches it. The size is written through the property, so a floor flange saves 0, and the
		''' free-text size is written only when it is non-empty.
		''' </summary>
		Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
			Get

				Dim graph = MyBase.ObjectGraph(keyPrefix)

				graph(keyPrefix & "ProcessConnectionType") = ProcessConnectionType.ToString()

				If ProcessConnectionTypeIsStandardFlange Then
					graph(keyPrefix & Me.Flange.GetType().Name) = Me.Flange.ObjectGraph(keyPrefix)
				ElseIf ProcessConnectionTypeIsBushing Then
					graph(keyPrefix & Me.Thread.GetType().Name) = Me.Thread.ObjectGraph(keyPrefix)
				End If
				graph(keyPrefix & "ProcessConnectionSize") = Me.ProcessConnectionSize
				If Not String.IsNullOrEmpty(ProcessConnectionSize_Other) Then graph(keyPrefix & "ProcessConnectionSize_Other") = Me.ProcessConnectionSize_Other
				graph(keyPrefix & Me.Pipe.GetType().Name) = Me.Pipe.ObjectGraph(keyPrefix)
				graph(keyPrefix & "StemLength") = Me.StemLength
				graph(keyPrefix & "OverallLength") = Me.OverallLength
				graph(keyPrefix & "TipStyle") = Me.TipStyle.ToString()
				graph(keyPrefix & "CapAndChain") = Me.IncludeCapAndChain

				Return graph

			End Get
		End Property

		Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
			FillFromObjectGraph(jObj, String.Empty)
		End Sub

		''' <summary>
		''' Order matters: the connection type must be parsed first because it decides whether the
		''' flange or thread subgraph is read. Missing values fall back to `None`, standard tip, 0
		''' and False.
		''' </summary>
		Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, ByVal keyPrefix As String)

			MyBase.FillFromObjectGraph(jObj, keyPrefix)

			Me.ProcessConnectionType = Library.Utilities.Helper.ParseEnum(GetType(MetalProtectionTubeProperties.ProcessConnectionTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProcessConnectionType"), MetalProtectionTubeProperties.ProcessConnectionTypes.None)
			If ProcessConnectionTypeIsStandardFlange Then
				Me.Flange.FillFromObjectGraph(CType(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.Flange.GetType().Name, Nothing)), Newtonsoft.Json.Linq.JObject), keyPrefix)
			ElseIf ProcessConnectionTypeIsBushing Then
				Me.Thread.FillFromObjectGraph(CType(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.Thread.GetType().Name, Nothing)), Newtonsoft.Json.Linq.JObject), keyPrefix)
				' At this point the size field still holds its value from before loading. The
				' ProcessConnectionSize setter on the next line overwrites the thread size with
				' the loaded value.
				Me.Thread.Size = Me._processConnectionSize
			End If
			Me.ProcessConnectionSize = Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProcessConnectionSize", 0))
			Me.ProcessConnectionSize_Other = jObj(keyPrefix & "ProcessConnectionSize_Other")
			Me.Pipe.FillFromObjectGraph(CType(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Me.Pipe.GetType().Name, Nothing)), Newtonsoft.Json.Linq.JObject), keyPrefix)
			Me.StemLength = Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "StemLength", 0))
			Me.OverallLength = Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OverallLength", 0))
			Me.TipStyle = Library.Utilities.Helper.ParseEnum(GetType(MetalProtectionTubeProperties.TipStyles), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TipStyle"), MetalProtectionTubeProperties.TipStyles.Standard)
			Me.IncludeCapAndChain = Library.Utilities.TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CapAndChain", False))

		End Sub

#End Region

	End Class

#End Region

End Namespace
