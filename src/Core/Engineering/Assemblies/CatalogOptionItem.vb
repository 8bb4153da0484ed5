' Holds one selectable catalog option: its Code, display names, catalog symbol, grouping,
' free-text Description, a list of Details and a dictionary of extra attributes. CatalogOption
' reads the symbol, Details and Description to build option codes. ObjectGraph writes the item to
' a JObject under an optional key prefix and skips empty optional texts; FillFromObjectGraph reads
' the same prefixed keys back.
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies
    <Serializable>
    Public Class CatalogOptionItem

        Public Property Code As String
        Public Property Name As String
        Public ReadOnly Property Name(withoutStd As Boolean) As String
            Get
                Dim _n As String = _name
                If withoutStd Then
                    TextUtil.Replace(_n, " (Std)", String.Empty)
                    TextUtil.Replace(_n, "(Std)", String.Empty)
                End If
                Return _n
            End Get
        End Property
        ''' <summary>
        ''' Setting a symbol also copies it into Code when Code is empty, so New CatalogOptionItem()
        ''' followed by CatalogSymbol = "2" ends with Code "2". The constructors write the backing
        ''' field directly and do not make this copy.
        ''' </summary>
        Public Property CatalogSymbol As String
            Get
                Return _catalogSymbol
            End Get
            Set(ByVal value As String)
                _catalogSymbol = value
                If String.IsNullOrEmpty(_code) Then _code = value
            End Set
        End Property
        Private _catalogSymbol As String
        Public Property GroupName As String
        Public Property SelectionGroup As Integer
        Public Property ShortName As String
        Public Property Description As String
        Public Property ShortDescription As String
        Public Property SortIndex As Integer
        ''' <summary>
        ''' Whenever this list is non-empty, CatalogOption.OptionValue and XCodeDetails use it in
        ''' place of Description.
        ''' </summary>
        Public Property Details As New List(Of String)
        Public Sub AppendDetail(detail As String)
            _details.Add(detail)
        End Sub
        Public Property Attributes As New Dictionary(Of String, Object)
        ''' <summary>
        ''' A missing key returns String.Empty, not Nothing.
        ''' </summary>
        Public Function GetAttribute(key As String) As Object
            Return GetAttribute(key, String.Empty)
        End Function
        Public Function GetAttribute(key As String, def As Object) As Object
            If _attributes.ContainsKey(key) Then
                Return _attributes(key)
            Else
                Return def
            End If
        End Function
        ''' <summary>
        ''' Adds the key or overwrites its value, so repeated updates do not fail on a duplicate
        ''' key.
        ''' </summary>
        Public Sub UpdateAttribute(key As String, value As Object)
            If Not _attributes.ContainsKey(key) Then
                _attributes.Add(key, value)
            Else
                _attributes(key) = value
            End If
        End Sub

        ''' <summary>
        ''' Every shorter constructor chains to the five-argument one with empty strings. Code,
        ''' Name, CatalogSymbol, GroupName and ShortName therefore start as String.Empty, while
        ''' Description and ShortDescription start as Nothing.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub
        Public Sub New(code As String)
            Me.New(code, String.Empty)
        End Sub
        Public Sub New(code As String, catalogSymbol As String)
            Me.New(code, String.Empty, catalogSymbol, String.Empty, String.Empty)
        End Sub
        Public Sub New(code As String, groupName As String, catalogSymbol As String)
            Me.New(code, groupName, catalogSymbol, String.Empty, String.Empty)
        End Sub
        Public Sub New(code As String, groupName As String, catalogSymbol As String, name As String, shortName As String)
            _code = code
            _name = name
            _catalogSymbol = catalogSymbol
            _groupName = groupName
            _shortName = shortName
        End Sub

        Public ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Code, Name, CatalogSymbol and SelectionGroup are always written. GroupName, ShortName,
        ''' Description and ShortDescription are written only when non-empty, and Attributes only
        ''' when present, as a JSON string inside the object rather than a nested object. Details
        ''' and SortIndex are not written.
        ''' </summary>
        Public ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                Dim jObj As JObject = New JObject
                jObj.Remove("Id")
                jObj(keyPrefix & "Code") = Me.Code
                jObj(keyPrefix & "Name") = Me.Name
                jObj(keyPrefix & "CatalogSymbol") = Me.CatalogSymbol
                If Not String.IsNullOrEmpty(Me.GroupName) Then jObj(keyPrefix & "GroupName") = Me.GroupName
                jObj(keyPrefix & "SelectionGroup") = Me.SelectionGroup
                If Not String.IsNullOrEmpty(Me.ShortName) Then jObj(keyPrefix & "ShortName") = Me.ShortName
                If Not String.IsNullOrEmpty(Me.Description) Then jObj(keyPrefix & "Description") = Me.Description
                If Not String.IsNullOrEmpty(Me.ShortDescription) Then jObj(keyPrefix & "ShortDescription") = Me.ShortDescription
                If Me.Attributes.Count > 0 Then jObj(keyPrefix & "Attributes") = Newtonsoft.Json.JsonConvert.SerializeObject(Me.Attributes)
                Return jObj
            End Get
        End Property

        Public Sub FillFromObjectGraph(ByVal jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Reads the same prefixed keys ObjectGraph writes; Attributes arrive as the JSON text
        ''' stored there and are deserialized into a dictionary of the field's own type. Fields are
        ''' assigned directly, so the CatalogSymbol setter's copy into Code does not run.
        ''' </summary>
        Public Sub FillFromObjectGraph(ByVal jObj As JObject, keyPrefix As String)
            _code = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Code")
            _name = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Name")
            _catalogSymbol = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CatalogSymbol")
            _groupName = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "GroupName")
            _selectionGroup = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SelectionGroup")
            _shortName = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ShortName")
            _description = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Description")
            _shortDescription = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ShortDescription")
            Dim attributes As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Attributes")
            If Not String.IsNullOrEmpty(attributes) Then
                _attributes = Newtonsoft.Json.JsonConvert.DeserializeObject(attributes, _attributes.GetType)
            End If
        End Sub

    End Class
End Namespace
