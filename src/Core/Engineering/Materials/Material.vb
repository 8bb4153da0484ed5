' Represents a material as a substance with temperature limits and temperature-keyed tables for
' elastic modulus, maximum allowable working stress and per-rating flange working pressures. Each
' lookup at a temperature passes the relevant table to MathUtil.GetLinearInterpolation and turns
' any exception into 0. HasData and the range properties tell callers which tables hold data and
' over which temperatures. A material also carries a classification, a permission flag and a list
' of application objects that IsInApplications searches by Id. GetMaterialFromObjectGraph builds a
' material from an id, a name or JSON, and the JSON overloads defer to the base substance.
Imports LANDAVEL.Apps.Common.Core.Engineering.Substances
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Materials

    <Serializable>
    Public Class Material
        Inherits Core.Engineering.Substances.Substance
        Implements IMaterial

#Region "Declarations"

        Public Enum ClassificactionTypes
            A
            B
            C
        End Enum


        ''' <summary>
        ''' The single bits start at 2 rather than 1. WellDesign is 6 (Modulus plus MAWS) and
        ''' WellDesign_Flanged is 14 (all three bits), so each combined member asks for several
        ''' tables at once.
        ''' </summary>
        <Flags()>
        Public Enum DataFlags
            None = 0
            Modulus = 2
            MAWS = 4
            FlangePressures = 8
            WellDesign = Modulus + MAWS
            WellDesign_Flanged = WellDesign + FlangePressures
        End Enum

        ''' <summary>
        ''' Name of the material
        ''' </summary>
        Private _name As String
        ''' <summary>
        ''' Also known as the Grade so SS, AL, etc
        ''' </summary>
        Private _spec As String

        '        Name Density (lbs / cu.in.)
        'Copper 0.323
        'Aluminum 0.0975
        'Brass 0.306
        'Bronze 0.298
        'Carbon Steel 0.0867
        'Chrome Moly 0.0861
        'Stainless Steel 0.0749
        'Titanium 0.170
        'Kel - F 0.101
        'Monel 0.280
        'Nickel 0.324
        ''' <summary>
        ''' Material density in lbs per cu in
        ''' </summary>
        Private _density As Double

        ''' <summary>
        ''' Min Temp in F for this material
        ''' </summary>
        Private _minTempF As Double
        ''' <summary>
        ''' Max temp in F for this material
        ''' </summary>
        Private _maxTempF As Double

        ''' <summary>
        ''' For a given temperature list what is the Elastic Modulus in PSI
        ''' </summary>
        Private _elasticModulusTable As SortedDictionary(Of Double, Double)
        ''' <summary>
        ''' Stored as a plain value that takes no part in the interpolation lookups. It is read and
        ''' written only through ElasticModulus_Reference.
        ''' </summary>
        Private _elasticModulusreference As Double
        ''' <summary>
        ''' For a given temperater may the Maximum Allowable Working Stress at temperature: Lifetime of material
        ''' </summary>
        Private _mawsTable As SortedDictionary(Of Double, Double)
        ''' <summary>
        ''' LANDAVEL part number prefix for this material
        ''' </summary>
        Private _landavelCatalogSymbol As String

        ''' <summary>
        ''' A structure of flange rating -> temp -> pressure
        ''' </summary>
        Private _workingPressuresTable As Dictionary(Of Double, SortedDictionary(Of Double, Double))

        ''' <summary>
        ''' Temperapture to pressure table for Sanitary cap pressures
        ''' </summary>
        Private _sanitaryCapPressuresTable As SortedDictionary(Of Double, Double)

        ''' <summary>
        ''' Holds A, the first enum member, until Classification is set.
        ''' </summary>
        Private _class As ClassificactionTypes

        Private _applications As List(Of Shenker.Library.GenericObject)

        Private _requiresPermissions As Boolean

#End Region

