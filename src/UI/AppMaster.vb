' Provides a master page base that reaches back to its AppBasePage for the AJAX manager, the
' application path and user-control loading, by casting its page with CType.
Imports Shenker.Library.Web.UI

Namespace UI
    Public Class AppMaster
        Inherits MasterBase

        Public Overloads ReadOnly Property ParentPage() As AppBasePage
            Get
                Return CType(Me.Page, AppBasePage)
            End Get
        End Property

        Public Overridable ReadOnly Property MyScriptManager() As System.Web.UI.ScriptManager
            Get
                ' Returns a fresh ScriptManager, not added to any page, on every read.
                Return New System.Web.UI.ScriptManager
            End Get
        End Property

        Public ReadOnly Property MyAjaxManager() As Telerik.Web.UI.RadAjaxManager
            Get
                Return Me.ParentPage.MyAjaxManager
            End Get
        End Property

        Public Overridable ReadOnly Property BodyControl() As System.Web.UI.HtmlControls.HtmlGenericControl
            Get
                ' Returns Nothing by default; masters that expose a body element override this.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property MyAppPath() As String
            Get
                Return Me.ParentPage.MyAppPath
            End Get
        End Property

        Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        End Sub

        Public Function LoadMyUserControl(ByVal controlName As String, ByVal parent As Web.UI.Control) As IAppUserControl
            ' The cast throws InvalidCastException if the loaded control does not implement
            ' IAppUserControl.
            Return CType(ParentPage.LoadMyUserControl(controlName, parent), IAppUserControl)
        End Function

    End Class

End Namespace
