' Stand-in for Telerik.Web.UI (commercial, not available): RadTextBox and RadNumericTextBox, both
' plain TextBox controls rendering an input element.
Namespace Telerik.Web.UI

    Public Class RadTextBox
        Inherits TextBox
    End Class

    Public Class RadNumericTextBox
        Inherits TextBox

        ''' <summary>
        ''' The text read as a number in the current culture; Nothing when it is empty or not a
        ''' number. Setting Nothing empties the text.
        ''' </summary>
        Public Property Value As Double?
            Get
                Dim number As Double
                If Double.TryParse(Text, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, number) Then Return number
                Return Nothing
            End Get
            Set(value As Double?)
                Text = If(value.HasValue, value.Value.ToString(Globalization.CultureInfo.CurrentCulture), String.Empty)
            End Set
        End Property

    End Class

End Namespace
