' Stand-in for Shenker.Library.Messaging (the in-house framework's mail notification).
Imports System.Net.Mail
Imports Shenker.Library.Auditing

Namespace Shenker.Library.Messaging

    Public Interface ISubscriptionHandler
        Function Handle() As ActionResult
    End Interface

    ''' <summary>A mail message sent through an SMTP host, on the port of appSetting smtpPort (25 without it), always with TLS.</summary>
    Partial Public Class MailNotification : Inherits GenericObject
        Public Sub New(host As String)
            Me.Host = host
        End Sub
        Public Property Host As String
        Public Property From As String
        Public Property [To] As New List(Of String)
        Public Property Subject As String
        Public Property Body As String
        Public Property IsBodyHtml As Boolean = True

        Public Overridable Function Notify() As ActionResult
            Dim rv As New ActionResult
            Try
                Dim port As Integer = 25
                Integer.TryParse(System.Configuration.ConfigurationManager.AppSettings("smtpPort"), port)
                Using client As New SmtpClient(Host, If(port > 0, port, 25)) With {.EnableSsl = True}
                    Using msg As New MailMessage With {.From = New MailAddress(From), .Subject = Subject, .Body = Body, .IsBodyHtml = IsBodyHtml}
                        For Each address In [To]
                            msg.To.Add(address)
                        Next
                        client.Send(msg)
                    End Using
                End Using
            Catch ex As Exception
                rv.Entries.Add(New ActionResultItem("Notify", IActionResultItem.ActionStatus.Error, ex.Message))
            End Try
            Return rv
        End Function
    End Class

End Namespace
