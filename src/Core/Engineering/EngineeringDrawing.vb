' Represents an engineering drawing record with a page count, a date, a drawing number, a revision
' and a nested info block, and maps it to and from a JSON object graph. ObjectGraph starts from
' the base graph, strips two inherited keys and writes the drawing fields under the given key
' prefix, nesting the info block's own graph under the Info key. FillFromObjectGraph reads the
' same keys back with defaults. The key strings in the two methods must match, so a field added or
' renamed in one needs the same change in the other.
Imports LANDAVEL.Apps.Common.IO
Imports Shenker.Library.Utilities

Namespace Core.Engineering
  <Serializable()>
  Public Class EngineeringDrawing
    Inherits EngineeringObject

    ''' <summary>
    ''' This shadows the base Id and reads and writes it, so the graph and FillFromObjectGraph see
    ''' the same value.
    ''' </summary>
    Public Shadows Property Id As Integer
      Get
        Return MyBase.Id
      End Get
      Set(ByVal value As Integer)
        MyBase.Id = value
      End Set
    End Property

    Private _pages As Integer
    Public Property Pages As Integer
      Get
        Return _pages
      End Get
      Set(ByVal value As Integer)
        _pages = value
      End Set
    End Property

    ''' <summary>
    ''' Unset is stored as Nothing, but the getter substitutes today's date, so callers and the
    ''' serialized graph never see an empty date.
    ''' </summary>
    Private _drawingDate As Date?
    Public Property DrawingDate As Date?
      Get
        Return If(_drawingDate.HasValue, _drawingDate, Date.Today)
      End Get
      Set(ByVal value As Date?)
        _drawingDate = value
      End Set
    End Property

    Private _info As DrawingInfo
    Public Property Info() As DrawingInfo
      Get
        Return _info
      End Get
      Set(ByVal value As DrawingInfo)
        _info = value
      End Set
    End Property

    Private _file As LANDAVELFile
    Public Property File() As LANDAVELFile
      Get
        Return _file
      End Get
      Set(ByVal value As LANDAVELFile)
        _file = value
      End Set
    End Property

    Private _drawingNumberString As String
    Public Property DrawingNumberString As String
      Get
        Return _drawingNumberString
      End Get
      Set(ByVal value As String)
        _drawingNumberString = value
      End Set
    End Property

    Private _revisionNumber As Integer
    Public Property RevisionNumber As Integer
      Get
        Return _revisionNumber
      End Get
      Set(ByVal value As Integer)
        _revisionNumber = value
      End Set
    End Property


    Public Sub New()
      Me.New(0)
    End Sub
    ''' <summary>
    ''' Pages starts at 1, and File and Info are created here, so Info is not Nothing after
    ''' construction unless it is replaced; ObjectGraph dereferences it without a check.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
      MyBase.New(id)

      _file = New LANDAVELFile
      _pages = 1
      _info = New DrawingInfo
    End Sub

    Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
      Get
        Return Me.ObjectGraph(String.Empty)
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
      Get
        Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

        ' Removing a key that is absent does not fail, so this works whether or not the base graph
        ' carries Name or UserId.
        jObj.Remove(keyPrefix & "Name")
        jObj.Remove(keyPrefix & "UserId")
        jObj(keyPrefix & "Pages") = Me.Pages
        ' The date is written as text by Date.ToString in the current culture's format, and
        ' FillFromObjectGraph reads it back through the date parser.
        jObj(keyPrefix & "DrawingDate") = Me.DrawingDate.ToString
        jObj(keyPrefix & "DrawingNumber") = Me.DrawingNumberString
        jObj(keyPrefix & "RevisionNumber") = Me.RevisionNumber

        ' The nested graph uses the same key prefix, and FillFromObjectGraph passes that prefix
        ' back when it fills Info.
        jObj(keyPrefix & "Info") = Me.Info.ObjectGraph(keyPrefix)

        Return jObj
      End Get
    End Property
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub
    Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, ByVal keyPrefix As String)
      ' The base fields are filled first, and then each drawing field is read under the same
      ' prefixed key that ObjectGraph wrote.
      MyBase.FillFromObjectGraph(jObj, keyPrefix)

      ' Missing keys fall back to 1 page, revision 0 and an empty, trimmed drawing number, while a
      ' missing date leaves DrawingDate unset, so it reads as today.
      Me.Pages = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Pages", 1))
      Me.DrawingDate = TextUtil.ParseDate(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "DrawingDate", Nothing))
      Me.DrawingNumberString = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "DrawingNumber", String.Empty))
      Me.RevisionNumber = TextUtil.ParseInt(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "RevisionNumber", 0))

      ' The Info entry must be a JSON object or absent; when it is absent, the Info created by the
      ' constructor keeps its current values.
      Dim infoJObj As Newtonsoft.Json.Linq.JObject = jObj(keyPrefix & "Info")
      If infoJObj IsNot Nothing Then Me.Info.FillFromObjectGraph(infoJObj, keyPrefix)
    End Sub

  End Class
End Namespace
