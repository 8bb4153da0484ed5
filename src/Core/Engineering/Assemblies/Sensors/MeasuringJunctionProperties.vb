' Holds a sensor's measuring-junction choice (the junction type plus free text for some types) and
' turns it into catalog data: selectable option lists, catalog symbols, display names and
' descriptions. The instance keeps the sensor type and sanitary flag because the shared helpers
' need both, along with the junction type, to decide which types are offered and how each is named
' and coded. Nearly every shared method goes through GetTypeCatalogOption, the one table that maps
' a junction type to its symbol, name and sort index. ObjectGraph and FillFromObjectGraph carry
' the type and description to and from a JSON object.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors

    <Serializable()>
    Public Class MeasuringJunctionProperties
        Inherits EngineeringObject

#Region " Properties "

        ''' <summary>
        ''' Together with IsSanitary, this changes which junction types GetTypesList offers and how
        ''' GetTypeCatalogOption names and codes them; for example, an unsanitary RTD codes
        ''' Ungrounded as "N" instead of "U".
        ''' </summary>
        Public Property SensorType As ISensor.SensorTypes

        Public Property IsSanitary As Boolean

        ''' <summary>
        ''' Values are grouped by hundreds (Grounded 1xx, Ungrounded 2xx, Exposed 3xx), but the
        ''' Is... helpers classify by the member name's text, so renaming a member changes its
        ''' classification and breaks JSON that stores the name. Unknown must stay 0, because
        ''' several methods treat a zero value as no selection.
        ''' </summary>
        Public Enum MeasuringJunctionTypes

            Unknown = 0

            Grounded = 100
            Grounded_PointedTip = 110
            Grounded_Weldpad = 120
            Grounded_Weldpad_Removable = 121
            Grounded_RemovableFootOnly = 130
            Grounded_ReducedTip = 140
            Grounded_GasAir = 150
            Grounded_EnlargedTip = 160

            Ungrounded = 200
            Ungrounded_PointedTip = 210
            Ungrounded_Weldpad = 220
            Ungrounded_Weldpad_Removable = 221
            Ungrounded_RemovableFootOnly = 230
            Ungrounded_ReducedTip = 240
            Ungrounded_GasAir = 250
            Ungrounded_EnlargedTip = 260

            Exposed = 300
            Exposed_GasAir = 350

            Isolated = 400

            Other = 1000000

        End Enum

        Public Property MeasuringJunctionType As MeasuringJunctionTypes

        ''' <summary>
        ''' Each Is... property below passes the current type to the matching shared helper, so the
        ''' instance checks and the shared checks always give the same answer.
        ''' </summary>
        Public ReadOnly Property IsGroundedType As Boolean
            Get
                Return GetIsGroundedType(_measuringJunctionType)
            End Get
        End Property

        Public ReadOnly Property IsUngroundedType As Boolean
            Get
                Return GetIsUngroundedType(_measuringJunctionType)
            End Get
        End Property

        Public ReadOnly Property IsReducedTipType As Boolean
            Get
                Return GetIsReducedTipType(_measuringJunctionType)
            End Get
        End Property

        Public ReadOnly Property IsEnlargedTipType As Boolean
            Get
                Return GetIsEnlargedTipType(_measuringJunctionType)
            End Get
        End Property

        Public ReadOnly Property IsWeldPadType As Boolean
            Get
                Return GetIsWeldPadType(_measuringJunctionType)
            End Get
        End Property

        Public ReadOnly Property IsGasAirType As Boolean
            Get
                Return GetIsGasAirType(_measuringJunctionType)
            End Get
        End Property

#End Region

#Region " Shared Method Helpers "

        ''' <summary>
        ''' Prefix test on the member name: true for Grounded and each Grounded_ variant. Ungrounded
        ''' names start with "U", so they never match, and Unknown, Exposed, Isolated and Other give
        ''' false.
        ''' </summary>
        Public Shared Function GetIsGroundedType(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Return measuringJunctionType.ToString.StartsWith("Grounded")
        End Function

        Public Shared Function GetIsUngroundedType(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Return measuringJunctionType.ToString.StartsWith("Ungrounded")
        End Function

        ''' <summary>
        ''' This helper and the three below test for a substring of the member name, so both
        ''' Grounded_ and Ungrounded_ variants match; for example, Ungrounded_ReducedTip counts as
        ''' reduced-tip, while Exposed_GasAir counts only as gas/air.
        ''' </summary>
        Public Shared Function GetIsReducedTipType(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Return measuringJunctionType.ToString.Contains("ReducedTip")
        End Function

        Public Shared Function GetIsEnlargedTipType(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Return measuringJunctionType.ToString.Contains("EnlargedTip")
        End Function

        Public Shared Function GetIsWeldPadType(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Return measuringJunctionType.ToString.Contains("Weldpad")
        End Function

        Public Shared Function GetIsGasAirType(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Return measuringJunctionType.ToString.Contains("GasAir")
        End Function

        ''' <summary>
        ''' Only the three plain types Grounded, Ungrounded and Other return true; every tip, weld
        ''' pad, foot, gas/air, exposed and isolated variant returns false.
        ''' </summary>
        Public Shared Function GetTypeEnabledForMatchingSensor(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Dim isEnabled As Boolean = False
            Select Case measuringJunctionType
                Case MeasuringJunctionTypes.Grounded, MeasuringJunctionTypes.Ungrounded, MeasuringJunctionTypes.Other
                    isEnabled = True
            End Select
            Return isEnabled
        End Function

        ''' <summary>
        ''' Starts enabled and restricts only thermocouple type C. For C, only Ungrounded and its
        ''' variants stay enabled, so Grounded, Exposed, Isolated and Other are refused. Any other
        ''' thermocouple type allows every junction type.
        ''' </summary>
        Public Shared Function GetTypeEnabledForThermocoupleType(measuringJunctionType As MeasuringJunctionTypes, thermocoupleType As ProbeTypes.TCType.Types) As Boolean
            Dim isEnabled As Boolean = True
            If thermocoupleType = ProbeTypes.TCType.Types.C Then
                If Not GetIsUngroundedType(measuringJunctionType) Then isEnabled = False
            End If
            Return isEnabled
        End Function

        ''' <summary>
        ''' The two enlarged-tip variants and Other are flagged as needing free text in
        ''' MeasuringJunctionDescription; every other type returns false.
        ''' </summary>
        Public Shared Function GetTypeRequiresDescription(measuringJunctionType As MeasuringJunctionTypes) As Boolean
            Dim isEnabled As Boolean = False
            Select Case measuringJunctionType
                Case MeasuringJunctionTypes.Grounded_EnlargedTip, MeasuringJunctionTypes.Ungrounded_EnlargedTip, MeasuringJunctionTypes.Other
                    isEnabled = True
            End Select
            Return isEnabled
        End Function

#End Region

        ''' <summary>
        ''' Free text that GetDescription shows for Other; GetCatalogOption and the JSON graph also
        ''' carry it whenever it is non-empty.
        ''' </summary>
        Public Property MeasuringJunctionDescription As String

#Region " Type Shared Methods "

        ''' <summary>
        ''' Builds the radio-button list for a sensor: it skips Unknown, filters by sanitary flag
        ''' and sensor type, and sorts by the SortIndex from GetTypeCatalogOption. Sanitary sensors
        ''' get only Grounded, Ungrounded and their two reduced-tip variants (4 entries). Unsanitary
        ''' RTDs get Exposed_GasAir plus the Ungrounded variants except Ungrounded_GasAir (8
        ''' entries). Any other unsanitary sensor type gets all 20 non-Unknown types.
        ''' </summary>
        Public Shared Function GetTypesList(sensorType As ISensor.SensorTypes, isSanitary As Boolean) As List(Of GenericObject)
            'includes only compatible measuring junction types
            Dim radioList As New List(Of GenericObject)
            For Each mjType As MeasuringJunctionTypes In System.Enum.GetValues(GetType(MeasuringJunctionTypes))
                ' The enum value is evaluated as a Boolean, so only Unknown (0) is skipped.
                If mjType Then
                    Dim addToList As Boolean = True
                    If isSanitary Then
                        addToList = False
                        Select Case mjType
                            Case MeasuringJunctionTypes.Grounded, MeasuringJunctionTypes.Grounded_ReducedTip, MeasuringJunctionTypes.Ungrounded, MeasuringJunctionTypes.Ungrounded_ReducedTip
                                addToList = True
                        End Select
                    Else
                        ' Only RTD is filtered here; thermocouples and any other sensor types keep
                        ' addToList True for every member.
                        Select Case sensorType
                            Case ISensor.SensorTypes.RTD
                                'the following Gas/Air types are not offered for RTDs:
                                'Exposed Gas/Air (SEE BELOW), Grounded Removable Foot Only Gas/Air, Ungrounded Gas/Air
                                'In February 2017, end-users are being allowed to order RTD with Exposed Gas/Air
                                If mjType = MeasuringJunctionTypes.Exposed_GasAir Then
                                    'allow
                                Else
                                    If mjType = MeasuringJunctionTypes.Grounded_RemovableFootOnly Then addToList = False
                                    If mjType = MeasuringJunctionTypes.Ungrounded_GasAir Then addToList = False
                                    ' This check on its own removes every type that is not
                                    ' ungrounded, including Grounded_RemovableFootOnly; the branch
                                    ' above exempts Exposed_GasAir from it.
                                    If GetIsUngroundedType(mjType) = False Then addToList = False
                                End If
                        End Select
                    End If
                    If addToList Then
                        Dim catalogOption As CatalogOptionItem = GetTypeCatalogOption(mjType, sensorType, isSanitary)
                        radioList.Add(New GenericObject With {.Id = mjType.ToString, .Name = catalogOption.Name, .Description = catalogOption.Description, .SortIndex = catalogOption.SortIndex})
                    End If
                End If
            Next
            ' Each type has its own SortIndex from 1 to 20, so the list follows catalog order
            ' rather than enum order; for example, Exposed (3) comes before Grounded_PointedTip
            ' (5).
            radioList.Sort(Function(x, y) x.SortIndex.CompareTo(y.SortIndex))
            Return radioList
        End Function

        ''' <summary>
        ''' The single lookup table from junction type to catalog symbol, display name and sort
        ''' index; Description is always left empty. Unknown, or any value not listed, falls through
        ''' with symbol "X", an empty name and sort 0. Several entries depend on sensor type: for
        ''' example, Ungrounded_ReducedTip gives "Y" and "Reduced Tip, Ungrounded" for a
        ''' thermocouple, but "Y2" and "Reduced Tip" for an unsanitary RTD.
        ''' </summary>
        Public Shared Function GetTypeCatalogOption(measuringJunctionType As MeasuringJunctionTypes, sensorType As ISensor.SensorTypes, isSanitary As Boolean) As CatalogOptionItem
            Dim cs As String = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty
            Dim sort As Integer = 0

            Select Case measuringJunctionType

                Case MeasuringJunctionTypes.Grounded
                    cs = "G"
                    name = "Grounded"
                    sort = 1

                Case MeasuringJunctionTypes.Ungrounded
                    ' An unsanitary RTD gets symbol "N" and the closed-tip wording, which has a
                    ' leading space. A sanitary RTD or any other sensor keeps "U" and
                    ' "Ungrounded".
                    cs = If(sensorType = ISensor.SensorTypes.RTD And isSanitary = False, "N", "U")
                    name = If(sensorType = ISensor.SensorTypes.RTD And isSanitary = False, " Normal, Closed Tip (Std)", "Ungrounded")
                    sort = 2

                Case MeasuringJunctionTypes.Exposed
                    cs = "E"
                    name = "Exposed (Isolated on Dual/Triple)"
                    sort = 3

                Case MeasuringJunctionTypes.Isolated
                    cs = "I"
                    name = "Isolated"
                    sort = 4

                Case MeasuringJunctionTypes.Grounded_PointedTip
                    cs = "J"
                    name = "Pointed Tip, Grounded, 45" + TextUtil.SYMBOL_DEGREES + TextUtil.SYMBOL_ANGLE
                    sort = 5

                ' Ungrounded variants spell out "Ungrounded" only for thermocouples; for example,
                ' Ungrounded_Weldpad is "Weld Pad, Ungrounded" for a thermocouple and just "Weld
                ' Pad" for an RTD.
                Case MeasuringJunctionTypes.Ungrounded_PointedTip
                    cs = "K"
                    name = "Pointed Tip, " + If(sensorType = ISensor.SensorTypes.Thermocouple, "Ungrounded, ", String.Empty) + "45" + TextUtil.SYMBOL_DEGREES + TextUtil.SYMBOL_ANGLE
                    sort = 6

                Case MeasuringJunctionTypes.Grounded_Weldpad
                    cs = "L"
                    name = "Weld Pad, Grounded"
                    sort = 7

                Case MeasuringJunctionTypes.Ungrounded_Weldpad
                    cs = "M"
                    name = "Weld Pad" + If(sensorType = ISensor.SensorTypes.Thermocouple, ", Ungrounded", String.Empty)
                    sort = 8

                Case MeasuringJunctionTypes.Grounded_Weldpad_Removable
                    cs = "N"
                    name = "Weld Pad, Removable, Grounded"
                    sort = 9

                Case MeasuringJunctionTypes.Ungrounded_Weldpad_Removable
                    cs = "O"
                    name = "Weld Pad, Removable" + If(sensorType = ISensor.SensorTypes.Thermocouple, ", Ungrounded", String.Empty)
                    sort = 10

                Case MeasuringJunctionTypes.Grounded_RemovableFootOnly
                    cs = "NF"
                    name = "Removable, Foot Only, Grounded"
                    sort = 11

                Case MeasuringJunctionTypes.Ungrounded_RemovableFootOnly
                    cs = "OF"
                    name = "Removable, Foot Only" + If(sensorType = ISensor.SensorTypes.Thermocouple, ", Ungrounded", String.Empty)
                    sort = 12

                Case MeasuringJunctionTypes.Grounded_ReducedTip
                    cs = "P"
                    name = "Reduced Tip, Grounded"
                    sort = 13

                Case MeasuringJunctionTypes.Ungrounded_ReducedTip
                    cs = "Y" + If(sensorType = ISensor.SensorTypes.RTD, "2", String.Empty)
                    name = "Reduced Tip" + If(sensorType = ISensor.SensorTypes.Thermocouple Or isSanitary = True, ", Ungrounded", String.Empty)
                    sort = 14

                Case MeasuringJunctionTypes.Exposed_GasAir
                    cs = "R" + If(sensorType = ISensor.SensorTypes.RTD, "2", String.Empty)
                    name = "Gas/Air, Exposed" + If(sensorType = ISensor.SensorTypes.Thermocouple, ", Ungrounded", String.Empty)
                    sort = 15

                Case MeasuringJunctionTypes.Grounded_GasAir
                    cs = "S"
                    name = "Gas/Air, Grounded"
                    sort = 16

                Case MeasuringJunctionTypes.Ungrounded_GasAir
                    cs = "T"
                    name = "Gas/Air" + If(sensorType = ISensor.SensorTypes.Thermocouple, ", Ungrounded", String.Empty)
                    sort = 17

                Case MeasuringJunctionTypes.Grounded_EnlargedTip
                    cs = "V"
                    name = "Enlarged Tip, Grounded"
                    sort = 18

                Case MeasuringJunctionTypes.Ungrounded_EnlargedTip
                    cs = "W"
                    name = "Enlarged Tip" + If(sensorType = ISensor.SensorTypes.Thermocouple, ", Ungrounded", String.Empty)
                    sort = 19

                ' Other shares symbol "X" with the fall-through default; GetDescription uses that
                ' symbol to switch to the free-text description.
                Case MeasuringJunctionTypes.Other
                    cs = "X"
                    name = "(Other)"
                    sort = 20

            End Select

            Return New CatalogOptionItem With {
                .Code = measuringJunctionType.ToString,
                .CatalogSymbol = cs,
                .Name = name,
                .Description = description,
                .SortIndex = sort
            }

        End Function

        ''' <summary>
        ''' Linear search by Code, which is the enum member name. If nothing matches, the loop ends
        ''' on the last value GetValues returns, which is Other (the largest), so an unrecognised
        ''' code yields the Other item rather than an empty one.
        ''' </summary>
        Public Shared Function GetTypeCatalogOptionByCode(catalogOptionCode As String, sensorType As ISensor.SensorTypes, isSanitary As Boolean, displaySettings As DisplaySettings) As CatalogOptionItem
            Dim item As New CatalogOptionItem
            For Each mjType As MeasuringJunctionTypes In System.Enum.GetValues(GetType(MeasuringJunctionTypes))
                item = GetTypeCatalogOption(mjType, sensorType, isSanitary)
                If item.Code = catalogOptionCode Then Exit For
            Next
            Return item
        End Function

        ''' <summary>
        ''' Returns the catalog name of the chosen type, or "Meas. Junc.:" followed by the free text
        ''' when the symbol is "X" (Other).
        ''' </summary>
        Public Shared Function GetDescription(mjp As MeasuringJunctionProperties, displaySettings As DisplaySettings) As String

            Dim item = GetTypeCatalogOption(mjp.MeasuringJunctionType, mjp.SensorType, mjp.IsSanitary)

            Dim details As New List(Of String)

            ' Zero (Unknown) evaluates as False here, so an unset junction adds no text.
            If mjp.MeasuringJunctionType Then
                If item.CatalogSymbol <> "X" Then
                    details.Add(item.Name)
                Else
                    'other, get description
                    details.Add("Meas. Junc.:" + mjp.MeasuringJunctionDescription)
                End If
            End If

            Return TextUtil.JoinFromListOfString(details, ", ")

        End Function

        ''' <summary>
        ''' Relies entirely on GetTypeCatalogOption, so the symbol varies with sensor type and
        ''' sanitary flag; for example, Exposed_GasAir gives "R" for a thermocouple and "R2" for an
        ''' RTD.
        ''' </summary>
        Public Shared Function GetMeasuringJunctionCatalogSymbol(mjp As MeasuringJunctionProperties) As String

            Dim cs As String = "X"
            Dim mjItem = GetTypeCatalogOption(mjp.MeasuringJunctionType, mjp.SensorType, mjp.IsSanitary)
            cs = mjItem.CatalogSymbol

            Return cs

        End Function

        ''' <summary>
        ''' Wraps the symbol in a one-item CatalogOption under optionId. The free text is attached
        ''' as a detail whenever it is non-empty, whatever the junction type.
        ''' </summary>
        Public Shared Function GetCatalogOption(optionId As String, mjp As MeasuringJunctionProperties) As CatalogOption

            Dim catalogOption As New CatalogOption(optionId)

            Dim cs = GetMeasuringJunctionCatalogSymbol(mjp)
            Dim coItem = New CatalogOptionItem("MeasuringJunction", String.Empty, cs, "MeasuringJunction", "Meas. Junc.")
            If Not String.IsNullOrEmpty(mjp.MeasuringJunctionDescription) Then
                coItem.Details.Add(mjp.MeasuringJunctionDescription)
            End If
            catalogOption.Items.Add(coItem)

            Return catalogOption

        End Function

#End Region

#Region " Overrides "

        ''' <summary>
        ''' Default property taking a DisplaySettings argument, so callers can index the object to
        ''' read its description; it calls GetDescription.
        ''' </summary>
        Default Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Return GetDescription(Me, displaySettings)
            End Get
        End Property
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base graph and removes base keys that this object doesn't use. It then
        ''' adds "Type" (the member name) and, when the type is Other or free text exists,
        ''' "Description". The added keys are written without keyPrefix, and FillFromObjectGraph
        ''' reads them the same way.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get

                Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)
                jObj.Remove(keyPrefix + "Id")
                jObj.Remove(keyPrefix + "TypeClass")
                jObj.Remove(keyPrefix + "Name")
                jObj.Remove(keyPrefix + "UserId")
                jObj.Remove(keyPrefix + "DisplaySettings")

                jObj("Type") = Me.MeasuringJunctionType.ToString

                If Me.MeasuringJunctionType = MeasuringJunctionTypes.Other Or Not String.IsNullOrEmpty(Me.MeasuringJunctionDescription) Then
                    jObj("Description") = Me.MeasuringJunctionDescription
                End If

                Return jObj

            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)

            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' Parses the stored member name with Unknown passed as the fallback; ObjectGraph
            ' writes names, not numbers, so renaming an enum member stops existing data from
            ' loading that type.
            Me.MeasuringJunctionType = CType(Helper.ParseEnum(GetType(MeasuringJunctionTypes), AppHelper.ParseJSONObjectValue(jObj, "Type"), MeasuringJunctionTypes.Unknown), MeasuringJunctionTypes)
            ' Description is read only for a non-zero type; for Unknown the property keeps
            ' whatever value it already had.
            If Me.MeasuringJunctionType Then
                Me.MeasuringJunctionDescription = Trim(AppHelper.ParseJSONObjectValue(jObj, "Description", String.Empty))
            End If

        End Sub

#End Region

    End Class

End Namespace
