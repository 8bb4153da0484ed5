' Holds the chosen options for a ceramic protection tube (material, tube size, attaching device,
' cap-and-chain flag and length) and turns them into dropdown lists, catalog codes, a readable
' description and a JSON object graph. Shared lookup functions map each enum value to inch
' dimensions, catalog symbols and display names. The list builders call those lookups, so a size
' or device appears only when it has usable data for the chosen material. GetCatalogOptions runs
' the per-option CatalogOption builders over the instance's own values in a fixed order. The
' Unknown material and the symbol "X" mark free-text choices whose text comes from the _Other
' properties. ObjectGraph and FillFromObjectGraph write and read the same prefixed keys.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Resources.Catalogs
Imports Telerik.Web.UI
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Thermowells

    <Serializable()> Public Class CeramicProtectionTubeProperties
        Inherits EngineeringObject

#Region "MaterialType Property"
        ''' <summary>
        ''' A new object starts at MaterialTypes.Unknown (0), which the lookups below treat as
        ''' "(Select)" or as the free-text material held in _materialTypeOther.
        ''' </summary>
        Private _materialType As MaterialTypes

        Public Property MaterialType() As MaterialTypes
            Get
                Return _materialType
            End Get
            Set(ByVal value As MaterialTypes)
                _materialType = value
            End Set
        End Property

        ''' <summary>
        ''' Used only while the material is Unknown: it is shown in descriptions, appended to the
        ''' catalog description and serialized only in that case.
        ''' </summary>
        Private _materialTypeOther As String

        Public Property MaterialType_Other() As String
            Get
                Return _materialTypeOther
            End Get
            Set(ByVal value As String)
                _materialTypeOther = value
            End Set
        End Property

        ''' <summary>
        ''' Unknown returns the caller's free text unchanged, so it may be empty or Nothing; every
        ''' other material returns the Name from the catalog lookup, e.g. Mullite gives "Mullite".
        ''' </summary>
        Public Shared Function GetMaterialTypeString(materialType As MaterialTypes, materialTypeOther As String)

            Select Case materialType
                Case MaterialTypes.Unknown
                    Return materialTypeOther
            End Select

            Dim catalogOptionItem = GetMaterialTypeCatalogOption(materialType)

            Return catalogOptionItem.Name

        End Function

        ''' <summary>
        ''' Builds one entry per MaterialTypes value in ascending value order, so Unknown comes
        ''' first with the name "(Select)" and the Id "Unknown". Unlike the tube size list, its Id
        ''' is not empty.
        ''' </summary>
        Public Shared Function GetMaterialTypesList() As Generic.List(Of GenericObject)

            Dim result As New Generic.List(Of GenericObject)

            For Each mt As MaterialTypes In [Enum].GetValues(GetType(MaterialTypes))

                Dim ok As Boolean = True
                If ok Then

                    Dim catalogOptionItem = GetMaterialTypeCatalogOption(mt)

                    result.Add(New GenericObject With {
                                    .Id = mt.ToString,
                                    .Name = catalogOptionItem.Name,
                                    .Description = catalogOptionItem.Description
                    })

                End If

            Next

            Return result

        End Function

        ''' <summary>
        ''' The single source of symbol and name for each material. Symbols are A, M and H for the
        ''' three named materials. Unknown, or any value outside the enum, keeps the default symbol
        ''' "X". Description is always empty here.
        ''' </summary>
        Public Shared Function GetMaterialTypeCatalogOption(materialType As MaterialTypes) As CatalogOptionItem

            Dim symbol = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty

            Select Case materialType
                Case MaterialTypes.Unknown
                    name = "(Select)"
                Case MaterialTypes.Alumina
                    symbol = "A"
                    name = "Alumina"
                Case MaterialTypes.Mullite
                    symbol = "M"
                    name = "Mullite"
                Case MaterialTypes.Hexoloy_SE_SiliconCarbine
                    symbol = "H"
                    name = "Hexoloy SE Silicon Carbine"
            End Select

            Return New CatalogOptionItem With {.Code = materialType.ToString,
                                               .CatalogSymbol = symbol,
                                               .Name = name,
                                               .Description = description
                                               }

        End Function

        ''' <summary>
        ''' Builds the material catalog option. The symbol comes from the single-material lookup,
        ''' and the cap-and-chain flag prefixes "W": Alumina with cap and chain gives "WA".
        ''' </summary>
        Public Shared Function GetMaterialTypeCatalogOption(optionId As String,
                                                            cpt As CeramicProtectionTubeProperties,
                                                            includeCapAndChain As Boolean) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)
            Dim details As New List(Of String)

            Dim materialTypeCode = GetMaterialTypeCatalogOption(cpt.MaterialType).CatalogSymbol
            ' The prefix is added before the "X" test below, so "WX" still counts as a free-text
            ' material.
            If includeCapAndChain Then materialTypeCode = "W" & materialTypeCode

            Dim catalogItem As New CatalogOptionItem("Material", String.Empty, materialTypeCode)
            ' Contains rather than equality, so both "X" and "WX" append the free-text material,
            ' e.g. "Mat.=" followed by MaterialType_Other.
            If materialTypeCode.Contains("X") Then catalogItem.Description = "Mat.=" & cpt.MaterialType_Other
            catalogOption.Items.Add(catalogItem)

            Return catalogOption

        End Function

