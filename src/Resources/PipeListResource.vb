' Cached resource whose Build fetches the pipe list from the common database, then calls LogBuild.
Namespace Resources

  Public Class PipeListResource
    Inherits CacheResourceBase

    Public Sub New()
      MyBase.New("PipeListResource")
    End Sub

    Public Overrides Function Build() As Object

      Dim results = db.GetPipes()
      LogBuild()

      Return results

    End Function

  End Class


End Namespace
