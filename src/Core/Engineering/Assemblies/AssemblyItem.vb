' Holds an engineering assembly's identity, revision, drawing rules, chosen catalog options,
' free-text custom options, tagging data and customer data, and turns them into a part number
' string and a JSON object graph. The catalog comes from GetCatalogOptions and GetCatalogInfo,
' whose base versions return empty results, so the part number and the CatalogOptions output stay
' empty unless a derived type overrides them. ObjectGraph writes the state under keys that can
' carry a prefix, and FillFromObjectGraph reads the same prefixed keys back. Selected options
' travel separately through SelectedOptionsObjectGraph and FillOptionsFromObjectGraph, and the
' latter must be given the catalog list to match stored codes against.
Imports System.Reflection
Imports System.Text
Imports LANDAVEL.Apps
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies

    <Serializable()> Public Class AssemblyItem
        Inherits EngineeringObject
        Implements IAssemblyItem
#Region "Declarations"
        Private _assemblyId As Integer
        Private _assemblyName As String
        Private _revision As Integer
        ''' <summary>
        ''' Created in the (id, name) constructor, which every other constructor reaches, and
        ''' replaced as a whole by FillFromObjectGraph; SetDrawingRule, GetDrawingRule and
        ''' ObjectGraph read it directly.
        ''' </summary>
        Private _drawingRules As JObject
        ''' <summary>
        ''' Starts empty; FillOptionsFromObjectGraph appends to it without clearing, so filling
        ''' twice keeps the earlier entries as well.
        ''' </summary>
        Private _selectedOptions As List(Of CatalogOptionItem) = New List(Of CatalogOptionItem)
        ''' <summary>
        ''' Free text kept apart from the catalog options; it is trimmed and wrapped as an extra
        ''' option entry only when the selection is serialized.
        ''' </summary>
        Private _customOptions As String
        Private _taggingProperties As AssemblyItemTaggingProperties = New AssemblyItemTaggingProperties
        Private _customerInfo As AssemblyItemCustomerInfo = New AssemblyItemCustomerInfo
#End Region

#Region "Properties"
        Public Property AssemblyId As Integer Implements IAssemblyItem.AssemblyId
            Get
                Return _assemblyId
            End Get
            Set(ByVal Value As Integer)
                _assemblyId = Value
            End Set
        End Property
        Public Property AssemblyName As String Implements IAssemblyItem.AssemblyName
            Get
                Return _assemblyName
            End Get
            Set(ByVal Value As String)
                _assemblyName = Value
            End Set
        End Property
        Public Property Revision As Integer Implements IAssemblyItem.Revision
            Get
                Return _revision
            End Get
            Set(ByVal value As Integer)
                _revision = value
            End Set
        End Property
        ''' <summary>
        ''' The shortForm argument is not used; the text after the last dot of the runtime type's
        ''' full name is returned, so a derived class reports its own class name.
        ''' </summary>
        Public Overridable ReadOnly Property TypeName(ByVal shortForm As Boolean) As String Implements IAssemblyItem.TypeName
            Get
                Return TextUtil.RightFromLast(Me.GetType.ToString, ".")
            End Get
        End Property
        ''' <summary>
        ''' Always False here; it is Overridable so a derived type can report otherwise.
        ''' </summary>
        Public Overridable ReadOnly Property CanBeDrawn As Boolean Implements IAssemblyItem.CanBeDrawn
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' The key is first treated as a JSON path by SelectToken, so a match anywhere in the rules
        ''' is replaced in place. Otherwise the key is added as a top-level property, so a dotted
        ''' path that matches nothing becomes one property whose name contains the dots.
        ''' </summary>
        Public Sub SetDrawingRule(ByVal key As String, ByVal value As Object) Implements IAssemblyItem.SetDrawingRule
            Dim keyToken As JToken = _drawingRules.SelectToken(key)
            If keyToken IsNot Nothing Then
                keyToken.Replace(value)
            Else
                _drawingRules(key) = value
            End If
        End Sub
        ''' <summary>
        ''' The lookup goes through AppHelper.ParseJSONObjectValue, and defaultValue is passed along
        ''' with the key.
        ''' </summary>
        Public Function GetDrawingRule(ByVal key As String, ByVal defaultValue As Object) As Object Implements IAssemblyItem.GetDrawingRule
            Return AppHelper.ParseJSONObjectValue(_drawingRules, key, defaultValue)
        End Function
        ''' <summary>
        ''' Shorthand that passes String.Empty as the default value.
        ''' </summary>
        Public Function GetDrawingRule(ByVal key As String) As Object
            Return GetDrawingRule(key, String.Empty)
        End Function
        Public Property SelectedOptions As List(Of CatalogOptionItem) Implements IAssemblyItem.SelectedOptions
            Get
                Return _selectedOptions
            End Get
            Set(ByVal value As List(Of CatalogOptionItem))
                _selectedOptions = value
            End Set
        End Property
        ''' <summary>
        ''' True as soon as Find locates any selected option whose GroupName equals groupName; an
        ''' empty selection gives False.
        ''' </summary>
        Public ReadOnly Property HasSelectedOptionByGroup(ByVal groupName As String) As Boolean
            Get
                Dim i As CatalogOptionItem = _selectedOptions.Find(Function(obj) obj.GroupName = groupName)
                If i IsNot Nothing Then Return True
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Always False here; derived types can override it.
        ''' </summary>
        Public Overridable ReadOnly Property AllOptionsSelected As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Builds the stored form of the selection: each catalog option drops CatalogSymbol,
        ''' GroupName and Description, because FillOptionsFromObjectGraph looks options up again by
        ''' Code and takes those values from the catalog.
        ''' </summary>
        Public ReadOnly Property SelectedOptionsObjectGraph As JArray
            Get
                Dim selectedOptionsJSON As New JArray
                For Each i As CatalogOptionItem In Me.SelectedOptions
                    Dim io As JObject = i.ObjectGraph
                    io.Remove("CatalogSymbol")
                    io.Remove("GroupName")
                    io.Remove("Description")
                    selectedOptionsJSON.Add(io)
                Next
                ' Any custom text is appended last as one extra entry that keeps Description and
                ' drops Name instead, because Description is what FillOptionsFromObjectGraph
                ' copies back into CustomOptions.
                Dim customOptionsItem As CatalogOptionItem = GetCustomOptionsCatalogOptionItem(Me)
                If customOptionsItem IsNot Nothing Then
                    Dim io As JObject = customOptionsItem.ObjectGraph
                    io.Remove("CatalogSymbol")
                    io.Remove("GroupName")
                    io.Remove("Name")
                    selectedOptionsJSON.Add(io)
                End If
                Return selectedOptionsJSON
            End Get
        End Property
        ''' <summary>
        ''' Reads the keyPrefix &amp; "SelectedOptions" value as JSON array text and rebuilds the
        ''' selection from it; a missing or empty value leaves the current selection unchanged.
        ''' </summary>
        Public Sub FillOptionsFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String, ByVal optionsList As List(Of CatalogOptionItem))
            Dim selectedOptionsString As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SelectedOptions")
            If Not String.IsNullOrEmpty(selectedOptionsString) Then
                For Each so As JObject In JsonConvert.DeserializeObject(selectedOptionsString)
                    Dim item As New CatalogOptionItem
                    item.FillFromObjectGraph(so)
                    ' Entries without a Code are skipped. The other entries serve only as search
                    ' keys: the instance added is the one found in optionsList, so the catalog's
                    ' symbol and description take the place of whatever was stored.
                    If Not String.IsNullOrEmpty(item.Code) Then
                        If item.Code <> "CustomOptions" Then
                            Dim options_item As CatalogOptionItem = CatalogOption.GetCatalogOptionItemByCode(optionsList, item.Code)
                            If Not String.IsNullOrEmpty(options_item.Code) Then Me.SelectedOptions.Add(options_item)
                        Else
                            ' The custom-options entry is not added to SelectedOptions; its
                            ' Description restores the free text instead.
                            Me.CustomOptions = item.Description
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Collects the CatalogSymbol of each selected option in list order; the custom options are
        ''' not included.
        ''' </summary>
        Public Shared Function GetSelectedOptionsCatalogSymbols(ByVal aItem As IAssemblyItem) As List(Of String)
            Dim items As New List(Of String)
            For Each i As CatalogOptionItem In aItem.SelectedOptions
                items.Add(i.CatalogSymbol)
            Next
            Return items
        End Function
        ''' <summary>
        ''' Joins the symbols with no separator, so symbols A, B and C give ABC.
        ''' </summary>
        Public Shared Function GetSelectedOptionsCatalogSymbolsString(ByVal aItem As IAssemblyItem) As String
            Return TextUtil.JoinFromListOfString(GetSelectedOptionsCatalogSymbols(aItem), String.Empty)
        End Function
        ''' <summary>
        ''' Same list joined with the given delimiter, so ", " gives A, B, C.
        ''' </summary>
        Public Shared Function GetSelectedOptionsCatalogSymbolsString(ByVal aItem As IAssemblyItem, ByVal delimiter As String) As String
            Return TextUtil.JoinFromListOfString(GetSelectedOptionsCatalogSymbols(aItem), delimiter)
        End Function
        Public Property CustomOptions As String Implements IAssemblyItem.CustomOptions
            Get
                Return _customOptions
            End Get
            Set(ByVal value As String)
                _customOptions = value
            End Set
        End Property
        ''' <summary>
        ''' Trim turns Nothing into an empty string, so both null and whitespace-only text return
        ''' Nothing. Otherwise the new item carries the trimmed text in Description.
        ''' </summary>
        Public Shared Function GetCustomOptionsCatalogOptionItem(ByVal aItem As IAssemblyItem) As CatalogOptionItem
            Dim options As String = Trim(aItem.CustomOptions)
            If Not String.IsNullOrEmpty(options) Then
                Dim i As New CatalogOptionItem("CustomOptions", "CustomOptions", "X")
                i.Description = options
                Return i
            Else
                Return Nothing
            End If
        End Function
        Public Property TaggingProperties As AssemblyItemTaggingProperties Implements IAssemblyItem.TaggingProperties
            Get
                Return _taggingProperties
            End Get
            Set(ByVal Value As AssemblyItemTaggingProperties)
                _taggingProperties = Value
            End Set
        End Property
        Public Property CustomerInfo As AssemblyItemCustomerInfo Implements IAssemblyItem.CustomerInfo
            Get
                Return _customerInfo
            End Get
            Set(ByVal Value As AssemblyItemCustomerInfo)
                _customerInfo = Value
            End Set
        End Property
        ''' <summary>
        ''' Builds the number from GetCatalogOptions on each read; in the base class that list is
        ''' empty, so the result is an empty string.
        ''' </summary>
        Public ReadOnly Property LANDAVELPartNumber As String Implements IAssemblyItem.LANDAVELPartNumber
            Get
                Return LANDAVELPartNumber(GetCatalogOptions())
            End Get
        End Property
        ''' <summary>
        ''' Appends each option's CatalogSymbolString in list order, with a brace before the first
        ''' and after the last member of a dotted sub-group. For example, ids 1, 2.1 and 2.2 with
        ''' symbols A, B and C give A{BC} when 2.1 and 2.2 share the prefix taken before the dot. A
        ''' lone dotted id gets both braces.
        ''' </summary>
        Public ReadOnly Property LANDAVELPartNumber(ByVal catalogOptions As List(Of CatalogOption)) As String
            Get
                Dim i As New StringBuilder
                Dim contents As New List(Of String)
                For Each opt As CatalogOption In catalogOptions
                    Dim catalogOptionSubGroupName As String = opt("; ")
                    i.Append(If(GetSubCatalogOptionIsFirst(opt.Id, catalogOptions), "{", String.Empty))
                    i.Append(opt.CatalogSymbolString)
                    i.Append(If(GetSubCatalogOptionIsLast(opt.Id, catalogOptions), "}", String.Empty))
                    ' Non-empty sub-group names are collected and added after all the symbols,
                    ' each preceded by "; ".
                    If Not String.IsNullOrEmpty(catalogOptionSubGroupName) Then contents.Add(catalogOptionSubGroupName)
                Next
                Dim pnString As String = i.ToString
                If contents.Count > 0 Then pnString &= "; " & TextUtil.JoinFromListOfString(contents, "; ")
                Return pnString
            End Get
        End Property
        ''' <summary>
        ''' True only for a dotted id that comes first, in list order, among the options whose ids
        ''' start with its prefix from TextUtil.LeftTo; ids without a dot never open a group.
        ''' </summary>
        Private Function GetSubCatalogOptionIsFirst(ByVal optionId As String, ByVal allOptions As List(Of CatalogOption)) As Boolean
            If optionId.Contains(".") Then
                Dim testID As String = TextUtil.LeftTo(optionId, ".", True)
                Dim subOptions As List(Of CatalogOption) = allOptions.FindAll(Function(opt) opt.Id.StartsWith(testID))
                Dim testIndex As Integer = subOptions.FindIndex(Function(opt) opt.Id = optionId)
                If testIndex = 0 Then Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Mirrors GetSubCatalogOptionIsFirst: True when the id is the last of those matches in
        ''' list order.
        ''' </summary>
        Private Function GetSubCatalogOptionIsLast(ByVal optionId As String, ByVal allOptions As List(Of CatalogOption)) As Boolean
            If optionId.Contains(".") Then
                Dim testID As String = TextUtil.LeftTo(optionId, ".", True)
                Dim subOptions As List(Of CatalogOption) = allOptions.FindAll(Function(opt) opt.Id.StartsWith(testID))
                Dim testIndex As Integer = subOptions.FindIndex(Function(opt) opt.Id = optionId)
                If testIndex = subOptions.Count - 1 Then Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Any uppercase X anywhere in the part number, including one inside a longer symbol, adds
        ''' the notice text styled with the Alert class through TextUtil.ApplyStyleClass.
        ''' </summary>
        Public ReadOnly Property LANDAVELPartNumberString As String
            Get
                Dim i As String = LANDAVELPartNumber
                If i.Contains("X") Then
                    Return i & TextUtil.ApplyStyleClass(" - Call LANDAVEL", "Alert")
                End If
                Return i
            End Get
        End Property
        Public Overridable Function GetCatalogInfo() As CatalogInfo Implements IAssemblyItem.GetCatalogInfo
            'Override in child if possible to handle
            Return New CatalogInfo
        End Function
        Public Overridable Function GetCatalogOptions() As List(Of CatalogOption) Implements IAssemblyItem.GetCatalogOptions
            'Override in child if possible to handle
            Return New List(Of CatalogOption)
        End Function
        Public Function GetCatalogOptionsDelimitedString(ByVal delimiter As String, ByVal forExport As Boolean) As String Implements IAssemblyItem.GetCatalogOptionsDelimitedString
            Return GetCatalogOptionsDelimitedString(GetCatalogOptions, delimiter, forExport)
        End Function
        ''' <summary>
        ''' Drops every item whose CatalogSymbol is X$ and assigns the filtered list back to each
        ''' option's Items, so the objects passed in are changed. It then joins each option's
        ''' ExportString with the delimiter. The forExport argument is not used here.
        ''' </summary>
        Public Function GetCatalogOptionsDelimitedString(ByVal catalogOptions As List(Of CatalogOption), ByVal delimiter As String, ByVal forExport As Boolean) As String
            Dim items As New List(Of String)
            For Each opt As CatalogOption In catalogOptions
                With opt
                    .Items = .Items.FindAll(Function(x) x.CatalogSymbol <> "X$")
                    items.Add(.ExportString)
                End With
            Next
            Dim s As String = TextUtil.JoinFromListOfString(items, delimiter)
            Return s
        End Function
        ''' <summary>
        ''' Emits one object with Id and Value per catalog option; any exception returns an empty
        ''' array, so ObjectGraph can still finish.
        ''' </summary>
        Public Function GetCatalogOptionsJSON() As JArray Implements IAssemblyItem.GetCatalogOptionsJSON
            Try
                Dim list As New JArray
                For Each opt As CatalogOption In GetCatalogOptions()
                    Dim item As New JObject
                    item.Item("Id") = opt.Id
                    item.Item("Value") = opt.OptionValue
                    list.Add(item)
                Next
                Return list
            Catch ex As Exception
                Return New JArray
            End Try
        End Function
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Every constructor ends in the (id, name) overload, which is the only place _drawingRules
        ''' is created.
        ''' </summary>
        Public Sub New()
            Me.New(0)
        End Sub
        Public Sub New(id As Integer)
            Me.New(id, String.Empty)
        End Sub
        Public Sub New(ByVal id As Integer, ByVal name As String)
            MyBase.New(id, name)
            _drawingRules = New JObject
        End Sub
#End Region

#Region "Functions"
        ''' <summary>
        ''' Unprefixed form, so every key is written as its bare name.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' Base Name is removed. DrawingRules is written as JSON text, and only when there are
        ''' rules. LANDAVELPartNumber and CatalogOptions are output only, since FillFromObjectGraph
        ''' does not read them back.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                Dim graph As JObject = MyBase.ObjectGraph(keyPrefix)
                graph.Remove(keyPrefix & "Name")
                graph.Item(keyPrefix & "AssemblyId") = Me.AssemblyId
                ' A Nothing AssemblyName is written as an empty string.
                graph.Item(keyPrefix & "AssemblyName") = If(Me.AssemblyName, String.Empty)
                graph.Item(keyPrefix & "Revision") = Me.Revision
                ' Computed through GetCatalogOptions each time the graph is built.
                graph.Item(keyPrefix & "LANDAVELPartNumber") = Me.LANDAVELPartNumber
                graph.Item(keyPrefix & "TaggingProperties") = Me.TaggingProperties.ObjectGraph(keyPrefix)
                graph.Item(keyPrefix & "CustomerInfo") = Me.CustomerInfo.ObjectGraph(keyPrefix)
                ' Notes is left out when empty; FillFromObjectGraph defaults a missing Notes to an
                ' empty string, so both cases read back the same.
                If Not String.IsNullOrEmpty(Me.Notes) Then graph.Item(keyPrefix & "Notes") = Me.Notes
                If _drawingRules.HasValues Then graph.Item(keyPrefix & "DrawingRules") = _drawingRules.ToString
                graph.Item(keyPrefix & "CatalogOptions") = Me.GetCatalogOptionsJSON
                Return graph
            End Get
        End Property
        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' Base fields are filled first and then this class's fields, using the same prefixed keys
        ''' that ObjectGraph writes.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' AssemblyId is converted from the trimmed text with CInt, while Revision goes through
            ' TextUtil.ParseInt.
            Me.AssemblyId = CInt(Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyId", String.Empty)))
            Me.AssemblyName = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyName", String.Empty))
            Me.Revision = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Revision"))
            Dim taggingPropertiesString As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TaggingProperties", Nothing)
            ' Tagging and customer data are filled into the existing instances only when their key
            ' has text; otherwise the current objects stay as they are.
            If Not String.IsNullOrEmpty(taggingPropertiesString) Then Me.TaggingProperties.FillFromObjectGraph(JsonConvert.DeserializeObject(taggingPropertiesString), keyPrefix)
            Dim customerInfoString As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CustomerInfo", Nothing)
            If Not String.IsNullOrEmpty(customerInfoString) Then Me.CustomerInfo.FillFromObjectGraph(JsonConvert.DeserializeObject(customerInfoString), keyPrefix)
            Me.Notes = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Notes", String.Empty))
            ' Replaces the whole rules object. A missing key falls back to the text of an empty
            ' JObject, so the field becomes an empty rules object, which ObjectGraph then leaves
            ' out.
            _drawingRules = JObject.Parse(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "DrawingRules", (New JObject).ToString))
        End Sub
#End Region

    End Class

End Namespace
