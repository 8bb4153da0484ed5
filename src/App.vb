' Wraps CommonDB data calls for member activity logging and temporary items, and turns the results
' of the temp-item calls into JSON status strings. Activity logging can run on a thread-pool
' thread: LogMemberActivityAsync starts LogMemberActivity through a delegate's BeginInvoke, and
' LogMemberActivityAsync_Completed ends it. Update and delete return a serialized JObject with
' Status Ok or Error. On Error they add ErrorCode A for an exception or B for a failure reported
' by the data call, plus an ErrorMessage.
Imports System.Web
Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.UI
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Auditing
Imports Shenker.Library.Web.App

Public Class App
    Inherits ApplicationBase

#Region "Delegate"
    ''' <summary>
    ''' Matches the signature of LogMemberActivity so the call can be started with BeginInvoke and
    ''' finished with EndInvoke.
    ''' </summary>
    Private Delegate Function LogMemberActivity_Delegate(ByVal activity As LANDAVELMemberActivity) As ActionResult
#End Region

#Region "Private Members"
    ''' <summary>
    ''' One CommonDB instance per App serves the data calls below, while LogError is called through
    ''' the type name instead.
    ''' </summary>
    Private dbCommon As New CommonDB
    ''' <summary>
    ''' Set once in the constructor from the base class, so this field keeps the context current at
    ''' construction, not at a later call.
    ''' </summary>
    Private _curContext As HttpContext
    Private _appPath As String
#End Region

    ''' <summary>
    ''' Each shorter constructor passes String.Empty for the missing id or name down the chain to
    ''' the two-argument form.
    ''' </summary>
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal id As String)
        Me.New(id, String.Empty)
    End Sub

    Public Sub New(ByVal id As String, ByVal name As String)
        MyBase.New(id, name)
        _curContext = MyBase.CurrentContext
        _appPath = MyBase.Path
    End Sub

    Public Function LogMemberActivityAsync(ByVal activity As LANDAVELMemberActivity) As Boolean

        Try
            Dim wrkDelegate As New LogMemberActivity_Delegate(AddressOf LogMemberActivity)
            ' BeginInvoke returns at once, so True only means the call was queued, not that the
            ' log write succeeded; the callback never reads the String.Empty state argument.
            Dim h As IAsyncResult = wrkDelegate.BeginInvoke(activity, AddressOf LogMemberActivityAsync_Completed, String.Empty)
            LogMemberActivityAsync = True
        Catch ex As Exception
            ' False only when starting the asynchronous call itself throws.
            LogMemberActivityAsync = False
        End Try
    End Function

    Public Sub LogMemberActivityAsync_Completed(ByVal r As IAsyncResult)
        ' The IAsyncResult returned by a delegate's BeginInvoke is a Remoting AsyncResult, and its
        ' AsyncDelegate gives back the delegate instance on which EndInvoke must be called.
        Dim ar As System.Runtime.Remoting.Messaging.AsyncResult = r
        Dim aDelegate As LogMemberActivity_Delegate = ar.AsyncDelegate
        ' EndInvoke has to be called once for each BeginInvoke to release the call's
        ' resources. It rethrows any exception raised inside LogMemberActivity; on this pool
        ' thread nothing else would catch it, and the worker process would stop.
        Try
            Dim actionResult As ActionResult = aDelegate.EndInvoke(ar)
        Catch ex As Exception
        End Try
    End Sub

    Public Function LogMemberActivity(ByVal activity As LANDAVELMemberActivity) As ActionResult
        Dim ar As New ActionResult
        ' Passes the activity straight to the data layer and returns its ActionResult unchanged.
        Return dbCommon.LogMemberActivity(activity)
    End Function

    Public Function GetTempItemValue(ByVal tempItemGUID As Guid) As String
        Return dbCommon.GetTempItemValue(tempItemGUID)
    End Function

    Public Function UpdateTempItemValue(ByVal tempItemGUID As Guid, ByVal tempItemValue As String, ByVal scope As String, ByVal user As String) As String
        Dim objReturn As New Newtonsoft.Json.Linq.JObject
        Try
            ' The data layer returns a GUID for the stored item, and Guid.Empty is treated as
            ' failure with error code B.
            Dim rv As Guid = dbCommon.UpdateTempItemValue(tempItemGUID, tempItemValue, scope, user)
            If Not rv = Guid.Empty Then
                objReturn("Object") = rv
                objReturn("Status") = "Ok"
            Else
                ' The log entry records the key, the full value and the scope so the failed call
                ' can be traced.
                CommonDB.LogError(user, "members-site.example", "LANDAVEL.Apps", "App.UpdateTempItemValue", "B", "Empty Guid", String.Empty, "tempItemGUID[" & tempItemGUID.ToString & "] tempItemValue[" & tempItemValue & "] scope[" & scope & "]")
                objReturn("Status") = "Error"
                objReturn("ErrorCode") = "B"
                objReturn("ErrorMessage") = "Empty GUID"
            End If

        Catch ex As Exception
            CommonDB.LogError(user, "members-site.example", "LANDAVEL.Apps", "App.UpdateTempItemValue", "A", ex.Message, ex.StackTrace, "tempItemGUID[" & tempItemGUID.ToString & "] tempItemValue[" & tempItemValue & "] scope[" & scope & "]")
            objReturn("Status") = "Error"
            objReturn("ErrorCode") = "A"
            objReturn("ErrorMessage") = ex.Message
        End Try
        ' Errors from the update are reported inside the returned JSON instead of being thrown to
        ' the caller.
        Return objReturn.ToString
    End Function

    Public Function DeleteTempItemValue(ByVal tempItemValue As Guid, ByVal userName As String) As String
        Dim objReturn As New Newtonsoft.Json.Linq.JObject
        Try
            Dim rv As ActionResult = dbCommon.DeleteTempItemValue(tempItemValue, userName)
            ' Only ActionStatus.Success counts as Ok. Any other status returns code B with the
            ' Message values of the result entries, and unlike the update path this case is not
            ' logged.
            If rv.Status = IActionResultItem.ActionStatus.Success Then
                objReturn("Status") = "Ok"
            Else
                objReturn("Status") = "Error"
                objReturn("ErrorCode") = "B"
                objReturn("ErrorMessage") = rv.Entries.ToStringList("Message")
            End If
        Catch ex As Exception
            CommonDB.LogError(userName, "members-site.example", "LANDAVEL.Apps", "App.DeleteTempItemValue", "A", ex.Message, ex.StackTrace, "tempItemValue[" & tempItemValue.ToString & "]")
            objReturn("Status") = "Error"
            objReturn("ErrorCode") = "A"
            objReturn("ErrorMessage") = ex.Message
        End Try
        Return objReturn.ToString
    End Function
End Class
