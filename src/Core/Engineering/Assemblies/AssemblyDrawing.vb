' Extends the engineering drawing with an assembly and a flag for showing standard part numbers,
' and converts both to and from a JSON object graph. ObjectGraph starts from the base drawing's
' graph, drops the keys that do not apply here, and nests the assembly's own graph inside it.
' FillFromObjectGraph lets the base class fill its part first, then reads the same keys back. Both
' directions dereference the assembly, which the constructor always creates.
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities
Imports Newtonsoft.Json


Namespace Core.Engineering.Assemblies

  <Serializable()>
  Public Class AssemblyDrawing : Inherits EngineeringDrawing

#Region " Class Members "

    Private _assembly As Assembly

    Private _showStandardPartNumber As Boolean

#End Region


#Region " Public Properties "

    Public Property Assembly() As Assembly
      Get
        Return _assembly
      End Get
      Set(ByVal value As Assembly)
        _assembly = value
      End Set
    End Property

    Public Property ShowStandardPartNumber() As Boolean
      Get
        Return _showStandardPartNumber
      End Get
      Set(ByVal value As Boolean)
        _showStandardPartNumber = value
      End Set
    End Property


    Public Overrides ReadOnly Property ObjectGraph() As JObject
      Get
        Return ObjectGraph(String.Empty)
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
      Get
        Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)

        ' Remove properties from base object that do not apply
        jObj.Remove(keyPrefix & "Name")
        jObj.Remove(keyPrefix & "UserId")

        ' AssemblyDrawing Class
        jObj(keyPrefix & "ShowStandardPartNumber") = ShowStandardPartNumber
        ' The nested key follows the assembly's runtime type name, so a subclass instance is
        ' stored under its own class name, and the same prefix is passed down to its keys.
        jObj(keyPrefix & Me.Assembly.GetType().Name) = Me.Assembly.ObjectGraph(keyPrefix)

        Return jObj
      End Get
    End Property

#End Region


#Region " Public Sub Methods "

    Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub

    Public Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
      MyBase.FillFromObjectGraph(jObj, keyPrefix)

      ' AssemblyDrawing Class
      ShowStandardPartNumber = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ShowStandardPartNumber", False))
      ' The lookup key comes from the current instance's type, so it only matches when that
      ' instance has the same type as the one that was serialized.
      Me.Assembly.FillFromObjectGraph(CType(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _assembly.GetType().Name, Nothing)), JObject), keyPrefix)
    End Sub

#End Region


#Region " Construction "

    Public Sub New()
      Me.New(0)
    End Sub

    Public Sub New(ByVal id As Integer)
      MyBase.New(id)

      _assembly = New Assembly()
    End Sub

#End Region

  End Class

End Namespace
