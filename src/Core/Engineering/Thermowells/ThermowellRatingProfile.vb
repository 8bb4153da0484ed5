' Groups rating elements under string keys and folds their statuses into one result for the whole
' profile. The dictionary passed to the constructor is stored by reference, so the caller and
' ProfileElements share one dictionary, and elements added later change what OverallStatus
' reports.
Imports Shenker.Library

Namespace Core.Engineering.Thermowells
    Public Class ThermowellRatingProfile
        Inherits ObjectBase
#Region "Private Variables"
        Private _profileElements As Dictionary(Of String, ThermowellRatingProfileElement)
#End Region
#Region "Properties"
        Public ReadOnly Property ProfileElements As Dictionary(Of String, ThermowellRatingProfileElement)
            Get
                Return Me._profileElements
            End Get
        End Property

        ''' <summary>
        ''' Fail wins; otherwise any Unknown element makes the result Unknown. An empty profile
        ''' reports Pass.
        ''' </summary>
        Public ReadOnly Property OverallStatus() As ThermowellRatingProfileElement.StatusTypes
            Get
                Dim result = ThermowellRatingProfileElement.StatusTypes.Pass
                For Each profileElement As ThermowellRatingProfileElement In Me._profileElements.Values
                    ' Returns at the first Fail without reading later elements, while Unknown is
                    ' only remembered because a later Fail must still win; for example Pass,
                    ' Unknown, Pass gives Unknown, and Unknown, Fail gives Fail.
                    If profileElement.Status = ThermowellRatingProfileElement.StatusTypes.Fail Then
                        Return ThermowellRatingProfileElement.StatusTypes.Fail
                    End If
                    If profileElement.Status = ThermowellRatingProfileElement.StatusTypes.Unknown Then result = ThermowellRatingProfileElement.StatusTypes.Unknown
                Next
                Return result
            End Get
        End Property
#End Region
#Region "Constructors"
        Public Sub New()
            Me.New(New Dictionary(Of String, ThermowellRatingProfileElement))
        End Sub

        ''' <summary>
        ''' The dictionary must not be Nothing, because OverallStatus reads its Values on every
        ''' call.
        ''' </summary>
        Public Sub New(ByVal elements As Dictionary(Of String, ThermowellRatingProfileElement))
            Me._profileElements = elements
        End Sub
#End Region
    End Class
End Namespace