#Region "Common Properties"

        ''' <summary>
        ''' Also known as the Grade so SS, AL, etc
        ''' </summary>
        Public Property Specification() As String Implements IMaterial.Specification
            Get
                Return _spec
            End Get
            Set(ByVal Value As String)
                _spec = Value
            End Set
        End Property



        ''' <summary>
        ''' Min Temp in F for this material
        ''' </summary>
        Public Property MinTempF() As Double
            Get
                Return _minTempF
            End Get
            Set(ByVal Value As Double)
                _minTempF = Value
            End Set
        End Property
        ''' <summary>
        ''' Max temp in F for this material
        ''' </summary>
        Public Property MaxTempF() As Double
            Get
                Return _maxTempF
            End Get
            Set(ByVal Value As Double)
                _maxTempF = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' As the default property, this is reached as material(flags). It returns False when any
        ''' requested bit names an empty table. HasFlag on a combined member is True only when all
        ''' of its bits are set, so Modulus (2) checks just the modulus table while WellDesign (6)
        ''' checks both the modulus and MAWS tables. None (0) sets no bits, so every clause is False
        ''' and the result is True. The non-short-circuit And and Or evaluate all three Has
        ''' properties on every call.
        ''' </summary>
        Default Public ReadOnly Property HasData(ByVal dFlags As DataFlags) As Boolean
            Get
                If (dFlags.HasFlag(DataFlags.Modulus) And Not HasElasticModulusData) Or
                    (dFlags.HasFlag(DataFlags.MAWS) And Not HasMAWSData) Or
                    (dFlags.HasFlag(DataFlags.FlangePressures) And Not HasFlangeWorkingPressuresData) Or
                    (dFlags.HasFlag(DataFlags.WellDesign) And Not (HasElasticModulusData And HasMAWSData)) Or
                    (dFlags.HasFlag(DataFlags.WellDesign_Flanged) And Not (HasElasticModulusData And HasMAWSData And HasFlangeWorkingPressuresData)) Then
                    Return False
                End If
                Return True
            End Get
        End Property

#Region "Elastic Modulus"
        Public ReadOnly Property HasElasticModulusData() As Boolean
            Get
                ' Requires a table that is not Nothing. The constructor creates an empty one, so a
                ' new material reports False.
                If _elasticModulusTable.Count > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' For a given temperature list what is the Elastic Modulus in PSI
        ''' </summary>
        Public Property ElasticModulusTable() As SortedDictionary(Of Double, Double)
            Get
                ' Returns the stored dictionary itself. Entries a caller adds or removes therefore
                ' change this material's lookups and its HasData result.
                Return _elasticModulusTable
            End Get
            Set(ByVal value As SortedDictionary(Of Double, Double))
                _elasticModulusTable = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the modulus of elasticity of this material;
        ''' Values based on using carbon steel per ASME code, Section II, Part D, Table Y-4
        ''' </summary>
        Public ReadOnly Property ElasticModulus(ByVal temperatureF As Double) As Double
            Get
                ' Any exception from the interpolation is caught and reported as 0, so a result of
                ' 0 can also mean the lookup failed.
                Try
                    Return MathUtil.GetLinearInterpolation(temperatureF, _elasticModulusTable)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        Public Property ElasticModulus_Reference() As Double
            Get
                Return _elasticModulusreference
            End Get
            Set(ByVal value As Double)
                _elasticModulusreference = value
            End Set
        End Property

#End Region

#Region "MAWS"
        Public ReadOnly Property HasMAWSData() As Boolean
            Get
                If _mawsTable.Count > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' For a given temperater may the Maximum Allowable Working Stress at temperature: Lifetime of material
        ''' </summary>
        Public Property MAWSTable() As SortedDictionary(Of Double, Double)
            Get
                Return _mawsTable
            End Get
            Set(ByVal value As SortedDictionary(Of Double, Double))
                _mawsTable = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the MAWS of this material
        ''' </summary>
        Public ReadOnly Property MAWS(ByVal temperatureF As Double) As Double
            Get
                Try
                    ' Scales the interpolated table value by 1000, so a stored 17.1 at the
                    ' requested temperature yields 17100. The empty catch falls through to the
                    ' same 0 returned below.
                    Return MathUtil.GetLinearInterpolation(temperatureF, _mawsTable) * 1000
                Catch ex As Exception

                End Try
                Return 0
            End Get
        End Property

        Public ReadOnly Property LowestDataTempF() As Double
            Get
                ' Takes the larger of the two table minimums, which is the lowest temperature both
                ' tables cover. For example, a modulus table starting at -325 and a MAWS table
                ' starting at -20 give -20.
                Dim low1 As Double = MathUtil.Min(_elasticModulusTable.Keys.ToList)
                Dim low2 As Double = MathUtil.Min(_mawsTable.Keys.ToList)
                If low1 > low2 Then
                    Return low1
                End If
                Return low2
            End Get
        End Property

        Public ReadOnly Property HighestDataTempF() As Double
            Get
                ' Takes the smaller of the two maximums, so modulus data up to 1500 and MAWS data
                ' up to 1000 give 1000. Together with LowestDataTempF, this bounds the range where
                ' both tables have data.
                Dim high1 As Double = MathUtil.Max(_elasticModulusTable.Keys.ToList)
                Dim high2 As Double = MathUtil.Max(_mawsTable.Keys.ToList)
                If high1 < high2 Then
                    Return high1
                End If
                Return high2
            End Get
        End Property


