' Models a thermowell protection tube whose ceramic or metal property set is chosen by Type. Both
' property objects are created in the constructor and kept for the object's lifetime, but only the
' one matching Type is consulted for connection sizes, sensor fit, descriptions, catalog options
' and the JSON object graph. An Unknown type falls back to fixed defaults (0.5 for sizes, 0 for
' sensor fit, empty strings) and cannot be drawn. Filling from an object graph reads Type first,
' because every later step branches on it.
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Assemblies.Thermowells
''' <summary>
''' The Ceramic and Metal property objects coexist, and Type selects which one is live; the inactive
''' one is ignored but not cleared.
''' </summary>
<Serializable>
Public Class ProtectionTube
    Inherits AssemblyItem

#Region "Properties"
#Region "Fields"
    ''' <summary>
    ''' Left unset, this is Unknown (0), so a freshly constructed tube has no active property set.
    ''' </summary>
    Private _type As ProtectionTubeTypes
    ''' <summary>
    ''' Assigned in the constructor and expected to be non-null, since the IncludeCapAndChain setter
    ''' writes to both property sets unconditionally.
    ''' </summary>
    Private _ceramicProtectionTubeProperties As CeramicProtectionTubeProperties
    Private _metalProtectionTubeProperties As MetalProtectionTubeProperties
    ''' <summary>
    ''' Unknown = 0 doubles as the "nothing selected" value in pickers and after failed parsing.
    ''' </summary>
    Public Enum ProtectionTubeTypes
        Unknown = 0
        Metal = 100
        Ceramic = 200
    End Enum