#End Region

#Region "TubeSize Property"
        ''' <summary>
        ''' Starts at TubeSizes.Unknown (0), for which every dimension lookup returns 0.
        ''' </summary>
        Private _tubeSize As TubeSizes

        Public Property TubeSize() As TubeSizes
            Get
                Return _tubeSize
            End Get
            Set(ByVal value As TubeSizes)
                _tubeSize = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the tube inside diameter in inches from a table keyed by material, then size.
        ''' Alumina and Mullite share one table. A zero result means no tube exists for that pair:
        ''' Hexoloy with _76, any Unknown size, and the Unknown material. Callers treat 0 as "not
        ''' offered".
        ''' </summary>
        Public Shared Function GetTubeID(tubeSize As TubeSizes, materialType As MaterialTypes) As Double

            Select Case materialType

                Case MaterialTypes.Alumina, MaterialTypes.Mullite

                    Select Case tubeSize
                        Case TubeSizes._10
                            Return 1.0
                        Case TubeSizes._12
                            Return 0.5
                        Case TubeSizes._14
                            Return 0.25
                        Case TubeSizes._34
                            Return 0.75
                        Case TubeSizes._38
                            Return 0.375
                        Case TubeSizes._76
                            Return 0.4375
                    End Select

                Case MaterialTypes.Hexoloy_SE_SiliconCarbine

                    Select Case tubeSize
                        Case TubeSizes._10
                            Return 1.0
                        Case TubeSizes._12
                            Return 0.5
                        Case TubeSizes._14
                            Return 0.25
                        Case TubeSizes._34
                            Return 0.75
                        Case TubeSizes._38
                            Return 0.375
                        Case TubeSizes._76
                            Return 0.0
                    End Select

            End Select

            ' Reached for Unknown material or size, or for any value not listed above.
            Return 0.0

        End Function

        ''' <summary>
        ''' Same layout as GetTubeID but for the outside diameter. For Hexoloy it is larger at some
        ''' sizes (e.g. _10 gives 1.5 against 1.25 for Alumina), while the ID stays the same.
        ''' GetCollarOD follows the same pattern.
        ''' </summary>
        Public Shared Function GetTubeOD(tubeSize As TubeSizes, materialType As MaterialTypes) As Double

            Select Case materialType

                Case MaterialTypes.Alumina, MaterialTypes.Mullite

                    Select Case tubeSize
                        Case TubeSizes._10
                            Return 1.25
                        Case TubeSizes._12
                            Return 0.75
                        Case TubeSizes._14
                            Return 0.375
                        Case TubeSizes._34
                            Return 1.0
                        Case TubeSizes._38
                            Return 0.5
                        Case TubeSizes._76
                            Return 0.6875
                    End Select

                Case MaterialTypes.Hexoloy_SE_SiliconCarbine

                    Select Case tubeSize
                        Case TubeSizes._10
                            Return 1.5
                        Case TubeSizes._12
                            Return 0.75
                        Case TubeSizes._14
                            Return 0.375
                        Case TubeSizes._34
                            Return 1.25
                        Case TubeSizes._38
                            Return 0.625
                        Case TubeSizes._76
                            Return 0.0
                    End Select

            End Select

            Return 0.0

        End Function

        ''' <summary>
        ''' Formats "ID x OD" only when both diameters are positive. For Alumina _12 this is 0.5 and
        ''' 0.75 formatted by EngineeringUtil, with " ID" and " OD" suffixes when withLabels is set.
        ''' Any pair with a zero dimension returns an empty string, which GetTubeSizeList and
        ''' Description depend on.
        ''' </summary>
        Public Shared Function GetTubeSizeString(tubeSize As TubeSizes, materialType As MaterialTypes, withLabels As Boolean) As String

            Dim id = GetTubeID(tubeSize, materialType)
            Dim od = GetTubeOD(tubeSize, materialType)

            ' And evaluates both sides; both values are already computed, so this only combines
            ' them.
            If id > 0 And od > 0 Then

                Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, id) &
                        If(withLabels, " ID", String.Empty) &
                        " x " &
                        EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, od) &
                        If(withLabels, " OD", String.Empty)

            Else

                Return String.Empty

            End If

        End Function

        ''' <summary>
        ''' The list depends on the material. Hexoloy drops _76 because its dimensions are 0, and
        ''' the Unknown material leaves only the "(Select)" entry.
        ''' </summary>
        Public Shared Function GetTubeSizeList(materialType As MaterialTypes) As Generic.List(Of GenericObject)

            Dim result As New Generic.List(Of GenericObject)

            For Each ts As TubeSizes In [Enum].GetValues(GetType(TubeSizes))

                Select Case ts
                    ' Case 0 matches TubeSizes.Unknown. Its empty Id stands for "nothing chosen",
                    ' unlike the material list, which uses "Unknown".
                    Case 0
                        result.Add(New GenericObject With {
                                   .Id = String.Empty,
                                   .Name = "(Select)"
                                   })
                    Case Else
                        ' Labels are omitted here so the list shows just "ID x OD" numbers;
                        ' emptiness is the filter for unsupported pairs.
                        Dim sizeString = GetTubeSizeString(ts, materialType, False)
                        If Not String.IsNullOrEmpty(sizeString) Then
                            result.Add(New GenericObject With {
                                       .Id = ts.ToString,
                                       .Name = sizeString
                                       })
                        End If
                End Select

            Next

            Return result

        End Function

        ''' <summary>
        ''' Unknown maps to "X"; every other size passes its enum name and "_" to
        ''' TextUtil.RightFrom, so the symbol follows the enum member name and renaming a member
        ''' changes the catalog code.
        ''' </summary>
        Public Shared Function GetTubeSizeCatalogSymbol(tubeSize As TubeSizes) As String
            Select Case tubeSize
                Case 0
                    Return "X"
                Case Else
                    Return Shenker.Library.Utilities.TextUtil.RightFrom(tubeSize.ToString, "_")
            End Select
        End Function

        ''' <summary>
        ''' Wraps the single size symbol in a CatalogOption under the item name "TubeSize". Unlike
        ''' the material and device options, it adds no free-text description.
        ''' </summary>
        Public Shared Function GetTubeSizeCatalogOption(optionId As String,
                                                        cpt As CeramicProtectionTubeProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)
            Dim catalogItem As New CatalogOptionItem("TubeSize", GetTubeSizeCatalogSymbol(cpt.TubeSize))
            catalogOption.Items.Add(catalogItem)

            Return catalogOption

        End Function

#End Region

#Region "AttachingDevice Property"
        ''' <summary>
        ''' Starts at AttachingDevices.None (0) for a new object, while FillFromObjectGraph falls
        ''' back to HexBushing when the key is missing.
        ''' </summary>
        Private _attachingDevice As AttachingDevices

        Public Property AttachingDevice() As AttachingDevices
            Get
                Return _attachingDevice
            End Get
            Set(ByVal value As AttachingDevices)
                _attachingDevice = value
            End Set
        End Property

        ''' <summary>
        ''' Only reaches the catalog description when the device lookup yields the symbol "X".
        ''' </summary>
        Private _attachingDeviceOther As String

        Public Property AttachingDevice_Other() As String
            Get
                Return _attachingDeviceOther
            End Get
            Set(ByVal value As String)
                _attachingDeviceOther = value
            End Set
        End Property

        ''' <summary>
        ''' Declared as String, so the Boolean from the shared function comes back as "True" or
        ''' "False" text.
        ''' </summary>
        Public ReadOnly Property AttachingDeviceHasFitting() As String
            Get
                Return GetAttachingDeviceHasFitting(_attachingDevice)
            End Get
        End Property

        ''' <summary>
        ''' Only HexBushing and Sleeve_CarbonSteel count as having a fitting. These are also the
        ''' only devices with nonzero connection sizes below.
        ''' </summary>
        Public Shared Function GetAttachingDeviceHasFitting(attachingDevice As AttachingDevices) As Boolean

            Select Case attachingDevice
                Case AttachingDevices.HexBushing, AttachingDevices.Sleeve_CarbonSteel
                    Return True

            End Select

            Return False

        End Function

        ''' <summary>
        ''' Builds the device dropdown for a given material and size. Devices are filtered first,
        ''' then each kept device is named from its catalog lookup, a collar gets its OD added, and
        ''' the usual device for that size is marked "(Std)".
        ''' </summary>
        Public Shared Function GetAttachingDevicesList(materialType As MaterialTypes,
                                                       tubeSize As TubeSizes,
                                                       withMatchingSensor As Boolean) As Generic.List(Of GenericObject)

            Dim result As New Generic.List(Of GenericObject)

            For Each ad As AttachingDevices In [Enum].GetValues(GetType(AttachingDevices))

                Dim include = True

                'Initial condition checks
                If withMatchingSensor And (ad = AttachingDevices.Collar Or
                                           ad = AttachingDevices.None_OpenBothEnds Or
                                           ad = AttachingDevices.None) Then
                    ' With a matching sensor, only the devices that have a fitting remain:
                    ' HexBushing and Sleeve_CarbonSteel.
                    include = False

                Else

                    'Material Type condition checks
                    If materialType = MaterialTypes.Hexoloy_SE_SiliconCarbine Then
                        ' A Hexoloy collar at _76 is excluded because GetCollarOD has no dimension
                        ' for it (0).
                        If ad = AttachingDevices.Collar Then
                            If tubeSize = TubeSizes._76 Then
                                include = False
                            End If
                        End If
                    End If

                End If

                If include Then

                    ' A temporary instance carries the three inputs so the instance-based lookups
                    ' (catalog name, collar OD) can be reused for each candidate device.
                    Dim cpt As New CeramicProtectionTubeProperties With {.MaterialType = materialType, .AttachingDevice = ad, .TubeSize = tubeSize}
                    Dim catalogOption = GetAttachingDeviceCatalogOption(cpt)
                    Dim isStandard = False
                    ' The standard device depends only on tube size. Smaller sizes default to the
                    ' hex bushing, while _34 and _10 default to the carbon steel sleeve. Unknown
                    ' size marks nothing standard.
                    Select Case tubeSize
                        Case TubeSizes._14, TubeSizes._38, TubeSizes._76, TubeSizes._12
                            If ad = AttachingDevices.HexBushing Then isStandard = True
                        Case TubeSizes._34, TubeSizes._10
                            If ad = AttachingDevices.Sleeve_CarbonSteel Then isStandard = True
                    End Select

                    If ad = AttachingDevices.Collar Then
                        ' For example, an Alumina collar at _12 is named "Collar (OD " plus the
                        ' 1.125 formatted by EngineeringUtil plus ")". The suffix is added before
                        ' "(Std)", which a collar never receives.
                        catalogOption.Name &= " (OD " & GetCollarODString(cpt) & ")"
                    End If
                    Dim name = catalogOption.Name & If(isStandard, " (Std)", String.Empty)

                    result.Add(New GenericObject With {
                                    .Id = ad.ToString,
                                    .Name = name,
                                    .Description = catalogOption.Description
                    })

                End If

            Next

            Return result

        End Function

        ''' <summary>
        ''' Maps the device to a symbol, a name and an optional description. All five declared
        ''' devices have an entry, so "X" with an empty name only arises for a value outside the
        ''' enum. The Code is the enum name, used elsewhere as the list Id.
        ''' </summary>
        Public Shared Function GetAttachingDeviceCatalogOption(cpt As CeramicProtectionTubeProperties) As CatalogOptionItem

            Dim symbol = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty

            Select Case cpt.AttachingDevice

                Case AttachingDevices.Collar
                    symbol = "C"
                    name = "Collar"

                Case AttachingDevices.HexBushing
                    symbol = "B"
                    name = "Hex Bushing"
                    description = "Standard Hex bushings are 1/2"" NPT head connection, and 3/4"" NPT process connection."

                Case AttachingDevices.None
                    symbol = "O"
                    name = "No Fitting"

                Case AttachingDevices.None_OpenBothEnds
                    symbol = "P"
                    name = "Open Both Ends, No Fitting"

                Case AttachingDevices.Sleeve_CarbonSteel
                    symbol = "S"
                    name = "Carbon Steel Sleeve"
                    description = "Carbon steel sleeve for tube NPT will equal tube OD (Example: 1"" OD will use 1"" NPT threads)."

            End Select

            Return New CatalogOptionItem With {.Code = cpt.AttachingDevice.ToString,
                                               .CatalogSymbol = symbol,
                                               .Name = name,
                                               .Description = description
                                               }

        End Function

        ''' <summary>
        ''' Wraps the device symbol in a CatalogOption named "AttachingDevice". The free-text device
        ''' name is appended only when the symbol is "X".
        ''' </summary>
        Public Shared Function GetAttachingDeviceCatalogOption(optionId As String,
                                                               cpt As CeramicProtectionTubeProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)
            Dim attachingDeviceCode = GetAttachingDeviceCatalogOption(cpt).CatalogSymbol
            Dim catalogItem As New CatalogOptionItem("AttachingDevice", attachingDeviceCode)
            If attachingDeviceCode = "X" Then catalogItem.Description = "Attaching Dev.=" & cpt.AttachingDevice_Other
            catalogOption.Items.Add(catalogItem)

            Return catalogOption

        End Function

