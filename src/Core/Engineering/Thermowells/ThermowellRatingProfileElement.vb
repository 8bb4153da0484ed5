' Represents one rated check in a thermowell profile. The check either compares a value against a
' limit, strictly or allowing equality, or carries a status set from outside. Status works out the
' result from the profile type on every read, and the value and limit strings follow the same type
' and the same determinability flag. ThermowellRatingProfile collects these elements and reads
' each one's Status to form its overall result.
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells
    <Serializable()> _
    Public Class ThermowellRatingProfileElement
        Inherits ObjectBase
#Region "Private Variables"
        Private _profileType As ProfileTypes
        ''' <summary>
        ''' Only the Status profile type reads this field; comparison types store it but ignore it.
        ''' </summary>
        Private _status As StatusTypes
        Private _limit As Double
        Private _value As Double
        ''' <summary>
        ''' When False, both comparison types report Unknown and show blank value and limit text.
        ''' </summary>
        Private _statusCanBeDetermined As Boolean
        ''' <summary>
        ''' Format string applied to Value and Limit when they are turned into text.
        ''' </summary>
        Private _stringFormat As String
        Private _notes As List(Of String)
#End Region
#Region "Enumerations"
        Public Enum ProfileTypes
            ValueComparison
            ValueComparisonEqual
            Status
        End Enum

        Public Enum StatusTypes
            Unknown
            Pass
            Fail
        End Enum
#End Region
#Region "Properties"
        Public Property ProfileType As ProfileTypes
            Get
                Return Me._profileType
            End Get
            Set(value As ProfileTypes)
                Me._profileType = value
            End Set
        End Property

        Public Property Limit As Double
            Get
                Return Me._limit
            End Get
            Set(value As Double)
                Me._limit = value
            End Set
        End Property

        ''' <summary>
        ''' Blank for Status-type elements and for comparisons that cannot be determined, so such a
        ''' check shows no limit.
        ''' </summary>
        Public ReadOnly Property LimitString As String
            Get
                If Me._profileType = ProfileTypes.ValueComparison Or _
                   Me._profileType = ProfileTypes.ValueComparisonEqual Then
                    If Me._statusCanBeDetermined Then
                        Return Me._limit.ToString(Me._stringFormat)
                    Else
                        Return String.Empty
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public Property Value As Double
            Get
                Return Me._value
            End Get
            Set(value As Double)
                Me._value = value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same rules as LimitString, applied to the value.
        ''' </summary>
        Public ReadOnly Property ValueString As String
            Get
                If Me._profileType = ProfileTypes.ValueComparison Or _
                  Me._profileType = ProfileTypes.ValueComparisonEqual Then
                    If Me._statusCanBeDetermined Then
                        Return Me._value.ToString(Me._stringFormat)
                    Else
                        Return String.Empty
                    End If
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public Property StatusCanBeDetermined As Boolean
            Get
                Return Me._statusCanBeDetermined
            End Get
            Set(value As Boolean)
                Me._statusCanBeDetermined = value
            End Set
        End Property

        ''' <summary>
        ''' ValueComparison needs the value strictly below the limit, so value 10 with limit 10
        ''' fails, while ValueComparisonEqual passes the same pair. The setter always writes the
        ''' stored status, but only the Status profile type returns it, so setting it on a
        ''' comparison element has no visible effect.
        ''' </summary>
        Public Property Status As StatusTypes
            Get
                If Me._profileType = ProfileTypes.ValueComparison Then
                    If Me._statusCanBeDetermined Then
                        If Me.Value < Me.Limit Then
                            Return StatusTypes.Pass
                        Else
                            Return StatusTypes.Fail
                        End If
                    Else
                        Return StatusTypes.Unknown
                    End If
                ElseIf Me._profileType = ProfileTypes.ValueComparisonEqual Then
                    If Me._statusCanBeDetermined Then
                        If Me.Value <= Me.Limit Then
                            Return StatusTypes.Pass
                        Else
                            Return StatusTypes.Fail
                        End If
                    Else
                        Return StatusTypes.Unknown
                    End If
                Else
                    Return Me._status
                End If
            End Get
            Set(value As StatusTypes)
                Me._status = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the underlined form of Fail.
        ''' </summary>
        Public ReadOnly Property StatusString As String
            Get
                Return GetStatusString(Me.Status, False)
            End Get
        End Property

        ''' <summary>
        ''' Passing True leaves out the underline tags around Fail.
        ''' </summary>
        Public ReadOnly Property StatusString(ByVal NoUnderlines As Boolean) As String
            Get
                Return GetStatusString(Me.Status, NoUnderlines)
            End Get
        End Property

        Public Property StringFormat As String
            Get
                Return Me._stringFormat
            End Get
            Set(value As String)
                Me._stringFormat = value
            End Set
        End Property

        Public Property Notes As List(Of String)
            Get
                Return Me._notes
            End Get
            Set(value As List(Of String))
                Me._notes = value
            End Set
        End Property
