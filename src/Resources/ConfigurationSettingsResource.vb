' Cached resource that loads configuration settings from the common database on Build and pins the
' entry as NotRemovable.
Imports System.Web.Caching

Namespace Resources

  Public Class ConfigurationSettingsResource
    Inherits CacheResourceBase

    Public Sub New()

      MyBase.New("ConfigurationSettingsResource")
      MyBase.Priority = CacheItemPriority.NotRemovable

    End Sub


    Public Overrides Function Build() As Object

      Dim settings = db.GetConfigurationSettings()
      LogBuild()

      Return settings

    End Function

  End Class

End Namespace
