' Models a sales quote request and two shopping-cart types, and converts each one to and from
' Newtonsoft JSON object graphs whose keys can carry an optional prefix. QuoteRequest holds header
' fields, addresses, a contact, drawing info and a flat list of QuoteRequestItem. It rebuilds its
' per-assembly groupings from that list on every read instead of storing them.
' QuoteRequestCartAssembly owns a list of QuoteRequestCartItem, and both cart classes match
' entries by assembly id or assembly item id rather than by the base Id. In every class,
' ObjectGraph starts from the BusinessObject graph, drops some base keys and adds its own, while
' FillFromObjectGraph runs the base fill first and then reads the same keys back.
Imports System.Collections.Generic
Imports System.Security.Permissions
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering

Namespace Core.Sales

    ''' <summary>
    ''' The Items list is the only collection this class stores; ItemsByAssemblyId, Assemblies,
    ''' AssemblyIds and HasAssembly are all computed from it on each access.
    ''' </summary>
    <Serializable>
    Public Class QuoteRequest
        Inherits BusinessObject

        ''' <summary>
        ''' Status is serialized by member name, and Pending is the value used on fill when the
        ''' stored name cannot be parsed.
        ''' </summary>
        Public Enum RequestStatus
            Pending = 0
            Submitted = 1
            Closed = 2
        End Enum

        Private _status As RequestStatus
        Public Property Status As RequestStatus
            Get
                Return _status
            End Get
            Set(value As RequestStatus)
                _status = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the member name, e.g. Submitted gives "Submitted", which is the same form
        ''' ObjectGraph writes; a value with no named member, such as CType(5, RequestStatus), gives
        ''' "5".
        ''' </summary>
        Public Shared Function GetStatusString(status As RequestStatus) As String
            Return status.ToString
        End Function

        Private _quoteNumber As String
        Public Property QuoteNumber As String
            Get
                Return _quoteNumber
            End Get
            Set(value As String)
                _quoteNumber = value
            End Set
        End Property

        Private _associatedId As Integer
        Public Property AssociatedId As Integer
            Get
                Return _associatedId
            End Get
            Set(value As Integer)
                _associatedId = value
            End Set
        End Property

        Private _associatedQuoteNumber As String
        Public Property AssociatedQuoteNumber As String
            Get
                Return _associatedQuoteNumber
            End Get
            Set(value As String)
                _associatedQuoteNumber = value
            End Set
        End Property

        Private _associatedQuoteRequestInfo As String
        Public Property AssociatedQuoteRequestInfo As String
            Get
                Return _associatedQuoteRequestInfo
            End Get
            Set(value As String)
                _associatedQuoteRequestInfo = value
            End Set
        End Property

        ''' <summary>
        ''' Created up front because ObjectGraph and FillFromObjectGraph call into this object
        ''' directly without checking for Nothing; the same holds for the ship address, contact and
        ''' drawing info.
        ''' </summary>
        Private _billAddress As AddressInfo = New AddressInfo
        Public Property BillAddress As AddressInfo
            Get
                Return _billAddress
            End Get
            Set(value As AddressInfo)
                _billAddress = value
            End Set
        End Property

        Private _shipAddress As AddressInfo = New AddressInfo
        Public Property ShipAddress As AddressInfo
            Get
                Return _shipAddress
            End Get
            Set(value As AddressInfo)
                _shipAddress = value
            End Set
        End Property

        Private _contact As ContactInfo = New ContactInfo
        Public Property Contact As ContactInfo
            Get
                Return _contact
            End Get
            Set(value As ContactInfo)
                _contact = value
            End Set
        End Property

        Private _deliveryTimeframe As String
        Public Property DeliveryTimeframe As String
            Get
                Return _deliveryTimeframe
            End Get
            Set(value As String)
                _deliveryTimeframe = value
            End Set
        End Property

        Private _drawingInfo As DrawingInfo = New DrawingInfo
        Public Property DrawingInfo As DrawingInfo
            Get
                Return _drawingInfo
            End Get
            Set(value As DrawingInfo)
                _drawingInfo = value
            End Set
        End Property

        Private _items As List(Of QuoteRequestItem) = New List(Of QuoteRequestItem)
        Public Property Items As List(Of QuoteRequestItem)
            Get
                Return _items
            End Get
            Set(value As List(Of QuoteRequestItem))
                _items = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the first item whose AssemblyItem.Id matches, or Nothing when none does; every
        ''' item checked must have AssemblyItem set, since the lambda reads it.
        ''' </summary>
        Public Function GetItem(assemblyItemId As Integer) As QuoteRequestItem
            Return _items.Find(Function(x) x.AssemblyItem.Id = assemblyItemId)
        End Function
        ''' <summary>
        ''' Groups items by their assembly item's AssemblyId, keeping list order within a group;
        ''' e.g. items with assembly ids 3, 5, 3 give {3: [first, third], 5: [second]}.
        ''' </summary>
        Public ReadOnly Property ItemsByAssemblyId As Dictionary(Of Integer, List(Of QuoteRequestItem))
            Get
                Dim output As Dictionary(Of Integer, List(Of QuoteRequestItem)) = New Dictionary(Of Integer, List(Of QuoteRequestItem))
                For Each itm As QuoteRequestItem In _items
                    Dim aId As Integer = itm.AssemblyItem.AssemblyId
                    ' The guard creates a group's list only on first sight of an id, so
                    ' Dictionary.Add never meets a duplicate key.
                    If (Not output.ContainsKey(aId)) Then
                        output.Add(aId, New List(Of QuoteRequestItem))
                    End If
                    output(aId).Add(itm)
                Next
                Return output
            End Get
        End Property
        ''' <summary>
        ''' Built fresh on every read, so changes made to a returned QuoteRequestAssembly are not
        ''' kept on this request.
        ''' </summary>
        Public ReadOnly Property Assemblies As List(Of QuoteRequestAssembly)
            Get
                Dim output As List(Of QuoteRequestAssembly) = New List(Of QuoteRequestAssembly)
                ' Distinct makes sure one assembly is produced per assembly id, however many items
                ' share it.
                For Each aId As Integer In (From x In _items Select x.AssemblyItem.AssemblyId).ToList.Distinct
                    Dim assembly As QuoteRequestAssembly = New QuoteRequestAssembly
                    ' FindAll returns a new list holding references to the same QuoteRequestItem
                    ' objects, so editing an item through an assembly edits it here too.
                    assembly.Items = _items.FindAll(Function(obj) obj.AssemblyItem.AssemblyId = aId)
                    output.Add(assembly)
                Next
                Return output
            End Get
        End Property
        ''' <summary>
        ''' Rebuilds Assemblies on each call and matches on the assembly's Assembly.Id, returning
        ''' Nothing when no assembly matches.
        ''' </summary>
        Public Function GetAssembly(assemblyId As Integer) As QuoteRequestAssembly
            Return Assemblies.Find(Function(obj) obj.Assembly.Id = assemblyId)
        End Function
        ''' <summary>
        ''' Keys are each assembly's Assembly.Id, and the values are ids taken from Assembly.Items,
        ''' not from this request's own items; the ContainsKey guard merges ids when two assemblies
        ''' share a key.
        ''' </summary>
        Public ReadOnly Property AssemblyIds As Dictionary(Of Integer, List(Of Integer))
            Get
                Dim output As Dictionary(Of Integer, List(Of Integer)) = New Dictionary(Of Integer, List(Of Integer))
                For Each assembly As QuoteRequestAssembly In Assemblies
                    Dim aId As Integer = assembly.Assembly.Id
                    If (Not output.ContainsKey(aId)) Then
                        output.Add(aId, New List(Of Integer))
                    End If
                    For Each itm As IAssemblyItem In assembly.Assembly.Items
                        output(aId).Add(itm.Id)
                    Next
                Next
                Return output
            End Get
        End Property
        ''' <summary>
        ''' As the Default property this is read with indexer syntax, e.g. request(3) is True when
        ''' any item's assembly item has AssemblyId 3.
        ''' </summary>
        Default Public ReadOnly Property HasAssembly(ByVal assemblyId As Integer) As Boolean
            Get
                Return _items.Exists(Function(obj) obj.AssemblyItem.AssemblyId = assemblyId)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Builds on the base graph, then adds every field of this class, with keyPrefix applied to
        ''' each key, including keys inside nested objects.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim output As JObject = MyBase.ObjectGraph(keyPrefix)
                ' The base Name entry is dropped, so quote request graphs carry no Name key.
                output.Remove(keyPrefix & "Name")
                ' Written as the enum name, which the ParseEnum call in FillFromObjectGraph reads
                ' back.
                output.Item(keyPrefix & "Status") = _status.ToString
                output.Item(keyPrefix & "QuoteNumber") = _quoteNumber
                output.Item(keyPrefix & "AssociatedId") = _associatedId
                output.Item(keyPrefix & "AssociatedQuoteNumber") = _associatedQuoteNumber
                output.Item(keyPrefix & "AssociatedQuoteRequestInfo") = _associatedQuoteRequestInfo
                ' Nested graphs are embedded as child JObjects built with the same prefix.
                output.Item(keyPrefix & "BillAddress") = _billAddress.ObjectGraph(keyPrefix)
                output.Item(keyPrefix & "ShipAddress") = _shipAddress.ObjectGraph(keyPrefix)
                output.Item(keyPrefix & "Contact") = _contact.ObjectGraph(keyPrefix)
                output.Item(keyPrefix & "DeliveryTimeframe") = _deliveryTimeframe
                output.Item(keyPrefix & "DrawingInfo") = _drawingInfo.ObjectGraph(keyPrefix)

                'items
                Dim arItems As JArray = New JArray
                ' The array keeps _items order, and the fill appends elements in array order, so
                ' item order survives a round trip.
                For Each itm As QuoteRequestItem In _items
                    arItems.Add(itm.ObjectGraph(keyPrefix))
                Next
                output.Item(keyPrefix & "Items") = arItems

                ' Audit values sit in their own AuditInfo object, and their keys carry the prefix
                ' too, so the fill reads them from that object with the same prefix.
                Dim oAudit As JObject = New JObject
                oAudit.Item(keyPrefix & "CreatedBy") = CreatedBy.Id
                ' An empty string stands for no value here, and the fill hands this text to
                ' TextUtil.ParseDate.
                oAudit.Item(keyPrefix & "CreatedWhen") = If(CreatedWhen.HasValue, CreatedWhen.ToString, String.Empty)
                oAudit.Item(keyPrefix & "UpdatedBy") = UpdatedBy.Id
                oAudit.Item(keyPrefix & "UpdatedWhen") = If(UpdatedWhen.HasValue, UpdatedWhen.ToString, String.Empty)
                output.Item(keyPrefix & "AuditInfo") = oAudit

                Return output
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' The base fill runs first so the base fields are set before this class reads its own keys
        ''' from the same object.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' Falls back to Pending when the Status value does not parse as a RequestStatus name.
            _status = [Shenker].Library.Utilities.Helper.ParseEnum(GetType(RequestStatus), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Status"), RequestStatus.Pending)
            ' String fields are trimmed, so " Q-100 " is stored as "Q-100".
            _quoteNumber = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "QuoteNumber", String.Empty))
            _associatedId = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssociatedId"))
            _associatedQuoteNumber = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssociatedQuoteNumber", String.Empty))
            _associatedQuoteRequestInfo = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssociatedQuoteRequestInfo", String.Empty))
            ' The nested value is read as text and reparsed into a JObject before the nested
            ' object fills itself from it.
            _billAddress.FillFromObjectGraph(JObject.Parse(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "BillAddress", (New JObject).ToString)))
            _shipAddress.FillFromObjectGraph(JObject.Parse(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ShipAddress", (New JObject).ToString)))
            _contact.FillFromObjectGraph(JObject.Parse(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Contact", (New JObject).ToString)))
            _deliveryTimeframe = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "DeliveryTimeframe", String.Empty))
            ' Each nested object defaults to an empty JSON object, so JObject.Parse still gets
            ' valid input when its key is absent.
            _drawingInfo.FillFromObjectGraph(JObject.Parse(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "DrawingInfo", (New JObject).ToString)))
            ' A missing Items key gives Nothing and leaves the list as is; parsed items are added
            ' to whatever _items already holds rather than replacing it.
            Dim arItems As JArray = jObj.Item(keyPrefix & "Items")
            If (Not arItems Is Nothing) Then
                ' Every array element must be a JSON object for this loop's conversion to JObject.
                For Each itm As JObject In arItems
                    Dim item As QuoteRequestItem = New QuoteRequestItem
                    item.FillFromObjectGraph(itm, keyPrefix)
                    _items.Add(item)
                Next
            End If

            ' When AuditInfo is absent, the audit fields keep the values they had before this
            ' call.
            Dim oAudit As JObject = jObj.Item(keyPrefix & "AuditInfo")
            If (Not oAudit Is Nothing) Then
                CreatedBy.Id = Trim(AppHelper.ParseJSONObjectValue(oAudit, keyPrefix & "CreatedBy", String.Empty))
                CreatedWhen = [Shenker].Library.Utilities.TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(oAudit, keyPrefix & "CreatedWhen", Nothing))
                UpdatedBy.Id = Trim(AppHelper.ParseJSONObjectValue(oAudit, keyPrefix & "UpdatedBy", String.Empty))
                UpdatedWhen = [Shenker].Library.Utilities.TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(oAudit, keyPrefix & "UpdatedWhen", Nothing))
            End If
        End Sub

        ''' <summary>
        ''' Chains to the id constructor with an empty id.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub
        Public Sub New(ByVal id As String)
            MyBase.New(id)
        End Sub
    End Class

    ''' <summary>
    ''' A cart line that names an assembly item by id and quantity, optionally carrying the full
    ''' item object.
    ''' </summary>
    <Serializable>
    Public Class QuoteRequestCartItem
        Inherits BusinessObject
        Implements IEquatable(Of QuoteRequestCartItem)

        ''' <summary>
        ''' Equality uses AssemblyItemId alone, so two cart items with the same item id but
        ''' different quantity or AssemblyId are equal; UpdateItem matches entries the same way.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As QuoteRequestCartItem) As Boolean Implements IEquatable(Of QuoteRequestCartItem).Equals
            Return AssemblyItemId = other.AssemblyItemId
        End Function

        Private _assemblyId As Integer
        Public Property AssemblyId As Integer
            Get
                Return _assemblyId
            End Get
            Set(value As Integer)
                _assemblyId = value
            End Set
        End Property
        Private _assemblyItemId As Integer
        Public Property AssemblyItemId As Integer
            Get
                Return _assemblyItemId
            End Get
            Set(value As Integer)
                _assemblyItemId = value
            End Set
        End Property
        Private _quantity As Integer
        Public Property Quantity As Integer
            Get
                Return _quantity
            End Get
            Set(value As Integer)
                _quantity = value
            End Set
        End Property
        ''' <summary>
        ''' Stays Nothing until it is set or filled from a graph that contains an AssemblyItem
        ''' value.
        ''' </summary>
        Private _assemblyItem As IAssemblyItem
        Public Property AssemblyItem As IAssemblyItem
            Get
                Return _assemblyItem
            End Get
            Set(value As IAssemblyItem)
                _assemblyItem = value
            End Set
        End Property
        Private _assemblySettings As AssemblySettings
        Public Property AssemblySettings As AssemblySettings
            Get
                Return _assemblySettings
            End Get
            Set(value As AssemblySettings)
                _assemblySettings = value
            End Set
        End Property

        ''' <summary>
        ''' Uses zero for both ids; AssemblySettings is always created, while AssemblyItem is left
        ''' Nothing.
        ''' </summary>
        Public Sub New()
            Me.New(0, 0)
        End Sub
        Public Sub New(ByVal assemblyItemId As Integer, ByVal assemblyId As Integer)
            _assemblyItemId = assemblyItemId
            _assemblyId = assemblyId
            _assemblySettings = New AssemblySettings
        End Sub

        <XmlIgnore>
        Public ReadOnly Property ObjectGraph() As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' Drops the base Id, Name, UserId and Description keys; AssemblySettings is not written to
        ''' this graph, so it is not restored by the matching fill.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim output As JObject = MyBase.ObjectGraph(keyPrefix)
                output.Remove(keyPrefix & "Id")
                output.Remove(keyPrefix & "Name")
                output.Remove(keyPrefix & "UserId")
                output.Remove(keyPrefix & "Description")
                output.Item(keyPrefix & "AssemblyItemId") = _assemblyItemId
                output.Item(keyPrefix & "AssemblyId") = _assemblyId
                output.Item(keyPrefix & "Quantity") = _quantity
                output.Item(keyPrefix & "Notes") = Notes
                ' The cast requires the stored item to be an AssemblyItem; the nested graph is
                ' built without the prefix, and the key holds JSON null when no item is set.
                output.Item(keyPrefix & "AssemblyItem") = If(IsNothing(_assemblyItem), Nothing, CType(_assemblyItem, AssemblyItem).ObjectGraph)
                Return output
            End Get
        End Property


        Public Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Reads back the keys written by ObjectGraph, using the same prefix for the scalar values.
        ''' </summary>
        Public Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            _assemblyItemId = [Shenker].Library.Utilities.TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyItemId"))
            _assemblyId = [Shenker].Library.Utilities.TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyId"))
            _quantity = [Shenker].Library.Utilities.TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Quantity"))
            Notes = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Notes")
            ' A missing or empty AssemblyItem value skips the block and leaves _assemblyItem
            ' unchanged.
            Dim sAssemblyItem As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyItem")
            If (Not String.IsNullOrEmpty(sAssemblyItem)) Then
                ' TypeClass is read without the prefix, matching the unprefixed nested graph that
                ' ObjectGraph writes.
                Dim oAssemblyItem As JObject = JObject.Parse(sAssemblyItem)
                ' The TypeClass name is joined with ", LANDAVEL.Apps" so Type.GetType looks the
                ' type up in that assembly rather than only the calling one.
                Dim itemType As Type = Type.GetType(AppHelper.ParseJSONObjectValue(oAssemblyItem, "TypeClass") & ", LANDAVEL.Apps")
                ' Rejects a resolved type that does not implement IAssemblyItem or is abstract
                ' before any instance is created.
                If (Not itemType Is Nothing) AndAlso (Not GetType(IAssemblyItem).IsAssignableFrom(itemType) OrElse itemType.IsAbstract) Then
                    Throw New InvalidOperationException("Unsupported assembly item type: " & itemType.FullName)
                End If
                ' CreateInstance needs a public parameterless constructor on the resolved type.
                Dim itm As Object = Activator.CreateInstance(itemType)
                ' Because itm is typed Object, this call is late-bound and resolved at run time
                ' against the created type.
                itm.FillFromObjectGraph(oAssemblyItem)
                _assemblyItem = itm
            End If
        End Sub

    End Class
    ''' <summary>
    ''' A cart entry for one assembly that holds its settings, revision, type and the cart items
    ''' chosen from it.
    ''' </summary>
    <Serializable>
    Public Class QuoteRequestCartAssembly
        Inherits BusinessObject
        Implements IEquatable(Of QuoteRequestCartAssembly)

        ''' <summary>
        ''' Equality uses AssemblyId alone, so two cart assemblies for the same assembly compare
        ''' equal whatever items they hold.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As QuoteRequestCartAssembly) As Boolean Implements IEquatable(Of QuoteRequestCartAssembly).Equals
            Return AssemblyId = other.AssemblyId
        End Function

        ''' <summary>
        ''' The String property is backed by an Integer field, so each get and set converts through
        ''' VB's implicit conversion, e.g. setting "4" stores 4.
        ''' </summary>
        Private _itemIndex As Integer
        Public Property ItemIndex As String
            Get
                Return _itemIndex
            End Get
            Set(value As String)
                _itemIndex = value
            End Set
        End Property
        Private _assemblyId As Integer
        Public Property AssemblyId As Integer
            Get
                Return _assemblyId
            End Get
            Set(value As Integer)
                _assemblyId = value
            End Set
        End Property

        Private _assemblyName As String
        Public Property AssemblyName As String
            Get
                Return _assemblyName
            End Get
            Set(value As String)
                _assemblyName = value
            End Set
        End Property

        Private _assemblyType As Assembly.AssemblyTypes
        Public Property AssemblyType As Assembly.AssemblyTypes
            Get
                Return _assemblyType
            End Get
            Set(value As Assembly.AssemblyTypes)
                _assemblyType = value
            End Set
        End Property

        Private _assemblyCurrentRevision As Integer
        Public Property AssemblyCurrentRevision As Integer
            Get
                Return _assemblyCurrentRevision
            End Get
            Set(value As Integer)
                _assemblyCurrentRevision = value
            End Set
        End Property

        Private _assemblySettings As AssemblySettings
        Public Property AssemblySettings As AssemblySettings
            Get
                Return _assemblySettings
            End Get
            Set(value As AssemblySettings)
                _assemblySettings = value
            End Set
        End Property

        ''' <summary>
        ''' Created by the constructor, so UpdateItem and the fill can add to it without a null
        ''' check.
        ''' </summary>
        Private _items As List(Of QuoteRequestCartItem)
        Public Property Items As List(Of QuoteRequestCartItem)
            Get
                Return _items
            End Get
            Set(value As List(Of QuoteRequestCartItem))
                _items = value
            End Set
        End Property
        ''' <summary>
        ''' Replaces the entry with the same AssemblyItemId in place, otherwise appends; e.g. with
        ''' item ids [4, 7, 9], an update for 7 replaces position 1, while one for 5 is added as a
        ''' fourth entry.
        ''' </summary>
        Public Sub UpdateItem(itm As QuoteRequestCartItem)
            Dim itemFound As Boolean = False
            Dim iIndex As Integer = 0
            For Each i As QuoteRequestCartItem In _items
                If (i.AssemblyItemId = itm.AssemblyItemId) Then
                    itemFound = True
                    Exit For
                End If
                ' iIndex counts the entries passed, so after Exit For it holds the matched
                ' position.
                iIndex = iIndex + 1
            Next
            If itemFound Then
                ' RemoveAt followed by Insert at the same index keeps the entry's position in the
                ' list.
                _items.RemoveAt(iIndex)
                _items.Insert(iIndex, itm)
            Else
                _items.Add(itm)
            End If
        End Sub
        ''' <summary>
        ''' Projects each cart item's AssemblyItem in list order; an entry is Nothing where that
        ''' cart item has no item object.
        ''' </summary>
        Public ReadOnly Property AssemblyItems As List(Of IAssemblyItem)
            Get
                Dim output As List(Of IAssemblyItem) = New List(Of IAssemblyItem)
                For Each i As QuoteRequestCartItem In _items
                    output.Add(i.AssemblyItem)
                Next
                Return output
            End Get
        End Property

        Public Sub New()
            Me.New(0)
        End Sub
        ''' <summary>
        ''' AssemblySettings and Items are always created here, so later code can use them directly.
        ''' </summary>
        Public Sub New(ByVal assemblyId As Integer)
            _assemblyId = assemblyId
            _assemblySettings = New AssemblySettings
            _items = New List(Of QuoteRequestCartItem)
        End Sub

        <XmlIgnore>
        Public ReadOnly Property ObjectGraph() As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property
        <XmlIgnore>
        Public ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                ' Drops the base Id, UserId and Name keys but keeps Description, unlike the cart
                ' item graph.
                Dim output As JObject = MyBase.ObjectGraph(keyPrefix)
                output.Remove(keyPrefix & "Id")
                output.Remove(keyPrefix & "UserId")
                output.Remove(keyPrefix & "Name")
                output.Item(keyPrefix & "ItemIndex") = _itemIndex
                output.Item(keyPrefix & "AssemblyId") = _assemblyId
                output.Item(keyPrefix & "AssemblyName") = _assemblyName
                output.Item(keyPrefix & "AssemblyCurrentRevision") = AssemblyCurrentRevision
                ' Written as the enum name, and the fill falls back to Unknown when the name does
                ' not parse.
                output.Item(keyPrefix & "AssemblyType") = _assemblyType.ToString
                ' Settings and items are nested with the same prefix, which the fill passes back
                ' when reading them.
                output.Item(keyPrefix & "AssemblySettings") = AssemblySettings.ObjectGraph(keyPrefix)

                'items
                Dim arItems As JArray = New JArray
                For Each itm As QuoteRequestCartItem In _items
                    arItems.Add(itm.ObjectGraph(keyPrefix))
                Next
                output.Item(keyPrefix & "Items") = arItems

                Return output
            End Get
        End Property
        Public Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        Public Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' ParseInt yields an integer that is then stored through the String ItemIndex
            ' property.
            ItemIndex = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ItemIndex"))
            AssemblyId = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyId"))
            AssemblyName = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyName", String.Empty))
            AssemblyCurrentRevision = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyCurrentRevision"))
            AssemblyType = [Shenker].Library.Utilities.Helper.ParseEnum(GetType(Assembly.AssemblyTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyType"), Assembly.AssemblyTypes.Unknown)
            ' Settings are filled into the existing AssemblySettings object only when the key is
            ' present.
            Dim oAssemblySettings As JObject = jObj.Item(keyPrefix & "AssemblySettings")
            If (Not oAssemblySettings Is Nothing) Then
                AssemblySettings.FillFromObjectGraph(oAssemblySettings, keyPrefix)
            End If
            ' Parsed items are appended through Items to any items already held, in array order.
            Dim arItems As JArray = jObj.Item(keyPrefix & "Items")
            If (Not arItems Is Nothing) Then
                For Each oItem As JObject In arItems
                    Dim item As QuoteRequestCartItem = New QuoteRequestCartItem
                    item.FillFromObjectGraph(oItem, keyPrefix)
                    Items.Add(item)
                Next
            End If
        End Sub

    End Class

End Namespace
