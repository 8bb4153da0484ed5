' Sends a mail message through an SMTP server on the given host and reports the outcome as an
' ActionResult. Before sending, it puts the calling method's name and a JSON copy of the message
' into an error list. That list is written out only when the send fails, together with any inner
' exception message.
Imports System.Configuration

Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports Shenker.Library.Auditing

Imports System.Net.Mail

Namespace Messaging

  Public Class MessageCenter
    Inherits ObjectBase


#Region " Methods "

    Public Shared Function SendMessage(ByVal msg As MailMessage, ByVal host As String) As ActionResult

      Dim result As New ActionResult
      Dim errors As New List(Of String)

      ' Failures while gathering these diagnostics are swallowed, so they never stop the send
      ' below.
      Try
        ' Frame 1 is the method that called SendMessage, not SendMessage itself.
        Dim st As New StackFrame(1)
        Dim sf As System.Reflection.MethodBase = st.GetMethod
        Dim tp As Type = sf.DeclaringType
        Dim clsName As String = tp.ToString & "." & sf.Name

        errors.Add("Called From: " & clsName)


        Dim msgData As String = String.Empty
        msgData = Newtonsoft.Json.JsonConvert.SerializeObject(msg)

        errors.Add("Msg [" & msgData & "]")

      Catch ex As Exception

      End Try

      Try
        Using smtp As New SmtpClient(host)
          smtp.EnableSsl = True
          ' The port comes from the smtpPort app setting, with 25 passed as the default.
          smtp.Port = TextUtil.ParseInt(ConfigurationManager.AppSettings("smtpPort"), 25)
          smtp.Send(msg)
        End Using
        result.Entries.Add(New ActionResultItem(IActionResultItem.ActionStatus.Complete))
      Catch ex As Exception

        If (ex.InnerException IsNot Nothing) Then
          errors.Add("InnerException: " & ex.InnerException.Message)
        End If
        CommonDB.LogError("system", "sample-co.example", "Apps.Tools", "SendMessage", "", ex.Message, ex.StackTrace, TextUtil.JoinFromListOfString(errors, "; "))
        result.Entries.Add(New ActionResultItem(IActionResultItem.ActionStatus.Error, ex.Message))

        ' After logging, the failure is rethrown with only its message, so callers get an
        ' exception rather than the Error entry.
        Throw New Exception(ex.Message)
      End Try

      Return result

    End Function


#End Region

  End Class

End Namespace
