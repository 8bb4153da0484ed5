' Cached resource that builds an App object from the Application element of the
' customConfiguration/systemConfiguration section. The entry is marked NotRemovable.
Imports Shenker.Library.Web.App.Configuration

Namespace Resources

  Public Class AppConfigurationResource
    Inherits CacheResourceBase

#Region " Properties "

    Private _systemElement As SystemConfigurationSection = DirectCast(System.Configuration.ConfigurationManager.GetSection("customConfiguration/systemConfiguration"), SystemConfigurationSection)
    ''' <summary>
    ''' Field initializers run in declaration order, so this line relies on _systemElement being
    ''' read first; reversing the two lines would dereference Nothing. Setting SystemElement later
    ''' does not refresh AppElement.
    ''' </summary>
    Private _appElement As AppConfigurationElement = _systemElement.Application

    Public Property CurrentApp() As App

    Public Property SystemElement() As SystemConfigurationSection
      Get
        Return _systemElement
      End Get
      Set(ByVal Value As SystemConfigurationSection)
        _systemElement = Value
      End Set
    End Property

    Public Property AppElement() As AppConfigurationElement
      Get
        Return _appElement
      End Get
      Set(ByVal Value As AppConfigurationElement)
        _appElement = Value
      End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New()
      ' Uses "AppConfiguration" as the default cache id.
      MyClass.New("AppConfiguration")
    End Sub

    Public Sub New(ByVal id As String)
      MyBase.New(id)
      MyBase.Priority = System.Web.Caching.CacheItemPriority.NotRemovable
    End Sub

#End Region

#Region " Methods "

    Public Overrides Function Build() As Object
      ' Build keeps the new App in CurrentApp as well as returning it.
      CurrentApp = New App(AppElement.Id, AppElement.Name)

      Return CurrentApp
    End Function

    Protected Sub BuildApplicationResources()

    End Sub

    Protected Sub BuildGlobalPageResources()

    End Sub


#End Region

  End Class

End Namespace