#End Region


#Region "LANDAVEL Lookups"

        Public Property LANDAVELCatalogSymbol() As String
            Get
                ' A null or empty symbol reads back as "X", so the getter never returns an empty
                ' string even though the field can hold one.
                If Not String.IsNullOrEmpty(_landavelCatalogSymbol) Then
                    Return _landavelCatalogSymbol
                End If
                Return "X"
            End Get
            Set(ByVal Value As String)
                _landavelCatalogSymbol = Value
            End Set
        End Property

#End Region

#Region "Wall Thickness"

        Public Property Classification() As ClassificactionTypes
            Get
                Return _class
            End Get
            Set(ByVal value As ClassificactionTypes)
                _class = value
            End Set
        End Property

#End Region

#Region "Flange Design"

        Public ReadOnly Property LowestFlangeWorkingPressuresDataTempF(ByVal rating As Double) As Double
            Get
                ' An unknown rating gives Double.MaxValue here and Double.MinValue from the
                ' highest-temperature property. A check of low <= t <= high then fails for every
                ' temperature.
                If _workingPressuresTable.ContainsKey(rating) Then
                    Return MathUtil.Min(_workingPressuresTable(rating).Keys.ToList)
                End If
                Return Double.MaxValue
            End Get
        End Property

        Public ReadOnly Property HighestFlangeWorkingPressuresDataTempF(ByVal rating As Double) As Double
            Get
                If _workingPressuresTable.ContainsKey(rating) Then
                    Return MathUtil.Max(_workingPressuresTable(rating).Keys.ToList)
                End If
                Return Double.MinValue
            End Get
        End Property

        Public ReadOnly Property HasFlangeWorkingPressuresData() As Boolean
            Get
                If _workingPressuresTable.Count > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Property FlangeWorkingPressuresTable() As Dictionary(Of Double, SortedDictionary(Of Double, Double))
            Get
                Return _workingPressuresTable
            End Get
            Set(ByVal value As Dictionary(Of Double, SortedDictionary(Of Double, Double)))
                _workingPressuresTable = value
            End Set
        End Property

        Public ReadOnly Property FlangeWorkingPressures(ByVal rating As Double) As SortedDictionary(Of Double, Double)
            Get
                ' A missing rating yields a new empty table that is not stored, so adding to it
                ' does not change this material. A present rating returns the stored table itself.
                If _workingPressuresTable.ContainsKey(rating) Then
                    Return _workingPressuresTable(rating)
                End If
                Return New SortedDictionary(Of Double, Double)
            End Get
        End Property

        Public ReadOnly Property FlangeWorkingPressure(ByVal rating As Double, ByVal temperatureF As Double) As Double
            Get
                Try
                    ' Interpolates over the rating's table, or over an empty table for an unknown
                    ' rating. Any exception becomes 0, as in the other lookups.
                    Return MathUtil.GetLinearInterpolation(temperatureF, FlangeWorkingPressures(rating))
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

#End Region

