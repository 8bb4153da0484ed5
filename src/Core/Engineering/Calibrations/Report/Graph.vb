Namespace Core.Engineering.Calibrations.Report
    ''' <summary>
    ''' Title, two axes and three Integer multipliers. The constructor leaves the multipliers at 0.
    ''' </summary>
    Public Class Graph

        ''' <summary>
        ''' Neither constructor sets Title, so it stays Nothing until assigned.
        ''' </summary>
        Private _title As String
        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(ByVal Value As String)
                _title = Value
            End Set
        End Property

        Private _xAxis As GraphAxis
        Public Property XAxis() As GraphAxis
            Get
                Return _xAxis
            End Get
            Set(ByVal Value As GraphAxis)
                _xAxis = Value
            End Set
        End Property

        Private _yAxis As GraphAxis
        Public Property YAxis() As GraphAxis
            Get
                Return _yAxis
            End Get
            Set(ByVal Value As GraphAxis)
                _yAxis = Value
            End Set
        End Property

        ''' <summary>
        ''' The multiplier is an Integer; without Option Strict, assigning 2.5 stores 2 and 3.5
        ''' stores 4, because Visual Basic rounds halves to the even number.
        ''' </summary>
        Private _devMultiplier As Integer
        Public Property DeviationMultiplier() As Integer
            Get
                Return _devMultiplier
            End Get
            Set(ByVal Value As Integer)
                _devMultiplier = Value
            End Set
        End Property

        ''' <summary>
        ''' Same Integer rule as DeviationMultiplier: fractional values are rounded on assignment,
        ''' and the default is 0.
        ''' </summary>
        Private _measUncMultiplier As Integer
        Public Property MeasurementUncertaintyMultiplier() As Integer
            Get
                Return _measUncMultiplier
            End Get
            Set(ByVal Value As Integer)
                _measUncMultiplier = Value
            End Set
        End Property

        ''' <summary>
        ''' Same Integer rule as the other two multipliers, and it is also 0 until set.
        ''' </summary>
        Private _statUncMultiplier As Integer
        Public Property StatisticalUncertaintyMultiplier() As Integer
            Get
                Return _statUncMultiplier
            End Get
            Set(ByVal Value As Integer)
                _statUncMultiplier = Value
            End Set
        End Property

        ''' <summary>
        ''' Each new axis gets the GraphAxis defaults: empty text and font name, font size 12,
        ''' spacings of 1 and a range of 0 to 0.
        ''' </summary>
        Sub New()
            ' Creates two separate axes, so changing one does not change the other.
            Me.New(New GraphAxis, New GraphAxis)
        End Sub

        ''' <summary>
        ''' The axes are stored by reference. Passing one instance for both makes X and Y the same
        ''' object.
        ''' </summary>
        Sub New(ByVal xaxis As GraphAxis, ByVal yaxis As GraphAxis)
            ' Nothing is accepted for either axis and stored as is, so reading a member of that
            ' axis afterwards throws NullReferenceException.
            Me.XAxis = xaxis
            Me.YAxis = yaxis
        End Sub

    End Class

    ''' <summary>
    ''' Text, font and scale settings for one axis. Spacings are Long while the range is Double.
    ''' </summary>
    Public Class GraphAxis

        Private _text As String
        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal Value As String)
                _text = Value
            End Set
        End Property

        Private _fontname As String
        Public Property FontName() As String
            Get
                Return _fontname
            End Get
            Set(ByVal Value As String)
                _fontname = Value
            End Set
        End Property

        Private _fontsize As Integer
        Public Property FontSize() As Integer
            Get
                Return _fontsize
            End Get
            Set(ByVal Value As Integer)
                _fontsize = Value
            End Set
        End Property

        Private _fontbold As Boolean
        Public Property FontBold() As Boolean
            Get
                Return _fontbold
            End Get
            Set(ByVal Value As Boolean)
                _fontbold = Value
            End Set
        End Property

        ''' <summary>
        ''' Spacings are whole numbers, so on a range of 0 to 0.5 no spacing smaller than 1 can be
        ''' stored here.
        ''' </summary>
        Private _tickmarkSpacing As Long
        Public Property TickMarkSpacing() As Long
            Get
                Return _tickmarkSpacing
            End Get
            Set(ByVal Value As Long)
                _tickmarkSpacing = Value
            End Set
        End Property

        Private _labelSpacing As Long
        Public Property LabelSpacing() As Long
            Get
                Return _labelSpacing
            End Get
            Set(ByVal Value As Long)
                _labelSpacing = Value
            End Set
        End Property

        ''' <summary>
        ''' No check ties Maximum to Minimum, so they can be set in either order or left equal.
        ''' </summary>
        Private _maximum As Double
        Public Property Maximum() As Double
            Get
                Return _maximum
            End Get
            Set(ByVal Value As Double)
                _maximum = Value
            End Set
        End Property

        Private _minimum As Double
        Public Property Minimum() As Double
            Get
                Return _minimum
            End Get
            Set(ByVal Value As Double)
                _minimum = Value
            End Set
        End Property

        ''' <summary>
        ''' The defaults are font size 12 and spacings of 1. The range is 0 to 0 until it is set.
        ''' </summary>
        Sub New()
            ' Text and FontName start as "" so readers get an empty string, not Nothing.
            Me.Text = ""
            Me.FontName = ""
            Me.FontSize = 12
            ' False and the zero range are already the field defaults; setting them keeps every
            ' default visible in one place.
            Me.FontBold = False
            Me.TickMarkSpacing = 1
            Me.LabelSpacing = 1
            Me.Maximum = 0
            Me.Minimum = 0
        End Sub

    End Class
End Namespace
