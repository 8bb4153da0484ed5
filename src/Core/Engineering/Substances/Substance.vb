' Models a substance whose density and specific volume, and whose temperature in °F and absolute
' temperature in Rankine, are stored separately but read with a fallback that derives a missing
' value from its counterpart. Kelvin and Celsius views are built on those getters. ObjectGraph
' adds the four values to the base JSON graph, and FillFromObjectGraph reads them back after the
' base class has filled its own keys.
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities


Namespace Core.Engineering.Substances

<Serializable()>
Public Class Substance
    Inherits EngineeringObject
    Implements ISubstance

#Region " Constructors "

    ''' <summary>
    ''' Chains to the named constructor with an empty name, which in turn passes id 0 to the base.
    ''' </summary>
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    Public Sub New(name As String)
        Me.New(0, name)
    End Sub

    Public Sub New(id As Integer, name As String)
        MyBase.New(id, name)
    End Sub

#End Region


#Region " Private Variables "

    Private _density As Nullable(Of Decimal)
    Private _specificVolume As Nullable(Of Decimal)

    Private _absoluteTemperature As Nullable(Of Decimal)
    Private _temperature As Nullable(Of Decimal)

#End Region

#Region " Public Properties "

    Public Overridable Overloads Property Density() As Nullable(Of Decimal) Implements ISubstance.Density
        Get
            ' A stored density counts only when positive: a null comparison gives Nothing, which
            ' If treats as False, and zero or negative falls through. Otherwise it is the
            ' reciprocal of a positive specific volume, e.g. 0.5 gives 2; with neither, the result
            ' is Nothing.
            If _density > 0 Then Return _density
            If _specificVolume.HasValue AndAlso _specificVolume > 0 Then Return 1 / _specificVolume
            Return Nothing
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            ' Stored as given; a zero or negative value is kept but ignored by the getter.
            _density = Value
        End Set
    End Property
    Public Overridable Overloads Property SpecificVolume() As Nullable(Of Decimal) Implements ISubstance.SpecificVolume
        Get
            ' Mirror of Density: its own positive value first, else 1 divided by a positive
            ' density, e.g. density 4 gives 0.25. If both fields are set, each getter returns its
            ' own, so the two need not be reciprocal.
            If _specificVolume.HasValue AndAlso _specificVolume > 0 Then Return _specificVolume
            If _density.HasValue AndAlso _density.Value > 0 Then Return 1 / _density.Value
            Return Nothing
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _specificVolume = Value
        End Set
    End Property

    Public Overloads Property AbsoluteTemperature() As Nullable(Of Decimal) Implements ISubstance.AbsoluteTemperature
        Get
            ' Unlike density, any stored value, including zero, is returned; only Nothing falls
            ' back to converting the °F temperature to Rankine.
            If _absoluteTemperature IsNot Nothing Then Return _absoluteTemperature
            If _temperature IsNot Nothing Then Return EngineeringUtil.ConvertTemp(_temperature.Value, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.Rankin)

            Return Nothing
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _absoluteTemperature = Value
        End Set
    End Property
    Public ReadOnly Property AbsoluteTemperature_Kelvin() As Nullable(Of Decimal)
        Get
            ' Reads the public getter, so a Rankine value derived from the °F field is converted
            ' as well.
            Dim absoluteTemperature_Rankin As Nullable(Of Decimal) = AbsoluteTemperature
            If absoluteTemperature_Rankin IsNot Nothing Then
                Return EngineeringUtil.ConvertTemp(absoluteTemperature_Rankin.Value, EngineeringUtil.TemperatureUnits.Rankin, EngineeringUtil.TemperatureUnits.Kelvin)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Overridable Overloads Property Temperature() As Nullable(Of Decimal) Implements ISubstance.Temperature
        Get
            ' Prefers the stored °F value, else converts the stored Rankine value; both getters
            ' read fields only, so they never recurse into each other.
            If _temperature IsNot Nothing Then Return _temperature
            If _absoluteTemperature IsNot Nothing Then Return EngineeringUtil.ConvertTemp(_absoluteTemperature.Value, EngineeringUtil.TemperatureUnits.Rankin, EngineeringUtil.TemperatureUnits.DegF)

            Return Nothing
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _temperature = Value
        End Set
    End Property
    Public ReadOnly Property Temperature_C() As Nullable(Of Decimal)
        Get
            Dim temperature_F As Nullable(Of Decimal) = Temperature
            If temperature_F IsNot Nothing Then
                Return EngineeringUtil.ConvertTemp(temperature_F.Value, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region " Public Methods (Substitute for Non-Accessible PropertyBag Properties) "
    Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
        Get
            ' All shorter overloads end in the two-argument form, defaulting to no key prefix and
            ' a complete graph.
            Return ObjectGraph(String.Empty)
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
        Get
            Return ObjectGraph(keyPrefix, True)
        End Get
    End Property

    Public Overloads ReadOnly Property ObjectGraph(complete As Boolean) As Newtonsoft.Json.Linq.JObject
        Get
            Return ObjectGraph(String.Empty, complete)
        End Get
    End Property

    Public Overloads ReadOnly Property ObjectGraph(ByVal keyPrefix As String, complete As Boolean) As Newtonsoft.Json.Linq.JObject
        Get
            ' The prefix lets this graph sit inside a parent's graph; the base's TypeClass and
            ' UserId entries are dropped from it.
            Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

            jObj.Remove(keyPrefix & "TypeClass")
            jObj.Remove(keyPrefix & "UserId")

            ' Values come from the getters, so derived ones are written too: with only density 2
            ' stored, both Density 2 and SpecificVolume 0.5 appear. Null values are left out
            ' rather than written as null.
            If complete Then
                If Density IsNot Nothing Then jObj(keyPrefix & "Density") = Density

                If SpecificVolume IsNot Nothing Then jObj(keyPrefix & "SpecificVolume") = SpecificVolume

                If AbsoluteTemperature IsNot Nothing Then jObj(keyPrefix & "AbsoluteTemperature") = AbsoluteTemperature

                If Temperature IsNot Nothing Then jObj(keyPrefix & "Temperature") = Temperature
            End If

            Return jObj
        End Get
    End Property

    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
        FillFromObjectGraph(jObj, String.Empty)
    End Sub

    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, ByVal keyPrefix As String)
        MyBase.FillFromObjectGraph(jObj, keyPrefix)

        ' A missing key yields the empty default, which IsNumeric rejects, so absent or
        ' non-numeric entries leave the property unchanged. The parsed value is converted to
        ' Decimal on assignment; a graph written by ObjectGraph therefore stores both members of
        ' each pair explicitly.
        Dim value As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Density", String.Empty)
        If IsNumeric(value) Then Me.Density = TextUtil.ParseDbl(value)

        value = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SpecificVolume", String.Empty)
        If IsNumeric(value) Then Me.SpecificVolume = TextUtil.ParseDbl(value)

        value = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "AbsoluteTemperature", String.Empty)
        If IsNumeric(value) Then Me.AbsoluteTemperature = TextUtil.ParseDbl(value)

        value = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Temperature", String.Empty)
        If IsNumeric(value) Then Me.Temperature = TextUtil.ParseDbl(value)
    End Sub
#End Region

End Class

End Namespace
