' ArmorProperties holds the armor picked for a sensor's lead wire: an armor type, free text used
' when that type is Other, and the sensor type it applies to. Every armor type maps to one catalog
' option: a symbol letter, a display name whose inner diameter is formatted in the display
' settings' units, and a temperature note. GetTypeCatalogOption builds that option, and the type
' list, the lookup by code, the description text and the catalog option all call it. The
' ObjectGraph and FillFromObjectGraph members start from the base class graph. They write and read
' the type and the other-type text under keys that can carry a prefix.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors

    <Serializable>
    Public Class ArmorProperties
        Inherits EngineeringObject

#Region "Enum Types"

        ''' <summary>
        ''' Values are grouped by hundreds, so the four flex variants sit from 100 to 121.
        ''' Enum.GetValues returns them in ascending value order, which sets the order of
        ''' GetTypesList and the search order of GetTypeCatalogOptionByCode.
        ''' </summary>
        Public Enum ArmorTypes

            None = 0

            FlexArmor_SS_1875 = 100
            FlexArmor_SS_1875_Teflon_WHT = 110
            FlexArmor_SS_1875_Teflon_BLK = 111
            FlexArmor_SS_125 = 120

            Overbraid_SS = 200

            HeatShrink = 300

            Jacket = 400
            Jacket_Alum_Mylar = 500

            Other = 1000000

        End Enum

#End Region '     Enum Types

#Region "Properties"

        ''' <summary>What type of sensor does this apply to?</summary>
        Public Property SensorType As ISensor.SensorTypes

        ''' <summary>Armor Type</summary>
        Public Property ArmorType As ArmorTypes

        ''' <summary>Other Armor Type</summary>
        Public Property ArmorTypeOther As String

        ''' <summary>Returns true if this armor is flexible</summary>
        Public ReadOnly Property IsFlex As Boolean
            Get
                ' Reads the backing field of the ArmorType auto property. Only the four FlexArmor
                ' members count as flexible, and this list must match the cases in GetFlexID.
                Select Case _armorType
                    Case ArmorTypes.FlexArmor_SS_1875, ArmorTypes.FlexArmor_SS_1875_Teflon_WHT, ArmorTypes.FlexArmor_SS_1875_Teflon_BLK, ArmorTypes.FlexArmor_SS_125
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

#End Region 'Properties

#Region "Shared Methods"

#Region "Get Settings"

        ''' <summary>
        ''' Returns the nominal inner diameter of a flex armor type. This is the same figure that
        ''' GetTypeCatalogOption formats as "ID" text, so 0.1875 for the three 1875 variants and
        ''' 0.125 for FlexArmor_SS_125.
        ''' </summary>
        Public Shared Function GetFlexID(armorType As ArmorTypes) As Double

            Select Case armorType
                Case ArmorTypes.FlexArmor_SS_1875, ArmorTypes.FlexArmor_SS_1875_Teflon_WHT, ArmorTypes.FlexArmor_SS_1875_Teflon_BLK
                    Return 0.1875
                Case ArmorTypes.FlexArmor_SS_125
                    Return 0.125
            End Select
            ' None, Overbraid, HeatShrink, the jackets and Other all fall through to zero.
            Return 0

        End Function

#End Region '        Get Settings

