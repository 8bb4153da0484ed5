' Holds a sensor's transition choice, plus the free text used when it is Other, and converts it to
' catalog data: a list of selectable types, symbols, display names, descriptions and a catalog
' option. GetTypeCatalogOption is the one table that maps each type to its symbol and name; the
' other shared methods and the Description property build on it. GetCatalogOption also adds
' environment flags to the symbol. ObjectGraph and FillFromObjectGraph store the type by member
' name, plus the Other text, in JSON.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors

    <Serializable()>
    Public Class TransitionProperties
        Inherits EngineeringObject

#Region " Properties "

        Public Property SensorType As ISensor.SensorTypes

        ''' <summary>
        ''' None (0) means no transition, and GetDescription and FillFromObjectGraph test that zero
        ''' as False. The OD_ members are recognised as standard sizes by their name prefix.
        ''' </summary>
        Public Enum TransitionTypes
            None = 0
            HeatShrink = 10
            SizeOnSize = 20
            OD_2500 = 100
            OD_3750 = 110
            OD_4375 = 120
            Cuttable = 200
            Nipple = 300
            Other = 1000000
        End Enum

        Public Property TransitionType As TransitionTypes

        Public ReadOnly Property HasTransition As Boolean
            Get
                Return _transitionType <> TransitionTypes.None
            End Get
        End Property

        Public Property TransitionTypeOther As String

        Public ReadOnly Property TransitionTypeIsStandard As String
            Get
                Return GetTransitionTypeIsStandard(_transitionType)
            End Get
        End Property

#End Region

