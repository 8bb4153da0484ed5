' Holds the display settings for an assembly and serializes them as one nested entry in a JSON
' object, then reads that entry back into the existing display settings on load. The constructor
' creates the display settings that both directions dereference.
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities
Imports Newtonsoft.Json


Namespace Core.Engineering.Assemblies

  <Serializable()>
  Public Class AssemblySettings

#Region " Class Members "

    Private _displaySettings As DisplaySettings

#End Region


#Region " Public Properties "

    Public Property Display() As DisplaySettings
      Get
        Return _displaySettings
      End Get
      Set(ByVal value As DisplaySettings)
        _displaySettings = value
      End Set
    End Property

    Public ReadOnly Property ObjectGraph() As JObject
      Get
        Return ObjectGraph(String.Empty)
      End Get
    End Property

    Public ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
      Get
        Dim jObj As New JObject()

        ' AssemblySettings Class
        jObj(keyPrefix & "Display") = Display.ObjectGraph(keyPrefix)

        Return jObj
      End Get
    End Property

#End Region


#Region " Public Subs "

    Public Sub FillFromObjectGraph(ByVal jObj As JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub

    Public Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
      ' AssemblySettings Class
      Display.FillFromObjectGraph(CType(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Display", New JObject().ToString())), JObject), keyPrefix)
    End Sub

#End Region


#Region " Construction "

    Public Sub New()
      _displaySettings = New DisplaySettings()
    End Sub

#End Region

  End Class

End Namespace
