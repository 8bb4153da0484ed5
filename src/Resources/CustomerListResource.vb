Imports Shenker.Library.Web.App

Namespace Resources

  Public Class CustomerListResource
    Inherits CacheResourceBase

    ' NOTES: link to common databse


#Region " Constructor "

    ''' <summary>
    ''' This is a separate CommonDB instance alongside the inherited db field.
    ''' </summary>
    Private dbCommon As New CommonDB
    Private _userId As String

    Sub New(ByVal userId As String)
      MyClass.New("CustomerListResource", userId)
    End Sub

    Sub New(ByVal id As String, ByVal userId As String)
      MyBase.New(id)
      ' The user id is used only to attribute logged errors.
      _userId = userId
      MyBase.Priority = Web.Caching.CacheItemPriority.NotRemovable
    End Sub


#End Region


#Region " Methods "

    Public Overrides Function Build() As Object

      Dim dtStart As DateTime = Now
      Dim dtEnd As DateTime = DateTime.MinValue
      Dim results As DataSet = New DataSet()

      Try

        ' NOTES: This data here becomes a fail over cache, meaning that it is only called once at startup, after which we recycle the data in cache...

        results = dbCommon.GetGRMSData_Customers(String.Empty, String.Empty)
        dtEnd = Now

      Catch ex As Exception
        ' Failures are logged and rethrown, so an empty DataSet is never returned and cached.
        CommonDB.LogError(_userId, "www.sample-co.example", "Website", "GetGRMSData_Customers", String.Empty, ex.Message, ex.StackTrace, String.Empty)
        Throw
      Finally

      End Try

      Return results

    End Function


#End Region


  End Class

End Namespace