#End Region

#Region "Collar Support Methods"

        ''' <summary>
        ''' Collar outside diameter in inches, laid out like the tube tables. A zero result (Hexoloy
        ''' _76, Unknown size or material) is the case GetAttachingDevicesList excludes for Hexoloy.
        ''' </summary>
        Public Shared Function GetCollarOD(tubeSize As TubeSizes, materialType As MaterialTypes) As Double

            Select Case materialType

                Case MaterialTypes.Alumina, MaterialTypes.Mullite

                    Select Case tubeSize
                        Case TubeSizes._10
                            Return 1.75
                        Case TubeSizes._12
                            Return 1.125
                        Case TubeSizes._14
                            Return 0.625
                        Case TubeSizes._34
                            Return 1.375
                        Case TubeSizes._38
                            Return 0.75
                        Case TubeSizes._76
                            Return 1.0
                    End Select

                Case MaterialTypes.Hexoloy_SE_SiliconCarbine

                    Select Case tubeSize
                        Case TubeSizes._10
                            Return 2.0
                        Case TubeSizes._12
                            Return 1.125
                        Case TubeSizes._14
                            Return 0.625
                        Case TubeSizes._34
                            Return 1.75
                        Case TubeSizes._38
                            Return 1.0
                        Case TubeSizes._76
                            Return 0.0
                    End Select

            End Select

            Return 0.0

        End Function

        ''' <summary>
        ''' Formats the collar OD for the instance's size and material in English units. A zero OD
        ''' is still formatted rather than skipped.
        ''' </summary>
        Public Shared Function GetCollarODString(cpt As CeramicProtectionTubeProperties) As String

            Dim od = GetCollarOD(cpt.TubeSize, cpt.MaterialType)
            Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, od)

        End Function

