' Provides a base page that builds shared Telerik controls during Init and offers helpers for AJAX
' settings, client alerts, script registration, popup windows and paths read from configuration.
' Flags set before Init decide which controls SetSharedTelerikComponents creates. The AJAX manager
' and window manager go straight into the form, and the other controls go into a shared panel that
' is appended after them. Page_Load then publishes the window manager's client object to a global
' script variable. The alert and window helpers queue script on the AJAX manager's response
' scripts, while the ScriptManager helpers register startup or block scripts instead.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Collections.Generic
Imports Shenker.Library.Web.UI
Imports Shenker.Library.Utilities
Imports System.Configuration

Namespace UI
    Public Class AppBasePage
        Inherits PageBase

        ''' <summary>
        ''' Container for the opt-in shared controls; it is recreated on each call to
        ''' SetSharedTelerikComponents and added to the form after the managers.
        ''' </summary>
        Protected WithEvents _sharedPanel As Panel
        Protected WithEvents _radSharedCalendar As RadCalendar
        Protected WithEvents _radSharedTimeView As RadTimeView
        Public WithEvents _radAjaxManager As RadAjaxManager
        ''' <summary>
        ''' Client IDs of the update panels the AJAX manager has created, collected without
        ''' duplicates by MyAjaxManager_AjaxSettingCreated and searched by
        ''' GetMyAjaxManagerUpdatePanelId.
        ''' </summary>
        Public _radAjaxManagerUpdatePanelIds As List(Of String)
        Protected WithEvents _radWindowManager As RadWindowManager
        Protected WithEvents _radFormDecorator As RadFormDecorator
        Protected WithEvents _radGlobalLoadingPanel As RadAjaxLoadingPanel
        ''' <summary>
        ''' The six Use flags are read only by SetSharedTelerikComponents, which runs in Init, so a
        ''' change takes effect only if made before Init, such as in a derived constructor or
        ''' PreInit.
        ''' </summary>
        Private _useSharedAjaxManager As Boolean
        Private _useSharedCalendar As Boolean
        Private _useSharedWindowManager As Boolean
        Private _useSharedTimeView As Boolean
        Private _useSharedFormDecorator As Boolean
        Private _useGlobalLoadingPanel As Boolean

        Public Overridable ReadOnly Property MyMaster() As AppMaster
            Get
                ' CType throws InvalidCastException when the page's master is not an AppMaster.
                Return CType(Me.Master, AppMaster)
            End Get
        End Property

        Public Shadows ReadOnly Property MyApp() As Shenker.Library.Web.App.ApplicationBase
            Get
                Return MyBase.MyApp
            End Get
        End Property

        Public ReadOnly Property MyAppPath() As String
            Get
                Return Me.Request.ApplicationPath
            End Get
        End Property

        Public Overridable ReadOnly Property MyScriptManager() As ScriptManager
            Get
                ' The base AppMaster returns a new ScriptManager on each read, so repeated reads
                ' do not yield the same object unless the master overrides that property.
                Return MyMaster.MyScriptManager
            End Get
        End Property

        Public Property LatestLoadedControlName() As String
            Get
                ' Kept in ViewState so the name survives postbacks; an empty string is returned
                ' until a control has been loaded.
                Return IIf(Me.ViewState("_LatestLoadedControlName") Is Nothing, String.Empty, Me.ViewState("_LatestLoadedControlName"))
            End Get
            Set(ByVal Value As String)
                Me.ViewState("_LatestLoadedControlName") = Value
            End Set
        End Property

        ''' <summary>
        ''' Each of these settings readers returns Nothing when its key is absent from appSettings.
        ''' </summary>
        Public ReadOnly Property MySupportEmail() As String
            Get
                Return ConfigurationManager.AppSettings("SupportEmail")
            End Get
        End Property

        Public ReadOnly Property MySupportContact() As String
            Get
                Return ConfigurationManager.AppSettings("SupportContact")
            End Get
        End Property

        Public ReadOnly Property MySalesEmail() As String
            Get
                Return ConfigurationManager.AppSettings("SalesEmail")
            End Get
        End Property

        Public ReadOnly Property MyMessagingEmail() As String
            Get
                Return ConfigurationManager.AppSettings("MessagingEmail")
            End Get
        End Property

        Public ReadOnly Property MyMailhost() As String
            Get
                Return ConfigurationManager.AppSettings("SystemMailhost")
            End Get
        End Property

        Public ReadOnly Property MyDataTempStoragePath() As String
            Get
                ' The application path is prefixed before mapping, so the configured value must be
                ' relative to the application root.
                Return Server.MapPath(MyAppPath & ConfigurationManager.AppSettings("DataTempStoragePath"))
            End Get
        End Property

        Public ReadOnly Property MyFileStorageRootPath() As String
            Get
                Return ConfigurationManager.AppSettings("FileStorageRootFolderPath")
            End Get
        End Property

        Public ReadOnly Property MyDeletedStoragePath() As String
            Get
                ' Subfolder names are appended directly, so the configured root must end with a
                ' directory separator; a root of D:\files\ gives D:\files\_deleted\.
                Return MyFileStorageRootPath & "_deleted" & System.IO.Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property MyDrawingsStoragePath() As String
            Get
                Return MyFileStorageRootPath & "drawings" & System.IO.Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property MyTempStoragePath() As String
            Get
                Return MyFileStorageRootPath & "_temp" & System.IO.Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property MyExportStorageRootPath() As String
            Get
                Return ConfigurationManager.AppSettings("ExportStorageRootFolderPath")
            End Get
        End Property

        Public ReadOnly Property MySharedPanel() As Panel
            Get
                Return _sharedPanel
            End Get
        End Property

        Public ReadOnly Property MyAjaxManager() As RadAjaxManager
            Get
                Return _radAjaxManager
            End Get
        End Property

        Public ReadOnly Property MyAjaxManagerUpdatePanelIds() As List(Of String)
            Get
                Return _radAjaxManagerUpdatePanelIds
            End Get
        End Property

        Public ReadOnly Property MySharedPopupCalendar() As RadCalendar
            Get
                Return _radSharedCalendar
            End Get
        End Property

        Public ReadOnly Property MySharedPopupTimeView() As RadTimeView
            Get
                Return _radSharedTimeView
            End Get
        End Property

        Public Property MySharedFormDecorator() As RadFormDecorator
            Get
                Return _radFormDecorator
            End Get
            Set(ByVal Value As RadFormDecorator)
                _radFormDecorator = Value
            End Set
        End Property

        Public Property MyGlobalLoadingPanel() As RadAjaxLoadingPanel
            Get
                Return _radGlobalLoadingPanel
            End Get
            Set(ByVal Value As RadAjaxLoadingPanel)
                _radGlobalLoadingPanel = Value
            End Set
        End Property

        Public ReadOnly Property MyWindowManager() As RadWindowManager
            Get
                Return _radWindowManager
            End Get
        End Property

        Public Property UseSharedAjaxManager() As Boolean
            Get
                Return _useSharedAjaxManager
            End Get
            Set(ByVal value As Boolean)
                _useSharedAjaxManager = value
            End Set
        End Property

        Public Property UseSharedCalendar() As Boolean
            Get
                Return _useSharedCalendar
            End Get
            Set(ByVal value As Boolean)
                _useSharedCalendar = value
            End Set
        End Property

        Public Property UseSharedTimeView() As Boolean
            Get
                Return _useSharedTimeView
            End Get
            Set(ByVal value As Boolean)
                _useSharedTimeView = value
            End Set
        End Property

        Public Property UseSharedFormDecorator() As Boolean
            Get
                Return _useSharedFormDecorator
            End Get
            Set(ByVal value As Boolean)
                _useSharedFormDecorator = value
            End Set
        End Property

        Public Property UseGlobalLoadingPanel() As Boolean
            Get
                Return _useGlobalLoadingPanel
            End Get
            Set(ByVal value As Boolean)
                _useGlobalLoadingPanel = value
            End Set
        End Property

        Public Property UseSharedWindowManager() As Boolean
            Get
                Return _useSharedWindowManager
            End Get
            Set(ByVal value As Boolean)
                _useSharedWindowManager = value
            End Set
        End Property

        ''' <summary>
        ''' Only the AJAX manager and window manager are on by default; the calendar, time view,
        ''' form decorator and loading panel must be opted into.
        ''' </summary>
        Public Sub New()
            _useSharedCalendar = False
            _useSharedTimeView = False
            _useSharedAjaxManager = True
            _useSharedWindowManager = True
            _useSharedFormDecorator = False
            _useGlobalLoadingPanel = False
            _radAjaxManagerUpdatePanelIds = New List(Of String)()
        End Sub

        Private Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

        End Sub

        Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        End Sub

        Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            ' Creating the shared controls in Init puts them in the control tree before view state
            ' and postback data are processed.
            SetSharedTelerikComponents()
        End Sub

        Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' The startup function unhooks itself from the Sys.Application load event on its first
            ' run, so the global windowManager is assigned once and not on later load events.
            ' Reading ClientID here needs the window manager to have been created in Init.
            Dim js As String = "function f(){Sys.Application.remove_load(f); windowManager = $find('" + _radWindowManager.ClientID + "');} Sys.Application.add_load(f);"
            ' A fixed key means any further registration with this key on the same page is
            ' ignored.
            ScriptManager.RegisterStartupScript(Page, Page.GetType(), "startupScript", js, True)
        End Sub

        Private Sub SetAjaxManagerSettings()

        End Sub

        Public Sub SetSharedTelerikComponents()
            ' The shared panel is always created and added to the form, even when no opt-in
            ' control is placed in it.
            _sharedPanel = New Panel()

            If _useSharedAjaxManager = True Then
                _radAjaxManager = New RadAjaxManager
                _radAjaxManager.ID = "_AppAjaxManager"
                _radAjaxManager.RestoreOriginalRenderDelegate = True
                ' Added directly to the form rather than to the shared panel; AddAjaxSetting and
                ' the script helpers reach it through _radAjaxManager.
                Me.Form.Controls.Add(_radAjaxManager)
            End If

            If _useSharedWindowManager Then
                _radWindowManager = New RadWindowManager

                _radWindowManager.ID = "Singleton"
                _radWindowManager.Skin = "Windows7"

                _radWindowManager.VisibleTitlebar = True
                _radWindowManager.VisibleStatusbar = False

                _radWindowManager.ShowContentDuringLoad = False

                _radWindowManager.Modal = True
                _radWindowManager.ReloadOnShow = True
                ' The flags are combined by addition, which gives the same result as Or only
                ' because each value is a distinct bit.
                _radWindowManager.Behaviors = WindowBehaviors.Close + WindowBehaviors.Move + WindowBehaviors.Maximize + WindowBehaviors.Resize
                ' The window manager's z-index of 7500 stays below the global loading panel, whose
                ' ZIndex is Integer.MaxValue.
                _radWindowManager.Style("z-index") = "7500"

                _radWindowManager.ShowOnTopWhenMaximized = False

                _radWindowManager.KeepInScreenBounds = True
                _radWindowManager.DestroyOnClose = True
                Me.Form.Controls.Add(_radWindowManager)
            End If

            If _useSharedCalendar Then
                _radSharedCalendar = New RadCalendar()
                _radSharedCalendar.ID = "_SharedRadCalendar"
                _radSharedCalendar.Skin = "Windows7"
                _radSharedCalendar.EnableMultiSelect = False
                _radSharedCalendar.RangeMinDate = CDate("1/1/1900")
                _radSharedCalendar.ShowRowHeaders = False
                _radSharedCalendar.UseColumnHeadersAsSelectors = False
                _radSharedCalendar.BorderColor = System.Drawing.ColorTranslator.FromHtml("#E3EFFF")
                _radSharedCalendar.BorderWidth = 1
                ' Fast navigation moves the calendar by 12 months per step.
                _radSharedCalendar.FastNavigationStep = 12
                _sharedPanel.Controls.Add(_radSharedCalendar)
            End If

            If _useSharedTimeView Then
                _radSharedTimeView = New RadTimeView
                _radSharedTimeView.ID = "_SharedRadTimeView"
                _radSharedTimeView.Skin = "Windows7"
                _radSharedTimeView.Columns = 2
                _radSharedTimeView.RenderDirection = RepeatDirection.Vertical
                _radSharedTimeView.StartTime = New TimeSpan(0, 0, 0)
                _radSharedTimeView.EndTime = New TimeSpan(23, 45, 0)
                ' With a 60-minute interval starting at 00:00 and an end of 23:45, the entries
                ' fall on whole hours and are laid out in two vertical columns.
                _radSharedTimeView.Interval = New TimeSpan(0, 60, 0)
                _sharedPanel.Controls.Add(_radSharedTimeView)
            End If

            If _useSharedFormDecorator = True Then
                _radFormDecorator = New RadFormDecorator()
                _radFormDecorator.ID = "_SharedRadFormDecorator"
                _radFormDecorator.Skin = "Bootstrap"
                ' The decorated control types are combined by adding distinct flag values, as with
                ' the window behaviors.
                _radFormDecorator.DecoratedControls = FormDecoratorDecoratedControls.CheckBoxes + FormDecoratorDecoratedControls.RadioButtons + FormDecoratorDecoratedControls.Scrollbars

                _sharedPanel.Controls.Add(_radFormDecorator)
            End If

            If _useGlobalLoadingPanel = True Then
                _radGlobalLoadingPanel = New RadAjaxLoadingPanel()
                _radGlobalLoadingPanel.ID = "lpGlobal"
                _radGlobalLoadingPanel.Transparency = 25
                _radGlobalLoadingPanel.BackColor = Drawing.Color.White
                _radGlobalLoadingPanel.Skin = "Bootstrap"
                ' MinDisplayTime is in milliseconds, so the panel stays visible for at least half
                ' a second once shown.
                _radGlobalLoadingPanel.MinDisplayTime = 500
                ' Integer.MaxValue keeps the loading panel above every other z-index, including
                ' the window manager's 7500.
                _radGlobalLoadingPanel.ZIndex = Integer.MaxValue

                _sharedPanel.Controls.Add(_radGlobalLoadingPanel)
            End If

            Me.Form.Controls.Add(_sharedPanel)
        End Sub

        Public Overrides Function Allow(ByVal action As String, ByVal params() As Object) As Boolean
            ' Grants every action, regardless of its name or parameters.
            Return True
        End Function

        Public Function LoadMyUserControl(ByVal controlName As String, ByVal parent As Web.UI.Control) As System.Web.UI.UserControl
            Dim s As String
            Dim ctl As Control

            ' The tracked control is removed first, so at most one control loaded through this
            ' method stays under parent. Asking for that same name again removes it and loads a
            ' new instance.
            If Not String.IsNullOrEmpty(LatestLoadedControlName) Then
                Dim ctlToRemove As Control = parent.FindControl(FormatControlName(LatestLoadedControlName))
                If Not ctlToRemove Is Nothing Then
                    parent.Controls.Remove(ctlToRemove)
                End If
            End If

            ' The ID is the path before the first dot with slashes and tildes removed, which
            ' matches FormatControlName: ~/Controls/Edit.ascx becomes ControlsEdit.
            s = controlName.Split(".")(0)
            ctl = parent.FindControl(FormatControlName(controlName))

            ' LatestLoadedControlName changes only when a new control is loaded; a control already
            ' found under parent is returned as it is.
            If ctl Is Nothing Then
                Dim uc As UserControl
                uc = CType(LoadControl(controlName), UserControl)
                ctl = uc
                uc.ID = s.Replace("/", "").Replace("~", "")
                parent.Controls.Add(uc)
                LatestLoadedControlName = controlName
            End If

            Return ctl
        End Function

        Public Function FormatControlName(ByVal controlName As String) As String
            ' Only the text before the first dot is kept, so a dot anywhere earlier in the path
            ' also cuts the name there.
            Return controlName.Split(".")(0).Replace("/", "").Replace("~", "")
        End Function

        ''' <summary>
        ''' Does nothing here; derived pages can override it to handle AJAX requests raised from the
        ''' client.
        ''' </summary>
        Public Overridable Sub MyAjaxManager_AjaxRequest(ByVal sender As Object, ByVal e As AjaxRequestEventArgs) Handles _radAjaxManager.AjaxRequest

        End Sub

        Public Overridable Sub MyAjaxManager_AjaxSettingCreated(ByVal sender As Object, ByVal e As AjaxSettingCreatedEventArgs) Handles _radAjaxManager.AjaxSettingCreated
            ' Records each update panel's ClientID once, in creation order.
            If Not _radAjaxManagerUpdatePanelIds.Contains(e.UpdatePanel.ClientID) Then
                _radAjaxManagerUpdatePanelIds.Add(e.UpdatePanel.ClientID)
            End If
        End Sub

        Public Function GetMyAjaxManagerUpdatePanelId(ByVal ContainerId As String) As String
            For Each str As String In _radAjaxManagerUpdatePanelIds
                ' Returns the first recorded id whose text after the last underscore, as given by
                ' TextUtil.RightFromLast, equals ContainerId followed by Panel. For ContainerId
                ' Grid, an id ending in _GridPanel matches.
                If TextUtil.RightFromLast(str, "_") = ContainerId & "Panel" Then
                    Return str
                End If
            Next

            ' An empty string means that no recorded panel matched.
            Return String.Empty
        End Function

        Public Sub AddAjaxSetting(ByVal initiatorControl As Control, ByVal updatedControl As Control)
            ' Each shorter overload forwards to the five-argument version, defaulting to no
            ' loading panel, an empty height and block render mode.
            AddAjaxSetting(initiatorControl, updatedControl, Nothing, Unit.Empty, UpdatePanelRenderMode.Block)
        End Sub

        Public Sub AddAjaxSetting(ByVal initiatorControl As Control, ByVal updatedControl As Control, ByVal loadingPanel As RadAjaxLoadingPanel)
            AddAjaxSetting(initiatorControl, updatedControl, loadingPanel, Unit.Empty, UpdatePanelRenderMode.Block)
        End Sub

        Public Sub AddAjaxSetting(ByVal initiatorControl As Control, ByVal updatedControl As Control, ByVal loadingPanel As RadAjaxLoadingPanel, ByVal updatePanelHeight As Unit)
            AddAjaxSetting(initiatorControl, updatedControl, loadingPanel, updatePanelHeight, UpdatePanelRenderMode.Block)
        End Sub

        Public Sub AddAjaxSetting(ByVal initiatorControl As Control, ByVal updatedControl As Control, ByVal updatePanelHeight As Unit)
            AddAjaxSetting(initiatorControl, updatedControl, Nothing, updatePanelHeight, UpdatePanelRenderMode.Block)
        End Sub

        Public Sub AddAjaxSetting(ByVal initiatorControl As Control, ByVal updatedControl As Control, ByVal updatePanelHeight As Unit, ByVal updatePanelRenderMode As UpdatePanelRenderMode)
            AddAjaxSetting(initiatorControl, updatedControl, Nothing, updatePanelHeight, updatePanelRenderMode)
        End Sub

        Public Sub AddAjaxSetting(ByVal initiatorControl As Control, ByVal updatedControl As Control, ByVal loadingPanel As RadAjaxLoadingPanel, ByVal updatePanelHeight As Unit, ByVal updatePanelRenderMode As UpdatePanelRenderMode)
            ' Both controls must be non-null, or an exception is thrown. Settings refer to the
            ' controls by their server ID, not their ClientID.
            If initiatorControl IsNot Nothing And updatedControl IsNot Nothing Then

                Dim setting As New AjaxSetting()
                MyAjaxManager.AjaxSettings.Add(setting)
                setting.AjaxControlID = initiatorControl.ID
                Dim auc As New AjaxUpdatedControl()
                auc.ControlID = updatedControl.ID

                If loadingPanel IsNot Nothing Then
                    auc.LoadingPanelID = loadingPanel.ID
                End If

                setting.UpdatedControls.Add(auc)
                auc.UpdatePanelRenderMode = updatePanelRenderMode

                ' An empty height leaves the updated control's height setting untouched.
                If Not updatePanelHeight.IsEmpty Then
                    auc.UpdatePanelHeight = updatePanelHeight
                End If
            Else
                Throw New Exception("The initiatorControl or updatedControl is NULL. Cannot add AjaxSetting.")
            End If

        End Sub

        Public Sub DisableValidation()
            'spin through the page's validator controls and disable them.  This is needed
            'when the Cancel button is clicked and validators should be suppressed.
            For Each validator As BaseValidator In Validators
                validator.Enabled = False
            Next
        End Sub

        ''' <summary>
        ''' Shadows the protected Page method with a public one, so code outside the page can raise
        ''' a postback event through it.
        ''' </summary>
        Public Shadows Sub RaisePostBackEvent(ByVal sourceControl As System.Web.UI.IPostBackEventHandler, ByVal eventArgument As String)
            MyBase.RaisePostBackEvent(sourceControl, eventArgument)
        End Sub

        ''' <summary>
        ''' The shorter AlertError overloads default to an empty message and the wording without the
        ''' continue phrase.
        ''' </summary>
        Public Sub AlertError()
            AlertError(String.Empty)
        End Sub

        Public Sub AlertError(ByVal msg As String)
            AlertError(msg, False)
        End Sub

        Public Sub AlertError(ByVal msg As String, ByVal IncludeContinue As Boolean)
            ' msg is inserted right after the opening words, so callers supply any leading space
            ' or punctuation themselves.
            Dim errMsg As String = "A problem has occurred" & msg & ". We apologize for the inconvenience. Please contact us at " & MySupportContact & " and we will resolve the issue as soon as possible."

            ' IncludeContinue swaps in wording that asks the user to get in touch only if the
            ' problem persists.
            If IncludeContinue Then
                errMsg = "A problem has occurred" & msg & ". We apologize for the inconvenience. If you continue to have this problem, please contact us at " & MySupportContact & " and we will resolve the issue as soon as possible."
            End If

            ' Shown as a 500 by 200 alert through the AJAX response scripts.
            RadAlertAfterAjax(errMsg, 500, 200)
        End Sub

        Public Sub AjaxAlert(ByVal msg As String)
            ' Unlike RadAlert, escaping here is left to TextUtil.EncodeScript before the manager's
            ' own Alert.
            MyAjaxManager.Alert(TextUtil.EncodeScript(msg))
        End Sub

        Public Sub RunAjaxScript(ByVal script As String)
            _radAjaxManager.ResponseScripts.Add(script)
        End Sub

        Public Sub RadAlert(ByVal msg As String)
            RadAlert(msg, 200, 100)
        End Sub

        Public Sub RadAlert(ByVal msg As String, ByVal width As Integer, ByVal height As Integer)
            ' Backslashes are doubled before quotes are escaped, so the escape characters added
            ' for quotes are not doubled as well; it's becomes it\'s inside the single-quoted
            ' script string.
            msg = msg.Replace("\", "\\").Replace("'", "\'")
            ' Depends on a client-side getValidTelerikFrame function being defined on the page.
            RunAjaxScript("getValidTelerikFrame(top).radalert('" & msg & "'," & width & "," & height & ");")
        End Sub

        Public Sub RadAlertAfterAjax(ByVal msg As String)
            RadAlertAfterAjax(msg, 300, 100)
        End Sub

        ''' <summary>
        ''' Produces the same script as RadAlert; only the default size differs, 300 by 100 instead
        ''' of 200 by 100.
        ''' </summary>
        Public Sub RadAlertAfterAjax(ByVal msg As String, ByVal width As Integer, ByVal height As Integer)
            msg = msg.Replace("\", "\\").Replace("'", "\'")
            RunAjaxScript("getValidTelerikFrame(top).radalert('" & msg & "'," & width & "," & height & ");")
        End Sub

        Public Sub RunScriptManagerScript(ByVal script As String)
            ' Combining the current ticks with the script's hash gives a key that differs between
            ' calls, so the same script registered twice is not dropped as a duplicate key.
            Dim key As String = (DateTime.Now.Ticks & script.GetHashCode()).GetHashCode()
            ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), key, script, True)
        End Sub

        Public Sub RegisterClientScriptBlock(ByVal script As String)
            Dim key As String = (DateTime.Now.Ticks & script.GetHashCode()).GetHashCode()
            Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, key, script, True)
        End Sub

        Public Sub Close()
            ' Clearing first makes self.close() the only response script and discards anything
            ' queued earlier in the request.
            _radAjaxManager.ResponseScripts.Clear()
            Me.RunAjaxScript("self.close();")
        End Sub

        Public Sub OpenRadWindow(ByVal url As String, ByVal name As String, ByVal width As Double, ByVal height As Double)
            ' An empty name becomes the unquoted JavaScript null; otherwise TextUtil.Wrap wraps it
            ' with a single quote on each side.
            If String.IsNullOrEmpty(name) Then
                name = "null"
            Else
                name = TextUtil.Wrap(name, "'")
            End If

            ' Any earlier response scripts, alerts included, are cleared so that only the
            ' window-opening call is sent. The url is placed inside single quotes as given.
            _radAjaxManager.ResponseScripts.Clear()
            _radAjaxManager.ResponseScripts.Add("var oWin = openRadWindow('" & url & "'," & name & "," & width & "," & height & ")")
        End Sub

        Public Sub SetWizardCancelAction(ByVal wizCtl As Wizard)
            SetWizardCancelAction(wizCtl, String.Empty, String.Empty)
        End Sub

        Public Sub SetWizardCancelAction(ByVal wizCtl As Wizard, ByVal func As String, ByVal args As String)
            If Not String.IsNullOrEmpty(func) Then
                ' With func set, the result is
                ' javascript:callRadOpenerFunction('f','a');closeActiveWindow(); and without it,
                ' just javascript:closeActiveWindow();.
                func = "callRadOpenerFunction('" & func & "','" & args & "');"
            End If

            func = "javascript:" & func & "closeActiveWindow();"

            ' These are the containers of the wizard's start, step and finish navigation
            ' templates. Each must hold a button with ID CancelButton, or the FindControl chain or
            ' the cast fails.
            Dim cancel1 As Button = CType(wizCtl.FindControl("StartNavigationTemplateContainerID").FindControl("CancelButton"), Button)
            Dim cancel2 As Button = CType(wizCtl.FindControl("StepNavigationTemplateContainerID").FindControl("CancelButton"), Button)
            Dim cancel3 As Button = CType(wizCtl.FindControl("FinishNavigationTemplateContainerID").FindControl("CancelButton"), Button)

            SetButtonClientAction(cancel1, func)
            SetButtonClientAction(cancel2, func)
            SetButtonClientAction(cancel3, func)
        End Sub

        Public Sub SetButtonClientAction(ByVal btn As WebControl, ByVal func As String)
            ' The value is rendered as the control's client onclick handler.
            btn.Attributes.Add("onClick", func)
        End Sub
    End Class
End Namespace
