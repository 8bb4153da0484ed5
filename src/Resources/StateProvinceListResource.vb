' Cached resource that loads states and provinces through a CommonDB instance of its own, not the
' inherited db.
Namespace Resources

Public Class StateProvinceListResource
  Inherits CacheResourceBase

  Sub New()
    MyBase.New("StateProvinceListResource")
  End Sub

  Private dbCommon As New CommonDB

  Public Overrides Function Build() As Object

    Dim results = dbCommon.GetStateProvinces()
    LogBuild()

    Return results

  End Function

End Class

End Namespace