#End Region

#Region "SensorConnection and ProcessConnection Support Methods"

        ''' <summary>
        ''' The sensor-side thread size depends only on the device. A hex bushing is fixed at 0.5, a
        ''' sleeve uses the same size as its process thread, and any device without a fitting
        ''' returns 0.
        ''' </summary>
        Public Shared Function GetSensorConnectionSize(cpt As CeramicProtectionTubeProperties) As Double

            Select Case cpt.AttachingDevice

                Case AttachingDevices.HexBushing
                    Return 0.5

                Case AttachingDevices.Sleeve_CarbonSteel
                    Return GetProcessConnectionSize(cpt)

            End Select

            Return 0.0

        End Function

        ''' <summary>
        ''' Process-side thread size from device and tube size. Hex bushing: _10 gives 1.25, _34
        ''' gives 1.0, and all others, including Unknown, give 0.75. Sleeve: _76 and _12 give 0.75,
        ''' _34 gives 1.0, _10 gives 1.25, and the rest give 0.5. Devices without a fitting return
        ''' 0.
        ''' </summary>
        Public Shared Function GetProcessConnectionSize(cpt As CeramicProtectionTubeProperties) As Double

            Select Case cpt.AttachingDevice

                Case AttachingDevices.HexBushing
                    Select Case cpt.TubeSize
                        Case TubeSizes._10
                            Return 1.25
                        Case TubeSizes._34
                            Return 1.0
                        Case Else
                            Return 0.75
                    End Select

                Case AttachingDevices.Sleeve_CarbonSteel
                    Select Case cpt.TubeSize
                        Case TubeSizes._76, TubeSizes._12
                            Return 0.75
                        Case TubeSizes._34
                            Return 1.0
                        Case TubeSizes._10
                            Return 1.25
                        Case Else
                            Return 0.5
                    End Select

            End Select

            Return 0.0

        End Function

        ''' <summary>
        ''' Appends " NPT" to the formatted size even when the size is 0, so callers wanting to hide
        ''' fitting-less devices must check GetAttachingDeviceHasFitting themselves.
        ''' </summary>
        Public Shared Function GetSensorConnectionSizeString(cpt As CeramicProtectionTubeProperties) As String
            Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, GetSensorConnectionSize(cpt)) & " NPT"
        End Function

        Public Shared Function GetProcessConnectionSizeString(cpt As CeramicProtectionTubeProperties) As String
            Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, GetProcessConnectionSize(cpt)) & " NPT"
        End Function

#End Region

#Region "IncludeCapAndChain Property"
        ''' <summary>
        ''' Affects only the material catalog symbol ("W" prefix) and the description text.
        ''' </summary>
        Private _includeCapAndChain As Boolean

        Public Property IncludeCapAndChain() As Boolean
            Get
                Return _includeCapAndChain
            End Get
            Set(ByVal value As Boolean)
                _includeCapAndChain = value
            End Set
        End Property