#End Region
#Region "Accessors"
    ''' <summary>
    ''' Drawing needs a concrete ceramic or metal property set, so only Unknown is rejected.
    ''' </summary>
    Public Overrides ReadOnly Property CanBeDrawn As Boolean
        Get
            If Type = ProtectionTubeTypes.Unknown Then Return False
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName(ByVal shortForm As Boolean) As String
        Get
            Return MyBase.TypeName(shortForm)
        End Get
    End Property
    Public Property Type As ProtectionTubeTypes
        Get
            Return _type
        End Get
        Set(value As ProtectionTubeTypes)
            _type = value
        End Set
    End Property
#Region "Type"
    Public Shared Function GetTypeString(type As ProtectionTubeTypes) As String
        Return TextUtil.GetParsedOnTitleCase(type.ToString)
    End Function
    ''' <summary>
    ''' Enum.GetValues returns members in ascending value order, so the list is "(Select)"
    ''' (Unknown), then Metal, then Ceramic.
    ''' </summary>
    Public Shared Function GetTypeList() As List(Of GenericObject)
        Dim list As New List(Of GenericObject)
        For Each val As ProtectionTubeTypes In [Enum].GetValues(GetType(ProtectionTubeTypes))
            list.Add(GetTypeObject(val))
        Next
        Return list
    End Function
    ''' <summary>
    ''' Real types use the enum name as Id, for example Metal gives Id "Metal". Unknown becomes an
    ''' empty Id with a "(Select)" label, so a bound picker can show an unselected state.
    ''' </summary>
    Public Shared Function GetTypeObject(type As ProtectionTubeTypes) As GenericObject
        Dim id As String = type.ToString
        Dim name As String = GetTypeString(type)

        If Not type = ProtectionTubeTypes.Unknown Then
            Return New GenericObject With {.Id = id, .Name = name}
        End If
        Return New GenericObject With {.Id = String.Empty, .Name = "(Select)"}
    End Function
#End Region
    ''' <summary>
    ''' Unknown matches neither case and yields an empty symbol.
    ''' </summary>
    Public Shared Function GetTypeCatalogSymbol(ByVal tube As ProtectionTube) As String
        Dim s As String = String.Empty

        Select Case tube.Type
            Case ProtectionTubeTypes.Ceramic
                s = "5D"
            Case ProtectionTubeTypes.Metal
                s = "5P"
        End Select
        Return s
    End Function
    ''' <summary>
    ''' Produces a single-item option labelled "Type" that carries the symbol from
    ''' GetTypeCatalogSymbol.
    ''' </summary>
    Public Shared Function GetTypeCatalogOption(optionId As String, tube As ProtectionTube) As CatalogOption
        Dim option1 As New CatalogOption(optionId)
        Dim item As New CatalogOptionItem("Type", GetTypeCatalogSymbol(tube))
        option1.Items.Add(item)
        Return option1
    End Function
    Public Property Ceramic As CeramicProtectionTubeProperties
        Get
            Return _ceramicProtectionTubeProperties
        End Get
        Set(value As CeramicProtectionTubeProperties)
            _ceramicProtectionTubeProperties = value
        End Set
    End Property
    Public Property Metal As MetalProtectionTubeProperties
        Get
            Return _metalProtectionTubeProperties
        End Get
        Set(value As MetalProtectionTubeProperties)
            _metalProtectionTubeProperties = value
        End Set
    End Property
    'PROTECTION TUBE OPTIONS
    Public Shared Function GetProtectionTubeOptionsCatalogOption(optionId As String, tube As ProtectionTube, withTagging As Boolean) As CatalogOption
        ' Item order is tag item first (only when withTagging), then each selected option, then a
        ' separate custom-options item. The last one is added only if the custom text was not
        ' already folded into the tag item.
        Dim option1 As New CatalogOption(optionId)
        Dim customOptions As String = Trim(tube.CustomOptions)
        Dim customInserted As Boolean = False

        If withTagging Then
            Dim item As CatalogOptionItem = AssemblyItemTaggingProperties.GetTagTypeCatalogOptionItem(tube.TaggingProperties.TagType, tube.TaggingProperties.OtherTagType)
            ' With tag symbol "X" and non-empty custom text, the text is appended to the tag
            ' description and customInserted suppresses the standalone custom-options item, so the
            ' text appears once.
            If item.CatalogSymbol = "X" And Not String.IsNullOrEmpty(customOptions) Then
                item.Description &= ", Custom Options=" & customOptions
                customInserted = True
            End If
            option1.Items.Add(item)
        End If

        For Each item As CatalogOptionItem In tube.SelectedOptions
            option1.Items.Add(item)
        Next

        If Not customInserted Then
            Dim item As CatalogOptionItem = AssemblyItem.GetCustomOptionsCatalogOptionItem(tube)
            ' The base helper may return Nothing, in which case no custom-options item is added.
            If item IsNot Nothing Then
                option1.Items.Add(item)
            End If
        End If
        Return option1
    End Function
    ''' <summary>
    ''' Ceramic and Metal currently offer the same single MTR item. Unknown gets an empty list, so
    ''' option lookup and refill find nothing for it.
    ''' </summary>
    Public Shared Function GetProtectionTubeOptions(type As ProtectionTubeTypes, sorted As Boolean) As List(Of CatalogOptionItem)
        Dim list As New List(Of CatalogOptionItem)
        Select Case type
            Case ProtectionTubeTypes.Metal, ProtectionTubeTypes.Ceramic
                list.Add(New CatalogOptionItem With {.SortIndex = 1, .SelectionGroup = 1, .GroupName = "Documentation/Certifications", .CatalogSymbol = "M", .Code = "MTR", .Name = "Material Test Report (MTR)"})
        End Select
        If sorted Then list.Sort(Function(x As CatalogOptionItem, y As CatalogOptionItem) x.SortIndex.CompareTo(y.SortIndex))
        Return list
    End Function
    ''' <summary>
    ''' Looks the code up in the unsorted list, since order does not matter for a match by code.
    ''' </summary>
    Public Shared Function GetProtectionTubeOption(type As ProtectionTubeTypes, optionItemCode As String) As CatalogOptionItem
        Return CatalogOption.GetCatalogOptionItemByCode(GetProtectionTubeOptions(type, False), optionItemCode)
    End Function
    ''' <summary>
    ''' The getter reads only the active set and returns False for Unknown. The setter writes both
    ''' sets, so the value survives a later switch between Ceramic and Metal.
    ''' </summary>
    Public Property IncludeCapAndChain As Boolean
        Get
            Select Case _type
                Case ProtectionTubeTypes.Ceramic
                    Return _ceramicProtectionTubeProperties.IncludeCapAndChain
                Case ProtectionTubeTypes.Metal
                    Return _metalProtectionTubeProperties.IncludeCapAndChain
            End Select
            Return False
        End Get
        Set(value As Boolean)
            _ceramicProtectionTubeProperties.IncludeCapAndChain = value
            _metalProtectionTubeProperties.IncludeCapAndChain = value
        End Set
    End Property
#Region "Process Connection"
    ''' <summary>
    ''' For metal, a positive ProcessConnectionSize_Other overrides the standard size. For example,
    ''' Other = 0.75 returns 0.75, while Other = 0 with ProcessConnectionSize = 1 returns 1. Unknown
    ''' returns 0.5.
    ''' </summary>
    Public Shared Function GetProcessConnectionSize(tube As ProtectionTube) As Double
        Select Case tube.Type
            Case ProtectionTubeTypes.Ceramic
                Return CeramicProtectionTubeProperties.GetProcessConnectionSize(tube.Ceramic)

            Case ProtectionTubeTypes.Metal
                If tube.Metal.ProcessConnectionSize_Other > 0 Then Return tube.Metal.ProcessConnectionSize_Other
                Return tube.Metal.ProcessConnectionSize

        End Select
        Return 0.5
    End Function
    Public Shared Function GetProcessConnectionSizeString(tube As ProtectionTube) As String
        Select Case tube.Type
            Case ProtectionTubeTypes.Ceramic
                Return CeramicProtectionTubeProperties.GetProcessConnectionSizeString(tube.Ceramic)

            Case ProtectionTubeTypes.Metal
                ' The size goes through GetProcessConnectionSize, so the _Other override applies
                ' here too, formatted in English units. " NPT" is appended only when the
                ' connection is a bushing.
                Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, GetProcessConnectionSize(tube)) & If(tube.Metal.ProcessConnectionTypeIsBushing, " NPT", String.Empty)

        End Select
        Return String.Empty
    End Function
    ''' <summary>
    ''' Delegates to the active property class; Unknown falls back to 0.5, matching
    ''' GetProcessConnectionSize.
    ''' </summary>
    Public Shared Function GetSensorConnectionSize(tube As ProtectionTube) As Double
        Select Case tube.Type
            Case ProtectionTubeTypes.Ceramic
                Return CeramicProtectionTubeProperties.GetSensorConnectionSize(tube.Ceramic)

            Case ProtectionTubeTypes.Metal
                Return MetalProtectionTubeProperties.GetSensorConnectionSize(tube.Metal)

        End Select
        Return 0.5
    End Function
    ''' <summary>
    ''' Unknown yields an empty string rather than a formatted default size.
    ''' </summary>
    Public Shared Function GetSensorConnectionSizeString(tube As ProtectionTube) As String
        Select Case tube.Type
            Case ProtectionTubeTypes.Ceramic
                Return CeramicProtectionTubeProperties.GetSensorConnectionSizeString(tube.Ceramic)

            Case ProtectionTubeTypes.Metal
                Return MetalProtectionTubeProperties.GetSensorConnectionSizeString(tube.Metal)

        End Select
        Return String.Empty
    End Function
#End Region
    ''' <summary>
    ''' Uses the indexed default member of the active property set with the sensor; Unknown returns
    ''' 0.
    ''' </summary>
    Public ReadOnly Property MatchingSensorLength(ByVal matchingSensor As Sensors.Sensor) As Double
        Get
            Select Case _type
                Case ProtectionTubeTypes.Ceramic
                    Return _ceramicProtectionTubeProperties(matchingSensor)
                Case ProtectionTubeTypes.Metal
                    Return _metalProtectionTubeProperties(matchingSensor)
            End Select
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Both shorter overloads funnel into the three-argument form with SensorTypes.Unknown and
    ''' preferStandard = False.
    ''' </summary>
    Public ReadOnly Property MatchingSensorDiameter As Double
        Get
            Return Me.MatchingSensorDiameter(Sensors.ISensor.SensorTypes.Unknown, False)
        End Get
    End Property
    Public ReadOnly Property MatchingSensorDiameter(ByVal sensorType As Sensors.ISensor.SensorTypes) As Double
        Get
            Return Me.MatchingSensorDiameter(sensorType, False)
        End Get
    End Property
    ''' <summary>
    ''' Unknown tube type returns 0, which callers cannot tell apart from a real zero diameter.
    ''' </summary>
    Public ReadOnly Property MatchingSensorDiameter(ByVal sensorType As Sensors.ISensor.SensorTypes, ByVal preferStandard As Boolean) As Double
        Get
            Select Case _type
                Case ProtectionTubeTypes.Ceramic
                    Return _ceramicProtectionTubeProperties.MatchingSensorDiameter(sensorType, preferStandard)
                Case ProtectionTubeTypes.Metal
                    Return _metalProtectionTubeProperties.MatchingSensorDiameter(sensorType, preferStandard)
            End Select
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' The last argument is built from the enum name, for example "MetalProtectionTube", and an
    ''' Unknown tube gives "UnknownProtectionTube".
    ''' </summary>
    Public Overrides Function GetCatalogInfo() As CatalogInfo
        Return New CatalogInfo("WL", "5", _type.ToString & "ProtectionTube")
    End Function
    ''' <summary>
    ''' The type option is always "1". The combined options block is numbered "6" for ceramic and
    ''' "8" for metal, after the active property set's own options. Unknown produces only the type
    ''' option.
    ''' </summary>
    Public Overrides Function GetCatalogOptions() As List(Of CatalogOption)
        Dim tube As ProtectionTube = Me
        Dim catalogOptions As New List(Of CatalogOption)

        'PROTECTION TUBE TYPE
        catalogOptions.Add(GetTypeCatalogOption("1", tube))

        Select Case tube.Type
            Case ProtectionTubeTypes.Ceramic
                catalogOptions.AddRange(_ceramicProtectionTubeProperties.GetCatalogOptions)
                catalogOptions.Add(GetProtectionTubeOptionsCatalogOption("6", tube, True))

            Case ProtectionTubeTypes.Metal
                catalogOptions.AddRange(_metalProtectionTubeProperties.GetCatalogOptions)
                catalogOptions.Add(GetProtectionTubeOptionsCatalogOption("8", tube, True))

        End Select
        Return catalogOptions
    End Function
    ''' <summary>
    ''' Unknown returns an empty description because no property set is active.
    ''' </summary>
    Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
        Get
            Select Case _type
                Case ProtectionTubeTypes.Ceramic
                    Return _ceramicProtectionTubeProperties.Description(displaySettings)

                Case ProtectionTubeTypes.Metal
                    Return _metalProtectionTubeProperties.Description(displaySettings)

            End Select
            Return String.Empty

        End Get
    End Property
