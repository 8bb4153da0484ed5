Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.Linq

Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports Shenker.Library.Utilities

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Core.Sales
    ''' <summary>
    ''' Groups the quote request lines that belong to one assembly. The assembly itself is not
    ''' stored; it is rebuilt from the items each time it is read.
    ''' </summary>
    <Serializable()> _
    Public Class QuoteRequestAssembly
        Inherits BusinessObject
        Implements IEquatable(Of QuoteRequestAssembly)

        Private _itemIndex As Integer
        Private _assemblyCurrentRevision As Integer

        Private _items As List(Of QuoteRequestItem) = New List(Of QuoteRequestItem)

        ''' <summary>
        ''' Two instances are equal when their rebuilt assemblies share an Id, which comes from the
        ''' first item's AssemblyId. other must not be Nothing, because its Assembly is read
        ''' directly.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As QuoteRequestAssembly) As Boolean Implements IEquatable(Of QuoteRequestAssembly).Equals
            Return Assembly.Id = other.Assembly.Id
        End Function

        ''' <summary>
        ''' The property is exposed as String but stored in an Integer field, so VB converts the
        ''' value in both directions. Setting text that is not a whole number fails that conversion.
        ''' </summary>
        Public Property ItemIndex As String
            Get
                Return _itemIndex
            End Get
            Set(ByVal value As String)
                _itemIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a new Assembly on every call, so changes made to the result are not kept. With
        ''' no items the result is an empty Assembly. Otherwise Id and Settings come from the first
        ''' item, and AssemblyType is derived from the AssemblyItems of all items.
        ''' </summary>
        Public ReadOnly Property Assembly As Assembly
            Get
                Dim ret As Assembly = New Assembly

                If _items.Count > 0 Then
                    Dim lst As List(Of IAssemblyItem) = (From i As QuoteRequestItem In _items Select i.AssemblyItem).ToList

                    ret.Id = lst.Item(0).AssemblyId
                    ret.AssemblyType = Assembly.GetAssemblyTypeByItems(lst)
                    ret.Items = lst
                    ret.Settings = _items.Item(0).AssemblySettings
                End If

                Return ret
            End Get
        End Property

        Public Property AssemblyCurrentRevision As Integer
            Get
                Return _assemblyCurrentRevision
            End Get
            Set(ByVal value As Integer)
                _assemblyCurrentRevision = value
            End Set
        End Property
        Public Property Items() As List(Of QuoteRequestItem)
            Get
                Return _items
            End Get
            Set(ByVal value As List(Of QuoteRequestItem))
                _items = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the first item whose AssemblyItem.Id matches itm's and keeps its position, or
        ''' appends itm if none matches. Example: with ids A, B, C, an update for B replaces index 1
        ''' and gives A, B', C.
        ''' </summary>
        Public Sub UpdateItem(ByVal itm As QuoteRequestItem)
            Dim found As Boolean = False, index As Integer = 0
            For Each ritm As QuoteRequestItem In _items
                If ritm.AssemblyItem.Id = itm.AssemblyItem.Id Then
                    found = True : Exit For
                Else
                    index += 1
                End If
            Next

            If found Then
                _items.RemoveAt(index)
                _items.Insert(index, itm)
            Else
                _items.Add(itm)
            End If
        End Sub

        <XmlIgnore()> _
        Public Overloads ReadOnly Property ObjectGraph() As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        <XmlIgnore()> _
        Public Overloads ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                ' Starts from the base graph and drops its identity keys, which an assembly group
                ' does not carry. Items are written with the same keyPrefix, so the nested keys
                ' match what FillFromObjectGraph reads back.
                Dim JObj As JObject = MyBase.ObjectGraph(keyPrefix)
                JObj.Remove(keyPrefix & "Id")
                JObj.Remove(keyPrefix & "UserId")
                JObj.Remove(keyPrefix & "Name")
                JObj.Item(keyPrefix & "ItemIndex") = _itemIndex

                Dim jItems As JArray = New JArray
                For Each itm In _items
                    jItems.Add(itm.ObjectGraph(keyPrefix))
                Next
                JObj.Item(keyPrefix & "Items") = jItems

                Return JObj
            End Get
        End Property

        Public Overloads Sub FillFromObjectGraph(ByVal jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub
        Public Overloads Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            Me.ItemIndex = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ItemIndex"))
            ' Parsed items are appended to the current Items list, which is not cleared first, so
            ' filling the same instance twice doubles its items.
            Dim jItems As JArray = jObj.Item(keyPrefix & "Items")
            If jItems IsNot Nothing Then
                For Each itm As JObject In jItems
                    Dim itr As QuoteRequestItem = New QuoteRequestItem
                    itr.FillFromObjectGraph(itm, keyPrefix)

                    Me.Items.Add(itr)
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Represents one requested line of a quote: a part number and quantity tied to an assembly
    ''' item and to the settings used to describe it.
    ''' </summary>
    <Serializable()> _
    Public Class QuoteRequestItem
        Inherits BusinessObject

        Private _quoteRequestId As Integer
        Private _partNumber As String
        Private _quantity As Double

        ''' <summary>
        ''' Both fields start as fresh instances, so CatalogPartNumber and Description can be read
        ''' before anything is assigned.
        ''' </summary>
        Private _assemblyItem As IAssemblyItem = New AssemblyItem
        Private _assemblySettings As AssemblySettings = New AssemblySettings

        Public Property QuoteRequestId As Integer
            Get
                Return _quoteRequestId
            End Get
            Set(ByVal value As Integer)
                _quoteRequestId = value
            End Set
        End Property
        Public Property PartNumber As String
            Get
                Return _partNumber
            End Get
            Set(ByVal value As String)
                _partNumber = value
            End Set
        End Property
        Public ReadOnly Property CatalogPartNumber As String
            Get
                Return _assemblyItem.LANDAVELPartNumber
            End Get
        End Property
        Public Property Quantity As Double
            Get
                Return _quantity
            End Get
            Set(ByVal value As Double)
                _quantity = value
            End Set
        End Property
        Public Property AssemblyItem() As IAssemblyItem
            Get
                Return _assemblyItem
            End Get
            Set(ByVal value As IAssemblyItem)
                _assemblyItem = value
            End Set
        End Property

        Public Property AssemblySettings() As AssemblySettings
            Get
                Return _assemblySettings
            End Get
            Set(ByVal value As AssemblySettings)
                _assemblySettings = value
            End Set
        End Property

        ''' <summary>
        ''' The text depends on the display mode held in AssemblySettings, so changing the settings
        ''' changes the description.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return _assemblyItem.Description(_assemblySettings.Display)
            End Get
        End Property

        <XmlIgnore()> _
        Public Overloads ReadOnly Property ObjectGraph() As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        <XmlIgnore()> _
        Public Overloads ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                ' Drops the base identity keys and adds this item's own fields. CatalogPartNumber
                ' and Description are computed values written for readers of the graph, and
                ' FillFromObjectGraph does not read them back.
                Dim JObj As JObject = MyBase.ObjectGraph(keyPrefix)
                JObj.Remove(keyPrefix & "Id")
                JObj.Remove(keyPrefix & "Name")
                JObj.Remove(keyPrefix & "UserId")

                JObj.Item(keyPrefix & "QuoteRequestId") = _quoteRequestId
                JObj.Item(keyPrefix & "AssemblySettings") = _assemblySettings.ObjectGraph(keyPrefix)
                JObj.Item(keyPrefix & "PartNumber") = _partNumber
                JObj.Item(keyPrefix & "CatalogPartNumber") = CatalogPartNumber
                JObj.Item(keyPrefix & "Description") = Description
                JObj.Item(keyPrefix & "Quantity") = _quantity
                JObj.Item(keyPrefix & "Notes") = Notes
                ' The item is cast to the concrete AssemblyItem class to reach its ObjectGraph, so
                ' any other IAssemblyItem implementation raises InvalidCastException here. The
                ' nested graph is written without a keyPrefix.
                JObj.Item(keyPrefix & "AssemblyItem") = If(IsNothing(AssemblyItem), Nothing, CType(AssemblyItem, AssemblyItem).ObjectGraph)

                Return JObj
            End Get
        End Property

        Public Overloads Sub FillFromObjectGraph(ByVal jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub
        Public Overloads Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            _quoteRequestId = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "QuoteRequestId"))
            ' When the AssemblySettings key is missing, the fallback is the text of an empty
            ' JObject, so JObject.Parse still receives valid JSON.
            _assemblySettings.FillFromObjectGraph(JObject.Parse(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblySettings", New JObject().ToString)), keyPrefix)
            _partNumber = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "PartNumber")
            _quantity = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Quantity"))
            Notes = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Notes")

            ' The assembly item is optional. When present, it is rebuilt as the concrete type
            ' named in its TypeClass key rather than as the default AssemblyItem.
            Dim jProduct As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AssemblyItem")
            If Not String.IsNullOrEmpty(jProduct) Then
                Dim jProductObj As JObject = JObject.Parse(jProduct)

                ' The type name is qualified with the LANDAVEL.Apps assembly. Type.GetType returns
                ' Nothing for a name it cannot resolve. The guard only rejects resolved types that
                ' do not implement IAssemblyItem, and a Nothing type makes
                ' Activator.CreateInstance throw.
                Dim TypeClass As Type = Type.GetType(AppHelper.ParseJSONObjectValue(jProductObj, "TypeClass") & ", LANDAVEL.Apps")
                If TypeClass IsNot Nothing AndAlso Not GetType(IAssemblyItem).IsAssignableFrom(TypeClass) Then
                    Throw New InvalidCastException("TypeClass does not implement IAssemblyItem.")
                End If
                Dim AssemblyItem As Object = Activator.CreateInstance(TypeClass)
                ' This is a late-bound call on Object. It reads keys without a prefix, which
                ' matches the unprefixed graph written by ObjectGraph.
                AssemblyItem.FillFromObjectGraph(jProductObj)

                _assemblyItem = AssemblyItem
            End If
        End Sub
    End Class
End Namespace