#End Region

#Region "Length Property"
        ''' <summary>
        ''' Length in inches as compared with the standard lengths; the default is 0.
        ''' </summary>
        Private _length As Double

        Public Property Length() As Double
            Get
                Return _length
            End Get
            Set(ByVal value As Double)
                _length = value
            End Set
        End Property

        ''' <summary>
        ''' The Ids hold the inch values 6 through 36 whatever the unit standard is. The unit
        ''' standard only changes the displayed Name, so a selected Id can be fed back to Length
        ''' directly. 12 and 24 are flagged "(Std)".
        ''' </summary>
        Public Shared Function GetStandardLengthsList(unitStandard As EngineeringUtil.UnitStandards) As Generic.List(Of GenericObject)
            Dim result As New Generic.List(Of GenericObject)

            'Standard lengths: 6 in., 12 in., 18 in., 24 in., 30 in. and 36 in.
            Dim stdLengths As New List(Of Double)
            stdLengths.Add(6.0)
            stdLengths.Add(12.0)
            stdLengths.Add(18.0)
            stdLengths.Add(24.0)
            stdLengths.Add(30.0)
            stdLengths.Add(36.0)

            For Each stdLength In stdLengths
                Dim stdText As String = String.Empty
                Select Case stdLength
                    Case 12.0, 24.0
                        stdText = " (Std)"
                End Select
                result.Add(New GenericObject With {.Id = stdLength, .Name = EngineeringUtil.GetDimensionString_Precise(unitStandard, stdLength) & stdText})
            Next

            Return result
        End Function

        ''' <summary>
        ''' Rounds the length with RoundedInchesValue_Precise, then maps each standard length to a
        ''' letter (36 maps to "G"). Any other length becomes "L" plus the rounded number, e.g. 20
        ''' gives "L20". Rounding first lets values very close to a standard still match it.
        ''' </summary>
        Public Shared Function GetLengthCatalogSymbol(cpt As CeramicProtectionTubeProperties, ByRef details As Generic.List(Of String)) As String

            Dim roundedLength As Double = RoundedInchesValue_Precise(cpt.Length)

            Select Case roundedLength

                Case 6.0
                    Return "A"
                Case 12.0
                    Return "B"
                Case 18.0
                    Return "C"
                Case 24.0
                    Return "D"
                Case 30.0
                    Return "E"
                Case 36.0
                    Return "G"
            End Select

            Return "L" & roundedLength

        End Function

        ''' <summary>
        ''' Wraps the length code in a CatalogOption named "Length". The second constructor argument
        ''' is "L", passed alongside the computed code.
        ''' </summary>
        Public Shared Function GetLengthCatalogOption(optionId As String,
                                                      cpt As CeramicProtectionTubeProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)
            Dim details As New Generic.List(Of String)

            Dim lengthCode = GetLengthCatalogSymbol(cpt, details)

            Dim catalogItem As New CatalogOptionItem("Length", "L", lengthCode)
            If lengthCode = "X" Then catalogItem.Description = EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, cpt.Length)
            catalogOption.Items.Add(catalogItem)

            Return catalogOption

        End Function

        ''' <summary>
        ''' Rebuilds the standard list on each call and compares the length exactly with each parsed
        ''' Id, without the rounding used for catalog symbols. So 12.0 is standard but 12.001 is
        ''' not.
        ''' </summary>
        Public Shared Function LengthIsStandard(length As Double) As Boolean

            For Each stdLength In GetStandardLengthsList(EngineeringUtil.UnitStandards.English)

                If length = TextUtil.ParseDbl(stdLength.Id) Then
                    Return True
                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' As the Default property, it is read as cpt(sensor). The sensor argument is not used. The
        ''' result is the tube length less 1.5, floored at 0, so 24 gives 22.5 and 1.0 gives 0.
        ''' </summary>
        Default Public ReadOnly Property MatchingSensorLength(matchingSensor As Sensors.Sensor) As Double
            Get
                Dim msl As Double = Length - 1.5
                If msl > 0 Then
                    Return msl
                Else
                    Return 0.0
                End If
            End Get
        End Property

        ''' <summary>
        ''' The largest sensor diameter is the tube ID less 0.03 of clearance; Alumina _12 gives 0.5
        ''' - 0.03 = 0.47. When standard sizes are preferred and a sensor type is given, the first
        ''' standard diameter that parses and is at most that limit is returned. Otherwise the raw
        ''' limit is returned, which is -0.03 for a pair with no ID.
        ''' </summary>
        Public ReadOnly Property MatchingSensorDiameter(sensorType As Sensors.ISensor.SensorTypes, preferStandard As Boolean) As Double
            Get
                Dim maxProtectionTubeDia = GetTubeID(Me.TubeSize, Me.MaterialType)
                Dim maxDia As Double = maxProtectionTubeDia - 0.03
                If maxDia > 0 And preferStandard Then

                    Select Case sensorType

                        ' Case Is <> 0 skips the standard lookup when the sensor type is the zero
                        ' value.
                        Case Is <> 0

                            For Each s In Sensors.StandardSensor.GetStandardDiametersList(sensorType,
                                                                                          EngineeringUtil.UnitStandards.Metric,
                                                                                          0,
                                                                                          maxDia,
                                                                                          Nothing,
                                                                                          False)

                                ' Entries whose Id does not parse come back as NaN and are skipped
                                ' rather than compared.
                                Dim sd = TextUtil.ParseDbl(s.Id, Double.NaN)
                                If Not Double.IsNaN(sd) Then
                                    If sd <= maxDia Then Return sd
                                End If

                            Next

                    End Select

                End If
                Return maxDia
            End Get
        End Property