#End Region
#Region "Constructors"
        ''' <summary>
        ''' The four arguments resolve to the limit, value overload, giving a ValueComparison
        ''' element with limit and value 0 whose status cannot be determined, so Status reads
        ''' Unknown.
        ''' </summary>
        Public Sub New()
            Me.New(0, 0, False, String.Empty)
        End Sub

        Public Sub New(ByVal profileType As ProfileTypes, _
                       ByVal limit As Double, _
                       ByVal value As Double, _
                       ByVal statusCanBeDetermined As Boolean, _
                       ByVal strFormat As String)
            Me.New(profileType, StatusTypes.Unknown, limit, value, statusCanBeDetermined, strFormat)
        End Sub

        Public Sub New(ByVal limit As Double, _
                       ByVal value As Double, _
                       ByVal statusCanBeDetermined As Boolean, _
                       ByVal strFormat As String)
            Me.New(ProfileTypes.ValueComparison, StatusTypes.Unknown, limit, value, statusCanBeDetermined, strFormat)
        End Sub

        ''' <summary>
        ''' A status-only element: limit, value and format go unused, and the determinability flag
        ''' is set True even though the Status type never reads it.
        ''' </summary>
        Public Sub New(ByVal status As StatusTypes)
            Me.New(ProfileTypes.Status, status, 0, 0, True, String.Empty)
        End Sub

        Public Sub New(ByVal profileType As ProfileTypes, _
                       ByVal status As StatusTypes, _
                       ByVal limit As Double, _
                       ByVal value As Double, _
                       ByVal statusCanBeDetermined As Boolean, _
                       ByVal strFormat As String)
            MyBase.New()
            Me._profileType = profileType
            Me._status = status
            Me._limit = limit
            Me._value = value
            Me._statusCanBeDetermined = statusCanBeDetermined
            Me._stringFormat = strFormat
            ' Every constructor chain ends here, so Notes starts as an empty list and not as
            ' Nothing.
            Me._notes = New List(Of String)
        End Sub
#End Region
#Region "Methods"
        ''' <summary>
        ''' Unknown returns the plain placeholder -- with no style applied. Pass gets Green. Fail
        ''' gets Red and is first wrapped in underline tags unless NoUnderlines is True, so Fail
        ''' with NoUnderlines False styles the underlined word Fail.
        ''' </summary>
        Public Shared Function GetStatusString(ByVal status As StatusTypes, ByVal NoUnderlines As Boolean) As String
            Dim htmlClass As String = String.Empty
            Dim value As String = status.ToString()
            Select Case status

                Case ThermowellRatingProfileElement.StatusTypes.Pass
                    htmlClass = "Green"
                Case ThermowellRatingProfileElement.StatusTypes.Fail
                    htmlClass = "Red"
                    If Not NoUnderlines Then
                        value = "<u>" & value & "</u>"
                    End If
                Case ThermowellRatingProfileElement.StatusTypes.Unknown
                    Return "--"
            End Select
            Return TextUtil.ApplyStyleClass(value, htmlClass)
        End Function

        ''' <summary>
        ''' MemberwiseClone copies each field as it stands, so the copy and the original hold the
        ''' same Notes list object.
        ''' </summary>
        Public Function DeepCopy() As ThermowellRatingProfileElement
            Return CType(Me.MemberwiseClone, ThermowellRatingProfileElement)
        End Function
#End Region
    End Class
End Namespace
