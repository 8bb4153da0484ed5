' Models a temperature sensor assembly item and its environment limits, and turns both into and
' out of JSON object graphs. Sensor keeps type, category, cold end, attaching device, matching
' flag and calibration options, and offers shared helpers that map sensor and element types to
' display strings, codes, numbers and filtered pick lists. ObjectGraph builds on the base item's
' graph, adds prefixed keys, nests a CalibrationOptions object when any calibration data exists,
' and nests EnvironmentProperties when it is specified. FillFromObjectGraph reads the same keys
' back in the same order. The constructor must run first, since both directions read the lists and
' child objects it creates.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports Shenker.Library.Utilities.TextUtil
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Assemblies.Sensors
    <Serializable()>
    Public Class Sensor
        Inherits AssemblyItem
        Implements ISensor

#Region "Declarations"

        ''' <summary>
        ''' Rules that hide sensor types from GetSensorTypesList. Each member is named Disable_
        ''' followed by an ISensor.SensorTypes member name, because SensorTypeIsDisabled finds the
        ''' flag by building that name, so renaming either side breaks the match. The values are
        ''' single bits (2, 4, 8, 16), so rules combine with Or.
        ''' </summary>
        <Flags()> _
        Public Enum SensorTypeRules
            None = 0
            Disable_Thermocouple = 1 << 1
            Disable_RTD = 1 << 2
            Disable_BeadedThermocouple = 1 << 3
            Disable_Bimetal = 1 << 4
        End Enum

        ''' <summary>
        ''' _sensorType is assigned here only through the SensorType property, so the
        ''' InitializeSensorType hook runs on each change; the constructor leaves it at the enum's
        ''' zero value.
        ''' </summary>
        Private _sensorType As ISensor.SensorTypes
        Private _sensorCategory As ISensor.SensorCategories
        Private _coldEndTermination As ColdEndTermination
        Private _attachingDevice As AttachingDeviceProperties
        Private _elementType As ISensor.ElementTypes
#End Region

#Region "Public Properties"

        ''' <summary>
        ''' The short form is "Gauge" for a Bimetal sensor and "Sensor" for every other type,
        ''' Unknown included; the long form is whatever the base item returns.
        ''' </summary>
        Public Overrides ReadOnly Property [TypeName](ByVal shortForm As Boolean) As String
            Get
                If shortForm Then
                    Select Case _sensorType
                        Case ISensor.SensorTypes.Bimetal
                            Return "Gauge"
                        Case Else
                            Return "Sensor"
                    End Select
                Else
                    Return MyBase.TypeName(shortForm)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Setting the type stores it first and then calls InitializeSensorType with it, so an
        ''' override already sees the new value in the field. FillFromObjectGraph sets the type
        ''' through this property, so loading a graph runs the hook as well.
        ''' </summary>
        Public Overloads Property SensorType() As ISensor.SensorTypes Implements ISensor.SensorType
            Get
                Return _sensorType
            End Get
            Set(ByVal value As ISensor.SensorTypes)
                _sensorType = value
                InitializeSensorType(_sensorType)
            End Set
        End Property

        ''' <summary>
        ''' Overridable hook that does no work in the base class; it is called from the SensorType
        ''' setter after each assignment, including repeated assignments of the same value.
        ''' </summary>
        Public Overridable Sub InitializeSensorType(sensorType As ISensor.SensorTypes) Implements ISensor.InitializeSensorType
        End Sub

        ''' <summary>
        ''' Builds an Id/Name pick list with long-form names from the values Enum.GetValues returns.
        ''' Unknown is never tested against the rules; it is always added and gets an empty Name,
        ''' because GetSensorTypeString has no case for it. Example: with rules Disable_RTD Or
        ''' Disable_Bimetal, RTD and Bimetal are left out while Thermocouple and BeadedThermocouple
        ''' stay.
        ''' </summary>
        Public Shared Function GetSensorTypesList(sensorTypeRules As SensorTypeRules) As List(Of GenericObject)
            Dim list As New List(Of GenericObject)
            For Each t As ISensor.SensorTypes In [Enum].GetValues(GetType(ISensor.SensorTypes))
                Dim add As Boolean = True
                If t <> ISensor.SensorTypes.Unknown Then add = Not SensorTypeIsDisabled(t, sensorTypeRules)
                If add Then list.Add(New GenericObject With {.Id = t, .Name = GetSensorTypeString(t, False)})
            Next
            Return list
        End Function

        ''' <summary>
        ''' Turns the sensor type into a rule by name: "Disable_" plus the type's name is parsed as
        ''' a SensorTypeRules member with None as the fallback, and the result is tested against the
        ''' given flags. Example: rules = Disable_RTD Or Disable_Bimetal (4 + 16 = 20). RTD maps to
        ''' Disable_RTD = 4, which is set in 20, so it is disabled; Thermocouple maps to 2, which is
        ''' not.
        ''' </summary>
        Public Shared Function SensorTypeIsDisabled(sensorType As ISensor.SensorTypes, sensorTypeRules As SensorTypeRules) As Boolean
            Return sensorTypeRules.HasFlag(TextUtil.ParseEnum(GetType(SensorTypeRules), "Disable_" & sensorType.ToString, SensorTypeRules.None))
        End Function

        ''' <summary>
        ''' Display names for sensor types; shortForm picks the abbreviation, and RTD reads the same
        ''' either way. A type without a case, such as Unknown, yields an empty string, which
        ''' callers get as a blank name.
        ''' </summary>
        Public Shared Function GetSensorTypeString(type As ISensor.SensorTypes, shortForm As Boolean) As String
            Select Case type
                Case ISensor.SensorTypes.RTD
                    Return "RTD"
                Case ISensor.SensorTypes.Thermocouple
                    Return If(shortForm, "TC", "Swaged Thermocouple")
                Case ISensor.SensorTypes.BeadedThermocouple
                    Return If(shortForm, "Beaded TC", "Beaded Thermocouple")
                Case ISensor.SensorTypes.Bimetal
                    Return If(shortForm, "Bimetal", "Bimetal Thermometer")
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Compact codes that differ from the short display names (BeadedThermocouple gives "BTC"
        ''' here but "Beaded TC" there); unmatched types give an empty string.
        ''' </summary>
        Public Shared Function GetSensorTypeCode(type As ISensor.SensorTypes) As String
            Select Case type
                Case ISensor.SensorTypes.RTD
                    Return "RTD"
                Case ISensor.SensorTypes.Thermocouple
                    Return "TC"
                Case ISensor.SensorTypes.BeadedThermocouple
                    Return "BTC"
                Case ISensor.SensorTypes.Bimetal
                    Return "BIMETAL"
            End Select
            Return String.Empty
        End Function

        Public Property SensorCategory() As ISensor.SensorCategories Implements ISensor.SensorCategory
            Get
                Return _sensorCategory
            End Get
            Set(ByVal value As ISensor.SensorCategories)
                _sensorCategory = value
            End Set
        End Property

        Public Property ColdEndTermination() As ColdEndTermination Implements ISensor.ColdEndTermination
            Get
                Return _coldEndTermination
            End Get
            Set(ByVal value As ColdEndTermination)
                _coldEndTermination = value
            End Set
        End Property

        Public Property AttachingDevice() As AttachingDeviceProperties Implements ISensor.AttachingDevice
            Get
                Return _attachingDevice
            End Get
            Set(ByVal value As AttachingDeviceProperties)
                _attachingDevice = value
            End Set
        End Property

        ''' <summary>
        ''' Reads through the AttachingDeviceProperties instance the constructor creates. A sensor
        ''' counts as having a device whenever the device type is anything other than None.
        ''' </summary>
        Public ReadOnly Property HasAttachingDevice As Boolean Implements ISensor.HasAttachingDevice
            Get
                Return _attachingDevice.AttachingDeviceType <> AttachingDeviceProperties.AttachingDeviceTypes.None
            End Get
        End Property

        ''' <summary>
        ''' Overridable defaults: the base sensor reports no diameter, two wires, an Unknown element
        ''' type, two connector prongs and no cable clamp bushing.
        ''' </summary>
        Public Overridable ReadOnly Property Diameter As Double Implements ISensor.Diameter
            Get
                Return 0
            End Get
        End Property

        Public Overridable ReadOnly Property WireCount As Integer Implements ISensor.WireCount
            Get
                Return 2
            End Get
        End Property

        Public Overridable ReadOnly Property ElementType As ISensor.ElementTypes Implements ISensor.ElementType
            Get
                Return ISensor.ElementTypes.Unknown
            End Get
        End Property

        ''' <summary>
        ''' Derived from the overridable ElementType, so a subclass's element type flows through.
        ''' For the base Unknown element, the number falls back to 1.
        ''' </summary>
        Public ReadOnly Property ElementTypeNumber As Integer
            Get
                Return GetElementTypeNumber(ElementType)
            End Get
        End Property

        ''' <summary>
        ''' Unmatched element types, Unknown included, give an empty string here, while
        ''' GetElementTypeNumber maps the same input to 1.
        ''' </summary>
        Public Shared Function GetElementTypeString(type As ISensor.ElementTypes) As String
            Select Case type
                Case ISensor.ElementTypes._Single
                    Return "Single"
                Case ISensor.ElementTypes.Dual
                    Return "Dual"
                Case ISensor.ElementTypes.Triple
                    Return "Triple"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Element count for a type: Single 1, Dual 2, Triple 3. Anything else, Unknown included,
        ''' also returns 1, so the result is never below 1 and callers can use it as a count without
        ''' a zero check.
        ''' </summary>
        Public Shared Function GetElementTypeNumber(type As ISensor.ElementTypes) As Integer
            Select Case type
                Case ISensor.ElementTypes._Single
                    Return 1
                Case ISensor.ElementTypes.Dual
                    Return 2
                Case ISensor.ElementTypes.Triple
                    Return 3
            End Select
            Return 1
        End Function

        Public Overridable ReadOnly Property ConnectorPlugProngCount As Integer
            Get
                Return 2
            End Get
        End Property

        Public Overridable ReadOnly Property HasCableClampBushing As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' IsMatchingSensor is always written to the graph, even when False, and reads back as
        ''' False when the key is missing.
        ''' </summary>
        Private _isMatchingSensor As Boolean
        Public Property IsMatchingSensor As Boolean
            Get
                Return _isMatchingSensor
            End Get
            Set(ByVal value As Boolean)
                _isMatchingSensor = value
            End Set
        End Property

        ''' <summary>
        ''' The constructor creates an empty instance. ObjectGraph nests it only when its Specified
        ''' is True, and FillFromObjectGraph fills this same instance in place rather than replacing
        ''' it.
        ''' </summary>
        Private _environmentProperties As EnvironmentProperties
        Public Overloads Property EnvironmentProperties As EnvironmentProperties
            Get
                Return _environmentProperties
            End Get
            Set(ByVal value As EnvironmentProperties)
                _environmentProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Units of the calibration points and range. They are written to the graph by member name
        ''' and read back with DegF as the fallback, and a new sensor keeps the enum's zero value
        ''' until they are set.
        ''' </summary>
        Private _calibrationTemperatureUnits As EngineeringUtil.TemperatureUnits
        Public Property CalibrationTemperatureUnits As EngineeringUtil.TemperatureUnits
            Get
                Return _calibrationTemperatureUnits
            End Get
            Set(ByVal value As EngineeringUtil.TemperatureUnits)
                _calibrationTemperatureUnits = value
            End Set
        End Property

        ''' <summary>
        ''' Created empty by the constructor. The setter stores the list reference passed in, so
        ''' caller and sensor then share it. HasCalibrationData and the calibration graph read it
        ''' without a Nothing check, so it must stay a list.
        ''' </summary>
        Private _calibrationPoints As List(Of Double)
        Public Property CalibrationPoints As List(Of Double)
            Get
                Return _calibrationPoints
            End Get
            Set(ByVal value As List(Of Double))
                _calibrationPoints = value
            End Set
        End Property

        ''' <summary>
        ''' Only RTD has standard points, taken from RTDProperties with the given reference
        ''' temperature and units. Every other type gets a new empty list, so callers can add to the
        ''' result without a null check.
        ''' </summary>
        Public Shared Function GetStandardCalibrationPoints(sensorType As ISensor.SensorTypes, refTempF As Double?, tempUnit As EngineeringUtil.TemperatureUnits) As List(Of Double)
            Select Case sensorType
                Case ISensor.SensorTypes.RTD
                    Return RTDProperties.GetStandardCalibrationPoints(refTempF, tempUnit)
            End Select
            Return New List(Of Double)
        End Function

        ''' <summary>
        ''' All five tests use Or, which evaluates every operand, so both lists must be non-Nothing
        ''' even when an earlier test is already True.
        ''' </summary>
        Public ReadOnly Property HasCalibrationData As Boolean
            Get
                ' Points, the two range ends, a report interval or contacts each count, so
                ' ObjectGraph writes the CalibrationOptions block whenever any of them is set.
                Return _calibrationPoints.Count > 0 Or _calibrationRange_Start.HasValue Or _calibrationRange_End.HasValue Or _calibrationReportInterval > 0 Or _calibrationContacts.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Range ends are nullable so that "not set" differs from 0. Only set ends are written, and
        ''' a missing or empty value reads back as Nothing.
        ''' </summary>
        Private _calibrationRange_Start As Double?
        Public Property CalibrationRange_Start As Double?
            Get
                Return _calibrationRange_Start
            End Get
            Set(ByVal value As Double?)
                _calibrationRange_Start = value
            End Set
        End Property

        Private _calibrationRange_End As Double?
        Public Property CalibrationRange_End As Double?
            Get
                Return _calibrationRange_End
            End Get
            Set(ByVal value As Double?)
                _calibrationRange_End = value
            End Set
        End Property

        ''' <summary>
        ''' Zero means no interval: HasCalibrationData ignores it and the graph omits it, and
        ''' negative values behave the same way.
        ''' </summary>
        Private _calibrationReportInterval As Double
        Public Property CalibrationReportInterval As Double
            Get
                Return _calibrationReportInterval
            End Get
            Set(ByVal value As Double)
                _calibrationReportInterval = value
            End Set
        End Property

        ''' <summary>
        ''' Each contact is written with its own ObjectGraph and rebuilt through
        ''' ContactInfo.FillFromObjectGraph. Like the points list, it must not be Nothing.
        ''' </summary>
        Private _calibrationContacts As List(Of ContactInfo)
        Public Property CalibrationContacts As List(Of ContactInfo)
            Get
                Return _calibrationContacts
            End Get
            Set(ByVal value As List(Of ContactInfo))
                _calibrationContacts = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the nested options object. Units, points and contacts are always present, with
        ''' the contact array possibly empty, while range ends and the interval appear only when
        ''' set. Example: units DegC, points 100 and 200, no range, interval 0 and no contacts give
        ''' {TemperatureUnits: "DegC", CalibrationPoints: [100.0, 200.0], CalibrationContacts: []}.
        ''' Keys here carry no prefix, since the whole object sits under one prefixed key.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property CalibrationOptionsObjectGraph As JObject
            Get
                Dim calibrationOptionsGraph As New JObject
                calibrationOptionsGraph("TemperatureUnits") = CalibrationTemperatureUnits.ToString

                ' The list is serialized to JSON text and parsed back into a JArray, so each
                ' double becomes a JSON number token in the graph.
                calibrationOptionsGraph("CalibrationPoints") = JArray.Parse(JsonConvert.SerializeObject(CalibrationPoints))
                If CalibrationRange_Start.HasValue Then calibrationOptionsGraph("CalibrationRange_Start") = CalibrationRange_Start
                If CalibrationRange_End.HasValue Then calibrationOptionsGraph("CalibrationRange_End") = CalibrationRange_End
                If CalibrationReportInterval > 0 Then calibrationOptionsGraph("ReportInterval") = CalibrationReportInterval

                Dim jArrayPoints As New JArray
                For Each contact In CalibrationContacts
                    jArrayPoints.Add(contact.ObjectGraph)
                Next
                calibrationOptionsGraph("CalibrationContacts") = jArrayPoints
                Return calibrationOptionsGraph
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The parameterless form builds a standard sensor.
        ''' </summary>
        Public Sub New()
            Me.New(ISensor.SensorCategories.StandardSensor)
        End Sub

        ''' <summary>
        ''' Creates every child object and list up front, because the property getters,
        ''' HasCalibrationData and both graph methods read them without checking for Nothing. The
        ''' sensor type keeps its zero value and is not passed to InitializeSensorType here.
        ''' </summary>
        Public Sub New(sensorCategory As ISensor.SensorCategories)
            _sensorCategory = sensorCategory
            _coldEndTermination = New ColdEndTermination
            _attachingDevice = New AttachingDeviceProperties
            _calibrationPoints = New List(Of Double)
            _environmentProperties = New EnvironmentProperties
            _calibrationContacts = New List(Of ContactInfo)
        End Sub

