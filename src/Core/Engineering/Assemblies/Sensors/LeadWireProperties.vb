' Holds a sensor's lead wire settings (insulation type, free-text type for Other, length, stranded
' flag, sensor type) and turns them into picker lists, catalog codes, display text and JSON.
' GetTypeCatalogOption is the single table from lead wire type to catalog symbol, name and
' temperature note, and GetTypesList, GetTypeCatalogOptionByCode, GetDescription and
' GetCatalogOption all read from it. Symbol "X" marks Other and "Z" marks no lead wires, and those
' two symbols decide where length and the free-text type appear. ObjectGraph writes a trimmed JSON
' object that FillFromObjectGraph reads back.
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors

    <Serializable()> _
    Public Class LeadWireProperties
        Inherits EngineeringObject

#Region "Lead Wire Base Properties"

        ''' <summary>
        ''' Besides being stored, the sensor type drives the RTD filter in GetTypesList and decides
        ''' whether ObjectGraph writes the Stranded key.
        ''' </summary>
        Private _sensorType As ISensor.SensorTypes

        Public Property SensorType As ISensor.SensorTypes
            Get
                Return _sensorType
            End Get
            Set(ByVal value As ISensor.SensorTypes)
                _sensorType = value
            End Set
        End Property

#Region "Lead Wire Type"

        ''' <summary>
        ''' Enum names, not numbers, become Ids, Codes and the JSON "Type" value through ToString,
        ''' so renaming a member breaks lookup of saved data and catalog codes.
        ''' </summary>
        Public Enum LeadWireTypes
            [None] = 0
            BareWire = 10
            FiberglassBraid = 100
            FiberglassBraid_HT = 110
            PVC = 200
            PVC_CoilCord = 300
            Teflon = 400
            Kapton = 500
            Other = 1000000
        End Enum

        Private _leadWireType As LeadWireTypes

        Public Property LeadWireType As LeadWireTypes
            Get
                Return _leadWireType
            End Get
            Set(ByVal value As LeadWireTypes)
                _leadWireType = value
            End Set
        End Property

        Public ReadOnly Property IsBareWire As Boolean
            Get
                Return Me.LeadWireType = LeadWireProperties.LeadWireTypes.BareWire
            End Get
        End Property

        Public ReadOnly Property IsPVCCoilCord As Boolean
            Get
                Return Me.LeadWireType = LeadWireProperties.LeadWireTypes.PVC_CoilCord
            End Get
        End Property

        ''' <summary>
        ''' Read only where the type is Other: in GetDescription, in GetCatalogOption's description,
        ''' and as the JSON "OtherType" key.
        ''' </summary>
        Private _leadWireTypeOther As String

        Public Property LeadWireTypeOther As String
            Get
                Return _leadWireTypeOther
            End Get
            Set(ByVal value As String)
                _leadWireTypeOther = value
            End Set
        End Property

        ''' <summary>
        ''' Enum.GetValues yields members in ascending numeric order. RTD sensors lose BareWire, PVC
        ''' and PVC_CoilCord, giving 6 entries; every other sensor type gets all 9, including None
        ''' and Other.
        ''' </summary>
        Public Shared Function GetTypesList(ByVal sensorType As ISensor.SensorTypes) As List(Of GenericObject)
            Dim list As New List(Of GenericObject)
            For Each leadWireType As LeadWireProperties.LeadWireTypes In [Enum].GetValues(GetType(LeadWireProperties.LeadWireTypes))
                Dim okToAdd As Boolean = True
                Select Case sensorType
                    Case ISensor.SensorTypes.RTD
                        Select Case leadWireType
                            Case LeadWireTypes.BareWire, _
                                 LeadWireTypes.PVC, _
                                 LeadWireTypes.PVC_CoilCord
                                okToAdd = False
                        End Select
                End Select
                If okToAdd = True Then
                    Dim catalogOption = GetTypeCatalogOption(leadWireType, sensorType)
                    list.Add(New GenericObject With {.Id = leadWireType.ToString, .Name = catalogOption.Name, .Description = catalogOption.Description})
                End If
            Next
            Return list
        End Function

        ''' <summary>
        ''' Any value not matched below, such as an integer cast to the enum, keeps the defaults:
        ''' symbol "X" with empty name and description. Code is the enum name, so Teflon gives Code
        ''' "Teflon", symbol "3", name "Teflon Coated".
        ''' </summary>
        Public Shared Function GetTypeCatalogOption(ByVal leadWireType As LeadWireProperties.LeadWireTypes, ByVal sensorType As ISensor.SensorTypes) As CatalogOptionItem
            Dim catalogSymbol As String = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty
            Select Case leadWireType
                ' None maps to "Z". GetCatalogOption uses "Z" to leave the length off the symbol.
                Case [LeadWireTypes].None
                    catalogSymbol = "Z"
                    name = "No Lead Wires"
                    description = "Teflon will insulate the wires in the head. Max temp = 200" & TextUtil.SYMBOL_DEGREES & "C"
                Case [LeadWireTypes].BareWire
                    catalogSymbol = "7"
                    name = "Bare Wire"
                Case [LeadWireTypes].FiberglassBraid
                    catalogSymbol = "1"
                    name = "Fiberglass Braid"
                    description = "Max temp = 350" & TextUtil.SYMBOL_DEGREES & "C"
                Case [LeadWireTypes].FiberglassBraid_HT
                    catalogSymbol = "4"
                    name = "Hi-Temp Fiberglass Braid"
                    description = "Max temp = 660" & TextUtil.SYMBOL_DEGREES & "C"
                Case [LeadWireTypes].PVC
                    catalogSymbol = "2"
                    name = "PVC"
                    description = "Max temp = 105" & TextUtil.SYMBOL_DEGREES & "C"
                Case [LeadWireTypes].PVC_CoilCord
                    catalogSymbol = "8"
                    name = "PVC Coil Cord"
                    description = "Max temp = 105" & TextUtil.SYMBOL_DEGREES & "C"
                Case [LeadWireTypes].Teflon
                    catalogSymbol = "3"
                    name = "Teflon Coated"
                    description = "Max temp = 200" & TextUtil.SYMBOL_DEGREES & "C"
                Case [LeadWireTypes].Kapton
                    catalogSymbol = "5"
                    name = "Kapton Coated"
                    description = "Max temp = 288" & TextUtil.SYMBOL_DEGREES & "C"
                ' Other shares the default "X". Callers test for "X" to swap in LeadWireTypeOther
                ' and to move the length into the description.
                Case [LeadWireTypes].Other
                    catalogSymbol = "X"
                    name = "(Other)"
            End Select
            Return New CatalogOptionItem With {.Code = leadWireType.ToString, .CatalogSymbol = catalogSymbol, .Name = name, .Description = description}
        End Function

        ''' <summary>
        ''' Linear search that matches the stored code against each enum name. If nothing matches,
        ''' the loop ends holding the last member tried, Other, so an unknown code returns the Other
        ''' item rather than an empty one.
        ''' </summary>
        Public Shared Function GetTypeCatalogOptionByCode(ByVal catalogOptionCode As String, ByVal sensorType As ISensor.SensorTypes, displaySettings As DisplaySettings) As CatalogOptionItem
            Dim option1 As New CatalogOptionItem
            For Each leadWireType As LeadWireProperties.LeadWireTypes In [Enum].GetValues(GetType(LeadWireProperties.LeadWireTypes))
                option1 = GetTypeCatalogOption(leadWireType, sensorType)
                If option1.Code = catalogOptionCode Then
                    Exit For
                End If
            Next
            Return option1
        End Function

#End Region ' Lead Wire Type

        ''' <summary>
        ''' Returns an empty string for None. Otherwise the length comes first, in display units,
        ''' with a precise form in parentheses for English units and " LW" after it. Then comes the
        ''' catalog name, or the free text for Other. All parts are joined with ", ".
        ''' </summary>
        Public Shared Function GetDescription(ByVal lwp As LeadWireProperties, ByVal displaySettings As DisplaySettings) As String
            Dim catalogOption = GetTypeCatalogOption(lwp.LeadWireType, lwp.SensorType)
            Dim list As New List(Of String)
            If lwp.LeadWireType <> [LeadWireTypes].None Then
                list.Add(GetDimensionString(displaySettings.DimensionUnits, lwp.Length) & _
                         If(displaySettings.DimensionUnits = UnitStandards.English, " (" & GetDimensionString_Precise(UnitStandards.English, lwp.Length) & ")", String.Empty) & " LW")
                ' Only Other (and unmatched values) carry "X". For those the user's free text
                ' replaces the placeholder name "(Other)".
                If catalogOption.CatalogSymbol <> "X" Then
                    list.Add(catalogOption.Name(True))
                Else
                    list.Add(lwp.LeadWireTypeOther)
                End If
            End If
            Return TextUtil.JoinFromListOfString(list, ", ")
        End Function

        Private _isStranded As Boolean

        Public Property IsStranded As Boolean
            Get
                Return _isStranded
            End Get
            Set(ByVal value As Boolean)
                _isStranded = value
            End Set
        End Property

        Private _length As Double

        Public Property Length As Double
            Get
                Return _length
            End Get
            Set(ByVal value As Double)
                _length = value
            End Set
        End Property

#End Region ' Lead Wire Base Properties

#Region "Catalog Options"

        ''' <summary>
        ''' Rounds the length with RoundedInchesValue and appends a double-quote inch mark. A length
        ''' that rounds to 24 gives 24".
        ''' </summary>
        Public Shared Function GetLengthCatalogSymbol(ByVal lwp As LeadWireProperties) As String
            Dim roundedLength = RoundedInchesValue(lwp.Length)
            Return roundedLength & Chr(&H22)
        End Function

        ''' <summary>
        ''' Builds one "LeadWire" item whose symbol is the type symbol, then the bracketed length
        ''' for every type except Z and X, then an "S" prefix when stranded. Fiberglass Braid at 24,
        ''' stranded, gives S1[24"]. Other keeps just "X" or "SX" and moves length, free-text type
        ''' and "Stranded" into the description. None gives "Z", or "SZ" if stranded.
        ''' </summary>
        Public Shared Function GetCatalogOption(ByVal optionId As String, ByVal lwp As LeadWireProperties) As CatalogOption
            Dim catalogOption As New CatalogOption(optionId)
            Dim catalogSymbolOption = GetTypeCatalogOption(lwp.LeadWireType, lwp.SensorType)
            Dim widthWireCatalogSymbol As String = catalogSymbolOption.CatalogSymbol
            Dim descriptionList As New List(Of String)
            If widthWireCatalogSymbol = "X" Then
                ' Other...
                descriptionList.Add("Len: " & GetLengthCatalogSymbol(lwp))
                descriptionList.Add("Type: " & lwp.LeadWireTypeOther)
                If lwp.IsStranded Then
                    descriptionList.Add("Stranded")
                End If
            End If
            If widthWireCatalogSymbol <> "Z" And _
               widthWireCatalogSymbol <> "X" Then
                widthWireCatalogSymbol &= "[" & GetLengthCatalogSymbol(lwp) & "]"
            End If
            ' The stranded prefix is added after the length so it stays at the very front of the
            ' symbol. It is added whatever the sensor type.
            If lwp.IsStranded Then
                widthWireCatalogSymbol = "S" & widthWireCatalogSymbol
            End If
            Dim item = New CatalogOptionItem("LeadWire", String.Empty, widthWireCatalogSymbol, "Lead Wire", "Lead Wire")
            ' Only the Other path fills descriptionList, so the other types keep the "Lead Wire"
            ' description passed to the constructor.
            If descriptionList.Count > 0 Then
                item.Description = TextUtil.JoinFromListOfString(descriptionList, ", ")
            End If
            catalogOption.Items.Add(item)
            Return catalogOption
        End Function

#End Region ' Catalog options

#Region " Description "

        Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Return GetDescription(Me, displaySettings)
            End Get
        End Property

#End Region ' Description

#Region " Constructors "

        ''' <summary>
        ''' A new instance starts with LeadWireType None, length 0, not stranded and no Other text.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region ' Constructors

#Region " JSON Conversion "

        Public Overrides ReadOnly Property ObjectGraph() As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base graph and removes the identity and display keys under the given
        ''' prefix. The keys added here carry no prefix, which matches how FillFromObjectGraph reads
        ''' them.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                jObj.Remove(String.Concat(keyPrefix, "Id"))
                jObj.Remove(String.Concat(keyPrefix, "TypeClass"))
                jObj.Remove(String.Concat(keyPrefix, "Name"))
                jObj.Remove(String.Concat(keyPrefix, "UserId"))
                jObj.Remove(String.Concat(keyPrefix, "DisplaySettings"))
                jObj("Type") = LeadWireType.ToString
                ' OtherType is written only for Other, but FillFromObjectGraph reads it for every
                ' type other than None and defaults it to an empty string.
                If LeadWireType = [LeadWireTypes].Other Then
                    jObj("OtherType") = LeadWireTypeOther
                End If
                jObj("Length") = Length
                ' Stranded is written only for thermocouples. For other sensors it is left out,
                ' and reading it back yields False.
                If _sensorType = ISensor.SensorTypes.Thermocouple Then
                    jObj("Stranded") = IsStranded
                End If
                Return jObj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' A missing or unparsable "Type" falls back to None. In that case the remaining keys
            ' are skipped, and the object's current Other text, length and stranded flag are left
            ' unchanged.
            Me.LeadWireType = Helper.ParseEnum(GetType(LeadWireTypes), AppHelper.ParseJSONObjectValue(jObj, "Type"), LeadWireTypes.None)
            If LeadWireType <> [LeadWireTypes].None Then
                ' Trimmed so stray spaces in saved JSON don't end up in descriptions and catalog
                ' text.
                LeadWireTypeOther = Trim(AppHelper.ParseJSONObjectValue(jObj, "OtherType", String.Empty))
                ' A missing Length defaults to 0, which GetLengthCatalogSymbol turns into 0".
                Length = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, "Length", 0))
                IsStranded = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, "Stranded", False))
            End If
        End Sub

#End Region ' JSON Conversion

    End Class

End Namespace
