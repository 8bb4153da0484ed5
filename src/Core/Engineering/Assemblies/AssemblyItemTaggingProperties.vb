' Describes how an assembly item is tagged: a category, one tag type from a fixed enumeration
' (with free text for the Other type), a list of tag numbers and a set of extra tagging options
' picked from a fixed list. Shared helpers turn a tag type into display text, a catalog symbol, or
' a one-item CatalogOption whose OptionValue and XCodeDetails feed catalog codes. The instance
' state is written to and read back from a JSON object graph. Selected options are stored only by
' their codes and rebuilt from GetTaggingOptions on load, so that list is where their names come
' from.
Imports LANDAVEL.Apps.Common.Core.Engineering.General
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies
    <Serializable>
    Public Class AssemblyItemTaggingProperties
        Inherits EngineeringObject

#Region "tagging category & type"

        ''' <summary>
        ''' Each sensor, well and tube member's name begins with its TaggingCategories name and an
        ''' underscore. GetTagTypesList picks members by that prefix, so a new member must follow
        ''' the pattern to appear under its category.
        ''' </summary>
        Enum TagTypes
            None = 0
            Sensor_SSTag = 100
            Sensor_PlasticTag = 101
            Sensor_PaperTag = 102
            Sensor_LaserEtch = 103
            Sensor_CalibrationTag = 104
            Well_StampedOnWell = 200
            Tube_StampedOnTube = 300
            Other = 10000
        End Enum

        Enum TaggingCategories
            Unknown = 0
            Sensor = 1
            Well = 2
            Tube = 3
        End Enum

        Public Property TaggingCategory As TaggingCategories

        Public Property TagType As TagTypes

        ''' <summary>
        ''' True for every type except None, including Other even when OtherTagType is blank.
        ''' </summary>
        Public ReadOnly Property HasTagType As Boolean
            Get
                Return CInt(_tagType) <> TagTypes.None
            End Get
        End Property

        ''' <summary>
        ''' Returns None and Other, plus every member whose name starts with the category name,
        ''' ignoring case. For Sensor that is None, the five Sensor_ members and Other; Unknown
        ''' matches no prefix and gives only None and Other. Items follow the order Enum.GetValues
        ''' returns, which is by underlying value, so Other (10000) comes last. Id holds the member
        ''' name and Name holds the display text.
        ''' </summary>
        Public Shared Function GetTagTypesList(taggingCategory As TaggingCategories) As List(Of GenericObject)
            Dim tagTypesList As New List(Of GenericObject)
            Dim _tagType As String = String.Empty
            For Each e As TagTypes In [Enum].GetValues(GetType(TagTypes)).Cast(Of TagTypes)().ToList()
                If e = TagTypes.None Or e = TagTypes.Other Or e.ToString().ToLower().StartsWith(taggingCategory.ToString().ToLower()) Then
                    tagTypesList.Add(New GenericObject() With {.Id = e.ToString(), .Name = GetTagTypeString(e, "Unknown")})
                End If
            Next
            Return tagTypesList
        End Function

        ''' <summary>
        ''' Any value outside these cases, such as an integer cast to TagTypes, returns the caller's
        ''' unknown text.
        ''' </summary>
        Public Shared Function GetTagTypeString(tagType As TagTypes, unknown As String) As String
            Select Case tagType
                Case TagTypes.None : Return "No Tagging"
                Case TagTypes.Other : Return "Other"
                Case TagTypes.Sensor_SSTag : Return "Stainless Steel Tag"
                Case TagTypes.Sensor_PlasticTag : Return "Plastic Tag"
                Case TagTypes.Sensor_PaperTag : Return "Paper Tag"
                Case TagTypes.Sensor_LaserEtch : Return "Laser Etch On Probe"
                Case TagTypes.Sensor_CalibrationTag : Return "Calibration Tag"
                Case TagTypes.Well_StampedOnWell : Return "Stamped On Well (Std)"
                Case TagTypes.Tube_StampedOnTube : Return "Stamped On Tube (Std)"
                Case Else : Return unknown
            End Select
        End Function

        ''' <summary>
        ''' The getter shows the stored text only while TagType is Other and returns an empty string
        ''' otherwise. The setter always stores it, so switching away from Other and back brings the
        ''' earlier text back.
        ''' </summary>
        Public Property OtherTagType As String
            Get
                Return If(_tagType = TagTypes.Other, _otherTagType, String.Empty)
            End Get
            Set(ByVal value As String)
                _otherTagType = value
            End Set
        End Property
        Private _otherTagType As String

        ''' <summary>
        ''' Only Other uses the free text: shortForm True gives the bare text, False puts "Tagging:
        ''' " before it, e.g. "Tagging: brass label". Every other type ignores otherTagType and
        ''' shortForm and falls through to GetTagTypeString.
        ''' </summary>
        Public Shared Function GetTaggingString(tagType As TagTypes, otherTagType As String, shortForm As Boolean, unknown As String) As String
            Select Case tagType
                Case TagTypes.Other : Return If(shortForm, String.Empty, "Tagging: ") & otherTagType
                Case Else : Return GetTagTypeString(tagType, unknown)
            End Select
        End Function

        ''' <summary>
        ''' Well_StampedOnWell and Tube_StampedOnTube share "1" with Sensor_SSTag, so the symbol
        ''' alone does not identify the type without the category. None gives an empty symbol, which
        ''' CatalogOption.OptionValue skips, so an untagged item adds nothing to the option code.
        ''' </summary>
        Public Shared Function GetTagTypeCatalogSymbol(tagType As TagTypes) As String
            Select Case tagType
                Case TagTypes.Other : Return "X"
                Case TagTypes.Sensor_SSTag : Return "1"
                Case TagTypes.Sensor_PlasticTag : Return "2"
                Case TagTypes.Sensor_PaperTag : Return "3"
                Case TagTypes.Sensor_LaserEtch : Return "4"
                Case TagTypes.Sensor_CalibrationTag : Return "T"
                Case TagTypes.Well_StampedOnWell : Return "1"
                Case TagTypes.Tube_StampedOnTube : Return "1"
                Case Else : Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' The three-argument constructor sets the symbol directly, so Code and GroupName are both
        ''' "TagType". For Other, symbol "X" plus the description makes CatalogOption.OptionValue
        ''' produce "X[text]" and XCodeDetails produce "X: TagType=text", because the item has no
        ''' ShortName or Name.
        ''' </summary>
        Public Shared Function GetTagTypeCatalogOptionItem(tagType As TagTypes, otherTagType As String) As CatalogOptionItem
            Dim cOptionItem As New CatalogOptionItem("TagType", "TagType", GetTagTypeCatalogSymbol(tagType))
            cOptionItem.Description = otherTagType
            Return cOptionItem
        End Function

        ''' <summary>
        ''' Wraps that single item in an option whose Id is optionId; e.g. Sensor_PlasticTag gives
        ''' OptionValue "2", so ExportString ends in "=2".
        ''' </summary>
        Public Shared Function GetTagTypeCatalogOption(optionId As String, tagType As TagTypes, otherTagType As String) As CatalogOption
            Dim cOption As New CatalogOption(optionId)
            cOption.Items.Add(GetTagTypeCatalogOptionItem(tagType, otherTagType))
            Return cOption
        End Function