#End Region

#Region "Public Functions"

        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Extends the base item's graph, so base keys come first and the same keyPrefix applies to
        ''' every key added here. Enum values are stored by member name, which is the form the
        ''' ParseEnum calls in FillFromObjectGraph read back.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)
                jObj(keyPrefix & "Category") = Me.SensorCategory.ToString
                jObj(keyPrefix & "SensorType") = Me.SensorType.ToString

                jObj(keyPrefix & "IsMatchingSensor") = Me.IsMatchingSensor

                ' When nothing is set, the block is skipped. FillFromObjectGraph then leaves the
                ' calibration members at their constructor defaults.
                If HasCalibrationData Then jObj(keyPrefix & "CalibrationOptions") = CalibrationOptionsObjectGraph

                ' The key is the runtime type name of the environment instance.
                ' FillFromObjectGraph looks up the name from its own instance, so both sides agree
                ' as long as the instance type is unchanged. The prefix is also passed down, so
                ' the nested keys carry it too.
                If Me.EnvironmentProperties.Specified Then jObj(keyPrefix & Me.EnvironmentProperties.GetType.Name) = Me.EnvironmentProperties.ObjectGraph(keyPrefix)

                Return jObj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Reads keys in the order ObjectGraph writes them, after the base item has filled its own.
        ''' A missing category falls back to StandardSensor and a missing type to Unknown. The type
        ''' goes through the SensorType setter, so InitializeSensorType runs before the calibration
        ''' and environment values are read.
        ''' </summary>
        Public Overloads Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            Me.SensorCategory = CType(Helper.ParseEnum(GetType(ISensor.SensorCategories),
                                                                  AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Category"),
                                                                  ISensor.SensorCategories.StandardSensor),
                                                                  ISensor.SensorCategories)
            Me.SensorType = CType(Helper.ParseEnum(GetType(ISensor.SensorTypes),
                                                                  AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SensorType"),
                                                                  ISensor.SensorTypes.Unknown),
                                                                  ISensor.SensorTypes)

            Me.IsMatchingSensor = ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "IsMatchingSensor", False))

            ' The options block is fetched as text and deserialized again into a JObject. An
            ' absent or empty block leaves all calibration members untouched.
            Dim calibrationOptionsJSON As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CalibrationOptions", String.Empty)
            If Not String.IsNullOrEmpty(calibrationOptionsJSON) Then

                Dim calibrationOptionsGraph As JObject = JsonConvert.DeserializeObject(calibrationOptionsJSON)
                If calibrationOptionsGraph IsNot Nothing Then

                    CalibrationTemperatureUnits = CType(Helper.ParseEnum(GetType(EngineeringUtil.TemperatureUnits),
                                                                          AppHelper.ParseJSONObjectValue(calibrationOptionsGraph, "TemperatureUnits"),
                                                                          EngineeringUtil.TemperatureUnits.DegF),
                                                                          EngineeringUtil.TemperatureUnits)

                    ' Each array element is read as a string, parsed with ParseDbl and appended to
                    ' the current points list, so any points already in the list stay ahead of the
                    ' loaded ones.
                    Dim sPoints As String = AppHelper.ParseJSONObjectValue(calibrationOptionsGraph, "CalibrationPoints", String.Empty)
                    If Not String.IsNullOrEmpty(sPoints) Then
                        For Each sValue As String In JArray.Parse(sPoints).Values(Of String)()
                            _calibrationPoints.Add(ParseDbl(sValue))
                        Next
                    End If

                    ' Range ends keep absent and zero apart: an empty or missing value becomes
                    ' Nothing, and anything else goes through CDbl, which throws on text that is
                    ' not a number.
                    Dim sRangeStart As String = AppHelper.ParseJSONObjectValue(calibrationOptionsGraph, "CalibrationRange_Start", Nothing)
                    If String.IsNullOrEmpty(sRangeStart) Then
                        CalibrationRange_Start = Nothing
                    Else
                        CalibrationRange_Start = CDbl(sRangeStart)
                    End If
                    Dim sRangeEnd As String = AppHelper.ParseJSONObjectValue(calibrationOptionsGraph, "CalibrationRange_End", Nothing)
                    If String.IsNullOrEmpty(sRangeEnd) Then
                        CalibrationRange_End = Nothing
                    Else
                        CalibrationRange_End = CDbl(sRangeEnd)
                    End If
                    ' The interval is trimmed and parsed with 0 as the fallback, so a missing or
                    ' unreadable value means no interval.
                    CalibrationReportInterval = ParseDbl(Trim(AppHelper.ParseJSONObjectValue(calibrationOptionsGraph, "ReportInterval", String.Empty)), 0)

                    ' Each contact object becomes a new ContactInfo filled from its own graph and
                    ' is appended, mirroring the per-contact ObjectGraph calls on write.
                    Dim sContacts As String = AppHelper.ParseJSONObjectValue(calibrationOptionsGraph, "CalibrationContacts", String.Empty)
                    If Not String.IsNullOrEmpty(sContacts) Then
                        For Each jObjValue As JObject In JArray.Parse(sContacts).Values(Of JObject)()
                            Dim newContactInfo As New ContactInfo
                            newContactInfo.FillFromObjectGraph(jObjValue)
                            _calibrationContacts.Add(newContactInfo)
                        Next
                    End If
                End If
            End If

            ' The environment key is built from the existing instance's type name. When the key is
            ' present, the nested text is deserialized and fed to that instance with the same
            ' prefix. When it is absent, the instance keeps whatever it already holds.
            Dim sEnvironmentProperties As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _environmentProperties.GetType.Name, Nothing)

            If Not String.IsNullOrEmpty(sEnvironmentProperties) Then
                Me.EnvironmentProperties.FillFromObjectGraph(CType(JsonConvert.DeserializeObject(sEnvironmentProperties), JObject), keyPrefix)
            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Environmental limits for a sensor: humidity, plus maximum temperatures at the tip,
    ''' transition and cold end, each with its own units. Each temperature is nullable so that "not
    ''' given" is distinct from zero, and units are written and read only together with their value.
    ''' </summary>
    <Serializable()>
    Public Class EnvironmentProperties
        Inherits EngineeringObject

#Region "Declarations"

        Private _highHumidity As Boolean
        Private _maxTempAtTip As Double?
        ''' <summary>
        ''' Units start as DegF, which is also the fallback when a stored value has no readable
        ''' units key.
        ''' </summary>
        Private _maxTempAtTipUnits As EngineeringUtil.TemperatureUnits = EngineeringUtil.TemperatureUnits.DegF
        Private _maxTempAtTransition As Double?
        Private _maxTempAtTransitionUnits As EngineeringUtil.TemperatureUnits = EngineeringUtil.TemperatureUnits.DegF
        Private _transitionIsHighTemp As Boolean
        Private _maxTempAtColdEnd As Double?
        Private _maxTempAtColdEndUnits As EngineeringUtil.TemperatureUnits = EngineeringUtil.TemperatureUnits.DegF

#End Region

#Region "Public Properties"

        Public Property HighHumidity As Boolean
            Get
                Return _highHumidity
            End Get
            Set(value As Boolean)
                _highHumidity = value
            End Set
        End Property

        Public Property MaxTempAtTip As Double?
            Get
                Return _maxTempAtTip
            End Get
            Set(value As Double?)
                _maxTempAtTip = value
            End Set
        End Property

        ''' <summary>
        ''' The tip limit is converted from its stored units, and the result is Nothing when no
        ''' limit is set. Example: a limit of 300 stored in DegC reads here as 572.
        ''' </summary>
        Public ReadOnly Property MaxTempAtTipF As Double?
            Get
                If _maxTempAtTip.HasValue Then
                    Return EngineeringUtil.ConvertTemp(_maxTempAtTip, _maxTempAtTipUnits, EngineeringUtil.TemperatureUnits.DegF)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property MaxTempAtTipC As Double?
            Get
                If _maxTempAtTip.HasValue Then
                    Return EngineeringUtil.ConvertTemp(_maxTempAtTip, _maxTempAtTipUnits, EngineeringUtil.TemperatureUnits.DegC)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property MaxTempAtTipUnits As EngineeringUtil.TemperatureUnits
            Get
                Return _maxTempAtTipUnits
            End Get
            Set(value As EngineeringUtil.TemperatureUnits)
                _maxTempAtTipUnits = value
            End Set
        End Property

        Public Property MaxTempAtTransition As Double?
            Get
                Return _maxTempAtTransition
            End Get
            Set(value As Double?)
                _maxTempAtTransition = value
            End Set
        End Property

        Public Property MaxTempAtTransitionUnits As EngineeringUtil.TemperatureUnits
            Get
                Return _maxTempAtTransitionUnits
            End Get
            Set(value As EngineeringUtil.TemperatureUnits)
                _maxTempAtTransitionUnits = value
            End Set
        End Property

        Public Property TransitionIsHighTemp As Boolean
            Get
                If _maxTempAtTransition.HasValue Then
                    ' Any transition limit above 500 DegF forces this to True, whatever the stored
                    ' flag says. The limit is converted from its own units before the comparison.
                    ' ObjectGraph writes only the stored flag, so lowering the limit later clears
                    ' the derived True.
                    If EngineeringUtil.ConvertTemp(_maxTempAtTransition, _maxTempAtTransitionUnits, EngineeringUtil.TemperatureUnits.DegF) > 500 Then Return True
                End If
                Return _transitionIsHighTemp
            End Get
            Set(value As Boolean)
                _transitionIsHighTemp = value
            End Set
        End Property

        Public Property MaxTempAtColdEnd As Double?
            Get
                If _maxTempAtColdEnd.HasValue Then
                    Return _maxTempAtColdEnd
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Double?)
                _maxTempAtColdEnd = value
            End Set
        End Property

        Public Property MaxTempAtColdEndUnits As EngineeringUtil.TemperatureUnits
            Get
                Return _maxTempAtColdEndUnits
            End Get
            Set(value As EngineeringUtil.TemperatureUnits)
                _maxTempAtColdEndUnits = value
            End Set
        End Property

        ''' <summary>
        ''' Sensor.ObjectGraph uses this to decide whether the environment block is written at all.
        ''' Any of the three limits, high humidity or the derived transition flag makes it True.
        ''' Because TransitionIsHighTemp can turn True from the transition limit, that limit is
        ''' already caught by the check above it.
        ''' </summary>
        Public ReadOnly Property Specified As Boolean
            Get
                If MaxTempAtTip.HasValue Then Return True
                If MaxTempAtTransition.HasValue Then Return True
                If MaxTempAtColdEnd.HasValue Then Return True
                Return HighHumidity Or TransitionIsHighTemp
            End Get
        End Property

#End Region

        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Starts from the base object's graph, then strips its identity and display keys so only
        ''' environment values sit inside the sensor's graph. JObject.Remove simply returns False
        ''' when a key is absent.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                jObj.Remove(keyPrefix & "Id")
                jObj.Remove(keyPrefix & "TypeClass")
                jObj.Remove(keyPrefix & "Name")
                jObj.Remove(keyPrefix & "UserId")
                jObj.Remove(keyPrefix & "DisplaySettings")

                ' Only True flags and set limits are written, each limit with its units. Missing
                ' keys then read back as False or Nothing.
                If HighHumidity Then jObj(keyPrefix & "HighHumidity") = HighHumidity

                If MaxTempAtTip.HasValue Then
                    jObj(keyPrefix & "MaxTempAtTip") = MaxTempAtTip.Value
                    jObj(keyPrefix & "MaxTempAtTipUnits") = MaxTempAtTipUnits.ToString
                End If

                If MaxTempAtTransition.HasValue Then
                    jObj(keyPrefix & "MaxTempAtTransition") = MaxTempAtTransition.Value
                    jObj(keyPrefix & "MaxTempAtTransitionUnits") = MaxTempAtTransitionUnits.ToString
                End If
                If _transitionIsHighTemp Then jObj(keyPrefix & "TransitionIsHighTemp") = _transitionIsHighTemp

                If MaxTempAtColdEnd.HasValue Then
                    jObj(keyPrefix & "MaxTempAtColdEnd") = MaxTempAtColdEnd.Value
                    jObj(keyPrefix & "MaxTempAtColdEndUnits") = MaxTempAtColdEndUnits.ToString
                End If
                Return jObj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Reverses ObjectGraph. Missing flags read as False. A missing limit becomes Nothing and
        ''' leaves its units as they were, while a present limit is parsed with ParseDbl and its
        ''' units default to DegF when the units key is missing.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            Me.HighHumidity = ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "HighHumidity", False))

            Dim jValue As Object = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaxTempAtTip", Nothing)
            If Not jValue Is Nothing Then
                Me.MaxTempAtTip = ParseDbl(jValue)
                Me.MaxTempAtTipUnits = CType(Helper.ParseEnum(GetType(EngineeringUtil.TemperatureUnits),
                                                                      AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaxTempAtTipUnits"),
                                                                      EngineeringUtil.TemperatureUnits.DegF),
                                                                      EngineeringUtil.TemperatureUnits)
            Else
                Me.MaxTempAtTip = Nothing
            End If

            jValue = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaxTempAtTransition", Nothing)
            If Not jValue Is Nothing Then
                Me.MaxTempAtTransition = ParseDbl(jValue)
                Me.MaxTempAtTransitionUnits = CType(Helper.ParseEnum(GetType(EngineeringUtil.TemperatureUnits),
                                                                      AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaxTempAtTransitionUnits"),
                                                                      EngineeringUtil.TemperatureUnits.DegF),
                                                                      EngineeringUtil.TemperatureUnits)
            Else
                Me.MaxTempAtTransition = Nothing
            End If

            ' This sets only the stored flag. The getter can still report True afterwards when the
            ' transition limit loaded above is over 500 DegF.
            Me.TransitionIsHighTemp = ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TransitionIsHighTemp", False))

            jValue = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaxTempAtColdEnd", Nothing)
            If Not jValue Is Nothing Then
                Me.MaxTempAtColdEnd = ParseDbl(jValue)
                Me.MaxTempAtColdEndUnits = CType(Helper.ParseEnum(GetType(EngineeringUtil.TemperatureUnits),
                                                                      AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "MaxTempAtColdEndUnits"),
                                                                      EngineeringUtil.TemperatureUnits.DegF),
                                                                      EngineeringUtil.TemperatureUnits)
            Else
                Me.MaxTempAtColdEnd = Nothing
            End If

        End Sub

    End Class

End Namespace
