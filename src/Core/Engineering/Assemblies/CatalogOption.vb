' Gathers catalog option items under one option Id and renders them as catalog text. OptionValue
' joins the item symbols with "*", ExportString puts "Option_" and the Id in front of that,
' CatalogSymbolString concatenates bare symbols, and the default indexed property lists the
' free-text "X" items. Shared helpers find an item in a list by Code or CatalogSymbol, returning
' an empty item when none matches, and group items by GroupName.
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports Shenker.Library.Utilities.TextUtil

Namespace Core.Engineering.Assemblies
    <Serializable>
    Public Class CatalogOption
        Inherits ObjectBase

        Public Property Items As New List(Of CatalogOptionItem)

        ''' <summary>
        ''' Items with an empty symbol are skipped. Details take precedence over every other rule,
        ''' giving symbol[detail1; detail2]. Otherwise "X$" is written as a bare "X", "X" becomes
        ''' "X[description]", and any other symbol passes through unchanged. E.g. items "2", "X"
        ''' with description "brass", and "X$" give "2*X[brass]*X".
        ''' </summary>
        Public ReadOnly Property OptionValue As String
            Get
                Dim optionValueText As New Text.StringBuilder
                Dim codes As New List(Of String)
                For Each optionItem As CatalogOptionItem In _items
                    If Not String.IsNullOrEmpty(optionItem.CatalogSymbol) Then
                        If optionItem.Details.Count > 0 Then
                            codes.Add(optionItem.CatalogSymbol & "[" & JoinFromListOfString(optionItem.Details, "; ") & "]")
                        Else
                            If optionItem.CatalogSymbol = "X$" Then
                                codes.Add("X")
                            ElseIf optionItem.CatalogSymbol = "X" Then
                                codes.Add("X[" & optionItem.Description & "]")
                            Else
                                codes.Add(optionItem.CatalogSymbol)
                            End If
                        End If
                    End If
                Next
                optionValueText.Append(JoinFromListOfString(codes, "*"))
                Return optionValueText.ToString
            End Get
        End Property

        Public ReadOnly Property ExportString As String
            Get
                Return "Option_" & Id & "=" & OptionValue
            End Get
        End Property

        ''' <summary>
        ''' Joins trimmed symbols with no separator after removing "[", "]" and "$", so "X$"
        ''' followed by "2" gives "X2".
        ''' </summary>
        Public ReadOnly Property CatalogSymbolString As String
            Get
                Dim optionText As New Text.StringBuilder
                Dim _optionText As String
                For Each optionItem As CatalogOptionItem In _items
                    _optionText = Trim(optionItem.CatalogSymbol)
                    _optionText = TextUtil.Replace(_optionText, "[", String.Empty)
                    _optionText = TextUtil.Replace(_optionText, "]", String.Empty)
                    _optionText = TextUtil.Replace(_optionText, "$", String.Empty)
                    optionText.Append(_optionText)
                Next
                Return optionText.ToString
            End Get
        End Property

        ''' <summary>
        ''' Lists only items whose symbol starts with "X" and contains no "$". The label is
        ''' ShortName, else Name, else Code, and "X: " is put in front unless the label is exactly
        ''' "X". Details, when present, take the place of Description. An item with Code "TagType",
        ''' no names and description "brass" gives "X: TagType=brass".
        ''' </summary>
        Default Public ReadOnly Property XCodeDetails(delimiter As String) As String
            Get
                Dim _xCodeDetails As New List(Of String)
                For Each optionItem As CatalogOptionItem In _items
                    Dim symbol As String = optionItem.CatalogSymbol
                    If symbol.StartsWith("X") And Not symbol.Contains("$") Then
                        Dim code As String = optionItem.Code
                        Dim name As String = optionItem.Name
                        Dim shortName As String = optionItem.ShortName
                        Dim description As String = optionItem.Description
                        If optionItem.Details.Count > 0 Then description = JoinFromListOfString(optionItem.Details, "; ")
                        Dim _code As String = If(Not String.IsNullOrEmpty(shortName), shortName, If(Not String.IsNullOrEmpty(name), name, code))
                        _xCodeDetails.Add(If(_code <> "X", "X: ", String.Empty) & If(Not String.IsNullOrEmpty(_code), _code & "=", String.Empty) & description)
                    End If
                Next
                Return JoinFromListOfString(_xCodeDetails, delimiter)
            End Get
        End Property

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(id As String)
            MyBase.New(id)
        End Sub

        ''' <summary>
        ''' Returns the first item with a matching Code. A miss gives a new empty item, never
        ''' Nothing, so callers cannot detect a miss by testing for Nothing.
        ''' </summary>
        Public Shared Function GetCatalogOptionItemByCode(options As List(Of CatalogOptionItem), optionItemCode As String) As CatalogOptionItem
            Dim cOptionItem As CatalogOptionItem = options.FirstOrDefault(Function(obj) obj.Code = optionItemCode)
            Return If(cOptionItem IsNot Nothing, cOptionItem, New CatalogOptionItem())
        End Function

        ''' <summary>
        ''' Same miss rule as GetCatalogOptionItemByCode, matching on CatalogSymbol; when several
        ''' items share a symbol, only the first is returned.
        ''' </summary>
        Public Shared Function GetCatalogOptionItemBySymbol(options As List(Of CatalogOptionItem), optionCatalogSymbol As String) As CatalogOptionItem
            Dim cOptionItem As CatalogOptionItem = options.FirstOrDefault(Function(obj) obj.CatalogSymbol = optionCatalogSymbol)
            Return If(cOptionItem IsNot Nothing, cOptionItem, New CatalogOptionItem())
        End Function

        ''' <summary>
        ''' Keys come out in sorted GroupName order, while items inside a group keep their input
        ''' order. SortedDictionary rejects a Nothing key, so every GroupName must be set. The
        ''' constructors set it to String.Empty, which collects such items under an empty key that
        ''' sorts first.
        ''' </summary>
        Public Shared Function GetGroupedCatalogOptionItems(options As List(Of CatalogOptionItem)) As SortedDictionary(Of String, List(Of CatalogOptionItem))
            Dim groupedOptions As New SortedDictionary(Of String, List(Of CatalogOptionItem))
            For Each option_item As CatalogOptionItem In options
                Dim groupName As String = option_item.GroupName
                If Not groupedOptions.ContainsKey(groupName) Then groupedOptions.Add(groupName, New List(Of CatalogOptionItem))
                groupedOptions(groupName).Add(option_item)
            Next
            Return groupedOptions
        End Function

    End Class
End Namespace