#End Region

#Region "CatalogOptions"

        ''' <summary>
        ''' Gathers the four catalog options in a fixed order with Ids "2" to "5": material (with
        ''' the cap-and-chain prefix), attaching device, tube size, then length. Each builder reads
        ''' only this instance, so the order affects only the output sequence.
        ''' </summary>
        Public Function GetCatalogOptions() As Generic.List(Of CatalogOption)

            Dim cpt As CeramicProtectionTubeProperties = Me
            Dim result As New Generic.List(Of CatalogOption)

            Dim coCasing As CatalogOption = GetMaterialTypeCatalogOption("2", cpt, cpt.IncludeCapAndChain)
            result.Add(coCasing)

            Dim coAttachingDevice = GetAttachingDeviceCatalogOption("3", cpt)
            result.Add(coAttachingDevice)

            Dim coTubeSize = GetTubeSizeCatalogOption("4", cpt)
            result.Add(coTubeSize)

            Dim coLength = GetLengthCatalogOption("5", cpt)
            result.Add(coLength)

            Return result

        End Function

#End Region

#Region "Description Property"

        ''' <summary>
        ''' Shadows the base Description and joins four parts with "; ". Only the length uses the
        ''' display settings' units; the tube size is always formatted in English units. An
        ''' unsupported size/material pair shows "N/A".
        ''' </summary>
        Public Shadows ReadOnly Property Description(displaySettings As DisplaySettings) As String
            Get

                Dim elements As New List(Of String)

                elements.Add("Ceramic Protection Tube" &
                             If(IncludeCapAndChain, " w/Cap & Chain", String.Empty))

                ' For the Unknown material, the free text is shown in the brackets instead of a
                ' catalog name.
                elements.Add("Material[" & GetMaterialTypeString(_materialType, _materialTypeOther) & "]")

                Dim tubeString = GetTubeSizeString(_tubeSize, _materialType, True)
                elements.Add("Tube size[" & If(Not String.IsNullOrEmpty(tubeString), tubeString, "N/A") & "; length (L): " & EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, _length) & "]")

                ' Uses the device lookup's Name, which is empty for a value outside the enum; the
                ' free-text device is not shown here.
                elements.Add("Attaching Device[" & GetAttachingDeviceCatalogOption(Me).Name & "]")

                Dim descriptionText = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(elements, "; ")

                Return descriptionText

            End Get

        End Property

