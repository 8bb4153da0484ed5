' Stores pass or fail results for separate checks (cyclic stress, steady stress, frequency,
' pressure and dimensional limits) together with a maximum insertion depth, and renders a status
' as styled text. Unlike the element-based profile, nothing here derives the overall status from
' the other results; callers set every status, OverallStatus included, themselves. Its enumeration
' has only Fail and Pass, so there is no unknown state.
Imports Shenker.Library

Namespace Core.Engineering.Thermowells
Public Class ThermowellRatingProfile2
    Inherits ObjectBase
#Region "Private Variables"
    Private _overallStatus As StatusTypes
    Private _cyclicStressStatus As StatusTypes
    Private _steadyStressStatus As StatusTypes
    Private _frequencyLimitStatus As StatusTypes
    Private _pressureLimitStatus As StatusTypes
    Private _dimensionalLimitStatus As StatusTypes
    ''' <summary>
    ''' Starts at 0 until it is set; this class does not fix its unit.
    ''' </summary>
    Private _maxInsertionDepth As Double
#End Region
#Region "Enumerations"
    ''' <summary>
    ''' Fail is listed first, so it has the value 0 and is what every status field holds on a new
    ''' instance until it is set.
    ''' </summary>
    Public Enum StatusTypes
        Fail
        Pass
    End Enum
#End Region
#Region "Properties"
    Public Property OverallStatus As StatusTypes
        Get
            Return Me._overallStatus
        End Get
        Set(value As StatusTypes)
            Me._overallStatus = value
        End Set
    End Property

    Public Property CyclicStressStatus As StatusTypes
        Get
            Return Me._cyclicStressStatus
        End Get
        Set(value As StatusTypes)
            Me._cyclicStressStatus = value
        End Set
    End Property

    Public Property SteadyStressStatus As StatusTypes
        Get
            Return Me._steadyStressStatus
        End Get
        Set(value As StatusTypes)
            Me._steadyStressStatus = value
        End Set
    End Property

    Public Property FrequencyLimitStatus As StatusTypes
        Get
            Return Me._frequencyLimitStatus
        End Get
        Set(value As StatusTypes)
            Me._frequencyLimitStatus = value
        End Set
    End Property

    Public Property PressureLimitStatus As StatusTypes
        Get
            Return Me._pressureLimitStatus
        End Get
        Set(value As StatusTypes)
            Me._pressureLimitStatus = value
        End Set
    End Property

    Public Property DimensionalLimitStatus As StatusTypes
        Get
            Return Me._dimensionalLimitStatus
        End Get
        Set(value As StatusTypes)
            Me._dimensionalLimitStatus = value
        End Set
    End Property

    Public Property MaximumInsertionDepth As Double
        Get
            Return Me._maxInsertionDepth
        End Get
        Set(value As Double)
            Me._maxInsertionDepth = value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Uses the enum name as the text with a matching style class, so Pass gives the word Pass
    ''' styled Green and Fail gives Fail styled Red; a value outside the enumeration leaves the
    ''' style empty.
    ''' </summary>
    Public Shared Function GetStatusString(ByVal status As ThermowellRatingProfile2.StatusTypes) As String
        Dim style As String = String.Empty
        Select Case status

            Case ThermowellRatingProfile2.StatusTypes.Fail
                style = "Red"
            Case ThermowellRatingProfile2.StatusTypes.Pass
                style = "Green"

        End Select
        Return Shenker.Library.Utilities.TextUtil.ApplyStyleClass(status.ToString, style)
    End Function
#End Region
End Class
End Namespace
