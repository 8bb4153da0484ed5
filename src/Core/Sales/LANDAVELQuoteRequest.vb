' Holds one quote request owned by a member. It stores a request type and a status, both also
' exposed as their enum names, plus a quantity and free-text fields for delivery, company, contact
' and notes. The constructors only pass an id and a name up the chain, so a new request has type
' Unknown, status Received, quantity 0 and Nothing in every string field.
Imports Shenker.Library
Imports LANDAVEL.Apps.Common.Core.Member

Namespace Core.Sales

    ''' <summary>
    ''' LANDAVEL Quote Request information.
    ''' </summary>
    ''' <remarks>
    ''' 10/19/2017      Initial version.
    ''' </remarks>
    <Serializable()>
    Public Class LANDAVELQuoteRequest : Inherits LANDAVELMemberChild

#Region "Properties"

        ''' <summary>
        ''' Explicit numbers keep stored values stable. Unknown is 0, so it is the type of any
        ''' request whose type is never set.
        ''' </summary>
        Public Enum RequestTypes
            Unknown = 0 'Legacy quote requests.
            Thermowell = 1
        End Enum

        Private _requestType As RequestTypes
        Public Property RequestType As RequestTypes
            Get
                Return Me._requestType
            End Get
            Set(value As RequestTypes)
                Me._requestType = value
            End Set
        End Property

        ''' <summary>
        ''' Gives the member name, such as "Thermowell", or digits for a number with no matching
        ''' member.
        ''' </summary>
        Public ReadOnly Property RequestTypeString As String
            Get
                Return Me._requestType.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Received is 0 and is therefore the default status; QuoteSent is implicitly 1.
        ''' </summary>
        Public Enum RequestStatus
            Received = 0
            QuoteSent
        End Enum

        Private _status As RequestStatus
        Public Property Status As RequestStatus
            Get
                Return Me._status
            End Get
            Set(value As RequestStatus)
                Me._status = value
            End Set
        End Property

        Public ReadOnly Property StatusString As String
            Get
                Return Me._status.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Stored as a Double with no range check, so fractional, zero and negative quantities are
        ''' kept as given.
        ''' </summary>
        Private _quantity As Double
        Public Property Quantity As Double
            Get
                Return Me._quantity
            End Get
            Set(value As Double)
                Me._quantity = value
            End Set
        End Property

        ''' <summary>
        ''' Plain text, not parsed as a date.
        ''' </summary>
        Private _deliveryTimeframe As String
        Public Property DeliveryTimeframe As String
            Get
                Return Me._deliveryTimeframe
            End Get
            Set(value As String)
                Me._deliveryTimeframe = value
            End Set
        End Property

        ''' <summary>
        ''' This and the company and contact fields that follow are unvalidated strings that start
        ''' as Nothing.
        ''' </summary>
        Private _companyName As String
        Public Property CompanyName As String
            Get
                Return Me._companyName
            End Get
            Set(value As String)
                Me._companyName = value
            End Set
        End Property

        Private _companyAddress As String
        Public Property CompanyAddress As String
            Get
                Return Me._companyAddress
            End Get
            Set(value As String)
                Me._companyAddress = value
            End Set
        End Property

        Private _contactName As String
        Public Property ContactName As String
            Get
                Return Me._contactName
            End Get
            Set(value As String)
                Me._contactName = value
            End Set
        End Property

        Private _contactPhone As String
        Public Property ContactPhone As String
            Get
                Return Me._contactPhone
            End Get
            Set(value As String)
                Me._contactPhone = value
            End Set
        End Property

        Private _contactEmail As String
        Public Property ContactEmail As String
            Get
                Return Me._contactEmail
            End Get
            Set(value As String)
                Me._contactEmail = value
            End Set
        End Property

        Private _notes As String
        Public Property Notes As String
            Get
                Return Me._notes
            End Get
            Set(value As String)
                Me._notes = value
            End Set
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
        ''' Only the id and name reach the base; every other field keeps its type default.
        ''' </summary>
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
        End Sub

#End Region

    End Class

End Namespace
