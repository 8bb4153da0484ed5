Imports Shenker.Library.Web.App
Namespace Resources

''' <summary>
''' This is the StateStorageResource counterpart of CacheResourceBase. Each subclass must supply
''' Build and pick a scope.
''' </summary>
Public MustInherit Class StateResourceBase
  Inherits StateStorageResource

  ' NOTES: This is a base class used to consolidate common functions for this application's StateStorageResource objects.

  Protected db As New CommonDB

  Public Sub New(ByVal id As String, ByVal scope As StateStorageResource.ScopeOptions)
    MyBase.New(id, scope)
  End Sub

  Public MustOverride Overrides Function Build() As Object

  ''' <summary>
  ''' This override is empty, so LogBuild calls in subclasses do nothing.
  ''' </summary>
  Protected Overrides Sub LogBuild()

  End Sub

  Public Overrides Function Retrieve() As Object
    Return MyBase.Retrieve()
  End Function

End Class

End Namespace
