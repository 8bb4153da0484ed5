' The example site's download handler (registered as Download.axd in web.config):
' GET Download.axd?name=<file name> sends that file from App_Data as an attachment through
' AppHelper.DownloadFile. Only the file-name part of "name" is used.
Imports System.IO
Imports System.Web
Imports LANDAVEL.Apps.Common

Public Class DownloadHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim name = Path.GetFileName(If(context.Request.QueryString("name"), String.Empty))
        Dim file As New FileInfo(context.Server.MapPath("~/App_Data/" & name))
        AppHelper.DownloadFile(context.Response, file, MimeMapping.GetMimeMapping(name), name)
    End Sub

End Class
