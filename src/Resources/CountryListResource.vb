' Cached resource whose Build loads the country list from the common database and returns it
' unchanged.
Namespace Resources

  Public Class CountryListResource
    Inherits CacheResourceBase

    Public Sub New()
      MyBase.New("CountryListResource")
    End Sub

    Public Overrides Function Build() As Object

      Dim results = db.GetCountries()
      LogBuild()

      Return results

    End Function

  End Class


End Namespace
