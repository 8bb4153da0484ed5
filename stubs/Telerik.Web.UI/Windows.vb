' Stand-in for Telerik.Web.UI (commercial, not available): RadWindowManager and RadFormDecorator
' with their flag enums. Both work only in the browser, so both render nothing here.
Namespace Telerik.Web.UI

    ''' <summary>
    ''' Only four flags exist here. Telerik's WindowBehaviors also has Minimize, Pin, Reload and
    ''' Default, so its numeric values differ from these.
    ''' </summary>
    <Flags>
    Public Enum WindowBehaviors
        None = 0
        Resize = 1
        Maximize = 2
        Close = 4
        Move = 8
    End Enum

    Public Class RadWindowManager
        Inherits WebControl

        Public Property Skin As String = String.Empty
        Public Property Behaviors As WindowBehaviors
        Public Property VisibleTitlebar As Boolean
        Public Property VisibleStatusbar As Boolean
        Public Property ShowContentDuringLoad As Boolean
        Public Property Modal As Boolean
        Public Property ReloadOnShow As Boolean
        Public Property ShowOnTopWhenMaximized As Boolean
        Public Property KeepInScreenBounds As Boolean
        Public Property DestroyOnClose As Boolean

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

    <Flags>
    Public Enum FormDecoratorDecoratedControls
        None = 0
        CheckBoxes = 1
        RadioButtons = 2
        Scrollbars = 4
    End Enum

    Public Class RadFormDecorator
        Inherits WebControl

        Public Property Skin As String = String.Empty
        Public Property DecoratedControls As FormDecoratorDecoratedControls

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

End Namespace