#Region " Shared Method Helpers "

        ''' <summary>
        ''' Name-prefix test: true only for OD_2500, OD_3750 and OD_4375.
        ''' </summary>
        Public Shared Function GetTransitionTypeIsStandard(transitionType As TransitionTypes) As Boolean
            Return transitionType.ToString.StartsWith("OD_")
        End Function

#End Region

#Region " Type Shared Methods "

        ''' <summary>
        ''' addToList is never cleared, so every member, including None and Other, is listed in
        ''' ascending enum value order; no SortIndex is set and no sort is done here.
        ''' </summary>
        Public Shared Function GetTypesList(displaySettings As DisplaySettings) As List(Of GenericObject)

            Dim radioList As New List(Of GenericObject)

            For Each transitionType As TransitionTypes In System.Enum.GetValues(GetType(TransitionTypes))
                Dim addToList As Boolean = True
                If addToList Then
                    Dim catalogOption = GetTypeCatalogOption(transitionType, displaySettings)
                    radioList.Add(New GenericObject With {.Id = transitionType.ToString, .Name = catalogOption.Name, .Description = catalogOption.Description})
                End If
            Next

            Return radioList

        End Function

        ''' <summary>
        ''' Maps each type to its catalog symbol and name; Description is always empty. The three OD
        ''' names format 0.25, 0.375 and 0.4375 using displaySettings.DimensionUnits, so
        ''' displaySettings must be non-null for those types; the other types never read it. A value
        ''' not listed keeps symbol "X" and an empty name.
        ''' </summary>
        Public Shared Function GetTypeCatalogOption(transitionType As TransitionTypes, displaySettings As DisplaySettings) As CatalogOptionItem

            Dim cs As String = "X"
            Dim name As String = String.Empty
            Dim description As String = String.Empty

            Select Case transitionType

                Case TransitionTypes.None
                    cs = "Z"
                    name = "No Transition"
                    description = String.Empty

                Case TransitionTypes.HeatShrink
                    cs = "H"
                    name = "Heat Shrink"
                    description = String.Empty

                Case TransitionTypes.SizeOnSize
                    cs = "S"
                    name = "Size On Size"
                    description = String.Empty

                Case TransitionTypes.OD_2500
                    cs = "R"
                    name = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, 0.25) + " OD"
                    description = String.Empty

                Case TransitionTypes.OD_3750
                    cs = "T"
                    name = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, 0.375) + " OD (Std w/ Leads)"
                    description = String.Empty

                Case TransitionTypes.OD_4375
                    cs = "B"
                    name = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, 0.4375) + " OD (Std for High Humidity)"
                    description = String.Empty

                Case TransitionTypes.Cuttable
                    cs = "Q"
                    name = "Cuttable"
                    description = String.Empty

                Case TransitionTypes.Nipple
                    cs = "N"
                    name = "Nipple (Std w/ Head)"
                    description = String.Empty

                Case TransitionTypes.Other
                    cs = "X"
                    name = "(Other)"
                    description = String.Empty

            End Select

            Return New CatalogOptionItem With {
                .Code = transitionType.ToString,
                .CatalogSymbol = cs,
                .Name = name,
                .Description = description
            }

        End Function

        ''' <summary>
        ''' Searches by member name. When nothing matches, the loop finishes on Other, the largest
        ''' value, so the Other item is returned.
        ''' </summary>
        Public Shared Function GetTypeCatalogOptionByCode(catalogOptionCode As String, displaySettings As DisplaySettings) As CatalogOptionItem
            Dim item As New CatalogOptionItem
            For Each transitionType As TransitionTypes In System.Enum.GetValues(GetType(TransitionTypes))
                item = GetTypeCatalogOption(transitionType, displaySettings)
                If item.Code = catalogOptionCode Then Exit For
            Next
            Return item
        End Function

        ''' <summary>
        ''' None (0) adds nothing. Other, the only "X" type, gives "Trans: " plus the free text; any
        ''' other type gives its catalog name followed by " Trans.".
        ''' </summary>
        Public Shared Function GetDescription(tp As TransitionProperties, displaySettings As DisplaySettings) As String

            Dim item = GetTypeCatalogOption(tp.TransitionType, displaySettings)

            Dim details As New List(Of String)

            If tp.TransitionType Then
                If item.CatalogSymbol <> "X" Then
                    details.Add(item.Name(True) + " Trans.")
                Else
                    'other, get description
                    details.Add("Trans: " + tp.TransitionTypeOther)
                End If
            End If

            Return TextUtil.JoinFromListOfString(details, ", ")

        End Function

        ''' <summary>
        ''' Builds a one-item option whose symbol is the type's symbol plus "2" for high humidity
        ''' and then "3" for a high-temperature transition; for example, OD_4375 with both flags
        ''' gives "B23". A new DisplaySettings is passed only because the OD names need one, and
        ''' only the symbol is used. For Other, the free text becomes the item description; the
        ''' Contains test still matches "X2" or "X23" after the suffixes are added.
        ''' </summary>
        Public Shared Function GetCatalogOption(optionId As String, tp As TransitionProperties, ep As EnvironmentProperties) As CatalogOption
            Dim catalogOption As New CatalogOption(optionId)
            Dim details As New List(Of String)
            Dim cs = GetTypeCatalogOption(tp.TransitionType, New DisplaySettings).CatalogSymbol
            If cs = "X" Then
                details.Add(tp.TransitionTypeOther)
            End If
            If ep.HighHumidity Then
                cs += "2"
            End If
            If ep.TransitionIsHighTemp Then
                cs += "3"
            End If
            Dim item As New CatalogOptionItem("Transition", String.Empty, cs, "Transition", "Transition")
            If item.CatalogSymbol.Contains("X") Then
                item.Description = TextUtil.JoinFromListOfString(details, ", ")
            End If
            catalogOption.Items.Add(item)
            Return catalogOption
        End Function

#End Region

#Region " Overrides "

        Default Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Return GetDescription(Me, displaySettings)
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Works like the measuring-junction graph: base keys are removed using keyPrefix, then
        ''' "Type" and, only for Other, "OtherType" are added without the prefix.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get

                Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)
                jObj.Remove(keyPrefix + "Id")
                jObj.Remove(keyPrefix + "TypeClass")
                jObj.Remove(keyPrefix + "Name")
                jObj.Remove(keyPrefix + "UserId")
                jObj.Remove(keyPrefix + "DisplaySettings")

                jObj("Type") = Me.TransitionType.ToString

                If Me.TransitionType = TransitionTypes.Other Then
                    jObj("OtherType") = Me.TransitionTypeOther
                End If

                Return jObj

            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)

            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' Falls back to None when the stored name can't be parsed. OtherType is then read for
            ' any type other than None, with an empty string passed as its default, even though
            ' only Other writes it.
            Me.TransitionType = CType(Helper.ParseEnum(GetType(TransitionTypes), AppHelper.ParseJSONObjectValue(jObj, "Type"), TransitionTypes.None), TransitionTypes)
            If Me.TransitionType Then
                Me.TransitionTypeOther = Trim(AppHelper.ParseJSONObjectValue(jObj, "OtherType", String.Empty))
            End If

        End Sub

#End Region

    End Class

End Namespace