#End Region
#End Region
#Region "Methods"
#Region "Constructors"
    ''' <summary>
    ''' Constructors chain to the three-argument form with id 0 and an empty name.
    ''' </summary>
    Public Sub New()
        Me.New(0)
    End Sub
    Public Sub New(id As Integer)
        Me.New(id, String.Empty)
    End Sub
    Public Sub New(id As Integer, name As String)
        MyBase.New(id, name)
        ' Both sets are created regardless of type, so switching Type never meets a null property
        ' object.
        _ceramicProtectionTubeProperties = New CeramicProtectionTubeProperties
        _metalProtectionTubeProperties = New MetalProtectionTubeProperties
    End Sub
#End Region
#Region "Create Object Graph"
    ''' <summary>
    ''' Excluded from XML serialization; the graph is built on demand from current state.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
        Get
            Return ObjectGraph(String.Empty)
        End Get
    End Property
    Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
        Get
            ' Base entries are written first, then tube-specific keys with the same prefix are
            ' added.
            Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

            jObj(keyPrefix & "ProtectionTubeType") = New Newtonsoft.Json.Linq.JValue(Type.ToString)
            Select Case _type
                Case ProtectionTubeTypes.Ceramic
                    ' The key is the runtime class name of the property object, which
                    ' FillFromObjectGraph rebuilds the same way, so both sides stay in step only
                    ' while that name is unchanged.
                    jObj(keyPrefix & Ceramic.GetType().Name) = Ceramic.ObjectGraph(keyPrefix)
                Case ProtectionTubeTypes.Metal
                    jObj(keyPrefix & Metal.GetType().Name) = Metal.ObjectGraph(keyPrefix)
            End Select
            ' Written from the active set through the getter, so an Unknown tube stores False.
            jObj(keyPrefix & "CapAndChain") = New Newtonsoft.Json.Linq.JValue(IncludeCapAndChain)
            jObj(keyPrefix & "SelectedOptions") = SelectedOptionsObjectGraph
            Return jObj
        End Get
    End Property
#End Region
#Region "Fill From Object Graph"
    ''' <summary>
    ''' Overload for callers whose graph has no key prefix.
    ''' </summary>
    Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
        FillFromObjectGraph(jObj, String.Empty)
    End Sub
    Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
        MyBase.FillFromObjectGraph(jObj, keyPrefix)

        ' Type must be restored before anything else, because the property-set branch and the
        ' options list below depend on it. Missing or unparseable text falls back to Unknown.
        Me.Type = Helper.ParseEnum(GetType(ProtectionTubeTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProtectionTubeType"), ProtectionTubeTypes.Unknown)
        Select Case Me.Type
            Case ProtectionTubeTypes.Ceramic
                ' The sub-object is read as JSON text, deserialized, and then filled with the same
                ' key prefix used when writing.
                Ceramic.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Ceramic.GetType().Name, Nothing)), keyPrefix)
            Case ProtectionTubeTypes.Metal
                Metal.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & Metal.GetType().Name, Nothing)), keyPrefix)
        End Select
        ' Goes through the setter, so both property sets receive the restored flag.
        Me.IncludeCapAndChain = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CapAndChain", False))

        ' Selected options are matched against the list for the restored type, so an Unknown tube
        ' has nothing to match them against.
        FillOptionsFromObjectGraph(jObj, keyPrefix, GetProtectionTubeOptions(Me.Type, False))

    End Sub
#End Region
#End Region
End Class
End Namespace
