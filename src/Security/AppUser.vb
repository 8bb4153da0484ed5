' Represents an application user with a status, profile info, an application list and a permission
' list, and answers permission checks against that list. The default indexer checks one
' permission. The HasPermissions overloads check a list, matching any permission by default or all
' of them when requireAll is set.
Imports Shenker.Library.Business
Imports Shenker.Library.Security.Membership

Namespace Security

Public Class AppUser
  Inherits UserBase
  Implements IAppUser


  Private _status As IAppUser.UserStatus

  Public Property Status() As IAppUser.UserStatus Implements IAppUser.Status
    Get
      Return _status
    End Get
    Set(ByVal Value As IAppUser.UserStatus)
      _status = Value
    End Set
  End Property

  Public ReadOnly Property IsNotActive() As Boolean Implements IAppUser.IsNotActive
    Get
      ' Any status other than Active counts as not active.
      Return Not (_status = IAppUser.UserStatus.Active)
    End Get
  End Property

#Region " Properties "

  Public Property Info() As New AppUserInfo

  Public Property Applications() As New List(Of String)

  Public Property CreatedWhen As DateTime?

  Public Property LastActivationReminderSentWhen As DateTime?

  Public ReadOnly Property NameString() As String Implements IAppUser.NameString
    Get
      If Not String.IsNullOrEmpty(Me.Username) Then
        ' Gives the last-name-first form, followed by the username in parentheses when a username
        ' is set.
        Return _info.Name.LastNameFirst & " (" & Me.Username & ")"
      Else
        Return _info.Name.LastNameFirst
      End If
    End Get
  End Property

  Public Property Permissions() As New List(Of String)

  ''' <summary>
  ''' As the default property, it lets a check be written as user("Edit").
  ''' </summary>
  Default Public ReadOnly Property HasPermission(ByVal permission As String) As Boolean
    Get
      Return Me.HasPermissions(New List(Of String)({permission}))
    End Get
  End Property

  Public ReadOnly Property HasPermissions(ByVal permissions As List(Of String)) As Boolean
    Get
      Return Me.HasPermissions(permissions, False)
    End Get
  End Property

  ''' <summary>
  ''' Declared without a type, so it returns Object. A one-item list is compared directly. An empty
  ''' list returns False even when requireAll is True. Example with {A, B} when the user holds only
  ''' A: without requireAll the loop returns True at A; with requireAll it sets False at B and
  ''' exits.
  ''' </summary>
  Public ReadOnly Property HasPermissions(ByVal permissions As List(Of String), ByVal requireAll As Boolean)
    Get
      Dim result As Boolean = False
      If permissions.Count = 1 Then
        result = _permissions.Contains(permissions.Item(0))
      ElseIf permissions.Count > 0 Then
        If requireAll Then result = True
        For Each perm In permissions
          If _permissions.Contains(perm) Then
            If Not requireAll Then
              result = True
              Exit For
            End If
          Else
            result = False
            If requireAll Then Exit For
          End If
        Next
      End If

      Return result
    End Get

  End Property

#End Region

#Region " Constructor "

  Public Sub New()
    ' The parameterless form passes an empty string as the id.
    Me.New(String.Empty)
  End Sub

  Sub New(ByVal id As Object)
    MyBase.New(id)
  End Sub


#End Region

End Class

End Namespace
