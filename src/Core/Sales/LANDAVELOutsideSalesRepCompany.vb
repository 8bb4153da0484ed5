' Holds a company of outside sales reps: a list of members and free-text contact info. The name,
' username and email lists are rebuilt from the current Reps on each read, and reps whose value is
' empty are skipped. Each list has a string form that passes the list and a "; " separator to
' TextUtil.JoinFromListOfString. Every constructor ends in the (id, name) overload, which creates
' an empty Reps list.
Imports Shenker.Library
Imports LANDAVEL.Apps.Common.Core.Member
Imports Shenker.Library.Business
Imports System.Web.Script.Serialization
Imports Shenker.Library.Collections
Imports Shenker.Library.Utilities

Namespace Core.Sales

    ''' <summary>
    ''' A company of outside sales reps with free-text contact info. Its name, username and email
    ''' helpers follow the same rules as those on LANDAVELSalesTerritory.
    ''' </summary>
    <Serializable()>
    Public Class LANDAVELOutsideSalesRepCompany : Inherits GenericObject

#Region "Properties"

        Private _contactInfo As String
        Public Property ContactInfo As String
            Get
                Return Me._contactInfo
            End Get
            Set(value As String)
                Me._contactInfo = value
            End Set
        End Property


        ''' <summary>
        ''' Can be replaced through the setter. Every derived property below loops over this field
        ''' directly, so they need a list that is not Nothing.
        ''' </summary>
        Private _reps As RichList(Of LANDAVELMember)
        Public Property Reps As RichList(Of LANDAVELMember)
            Get
                Return Me._reps
            End Get
            Set(value As RichList(Of LANDAVELMember))
                Me._reps = value
            End Set
        End Property

        ''' <summary>
        ''' Rep order is kept and duplicates are not removed. Reps whose ShortName is Nothing or
        ''' empty are left out, so ShortNames "A", "" and "B" give the list A, B.
        ''' </summary>
        Public ReadOnly Property RepNames As List(Of String)
            Get
                Dim names As New List(Of String)
                For Each x In Me._reps
                    If Not String.IsNullOrEmpty(x.ShortName) Then names.Add(x.ShortName)
                Next
                Return names
            End Get
        End Property

        Public ReadOnly Property RepNamesString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.RepNames, "; ")
            End Get
        End Property

        ''' <summary>
        ''' Same filtering as RepNames, applied to Username.
        ''' </summary>
        Public ReadOnly Property RepUserNames As List(Of String)
            Get
                Dim userNames As New List(Of String)
                For Each x In Me._reps
                    If Not String.IsNullOrEmpty(x.Username) Then userNames.Add(x.Username)
                Next
                Return userNames
            End Get
        End Property

        Public ReadOnly Property RepUserNamesString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.RepUserNames, "; ")
            End Get
        End Property

        Public ReadOnly Property RepEmails As List(Of String)
            Get
                ' With no argument, link is True, so the emails come in their ToLinkString form.
                Return Me.RepEmails(True)
            End Get
        End Property

        ''' <summary>
        ''' Each rep must have non-Nothing Info and Email.
        ''' </summary>
        Public ReadOnly Property RepEmails(ByVal link As Boolean) As List(Of String)
            Get
                Dim emails As New List(Of String)
                For Each x In Me._reps
                    Dim email = x.Info.Email.ToString()
                    ' The empty test uses the plain ToString form even when links are requested,
                    ' so a rep whose email text is empty is skipped in both modes.
                    If Not String.IsNullOrEmpty(email) Then
                        If link Then
                            email = x.Info.Email.ToLinkString()
                        End If
                        emails.Add(email)
                    End If
                Next
                Return emails
            End Get
        End Property

        ''' <summary>
        ''' Gives the same result as RepEmailsString(True).
        ''' </summary>
        Public ReadOnly Property RepEmailsString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.RepEmails(True), "; ")
            End Get
        End Property

        Public ReadOnly Property RepEmailsString(ByVal link As Boolean) As String
            Get
                Return TextUtil.JoinFromListOfString(Me.RepEmails(link), "; ")
            End Get
        End Property

#End Region

#Region "Methods"

#End Region

#Region "Constructors"

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal id As String)
            Me.New(id, String.Empty)
        End Sub

        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)

            ' Reps starts as an empty list, so the derived properties work on a new instance.
            Me._reps = New RichList(Of LANDAVELMember)
        End Sub

#End Region

    End Class

End Namespace