#Region "Get Related Lists"

        ''' <summary>
        ''' Retrieves a list of ArmorTypes, filtered to those possible for the given leadWireType.  There's no data connection for this object, so it's shared in this class
        ''' </summary>
        ''' <param name="leadWireType"></param>
        Public Shared Function GetTypesList(displaySettings As DisplaySettings, leadWireType As LeadWireProperties.LeadWireTypes) As List(Of Shenker.Library.GenericObject)

            Dim retList As New List(Of Shenker.Library.GenericObject)

            Dim addItem As Boolean
            Dim catalogOption As CatalogOptionItem
            For Each armorItem As ArmorProperties.ArmorTypes In [Enum].GetValues(GetType(ArmorProperties.ArmorTypes))

                ' The flag is reset for each enum value, so a filter decision never carries over
                ' to the next item.
                addItem = True
                'In certain cases, filter out useless items
                Select Case leadWireType
                    ' With bare wire, only None and HeatShrink survive. With a FlexArmor value,
                    ' for example, both inequalities are true, so the item is dropped.
                    Case LeadWireProperties.LeadWireTypes.BareWire
                        If (armorItem <> ArmorProperties.ArmorTypes.HeatShrink) And (armorItem <> ArmorProperties.ArmorTypes.None) Then addItem = False
                    ' A PVC coil cord takes no armor at all, so the list holds only None.
                    Case LeadWireProperties.LeadWireTypes.PVC_CoilCord
                        If (armorItem <> ArmorProperties.ArmorTypes.None) Then addItem = False
                    ' Every other lead wire type keeps all values except HeatShrink, including
                    ' None and Other.
                    Case Else
                        If (armorItem = ArmorProperties.ArmorTypes.HeatShrink) Then addItem = False
                End Select

                'Add item
                If addItem Then
                    catalogOption = GetTypeCatalogOption(armorItem, displaySettings)
                    ' The Id is the enum name, the same string GetTypeCatalogOption stores as
                    ' Code. This lets a selected Id be passed back to GetTypeCatalogOptionByCode.
                    retList.Add(New Shenker.Library.GenericObject With {.Id = armorItem.ToString, .Name = catalogOption.Name, .Description = catalogOption.Description})
                End If

            Next

            Return retList

        End Function

        ''' <summary>
        ''' Returns detailed catalog info on this ArmorType
        ''' </summary>
        ''' <param name="armorType"></param>
        ''' <param name="displaySettings"></param>
        ''' <returns></returns>
        Public Shared Function GetTypeCatalogOption(armorType As ArmorTypes, displaySettings As DisplaySettings) As CatalogOptionItem

            ' "X" is the fallback symbol for any value not matched below. GetDescription and
            ' GetCatalogOption treat "X" as the Other case and show the free text instead.
            Dim cso As String = "X"
            Dim des As String = String.Empty
            Dim xpl As String = String.Empty

            Select Case armorType

                Case ArmorTypes.None
                    cso = "Z"
                    des = "No Armor/Heat Shrink"
                    xpl = String.Empty

                Case ArmorTypes.FlexArmor_SS_1875
                    cso = "A"
                    ' The diameter text follows the caller's dimension units, so the same type can
                    ' read differently under different display settings.
                    des = EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, 0.1875) & " ID SS Flex Armor"
                    xpl = "Max temp = 899" & TextUtil.SYMBOL_DEGREES & "C"

                Case ArmorTypes.FlexArmor_SS_1875_Teflon_WHT
                    cso = "B"
                    des = EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, 0.1875) & " ID SS Flex Armor Teflon-Coated White"
                    xpl = "Max temp = 200" & TextUtil.SYMBOL_DEGREES & "C"

                Case ArmorTypes.FlexArmor_SS_1875_Teflon_BLK
                    cso = "C"
                    des = EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, 0.1875) & " ID SS Flex Armor Teflon-Coated Black"
                    xpl = "Max temp = 200" & TextUtil.SYMBOL_DEGREES & "C"

                Case ArmorTypes.FlexArmor_SS_125
                    cso = "D"
                    des = EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, 0.125) & " ID SS Flex Armor"
                    xpl = "Max temp = 899" & TextUtil.SYMBOL_DEGREES & "C"

                Case ArmorTypes.Overbraid_SS
                    cso = "F"
                    des = "SS Overbraid"
                    xpl = "Max temp = 899" & TextUtil.SYMBOL_DEGREES & "C"

                Case ArmorTypes.HeatShrink
                    cso = "G"
                    des = "Heat shrink/sleeving"
                    xpl = "Max temp = 135" & TextUtil.SYMBOL_DEGREES & "C"

                Case ArmorTypes.Jacket
                    cso = "H"
                    des = "Jacket To Match Primary Insulation"
                    xpl = "Max temp is same as Lead Wire"

                Case ArmorTypes.Jacket_Alum_Mylar
                    cso = "J"
                    des = "Alum. Mylar Shield/Jacket To Match Primary Insul."
                    ' This note covers both lead wire materials, since the lead wire is not known
                    ' here.
                    xpl = "Max temp = 150" & TextUtil.SYMBOL_DEGREES & "C when Lead Wire is Teflon or Kapton, 105" & TextUtil.SYMBOL_DEGREES & "C when Lead Wire is PVC."

                Case ArmorTypes.Other
                    cso = "X"
                    des = "(Other)"
                    xpl = String.Empty

            End Select

            'Compose the catalog option item
            Return New CatalogOptionItem With {.Code = armorType.ToString, .CatalogSymbol = cso, .Name = des, .Description = xpl}

        End Function

        ''' <summary>
        ''' This is a linear search over all enum values that rebuilds each option until its Code
        ''' equals the given string. If nothing matches, the loop runs to the end and returns the
        ''' option for the last value iterated, Other.
        ''' </summary>
        Public Shared Function GetTypeCatalogOptionByCode(catalogOptionCode As String, displaySettings As DisplaySettings) As CatalogOptionItem

            ' This instance is always replaced on the first pass of the loop, because the enum is
            ' not empty.
            Dim coi As New CatalogOptionItem

            For Each armorItem As ArmorProperties.ArmorTypes In [Enum].GetValues(GetType(ArmorProperties.ArmorTypes))
                coi = GetTypeCatalogOption(armorItem, displaySettings)
                If (coi.Code = catalogOptionCode) Then Exit For
            Next

            Return coi

        End Function

#End Region '        Get Related Lists

#Region "Meta Data Descriptions"

        ''' <summary>
        ''' a short and sweet description of this property set
        ''' </summary>
        Public Overloads Shared Function GetDescription(ap As ArmorProperties, displaySettings As DisplaySettings) As String

            Dim des As String
            ' The option is built even for None. Its name is only used when a real armor type is
            ' set.
            Dim coi = GetTypeCatalogOption(ap.ArmorType, displaySettings)

            Dim descriptors As New List(Of String)

            ' None adds no descriptor, so the joined result comes only from an empty list.
            If (ap.ArmorType <> ArmorTypes.None) Then 'ignore if None
                'Append the armor options
                If (coi.CatalogSymbol <> "X") Then
                    descriptors.Add(coi.Name(True))
                Else 'Other armor type
                    ' For Other, the free text is shown instead of the catalog name. For example,
                    ' ArmorTypeOther "Kevlar" gives "Armor:Kevlar".
                    descriptors.Add("Armor:" & ap.ArmorTypeOther)
                End If
            End If

            'Compose the new list
            des = TextUtil.JoinFromListOfString(descriptors, ", ")

            Return des

        End Function

