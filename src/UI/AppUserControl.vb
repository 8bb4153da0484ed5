Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports Shenker.Library.Common
Imports Shenker.Library.Web
Imports Shenker.Library.Web.UI
Imports Telerik.Web.UI

Namespace UI
	''' <summary>
	''' Base class for the application's user controls: it reads shared settings and runs page-level
	''' operations by forwarding each call to the hosting page, which must be an AppBasePage.
	''' </summary>
	Public Class AppUserControl
		Inherits Shenker.Library.Web.UI.UserControlBase
		Implements IAppUserControl

		Public Sub New()

		End Sub
		Public ReadOnly Property ParentPage() As AppBasePage
			Get
				' CType throws an InvalidCastException when the control sits on any other page
				' type, and yields Nothing before the control is on a page, so every member below
				' that goes through ParentPage needs a hosted control.
				Return CType(Page, AppBasePage)
			End Get
		End Property

		Public ReadOnly Property MyAjaxManager() As RadAjaxManager
			Get
				Return ParentPage.MyAjaxManager
			End Get
		End Property

		Public ReadOnly Property MyAppPath() As String
			Get
				Return ParentPage.MyAppPath
			End Get
		End Property

		Public ReadOnly Property MySupportEmail() As String
			Get
				Return ParentPage.MySupportEmail
			End Get
		End Property

		Public ReadOnly Property MySalesEmail() As String
			Get
				Return ParentPage.MySalesEmail
			End Get
		End Property

		Public ReadOnly Property MyMessagingEmail() As String
			Get
				Return ParentPage.MyMessagingEmail
			End Get
		End Property

		Private _id As String
		''' <summary>
		''' Satisfies IAppUserControl.ID while keeping the value in the base control's own ID
		''' storage.
		''' </summary>
		Public Overrides Property ID As String Implements IAppUserControl.ID
			Get
				Return MyBase.ID
			End Get
			Set(value As String)
				MyBase.ID = value
			End Set
		End Property

		''' <summary>
		''' Empty hook that derived controls override to set themselves up.
		''' </summary>
		Public Overridable Sub Initialize()

		End Sub

		''' <summary>
		''' Empty hook that derived controls override to clear their state.
		''' </summary>
		Public Overridable Sub Reset()

		End Sub

		Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
			' Put user code to initialize the page here
		End Sub

		Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
			' Put user code to initialize the page here
		End Sub


		''' <summary>
		''' Permits every action with any parameters; derived controls override this to restrict.
		''' </summary>
		Public Overrides Function Allow(ByVal action As String, ByVal params() As Object) As Boolean
			Return True
		End Function

		Public Function LoadMyUserControl(ByVal controlName As String, ByVal parent As Control) As AppUserControl
			' The cast throws if the loaded control does not derive from AppUserControl.
			Return CType(ParentPage.LoadMyUserControl(controlName, parent), AppUserControl)
		End Function

		Public Sub RaisePostBackEvent(ByVal sourceControl As IPostBackEventHandler, ByVal eventArgument As String)
			ParentPage.RaisePostBackEvent(sourceControl, eventArgument)
		End Sub

		''' <summary>
		''' Overridable so a derived control can handle the request itself and call MyBase to keep
		''' the page's handling.
		''' </summary>
		Public Overridable Sub MyAjaxManager_AjaxRequest(ByVal sender As Object, ByVal e As AjaxRequestEventArgs)
			ParentPage.MyAjaxManager_AjaxRequest(sender, e)
		End Sub

		Public Overridable Sub MyAjaxManager_AjaxSettingCreated(ByVal sender As Object, ByVal e As AjaxSettingCreatedEventArgs)
			ParentPage.MyAjaxManager_AjaxSettingCreated(sender, e)
		End Sub

		Public Function GetMyAjaxManagerUpdatePanelId(ByVal containerId As String) As String
			Return ParentPage.GetMyAjaxManagerUpdatePanelId(containerId)
		End Function
	End Class
End Namespace
