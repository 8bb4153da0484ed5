' Stand-in for Telerik.Web.UI (commercial, not available): RadCalendar and RadTimeView. They serve
' as shared pop-ups for the date and time pickers in the browser, so both render nothing here.
Namespace Telerik.Web.UI

    Public Class RadCalendar
        Inherits WebControl

        Public Property Skin As String = String.Empty
        Public Property EnableMultiSelect As Boolean
        Public Property RangeMinDate As Date = Date.MinValue
        Public Property ShowRowHeaders As Boolean
        Public Property UseColumnHeadersAsSelectors As Boolean
        ''' <summary>Months moved by one fast-navigation step.</summary>
        Public Property FastNavigationStep As Integer = 1

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

    Public Class RadTimeView
        Inherits WebControl

        Public Property Skin As String = String.Empty
        Public Property Columns As Integer = 1
        Public Property RenderDirection As RepeatDirection = RepeatDirection.Horizontal
        Public Property StartTime As TimeSpan = TimeSpan.Zero
        Public Property EndTime As TimeSpan = New TimeSpan(23, 59, 59)
        Public Property Interval As TimeSpan = TimeSpan.FromHours(1)

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub

    End Class

End Namespace
