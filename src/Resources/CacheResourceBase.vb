Imports Shenker.Library.Web.App

Namespace Resources

  ''' <summary>
  ''' Gives each cached list its own CommonDB instance and a LogBuild that records nothing.
  ''' </summary>
  Public MustInherit Class CacheResourceBase
    Inherits CacheStorageResource

    ' NOTES: This is a base class used to consolidate common functions for this application's CacheStorageResource objects.

#Region " Constructor "

    Sub New(ByVal id As String)
      MyBase.New(id)
    End Sub

#End Region

#Region " Properties "

    Protected db As New CommonDB

#End Region


#Region " Methods "

    ''' <summary>
    ''' This override is empty, so LogBuild calls in subclasses currently do nothing.
    ''' </summary>
    Protected Overrides Sub LogBuild()

    End Sub

#End Region

    Public Overrides Function Retrieve() As Object
      Return MyBase.Retrieve()
    End Function
  End Class

End Namespace
