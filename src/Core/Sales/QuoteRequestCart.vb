' Holds a quote request cart of assemblies, each with its own items, plus a separate list of loose
' cart items. GetQuoteRequestItems flattens the assemblies into quote request items that carry
' their assembly's settings. ObjectGraph and FillFromObjectGraph convert to and from a JSON
' JObject under the same keys: the base object's keys without the name, an Assemblies array and an
' AuditInfo object. Both lists are created in the constructor, which the lookup and graph members
' need before any data is added.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Sales

    ''' <summary>
    ''' Quote Request Cart.
    ''' </summary>
    ''' <remarks>
    ''' 6/15/2018       Initial version.
    ''' </remarks>
    <Serializable()>
    Public Class QuoteRequestCart : Inherits BusinessObject

#Region "Properties"

        Private _assemblies As List(Of QuoteRequestCartAssembly)
        Public Property Assemblies As List(Of QuoteRequestCartAssembly)
            Get
                Return Me._assemblies
            End Get
            Set(value As List(Of QuoteRequestCartAssembly))
                Me._assemblies = value
            End Set
        End Property

        ''' <summary>
        ''' This is the default property, so cart(5) is True if assembly id 5 matches any loose item
        ''' or any assembly. Loose items are checked first; both lists must be non-Nothing.
        ''' </summary>
        Default Public ReadOnly Property HasAssembly(ByVal assemblyId As Integer) As Boolean
            Get
                Dim cartItem = Me._items.Find(Function(obj) obj.AssemblyId = assemblyId)
                If Not cartItem Is Nothing Then Return True

                Dim cartAssembly = Me._assemblies.Find(Function(obj) obj.AssemblyId = assemblyId)
                If Not cartAssembly Is Nothing Then Return True

                Return False
            End Get
        End Property

        ''' <summary>
        ''' The list of items in the cart.
        ''' </summary>
        Private _items As List(Of QuoteRequestCartItem)
        Public Property Items As List(Of QuoteRequestCartItem)
            Get
                Return Me._items
            End Get
            Set(value As List(Of QuoteRequestCartItem))
                Me._items = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Only items inside assemblies become output rows; the loose Items list is not read.
        ''' Assemblies holding 3 and 0 items give 3 rows, each with its own assembly's settings plus
        ''' the item's quantity, notes, user and audit fields.
        ''' </summary>
        Public Function GetQuoteRequestItems() As List(Of QuoteRequestItem)
            Dim quoteRequestItems As New List(Of QuoteRequestItem)
            For Each cartAssembly In Me._assemblies
                For Each cartItem In cartAssembly.Items
                    Dim quoteRequestItem As New QuoteRequestItem
                    quoteRequestItem.AssemblySettings = cartAssembly.AssemblySettings
                    quoteRequestItem.AssemblyItem = cartItem.AssemblyItem
                    quoteRequestItem.Quantity = cartItem.Quantity
                    quoteRequestItem.Notes = cartItem.Notes
                    quoteRequestItem.UserId = cartItem.UserId
                    quoteRequestItem.CreatedBy = cartItem.CreatedBy
                    quoteRequestItem.CreatedWhen = cartItem.CreatedWhen
                    quoteRequestItem.UpdatedBy = cartItem.UpdatedBy
                    quoteRequestItem.UpdatedWhen = cartItem.UpdatedWhen

                    quoteRequestItems.Add(quoteRequestItem)
                Next
            Next
            Return quoteRequestItems
        End Function


        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' keyPrefix goes in front of every key except "AuditInfo", which is fixed. With prefix
        ''' "cart_", the assemblies go under "cart_Assemblies" and the creator id under AuditInfo's
        ''' "cart_CreatedBy".
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim jobj = MyBase.ObjectGraph(keyPrefix)
                ' Drops the name key written by the base; if the key is absent, JObject.Remove
                ' returns False and changes nothing.
                jobj.Remove($"{keyPrefix}Name")

                Dim jAssemblies As New JArray
                For Each cartAssembly In Me._assemblies
                    ' Each assembly is written with the same prefix, and FillFromObjectGraph reads
                    ' it back that way.
                    jAssemblies.Add(cartAssembly.ObjectGraph(keyPrefix))
                Next
                jobj($"{keyPrefix}Assemblies") = jAssemblies

                Dim jAudit As New JObject
                ' CreatedBy and UpdatedBy must be non-Nothing. Missing dates are written as empty
                ' strings, and the read side hands those to TextUtil.ParseDate.
                jAudit($"{keyPrefix}CreatedBy") = CreatedBy.Id
                jAudit($"{keyPrefix}CreatedWhen") = If(Me.CreatedWhen.HasValue, Me.CreatedWhen.ToString(), String.Empty)
                jAudit($"{keyPrefix}UpdatedBy") = UpdatedBy.Id
                jAudit($"{keyPrefix}UpdatedWhen") = If(Me.UpdatedWhen.HasValue, Me.UpdatedWhen.ToString(), String.Empty)
                jobj("AuditInfo") = jAudit

                Return jobj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            ' The base fields are filled first, then the cart's own keys.
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            Dim jAssemblies = jObj($"{keyPrefix}Assemblies")
            ' A missing Assemblies key leaves the list unchanged. Parsed assemblies are appended,
            ' so filling a cart that already has assemblies adds to them.
            If Not jAssemblies Is Nothing Then
                For Each jAssembly In jAssemblies
                    Dim cartAssembly = New QuoteRequestCartAssembly
                    cartAssembly.FillFromObjectGraph(jAssembly, keyPrefix)
                    Me._assemblies.Add(cartAssembly)
                Next
            End If

            Dim jAudit = jObj("AuditInfo")
            If Not jAudit Is Nothing Then
                ' The ids are trimmed and default to empty when absent; the dates are parsed from
                ' their text or from Nothing.
                Me.CreatedBy.Id = Trim(AppHelper.ParseJSONObjectValue(jAudit, $"{keyPrefix}CreatedBy", String.Empty))
                Me.CreatedWhen = TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(jAudit, $"{keyPrefix}CreatedWhen", Nothing))
                Me.UpdatedBy.Id = Trim(AppHelper.ParseJSONObjectValue(jAudit, $"{keyPrefix}UpdatedBy", String.Empty))
                Me.UpdatedWhen = TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(jAudit, $"{keyPrefix}UpdatedWhen", Nothing))
            End If
        End Sub

#End Region

#Region "Constructors"

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal id As String)
            Me.New(id, String.Empty)
        End Sub

        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)

            ' Both lists start empty, so HasAssembly, the flattening and the graph code can loop
            ' over them at once.
            Me._assemblies = New List(Of QuoteRequestCartAssembly)
            Me._items = New List(Of QuoteRequestCartItem)
        End Sub

#End Region

    End Class

End Namespace
