Imports Shenker.Library
Imports Shenker.Library.Business

Namespace Security

''' <summary>
''' Only a subset of the columns below is held here: id, name, email and phone.
''' </summary>
Public Class AppUserInfo
  Inherits ObjectBase


  ' FROM DB SCHEMA:
  ' [UserId] [int] PRIMARY KEY  IDENTITY,
  ' [CompanyId] [int] NULL DEFAULT (0),
  ' [Username] [nvarchar] (256),
  ' [Password] [nvarchar] (256),
  ' [Status] [nvarchar] (10) NULL,
  ' [PersonFirstName] [nvarchar] (100) NULL,
  ' [PersonLastName] [nvarchar] (100) NULL,
  ' [PhoneNumber] [nvarchar] (20) NULL,
  ' [PhoneType] [nvarchar] (20) NULL,
  ' [EmailAddress] [nvarchar] (50) NOT NULL,
  ' [LocationAddress1] [nvarchar] (150) NULL,
  ' [LocationAddress2] [nvarchar] (150) NULL,
  ' [LocationCity] [nvarchar] (20) NULL,
  ' [LocationState] [nvarchar] (20) NULL,
  ' [LocationPostalCode] [nvarchar] (20) NULL,
  ' [LocationCountryCode] [nvarchar] (20) NULL,
  ' [CreatedBy] [nvarchar] (128) NULL,
  ' [CreatedWhen] [DateTime] NULL,
  ' [LastModifiedBy] [nvarchar] (128) NULL,
  ' [LastModifiedWhen] [datetime] NOT NULL 


  Private _userId As String
  ''' <summary>
  ''' UserId is a String here, although the schema column is an int.
  ''' </summary>
  Public Property UserId() As String
    Get
      Return _userId
    End Get
    Set(ByVal Value As String)
      _userId = Value
    End Set
  End Property
  ''' <summary>
  ''' Name starts as an empty PersonName, so it is not Nothing unless assigned.
  ''' </summary>
  Private _name As New PersonName
  Public Property Name() As PersonName
    Get
      Return _name
    End Get
    Set(ByVal Value As PersonName)
      _name = Value
    End Set
  End Property

  ''' <summary>
  ''' Email likewise starts as an empty EmailAddress rather than Nothing.
  ''' </summary>
  Private _email As New EmailAddress
  Public Property Email() As EmailAddress
    Get
      Return _email
    End Get
    Set(ByVal Value As EmailAddress)
      _email = Value
    End Set
  End Property

  ''' <summary>
  ''' Phone has no initializer, so it stays Nothing until it is set.
  ''' </summary>
  Private _phone As String
  Public Property Phone() As String
    Get
      Return _phone
    End Get
    Set(ByVal Value As String)
      _phone = Value
    End Set
  End Property

  Public Sub New()


  End Sub


End Class

End Namespace
