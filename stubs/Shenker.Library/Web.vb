' Stand-in for Shenker.Library.Web (the in-house framework's web application, cache and page bases).
Imports System.Configuration
Imports System.Runtime.Caching

Namespace Shenker.Library.Web.App

    Partial Public Class ApplicationBase : Inherits GenericObject
        Public Sub New(id As String, name As String)
            MyBase.New(id, name)
        End Sub
        Public ReadOnly Property CurrentContext As HttpContext
            Get
                Return HttpContext.Current
            End Get
        End Property
        ''' <summary>The application's virtual path, ending with "/" ("/" outside a request: touching
        ''' HttpRuntime outside ASP.NET would switch Mono's ConfigurationManager to web.config).</summary>
        Public ReadOnly Property Path As String
            Get
                Dim p = If(HttpContext.Current Is Nothing, "/", HttpContext.Current.Request.ApplicationPath)
                Return If(p.EndsWith("/"), p, p & "/")
            End Get
        End Property
    End Class

    ''' <summary>Base of the site's Global.asax class; ASP.NET calls its Application_* methods by name.
    ''' Each logs one line to standard error (the error with the request's last server error).</summary>
    Partial Public Class ApplicationExtension : Inherits HttpApplication
        Public Overridable Sub Application_Start(sender As Object, e As EventArgs)
            Console.Error.WriteLine("ApplicationExtension.Application_Start")
        End Sub
        Public Overridable Sub Application_Error(sender As Object, e As EventArgs)
            Dim ex = If(HttpContext.Current Is Nothing, Nothing, HttpContext.Current.Server.GetLastError())
            Console.Error.WriteLine("ApplicationExtension.Application_Error: " & If(ex Is Nothing, "", ex.Message))
        End Sub
        Public Overridable Sub Application_End(sender As Object, e As EventArgs)
            Console.Error.WriteLine("ApplicationExtension.Application_End")
        End Sub
    End Class

    ''' <summary>An object built once and kept in the process's memory cache (MemoryCache.Default) under its id,
    ''' with its priority; the same cache inside and outside ASP.NET.</summary>
    Partial Public MustInherit Class CacheStorageResource
        Public Sub New(id As String)
            Me.Id = id
        End Sub
        Public Property Id As String
        Public Property Priority As System.Web.Caching.CacheItemPriority = System.Web.Caching.CacheItemPriority.Default
        Public MustOverride Function Build() As Object
        Protected Overridable Sub LogBuild()
        End Sub
        Public Overridable Function Retrieve() As Object
            Dim item = MemoryCache.Default.Get(Id)
            If item Is Nothing Then
                item = Build()
                LogBuild()
                Dim policy As New CacheItemPolicy With {.Priority = If(Priority = System.Web.Caching.CacheItemPriority.NotRemovable, System.Runtime.Caching.CacheItemPriority.NotRemovable, System.Runtime.Caching.CacheItemPriority.Default)}
                If item IsNot Nothing Then MemoryCache.Default.Set(Id, item, policy)
            End If
            Return item
        End Function
    End Class

    ''' <summary>An object built once and kept in the application, session or request state under its id.</summary>
    Partial Public MustInherit Class StateStorageResource
        Public Enum ScopeOptions
            Application
            Session
            Request
        End Enum
        Public Sub New(id As String, scope As ScopeOptions)
            Me.Id = id : Me.Scope = scope
        End Sub
        Public Property Id As String
        Public Property Scope As ScopeOptions
        Public MustOverride Function Build() As Object
        Protected Overridable Sub LogBuild()
        End Sub
        Public Overridable Function Retrieve() As Object
            Dim ctx = HttpContext.Current
            Dim item As Object = Nothing
            Select Case Scope
                Case ScopeOptions.Application : item = ctx.Application(Id)
                Case ScopeOptions.Session : item = ctx.Session(Id)
                Case Else : item = ctx.Items(Id)
            End Select
            If item Is Nothing Then
                item = Build()
                LogBuild()
                Select Case Scope
                    Case ScopeOptions.Application : ctx.Application(Id) = item
                    Case ScopeOptions.Session : ctx.Session(Id) = item
                    Case Else : ctx.Items(Id) = item
                End Select
            End If
            Return item
        End Function
    End Class

End Namespace

Namespace Shenker.Library.Web.App.Configuration

    Public Class SystemConfigurationSection : Inherits ConfigurationSection
        <ConfigurationProperty("application")>
        Public ReadOnly Property Application As AppConfigurationElement
            Get
                Return CType(Me("application"), AppConfigurationElement)
            End Get
        End Property
    End Class

    Public Class AppConfigurationElement : Inherits ConfigurationElement
        <ConfigurationProperty("id")>
        Public ReadOnly Property Id As String
            Get
                Return CStr(Me("id"))
            End Get
        End Property
        <ConfigurationProperty("name")>
        Public ReadOnly Property Name As String
            Get
                Return CStr(Me("name"))
            End Get
        End Property
    End Class

End Namespace

Namespace Shenker.Library.Web.UI

    Partial Public Class PageBase : Inherits System.Web.UI.Page
        ''' <summary>The application object kept in the cache as "AppConfiguration".</summary>
        Public ReadOnly Property MyApp As Web.App.ApplicationBase
            Get
                Return TryCast(MemoryCache.Default.Get("AppConfiguration"), Web.App.ApplicationBase)
            End Get
        End Property
        Public Overridable Function Allow(action As String, params() As Object) As Boolean
            Return True
        End Function
    End Class

    Partial Public Class MasterBase : Inherits System.Web.UI.MasterPage
        Public ReadOnly Property ParentPage As PageBase
            Get
                Return TryCast(Page, PageBase)
            End Get
        End Property
    End Class

    Partial Public Class UserControlBase : Inherits System.Web.UI.UserControl
        Public Overridable Function Allow(action As String, params() As Object) As Boolean
            Return True
        End Function
    End Class

End Namespace
