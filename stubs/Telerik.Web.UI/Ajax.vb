' Stand-in for Telerik.Web.UI (commercial, not available): RadAjaxManager, its settings and event
' arguments, and RadAjaxLoadingPanel. There is no client-side AJAX: every postback is a full one,
' so the updated controls render anyway, and AjaxRequest / AjaxSettingCreated are never raised.
Namespace Telerik.Web.UI

    Public Class AjaxRequestEventArgs
        Inherits EventArgs
    End Class

    Public Class AjaxSettingCreatedEventArgs
        Inherits EventArgs

        Public Sub New(updatePanel As UpdatePanel)
            Me.UpdatePanel = updatePanel
        End Sub

        Public ReadOnly Property UpdatePanel As UpdatePanel

    End Class

    ''' <summary>
    ''' One control to update when the AjaxControlID control posts back.
    ''' </summary>
    Public Class AjaxUpdatedControl
        Public Property ControlID As String = String.Empty
        Public Property LoadingPanelID As String = String.Empty
        Public Property UpdatePanelRenderMode As UpdatePanelRenderMode = UpdatePanelRenderMode.Block
        Public Property UpdatePanelHeight As Unit = Unit.Empty
    End Class

    Public Class AjaxSetting
        Public Property AjaxControlID As String = String.Empty
        Public ReadOnly Property UpdatedControls As New RadItemCollection(Of AjaxUpdatedControl)(Nothing)
    End Class

    ''' <summary>
    ''' Holds the AJAX settings, and renders the response scripts as one script block.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits Control

        Public Event AjaxRequest As EventHandler(Of AjaxRequestEventArgs)
        Public Event AjaxSettingCreated As EventHandler(Of AjaxSettingCreatedEventArgs)

        Public Property RestoreOriginalRenderDelegate As Boolean
        Public ReadOnly Property AjaxSettings As New RadItemCollection(Of AjaxSetting)(Nothing)

        ''' <summary>
        ''' JavaScript statements run in the browser once the response has loaded.
        ''' </summary>
        Public ReadOnly Property ResponseScripts As New List(Of String)

        ''' <summary>
        ''' The message goes into a single-quoted JavaScript string as it is, so it must already be
        ''' escaped for one.
        ''' </summary>
        Public Sub Alert(message As String)
            ResponseScripts.Add("alert('" & message & "');")
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If ResponseScripts.Count = 0 Then Return
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text/javascript")
            writer.RenderBeginTag(HtmlTextWriterTag.Script)
            For Each line In ResponseScripts
                writer.WriteLine(line)
            Next
            writer.RenderEndTag()
        End Sub

    End Class

    ''' <summary>
    ''' Shown in the browser while an AJAX request runs; renders nothing here.
    ''' </summary>
    Public Class RadAjaxLoadingPanel
        Inherits WebControl

        Public Property Skin As String = String.Empty
        Public Property Transparency As Integer
        Public Property MinDisplayTime As Integer
        Public Property ZIndex As Integer

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

End Namespace
