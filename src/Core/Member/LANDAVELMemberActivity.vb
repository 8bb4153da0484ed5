' Records one activity by a member: the member, an activity code, an optional time and a reference
' id. ActivityString is derived on each read from the code's enum name through TextUtil, so it has
' no field of its own. The constructors chain into the two-argument one, which always creates an
' empty LANDAVELMember, so Member is never Nothing right after construction.
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Member

    ''' <summary>
    ''' LANDAVEL Member activity information.
    ''' </summary>
    ''' <remarks>
    ''' 02/09/2016      Initial version.
    ''' </remarks>
    Public Class LANDAVELMemberActivity : Inherits GenericObject

#Region "Properties"

        ''' <summary>
        ''' Each code has an explicit number, so reordering or inserting members does not change the
        ''' integer value stored for existing codes.
        ''' </summary>
        Public Enum MemberActivityCodes
            Unknown = 0 '(legacy data, no tracking)
            Registration = 1
            AccountApproval = 2
            AccountActivation = 3
            Login = 4
            ViewConnectionType = 5
            SaveNewConfiguration = 6
            SaveNewProject = 7
            ViewProtectionTube = 8
        End Enum

        Private _member As LANDAVELMember
        Public Property Member As LANDAVELMember
            Get
                Return Me._member
            End Get
            Set(value As LANDAVELMember)
                Me._member = value
            End Set
        End Property

        Private _activityCode As MemberActivityCodes
        Public Property ActivityCode As MemberActivityCodes
            Get
                Return Me._activityCode
            End Get
            Set(value As MemberActivityCodes)
                Me._activityCode = value
            End Set
        End Property

        Private _activityWhen As Date?
        Public Property ActivityWhen As Date?
            Get
                Return Me._activityWhen
            End Get
            Set(value As Date?)
                Me._activityWhen = value
            End Set
        End Property

        ''' <summary>
        ''' Has no backing field; it follows any later change to ActivityCode.
        ''' </summary>
        Public ReadOnly Property ActivityString As String
            Get
                Return GetActivityString(Me._activityCode)
            End Get
        End Property

        Private _referenceId As String
        Public Property ReferenceId As String
            Get
                Return Me._referenceId
            End Get
            Set(value As String)
                Me._referenceId = value
            End Set
        End Property

#End Region

#Region "Methods"

#End Region

#Region "Constructors"

        Public Sub New()
            Me.New(MemberActivityCodes.Unknown)
        End Sub

        Public Sub New(ByVal activityCode As MemberActivityCodes)
            Me.New(activityCode, Nothing)
        End Sub

        Public Sub New(ByVal activityCode As MemberActivityCodes, ByVal activityWhen As Date?)
            ' Activities are created with an empty base id.
            MyBase.New(String.Empty)

            Me._activityCode = activityCode
            Me._member = New LANDAVELMember
            ' If activityWhen is Nothing, ActivityWhen stays at its default of Nothing.
            If activityWhen.HasValue Then Me._activityWhen = activityWhen
        End Sub

        ''' <summary>
        ''' Works from the enum member's name, for example "SaveNewProject", and not from its
        ''' number, so renaming a member changes the text. A number with no matching member reaches
        ''' TextUtil as digits, because Enum.ToString returns the number in that case.
        ''' </summary>
        Public Shared Function GetActivityString(ByVal activityCode As MemberActivityCodes) As String
            Return TextUtil.GetParsedOnTitleCase(activityCode.ToString())
        End Function

#End Region

    End Class

End Namespace
