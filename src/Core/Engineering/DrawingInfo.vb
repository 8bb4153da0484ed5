' Holds the title-block text for a drawing (initials, company, reference data and project name)
' and copies those four strings to and from a flat JSON object under optionally prefixed keys.
' ObjectGraph builds a fresh object with one entry per field, and FillFromObjectGraph reads the
' same keys back.
Imports Newtonsoft.Json.Linq


Namespace Core.Engineering

  <Serializable()>
  Public Class DrawingInfo

#Region " Class Members "

    Private _initials As String

    Private _companyName As String

    Private _referenceData As String

    Private _projectName As String

#End Region


#Region " Public Properties "

    Public Property Initials() As String
      Get
        Return _initials
      End Get
      Set(ByVal value As String)
        _initials = value
      End Set
    End Property


    Public Property CompanyName() As String
      Get
        Return _companyName
      End Get
      Set(ByVal value As String)
        _companyName = value
      End Set
    End Property


    Public Property ReferenceData() As String
      Get
        Return _referenceData
      End Get
      Set(ByVal value As String)
        _referenceData = value
      End Set
    End Property


    Public Property ProjectName() As String
      Get
        Return _projectName
      End Get
      Set(ByVal value As String)
        _projectName = value
      End Set
    End Property


    Public ReadOnly Property ObjectGraph() As JObject
      Get
        Return ObjectGraph(String.Empty)
      End Get
    End Property

    Public ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
      Get
        ' This is a new object rather than a base graph, so only these four keys appear; the
        ' prefix is prepended to each key, so a prefix of "Dwg" gives "DwgInitials".
        Dim jObj As New JObject()

        jObj(keyPrefix & "Initials") = Initials
        jObj(keyPrefix & "CompanyName") = CompanyName
        jObj(keyPrefix & "ReferenceData") = ReferenceData
        jObj(keyPrefix & "ProjectName") = ProjectName

        Return jObj
      End Get
    End Property

#End Region


#Region " Public Subs "

    Public Sub FillFromObjectGraph(ByVal jObj As JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub

    ''' <summary>
    ''' Writes the fields directly rather than through the properties; a missing key becomes an
    ''' empty string and surrounding whitespace is trimmed, so a round trip can differ from the
    ''' original only in that whitespace.
    ''' </summary>
    Public Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
      ' DrawingInfo Class
      _initials = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Initials", String.Empty))
      _companyName = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CompanyName", String.Empty))
      _referenceData = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ReferenceData", String.Empty))
      _projectName = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProjectName", String.Empty))
    End Sub

#End Region

  End Class

End Namespace