#End Region

#Region "tagging numbers"

        ''' <summary>
        ''' Saved as a JSON array; on load, numbers are appended to whatever the list already holds.
        ''' </summary>
        Public Property TagNumbers As New List(Of String)

#End Region

#Region "additional tagging"

        ''' <summary>
        ''' Builds fresh items on every call, so changes to a returned item do not carry into later
        ''' calls. These codes are what gets saved and what GetTaggingOption looks up on load.
        ''' </summary>
        Public Shared Function GetTaggingOptions() As List(Of CatalogOptionItem)
            Dim taggingOptions As New List(Of CatalogOptionItem)
            taggingOptions.Add(New CatalogOptionItem() With {.Code = "AddPartNumberToTag", .Name = "Add Part Number To Tag", .ShortName = "LANDAVEL P/N"})
            taggingOptions.Add(New CatalogOptionItem() With {.Code = "AddCustomerPartNumberToTag", .Name = "Add Customer Part Number To Tag", .ShortName = "Cust. P/N"})
            taggingOptions.Add(New CatalogOptionItem() With {.Code = "AddCustomerPOToTag", .Name = "Add Customer PO To Tag", .ShortName = "Cust. PO"})
            taggingOptions.Add(New CatalogOptionItem() With {.Code = "AddLANDAVELSerialNumberToTag", .Name = "Add LANDAVEL Serial Number To Tag", .ShortName = "Serial #"})
            Return taggingOptions
        End Function

        ''' <summary>
        ''' Never returns Nothing: an unknown code yields a new empty CatalogOptionItem from
        ''' GetCatalogOptionItemByCode.
        ''' </summary>
        Public Shared Function GetTaggingOption(optionItemCode As String) As CatalogOptionItem
            Return CatalogOption.GetCatalogOptionItemByCode(GetTaggingOptions(), optionItemCode)
        End Function

        Public Property SelectedTaggingOptions As New List(Of CatalogOptionItem)

        Public ReadOnly Property HasSelectedTaggingOptions As Boolean
            Get
                Return If(_selectedTaggingOptions.Count > 0, True, False)
            End Get
        End Property

        Public ReadOnly Property AllTaggingOptionsSelected As Boolean
            Get
                ' Compares only counts, against a freshly built list of four options.
                Return If(SelectedTaggingOptions.Count = GetTaggingOptions.Count, True, False)
            End Get
        End Property

        ''' <summary>
        ''' Only each option's Code goes into the array; names and short names are restored from
        ''' GetTaggingOptions when the graph is read back.
        ''' </summary>
        Public ReadOnly Property SelectedTaggingOptionsObjectGraph As Newtonsoft.Json.Linq.JArray
            Get
                Dim jArray As New Newtonsoft.Json.Linq.JArray
                For Each _selectedOption As CatalogOptionItem In SelectedTaggingOptions
                    jArray.Add(_selectedOption.Code)
                Next
                Return jArray
            End Get
        End Property

        Public ReadOnly Property SelectedTaggingOptionsString(delimter As String) As String
            Get
                Return SelectedTaggingOptionsString(delimter, False)
            End Get
        End Property

        ''' <summary>
        ''' The short form joins ShortName values, e.g. "Cust. P/N, Cust. PO" with ", ". The long
        ''' form, which the one-argument overload uses, writes Code &amp; "=Yes" per option, e.g.
        ''' "AddCustomerPOToTag=Yes".
        ''' </summary>
        Public ReadOnly Property SelectedTaggingOptionsString(delimter As String, shortForm As Boolean) As String
            Get
                Dim selectedOptionsText As New List(Of String)
                For Each _selectedOption In SelectedTaggingOptions
                    selectedOptionsText.Add(If(shortForm, _selectedOption.ShortName, _selectedOption.Code & "=Yes"))
                Next
                Return TextUtil.JoinFromListOfString(selectedOptionsText, delimter)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Builds up to two parts joined with "; ": the short tagging text when a type is set, then
        ''' the short names of the selected options after "Options: Add ".
        ''' </summary>
        Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                With Me
                    Dim descriptions As New List(Of String)
                    ' An SSTag with the part number and serial number options gives "Stainless
                    ' Steel Tag; Options: Add LANDAVEL P/N, Serial #".
                    If .HasTagType Then descriptions.Add(GetTaggingString(.TagType, .OtherTagType, True, String.Empty))
                    If .SelectedTaggingOptions.Count > 0 Then descriptions.Add("Options: Add " & SelectedTaggingOptionsString(", ", True))
                    Dim descriptionText As String = TextUtil.JoinFromListOfString(descriptions, "; ")
                    Return descriptionText
                End With
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                Dim jObj As Newtonsoft.Json.Linq.JObject = New Newtonsoft.Json.Linq.JObject
                jObj("TaggingCategory") = TaggingCategory.ToString()
                jObj("TagType") = TagType.ToString()
                ' OtherTagType is empty unless TagType is Other, so for other types an empty
                ' string is saved.
                jObj("OtherTagType") = Trim(OtherTagType)
                ' The list is serialized to JSON text and parsed back into a JArray so it is
                ' stored as a real array, not as one string.
                jObj("TagNumbers") = Newtonsoft.Json.Linq.JArray.Parse(Newtonsoft.Json.JsonConvert.SerializeObject(TagNumbers))
                jObj("SelectedTaggingOptions") = SelectedTaggingOptionsObjectGraph
                Return jObj
            End Get
        End Property

        Public Overloads Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overloads Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
            ' Base fields are filled first. The enum names written by ObjectGraph are then parsed
            ' back, with Unknown and None passed as the defaults.
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            Me.TaggingCategory = Helper.ParseEnum(GetType(TaggingCategories), AppHelper.ParseJSONObjectValue(jObj, "TaggingCategory"), TaggingCategories.Unknown)
            Me.TagType = Helper.ParseEnum(GetType(TagTypes), AppHelper.ParseJSONObjectValue(jObj, "TagType"), TagTypes.None)
            Me.OtherTagType = Trim(AppHelper.ParseJSONObjectValue(jObj, "OtherTagType", String.Empty))
            Dim tagNumbersArray As String = AppHelper.ParseJSONObjectValue(jObj, "TagNumbers", String.Empty)
            ' Tag numbers are appended, not substituted, so loading into an instance that already
            ' holds numbers keeps those numbers too.
            If Not String.IsNullOrEmpty(tagNumbersArray) Then
                For Each tagNumber As String In Newtonsoft.Json.Linq.JArray.Parse(tagNumbersArray).Values(Of String)()
                    _tagNumbers.Add(tagNumber)
                Next
            End If
            Dim selectedOptions As String = AppHelper.ParseJSONObjectValue(jObj, "SelectedTaggingOptions")
            If Not String.IsNullOrEmpty(selectedOptions) Then
                ' Each saved code is resolved against GetTaggingOptions. A code not in that list
                ' adds an empty CatalogOptionItem rather than being skipped.
                For Each selectedOption As String In Newtonsoft.Json.Linq.JArray.Parse(selectedOptions).Values(Of String)()
                    Dim [option] = GetTaggingOption(selectedOption)
                    _selectedTaggingOptions.Add([option])
                Next
            End If
        End Sub

    End Class

End Namespace
