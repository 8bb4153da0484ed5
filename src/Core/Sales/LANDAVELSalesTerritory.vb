' Describes a sales territory by country, state or province, and an optional postal-code range. It
' links the territory to an outside sales rep company and keeps two separate member lists, one for
' outside reps and one for inside reps. For each list, name, username and email helpers rebuild
' their values on every read, skip empty entries, and have string forms that join with "; ".
' AllSalesReps merges the two lists into a new list, outside reps first. The (id, name)
' constructor creates every reference field, so the getters can be used as soon as an instance
' exists.
Imports Shenker.Library
Imports LANDAVEL.Apps.Common.Core.Member
Imports Shenker.Library.Business
Imports System.Web.Script.Serialization
Imports Shenker.Library.Collections
Imports Shenker.Library.Utilities

Namespace Core.Sales

    ''' <summary>
    ''' Binary serialization of this class also serializes every field, so each field type must be
    ''' serializable.
    ''' </summary>
    <Serializable()>
    Public Class LANDAVELSalesTerritory : Inherits GenericObject

#Region "Properties"

        ''' <summary>
        ''' Built from fields on every read, so _country and _stateProvince must not be Nothing. The
        ''' pieces are joined with an empty separator, which is why the range piece carries its own
        ''' leading space. Country Id "US", abbreviation "TX" and range 75000 to 75999 give the
        ''' pieces "US - TX" and " [75000 to 75999]".
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Dim descriptions As New List(Of String)
                descriptions.Add(Me._country.Id & " - " & Me._stateProvince.Abbreviation)

                ' The test concatenates both ends, so the range is shown if either end is set, and
                ' VB's & treats Nothing as empty. With only a start of "75000", the piece reads "
                ' [75000 to ]".
                If Not String.IsNullOrEmpty(Me._postalCodeStart & Me._postalCodeEnd) Then descriptions.Add(" [" & Me._postalCodeStart & " to " & Me._postalCodeEnd & "]")

                Return TextUtil.JoinFromListOfString(descriptions, String.Empty)
            End Get
        End Property

        Private _country As Shenker.Library.Business.Country
        Public Property Country As Shenker.Library.Business.Country
            Get
                Return Me._country
            End Get
            Set(value As Shenker.Library.Business.Country)
                Me._country = value
            End Set
        End Property

        Private _stateProvince As Shenker.Library.Business.StateProvince
        Public Property StateProvince As Shenker.Library.Business.StateProvince
            Get
                Return Me._stateProvince
            End Get
            Set(value As Shenker.Library.Business.StateProvince)
                Me._stateProvince = value
            End Set
        End Property

        Private _postalCodeStart As String
        Public Property PostalCodeStart As String
            Get
                Return Me._postalCodeStart
            End Get
            Set(value As String)
                Me._postalCodeStart = value
            End Set
        End Property

        Private _postalCodeEnd As String
        Public Property PostalCodeEnd As String
            Get
                Return Me._postalCodeEnd
            End Get
            Set(value As String)
                Me._postalCodeEnd = value
            End Set
        End Property

        ''' <summary>
        ''' Separate from OutsideSalesReps; this company's Reps list is not included in
        ''' AllSalesReps.
        ''' </summary>
        Private _outsideSalesRepCompany As LANDAVELOutsideSalesRepCompany
        Public Property OutsideSalesRepCompany As LANDAVELOutsideSalesRepCompany
            Get
                Return Me._outsideSalesRepCompany
            End Get
            Set(value As LANDAVELOutsideSalesRepCompany)
                Me._outsideSalesRepCompany = value
            End Set
        End Property

        ''' <summary>
        ''' A new list is built on every read, outside reps appended before inside reps, so adding
        ''' to the result does not add to either field list.
        ''' </summary>
        Public ReadOnly Property AllSalesReps As RichList(Of LANDAVELMember)
            Get
                Dim members As New RichList(Of LANDAVELMember)
                members.Append(_outsideSalesReps)
                members.Append(_insideSalesReps)
                Return members
            End Get
        End Property

        Private _outsideSalesReps As RichList(Of LANDAVELMember)
        Public Property OutsideSalesReps As RichList(Of LANDAVELMember)
            Get
                Return Me._outsideSalesReps
            End Get
            Set(value As RichList(Of LANDAVELMember))
                Me._outsideSalesReps = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps list order and skips reps whose ShortName is Nothing or empty.
        ''' </summary>
        Public ReadOnly Property OutsideSalesRepNames As List(Of String)
            Get
                Dim repNames As New List(Of String)
                For Each x In Me._outsideSalesReps
                    If Not String.IsNullOrEmpty(x.ShortName) Then repNames.Add(x.ShortName)
                Next
                Return repNames
            End Get
        End Property

        Public ReadOnly Property OutsideSalesRepNamesString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.OutsideSalesRepNames, "; ")
            End Get
        End Property

        ''' <summary>
        ''' Same filtering as the names list, applied to Username.
        ''' </summary>
        Public ReadOnly Property OutsideSalesRepUserNames As List(Of String)
            Get
                Dim userNames As New List(Of String)
                For Each x In Me._outsideSalesReps
                    If Not String.IsNullOrEmpty(x.Username) Then userNames.Add(x.Username)
                Next
                Return userNames
            End Get
        End Property

        Public ReadOnly Property OutsideSalesRepUserNamesString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.OutsideSalesRepUserNames, "; ")
            End Get
        End Property

        ''' <summary>
        ''' With no argument, link is True and the entries are in ToLinkString form.
        ''' </summary>
        Public ReadOnly Property OutsideSalesRepEmails As List(Of String)
            Get
                Return Me.OutsideSalesRepEmails(True)
            End Get
        End Property

        ''' <summary>
        ''' Each rep needs non-Nothing Info and Email.
        ''' </summary>
        Public ReadOnly Property OutsideSalesRepEmails(ByVal link As Boolean) As List(Of String)
            Get
                Dim emails As New List(Of String)
                For Each x In Me._outsideSalesReps
                    Dim email = x.Info.Email.ToString()
                    ' Emptiness is judged on the plain ToString form, so a rep whose email text is
                    ' empty is skipped whether or not links are requested.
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
        ''' Gives the same result as OutsideSalesRepEmailsString(True).
        ''' </summary>
        Public ReadOnly Property OutsideSalesRepEmailsString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.OutsideSalesRepEmails(True), "; ")
            End Get
        End Property

        Public ReadOnly Property OutsideSalesRepEmailsString(ByVal link As Boolean) As String
            Get
                Return TextUtil.JoinFromListOfString(Me.OutsideSalesRepEmails(link), "; ")
            End Get
        End Property

        Private _insideSalesReps As RichList(Of LANDAVELMember)
        Public Property InsideSalesReps As RichList(Of LANDAVELMember)
            Get
                Return Me._insideSalesReps
            End Get
            Set(value As RichList(Of LANDAVELMember))
                Me._insideSalesReps = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors OutsideSalesRepNames, reading the inside list.
        ''' </summary>
        Public ReadOnly Property InsideSalesRepNames As List(Of String)
            Get
                Dim repNames As New List(Of String)
                For Each x In Me._insideSalesReps
                    If Not String.IsNullOrEmpty(x.ShortName) Then repNames.Add(x.ShortName)
                Next
                Return repNames
            End Get
        End Property

        Public ReadOnly Property InsideSalesRepNamesString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.InsideSalesRepNames, "; ")
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the outside username filter.
        ''' </summary>
        Public ReadOnly Property InsideSalesRepUserNames As List(Of String)
            Get
                Dim userNames As New List(Of String)
                For Each x In Me._insideSalesReps
                    If Not String.IsNullOrEmpty(x.Username) Then userNames.Add(x.Username)
                Next
                Return userNames
            End Get
        End Property

        Public ReadOnly Property InsideSalesRepUserNamesString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.InsideSalesRepUserNames, "; ")
            End Get
        End Property

        ''' <summary>
        ''' Defaults to link form, as on the outside list.
        ''' </summary>
        Public ReadOnly Property InsideSalesRepEmails As List(Of String)
            Get
                Return Me.InsideSalesRepEmails(True)
            End Get
        End Property

        ''' <summary>
        ''' Same rules as the outside emails: the empty test uses ToString, then ToLinkString is
        ''' applied when link is True.
        ''' </summary>
        Public ReadOnly Property InsideSalesRepEmails(ByVal link As Boolean) As List(Of String)
            Get
                Dim emails As New List(Of String)
                For Each x In Me._insideSalesReps
                    Dim email = x.Info.Email.ToString()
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
        ''' Gives the same result as InsideSalesRepEmailsString(True).
        ''' </summary>
        Public ReadOnly Property InsideSalesRepEmailsString As String
            Get
                Return TextUtil.JoinFromListOfString(Me.InsideSalesRepEmails(True), "; ")
            End Get
        End Property

        Public ReadOnly Property InsideSalesRepEmailsString(ByVal link As Boolean) As String
            Get
                Return TextUtil.JoinFromListOfString(Me.InsideSalesRepEmails(link), "; ")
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

        ''' <summary>
        ''' Empty Country, StateProvince, company and both rep lists are created here, which the
        ''' derived properties rely on.
        ''' </summary>
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)

            Me._country = New Country
            Me._stateProvince = New StateProvince
            Me._outsideSalesRepCompany = New LANDAVELOutsideSalesRepCompany
            Me._insideSalesReps = New RichList(Of LANDAVELMember)
            Me._outsideSalesReps = New RichList(Of LANDAVELMember)
        End Sub

#End Region

    End Class

End Namespace
