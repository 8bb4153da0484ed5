' A mail notification that a subscription handler can trigger, which sends only while Enabled is
' set.
Option Strict On

Imports Shenker.Library.Auditing
Imports Shenker.Library.Messaging
Imports Shenker.Library.Utilities

Namespace Messaging
	Public Class AppMailNotification
		Inherits Shenker.Library.Messaging.MailNotification
		Implements ISubscriptionHandler

#Region "Fields"

		Private _enabled As Boolean

#End Region

#Region "Properties"

		Public Property Enabled As Boolean
			Get
				Return _enabled
			End Get
			Set(value As Boolean)
				_enabled = value
			End Set
		End Property

#End Region

#Region "Constructors"

		Public Sub New()
			Me.New(String.Empty)
		End Sub
		Public Sub New(host As String)
			Me.New(String.Empty, host)
		End Sub
		Public Sub New(id As String, host As String)
			' The base receives only the host; the id is assigned afterwards.
			MyBase.New(host)

			Me.Id = id

		End Sub

#End Region

#Region "Methods"

		Public Function Handle() As ActionResult Implements ISubscriptionHandler.Handle
			' A disabled instance returns Nothing rather than an ActionResult, so callers must
			' check for null.
			If Me.Enabled Then
				Return MyBase.Notify
			Else
				Return Nothing
			End If
		End Function

#End Region

	End Class

End Namespace