#Region "Application"

        Public Property Applications() As List(Of GenericObject)
            Get
                Return _applications
            End Get
            Set(value As List(Of GenericObject))
                _applications = value
            End Set
        End Property

        Public ReadOnly Property IsInApplication(ByVal applicationCode As String) As Boolean
            Get
                ' Wraps the single code in a one-item list. With one code, the requireAll flag
                ' makes no difference.
                Return IsInApplications(New List(Of String)({applicationCode}))
            End Get
        End Property

        Public ReadOnly Property IsInApplications(ByVal applicationCodes As List(Of String)) As Boolean
            Get
                Return IsInApplications(applicationCodes, False)
            End Get
        End Property

        ''' <summary>
        ''' With one code, the result is whether any application has that Id. With several codes and
        ''' requireAll True, the result starts True and the loop stops at the first code with no
        ''' match; otherwise the loop stops at the first match. An empty list gives False either
        ''' way. For example, applications with Ids A and B checked against codes A and C give False
        ''' when requireAll is True (C is missing) and True when it is False (A matches).
        ''' </summary>
        Public ReadOnly Property IsInApplications(ByVal applicationCodes As List(Of String), ByVal requireAll As Boolean) As Boolean

            Get
                Dim result As Boolean = False

                If applicationCodes.Count = 1 Then
                    If Not _applications.Find(Function(obj As GenericObject) obj.Id = applicationCodes(0)) Is Nothing Then
                        result = True
                    End If
                ElseIf applicationCodes.Count > 0 Then
                    'if requireAll then set result to true and loop thru application codes setting result to false
                    'Else set result to false and loop thru application codes setting result to true when found
                    If requireAll Then
                        result = True
                    End If

                    For Each code As String In applicationCodes
                        If Not _applications.Find(Function(obj As GenericObject) obj.Id = code) Is Nothing Then
                            'FOUND so if not require all then exit doe; if require all cont
                            If Not requireAll Then
                                result = True
                                Exit For
                            End If
                        Else
                            'NOT FOUND so if reuqure all then exit do;  if requireall cont looking
                            result = False
                            If requireAll Then
                                Exit For
                            End If
                        End If
                    Next
                End If

                Return result
            End Get
        End Property

        Public Property RequiresPermisssions() As Boolean
            Get
                Return _requiresPermissions
            End Get
            Set(value As Boolean)
                _requiresPermissions = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            ' Chains to the named constructor with an empty name, so both paths build the same
            ' empty tables.
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            Me.Name = name

            ' The tables start empty rather than Nothing, so the Has properties and the lookups
            ' can be called straight away.
            _elasticModulusTable = New SortedDictionary(Of Double, Double)
            _mawsTable = New SortedDictionary(Of Double, Double)
            _workingPressuresTable = New Dictionary(Of Double, SortedDictionary(Of Double, Double))

            ' The widest Double limits mean a new material imposes no temperature bounds until
            ' MinTempF and MaxTempF are set.
            _minTempF = Double.MinValue
            _maxTempF = Double.MaxValue

            ' IsInApplications calls Find on this list, so the list must exist before any
            ' application lookup.
            _applications = New List(Of GenericObject)
        End Sub

#End Region

#Region "JSON Handling"

        ''' <summary>
        ''' The overloads all funnel into the version that takes a prefix and a complete flag. They
        ''' default to an empty prefix and to complete set to True.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph() As Newtonsoft.Json.Linq.JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                Return ObjectGraph(keyPrefix, True)
            End Get
        End Property

        Public Overloads ReadOnly Property ObjectGraph(ByVal complete As Boolean) As Newtonsoft.Json.Linq.JObject
            Get
                Return ObjectGraph(String.Empty, complete)
            End Get
        End Property

        Public Overloads ReadOnly Property ObjectGraph(ByVal keyPrefix As String, ByVal complete As Boolean) As Newtonsoft.Json.Linq.JObject
            Get
                Dim jObject As Newtonsoft.Json.Linq.JObject

                ' Returns the base substance graph as is, adding nothing at this level.
                jObject = MyBase.ObjectGraph(keyPrefix, complete)

                Return jObject
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overloads Overrides Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
            ' Filling is delegated entirely to the base substance with the given prefix.
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
        End Sub
#End Region

        ''' <summary>
        ''' Resolves a string in this order. Empty or Nothing gives a new default material, and a
        ''' numeric string is looked up by id. JSON with an Id above 0 is looked up by that id,
        ''' other JSON with values fills a new material, and JSON without values or plain text is
        ''' looked up by name. Because CInt rounds, "3.7" passes IsNumeric and is looked up as id 4.
        ''' </summary>
        Public Shared Function GetMaterialFromObjectGraph(ByVal graph As String) As Engineering.Materials.Material
            Dim result As New Engineering.Materials.Material

            If Not String.IsNullOrEmpty(graph) Then
                If IsNumeric(graph) Then
                    result = EngineeringHelper.GetMaterial(CInt(graph))
                Else
                    If AppHelper.IsJSON(graph) Then
                        Dim json As Newtonsoft.Json.Linq.JObject =
                            CType(Newtonsoft.Json.JsonConvert.DeserializeObject(graph), Newtonsoft.Json.Linq.JObject)

                        ' An object with no properties has no values, so the whole original
                        ' string, not a parsed field, is passed to the name lookup.
                        If json.HasValues Then
                            'This might just be a material ID so check first before filling
                            Dim im As Integer = CInt(AppHelper.ParseJSONObjectValue(json, "Id", 0))
                            If im > 0 Then
                                result = EngineeringHelper.GetMaterial(im)
                            Else
                                result.FillFromObjectGraph(json, String.Empty)
                            End If
                        Else
                            result = EngineeringHelper.GetMaterialByName(graph)
                        End If

                    Else
                        result = EngineeringHelper.GetMaterialByName(graph)
                    End If
                End If
            End If

            Return result
        End Function

    End Class

End Namespace