#End Region

        ' "Constructors..."
        Public Sub New()
            ' The parameterless and id-only constructors chain down to the base constructor with
            ' id 0 and an empty name.
            MyClass.New(0)
        End Sub

        Public Sub New(ByVal id As Int32)
            MyClass.New(id, String.Empty)
        End Sub

        Public Sub New(ByVal id As Int32,
                       ByVal name As String)
            MyBase.New(id, name)
        End Sub

        <Xml.Serialization.XmlIgnore()> Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
            Get
                ' The unprefixed graph is the prefixed one with an empty prefix, so there is only
                ' one place that writes keys.
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                ' Base properties are written first, and this class then adds its own keys under
                ' the same prefix, so nested objects can share one JObject.
                Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)
                ' Enums are stored by name, so FillFromObjectGraph can read them back through
                ' ParseEnum even if the numeric values change.
                jObj.Item(keyPrefix & "MaterialType") = Me.MaterialType.ToString
                ' The free-text material is written only for Unknown, mirroring the read side,
                ' which also reads it only for Unknown.
                If MaterialType = MaterialTypes.Unknown Then jObj.Item(keyPrefix & "OtherMaterialType") = Me.MaterialType_Other
                jObj.Item(keyPrefix & "TubeSize") = Me.TubeSize.ToString
                jObj.Item(keyPrefix & "AttachingDevice") = Me.AttachingDevice.ToString
                jObj.Item(keyPrefix & "Length") = Me.Length

                Return jObj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Reads the keys written by ObjectGraph, using the same prefix. MaterialType must be
        ''' assigned before the Unknown check that follows, which decides whether to read the
        ''' free-text material.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' A missing or unparseable material falls back to Unknown, which then also picks up
            ' OtherMaterialType if present.
            Me.MaterialType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(MaterialTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaterialType"), MaterialTypes.Unknown)
            If MaterialType = MaterialTypes.Unknown Then Me.MaterialType_Other = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OtherMaterialType")
            ' A missing tube size becomes Unknown, for which every dimension lookup returns 0 and
            ' the catalog symbol is "X".
            Me.TubeSize = Shenker.Library.Utilities.Helper.ParseEnum(GetType(TubeSizes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TubeSize"), TubeSizes.Unknown)
            Me.AttachingDevice = Shenker.Library.Utilities.Helper.ParseEnum(GetType(AttachingDevices), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AttachingDevice"), AttachingDevices.HexBushing) 'Defaulting for older saves before this property introduced
            ' A missing Length key is read with the default 0 and parsed as a Double.
            Me.Length = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Length", 0))

        End Sub

#Region "Enums..."

        ''' <summary>
        ''' Unknown = 0 doubles as the "other" material described by MaterialType_Other. The spaced
        ''' values leave gaps between members.
        ''' </summary>
        Public Enum MaterialTypes
            Unknown = 0
            Alumina = 100
            Mullite = 200
            Hexoloy_SE_SiliconCarbine = 300
        End Enum

        ''' <summary>
        ''' Enum.GetValues returns these in value order, which sets the order of the size dropdown:
        ''' Unknown, _14, _38, _76, _12, _34, _10. Member names after the underscore become catalog
        ''' symbols.
        ''' </summary>
        Public Enum TubeSizes
            Unknown = 0
            _14 = 1
            _38 = 2
            _76 = 3
            _12 = 4
            _34 = 5
            _10 = 6
        End Enum

        ''' <summary>
        ''' None = 0 is the default for a new object. Only HexBushing and Sleeve_CarbonSteel have
        ''' fittings and connection sizes.
        ''' </summary>
        Public Enum AttachingDevices
            None = 0
            None_OpenBothEnds = 1
            Collar = 100
            HexBushing = 200
            Sleeve_CarbonSteel = 300
        End Enum

#End Region

    End Class

End Namespace
