' Models an engineering assembly as a typed, revisioned list of IAssemblyItem objects with
' settings, and converts it to and from Newtonsoft JObject graphs. GetAssemblyTypeByItems can
' derive a type from the kinds of items present, but the stored AssemblyType changes only through
' its setter or FillFromObjectGraph, never by editing Items. The tag number views are rebuilt from
' the items on every read. ObjectGraph writes the base graph plus type, revision, settings,
' optional items and audit info under one key prefix, and FillFromObjectGraph reads the same keys
' back, rebuilding each item from its TypeClass name.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies
    <Serializable>
    Public Class Assembly
        Inherits EngineeringObject

#Region " Enums "

        ''' <summary>
        ''' The graph stores the member name rather than the number, so renaming a member stops
        ''' saved graphs from parsing back to it, while GetAssemblyTypeCodeString relies on Unknown
        ''' being 0.
        ''' </summary>
        Public Enum AssemblyTypes As Integer
            Unknown = 0
            WELL = 1
            SENSOR = 2
            WELL_SENSOR = 3
            TUBE = 4
            TUBE_SENSOR = 5
        End Enum

#End Region

#Region " Properties "

        Private _assemblyType As AssemblyTypes
        Public Property AssemblyType As AssemblyTypes
            Get
                Return _assemblyType
            End Get
            Set(value As AssemblyTypes)
                _assemblyType = value
            End Set
        End Property

        Private _settings As AssemblySettings
        Public Property Settings As AssemblySettings
            Get
                Return _settings
            End Get
            Set(value As AssemblySettings)
                _settings = value
            End Set
        End Property

        ''' <summary>
        ''' Reads through to the settings object, so it needs Settings to be non-null; the
        ''' constructors always create one.
        ''' </summary>
        Public ReadOnly Property DisplaySettings As DisplaySettings
            Get
                Return _settings.Display
            End Get
        End Property

        Private _currentRevision As Integer
        Public Property CurrentRevision As Integer
            Get
                Return Me._currentRevision
            End Get
            Set(value As Integer)
                Me._currentRevision = value
            End Set
        End Property
        ''' <summary>
        ''' Integer results are converted to String implicitly. For revision 7, the short form gives
        ''' "7" and the long form gives "07"; revision 0 gives "Original" in the long form; revision
        ''' 12 gives "12" in both.
        ''' </summary>
        Public ReadOnly Property CurrentRevisionString(shortFormat As Boolean) As String
            Get
                If shortFormat Then
                    Return Me._currentRevision
                Else
                    If Me._currentRevision = 0 Then
                        Return "Original"
                    ElseIf Me._currentRevision < 10 Then
                        Return "0" & Me._currentRevision
                    Else
                        Return Me._currentRevision
                    End If
                End If
            End Get
        End Property

        Private _items As List(Of IAssemblyItem)
        Public Property Items As List(Of IAssemblyItem)
            Get
                Return _items
            End Get
            Set(value As List(Of IAssemblyItem))
                _items = value
            End Set
        End Property
        ''' <summary>
        ''' Builds a new list on each read, in item order, so changes to it do not affect Items.
        ''' </summary>
        Public ReadOnly Property ItemIds As List(Of Integer)
            Get
                Return (From x As IAssemblyItem In _items Select x.Id).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Matches the end of each item's full type name and returns the first hit, or Nothing if
        ''' there is none; a short name can also match any longer class name ending with the same
        ''' text.
        ''' </summary>
        Public Function GetItemByTypeClassName(assemblyItemTypeClassName As String) As IAssemblyItem
            Return _items.Find(Function(obj As IAssemblyItem) obj.GetType().ToString().EndsWith(assemblyItemTypeClassName))
        End Function

        ''' <summary>
        ''' Wells take precedence over tubes, and either is combined with sensors. For example, a
        ''' thermowell, a protection tube and a sensor give WELL_SENSOR, because the tube flag is
        ''' never checked once a well is seen. An empty list, or one with none of the three kinds,
        ''' gives Unknown.
        ''' </summary>
        Public Shared Function GetAssemblyTypeByItems(items As List(Of IAssemblyItem)) As AssemblyTypes
            If items.Count > 0 Then
                Dim hasWells As Boolean = False
                Dim hasTubes As Boolean = False
                Dim hasSensors As Boolean = False
                For Each i As IAssemblyItem In items
                    If TypeOf i Is Thermowell Then
                        hasWells = True
                    ElseIf TypeOf i Is ProtectionTube Then
                        hasTubes = True
                    ElseIf TypeOf i Is Sensor Then
                        hasSensors = True
                    End If
                Next
                If hasWells Then
                    If hasSensors Then
                        Return AssemblyTypes.WELL_SENSOR
                    Else
                        Return AssemblyTypes.WELL
                    End If
                ElseIf hasTubes Then
                    If hasSensors Then
                        Return AssemblyTypes.TUBE_SENSOR
                    Else
                        Return AssemblyTypes.TUBE
                    End If
                ElseIf hasSensors Then
                    Return AssemblyTypes.SENSOR
                End If
            End If
            Return AssemblyTypes.Unknown
        End Function

        ''' <summary>
        ''' Keyed by each item's TypeName(True) text. Dictionary.Add throws if two tagged items give the
        ''' same key. Items with no tag numbers are left out.
        ''' </summary>
        Public ReadOnly Property TagNumbers As Dictionary(Of String, List(Of String))
            Get
                Dim tags As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
                With Me
                    For Each obj In ._items
                        If obj.TaggingProperties.TagNumbers.Count > 0 Then
                            tags.Add(obj.TypeName(True), obj.TaggingProperties.TagNumbers)
                        End If
                    Next
                End With
                Return tags
            End Get
        End Property
        Public ReadOnly Property TagNumbersList As List(Of String)
            Get
                ' Returns the same tags without the "{LBL}" label entries.
                Return Me.TagNumbersList(False)
            End Get
        End Property
        ''' <summary>
        ''' With labels, each group is preceded by its key prefixed with "{LBL}". For example, key
        ''' "Thermowell" with tags A and B gives "{LBL}Thermowell", "A", "B".
        ''' </summary>
        Public ReadOnly Property TagNumbersList(includeLabels As Boolean) As List(Of String)
            Get
                Dim tags As List(Of String) = New List(Of String)
                ' Rebuilds TagNumbers on every read, so the duplicate-key exception described
                ' there can also surface here.
                For Each kvp As KeyValuePair(Of String, List(Of String)) In Me.TagNumbers
                    If includeLabels Then
                        tags.Add("{LBL}" & kvp.Key)
                    End If
                    tags.AddRange(kvp.Value)
                Next
                Return tags
            End Get
        End Property
        ''' <summary>
        ''' Scans every tag of every item, including items that TagNumbers would skip, and 0 means
        ''' no limit. With limit 5 and tags of lengths 4, 8 and 10, max becomes 4, then 8 (because 4
        ''' &lt;= 5), and then stays 8 because 8 &gt; 5; it returns 8.
        ''' </summary>
        Public ReadOnly Property TagNumberMaxChars(limit As Integer) As Integer
            Get
                Dim max As Integer = 0
                Dim tags As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
                With Me
                    For Each obj In ._items
                        For Each t As String In obj.TaggingProperties.TagNumbers
                            ' And and Or are not short-circuiting here, so both sides are always
                            ' evaluated. This has no side effects.
                            If t.Length > max And (limit = 0 Or max <= limit) Then
                                max = t.Length
                            End If
                        Next
                    Next
                End With
                Return max
            End Get
        End Property

        Public ReadOnly Property DrawingEnabled As Boolean
            Get
                Return GetDrawingEnabled(_assemblyType)
            End Get
        End Property
        ''' <summary>
        ''' Returns True for every defined type except Unknown.
        ''' </summary>
        Public Shared Function GetDrawingEnabled(assemblyType As AssemblyTypes)
            Select Case assemblyType
                Case AssemblyTypes.TUBE, AssemblyTypes.TUBE_SENSOR, AssemblyTypes.WELL, AssemblyTypes.WELL_SENSOR, AssemblyTypes.SENSOR
                    Return True
                Case Else
                    Return False
            End Select
        End Function

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Both shorter constructors chain to the (id, name) form, so every instance starts with
        ''' its settings and item list created.
        ''' </summary>
        Sub New()
            Me.New(0)
        End Sub
        Sub New(id As Integer)
            Me.New(id, String.Empty)
        End Sub
        Sub New(id As Integer, name As String)
            MyBase.New(id, name)
            Me._settings = New AssemblySettings
            Me._items = New List(Of IAssemblyItem)
        End Sub