#End Region '        Meta Data Descriptions

#Region "Catalog Options"

        Public Shared Function GetCatalogOption(optionId As String, ap As ArmorProperties) As CatalogOption

            Dim co As New CatalogOption(optionId)
            Dim otherInfo As New List(Of String)
            ' A default DisplaySettings is enough here because only the symbol letter is used, not
            ' the unit-formatted name.
            Dim symbol As String = GetTypeCatalogOption(ap.ArmorType, New DisplaySettings).CatalogSymbol

            'Special Case of "Other Armor"
            If (symbol = "X") Then otherInfo.Add(ap.ArmorTypeOther)

            'Add item
            Dim co2 As New CatalogOptionItem("Armor", String.Empty, symbol, "Armor", "Armor")
            ' For the Other symbol, the item's description becomes the user's other-type text. All
            ' other types keep the description given to the constructor.
            If co2.CatalogSymbol.Contains("X") Then co2.Description = TextUtil.JoinFromListOfString(otherInfo, ", ")
            co.Items.Add(co2)

            Return co

        End Function

#End Region '       Catalog Options

#End Region '    Shared Methods

#Region "Instance Methods"

        ''' <summary>a short and sweet one-line description of this property set</summary>
        Public Overloads Overrides ReadOnly Property Description(displaySettings As DisplaySettings) As String
            Get
                ' Delegates to the shared GetDescription, so the instance and the shared path
                ' always produce the same text.
                Return GetDescription(Me, displaySettings)
            End Get
        End Property

#End Region '    Instance Methods

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region '      Constructors

#Region "Serialization"

        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                ' An empty prefix gives the plain key names "Type" and "OtherType".
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get

                'Starting Point is baseclass (General Info, RouteStack, ...)
                Dim jo As JObject = MyBase.ObjectGraph(keyPrefix)

                'Remove unused base class fields
                jo.Remove(keyPrefix & "Id")
                ' Keys are built with the prefix, so the removals match the names the base graph
                ' wrote under that same prefix.
                jo.Remove(keyPrefix & "TypeClass")
                jo.Remove(keyPrefix & "Name")
                jo.Remove(keyPrefix & "UserId")
                jo.Remove(keyPrefix & "DisplaySettings")

                'Add Armor
                jo(keyPrefix & "Type") = ArmorType.ToString
                ' OtherType is written only for the Other type. Reading it back for any other type
                ' gets the empty-string default.
                If (ArmorType = ArmorTypes.Other) Then jo(keyPrefix & "OtherType") = ArmorTypeOther

                'done
                Return jo

            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            ' An empty prefix mirrors the parameterless ObjectGraph, so the two round-trip
            ' together.
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' The base class fills its fields first. Then "Type" is parsed into the enum, and a
        ''' missing or unrecognized value falls back to None.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)

            'Starting Point is baseclass (General Info, RouteStack, ...)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            'Parse Lead Properties
            ArmorType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ArmorTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Type"), ArmorTypes.None)

            'If Other : Armor Type
            If (ArmorType <> ArmorTypes.None) Then
                ' OtherType is read for every non-None type, not only Other. It defaults to an
                ' empty string when the key is absent and is trimmed. For None, ArmorTypeOther
                ' keeps its previous value.
                ArmorTypeOther = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OtherType", String.Empty))
            End If

        End Sub

#End Region '        Serialization

    End Class

End Namespace
