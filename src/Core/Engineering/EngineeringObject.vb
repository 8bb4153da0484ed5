' Base type for engineering business objects. It exposes an integer Id over the base class's text
' Id, gives an empty default description and passes object-graph serialization through to the base
' class under a key prefix. Its shared rounding helpers choose the number of decimal places by
' unit standard. Equality is decided by Id alone.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering
  <Serializable()>
  Public Class EngineeringObject
    Inherits BusinessObject
    Implements IEquatable(Of EngineeringObject), IEngineeringObject

    ''' <summary>
    ''' Two objects are equal when their Ids match, whatever their type or other fields; other must
    ''' not be Nothing.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As EngineeringObject) As Boolean Implements IEquatable(Of EngineeringObject).Equals
      Return Me.Id = other.Id
    End Function

    ''' <summary>
    ''' The base Id holds text: the setter stores the integer's decimal string and the getter parses
    ''' it back.
    ''' </summary>
    Public Shadows Property Id As Integer Implements IEngineeringObject.Id
      Get
        Return TextUtil.ParseInt(MyBase.Id)
      End Get
      Set(ByVal value As Integer)
        MyBase.Id = value.ToString
      End Set
    End Property

    Public ReadOnly Property Description As String
      Get
        Return Description(New DisplaySettings)
      End Get
    End Property

    ''' <summary>
    ''' Returns an empty string unless a derived type overrides it, and the parameterless overload
    ''' calls it with default DisplaySettings.
    ''' </summary>
    Public Overridable ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String Implements IEngineeringObject.Description
      Get
        Return String.Empty
      End Get
    End Property


    Public Shared Function RoundedInchesValue(ByVal value As Double) As Double
      Return RoundedLengthValue(EngineeringUtil.UnitStandards.English, value)
    End Function
    ''' <summary>
    ''' English lengths keep 2 decimal places and metric ones 3, and any standard other than English
    ''' gets the metric count; the precise variants use 3 and 4.
    ''' </summary>
    Public Shared Function RoundedLengthValue(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal value As Double) As Double
      Return RoundedValue(value, If(unitStandard = EngineeringUtil.UnitStandards.English, 2, 3))
    End Function

    Public Shared Function RoundedInchesValue_Precise(ByVal value As Double) As Double
      Return RoundedLengthValue_Precise(EngineeringUtil.UnitStandards.English, value)
    End Function
    Public Shared Function RoundedLengthValue_Precise(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal value As Double) As Double
      Return RoundedValue(value, If(unitStandard = EngineeringUtil.UnitStandards.English, 3, 4))
    End Function

    Public Shared Function RoundedPSIValue(ByVal value As Double) As Double
      Return RoundedPressureValue(EngineeringUtil.UnitStandards.English, value)
    End Function
    ''' <summary>
    ''' Pressure reverses the pattern: English psi keeps 4 places and metric 3, while temperature
    ''' keeps 2 in both standards.
    ''' </summary>
    Public Shared Function RoundedPressureValue(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal value As Double) As Double
      Return RoundedValue(value, If(unitStandard = EngineeringUtil.UnitStandards.English, 4, 3))
    End Function

    Public Shared Function RoundedTempValue(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal value As Double) As Double
      Return RoundedValue(value, If(unitStandard = EngineeringUtil.UnitStandards.English, 2, 2))
    End Function

    ''' <summary>
    ''' Midpoints round away from zero instead of to even, so 0.125 at 2 digits gives 0.13, not
    ''' 0.12.
    ''' </summary>
    Public Shared Function RoundedValue(ByVal value As Double, ByVal digits As Integer) As Double
      Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function

    Public Sub New()
      Me.New(0)
    End Sub
    Public Sub New(ByVal id As Integer)
      Me.New(id, String.Empty)
    End Sub
    ''' <summary>
    ''' Every constructor chains to this one, which passes the Id to the base as text, so New()
    ''' stores "0" with an empty name.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal name As String)
      MyBase.New(id.ToString, name)
    End Sub


    Public Overrides ReadOnly Property ObjectGraph As JObject
      Get
        Return Me.ObjectGraph(String.Empty)
      End Get
    End Property
    ''' <summary>
    ''' Adds nothing to the base graph; derived types extend it, and the key prefix lets fields of
    ''' several objects share one JSON object without key clashes.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
      Get
        Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)

        Return jObj
      End Get
    End Property
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
      MyBase.FillFromObjectGraph(jObj, keyPrefix)

    End Sub

  End Class
End Namespace