#End Region

#Region " Methods "

        Public Shared Function GetAssemblyTypeCodeString(assemblyType As AssemblyTypes, includeUnkown As Boolean) As String
            ' Comparing to 0 tests for Unknown. For example, WELL_SENSOR gives "WELL_SENSOR", and
            ' Unknown gives "Unknown" only when includeUnkown is True, otherwise an empty string.
            If assemblyType <> 0 Or includeUnkown Then
                Return assemblyType.ToString
            End If
            Return String.Empty
        End Function

#Region " OBJECTGRAPH "

        ''' <summary>
        ''' All ObjectGraph overloads end in the (keyPrefix, withAssemblyItems) form; the default
        ''' uses no prefix and includes the items.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(True)
            End Get
        End Property
        Public Overloads ReadOnly Property ObjectGraph(withAssemblyItems As Boolean) As JObject
            Get
                Return Me.ObjectGraph(String.Empty, withAssemblyItems)
            End Get
        End Property
        Public Overloads Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                Return Me.ObjectGraph(keyPrefix, True)
            End Get
        End Property
        Public Overloads ReadOnly Property ObjectGraph(keyPrefix As String, withAssemblyItems As Boolean) As Newtonsoft.Json.Linq.JObject
            Get
                ' The assembly keys are written onto the base object's graph, so a base key with
                ' the same name would be replaced.
                Dim jBase As JObject = MyBase.ObjectGraph(keyPrefix)
                With Me
                    jBase(keyPrefix & "AssemblyType") = ._assemblyType.ToString
                    jBase(keyPrefix & "CurrentRevision") = ._currentRevision
                    ' The settings graph is nested under one prefixed key, and its own keys carry
                    ' no prefix.
                    jBase(keyPrefix & "Settings") = ._settings.ObjectGraph
                    If withAssemblyItems Then
                        Dim jItems As JArray = New JArray
                        ' The loop variable is typed AssemblyItem, so every entry in Items must
                        ' convert to that class, or the loop throws. Each item receives the same
                        ' prefix.
                        For Each obj As AssemblyItem In ._items
                            jItems.Add(obj.ObjectGraph(keyPrefix))
                        Next
                        jBase(keyPrefix & "Items") = jItems
                    End If

                    ' Audit fields go into a nested object, but their keys still carry the prefix,
                    ' matching what FillFromObjectGraph reads.
                    Dim jAudit As JObject = New JObject
                    jAudit(keyPrefix & "CreatedById") = .CreatedBy.Id
                    jAudit(keyPrefix & "CreatedByName") = .CreatedBy.Name
                    ' A missing creation or update time is written as an empty string rather than
                    ' null.
                    jAudit(keyPrefix & "CreatedWhen") = If(Not .CreatedWhen Is Nothing, .CreatedWhen.ToString, String.Empty)
                    jAudit(keyPrefix & "UpdatedById") = .UpdatedBy.Id
                    jAudit(keyPrefix & "UpdatedByName") = .UpdatedBy.Name
                    jAudit(keyPrefix & "UpdatedWhen") = If(Not .UpdatedWhen Is Nothing, .UpdatedWhen.ToString, String.Empty)
                    jBase(keyPrefix & "AuditInfo") = jAudit
                End With
                Return jBase
            End Get
        End Property
        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub
        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
            ' The base fields are filled first, then the keys written by ObjectGraph are read in
            ' the same layout.
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            With Me
                ' A missing or unparsable type name falls back to Unknown instead of throwing.
                ._assemblyType = Helper.ParseEnum(GetType(AssemblyTypes), _
                                             AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyType"), _
                                             AssemblyTypes.Unknown)
                ._currentRevision = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CurrentRevision"))

                ' Fills the existing settings object in place; if the key is absent, the current
                ' settings are kept.
                Dim jSets As JObject = jObj(keyPrefix & "Settings")
                If Not jSets Is Nothing Then
                    ._settings.FillFromObjectGraph(jSets, String.Empty)
                End If

                ' Parsed items are appended to the current list, which is not cleared first, so
                ' filling twice duplicates items.
                Dim jItems As JArray = jObj(keyPrefix & "Items")
                If Not jItems Is Nothing Then
                    For Each jObjItem As JObject In jItems
                        ' TypeClass is resolved only within the LANDAVEL.Apps assembly. A name
                        ' that does not resolve to a concrete IAssemblyItem throws and stops the
                        ' fill; items added before it stay in the list.
                        Dim t As Type = Type.GetType(AppHelper.ParseJSONObjectValue(jObjItem, keyPrefix & "TypeClass") & ", LANDAVEL.Apps")
                        If t Is Nothing OrElse Not GetType(IAssemblyItem).IsAssignableFrom(t) OrElse t.IsAbstract OrElse t.IsInterface Then
                            Throw New InvalidOperationException("Unsupported assembly item type.")
                        End If
                        ' Needs a public parameterless constructor on the resolved type. The
                        ' following FillFromObjectGraph call is late-bound through Object.
                        Dim o As Object = Activator.CreateInstance(t)
                        o.FillFromObjectGraph(jObjItem, keyPrefix)
                        ._items.Add(o)
                    Next
                End If

                ' If the audit block is absent, the current audit values are left as they are. Ids
                ' and names are trimmed, and Nothing is passed as the default for the dates.
                Dim jAudit As JObject = jObj(keyPrefix & "AuditInfo")
                If Not jAudit Is Nothing Then
                    .CreatedBy.Id = Trim(AppHelper.ParseJSONObjectValue(jAudit, keyPrefix & "CreatedById", String.Empty))
                    .CreatedBy.Name = Trim(AppHelper.ParseJSONObjectValue(jAudit, keyPrefix & "CreatedByName", String.Empty))
                    .CreatedWhen = TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(jAudit, keyPrefix & "CreatedWhen", Nothing), Nothing)
                    .UpdatedBy.Id = Trim(AppHelper.ParseJSONObjectValue(jAudit, keyPrefix & "UpdatedById", String.Empty))
                    .UpdatedBy.Name = Trim(AppHelper.ParseJSONObjectValue(jAudit, keyPrefix & "UpdatedByName", String.Empty))
                    .UpdatedWhen = TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(jAudit, keyPrefix & "UpdatedWhen", Nothing), Nothing)
                End If
            End With
        End Sub

#End Region

#End Region

    End Class

End Namespace
