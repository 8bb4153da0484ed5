' Cached resource whose Build fetches material properties from the common database, calls
' LogBuild, and returns the result.
Namespace Resources

  Public Class MaterialListResource
    Inherits CacheResourceBase

    Public Sub New()
      MyBase.New("MaterialListResource")
    End Sub

    Public Overrides Function Build() As Object

      Dim results = db.GetMaterialProperties()
      LogBuild()

      Return results

    End Function

  End Class


End Namespace
