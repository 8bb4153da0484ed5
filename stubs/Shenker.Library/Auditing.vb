' Stand-in for Shenker.Library.Auditing: the result of an action, with one entry per outcome.
' An empty result reports Success. The success spellings share one value, and so do the failure spellings.
Namespace Shenker.Library.Auditing

    Public Interface IActionResultItem
        Enum ActionStatus
            Success = 0
            Successful = 0
            Ok = 0
            Complete = 0
            Completed = 0
            [Error] = 1
            Failure = 1
            Failed = 1
            Exception = 1
            WarningNotification = 2
        End Enum
        Property Name As String
        Property Message As String
    End Interface

    <Serializable>
    Partial Public Class ActionResultItem : Implements IActionResultItem

        Public Enum ActionStatus
            Success = 0
            Successful = 0
            Ok = 0
            Complete = 0
            Completed = 0
            [Error] = 1
            Failure = 1
            Failed = 1
            Exception = 1
            WarningNotification = 2
        End Enum

        Public Sub New(status As IActionResultItem.ActionStatus)
            Me.Status = status
        End Sub
        Public Sub New(status As IActionResultItem.ActionStatus, message As String)
            Me.Status = status : Me.Message = message
        End Sub
        Public Sub New(name As String, status As IActionResultItem.ActionStatus)
            Me.Name = name : Me.Status = status
        End Sub
        Public Sub New(name As String, status As IActionResultItem.ActionStatus, message As String)
            Me.Name = name : Me.Status = status : Me.Message = message
        End Sub
        Public Sub New(name As String, status As IActionResultItem.ActionStatus, data As List(Of Object), message As String)
            Me.Name = name : Me.Status = status : Me.Data = data : Me.Message = message
        End Sub
        Public Sub New(status As ActionStatus)
            Me.New(CType(status, IActionResultItem.ActionStatus))
        End Sub
        Public Sub New(status As ActionStatus, message As String)
            Me.New(CType(status, IActionResultItem.ActionStatus), message)
        End Sub
        Public Sub New(name As String, status As ActionStatus)
            Me.New(name, CType(status, IActionResultItem.ActionStatus))
        End Sub
        Public Sub New(name As String, status As ActionStatus, message As String)
            Me.New(name, CType(status, IActionResultItem.ActionStatus), message)
        End Sub
        Public Sub New(name As String, status As ActionStatus, data As List(Of Object), message As String)
            Me.New(name, CType(status, IActionResultItem.ActionStatus), data, message)
        End Sub

        Public Property Name As String Implements IActionResultItem.Name
        Public Property Message As String Implements IActionResultItem.Message
        Public Property Status As IActionResultItem.ActionStatus
        Public Property Data As List(Of Object)

    End Class

    <Serializable>
    Public Class ActionResultItemList : Inherits List(Of ActionResultItem)
        ''' <summary>The named property of every entry, one per line.</summary>
        Public Function ToStringList(propertyName As String, Optional delimiter As String = vbCrLf) As String
            Dim p = GetType(ActionResultItem).GetProperty(propertyName)
            Return String.Join(delimiter, Me.Select(Function(e) If(p.GetValue(e), "").ToString()))
        End Function
    End Class

    <Serializable>
    Partial Public Class ActionResult
        Public ReadOnly Property Entries As New ActionResultItemList

        ''' <summary>The first failure or warning among the entries; Success when there is none.</summary>
        Public ReadOnly Property Status As IActionResultItem.ActionStatus
            Get
                Dim worst = IActionResultItem.ActionStatus.Success
                For Each e In Entries
                    If e.Status = IActionResultItem.ActionStatus.Error Then Return e.Status
                    If e.Status <> IActionResultItem.ActionStatus.Success Then worst = e.Status
                Next
                Return worst
            End Get
        End Property
    End Class

End Namespace
