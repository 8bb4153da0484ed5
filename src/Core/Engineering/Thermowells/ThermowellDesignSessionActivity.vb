Imports LANDAVEL.Apps.Common.Security

Namespace Core.Engineering.Thermowells
    ''' <summary>
    ''' Pairs the user tied to a design-session activity with an optional time for that activity;
    ''' both values can be replaced freely after construction.
    ''' </summary>
    Public Class ThermowellDesignSessionActivity
        Inherits Shenker.Library.GenericObject
#Region "Private Variables"
        Private _user As AppUser
        Private _activityWhen As Date?
#End Region
#Region "Properties"
        Public Property User As AppUser
            Get
                Return Me._user
            End Get
            Set(value As AppUser)
                ' The setter stores the value without checking it, so a caller can still set User
                ' to Nothing after construction.
                _user = value
            End Set
        End Property

        ''' <summary>
        ''' The value is nullable, so callers must check HasValue before reading the date.
        ''' </summary>
        Public Property ActivityWhen As Date?
            Get
                Return Me._activityWhen
            End Get
            Set(value As Date?)
                Me._activityWhen = value
            End Set
        End Property
#End Region
#Region "Constructors"
        Public Sub New()
            ' Delegates with Nothing, so this instance gets a fresh AppUser and no activity time.
            Me.New(Nothing)
        End Sub

        ''' <summary>
        ''' User is always a new AppUser after construction, never Nothing.
        ''' </summary>
        Public Sub New(ByVal activityWhen As Date?)
            MyBase.New(String.Empty)
            Me._user = New AppUser
            ' Without a date, ActivityWhen stays Nothing.
            If activityWhen.HasValue Then
                Me._activityWhen = activityWhen
            End If
        End Sub
#End Region
    End Class
End Namespace
