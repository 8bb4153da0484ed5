' Holds a member's company details: name, address, internal account id, GRMS code, house-account
' flag and the outside and inside sales-rep links. The read-only properties derive values from the
' stored address, treating a USAddress specially for zip code and state and anything else as a
' plain Address. The address, rep objects and rep lists start as new empty instances, so they are
' non-null until a caller assigns Nothing. CompanyAddressInfo gathers the name, GRMS code and
' address into a single AddressInfo.
Imports Shenker.Library
Imports Shenker.Library.Business
Imports System.Collections.Generic
Imports LANDAVEL.Apps.Common.Core.Sales

Namespace Core.Member

    Public Class LANDAVELMemberProfile
        Inherits LANDAVELMemberChild

#Region "Properties"
        Private _companyName As String
        Public Property CompanyName() As String
            Get
                Return _companyName
            End Get
            Set(ByVal Value As String)
                _companyName = Value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to a new empty Address, so the Nothing checks below only matter after a caller
        ''' sets it to Nothing.
        ''' </summary>
        Private _companyAddress As IAddress = New Address
        Public Property CompanyAddress() As IAddress
            Get
                Return _companyAddress
            End Get
            Set(ByVal Value As IAddress)
                _companyAddress = Value
            End Set
        End Property

        Private _internalCompanyAccountId As String
        Public Property InternalCompanyAccountId() As String
            Get
                Return _internalCompanyAccountId
            End Get
            Set(ByVal value As String)
                _internalCompanyAccountId = value
            End Set
        End Property


        Public ReadOnly Property CompanyPostalCode() As String
            Get
                If _companyAddress IsNot Nothing Then
                    ' A US address returns its zip code's text. Any other IAddress is expected to
                    ' be an Address and returns its PostalCode.
                    If TypeOf (_companyAddress) Is USAddress Then
                        Dim addr As USAddress = DirectCast(_companyAddress, USAddress)
                        Return addr.ZipCode.ToString
                    Else
                        Dim addr As Address = DirectCast(_companyAddress, Address)
                        Return addr.PostalCode
                    End If
                Else
                    ' With no address the result is an empty string rather than Nothing.
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property CompanyState() As String
            Get
                If _companyAddress IsNot Nothing Then
                    If TypeOf (_companyAddress) Is USAddress Then
                        Dim addr As USAddress = DirectCast(_companyAddress, USAddress)
                        Return addr.State.Name
                    End If
                End If
                ' Returns the full state name only for a US address. A non-US address, or no
                ' address, gives "N/A".
                Return "N/A"
            End Get
        End Property

        Public ReadOnly Property CompanyAddressInfo() As AddressInfo
            Get
                ' Name and customer number are always filled, the customer number from
                ' CompanyGRMSCode. The address fields stay unset when there is no address.
                Dim _info As New AddressInfo
                _info.Name = _companyName
                _info.CustomerNumber = CompanyGRMSCode
                If _companyAddress IsNot Nothing Then
                    _info.Country = _companyAddress.Country.Abbreviation
                    _info.Address = _companyAddress.Line1
                    _info.Address2 = _companyAddress.Line2
                    _info.City = _companyAddress.City.Name
                    _info.PostalCode = _companyAddress.PostalCode
                    ' For a US address, the generic postal code set above is replaced by the zip
                    ' code's text and the state abbreviation is added. Other addresses leave
                    ' StateProvince unset.
                    If TypeOf _companyAddress Is USAddress Then
                        Dim addr As USAddress = DirectCast(_companyAddress, USAddress)
                        _info.StateProvince = addr.State.Abbreviation
                        _info.PostalCode = addr.ZipCode.ToString()
                    End If
                End If
                Return _info
            End Get
        End Property

#Region "Connecting to outside OutsideSalesRepCompany"
#Region "Outside Sales Rep Company - LANDAVELOutsideSalesRepCompany"
        ''' <summary>
        ''' Starts as a new empty company object, so reads return an object rather than Nothing.
        ''' </summary>
        Private _outsideSalesRepCompany As New LANDAVELOutsideSalesRepCompany
        Public Property OutsideSalesRepCompany() As LANDAVELOutsideSalesRepCompany
            Get
                Return _outsideSalesRepCompany
            End Get
            Set(ByVal value As LANDAVELOutsideSalesRepCompany)
                _outsideSalesRepCompany = value
            End Set
        End Property

#End Region

#End Region

        Private _isHouseAccount As Boolean
        Public Property IsHouseAccount() As Boolean
            Get
                Return _isHouseAccount
            End Get
            Set(ByVal value As Boolean)
                _isHouseAccount = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty GenericObject until a preferred outside rep is assigned.
        ''' </summary>
        Private _preferredOutsideRepUser As New GenericObject
        Public Property PreferredOutsideRepUser As GenericObject
            Get
                Return _preferredOutsideRepUser
            End Get
            Set(ByVal value As GenericObject)
                _preferredOutsideRepUser = value
            End Set
        End Property
#Region "Preferred Inside Sales Rep - User"
        ''' <summary>
        ''' Names and emails are kept in two separate lists. Nothing here keeps them the same length
        ''' or pairs them by index.
        ''' </summary>
        Private _insideSalesRepNames As New List(Of String)
        Public Property InsideSalesRepNames() As List(Of String)
            Get
                Return _insideSalesRepNames
            End Get
            Set(ByVal value As List(Of String))
                _insideSalesRepNames = value
            End Set
        End Property
        Private _insideSalesRepEmails As New List(Of String)
        Public Property InsideSalesRepEmails() As List(Of String)
            Get
                Return _insideSalesRepEmails
            End Get
            Set(ByVal value As List(Of String))
                _insideSalesRepEmails = value
            End Set
        End Property
#End Region

        Private _companyGRMSCode As String
        Public Property CompanyGRMSCode As String
            Get
                Return _companyGRMSCode
            End Get
            Set(ByVal value As String)
                _companyGRMSCode = value
            End Set
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Takes no arguments, so the base LANDAVELMemberChild is built through its parameterless
        ''' constructor.
        ''' </summary>
        Public Sub New()
        End Sub
#End Region

    End Class


End Namespace
