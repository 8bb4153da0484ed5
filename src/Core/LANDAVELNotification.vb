' Holds one serializable notification: a severity of message, warning or error, an optional
' category and a message text, on top of the id kept by GenericObject. Each constructor overload
' chains into the four-argument one, so any omitted value becomes the Message type or an empty
' string.
Imports Shenker.Library

Namespace Core

    ''' <summary>
    ''' General notification information.
    ''' </summary>
    ''' <remarks>
    ''' 12/08/2020      Initial version.
    ''' </remarks>
    <Serializable()>
    Public Class LANDAVELNotification : Inherits GenericObject

#Region "Properties"

        ''' <summary>
        ''' Three severity levels. Message is the first member, so it is also the value an unset
        ''' field of this type holds.
        ''' </summary>
        Public Enum NotificationTypes
            Message
            Warning
            [_Error]
        End Enum

        Private _notificationType As NotificationTypes
        Public Property NotificationType As NotificationTypes
            Get
                Return Me._notificationType
            End Get
            Set(value As NotificationTypes)
                Me._notificationType = value
            End Set
        End Property

        Private _category As String
        Public Property Category As String
            Get
                Return Me._category
            End Get
            Set(value As String)
                Me._category = value
            End Set
        End Property

        Private _message As String
        Public Property Message As String
            Get
                Return Me._message
            End Get
            Set(value As String)
                Me._message = value
            End Set
        End Property

#End Region

#Region "Methods"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Gives an empty id, Message type, and empty category and message.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal id As String)
            Me.New(id, NotificationTypes.Message, String.Empty, String.Empty)
        End Sub

        Public Sub New(ByVal id As String, message As String)
            Me.New(id, NotificationTypes.Message, String.Empty, message)
        End Sub

        Public Sub New(ByVal id As String, type As NotificationTypes, message As String)
            Me.New(id, type, String.Empty, message)
        End Sub

        ''' <summary>
        ''' Every other overload ends here, so the base constructor receives the id exactly once.
        ''' Category and message are stored as passed, so Nothing is kept as Nothing.
        ''' </summary>
        Public Sub New(ByVal id As String, type As NotificationTypes, category As String, message As String)
            MyBase.New(id)
            Me._notificationType = type
            Me._category = category
            Me._message = message
        End Sub

#End Region

    End Class

End Namespace
