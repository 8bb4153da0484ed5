' Models a site member on top of AppUser. It adds a member-specific status, an owning account, a
' company profile, group memberships, sales-rep and employee flags and a quote-cart count. The
' Status setter keeps the base user's status in step, so status changes should go through this
' property. StatusString, ContactBlock, ShortContactBlock and DescriptionString are built on each
' read from the profile and the inherited Info, so they always reflect the current profile.
' Account, Profile and Groups start as new empty objects and stay non-null unless a caller assigns
' Nothing.
Imports LANDAVEL.Apps.Common.Core.Account
Imports LANDAVEL.Apps.Common.Core.Sales
Imports LANDAVEL.Apps.Common.Security
Imports Shenker.Library
Imports Shenker.Library.Business
Imports Shenker.Library.Collections
Imports Shenker.Library.Utilities

Namespace Core.Member

    Public Class LANDAVELMember
        Inherits AppUser

        ''' <summary>
        ''' Values are numbered from zero in declaration order, so Active is 1 through Pending at 5.
        ''' The Status setter converts to the base status type by this number, so reordering or
        ''' inserting members changes that mapping.
        ''' </summary>
        Public Enum MemberStatus
            Unknown = 0
            Active
            Inactive
            Unprocessed
            Declined
            Pending
        End Enum

#Region "Properties"
        Private _status As MemberStatus
        Public Property Status() As MemberStatus
            Get
                Return _status
            End Get
            Set(ByVal value As MemberStatus)
                _status = value
                ' The conversion goes by underlying integer: Declined (4) becomes whichever base
                ' status has the value 4. The getter reads only _status, so a change made directly
                ' to the base status is not seen through this property.
                MyBase.Status = CType(value, IAppUser.UserStatus)
            End Set
        End Property

        Private _account As New LANDAVELAccount
        Public Property Account() As LANDAVELAccount
            Get
                Return _account
            End Get
            Set(ByVal value As LANDAVELAccount)
                _account = value
            End Set
        End Property

        Private _profile As New LANDAVELMemberProfile
        Public Property Profile() As LANDAVELMemberProfile
            Get
                Return _profile
            End Get
            Set(ByVal value As LANDAVELMemberProfile)
                _profile = value
            End Set
        End Property

#Region "Retired Code (Invitation Code)"
        Private _activationCode As String
        Public Property ActivationCode() As String
            Get
                Return _activationCode
            End Get
            Set(ByVal value As String)
                _activationCode = value
            End Set
        End Property
#End Region

        Public ReadOnly Property StatusString() As String
            Get
                ' Unknown, and any value not matched below, keeps the default black.
                Dim _statusColor As String = "black"
                Select Case _status
                    Case MemberStatus.Active
                        _statusColor = "green"
                    Case MemberStatus.Inactive
                        _statusColor = "gray"
                    Case MemberStatus.Unprocessed
                        _statusColor = "orange"
                    Case MemberStatus.Declined
                        _statusColor = "red"
                    Case MemberStatus.Pending
                        _statusColor = "purple"
                End Select
                ' Wraps the enum name in a style class named after the colour. For example,
                ' Pending gives the text "Pending" styled with "purple".
                Return TextUtil.ApplyStyleClass(Me._status.ToString, _statusColor)
            End Get
        End Property

        Public ReadOnly Property ContactBlock() As String
            Get
                ' Uses HTML line breaks between lines.
                Return ContactBlock(TextUtil.RenderAsTypes.Html)
            End Get
        End Property

        Public ReadOnly Property ContactBlock(ByVal renderAs As TextUtil.RenderAsTypes) As String
            Get
                ' Collects lines in a fixed order: company name, then address lines, then phone.
                ' They are joined with the new-line form for renderAs. A missing company name or
                ' phone adds no line.
                Dim _items As New List(Of String)
                If Not String.IsNullOrEmpty(_profile.CompanyName) Then
                    _items.Add(_profile.CompanyName)
                End If

                ' A US address gives one line, "City, ST zip", from the city name, state
                ' abbreviation and zip. Any other address is read as an Address and gives the city
                ' and postal code on one line and the country name on the next.
                If TypeOf _profile.CompanyAddress Is USAddress Then
                    Dim addr As USAddress = DirectCast(_profile.CompanyAddress, USAddress)
                    _items.Add(String.Concat(addr.City.Name, ", ", addr.State.Abbreviation, " ", addr.ZipCode.Zip))
                ElseIf _profile.CompanyAddress IsNot Nothing Then
                    ' The address lines are left out when there is no company address, as in
                    ' ShortContactBlock.
                    Dim addr As Address = DirectCast(_profile.CompanyAddress, Address)
                    _items.Add(String.Concat(addr.City.Name, " ", addr.PostalCode))
                    _items.Add(addr.Country.Name)
                End If

                ' The phone goes last with a "Ph: " prefix, the same as in ShortContactBlock.
                If Not String.IsNullOrEmpty(Me.Info.Phone) Then
                    _items.Add(String.Concat("Ph: ", Me.Info.Phone))
                End If

                Return TextUtil.JoinFromListOfString(_items, TextUtil.RenderNewLine(renderAs))
            End Get
        End Property
        Public ReadOnly Property ShortContactBlock() As String
            Get
                Return ShortContactBlock(TextUtil.RenderAsTypes.Html)
            End Get
        End Property
        Public ReadOnly Property ShortContactBlock(ByVal renderAs As TextUtil.RenderAsTypes) As String
            Get
                Dim _items As New List(Of String)

                ' Starts with the email rendered as a link, then the address text from
                ' Address.ToString with the flags shown, then the phone. Unlike ContactBlock,
                ' there is no company name line.
                If Not String.IsNullOrEmpty(Me.Info.Email.Value) Then
                    _items.Add(TextUtil.EmailLink(Me.Info.Email.Value))
                End If

                If _profile.CompanyAddress IsNot Nothing Then
                    ' Any non-null address is read as an Address here, including a USAddress,
                    ' rather than being split by type as in ContactBlock.
                    Dim addr As Address = DirectCast(_profile.CompanyAddress, Address)
                    _items.Add(addr.ToString(True, True, False))
                End If

                If Not String.IsNullOrEmpty(Me.Info.Phone) Then
                    _items.Add(String.Concat("Ph: ", Me.Info.Phone))
                End If

                Return TextUtil.JoinFromListOfString(_items, TextUtil.RenderNewLine(renderAs))
            End Get
        End Property

        Public ReadOnly Property DescriptionString() As String
            Get
                Dim _list As New List(Of String)
                ' Gives "name, company". The company name is added without an emptiness check,
                ' unlike in ContactBlock.
                _list.Add(Me.NameString)
                _list.Add(_profile.CompanyName)
                Return TextUtil.JoinFromListOfString(_list, ", ")
            End Get
        End Property

        ''' <summary>
        ''' Starts as an empty list, so callers can add groups without creating it first.
        ''' </summary>
        Private _groups As New RichList(Of GenericObject)
        Public Property Groups() As RichList(Of GenericObject)
            Get
                Return _groups
            End Get
            Set(ByVal value As RichList(Of GenericObject))
                _groups = value
            End Set
        End Property
        Private _isInsideSalesRep As Boolean
        Public Property IsInsideSalesRep() As Boolean
            Get
                Return _isInsideSalesRep
            End Get
            Set(ByVal value As Boolean)
                _isInsideSalesRep = value
            End Set
        End Property

        Private _isOutsideSalesRep As Boolean
        Public Property IsOutsideSalesRep() As Boolean
            Get
                Return _isOutsideSalesRep
            End Get
            Set(ByVal value As Boolean)
                _isOutsideSalesRep = value
            End Set
        End Property

        Private _isLANDAVELEmployee As Boolean
        Public Property IsLANDAVELEmployee() As Boolean
            Get
                Return _isLANDAVELEmployee
            End Get
            Set(ByVal value As Boolean)
                _isLANDAVELEmployee = value
            End Set
        End Property

        ''' <summary>
        ''' This is only a stored value; nothing in this class counts or updates it.
        ''' </summary>
        Private _quoteCartCount As Integer
        Public Property QuoteCartCount() As Integer
            Get
                Return _quoteCartCount
            End Get
            Set(ByVal value As Integer)
                _quoteCartCount = value
            End Set
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Passes the empty id on to AppUser; unlike the account classes, no name is passed.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub
        Public Sub New(ByVal id As String)
            MyBase.New(id)
        End Sub
#End Region

    End Class
End Namespace
