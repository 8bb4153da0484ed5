' Hooks the web application's lifecycle events on top of ApplicationExtension. Error and end
' events go to the base class first, while start does nothing. On end, reflection reads the
' private static HttpRuntime instance and then its private shutdown message and stack fields into
' a dictionary.
Imports System.Security.Permissions
Imports System.Web
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.App.Authorization
Imports LANDAVEL.Apps.Common.Core
Imports Shenker.Library.Web.App
Imports Shenker.Library.Web.Security.Identity.Membership


Public Class AppExtension
    Inherits ApplicationExtension

    Public Overrides Sub Application_Error(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.Application_Error(sender, e)
    End Sub

    ''' <summary>
    ''' The empty body means the base class's start handling does not run for this application.
    ''' </summary>
    Public Overrides Sub Application_Start(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Public Overrides Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Application_End(sender, e)
        ' HttpRuntime exposes no public accessor for its running instance, so the non-public
        ' static field _theRuntime is read by reflection; InvokeMember throws if the framework has
        ' no field by that name.
        Dim TheRuntime As System.Web.HttpRuntime = _
        CType(GetType(System.Web.HttpRuntime).InvokeMember("_theRuntime", _
        System.Reflection.BindingFlags.NonPublic Or _
        System.Reflection.BindingFlags.Static Or _
        System.Reflection.BindingFlags.GetField, _
        Nothing, Nothing, Nothing), System.Web.HttpRuntime)
        Dim _dict As New Dictionary(Of String, Object)
        ' These private instance fields hold the text and stack trace describing why the runtime
        ' is shutting down.
        Dim _shutDownMessage As String = CType(TheRuntime.GetType.InvokeMember("_shutDownMessage", _
        System.Reflection.BindingFlags.NonPublic Or _
        System.Reflection.BindingFlags.Instance Or _
        System.Reflection.BindingFlags.GetField, _
        Nothing, TheRuntime, Nothing), String)

        Dim _shutDownStack As String = CType(TheRuntime.GetType.InvokeMember("_shutDownStack", _
        System.Reflection.BindingFlags.NonPublic Or _
        System.Reflection.BindingFlags.Instance Or _
        System.Reflection.BindingFlags.GetField, _
        Nothing, TheRuntime, Nothing), String)

        _dict.Add("Shutdown Message", _shutDownMessage)
        _dict.Add("Shutdown Stack", _shutDownStack)


    End Sub

End Class
