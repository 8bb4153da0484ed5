' Holds the details of one engineering drawing: its numbers, date, company and project text, tag
' numbers, well and sensor choices with their part numbers, and an attached file. Both
' constructors run the one that takes an id, which passes that id as text to BusinessObject and
' sets starting values.
Imports LANDAVEL.Apps.Common.Models
Namespace Core.Engineering
    <Serializable>
    Public Class LANDAVELDrawing
        Inherits BusinessObject
        Private _drawingDate As Date?

        Public Property Id As Integer
        Public Property Pages As Integer
        Public Property DrawingDate As Date?
            Get
                ' A stored Nothing is never returned; each read falls back to the current day, so
                ' an unset date can change between reads.
                Return If(_drawingDate.HasValue, _drawingDate, New Date?(Date.Today))
            End Get
            Set(value As Date?)
                _drawingDate = value
            End Set
        End Property
        Public Property Initials As String
        Public Property CompanyName As String
        Public Property ReferenceData As String
        Public Property ProjectName As String
        Public Property TagNumbers As List(Of String)
        Public Property IncludeWell As Boolean
        Public Property IncludeSensor As Boolean
        Public Property File As LANDAVEL.Apps.Common.IO.LANDAVELFile
        Public Property DrawingNumberString As String
        Public Property RevisionNumber As Integer
        Public Property ThermowellConfigurationId As String
        Public Property SensorConfigurationId As String
        Public Property ProjectId As String
        Public Property ThermowellPartNumber As String
        Public Property SensorPartNumber As String
        Public Property SensorIsBimetal As Boolean

        Public Sub New()
            ' Uses id 0, so the base receives "0".
            MyClass.New(0)
        End Sub
        Public Sub New(ByVal id As Integer)
            MyBase.New(CStr(id))
            Me.Id = id
            ' TagNumbers and File start non-null, and Pages starts at 1.
            Me.TagNumbers = New List(Of String)
            Me.File = New LANDAVEL.Apps.Common.IO.LANDAVELFile
            Me.Pages = 1
        End Sub
    End Class
End Namespace
