' Extends an image-drawing element with layout data for building engineering drawings. It adds a
' stacking depth, flags that leave the element out of the overall width or height, a vertical
' center line that falls back to half the height, and a bag of attributes keyed by string. Shared
' helpers scan lists of these elements to find the largest center line, or to pick elements by
' exact or substring name match.
Imports Neodynamic.WebControls.ImageDraw

Namespace Core.Engineering
  Public Class DrawingImageElement
    Inherits ImageElement

    Private _depth As Integer
    Public Property Depth As Integer
      Get
        Return _depth
      End Get
      Set(ByVal value As Integer)
        _depth = value
      End Set
    End Property

    Private _excludeFromOverallWidth As Boolean
    Public Property ExcludeFromOverallWidth As Boolean
      Get
        Return _excludeFromOverallWidth
      End Get
      Set(ByVal value As Boolean)
        _excludeFromOverallWidth = value
      End Set
    End Property

    Private _excludeFromOverallHeight As Boolean
    Public Property ExcludeFromOverallHeight As Boolean
      Get
        Return _excludeFromOverallHeight
      End Get
      Set(ByVal value As Boolean)
        _excludeFromOverallHeight = value
      End Set
    End Property

    ''' <summary>
    ''' A stored value of zero or less counts as unset, and the getter then derives the line from
    ''' the element's height.
    ''' </summary>
    Private _verticalCenterLine As Integer
    Public Property VerticalCenterLine() As Integer
      Get
        ' Height / 2 is a Double and is turned back into an Integer with banker's rounding, so a
        ' height of 101 gives 50 and a height of 103 gives 52.
        Return If(_verticalCenterLine > 0, _verticalCenterLine, (Me.Height / 2))
      End Get
      Set(ByVal value As Integer)
        _verticalCenterLine = value
      End Set
    End Property

    Private _attributes As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Public Function GetAttribute(ByVal key As String) As Object
      Return GetAttribute(key, Nothing)
    End Function

    ''' <summary>
    ''' A missing key returns the caller's default instead of failing, and the one-argument overload
    ''' makes that default Nothing.
    ''' </summary>
    Public Function GetAttribute(ByVal key As String, ByVal def As Object) As Object
      If _attributes IsNot Nothing Then
        If _attributes.ContainsKey(key) Then Return _attributes(key)
      End If

      Return def
    End Function
    ''' <summary>
    ''' Assigning through the indexer adds a new key or replaces the value of an existing one, so a
    ''' repeated key keeps only the last value.
    ''' </summary>
    Public Sub SetAtttribute(ByVal key As String, ByVal value As Object)
      If _attributes Is Nothing Then _attributes = New Dictionary(Of String, Object)
      _attributes(key) = value
    End Sub

    ''' <summary>
    ''' The scan starts from 0, so an empty list returns 0 and the result is the largest center line
    ''' of any element, unset ones counted at half their height.
    ''' </summary>
    Public Shared Function GetMaxVerticalCenterLine(ByVal list As List(Of DrawingImageElement)) As Integer
      Dim vcl As Integer = 0
      For Each dim0 In list
        If dim0.VerticalCenterLine > vcl Then vcl = dim0.VerticalCenterLine
      Next
      Return vcl
    End Function

    Public Shared Function GetElementsByName(ByVal list As List(Of DrawingImageElement), ByVal name As String) As List(Of DrawingImageElement)
      Return GetElementsByName(list, name, True)
    End Function
    ''' <summary>
    ''' With exactMatch the name must be equal, case-sensitive; otherwise any element whose name
    ''' contains it as a substring is kept, in list order.
    ''' </summary>
    Public Shared Function GetElementsByName(ByVal list As List(Of DrawingImageElement), ByVal name As String,
                                             ByVal exactMatch As Boolean) As List(Of DrawingImageElement)
      Return list.FindAll(Function(obj) (exactMatch And obj.Name = name) Or (Not exactMatch And obj.Name.Contains(name)))
    End Function

    Public Shared Function GetFirstElementByName(ByVal list As List(Of DrawingImageElement), ByVal name As String) As DrawingImageElement
      Return GetFirstElementByName(list, name, True)
    End Function
    ''' <summary>
    ''' Returns the first element in list order that passes the same test as GetElementsByName, or
    ''' Nothing when none does.
    ''' </summary>
    Public Shared Function GetFirstElementByName(ByVal list As List(Of DrawingImageElement), ByVal name As String,
                                                 ByVal exactMatch As Boolean) As DrawingImageElement
      Return list.FirstOrDefault(Function(obj) (exactMatch And obj.Name = name) Or (Not exactMatch And obj.Name.Contains(name)))
    End Function

    ''' <summary>
    ''' MemberwiseClone copies fields shallowly, so the clone refers to the same attributes
    ''' dictionary as the original, and an attribute set through either one is seen by both.
    ''' </summary>
    Public Function Clone() As DrawingImageElement
      Dim imgElem As DrawingImageElement = MemberwiseClone()

      Return imgElem
    End Function

  End Class
End Namespace
